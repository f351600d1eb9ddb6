Imports System.Windows.Input

''' <summary>
''' Extends the ScrollViewer control to support shift+mousewheel for horizontal scrolling 
''' along with some other fixes.
''' </summary>
Public Class ScrollViewerEx
    Inherits System.Windows.Controls.ScrollViewer

    Public Sub New()
        IgnoreMouseWheel = False
        EnableHorizontalScrolling = True
    End Sub

    ''' <summary>
    ''' Gets or sets a value that turns on/off the extended functionality.
    ''' </summary>
    Public Property IgnoreMouseWheel As Boolean

    Public Property EnableHorizontalScrolling As Boolean

    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
        ' Events already handled, and every event while IgnoreMouseWheel is set, skip the base
        ' vertical scrolling too.
        If e.Handled OrElse IgnoreMouseWheel Then
            Return
        End If

        Dim shiftOccured = False
        ' The modifiers must be exactly Shift, so Ctrl+Shift scrolls vertically. ScrollInfo is
        ' Nothing until the template supplies a scroll presenter.
        If EnableHorizontalScrolling AndAlso Not IsNothing(ScrollInfo) AndAlso Keyboard.Modifiers = ModifierKeys.Shift Then
            shiftOccured = True

            ' Rolling toward the user (negative Delta) scrolls left.
            If e.Delta < 0 Then
                ScrollInfo.MouseWheelLeft()
            Else
                ScrollInfo.MouseWheelRight()
            End If
        End If

        If shiftOccured Then
            ' Marking the event handled keeps ancestor ScrollViewers from scrolling as well.
            e.Handled = True
        Else
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    ''' <summary>     
    ''' Allows for the sending of a MouseWheel event to the control     
    ''' even if the control does not have focus.     
    ''' </summary>     
    ''' <param name="e">MouseWheelEventArgs instance containing    
    '''     the event data.</param>     
    Public Sub SendMouseWheel(e As MouseWheelEventArgs)
        ' A handled args instance still has no effect, because OnMouseWheel returns early for it.
        OnMouseWheel(e)
    End Sub

End Class
