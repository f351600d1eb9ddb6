' Wires a small zoom toolbar. Three elements each show a highlight border while the pointer is
' over them, hide it when the pointer leaves, and raise their zoom event on mouse release. A hide
' button raises its own event on mouse press. The control does no zooming or hiding itself, so a
' host must handle these events.
Imports System.Windows.Controls

Partial Public Class ZoomOptionsControl
    Inherits UserControl

#Region "Events"
    ''' <summary>
    ''' These events carry no arguments, so the handler decides the zoom step and what hiding means.
    ''' </summary>
    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()
    Public Event BtnHideClicked()
#End Region ' Events


#Region "ZoomIn"
    Private Sub tlp_ZoomIn_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ZoomIn.MouseEnter
        Me.tlp_ZoomIn_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ZoomIn_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ZoomIn.MouseLeave
        ' Hidden rather than Collapsed keeps the border's layout space, so neighbouring elements
        ' do not shift as the pointer moves across the toolbar.
        Me.tlp_ZoomIn_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' MouseUp fires for any mouse button, so a right or middle click also zooms.
    ''' </summary>
    Private Sub tlp_ZoomIn_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tlp_ZoomIn.MouseUp
        RaiseEvent ZoomIn()
    End Sub
#End Region ' ZoomIn

#Region "ZoomOut"
    Private Sub tlp_ZoomOut_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ZoomOut.MouseEnter
        Me.tlp_ZoomOut_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ZoomOut_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ZoomOut.MouseLeave
        Me.tlp_ZoomOut_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub tlp_ZoomOut_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tlp_ZoomOut.MouseUp
        RaiseEvent ZoomOut()
    End Sub
#End Region ' ZoomOut

#Region "ResetZoom"
    Private Sub tlp_ResetZoom_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ResetZoom.MouseEnter
        Me.tlp_ResetZoom_Border.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub tlp_ResetZoom_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles tlp_ResetZoom.MouseLeave
        Me.tlp_ResetZoom_Border.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub tlp_ResetZoom_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tlp_ResetZoom.MouseUp
        RaiseEvent ZoomReset()
    End Sub
#End Region ' ResetZoom


#Region "Hide"
    ''' <summary>
    ''' This responds on press, unlike the zoom elements, which respond on release, and it accepts
    ''' any mouse button.
    ''' </summary>
    Private Sub btnHide_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnHide.MouseDown
        RaiseEvent BtnHideClicked()
    End Sub
#End Region 'Hide

End Class
