' Scroll viewer that can ignore the mouse wheel entirely or turn Shift+wheel into horizontal
' scrolling; all other wheel input goes through the standard ScrollViewer handling. SendMouseWheel
' lets other code push a wheel event through the same logic.
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ScrollViewerEx
    Inherits ScrollViewer

    ''' <summary>
    ''' These options are plain backing fields, not dependency properties, so they can be set in
    ''' code or as XAML attributes but cannot be binding targets.
    ''' </summary>
    Private _IgnoreMouseWheel As Boolean = False
    Public Property IgnoreMouseWheel() As Boolean
        Get
            Return _IgnoreMouseWheel
        End Get
        Set(ByVal value As Boolean)
            _IgnoreMouseWheel = value
        End Set
    End Property

    Private _EnableHorizontalScrolling As Boolean = True
    Public Property EnableHorizontalScrolling() As Boolean
        Get
            Return _EnableHorizontalScrolling
        End Get
        Set(ByVal value As Boolean)
            _EnableHorizontalScrolling = value
        End Set
    End Property

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Input.MouseWheelEventArgs)
        ' When the event is ignored or already handled, neither branch runs and the event stays
        ' unhandled, so it bubbles on to ancestors instead of scrolling this viewer.
        If e.Handled = False AndAlso IgnoreMouseWheel = False Then
            Dim handled As Boolean = False
            If EnableHorizontalScrolling Then
                ' ScrollInfo is Nothing until the template supplies a scrolling presenter, and in
                ' that case the wheel falls through to the base handler.
                If IsNothing(Me.ScrollInfo) = False Then
                    ' This is an exact match, so Shift combined with another modifier scrolls
                    ' vertically; a negative delta, from the wheel rolled toward the user, moves
                    ' left.
                    If Keyboard.Modifiers = ModifierKeys.Shift Then
                        handled = True
                        If e.Delta < 0 Then
                            Me.ScrollInfo.MouseWheelLeft()
                        Else
                            Me.ScrollInfo.MouseWheelRight()
                        End If
                    End If
                End If
            End If
            If handled Then
                e.Handled = True
            Else
                MyBase.OnMouseWheel(e)
            End If
        End If
    End Sub

    Public Sub SendMouseWheel(ByVal e As System.Windows.Input.MouseWheelEventArgs)
        Me.OnMouseWheel(e)
    End Sub
End Class
