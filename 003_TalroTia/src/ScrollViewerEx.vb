Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ScrollViewerEx
    Inherits ScrollViewer


#Region " Properties "


    Private _IgnoreMouseWheel As Boolean
    ''' <summary>
    ''' Lets you prevent the ScrollViewer from interpreting the
    ''' mousewheel event and scrolling the content in the viewer.
    ''' </summary>
    Public Property IgnoreMouseWheel() As Boolean
        Get
            Return _IgnoreMouseWheel
        End Get
        Set(ByVal value As Boolean)
            _IgnoreMouseWheel = value
        End Set
    End Property

    Private _EnableHorizontalScrolling As Boolean
    ''' <summary>
    ''' Enables scrolling content horizontally,
    ''' in case your scrollviewer does not have horizontal 
    ''' scrollbar visible.
    ''' </summary>
    Public Property EnableHorizontalScrolling() As Boolean
        Get
            Return _EnableHorizontalScrolling
        End Get
        Set(ByVal value As Boolean)
            _EnableHorizontalScrolling = value
        End Set
    End Property


#End Region


    Public Sub New()
        Me.IgnoreMouseWheel = False
        Me.EnableHorizontalScrolling = True
    End Sub

    ''' <summary>
    ''' Already-handled events are skipped. With IgnoreMouseWheel set, the method returns without
    ''' marking the event handled, so it keeps bubbling to the parent.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Input.MouseWheelEventArgs)
        If e.Handled Then
            Return
        End If
        If IgnoreMouseWheel Then
            ' Let the parent scroll instead.
            Return
        End If

        Dim handled As Boolean = False

        'if shift key is pressed.
        '--------------------------------------------
        If Me.EnableHorizontalScrolling AndAlso Not IsNothing(Me.ScrollInfo) AndAlso Keyboard.Modifiers = ModifierKeys.Shift Then
            handled = True
            ' A negative delta (wheel turned toward the user) scrolls left, and a positive one
            ' scrolls right.
            If e.Delta < 0 Then
                Me.ScrollInfo.MouseWheelLeft()
            Else
                Me.ScrollInfo.MouseWheelRight()
            End If
        End If
        If handled Then
            e.Handled = True
        Else
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    ''' <summary>
    ''' The event goes through the same checks as a real wheel event, so an event that is already
    ''' handled does nothing.
    ''' </summary>
    Public Sub SendMouseWheel(ByVal e As System.Windows.Input.MouseWheelEventArgs)
        Me.OnMouseWheel(e)
    End Sub

End Class
