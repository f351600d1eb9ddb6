Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Extends Canvas to include events when objects are added and removed
''' </summary>
''' <remarks></remarks>
Public Class CanvasEx
    Inherits Canvas

    Public Event ChildAdded(ByVal child As DependencyObject)
    Public Event ChildRemoved(ByVal child As DependencyObject)

    ''' <summary>
    ''' The base handler runs first. One call may carry both an added and a removed visual, and then
    ''' ChildAdded fires before ChildRemoved.
    ''' </summary>
    Protected Overrides Sub OnVisualChildrenChanged(ByVal visualAdded As System.Windows.DependencyObject, ByVal visualRemoved As System.Windows.DependencyObject)
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
        If Not IsNothing(visualAdded) Then RaiseEvent ChildAdded(visualAdded)
        If Not IsNothing(visualRemoved) Then RaiseEvent ChildRemoved(visualRemoved)
    End Sub
End Class
