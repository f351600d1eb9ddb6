' Implements the editing side of the graph panel: selecting, highlighting and deleting waypoint
' nodes (EllipseControl) and their connecting arcs (ArcControl). The constructor builds the
' Plotter graph and subscribes to global tool, display and node-moving events, which then drive
' selection clearing, zoom-control modes and route display. selectedNodes and selectedArcs hold
' the current selection; every deselect path resets Selected, re-binds the brush and then clears
' the list. Each delete removes vertical-lift membership first, then each arc from Plotter and
' ArcsPanel, then the node from Plotter and NodesPanel, and finally records the removed items with
' UndoRedoManager.
Imports System.Windows.Threading
Imports WPFExtensions
Imports System.Windows.Interop
Imports System.Collections.Generic
Imports System.IO
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Windows.Controls
Imports System.ServiceModel
Imports System.Windows.Documents
Imports System.Runtime.Serialization.Formatters.Binary
Imports Odyssey
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports CrashReporterDotNET
Imports System.Windows.Shapes
Imports Controls = System.Windows.Controls
Imports System.Web
Imports System.Text.RegularExpressions

Partial Public Class GraphPanel
    Inherits Controls.UserControl


#Region "Tools / Properties"

#End Region

#Region "Graph, Map, Path properties And fields"


#End Region

#Region "Edge/Arc Preview Properties"

    ''' <summary>
    ''' Together with the two flags below, this supports the temporary preview while a new
    ''' connection is being drawn.
    ''' </summary>
    Private dashLine As New Polyline 'temporary line for creating arcs and doors/
    Private doCreateNewTempN1 As Boolean = False
    Private doCreateNewTempN2 As Boolean = False

#End Region

#Region "Node Dragging"

    Private DoDragAll As Boolean = False
    Private doIgnoreMouseMove As Boolean = False
    Private doIgnoreMouseUp As Boolean = False
    ''' <summary>
    ''' Drag distance threshold used by the node-dragging code.
    ''' </summary>
    Private DragThreshold As Double = 5
    Private isDragging As Boolean = False
    ''' <summary>
    ''' Current node selection. Entries are marked Selected and drawn red. Anything that deselects
    ''' must also restore the fill binding before clearing the list.
    ''' </summary>
    Private selectedNodes As List(Of EllipseControl) = New List(Of EllipseControl)
    ''' <summary>
    ''' Current arc selection. It is cleared the same way as selectedNodes, with the path colour
    ''' binding restored on each ArcControl.
    ''' </summary>
    Private selectedArcs As List(Of ArcControl) = New List(Of ArcControl)
    Private MapImageSet As Boolean = False
    Public MapImageUpdated As Boolean = False

#End Region

    ''' <summary>
    ''' Sets up the panel's graph model, global event subscriptions and cursor binding. Runs once
    ''' per GraphPanel instance.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        ThreadLooper.IsEnabled = False
        ' MyId takes the current TmpCount, and TmpCount is then incremented, so each newly built
        ' panel gets the next value.
        MyId = TmpCount
        TmpCount += 1
        MyBusyIndicator.IsBusy = True

        ' The string-path bindings used later to restore brushes (for example
        ' "BindableDisplaySettings.NodeFillColorBrush") name properties resolved from the
        ' application object set here.
        DataContext = Application.Current

        ' Plotter is the graph model. Every delete in this file removes nodes and arcs from it as
        ' well as from the visual panels.
        Plotter = New Graph
        AE = New AStar(Plotter)

        ' The node-moving events only toggle icon and star visibility, so these subscriptions
        ' affect rendering, not graph data.
        AddHandler GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        AddHandler GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped
        AddHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        AddHandler GlobalToolSettings.SelectionToolModeChanged, AddressOf GlobalToolSettings_SelectionToolModeChanged

        ' The panel cursor follows ToolBoxCursorHelper.ToolCursor one way, so tool changes update
        ' the cursor without code here.
        Dim b As New Binding("ToolCursor")
        b.Source = ToolBoxCursorHelper
        b.Mode = BindingMode.OneWay
        Me.SetBinding(FrameworkElement.CursorProperty, b)

    End Sub

    ''' <summary>
    ''' When the selection tool changes, any selection the new mode can no longer hold is dropped.
    ''' Switching to NodesAndArcs keeps everything, because the outer test skips it. For example,
    ''' NodesAndArcs to ArsOnly clears only selectedNodes, and ArsOnly to NodesOnly clears only
    ''' selectedArcs.
    ''' </summary>
    Private Sub GlobalToolSettings_SelectionToolModeChanged(ByVal OldValue As SelectionToolMode, ByVal NewValue As SelectionToolMode)
        If NewValue <> SelectionToolMode.NodesAndArcs Then
            If OldValue = SelectionToolMode.ArsOnly Then
                'We need to deselect any existing arcs in this case, because when user clicks select tool or switches to selecting nodes only, we deselect all existing arcs
                For Each AC As ArcControl In selectedArcs
                    AC.Selected = False
                    ' toggleNodeHighlight and similar code overwrite colours with local values,
                    ' which replaces the binding. Re-binding here makes the arc follow the display
                    ' settings colour again.
                    AC.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                Next
                selectedArcs.Clear()
            ElseIf OldValue = SelectionToolMode.NodesOnly Then
                'We need to deselect any existing nodes in this case, because when user clicks select tool or switches to selecting arcs only, we deselect all existing nodes
                For Each EC As EllipseControl In selectedNodes
                    EC.Selected = False
                    ' Restores the bound fill so the node goes back to the configured colour
                    ' rather than staying at the red highlight.
                    EC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                Next
                selectedNodes.Clear()
            ElseIf OldValue = SelectionToolMode.NodesAndArcs Then
                If NewValue = SelectionToolMode.ArsOnly Then
                    'We need to deselect any existing nodes in this case, because when user clicks select tool or switches to selecting arcs only, we deselect all existing nodes
                    For Each EC As EllipseControl In selectedNodes
                        EC.Selected = False
                        EC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                    Next
                    selectedNodes.Clear()
                ElseIf NewValue = SelectionToolMode.NodesOnly Then
                    'We need to deselect any existing arcs in this case, because when user clicks select tool or switches to selecting nodes only, we deselect all existing arcs
                    For Each AC As ArcControl In selectedArcs
                        AC.Selected = False
                        AC.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                    Next
                    selectedArcs.Clear()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to changes of the "Mode" property. It syncs the route toggle, the directions
    ''' button and the zoom-control modes, and clears selections in editing modes. Every mode change
    ''' also wipes the current route start and end.
    ''' </summary>
    Private Sub GlobalDisplaySettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Mode" Then
            If GlobalDisplaySettings.Mode = Action.Route Then
                TglBtnRouteTest.IsChecked = True
                btnTxtDirections.Visibility = Visibility.Visible
            Else
                TglBtnRouteTest.IsChecked = False
                btnTxtDirections.Visibility = Visibility.Hidden
            End If
            ' Zoom and Pan each force exactly one zoom-control modifier. Any other mode clears
            ' both so the zoom control goes back to its normal behaviour.
            If GlobalDisplaySettings.Mode = Action.Zoom Then
                ZoomControl1.ForceZoomViewModifierModePan = False
                ZoomControl1.ForceZoomViewModifierModeZoomBox = True
            ElseIf GlobalDisplaySettings.Mode = Action.Pan Then
                ZoomControl1.ForceZoomViewModifierModeZoomBox = False
                ZoomControl1.ForceZoomViewModifierModePan = True
            Else
                ZoomControl1.ForceZoomViewModifierModeZoomBox = False
                ZoomControl1.ForceZoomViewModifierModePan = False
            End If


            ' In these four modes a leftover selection would interfere, so both node and arc
            ' selections are fully released, including the brush re-binding.
            If GlobalDisplaySettings.Mode = Action.Route OrElse GlobalDisplaySettings.Mode = Action.Eraser OrElse GlobalDisplaySettings.Mode = Action.Elevator OrElse GlobalDisplaySettings.Mode = Action.Design Then
                For Each EC As EllipseControl In selectedNodes
                    EC.Selected = False
                    EC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                Next
                selectedNodes.Clear()
                For Each AC As ArcControl In selectedArcs
                    AC.Selected = False
                    AC.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                Next
                selectedArcs.Clear()
            End If

            ' Route flags and endpoints are reset on every mode change, even Route to Route, so a
            ' previously computed path is never left on screen.
            If Not IsNothing(PathStartEllipse) Then
                PathStartEllipse.ShowStartFlag = False
                PathStartEllipse.ShowEndFlag = False
            End If
            If Not IsNothing(PathEndEllipse) Then
                PathEndEllipse.ShowStartFlag = False
                PathEndEllipse.ShowEndFlag = False
            End If
            imgStartFlag.Visibility = Windows.Visibility.Hidden
            imgEndFlag.Visibility = Windows.Visibility.Hidden

            ' Clearing NDepart and NArrivee means a new route must be picked from scratch after
            ' any mode change.
            NDepart = Nothing
            NArrivee = Nothing
            PathPanel.Children.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Paired with NodeMovingStarted: shows the icons and stars again once movement ends.
    ''' </summary>
    Private Sub GlobalEvents_Instance_NodeMovingStopped()
        GlobalDisplaySettings.ForceHideNodeIcons = False
        GlobalDisplaySettings.ForceHideStars = False


    End Sub

    ''' <summary>
    ''' Hides node icons and stars while a node is being moved.
    ''' </summary>
    Private Sub GlobalEvents_Instance_NodeMovingStarted()
        GlobalDisplaySettings.ForceHideNodeIcons = True
        GlobalDisplaySettings.ForceHideStars = True
    End Sub

    Private Sub GraphPanel_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

    End Sub

    ''' <summary>
    ''' Updates only the pan modifier. The zoom-box modifier is left as it is, unlike the Mode
    ''' handler above, which sets both.
    ''' </summary>
    Public Sub UpdateCursor()
        If GlobalDisplaySettings.Mode = Action.Pan Then
            ZoomControl1.ForceZoomViewModifierModePan = True
        Else
            ZoomControl1.ForceZoomViewModifierModePan = False
        End If
    End Sub

    Private Sub GraphPanel_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Delete is deliberately ignored on key down; the actual deletion runs in
        ' GraphPanel_PreviewKeyUp under the same mode conditions.
        If GraphMode = GraphPanelMode.Normal AndAlso Not isSplittingArcs Then
            If e.Key = Key.Delete Then

            End If
        End If

    End Sub

#Region "Node Highlight"
    ''' <summary>
    ''' Linear scan for the node nearest to (x, y). NaN marks "no candidate yet", and only a
    ''' strictly smaller distance replaces the current best, so on a tie the first node wins. For
    ''' example, nodes at (3,4) and (6,8) measured from (0,0) give 5 and 10, so the first is
    ''' returned. An empty NodesPanel returns Nothing. Every child of NodesPanel must be an
    ''' EllipseControl, or the For Each cast throws.
    ''' </summary>
    Private Function getClosestEC(ByVal x, ByVal y) As EllipseControl
        Dim shortestEC As EllipseControl = Nothing
        Dim shortestDist As Double = Double.NaN
        For Each eC As EllipseControl In NodesPanel.Children
            Dim tempDist As Double = GlobalFunctions.DistanceBetween(eC.Point, New Point(x, y))
            If Double.IsNaN(shortestDist) Then
                shortestDist = tempDist
                shortestEC = eC
            Else
                If tempDist < shortestDist Then
                    'we found another closest node
                    shortestDist = tempDist
                    shortestEC = eC
                End If
            End If
        Next
        'now we know the closest EC
        Return shortestEC
    End Function

    ''' <summary>
    ''' Flips the highlight of one node and ignores Nothing. Highlighting sets a red local fill,
    ''' which replaces the fill binding; un-highlighting re-binds the fill to the display settings
    ''' brush.
    ''' </summary>
    Private Sub toggleNodeHighlight(ByVal ec As EllipseControl)
        If Not IsNothing(ec) Then
            If ec.Selected Then
                ec.Selected = False
                ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            Else
                ec.Fill = Brushes.Red
                ec.Selected = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles two kinds of key-up: Ctrl+Shift+NumPad1..5 move a single highlight, and Delete
    ''' removes the current selection. Deletion needs Normal mode, no arc split in progress and no
    ''' open node popup.
    ''' </summary>
    Private Sub GraphPanel_PreviewKeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyUp
        ' The modifiers must be exactly Control plus Shift. Adding Alt, for example, makes the
        ' comparison fail.
        If Keyboard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Shift) Then
            Select Case e.Key
                ' All five numpad cases act the same way. They un-highlight the previously
                ' highlighted node, highlight the node nearest to (0,0) and remember it in
                ' prevClosestEC for the next key press.
                Case Key.NumPad1
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad2
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad3
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad4
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad5
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
            End Select
        End If

        If GraphMode = GraphPanelMode.Normal AndAlso Not isSplittingArcs Then
            If e.Key = Key.Delete Then
                If Not GlobalDisplaySettings.IsNodePopupOpen Then
                    ' Node deletion happens before arc deletion. If the user declines the lift
                    ' warning, the GoTo jumps past both blocks, so selected arcs are kept too.
                    If selectedNodes.Count > 0 Then
                        Dim hasVerticalLifts As Boolean = False
                        ' The three flags start True. Any selected lift node that is not of that
                        ' kind turns a flag off, so a flag stays True only when every lift node in
                        ' the selection is of that kind.
                        Dim VerticalLiftsAreElevators As Boolean = True
                        Dim VerticalLiftsAreEscalators As Boolean = True
                        Dim VerticalLiftsAreStaircases As Boolean = True
                        For i As Integer = selectedNodes.Count - 1 To 0 Step -1
                            If selectedNodes(i).IsVerticalLift Then
                                hasVerticalLifts = True
                                If Not selectedNodes(i).IsElevator Then
                                    VerticalLiftsAreElevators = False
                                End If
                                If Not selectedNodes(i).IsEscalator Then
                                    VerticalLiftsAreEscalators = False
                                End If
                                If Not selectedNodes(i).IsStaircase Then
                                    VerticalLiftsAreStaircases = False
                                End If
                            End If
                        Next
                        ' Builds the group name for the warning. For example, all lift nodes being
                        ' elevators gives "an elevator". A mix of an elevator and a staircase
                        ' turns every flag off and gives "a vertical lift". The staircase test
                        ' runs last, so it overrides the name but keeps whatever article was set
                        ' before it.
                        If hasVerticalLifts Then
                            Dim MsgStr As String = "vertical lift"
                            Dim MsgStr2 As String = "a "
                            If VerticalLiftsAreElevators Then
                                MsgStr = "elevator"
                                MsgStr2 = "an "
                            End If
                            If VerticalLiftsAreEscalators Then
                                MsgStr = "escalator"
                                MsgStr2 = "an "
                            End If
                            If VerticalLiftsAreStaircases Then
                                MsgStr = "staircase"
                            End If

                            Dim MsgResult As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & MsgStr2 & MsgStr & " group and will be removed from the associated " & MsgStr & " group if you continue." & vbCrLf & vbCrLf & "This action cannot be undone.  Do you want to continue?", "Confirm Delete", MessageBoxButtonEx.YesNo, MessageBoxImage.Exclamation)
                            If MsgResult <> MessageBoxResult.Yes Then
                                GoTo SkipDeleteSelectedNodes
                            End If

                        End If


                        ' Collects every Arc removed along with the nodes so the undo record can
                        ' hold them.
                        Dim ArcsList As New List(Of Arc)
                        ' Walks the selection from the end. The per-node work is: detach lift
                        ' membership, remove its arcs, then remove the node from Plotter and
                        ' NodesPanel.
                        For i As Integer = selectedNodes.Count - 1 To 0 Step -1
                            Dim EC As EllipseControl = selectedNodes(i)
                            If EC.IsVerticalLift Then
                                ' Finds the first Elevator in any group that refers to this node,
                                ' by ID or by reference. It calls DeleteThisElevator on that one
                                ' only, and breakOuterloop stops the group search too.
                                For j As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                                    Dim VL As VerticalLiftEx = CurrentlySelectedBuilding.ElevatorGroups(j)
                                    Dim breakOuterloop As Boolean = False
                                    For k As Integer = VL.Elevators.Count - 1 To 0 Step -1
                                        Dim Elev As Elevator = VL.Elevators(k)
                                        If Elev.EllipseControlTrueId = EC.ID OrElse Elev.TrueEllipseControl Is EC Then
                                            Elev.DeleteThisElevator()
                                            breakOuterloop = True
                                            Exit For
                                        End If
                                    Next
                                    If breakOuterloop Then Exit For
                                Next
                                EC.IsVerticalLift = False
                            End If
                            ' Arc controls are indexed from the end, which keeps the remaining
                            ' indexes valid if the collection shrinks while its arcs are removed.
                            For j As Integer = EC.ArcControls.Count - 1 To 0 Step -1
                                Dim AC As ArcControl = EC.ArcControls(j)
                                For Each A As Arc In AC.Arcs
                                    ArcsList.Add(A)
                                    ' Each Arc is removed from the graph model before its
                                    ' ArcControl leaves ArcsPanel. IsDeleted then marks the
                                    ' control as gone.
                                    Plotter.RemoveArc(A, True)
                                Next
                                ArcsPanel.Children.Remove(AC)
                                AC.IsDeleted = True
                            Next

                            Plotter.RemoveNode(EC.Node)

                            NodesPanel.Children.Remove(EC)
                        Next
                        ' Records the node deletion as a single undo step, with the selected nodes
                        ' and every arc collected above.
                        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, selectedNodes, ArcsList))
                        selectedNodes.Clear()
                    End If
                    If selectedArcs.Count > 0 Then
                        ' Selected arcs are deleted as a separate undo step through
                        ' DeleteArcControls.
                        DeleteArcControls(selectedArcs)
                        selectedArcs.Clear()
                    End If
SkipDeleteSelectedNodes:
                End If
            ElseIf e.Key = Key.LeftShift OrElse e.Key = Key.RightShift Then
                ' Releasing Shift in Normal mode turns node and arc context menus off.
                NodeArcContextMenusEnabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes a batch of arc controls as one undo step. Nothing entries, and controls no longer in
    ''' ArcsPanel (for example already removed with a node), are skipped. If nothing was removed, no
    ''' undo record is written.
    ''' </summary>
    Private Sub DeleteArcControls(ByVal acList As List(Of ArcControl))
        Dim removedACList As New List(Of ArcControl)
        Dim removedARList As New List(Of Arc)
        For Each ac As ArcControl In acList
            If Not IsNothing(ac) AndAlso ArcsPanel.Children.Contains(ac) Then
                removedACList.Add(ac)
                For Each ar As Arc In ac.Arcs
                    removedARList.Add(ar)
                    Plotter.RemoveArc(ar, True)
                Next
                ArcsPanel.Children.Remove(ac)
                ac.IsDeleted = True
            End If
        Next
        If removedACList.Count > 0 Then
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, removedACList, removedARList))
        End If
    End Sub

    ''' <summary>
    ''' Single-control version of DeleteArcControls. It does nothing for Nothing or for a control
    ''' not currently in ArcsPanel.
    ''' </summary>
    Private Sub DeleteArcControl(ByVal ac As ArcControl)
        If Not IsNothing(ac) AndAlso ArcsPanel.Children.Contains(ac) Then
            Dim removedList As New List(Of Arc)
            For Each ar As Arc In ac.Arcs
                removedList.Add(ar)
                Plotter.RemoveArc(ar, True)
            Next
            ArcsPanel.Children.Remove(ac)
            ac.IsDeleted = True
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, ac, removedList))
        End If
    End Sub

    ''' <summary>
    ''' Returns True when none of the nodes is a vertical lift, or when the user answers Yes to the
    ''' warning. Any other answer returns False. The lift-type wording follows the same flag rules
    ''' as the Delete key handler.
    ''' </summary>
    Private Function PreviewDeleteEllipseControls(ByVal eclist As List(Of EllipseControl)) As Boolean
        'this function shows a warning messagebox asking if the node(s) are part of an elevator/escalator/staircase
        '   If so, the user will be warned and asked to confirm the deletion

        'this function doesn't actually delete the ellipse controls

        Dim hasVerticalLifts As Boolean = False
        Dim VerticalLiftsAreElevators As Boolean = True
        Dim VerticalLiftsAreEscalators As Boolean = True
        Dim VerticalLiftsAreStaircases As Boolean = True
        For i As Integer = eclist.Count - 1 To 0 Step -1
            If eclist(i).IsVerticalLift Then
                hasVerticalLifts = True
                If Not eclist(i).IsElevator Then
                    VerticalLiftsAreElevators = False
                End If
                If Not eclist(i).IsEscalator Then
                    VerticalLiftsAreEscalators = False
                End If
                If Not eclist(i).IsStaircase Then
                    VerticalLiftsAreStaircases = False
                End If
            End If
        Next
        If hasVerticalLifts Then
            Dim MsgStr As String = "vertical lift"
            Dim MsgStr2 As String = "a "
            If VerticalLiftsAreElevators Then
                MsgStr = "elevator"
                MsgStr2 = "an "
            End If
            If VerticalLiftsAreEscalators Then
                MsgStr = "escalator"
                MsgStr2 = "an "
            End If
            If VerticalLiftsAreStaircases Then
                MsgStr = "staircase"
            End If

            Dim MsgResult As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & MsgStr2 & MsgStr & " group and will be removed from the associated " & MsgStr & " group if you continue." & vbCrLf & vbCrLf & "This action cannot be undone.  Do you want to continue?", "Confirm Delete", MessageBoxButtonEx.YesNo, MessageBoxImage.Exclamation)
            If MsgResult <> MessageBoxResult.Yes Then
                Return False
            End If

        End If
        Return True

    End Function

    ''' <summary>
    ''' Deletes a batch of nodes with their arcs as one undo step, without asking for confirmation.
    ''' Nothing entries and nodes not in NodesPanel are skipped, and no record is written if none
    ''' were removed.
    ''' </summary>
    Private Sub DeleteEllipseControls(ByVal ecList As List(Of EllipseControl))

        Dim removedECList As New List(Of EllipseControl)
        Dim removedARList As New List(Of Arc)
        For Each ec As EllipseControl In ecList
            If Not IsNothing(ec) AndAlso NodesPanel.Children.Contains(ec) Then
                'Arg, forgot to delete the vertical lift relationship if this node was a vertical lift
                If ec.IsVerticalLift Then
                    ' Same lift detach as elsewhere: only the first matching Elevator across all
                    ' groups is deleted, then the node stops being a vertical lift.
                    For i As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                        Dim VL As VerticalLiftEx = CurrentlySelectedBuilding.ElevatorGroups(i)
                        Dim breakOuterloop As Boolean = False
                        For j As Integer = VL.Elevators.Count - 1 To 0 Step -1
                            Dim Elev As Elevator = VL.Elevators(j)
                            If Elev.EllipseControlTrueId = ec.ID OrElse Elev.TrueEllipseControl Is ec Then
                                Elev.DeleteThisElevator()
                                breakOuterloop = True
                                Exit For
                            End If
                        Next
                        If breakOuterloop Then
                            Exit For
                        End If
                    Next
                    ec.IsVerticalLift = False
                End If
                removedECList.Add(ec)
                ' Every arc control attached to the node is removed, together with all of its
                ' arcs. Arcs shared with a node that is still present disappear as well.
                For i As Integer = ec.ArcControls.Count - 1 To 0 Step -1
                    Dim ac As ArcControl = ec.ArcControls(i)
                    For Each ar As Arc In ac.Arcs
                        removedARList.Add(ar)
                        Plotter.RemoveArc(ar, True)
                    Next
                    ArcsPanel.Children.Remove(ac)
                    ac.IsDeleted = True
                Next

                Plotter.RemoveNode(ec.Node)
                NodesPanel.Children.Remove(ec)
            End If
        Next
        If removedECList.Count > 0 Then
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, removedECList, removedARList))
        End If
    End Sub

    ''' <summary>
    ''' Deletes one node with its arcs and records one undo step. Unlike the batch version, it does
    ''' not check that the node is still in NodesPanel.
    ''' </summary>
    Private Sub DeleteEllipseControl(ByVal ec As EllipseControl)
        If Not IsNothing(ec) Then
            'Arg, forgot to delete the vertical lift relationship if this node was a vertical lift
            If ec.IsVerticalLift Then
                For i As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                    Dim VL As VerticalLiftEx = CurrentlySelectedBuilding.ElevatorGroups(i)
                    Dim breakOuterloop As Boolean = False
                    For j As Integer = VL.Elevators.Count - 1 To 0 Step -1
                        Dim Elev As Elevator = VL.Elevators(j)
                        If Elev.EllipseControlTrueId = ec.ID OrElse Elev.TrueEllipseControl Is ec Then
                            Elev.DeleteThisElevator()
                            breakOuterloop = True
                            Exit For
                        End If
                    Next
                    If breakOuterloop Then
                        Exit For
                    End If
                Next
                ec.IsVerticalLift = False
            End If

            Dim removedList As New List(Of Arc)
            ' DraggingEllipseEx serves as the working reference for the node found in NodesPanel.
            ' It is set to Nothing at the end, so any earlier value of that field is lost after
            ' this call.
            Dim targetEc As EllipseControl = ec
            For Each evEc As EllipseControl In NodesPanel.Children
                If evEc Is targetEc Then
                    DraggingEllipseEx = evEc
                    Exit For
                End If
            Next
            For i As Integer = DraggingEllipseEx.ArcControls.Count - 1 To 0 Step -1
                Dim ac As ArcControl = DraggingEllipseEx.ArcControls(i)
                For Each ar As Arc In ac.Arcs
                    removedList.Add(ar)
                    Plotter.RemoveArc(ar, True)
                Next
                ArcsPanel.Children.Remove(ac)
                ac.IsDeleted = True
            Next

            Plotter.RemoveNode(DraggingEllipseEx.Node)
            NodesPanel.Children.Remove(DraggingEllipseEx)
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, DraggingEllipseEx, removedList))
            DraggingEllipseEx = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Combined delete for nodes plus arc controls, written as one undo record holding arc
    ''' controls, nodes and arcs. Nothing is deleted or recorded unless PreviewDeleteEllipseControls
    ''' returns True.
    ''' </summary>
    Private Sub DeleteEllipseControls_ArcControls(ByVal ecList As List(Of EllipseControl), ByVal acList As List(Of ArcControl))

        Dim removedARList As New List(Of Arc)
        Dim removedECList As New List(Of EllipseControl)
        Dim removedACList As New List(Of ArcControl)
        If PreviewDeleteEllipseControls(ecList) Then

            For Each ec As EllipseControl In ecList
                If Not IsNothing(ec) AndAlso NodesPanel.Children.Contains(ec) Then
                    'Arg, forgot to delete the vertical lift relationship if this node was a vertical lift
                    If ec.IsVerticalLift Then
                        For i As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                            Dim VL As VerticalLiftEx = CurrentlySelectedBuilding.ElevatorGroups(i)
                            Dim breakOuterloop As Boolean = False
                            For j As Integer = VL.Elevators.Count - 1 To 0 Step -1
                                Dim Elev As Elevator = VL.Elevators(j)
                                If Elev.EllipseControlTrueId = ec.ID OrElse Elev.TrueEllipseControl Is ec Then
                                    Elev.DeleteThisElevator()
                                    breakOuterloop = True
                                    Exit For
                                End If
                            Next
                            If breakOuterloop Then
                                Exit For
                            End If
                        Next
                        ec.IsVerticalLift = False
                    End If


                    removedECList.Add(ec)
                    For i As Integer = ec.ArcControls.Count - 1 To 0 Step -1
                        Dim ac As ArcControl = ec.ArcControls(i)
                        For Each ar As Arc In ac.Arcs
                            removedARList.Add(ar)
                            Plotter.RemoveArc(ar, True)
                        Next
                        ArcsPanel.Children.Remove(ac)
                        ac.IsDeleted = True
                    Next

                    Plotter.RemoveNode(ec.Node)
                    NodesPanel.Children.Remove(ec)
                End If
            Next

            ' Arc controls already removed with a node are no longer in ArcsPanel and are skipped
            ' here.
            For Each ac As ArcControl In acList
                If Not IsNothing(ac) AndAlso ArcsPanel.Children.Contains(ac) Then
                    removedACList.Add(ac)
                    For Each ar As Arc In ac.Arcs
                        ' An Arc is added to the record only once, even if it was already
                        ' collected while deleting a node.
                        If Not removedARList.Contains(ar) Then
                            removedARList.Add(ar)
                        End If
                        Plotter.RemoveArc(ar, True)
                    Next
                    ArcsPanel.Children.Remove(ac)
                    ac.IsDeleted = True
                End If
            Next
            ' Written whenever the confirmation passed, even if all three lists are empty.
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, removedACList, removedECList, removedARList))
        End If
    End Sub
#End Region

#Region "Set Edge/Arc current Values"
#End Region
End Class
