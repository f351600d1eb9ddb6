' Lets the node info pop-up on the home window delete arc controls, ellipse controls and node arcs
' through this panel's own delete handlers. It also fills the directions text box from the current
' route. AddNodeInfoPopUpControlHandlers detaches before it attaches, so calling it more than once
' still leaves one subscription per event.
Imports System.Windows.Shapes
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports WPFExtensions.Controls
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives

Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Passes the pop-up's collection on unchanged, so a delete from the pop-up runs the same
    ''' handler as the panel's own delete request.
    ''' </summary>
    Private Sub NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)
        EllipseControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested(sender As NodeArcCollection)
        NodeArcCollection_DeleteRequested(sender)
    End Sub

    Public Sub AddNodeInfoPopUpControlHandlers()
        ' Detaching first stops a second call from adding duplicate handlers. Any exception while
        ' detaching is ignored so that attaching still goes ahead.
        Try
            Call RemoveNodeInfoPopUpControlHandlers()
        Catch ex As Exception

        End Try

        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.ArcControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested
        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.EllipseControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested
        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.NodeArcCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested
    End Sub

    Public Sub RemoveNodeInfoPopUpControlHandlers()
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.ArcControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.EllipseControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.NodeArcCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested
    End Sub

    Private Sub btnTxtDirections_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnTxtDirections.PreviewMouseDown
        ' Rebuilds the text on every press, before any click, from whatever RouteNodes returns at
        ' that moment.
        txtDirections.Text = New Directions().TextDirections(RouteNodes())
    End Sub

    Private Sub btnTxtDirections_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnTxtDirections.PreviewMouseUp
    End Sub

    ''' <summary>
    ''' Signature for reporting whether undo and redo are currently possible.
    ''' </summary>
    Public Delegate Sub EnableDisableUndoRedoFeatureEventHandler(CanUndo As Boolean, CanRedo As Boolean)

    Public Delegate Sub IsSavedChangedEventHandler(IsSaved As Boolean)

    Public Delegate Sub MapImageChangedEventHandler()

    Public Delegate Sub ZoomChangedEventHandler(NewValue As Double)

End Class
