' Finishes whatever gesture the mouse-down and mouse-move handlers began on the graph canvas,
' choosing a path from the display mode, the keyboard modifiers and the released button. Depending
' on that choice, it rebuilds the rubber-band selection, shows the multi-selection info popup,
' erases nodes and arcs, commits a node drag, or completes a new path between two points, creating
' node controls and an arc control. It reads and resets fields shared with those other handlers,
' such as tempN1/tempN2, downEllipse/upellipse, DraggingEllipseEx, DoDragAll, SelectBox,
' EraserBox, DidMouseDownOccur and doIgnoreMouseUp, so it relies on mouse-down having set them
' first. Each edit it makes to the Plotter model and the two panels is pushed to UndoRedoManager
' as a DeleteRecord, MoveRecord or AddRecord. Arc splitting after a move or a new path is handed
' to a BackgroundWorker while the busy indicator is shown.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Windows.Themes
Imports Odyssey
Imports Kurtosis
Imports System.Windows.Threading

Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Entry point for every mouse-up on the panel; all work below is nested guards that end in an
    ''' early Exit Sub, so at most one gesture kind is completed per release.
    ''' </summary>
    Private Sub GraphPanel_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        ' Only a panel in Normal mode edits; in any other GraphMode the handler returns before any
        ' state is touched.
        If GraphMode <> GraphPanelMode.Normal Then
            Return
        End If

        ' Holds the nearest ScrollViewer above the element that was hit, or Nothing; when one
        ' exists, the release is left alone by the guard that follows.
        Dim parentScrBar As ScrollViewer = DirectCast(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()
        ' Releases whose original source is exactly one of these four types are ignored; the
        ' comparison is by full type name, so only an exact type match is excluded and subclasses
        ' of these types are not.
        Dim delimTypeNames = New String() {GetType(TextBlock).FullName, GetType(ButtonChrome).FullName, GetType(ScrollChrome).FullName, GetType(ScrollViewerEx).FullName}
        ' All three conditions must hold: the hit element is not a listed chrome type, it is not
        ' inside a ScrollViewer, and no earlier handler has marked the event handled.
        If Not delimTypeNames.Contains(e.OriginalSource.GetType().FullName) AndAlso IsNothing(parentScrBar) AndAlso Not e.Handled Then
            ' The ellipse reported as clicked is cleared on every release that passes the guard,
            ' even when the isSplittingArcs check below then stops the handler.
            EllipseControlReported_ClickedEllipseControl = Nothing
            ' isSplittingArcs is raised just before SplitPolyLineAtPoint further down, so any
            ' release that reaches this point while it is set does nothing more.
            If isSplittingArcs = True Then
                Exit Sub 'Don't continue
            End If
            ' Modifiers are compared with equality, so Alt+Ctrl counts as "not Alt" and Shift+Ctrl
            ' is not "Shift". For example, outside Pan mode a release with only Alt held skips
            ' everything, while in Pan mode with ForceZoomViewModifierModePan True the release
            ' proceeds only if Shift alone is held.
            If (GlobalFunctions.GlobalDisplaySettings.Mode = Action.Pan AndAlso ZoomControl1.ForceZoomViewModifierModePan = False) OrElse (Keyboard.Modifiers <> ModifierKeys.Alt AndAlso GlobalFunctions.GlobalDisplaySettings.Mode <> Action.Pan) OrElse Keyboard.Modifiers = ModifierKeys.Shift Then
                ' delimNode and delimArc record whether the release landed on a node, an arc or
                ' neither; most branches below key off which of the two is Nothing.
                Dim delimNode As EllipseControl = DirectCast(e.OriginalSource, DependencyObject).FindAncestor(Of EllipseControl)()
                Dim delimArc As ArcControl = DirectCast(e.OriginalSource, DependencyObject).FindAncestor(Of ArcControl)()
                If IsNothing(delimNode) AndAlso IsNothing(delimArc) Then
                    ' A right-button release on empty canvas with context menus enabled opens the
                    ' info popup for a multi-selection. Exactly one selected node or one selected
                    ' arc matches none of the three cases and falls through.
                    If NodeArcContextMenusEnabled AndAlso e.ChangedButton = MouseButton.Right Then
                        ' The three cases are disjoint: more than one node and no arcs, more than
                        ' one arc and no nodes, or at least one of each; the last case wraps both
                        ' lists in a NodeArcCollection.
                        If selectedNodes.Count > 1 AndAlso selectedArcs.Count = 0 Then
                            ' If you use multiple selection Tool we have to show the SelectedNodesCollectionInfoPopup
                            ShowNodeInfoPopUpControl(selectedNodes)
                            Exit Sub
                        ElseIf selectedArcs.Count > 1 AndAlso selectedNodes.Count = 0 Then
                            ShowNodeInfoPopUpControl(selectedArcs)
                            Exit Sub
                        ElseIf selectedArcs.Count > 0 AndAlso selectedNodes.Count > 0 Then
                            ShowNodeInfoPopUpControl(New NodeArcCollection(selectedArcs, selectedNodes))
                            Exit Sub
                        End If
                    End If
                End If
                ' With context menus enabled, a right-button release never gets past here. The
                ' right-button path drawing further down can therefore only run when menus are
                ' off.
                If NodeArcContextMenusEnabled = False OrElse e.ChangedButton <> MouseButton.Right Then
                    Dim currentModeIsNodeArcInfoEdit As Boolean = (GlobalFunctions.GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit)
                    Dim currentModeIsPOI As Boolean = (GlobalFunctions.GlobalDisplaySettings.Mode = Action.POI)
                    Dim currentModeIsBlocking As Boolean = (GlobalFunctions.GlobalDisplaySettings.Mode = Action.Block)
                    Dim currentModeIsSingleDouble As Boolean = (GlobalFunctions.GlobalDisplaySettings.Mode = Action.InfraLink)
                    ' In practice, this runs in NodeArcInfoEdit, POI, Block and InfraLink modes
                    ' regardless of the popup, and in every other mode only while no node popup is
                    ' open.
                    If currentModeIsNodeArcInfoEdit OrElse currentModeIsPOI OrElse currentModeIsBlocking OrElse currentModeIsSingleDouble OrElse
                        (Not currentModeIsNodeArcInfoEdit AndAlso
                         Not currentModeIsPOI AndAlso
                            Not GlobalFunctions.GlobalDisplaySettings.IsNodePopupOpen) Then
                        ' The released button is kept in a field for use elsewhere, and dragging
                        ' is marked as finished before any branch is chosen.
                        MouseUpChangedButton = e.ChangedButton
                        isDragging = False
                        ' New Rect() is the zero-size rectangle at the origin, so this tests for a
                        ' rubber band drawn since mouse-down. Holding Shift alone or being in
                        ' SelectCursor mode also selects this branch, even with no box.
                        If Not SelectBox.Equals(New Rect()) OrElse Keyboard.Modifiers = ModifierKeys.Shift OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.SelectCursor Then
                            ' A middle-button release that entered the selection branch matches
                            ' neither button here and does nothing.
                            If e.ChangedButton = MouseButton.Left OrElse e.ChangedButton = MouseButton.Right Then
                                ' A plain click, meaning a zero-size box, on a node, on an arc, or
                                ' after an arc reported a click, keeps the current selection and
                                ' only forgets the reported arc.
                                If Not IsNothing(delimNode) OrElse Not IsNothing(delimArc) OrElse Not IsNothing(ArcControlReported_ClickedArcControl) Then
                                    If SelectBox.Width = 0 AndAlso SelectBox.Height = 0 Then
                                        ArcControlReported_ClickedArcControl = Nothing
                                        Exit Sub
                                    End If
                                End If
                                ' From here the selection is rebuilt from scratch from the box, so
                                ' a new box replaces the previous selection instead of adding to
                                ' it.
                                ArcControlReported_ClickedArcControl = Nothing
                                selectedNodes.Clear()
                                selectedArcs.Clear()

                                ' Nodes take part when the selection tool mode is None or
                                ' NodesAndArcs; arcs are handled by the separate mode check
                                ' further down.
                                If GlobalFunctions.GlobalToolSettings.SelectionToolMode = SelectionToolMode.None OrElse
                                    GlobalFunctions.GlobalToolSettings.SelectionToolMode = SelectionToolMode.NodesAndArcs Then

                                    For Each delimNode2 As EllipseControl In NodesPanel.Children
                                        ' A box with zero width or height selects nothing; every
                                        ' node is deselected and its fill rebound, which is how a
                                        ' plain Shift or SelectCursor click clears the selection.
                                        If SelectBox.Width > 0 AndAlso SelectBox.Height > 0 Then
                                            ' A node's hit rectangle comes from its Canvas
                                            ' position and size. For example, Left 100, Top 50 and
                                            ' a 10×10 size give 100..110 by 50..60, which a box
                                            ' starting at (105,55) intersects. Rect.IntersectsWith
                                            ' also counts rectangles that only touch at an edge.
                                            Dim bounds As New Rect(Canvas.GetLeft(delimNode2), Canvas.GetTop(delimNode2), delimNode2.Width, delimNode2.Height)
                                            If SelectBox.IntersectsWith(bounds) Then
                                                ' Red is set as a local value, which replaces the
                                                ' fill binding; deselected nodes get the binding to
                                                ' the display-settings brush set again so they
                                                ' follow that setting once more.
                                                delimNode2.Fill = Brushes.Red
                                                delimNode2.Selected = True

                                                selectedNodes.Add(delimNode2)
                                            Else
                                                delimNode2.Selected = False
                                                delimNode2.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                                            End If
                                        Else
                                            delimNode2.Selected = False
                                            delimNode2.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                                        End If
                                    Next
                                End If
                                ' Arcs take part when the tool mode is ArsOnly or NodesAndArcs, so
                                ' in NodesAndArcs both loops run against the same box.
                                If GlobalFunctions.GlobalToolSettings.SelectionToolMode = SelectionToolMode.ArsOnly OrElse
                                    GlobalFunctions.GlobalToolSettings.SelectionToolMode = SelectionToolMode.NodesAndArcs Then
                                    For Each delimArc2 As ArcControl In ArcsPanel.Children
                                        If SelectBox.Width > 0 AndAlso SelectBox.Height > 0 Then
                                            ' An arc that is already selected is tested against
                                            ' its Selectedshdwln shape, and any other arc against
                                            ' shdwln. Either way, the test uses the axis-aligned
                                            ' render bounds of that geometry stroked with a 1-unit
                                            ' pen, not the line itself.
                                            If delimArc2.Selected Then
                                                If SelectBox.IntersectsWith(delimArc2.Selectedshdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))) Then
                                                    delimArc2.ColorBrush = Brushes.Red
                                                    delimArc2.Selected = True

                                                    ' selectedArcs was cleared above, so the Contains
                                                    ' guard only matters if the same control appears
                                                    ' twice in ArcsPanel.
                                                    If Not selectedArcs.Contains(delimArc2) Then
                                                        selectedArcs.Add(delimArc2)
                                                    End If

                                                Else
                                                    ' Losing the box test both deselects the arc and
                                                    ' rebinds ColorBrush to the display-settings path
                                                    ' brush, undoing the local red set when it was
                                                    ' selected.
                                                    delimArc2.Selected = False
                                                    delimArc2.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                                                End If
                                            Else
                                                If SelectBox.IntersectsWith(delimArc2.shdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))) Then
                                                    delimArc2.ColorBrush = Brushes.Red
                                                    delimArc2.Selected = True
                                                    If Not selectedArcs.Contains(delimArc2) Then
                                                        selectedArcs.Add(delimArc2)
                                                    End If
                                                Else
                                                    delimArc2.Selected = False
                                                    delimArc2.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                                                End If
                                            End If
                                        Else
                                            delimArc2.Selected = False
                                            delimArc2.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                                        End If
                                    Next
                                End If

                                ' Both boxes are reset after a selection pass so the next gesture
                                ' starts with no box; this is the state the zero-size checks above
                                ' look for.
                                SelectBox = New Rect()
                                EraserBox = New Rect()
                            End If
                        ElseIf e.ChangedButton = MouseButton.Middle OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.Eraser Then
                            ' In any of these modes the release does nothing, so middle-click
                            ' deletion only happens in modes outside this list, such as Eraser.
                            If GlobalFunctions.GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.Route OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.POI OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.Pan OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.None OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.FloorWall OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.Block OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.InfraLink OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.Positioning OrElse GlobalFunctions.GlobalDisplaySettings.Mode = Action.SpotFavorite Then Exit Sub
                            ' A positive-size eraser box deletes everything it touches in one
                            ' batch; otherwise, the branch below deletes the single node or arc
                            ' under the pointer.
                            If Not EraserBox.Equals(New Rect()) AndAlso EraserBox.Width > 0 AndAlso EraserBox.Height > 0 Then
                                ' Matches are gathered into lists first, so NodesPanel and
                                ' ArcsPanel are not changed while their children are being
                                ' enumerated.
                                Dim nodes2Remove As List(Of EllipseControl) = New List(Of EllipseControl)
                                For Each delimNode2 As EllipseControl In NodesPanel.Children
                                    Dim bounds As New Rect(Canvas.GetLeft(delimNode2), Canvas.GetTop(delimNode2), delimNode2.Width, delimNode2.Height)
                                    If EraserBox.IntersectsWith(bounds) Then
                                        nodes2Remove.Add(delimNode2)
                                    End If
                                Next

                                Dim arcs2Remove As List(Of ArcControl) = New List(Of ArcControl)
                                For Each delimArc2 As ArcControl In ArcsPanel.Children
                                    Dim selshdwBounds = delimArc2.Selectedshdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))
                                    Dim definiteShdwBounds = delimArc2.shdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))
                                    ' As in selection, a selected arc is hit-tested by the bounds
                                    ' of Selectedshdwln and any other arc by the bounds of shdwln.
                                    If delimArc2.Selected Then
                                        If EraserBox.IntersectsWith(delimArc2.Selectedshdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))) Then
                                            arcs2Remove.Add(delimArc2)
                                        End If
                                    Else
                                        If EraserBox.IntersectsWith(delimArc2.shdwln.RenderedGeometry.GetRenderBounds(New Pen(Brushes.Black, 1))) Then
                                            arcs2Remove.Add(delimArc2)
                                        End If
                                    End If
                                Next

                                ' Both lists go to one call, which carries out the removal for the
                                ' whole eraser box; the handler then stops.
                                DeleteEllipseControls_ArcControls(nodes2Remove, arcs2Remove)
                                Exit Sub
                            Else
                                ' These flags make the mouse-move handling and the doIgnoreMouseUp
                                ' check in the drawing branch treat the rest of this gesture as
                                ' ignored.
                                doIgnoreMouseMove = True
                                doIgnoreMouseUp = True

                                ' An arc under the pointer takes priority over a node. Each of its
                                ' Arc segments is collected before being removed from Plotter, so
                                ' the DeleteRecord can restore them on undo.
                                If Not IsNothing(delimArc) Then
                                    Dim deletedArcs = New List(Of Arc)
                                    For Each seg In delimArc.Arcs
                                        deletedArcs.Add(seg)
                                        Plotter.RemoveArc(seg, True)
                                    Next
                                    ArcsPanel.Children.Remove(delimArc)
                                    ' The control is removed from ArcsPanel and also flagged
                                    ' IsDeleted, so holders of a reference to it can tell that it
                                    ' is gone.
                                    delimArc.IsDeleted = True
                                    UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, delimArc, deletedArcs))

                                    Exit Sub
                                ElseIf Not TypeOf e.OriginalSource Is Grid AndAlso
                                    Not IsNothing(delimNode) Then
                                    ' Vertical-lift nodes need confirmation first. The staircase
                                    ' test comes last, so it wins over escalator; for example,
                                    ' IsEscalator alone gives "an escalator group", and
                                    ' IsStaircase gives "a staircase group".
                                    If delimNode.IsVerticalLift Then
                                        Dim elevatorType = "elevator"
                                        Dim article = "an "
                                        If CBool(delimNode.IsEscalator) Then
                                            elevatorType = "escalator"
                                        End If
                                        If CBool(delimNode.IsStaircase) Then
                                            elevatorType = "staircase"
                                            article = "a "
                                        End If

                                        Dim message = "The selected waypoint is part of " & article & elevatorType & " group and will be removed from the associated " & elevatorType & " group if you continue." & System.Environment.NewLine & System.Environment.NewLine & "This action cannot be undone.  Do you want to continue?"
                                        ' Any answer other than Yes cancels the delete and clears
                                        ' DraggingEllipseEx, leaving the node and its lift group
                                        ' unchanged.
                                        If Xceed.Wpf.Toolkit.MessageBox.Show(message,
                                                           "Confirm Delete Waypoint", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo,
                                                           MessageBoxImage.Exclamation) <> MessageBoxResult.Yes Then
                                            DraggingEllipseEx = Nothing
                                            Exit Sub
                                        Else
                                            ' Groups and their elevators are walked from the end.
                                            ' Both loops stop at the first elevator that matches
                                            ' by ID or by reference, so at most one elevator entry
                                            ' is deleted per node.
                                            For elevatorGroupsIndex = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                                                Dim elevGroup = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(elevatorGroupsIndex)
                                                Dim removeCurrentElevatorGroupFromList = False
                                                For elevatorsIndex = elevGroup.Elevators.Count - 1 To 0 Step -1
                                                    Dim elev = elevGroup.Elevators(elevatorsIndex)
                                                    If elev.EllipseControlTrueId = delimNode.ID OrElse elev.TrueEllipseControl Is delimNode Then
                                                        elev.DeleteThisElevator()
                                                        removeCurrentElevatorGroupFromList = True
                                                        Exit For
                                                    End If
                                                Next
                                                If removeCurrentElevatorGroupFromList = True Then
                                                    Exit For
                                                End If
                                            Next

                                            ' The lift flag is cleared once the elevator entry is
                                            ' deleted, before the node itself is removed below.
                                            delimNode.IsVerticalLift = False
                                        End If
                                    End If

                                    Dim deletedArcs = New List(Of Arc)
                                    ' DraggingEllipseEx is reused as the handle for the node being
                                    ' deleted; it is assigned only if delimNode is found among
                                    ' NodesPanel's children by reference.
                                    Dim ellipseConA As EllipseControl = delimNode
                                    For Each ele As EllipseControl In NodesPanel.Children
                                        If ele Is ellipseConA Then
                                            DraggingEllipseEx = ele
                                            Exit For
                                        End If
                                    Next

                                    ' Attached arc controls are walked from the last index down.
                                    ' Every segment of each one is collected and removed from
                                    ' Plotter, and the control is removed from ArcsPanel and
                                    ' flagged deleted.
                                    For arcConIndex = DraggingEllipseEx.ArcControls.Count - 1 To 0 Step -1
                                        Dim arcCon = DraggingEllipseEx.ArcControls(arcConIndex)
                                        For Each delimSeg In arcCon.Arcs
                                            deletedArcs.Add(delimSeg)
                                            Plotter.RemoveArc(delimSeg, True)
                                        Next
                                        ArcsPanel.Children.Remove(arcCon)
                                        arcCon.IsDeleted = True
                                    Next

                                    ' The node leaves the model and the panel last. One
                                    ' DeleteRecord holds the node together with every segment
                                    ' removed, so undo restores the node and its arcs as a unit.
                                    Plotter.RemoveNode(DraggingEllipseEx.Node)
                                    NodesPanel.Children.Remove(DraggingEllipseEx)
                                    UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, DraggingEllipseEx, deletedArcs))
                                    ' DraggingEllipseEx is cleared so the drag-completion code in
                                    ' later releases does not act on the deleted node.
                                    DraggingEllipseEx = Nothing

                                    Exit Sub
                                End If
                            End If
                        Else
                            ' This branch finishes drag and path-drawing gestures; it only acts if
                            ' a mouse-down was recorded, and it resets that flag so each
                            ' mouse-down is finished by one release.
                            ArcControlReported_ClickedArcControl = Nothing
                            If DidMouseDownOccur = True Then
                                DidMouseDownOccur = False
                                ' Releasing on GraphPanel_1 itself, or on a Source that is not the
                                ' panel, a node or an arc, cancels the gesture by hiding the
                                ' dashed preview line and both temporary spots.
                                If e.OriginalSource Is GraphPanel_1 Then
                                    hideDashLine()
                                    tempSpot1.Visibility = Windows.Visibility.Hidden
                                    tempSpot2.Visibility = Windows.Visibility.Hidden
                                    doIgnoreMouseUp = False

                                    Exit Sub
                                ElseIf Not TypeOf e.Source Is GraphPanel AndAlso Not TypeOf e.Source Is EllipseControl AndAlso Not TypeOf e.Source Is ArcControl Then
                                    hideDashLine()
                                    tempSpot1.Visibility = Windows.Visibility.Hidden
                                    tempSpot2.Visibility = Windows.Visibility.Hidden
                                    doIgnoreMouseUp = False
                                    Exit Sub
                                ElseIf If(TglBtnRouteTest.IsChecked, Nothing).GetValueOrDefault() Then
                                    Exit Sub
                                End If

                                ' doIgnoreMouseUp, set for example by the single-item delete
                                ' above, turns this release into a cancel and is reset so the next
                                ' gesture is handled normally.
                                If doIgnoreMouseUp = True Then
                                    hideDashLine()
                                    tempSpot1.Visibility = Windows.Visibility.Hidden
                                    tempSpot2.Visibility = Windows.Visibility.Hidden
                                    doIgnoreMouseUp = False
                                    Exit Sub
                                End If

                                ' Completes a drag. The delta is measured in
                                ' ZoomControlContentBase coordinates from the mouse-down position;
                                ' for example, down at (10,20) and up at (40,15) gives (30,-5).
                                If DoDragAll Then
                                    Dim currentPos = e.GetPosition(ZoomControlContentBase)
                                    Dim dragDelta As Vector = currentPos - _OrigMouseDownPos
                                    Dim tot = ArcsPanel.Children.Count

                                    If Not IsNothing(DraggingEllipseEx) Then
                                        ' The MoveRecord stores the delta for the one dragged node
                                        ' before UpdateNodePos is called on it.
                                        UndoRedoManager.SetStateForUndoRedo(New MoveRecord(dragDelta.X, dragDelta.Y, DraggingEllipseEx))
                                        DraggingEllipseEx.UpdateNodePos()

                                        ' Auto-intersection runs after a single-node drag unless
                                        ' every node is selected. The worker receives the dragged
                                        ' node as its argument while the busy indicator is shown.
                                        If (GlobalFunctions.GlobalToolSettings.PathAutoIsect = True AndAlso
                                            (Not IsNothing(DraggingEllipseEx) OrElse selectedNodes.Count <> 0) AndAlso
                                            selectedNodes.Count <> NodesPanel.Children.Count) Then
                                            MyBusyIndicator.IsBusy = True

                                            SplitArcsBW = New BackgroundWorker()
                                            SplitArcsBW.RunWorkerAsync(DraggingEllipseEx)
                                        End If
                                    Else
                                        ' Without a single dragged node, the move record covers
                                        ' the selected nodes, or every node in NodesPanel when
                                        ' nothing is selected. UpdateNodePos is then called on all
                                        ' nodes.
                                        If selectedNodes.Count > 0 Then
                                            UndoRedoManager.SetStateForUndoRedo(New MoveRecord(dragDelta.X, dragDelta.Y, selectedNodes))
                                        Else
                                            UndoRedoManager.SetStateForUndoRedo(New MoveRecord(dragDelta.X, dragDelta.Y, NodesPanel.Children))
                                        End If

                                        For Each delimNode2 As EllipseControl In NodesPanel.Children
                                            delimNode2.UpdateNodePos()
                                        Next

                                        ' DraggingEllipseEx is Nothing on this path, so splitting
                                        ' starts only when some, but not all, nodes are selected.
                                        If GlobalFunctions.GlobalToolSettings.PathAutoIsect = True AndAlso (Not IsNothing(DraggingEllipseEx) OrElse selectedNodes.Count <> 0) AndAlso selectedNodes.Count <> NodesPanel.Children.Count Then
                                            MyBusyIndicator.IsBusy = True
                                            If selectedNodes.Count = 0 Then
                                                SplitArcsBW = New BackgroundWorker()
                                                SplitArcsBW.RunWorkerAsync()
                                            Else
                                                SplitArcsBW = New BackgroundWorker()
                                                SplitArcsBW.RunWorkerAsync(selectedNodes)
                                            End If
                                        End If
                                    End If
                                    Dim startTime = DateAndTime.Now.Ticks

                                    ' Drag state is cleared here, so the next mouse-down starts a
                                    ' new gesture.
                                    DraggingEllipseEx = Nothing
                                    DoDragAll = False
                                    downEllipse = Nothing
                                    upellipse = Nothing

                                    ' SplitArcsBW is a field that is not reset here, so
                                    ' NodeMovingStopped is raised by this handler only while no
                                    ' worker has been assigned to it.
                                    If IsNothing(SplitArcsBW) Then
                                        GlobalFunctions.GlobalEventThingy.Raise_NodeMovingStopped_Event()
                                    End If

                                    ' Every arc redraws its arrow dashes after a move, not just
                                    ' the arcs attached to moved nodes.
                                    For Each configArcCon As ArcControl In ArcsPanel.Children
                                        configArcCon.DrawArrowDashes()
                                    Next

                                    ' An open info bar is closed after a drag, with AutoClose set
                                    ' before IsOpen is cleared.
                                    Dim mainWin As HomeWindow2 = CType(My.Application.MainWindow, HomeWindow2)
                                    If mainWin.InfoBarControl1.IsOpen = True Then
                                        mainWin.InfoBarControl1.AutoClose = True
                                        mainWin.InfoBarControl1.IsOpen = False
                                    End If
                                Else
                                    ' Completes path drawing: the dashed preview and temporary
                                    ' spots are hidden first, whatever the outcome below.
                                    hideDashLine()
                                    tempSpot1.Visibility = Windows.Visibility.Hidden
                                    tempSpot2.Visibility = Windows.Visibility.Hidden

                                    Dim upPos = e.GetPosition(ZoomControlContentBase)
                                    ' A press and release on the same arc at exactly the same
                                    ' point is a click on the arc, not a path, so nothing is
                                    ' created.
                                    If Not IsNothing(delimArc) AndAlso Not IsNothing(MouseDownArcControl) AndAlso delimArc Is MouseDownArcControl AndAlso upPos = _OrigMouseDownPos Then
                                        Exit Sub
                                    End If

                                    ' On empty canvas, or back on the start node, the end point is
                                    ' a new node at the release position; an existing tempN2
                                    ' object is moved instead of being reallocated.
                                    If IsNothing(delimNode) OrElse delimNode Is downEllipse Then
                                        doCreateNewTempN2 = True

                                        If IsNothing(tempN2) Then
                                            tempN2 = New Node(upPos.X, upPos.Y, 0)
                                        Else
                                            tempN2.ChangeXYZ(upPos.X, upPos.Y, 0)
                                        End If

                                        ' When diagonal edges are not allowed, the end point is
                                        ' replaced by the result of SnapToAngle from tempN1 with
                                        ' 45. It stays unsnapped if that call returns Nothing.
                                        If Not GlobalFunctions.GlobalToolSettings.PathAllowDiagEdge Then
                                            Dim enforcedNode As Node = SnapToAngle(tempN1, New Node(upPos.X, upPos.Y, 0), 45)
                                            If Not IsNothing(enforcedNode) Then
                                                tempN2.ChangeXYZ(enforcedNode.X, enforcedNode.Y, 0)
                                            End If
                                        End If
                                    ElseIf Not IsNothing(delimNode) AndAlso Not delimNode Is tempSpot1 AndAlso Not delimNode Is tempSpot2 Then
                                        doCreateNewTempN2 = False
                                        Dim nodeCon = DirectCast(delimNode, EllipseControl)
                                        upellipse = nodeCon
                                        Dim x = nodeCon.X + nodeCon.Width / 2
                                        Dim y = nodeCon.Y + nodeCon.Height / 2
                                        tempN2 = New Node(x, y, 0)
                                    End If

                                    'If the X/Y == X/Y, then don't recreate a new Node.  Just reconnect to the original Node.
                                    If doCreateNewTempN1 AndAlso doCreateNewTempN2 AndAlso
                                        Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) AndAlso
                                        (tempN1.X = tempN2.X AndAlso tempN1.Y = tempN2.Y AndAlso tempN1.Z = tempN2.Z) Then
                                        doCreateNewTempN2 = False
                                    End If

                                    If Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) Then
                                        ' Plotter nodes are looked up by the string forms of the
                                        ' coordinates. If both ends already exist in the model, no
                                        ' new node control is created for either end.
                                        Dim n1 = Plotter.getNode(CStr(tempN1.X), CStr(tempN1.Y))
                                        Dim n2 = Plotter.getNode(CStr(tempN2.X), CStr(tempN2.Y))

                                        If Not IsNothing(n1) AndAlso Not IsNothing(n2) Then
                                            doCreateNewTempN1 = False
                                            doCreateNewTempN2 = False
                                        End If
                                    End If

                                    Dim tempE1 As EllipseControl = Nothing
                                    Dim tempE2 As EllipseControl = Nothing

                                    ' The length check runs only when at least one end still needs
                                    ' a new node. Below 0.5 with both ends new, only the start
                                    ' node is made; otherwise, a length above 0 and below 5 is
                                    ' refused. For example, 3.2 gives "3.2 pixels" and exits.
                                    If ((doCreateNewTempN1 AndAlso Not IsNothing(tempN1)) OrElse (doCreateNewTempN2 AndAlso Not IsNothing(tempN2))) AndAlso Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) Then
                                        Dim dist = DistanceBetween(tempN1.ToPoint(), tempN2.ToPoint())
                                        If dist < 0.5 AndAlso doCreateNewTempN1 AndAlso Not IsNothing(tempN1) AndAlso doCreateNewTempN2 AndAlso Not IsNothing(tempN2) Then
                                            doCreateNewTempN2 = False 'Don't create duplicate nodes
                                        ElseIf dist > 0 AndAlso dist < 5 Then
                                            CType(My.Application.MainWindow, HomeWindow2).InfoBarControl1.ShowWarning("Unable to create new path with length of " & Math.Round(dist, 2) & " pixels. Paths must be at least 5 pixels long.")
                                            Exit Sub
                                        End If
                                    End If

                                    ' New start nodes are drawn green and new end nodes red. These
                                    ' are the only places in this branch where node controls are
                                    ' added to NodesPanel.
                                    If doCreateNewTempN1 AndAlso Not IsNothing(tempN1) Then
                                        tempE1 = AddNodeControl(NodesPanel, tempN1, Colors.Green)
                                    End If
                                    If doCreateNewTempN2 AndAlso Not IsNothing(tempN2) Then
                                        tempE2 = AddNodeControl(NodesPanel, tempN2, Colors.Red)
                                    End If
                                    ' With only one usable point, or two that are Equal, no arc is
                                    ' made; the single new node, preferring the start one, is
                                    ' recorded alone for undo.
                                    If IsNothing(tempN1) OrElse IsNothing(tempN2) OrElse tempN1.Equals(tempN2) Then
                                        If Not IsNothing(tempE1) Then
                                            UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, tempE1, True))
                                        ElseIf Not IsNothing(tempE2) Then
                                            UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, tempE2, True))
                                        End If
                                    End If

                                    If Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) AndAlso Not tempN1.Equals(tempN2) Then
                                        Dim dist2 = DistanceBetween(tempN1.ToPoint(), tempN2.ToPoint())
                                        ' Between two existing nodes, a path shorter than 1 pixel
                                        ' is refused with a two-line warning, and no arc is added.
                                        If dist2 < 1 AndAlso
                                            Not IsNothing(downEllipse) AndAlso
                                            Not IsNothing(upellipse) Then
                                            Dim mainWin As HomeWindow2 = CType(My.Application.MainWindow, HomeWindow2)
                                            mainWin.InfoBarControl1.ShowWarning("Unable to create path between selected waypoints.")
                                            mainWin.InfoBarControl1.ShowWarning("   The new path's length of " & Math.Round(dist2, 2) & " pixels is less than the minimum of 1 pixel long.")
                                            Exit Sub
                                        End If
                                        Dim points As PointCollection = New PointCollection()
                                        points.Add(tempN1.ToPoint())
                                        points.Add(tempN2.ToPoint())

                                        ' Each end of the arc uses the node control created here
                                        ' if there is one, or else the existing control pressed or
                                        ' released on.
                                        Dim tempEll01 As EllipseControl = If(IsNothing(tempE1), downEllipse, tempE1)
                                        Dim tempEll02 As EllipseControl = If(IsNothing(tempE2), upellipse, tempE2)

                                        Dim newArcCon As ArcControl
                                        ' The fourth argument to AddArcControl is True only for a
                                        ' left-button release; any other button that reaches this
                                        ' point passes False.
                                        If e.ChangedButton = MouseButton.Left Then
                                            newArcCon = AddArcControl(points, Colors.Yellow, Colors.Black, True, tempEll01, tempEll02, True)
                                        Else
                                            newArcCon = AddArcControl(points, Colors.Yellow, Colors.Black, False, tempEll01, tempEll02, True)
                                        End If
                                        If IsNothing(newArcCon) Then
                                            Exit Sub
                                        Else
                                            ' The new arc control is registered with each end's
                                            ' node control, found in NodesPanel by reference; ends
                                            ' whose control is not a child of the panel are
                                            ' skipped.
                                            If Not IsNothing(tempE1) Then
                                                For Each ell As EllipseControl In NodesPanel.Children
                                                    If ell Is tempE1 Then
                                                        ell.AddArcControl(newArcCon)
                                                    End If
                                                Next
                                            End If
                                            If Not IsNothing(tempE2) Then
                                                For Each ell As EllipseControl In NodesPanel.Children
                                                    If ell Is tempE2 Then
                                                        ell.AddArcControl(newArcCon)
                                                    End If
                                                Next
                                            End If
                                            If Not IsNothing(downEllipse) Then
                                                For Each ell As EllipseControl In NodesPanel.Children
                                                    If ell Is downEllipse Then
                                                        ell.AddArcControl(newArcCon)
                                                    End If
                                                Next
                                            End If
                                            If Not IsNothing(upellipse) Then
                                                For Each ell As EllipseControl In NodesPanel.Children
                                                    If ell Is upellipse Then
                                                        ell.AddArcControl(newArcCon)
                                                    End If
                                                Next
                                            End If

                                            ' The AddRecord lists exactly the node controls
                                            ' created for this path, so undo removes them together
                                            ' with the arc and its segments.
                                            If IsNothing(tempE1) AndAlso IsNothing(tempE2) Then
                                                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, newArcCon, newArcCon.Arcs))
                                            ElseIf Not IsNothing(tempE1) AndAlso Not IsNothing(tempE2) Then
                                                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, newArcCon, {tempE1, tempE2}, newArcCon.Arcs))
                                            ElseIf Not IsNothing(tempE1) Then
                                                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, newArcCon, {tempE1}, newArcCon.Arcs))
                                            ElseIf Not IsNothing(tempE2) Then
                                                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, newArcCon, {tempE2}, newArcCon.Arcs))
                                            End If

                                            ' A path started on an existing arc gets its new start
                                            ' node joined to that arc: the new segment is extended
                                            ' by three path widths past its start and intersected
                                            ' with the pressed arc. For example, length 40 and
                                            ' PathWidth 4 give 52. The second block joins a new end
                                            ' node to the arc the path was released on.
                                            If GlobalFunctions.GlobalToolSettings.PathAutoIsect = True Then
                                                If Not IsNothing(MouseDownArcControl) AndAlso Not IsNothing(tempE1) Then
                                                    Dim distance = DistanceBetween(tempN1.ToPoint(), tempN2.ToPoint())
                                                    If Not Double.IsNaN(distance) AndAlso Not Double.IsInfinity(distance) Then
                                                        Dim endPoint = GetExtendedPoint(New Vector2(tempN1.X, tempN1.Y), New Vector2(tempN2.X, tempN2.Y), distance + GlobalFunctions.GlobalDisplaySettings.PathWidth * 3)
                                                        ' The extended segment is intersected with the first
                                                        ' two points of the pressed arc only; the split
                                                        ' happens only when an intersection with finite
                                                        ' coordinates is returned.
                                                        Dim ip = GetIntersectingPoint(tempN1.ToPoint(), New Point(endPoint.X, endPoint.Y), MouseDownArcControl.Points(0), MouseDownArcControl.Points(1))
                                                        If Not IsNothing(ip) AndAlso Not Double.IsNaN(ip.X) AndAlso Not Double.IsNaN(ip.Y) Then
                                                            ' isSplittingArcs is set before DoEvents and the
                                                            ' split, so any release this handler sees while it
                                                            ' is set returns early at the check near the top.
                                                            isSplittingArcs = True
                                                            DoEvents()

                                                            SplitPolyLineAtPoint(MouseDownArcControl, tempE1, ip)
                                                        End If
                                                    End If
                                                End If

                                                ' delimArc is the arc under the release point, so
                                                ' this block joins a newly created end node to the
                                                ' arc the path ended on.
                                                If Not IsNothing(delimArc) AndAlso Not IsNothing(tempE2) Then
                                                    Dim distance = DistanceBetween(tempN1.ToPoint(), tempN2.ToPoint())
                                                    If Not Double.IsNaN(distance) AndAlso Not Double.IsInfinity(distance) Then
                                                        ' The extension here runs from the end point back
                                                        ' through the start point, mirroring the start-side
                                                        ' block above.
                                                        Dim endPoint = GetExtendedPoint(New Vector2(tempN2.X, tempN2.Y), New Vector2(tempN1.X, tempN1.Y), distance + GlobalFunctions.GlobalDisplaySettings.PathWidth * 3)
                                                        Dim ip = GetIntersectingPoint(tempN2.ToPoint(), New Point(endPoint.X, endPoint.Y), delimArc.Points(0), delimArc.Points(1))
                                                        If Not IsNothing(ip) AndAlso Not Double.IsNaN(ip.X) AndAlso Not Double.IsNaN(ip.Y) Then
                                                            isSplittingArcs = True
                                                            DoEvents()

                                                            SplitPolyLineAtPoint(delimArc, tempE2, ip)
                                                        End If
                                                    End If
                                                End If
                                                ' MouseDownArcControl is cleared once both joins are
                                                ' tried, so a later path does not reuse the arc
                                                ' pressed for this one.
                                                MouseDownArcControl = Nothing

                                                ' The worker starts with the new arc control
                                                ' whenever auto-intersection is on, whether or not
                                                ' either split above happened.
                                                MyBusyIndicator.IsBusy = True

                                                SplitArcsBW = New BackgroundWorker()
                                                SplitArcsBW.RunWorkerAsync(newArcCon)
                                            End If
                                        End If
                                    End If

                                    ' The model's arc and node counts are written to the console
                                    ' after each completed drawing release.
                                    Console.WriteLine("Plotter.Arcs.Count: " & Plotter.Arcs.Count())
                                    Console.WriteLine("Plotter.Nodes.Count: " & Plotter.Nodes.Count())
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub


End Class
