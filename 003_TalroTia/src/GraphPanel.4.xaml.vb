' Handles the mouse release on the graph editing canvas, where nodes are EllipseControl children
' of NodesPanel and arcs are ArcControl children of ArcsPanel, both backed by the Plotter model.
' The release is checked against a fixed sequence of cases, and the first case that matches
' returns: ignored sources and modes, the info popup for the current selection, finishing a
' selection box, erasing, finishing a drag, and finally completing a new arc from tempN1 to
' tempN2. Most inputs come from fields that the press and move handlers set, such as
' DidMouseDownOccur, DoDragAll, downEllipse, tempN1, doCreateNewTempN1, MouseDownArcControl,
' _OrigMouseDownPos, SelectBox and EraserBox. This handler then clears or consumes those fields.
' Each edit is pushed to UndoRedoManager as an AddRecord, DeleteRecord or MoveRecord. With
' PathAutoIsect on, the edit may also split arcs and start SplitArcsBW.
Imports System.IO
Imports System.Transactions
Imports Microsoft.Win32
Imports System.Windows.Markup.XamlReader
Imports System.Windows.Markup.XamlWriter
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Media
Imports System.Text.RegularExpressions
Imports System.Windows.Threading
Imports UIControls
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Runtime.Serialization.Json
Imports System.Windows.Media.Animation
Imports TalroTia.ArcControl
Imports CrashReporterDotNET
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Web
Imports WpfCustomFileDialog
Imports Ookii.Dialogs.Wpf
Imports TalroTia.Elevator
Imports TalroTia.ElevatorGroup
Imports TalroTia.GlobalFunctions
Imports Ionic
Imports Ionic.Zip
Imports System.IO.IsolatedStorage
Imports System.Windows.Media.Effects
Imports TalroTia.MapEditNew.MapCalibrationControl

Partial Public Class GraphPanel
    Inherits UserControl

#Region "    Properties"

#End Region

#Region "    Methods"
    '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> Routines to handle the Events
    Private Sub GraphPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp

        ' Releases are processed only in the Normal panel mode, and no shared field is touched in
        ' any other mode.
        If GraphMode <> GraphPanelMode.Normal Then Return

        ' If the release happened anywhere inside a ScrollViewer, it is not a canvas edit and is
        ' dropped by the check below.
        Dim sv As ScrollViewer = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()

        ' The check compares the exact full type name of the original source, so only these four
        ' types are filtered, not types derived from them. Clicks on text, button chrome, scroll
        ' chrome or the panel's own ScrollViewerEx never start an edit.
        If {GetType(TextBlock).FullName,
         GetType(Microsoft.Windows.Themes.ButtonChrome).FullName,
         GetType(Microsoft.Windows.Themes.ScrollChrome).FullName,
         GetType(ScrollViewerEx).FullName}.Contains(e.OriginalSource.GetType.FullName) Then
            Return
        ElseIf Not IsNothing(sv) Then
            Return
        ElseIf e.Handled Then
            Return
        End If

        ' The reported node click is cleared on every Normal-mode release, even one that is
        ' dropped right after by the splitting check.
        EllipseControlReported_ClickedEllipseControl = Nothing

        ' isSplittingArcs is set just before SplitPolyLineAtPoint further down, so releases pumped
        ' by DoEvents during a split end here.
        If isSplittingArcs Then Return

        ' In Pan mode without the forced pan modifier, the empty first branch falls through to
        ' normal handling. Alt, or Pan mode with the forced modifier, counts as panning, and the
        ' release is then ignored unless Shift is held, which leads to the selection box below.
        If GlobalDisplaySettings.Mode = Action.Pan AndAlso
            Not ZoomControl1.ForceZoomViewModifierModePan Then
        ElseIf Keyboard.Modifiers = ModifierKeys.Alt OrElse GlobalDisplaySettings.Mode = Action.Pan Then
            If Keyboard.Modifiers <> ModifierKeys.Shift Then
                Return
            End If
        End If

        ' Both lookups walk up the visual tree from the original source, and either may be
        ' Nothing. Both are Nothing when the release is on empty canvas.
        Dim ellipseCtrl As EllipseControl = CType(e.OriginalSource, DependencyObject).FindAncestor(Of EllipseControl)()
        Dim arcCtrl As ArcControl = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ArcControl)()

        If IsNothing(ellipseCtrl) AndAlso IsNothing(arcCtrl) Then
            ' On empty canvas, a right click with context menus enabled, or info-edit mode, shows
            ' the popup for the current selection. It needs more than one node with no arcs, more
            ' than one arc with no nodes, or at least one of each. Example: three selected nodes
            ' and no arcs give the node popup. A single node with no arcs falls to the Else
            ' branch.
            If (NodeArcContextMenusEnabled AndAlso e.ChangedButton = MouseButton.Right) OrElse
                    GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then
                If selectedNodes.Count > 1 AndAlso
                        selectedArcs.Count = 0 Then
                    ShowNodeInfoPopUpControl(selectedNodes)
                    Return
                ElseIf selectedArcs.Count > 1 AndAlso
                        selectedNodes.Count = 0 Then
                    ShowNodeInfoPopUpControl(selectedArcs)
                    Return
                ElseIf selectedArcs.Count > 0 AndAlso
                        selectedNodes.Count > 0 Then
                    ShowNodeInfoPopUpControl(New NodeArcCollection(selectedArcs, selectedNodes))
                    Return
                Else
                    ' An empty selection or a single item ends the release here without a popup.
                    Return
                End If
            End If
        End If

        ' These modes leave the release to the context menu, the multi-select logic, the POI and
        ' waypoint tools, or the open node popup, so no graph edit happens here.
        If (NodeArcContextMenusEnabled AndAlso e.ChangedButton = MouseButton.Right) Then
            Return 'Context Menu will take care of things
        ElseIf GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then
            Return 'This allows multiple node/arc selection
        ElseIf GlobalDisplaySettings.Mode = Action.POI Then
            Return
        ElseIf GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint Then
            Return
        ElseIf GlobalDisplaySettings.IsNodePopupOpen Then
            Return
        End If

        ' Stores the button that ended this gesture in a field for code outside this handler.
        MouseUpChangedButton = e.ChangedButton

        isDragging = False

        'OK, first seeing if either no control key has been pressed or 
        'seeing if the an arc needs to be removed, and if not then check on if any nodes
        'need to be selected or removed.

        '+++++++ First, let's do the Node Selection Box and Erase Box for missed nodes and Arcs 20110805

        If Not SelectBox.Equals(New Rect) OrElse
            Keyboard.Modifiers = ModifierKeys.Shift OrElse
            GlobalDisplaySettings.Mode = Action.SelectCursor Then
            ' The block is entered when a box was drawn, Shift is held or the selection cursor is
            ' active, but only left and right releases change the selection. Middle releases fall
            ' through to the eraser.
            If e.ChangedButton = MouseButton.Left OrElse e.ChangedButton = MouseButton.Right Then
                If Not IsNothing(ellipseCtrl) OrElse
                    Not IsNothing(arcCtrl) OrElse
                    Not IsNothing(ArcControlReported_ClickedArcControl) Then
                    ' A plain click with a zero-size box on a node or arc, or while an arc has
                    ' reported a click, keeps the existing selection. Only the reported arc is
                    ' reset.
                    If SelectBox.Width = 0 AndAlso SelectBox.Height = 0 Then
                        ArcControlReported_ClickedArcControl = Nothing
                        Return
                    End If
                End If

                ArcControlReported_ClickedArcControl = Nothing

                ' The selection is replaced, not extended: both lists are emptied and rebuilt from
                ' the controls the box touches.
                selectedNodes.Clear()
                selectedArcs.Clear()

                Dim NodeRect As Rect

                ' SelectionToolMode decides which panels are scanned, and NodesAndArcs scans both.
                If GlobalToolSettings.SelectionToolMode = SelectionToolMode.NodesOnly OrElse
                    GlobalToolSettings.SelectionToolMode = SelectionToolMode.NodesAndArcs Then

                    Debug.WriteLine("Select Box Coordinates: (x,y)=({0},{1}); Size: (w,h) = ({2},{3})", SelectBox.X, SelectBox.Y, SelectBox.Width, SelectBox.Height) '20110901
                    For Each nc In NodesPanel.Children
                        Dim nCtrl = DirectCast(nc, EllipseControl)

                        ' Node bounds come from the Canvas position and control size, and any
                        ' overlap selects the node, not only full containment. Example: a box at
                        ' (0,0) sized 10x10 and a node at (8,8) sized 6x6 overlap, so the node
                        ' turns red. A box with zero width or height deselects every node.
                        If SelectBox.Width > 0 AndAlso SelectBox.Height > 0 Then
                            NodeRect = New Rect(Canvas.GetLeft(nCtrl), Canvas.GetTop(nCtrl), nCtrl.Width, nCtrl.Height)
                            If SelectBox.IntersectsWith(NodeRect) Then

                                nCtrl.Fill = Brushes.Red
                                nCtrl.Selected = True

                                selectedNodes.Add(nCtrl)

                            Else

                                nCtrl.Selected = False
                                ' Re-binding the fill replaces the local red brush set on
                                ' selection with the display-settings brush again.
                                nCtrl.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

                            End If
                        Else
                            nCtrl.Selected = False
                            nCtrl.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                        End If
                    Next
                End If

                ' ArsOnly is the arc-only value of SelectionToolMode and limits the scan to
                ' ArcsPanel.
                If GlobalToolSettings.SelectionToolMode = SelectionToolMode.ArsOnly OrElse
                    GlobalToolSettings.SelectionToolMode = SelectionToolMode.NodesAndArcs Then

                    Debug.WriteLine("Select Box Coordinates: (x,y)=({0},{1}); Size: (w,h) = ({2},{3})", SelectBox.X, SelectBox.Y, SelectBox.Width, SelectBox.Height) '20110901
                    For Each ac In ArcsPanel.Children
                        Dim aCtrl = DirectCast(ac, ArcControl)

                        If SelectBox.Width > 0 AndAlso SelectBox.Height > 0 Then
                            ' An arc is hit-tested against the line it currently shows:
                            ' Selectedshdwln when selected, shdwln otherwise. Its bounds come from
                            ' that line's rendered geometry with a 1-unit pen.
                            If aCtrl.Selected Then
                                If SelectBox.IntersectsWith(aCtrl.Selectedshdwln.RenderedGeometry.GetRenderBounds(
                                        New System.Windows.Media.Pen(Brushes.Black, 1))) Then
                                    aCtrl.ColorBrush = Brushes.Red
                                    aCtrl.Selected = True
                                    ' The Contains check keeps an arc from being listed twice in
                                    ' selectedArcs.
                                    If Not selectedArcs.Contains(aCtrl) Then
                                        selectedArcs.Add(aCtrl)
                                    End If
                                Else
                                    aCtrl.Selected = False
                                    aCtrl.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                                End If
                            Else
                                If SelectBox.IntersectsWith(aCtrl.shdwln.RenderedGeometry.GetRenderBounds(
                                        New System.Windows.Media.Pen(Brushes.Black, 1))) Then
                                    aCtrl.ColorBrush = Brushes.Red
                                    aCtrl.Selected = True
                                    If Not selectedArcs.Contains(aCtrl) Then
                                        selectedArcs.Add(aCtrl)
                                    End If
                                Else
                                    aCtrl.Selected = False
                                    aCtrl.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                                End If
                            End If
                        Else
                            aCtrl.Selected = False
                            aCtrl.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                        End If
                    Next
                End If

                'SelectBox hides after a selection box is checked above
                'This helps hide the dashed rectangle
                Me.SelectBox = New Rect
                ' Resetting both boxes to an empty Rect hides the dashed rectangles, so the next
                ' release enters the selection block only through Shift or the selection cursor.
                Me.EraserBox = New Rect
                Return
            End If
        End If

        '+++++++ Erase Box

        If e.ChangedButton = MouseButton.Middle OrElse
            GlobalDisplaySettings.Mode = Action.Eraser _
            Then
            ' The middle button erases in any mode except the listed ones. In Eraser mode, left
            ' and right releases reach this point only if the selection block above did not take
            ' them.
            If GlobalDisplaySettings.Mode <> Action.NodeArcInfoEdit AndAlso
            GlobalDisplaySettings.Mode <> Action.Route AndAlso
            GlobalDisplaySettings.Mode <> Action.POI AndAlso
            GlobalDisplaySettings.Mode <> Action.Pan AndAlso
            GlobalDisplaySettings.Mode <> Action.ToggleNodeWayPoint Then

                ' A drawn eraser box deletes every node and arc it touches in one call. Without a
                ' box, only the single arc or node under the pointer is deleted.
                If Not EraserBox.Equals(New Rect) AndAlso
                    EraserBox.Width > 0 AndAlso EraserBox.Height > 0 Then

                    Dim NodeRect As Rect
                    Dim EraserArcIdxList As New List(Of ArcControl)
                    Dim EraserNodeIdxList As New List(Of EllipseControl)

                    ' Nodes use the same Canvas-rectangle overlap test as the selection box.
                    For Each nc In NodesPanel.Children
                        Dim nCtrl = DirectCast(nc, EllipseControl)
                        NodeRect = New Rect(Canvas.GetLeft(nCtrl), Canvas.GetTop(nCtrl), nCtrl.Width, nCtrl.Height)
                        If EraserBox.IntersectsWith(NodeRect) Then EraserNodeIdxList.Add(nCtrl)
                    Next

                    Dim SelArcRect As Rect
                    Dim ArcRect As Rect

                    For Each ac In ArcsPanel.Children
                        Dim aCtrl = DirectCast(ac, ArcControl)
                        SelArcRect = aCtrl.Selectedshdwln.RenderedGeometry.GetRenderBounds(
                                    New System.Windows.Media.Pen(Brushes.Black, 1))
                        ArcRect = aCtrl.shdwln.RenderedGeometry.GetRenderBounds(
                                    New System.Windows.Media.Pen(Brushes.Black, 1))
                        ' Arcs are tested against their shown line, as in the selection box.
                        If aCtrl.Selected Then
                            If EraserBox.IntersectsWith(aCtrl.Selectedshdwln.RenderedGeometry.GetRenderBounds(
                                   New System.Windows.Media.Pen(Brushes.Black, 1))) Then EraserArcIdxList.Add(aCtrl)
                        Else
                            If EraserBox.IntersectsWith(aCtrl.shdwln.RenderedGeometry.GetRenderBounds(
                                   New System.Windows.Media.Pen(Brushes.Black, 1))) Then EraserArcIdxList.Add(aCtrl)
                        End If
                    Next

                    ' Both lists go to DeleteEllipseControls_ArcControls in one call, and the
                    ' removal happens there.
                    DeleteEllipseControls_ArcControls(EraserNodeIdxList, EraserArcIdxList)
                Else
                    Dim NodeDeleted = False
                    Dim ArcsDeleted = False

                    ' Both flags stay set after this release. The next release that reaches the
                    ' doIgnoreMouseUp check below only clears the arc preview and resets the flag.
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    If Not IsNothing(arcCtrl) Then

                        ' The Arc objects are collected as they leave the Plotter, so the
                        ' DeleteRecord holds every arc removed with the control. The control is
                        ' marked IsDeleted once it is out of the panel.
                        Dim rArcsLst As New List(Of Arc)
                        Dim clickedArcCtrl As ArcControl = arcCtrl
                        For Each a In clickedArcCtrl.Arcs
                            rArcsLst.Add(a)
                            Plotter.RemoveArc(a)
                        Next
                        ArcsPanel.Children.Remove(clickedArcCtrl)
                        clickedArcCtrl.IsDeleted = True
                        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, clickedArcCtrl, rArcsLst))
                        ArcsDeleted = True

                        ' Returning here skips the EraserBox reset further down.
                        Return
                    ElseIf Not TypeOf e.OriginalSource Is Grid AndAlso
                            Not IsNothing(ellipseCtrl) Then

                        ' A vertical-lift waypoint also belongs to an elevator group, so it is
                        ' deleted only after the user confirms the warning.
                        If ellipseCtrl.IsVerticalLift Then

                            Dim elevatorType = "elevator"
                            ' The article matches the noun: "an elevator", "an escalator", "a
                            ' staircase". The staircase test runs last, so it wins when both flags
                            ' are set.
                            Dim articleToUse = "an "
                            If ellipseCtrl.IsEscalator Then elevatorType = "escalator"
                            If ellipseCtrl.IsStaircase Then
                                elevatorType = "staircase"
                                articleToUse = "a "
                            End If

                            Dim result = Xceed.Wpf.Toolkit.MessageBox.Show(
                                    "The selected waypoint is part of " & articleToUse & elevatorType & " group and will be removed " &
                                    "from the associated " & elevatorType & " group if you continue." & vbNewLine & vbNewLine &
                                    "This action cannot be undone.  Do you want to continue?",
                                    "Confirm Delete Waypoint", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning)

                            ' Any answer other than Yes cancels the delete and clears the drag
                            ' target.
                            If result <> MessageBoxResult.Yes Then
                                DraggingEllipseEx = Nothing
                                Return
                            End If

                            ' Groups and elevators are scanned backward, so indexes stay valid if
                            ' DeleteThisElevator shrinks the lists. An entry matches by stored id
                            ' or by reference. The first match is deleted and both loops exit, so
                            ' at most one entry is removed.
                            For vlgctr = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                                Dim eg = CurrentlySelectedBuilding.ElevatorGroups(vlgctr)
                                Dim foundEllipse = False

                                For vlictr = eg.Elevators.Count - 1 To 0 Step -1
                                    Dim vl = eg.Elevators(vlictr)
                                    If vl.EllipseControlTrueId = ellipseCtrl.ID OrElse
                                            vl.TrueEllipseControl Is ellipseCtrl Then

                                        vl.DeleteThisElevator()

                                        foundEllipse = True
                                        Exit For
                                    End If
                                Next

                                If foundEllipse Then Exit For
                            Next

                            ' Clearing the flag stops the node from being treated as a lift from
                            ' now on.
                            ellipseCtrl.IsVerticalLift = False

                        End If

                        Dim rArcsLst As New List(Of Arc)

                        ' DraggingEllipseEx is set only if the clicked node really is a child of
                        ' NodesPanel, and it then serves as the deletion target.
                        For Each n In NodesPanel.Children
                            If n Is ellipseCtrl Then
                                DraggingEllipseEx = n
                                Exit For
                            End If
                        Next

                        ' The node's attached arc controls are walked backward, in case removal
                        ' shrinks ArcControls. Each one is removed from the Plotter and from
                        ' ArcsPanel.
                        For ctr = DraggingEllipseEx.ArcControls.Count - 1 To 0 Step -1
                            Dim nodeArcCtrl As ArcControl = DraggingEllipseEx.ArcControls(ctr)
                            For Each a In nodeArcCtrl.Arcs
                                rArcsLst.Add(a)
                                Plotter.RemoveArc(a)
                            Next
                            ArcsPanel.Children.Remove(nodeArcCtrl)
                            nodeArcCtrl.IsDeleted = True
                            ArcsDeleted = True
                        Next

                        ' The node leaves the Plotter and the panel only after its arcs. One
                        ' DeleteRecord holds the node together with every arc removed with it.
                        Plotter.RemoveNode(DraggingEllipseEx.Node)
                        NodesPanel.Children.Remove(DraggingEllipseEx)
                        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, DraggingEllipseEx, rArcsLst))
                        NodeDeleted = True
                        DraggingEllipseEx = Nothing
                    End If
                End If

                'EraserBox hides after a selection box is checked above
                'This helps hide the dashed rectangle
                Me.EraserBox = New Rect
                Return
            End If
        End If

        ' Any release that reaches the arc-drawing stage clears the reported arc click.
        ArcControlReported_ClickedArcControl = Nothing

        '++++++++ Handling Waypoints and Attachment Lines Here

        If Not DidMouseDownOccur Then Return

        ' The flag is consumed, so each press is handled by one release, and a release with no
        ' press on this panel does nothing.
        DidMouseDownOccur = False

        ' A release directly on GraphPanel_1, or on a source other than the panel, a node or an
        ' arc, cancels the pending arc. The dash line and both temporary spots are hidden.
        If e.OriginalSource Is GraphPanel_1 Then
            hideDashLine()
            tempSpot1.Visibility = Windows.Visibility.Hidden
            tempSpot2.Visibility = Windows.Visibility.Hidden
            doIgnoreMouseUp = False
            Return
        Else
            If Not TypeOf e.Source Is GraphPanel AndAlso
                Not TypeOf e.Source Is EllipseControl AndAlso
                Not TypeOf e.Source Is ArcControl Then
                hideDashLine()
                tempSpot1.Visibility = Windows.Visibility.Hidden
                tempSpot2.Visibility = Windows.Visibility.Hidden
                doIgnoreMouseUp = False
                Return
            End If
        End If

        ' IsChecked is nullable, and Nothing is treated as unchecked.
        If If(TglBtnRouteTest.IsChecked, False) Then
            Return 'Route editing dialog box will appear when you left-mouse up (in mouse_Down())
        End If

        ' After an erase click the flag is still set, so this release only clears the preview and
        ' the flag.
        If doIgnoreMouseUp Then
            hideDashLine()
            tempSpot1.Visibility = Windows.Visibility.Hidden
            tempSpot2.Visibility = Windows.Visibility.Hidden
            doIgnoreMouseUp = False
            Return
        End If

        ' The drag is finished here. The displacement is the release point minus the press point
        ' in ZoomControlContentBase coordinates. Example: a press at (100,50) and a release at
        ' (130,40) give a MoveRecord of (30,-10).
        If DoDragAll Then
            Dim newPos As Point = e.GetPosition(ZoomControlContentBase)
            Dim newMove As Vector = newPos - _OrigMouseDownPos
            Dim counter = ArcsPanel.Children.Count

            ' For a single dragged node, the move is recorded before UpdateNodePos commits the
            ' node's position.
            If Not IsNothing(DraggingEllipseEx) Then

                UndoRedoManager.SetStateForUndoRedo(New MoveRecord(newMove.X, newMove.Y, DraggingEllipseEx))
                If Not DraggingEllipseEx.UpdateNodePos Then
                    Dim errormessage = ""
                End If

                ' With PathAutoIsect on, SplitArcsBW is started with the dragged node and the busy
                ' indicator is shown. This is skipped when every node is selected, because moving
                ' all nodes by the same vector cannot create new crossings.
                If GlobalToolSettings.PathAutoIsect Then
                    If Not IsNothing(DraggingEllipseEx) OrElse selectedNodes.Count Then
                        If selectedNodes.Count <> NodesPanel.Children.Count Then
                            MyBusyIndicator.IsBusy = True
                            SplitArcsBW = New BackgroundWorker

                            SplitArcsBW.RunWorkerAsync(DraggingEllipseEx)
                        End If
                    End If
                End If

            Else

                ' For a group drag, the MoveRecord covers the selected nodes, or every node when
                ' none are selected. UpdateNodePos then runs on every node in the panel
                ' regardless.
                If selectedNodes.Count > 0 Then
                    UndoRedoManager.SetStateForUndoRedo(New MoveRecord(newMove.X, newMove.Y, selectedNodes))
                Else

                    UndoRedoManager.SetStateForUndoRedo(New MoveRecord(newMove.X, newMove.Y, NodesPanel.Children))
                End If

                For Each nc In NodesPanel.Children
                    Dim e77 = DirectCast(nc, EllipseControl)
                    If Not e77.UpdateNodePos Then
                        Dim errormessage = ""
                    End If
                Next

                If GlobalToolSettings.PathAutoIsect Then
                    If Not IsNothing(DraggingEllipseEx) OrElse selectedNodes.Count Then
                        If selectedNodes.Count <> NodesPanel.Children.Count Then
                            MyBusyIndicator.IsBusy = True
                            If selectedNodes.Count = 0 Then
                                SplitArcsBW = New BackgroundWorker

                                SplitArcsBW.RunWorkerAsync()
                            Else
                                SplitArcsBW = New BackgroundWorker

                                SplitArcsBW.RunWorkerAsync(selectedNodes)
                            End If
                        End If
                    End If
                End If

            End If

            Dim dateTime As Date = Now
            Dim dateTick = dateTime.Ticks

            ' The drag and endpoint fields are cleared, so the next press starts from a clean
            ' state.
            DraggingEllipseEx = Nothing
            DoDragAll = False

            downEllipse = Nothing
            upellipse = Nothing

            ' NodeMovingStopped is raised here only while SplitArcsBW is Nothing.
            If IsNothing(SplitArcsBW) Then
                GlobalEventThingy.Raise_NodeMovingStopped_Event()
            End If

            ' Moving nodes changes arc geometry, so the arrow dashes are redrawn on every arc.
            For Each ac In ArcsPanel.Children
                Dim acc = DirectCast(ac, ArcControl)
                acc.DrawArrowDashes()
            Next

            Dim main = CType(My.Application.MainWindow, HomeWindow2)

            ' AutoClose is set before IsOpen goes False.
            If main.InfoBarControl1.IsOpen Then
                main.InfoBarControl1.AutoClose = True
                main.InfoBarControl1.IsOpen = False
                'Always place an IsOpen = False after an iinfobarcontrol text value change
            End If

            Return
        End If

        ' From here the release ends a new arc. tempN1 is the start point captured at the press,
        ' and tempN2 becomes the end point.
        hideDashLine()
        tempSpot1.Visibility = Windows.Visibility.Hidden
        tempSpot2.Visibility = Windows.Visibility.Hidden

        Dim mDwnPos As Point = e.GetPosition(ZoomControlContentBase)

        ' A release on the same arc that was pressed, but at a different point, is treated as
        ' moving along that arc, so no arc is created.
        If Not IsNothing(arcCtrl) AndAlso _
            Not IsNothing(MouseDownArcControl) AndAlso _
            arcCtrl Is MouseDownArcControl AndAlso _
            mDwnPos <> _OrigMouseDownPos Then
            Return
        End If

        ' A release on the node that was pressed does not create an arc from the node to itself.
        If Not IsNothing(ellipseCtrl) AndAlso
           ellipseCtrl Is downEllipse Then Return

        ' Ending on an existing node, other than the temporary preview spots, puts tempN2 at that
        ' node's center, and no end node is created. Example: a node at X=100, Y=200, sized 10x10
        ' gives (105,205).
        If Not IsNothing(ellipseCtrl) AndAlso
            ellipseCtrl IsNot tempSpot1 AndAlso
            ellipseCtrl IsNot tempSpot2 Then

            doCreateNewTempN2 = False
            Dim e44 As EllipseControl = ellipseCtrl
            upellipse = e44

            Dim xx = e44.X + e44.Width / 2
            Dim yy = e44.Y + e44.Height / 2

            tempN2 = New Node(xx, yy, 0)

        Else

            ' Ending on empty space puts tempN2 at the pointer. An existing tempN2 object is
            ' reused rather than replaced.
            doCreateNewTempN2 = True

            If IsNothing(tempN2) Then
                tempN2 = New Node(mDwnPos.X, mDwnPos.Y, 0)
            Else
                tempN2.ChangeXYZ(mDwnPos.X, mDwnPos.Y, 0)
            End If

            ' When diagonal edges are not allowed, SnapToAngle is given tempN1, the pointer
            ' position and 45. A non-Nothing result replaces the end point, and Nothing keeps the
            ' raw pointer position.
            If Not GlobalToolSettings.PathAllowDiagEdge Then
                Dim snappedNode = SnapToAngle(tempN1, New Node(mDwnPos.X, mDwnPos.Y, 0), 45)
                If Not IsNothing(snappedNode) Then
                    tempN2.ChangeXYZ(snappedNode.X, snappedNode.Y, 0)
                End If
            End If
        End If

        'Determine if path already exists between tempN1 and tempN2
        If doCreateNewTempN1 AndAlso doCreateNewTempN2 Then
            ' If both endpoints are new and equal, creating the second node would stack two nodes
            ' at one spot, so only the first is created.
            If Not IsNothing(tempN1) AndAlso
                Not IsNothing(tempN2) Then
                If tempN1.Equals(tempN2) Then doCreateNewTempN2 = False
            End If
        End If

        'Add node only if node does not exist
        'It's better to send in a flag than intercept the return code because you
        'don't know the context in which AddNodeControl is invoked

        If Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) Then

            ' New nodes are suppressed only when the Plotter already has nodes at both positions.
            Dim nodeObj1 = Plotter.getNode(tempN1.X, tempN1.Y)
            Dim nodeObj2 = Plotter.getNode(tempN2.X, tempN2.Y)

            If Not IsNothing(nodeObj1) AndAlso Not IsNothing(nodeObj2) Then
                doCreateNewTempN1 = False
                doCreateNewTempN2 = False
            End If
        End If

        Dim ePoint1 As EllipseControl = Nothing, ePoint2 As EllipseControl = Nothing

        ' A new start node is green and a new end node is red. If AddNodeControl returns Nothing,
        ' that endpoint simply stays missing.
        If doCreateNewTempN1 AndAlso Not IsNothing(tempN1) Then
            ePoint1 = AddNodeControl(NodesPanel, tempN1, Colors.Green, False, False, True)
            If IsNothing(ePoint1) Then
                Dim StopForNowError = ""
            End If
        End If

        If doCreateNewTempN2 AndAlso Not IsNothing(tempN2) Then
            ePoint2 = AddNodeControl(NodesPanel, tempN2, Colors.Red, False, False, True)
            If IsNothing(ePoint2) Then
                Dim StopForNowError = ""
            End If
        End If

        ' When no arc can be made, because an endpoint is missing or both are equal, the lone new
        ' node is recorded for undo. The start node takes precedence.
        If IsNothing(tempN1) OrElse IsNothing(tempN2) OrElse tempN1.Equals(tempN2) Then
            If Not IsNothing(ePoint1) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, ePoint1, True))
            ElseIf Not IsNothing(ePoint2) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, ePoint2, True))
            End If
        End If

        Dim originalSource = e.OriginalSource
        Dim source = e.Source

        If Not IsNothing(tempN1) AndAlso Not IsNothing(tempN2) AndAlso Not tempN1.Equals(tempN2) Then
            ' The arc is a straight two-point line from tempN1 to tempN2.
            Dim ArcCtrlLinksPCol As New System.Windows.Media.PointCollection

            ArcCtrlLinksPCol.Add(tempN1.ToPoint())
            ArcCtrlLinksPCol.Add(tempN2.ToPoint())

            ' Each end is the new node control if one was created. Otherwise it is the pressed
            ' node (downEllipse) or the released node (upellipse).
            Dim sNode = If(IsNothing(ePoint1), downEllipse, ePoint1)
            Dim eNode = If(IsNothing(ePoint2), upellipse, ePoint2)

            Dim arcCurve As ArcControl
            ' Only the fourth argument to AddArcControl differs between the left button and the
            ' other buttons.
            If e.ChangedButton = MouseButton.Left Then
                arcCurve = AddArcControl(ArcCtrlLinksPCol, Colors.Yellow, Colors.Black, True, sNode, eNode, True, False)
            Else 'Fake Arc Control just to create an unconnected arc
                arcCurve = AddArcControl(ArcCtrlLinksPCol, Colors.Yellow, Colors.Black, False, sNode, eNode, True, False)
            End If

            ' If AddArcControl returns Nothing, no node is linked and no undo record is made, but
            ' any new nodes created above remain.
            If IsNothing(arcCurve) Then Return

            'Associate node with arc
            If Not IsNothing(ePoint1) Then
                For Each n In NodesPanel.Children
                    If n Is ePoint1 Then
                        Dim ee4 = DirectCast(n, EllipseControl)
                        ee4.AddArcControl(arcCurve)
                    End If
                Next
            End If

            If Not IsNothing(ePoint2) Then
                For Each n In NodesPanel.Children
                    If n Is ePoint2 Then
                        Dim ee4 = DirectCast(n, EllipseControl)
                        ee4.AddArcControl(arcCurve)
                    End If
                Next
            End If

            If Not IsNothing(downEllipse) Then
                For Each n In NodesPanel.Children
                    If n Is downEllipse Then
                        Dim ee4 = DirectCast(n, EllipseControl)
                        ee4.AddArcControl(arcCurve)
                    End If
                Next
            End If

            If Not IsNothing(upellipse) Then
                For Each n In NodesPanel.Children
                    If n Is upellipse Then
                        Dim ee4 = DirectCast(n, EllipseControl)
                        ee4.AddArcControl(arcCurve)
                    End If
                Next
            End If

            ' The AddRecord variant depends on which endpoints are new, so the record holds the
            ' arc, its Arc objects and exactly the nodes this release created.
            If IsNothing(ePoint1) AndAlso IsNothing(ePoint2) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, arcCurve, arcCurve.Arcs))
            ElseIf Not IsNothing(ePoint1) AndAlso Not IsNothing(ePoint2) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, arcCurve, {ePoint1, ePoint2}, arcCurve.Arcs))
            ElseIf Not IsNothing(ePoint1) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, arcCurve, {ePoint1}, arcCurve.Arcs))
            ElseIf Not IsNothing(ePoint2) Then
                UndoRedoManager.SetStateForUndoRedo(New AddRecord(Me, arcCurve, {ePoint2}, arcCurve.Arcs))
            End If

            ' With PathAutoIsect on, a new end node released onto an arc triggers a split. The new
            ' line is extended past tempN2 by its length plus three path widths and intersected
            ' with that arc's first segment, Points(0) to Points(1). Example: a length of 40 and a
            ' PathWidth of 5 pass CInt(55).
            If GlobalToolSettings.PathAutoIsect Then

                If Not IsNothing(arcCtrl) AndAlso Not IsNothing(ePoint2) Then
                    Dim distBetween = DistanceBetween(tempN1.ToPoint, tempN2.ToPoint)
                    If Double.IsNaN(distBetween) OrElse Double.IsInfinity(distBetween) Then
                        Dim StopForNowError = ""
                    Else
                        'Extend the current arc until it meets the line arc of the existing arcflag
                        Dim extPnt = GetExtendedPoint(New Vector2(tempN1.X, tempN1.Y),
                                                      New Vector2(tempN2.X, tempN2.Y),
                                                      CInt(distBetween +
                                                              GlobalDisplaySettings.PathWidth * 3))

                        Dim intersectingPoint = GetIntersectingPoint(tempN1.ToPoint, New Point(extPnt.X, extPnt.Y), arcCtrl.Points(0), arcCtrl.Points(1))
                        If IsNothing(intersectingPoint) OrElse
                            Double.IsNaN(intersectingPoint.X) OrElse
                                            Double.IsNaN(intersectingPoint.Y) Then
                            Dim StopNowError = ""
                        Else
                            ' isSplittingArcs is set before DoEvents, so any release pumped during
                            ' the split returns at the top of this handler.
                            isSplittingArcs = True
                            GlobalFunctions.DoEvents()
                            SplitPolyLineAtPoint(arcCtrl, ePoint2, intersectingPoint)
                        End If
                    End If
                End If

                ' The mirror case applies to the start: the line is extended backward through
                ' tempN1 and intersected with the arc that was pressed, which is then split at the
                ' new start node.
                If Not IsNothing(MouseDownArcControl) AndAlso Not IsNothing(ePoint1) Then
                    Dim distBetween = DistanceBetween(tempN1.ToPoint, tempN2.ToPoint)
                    If Double.IsNaN(distBetween) OrElse Double.IsInfinity(distBetween) Then
                        Dim StopForNowError = ""
                    Else
                        'Extend the current line until it meets the line arc of the existing arcflag 20121127
                        Dim extPnt = GetExtendedPoint(New Vector2(tempN2.X, tempN2.Y),
                                                      New Vector2(tempN1.X, tempN1.Y),
                                                      CInt(distBetween +
                                                              GlobalDisplaySettings.PathWidth * 3))
                        Dim intersectingPoint = GetIntersectingPoint(tempN2.ToPoint, New Point(extPnt.X, extPnt.Y), MouseDownArcControl.Points(0), MouseDownArcControl.Points(1))
                        If IsNothing(intersectingPoint) OrElse _
                            Double.IsNaN(intersectingPoint.X) OrElse _
                            Double.IsNaN(intersectingPoint.Y) Then
                            Dim StopNowError = ""
                        Else
                            isSplittingArcs = True
                            GlobalFunctions.DoEvents()
                            SplitPolyLineAtPoint(MouseDownArcControl, ePoint1, intersectingPoint)
                        End If
                    End If
                End If

                ' Clearing the pressed arc keeps a later release from splitting it again.
                MouseDownArcControl = Nothing

                ' Whenever PathAutoIsect is on, SplitArcsBW is started with the new arc, whether
                ' or not a split happened above.
                MyBusyIndicator.IsBusy = True
                SplitArcsBW = New BackgroundWorker

                SplitArcsBW.RunWorkerAsync(arcCurve)
            End If
        End If

        ' The Plotter arc and node counts are written to the console after each arc-drawing
        ' release that reaches this point.
        Console.WriteLine("Plotter.Arcs.Count: " & Plotter.Arcs.Count)
        Console.WriteLine("Plotter.Nodes.Count: " & Plotter.Nodes.Count)
    End Sub
    '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<< Routines to handle the Events
#End Region

End Class
