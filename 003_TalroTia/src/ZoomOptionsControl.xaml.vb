' Turns mouse input on a zoom toolbar into events. Entering or leaving each of the three zoom
' targets shows or hides its matching border as a hover highlight. Releasing the mouse over a
' target raises ZoomIn, ZoomOut or ZoomReset, and pressing on btnHide raises BtnHideClicked. The
' control keeps no zoom state; whatever handles the events does the zooming or hiding.
Imports System.Windows.Input

Public Class ZoomOptionsControl

    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()

    Public Event BtnHideClicked()

    Private Sub tlp_ZoomIn_MouseEnter(sender As Object, e As MouseEventArgs) Handles tlp_ZoomIn.MouseEnter
        tlp_ZoomIn_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ZoomIn_MouseLeave(sender As Object, e As MouseEventArgs) Handles tlp_ZoomIn.MouseLeave
        ' Hidden rather than Collapsed keeps the border's layout space, so the toolbar does not
        ' shift as the pointer moves.
        tlp_ZoomIn_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub tlp_ZoomOut_MouseEnter(sender As Object, e As MouseEventArgs) Handles tlp_ZoomOut.MouseEnter
        tlp_ZoomOut_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ZoomOut_MouseLeave(sender As Object, e As MouseEventArgs) Handles tlp_ZoomOut.MouseLeave
        tlp_ZoomOut_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub tlp_ResetZoom_MouseEnter(sender As Object, e As MouseEventArgs) Handles tlp_ResetZoom.MouseEnter
        tlp_ResetZoom_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ResetZoom_MouseLeave(sender As Object, e As MouseEventArgs) Handles tlp_ResetZoom.MouseLeave
        tlp_ResetZoom_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Raised on MouseUp, so a press begun elsewhere and released over this target still zooms.
    ''' </summary>
    Private Sub tlp_ZoomIn_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles tlp_ZoomIn.MouseUp
        RaiseEvent ZoomIn()
    End Sub

    Private Sub tlp_ZoomOut_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles tlp_ZoomOut.MouseUp
        RaiseEvent ZoomOut()
    End Sub

    Private Sub tlp_ResetZoom_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles tlp_ResetZoom.MouseUp
        RaiseEvent ZoomReset()
    End Sub

    ''' <summary>
    ''' Unlike the zoom targets, the hide button reacts on MouseDown, before the button is released.
    ''' </summary>
    Private Sub btnHide_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnHide.MouseDown
        RaiseEvent BtnHideClicked()
    End Sub

End Class
