' Keeps the window's graph area and toolbox in step: held modifier keys switch a temporary tool on
' whichever graph panel is shown, and toolbox events swap the panel hosted in GraphGrid. Building,
' campus and floor selection first remove the hosted panels, detaching their zoom, undo/redo and
' node pop-up handlers, and only then attach those handlers to the new panel and add it. The
' entrance and elevator editors take over GraphGrid and lock the campus, building or floors while
' open. Their hide methods release only locks on saved items. Key-down sets a tool and key-up
' reverts it, so the two handlers must stay symmetric.
Imports CrashReporterDotNET
Imports Odyssey
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Threading
Imports UIControls
Imports Ookii.Dialogs.Wpf
Imports TalroTia.GlobalFunctions
Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "Variables"
#End Region

#Region "Controls"
#End Region

#Region "Handlers"
    ''' <summary>
    ''' Runs as a tunnelling event on the window, before child controls see the key.
    ''' Keyboard.Modifiers is compared with "=", so only a single modifier held alone counts;
    ''' Ctrl+Shift matches no branch and changes nothing.
    ''' </summary>
    Private Sub HomeWindow2_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        Try
            ' With no loaded project there are no graph panels to switch, so every key is ignored.
            If IsNothing(MyProjectData) OrElse (MyProjectData.IsProjectLoaded = False) Then Exit Sub

            If GlobalDisplaySettings.Mode = Action.Entrance Then
                ' In entrance mode GraphGrid's first child is the CampusToBuildingEntrancePanel
                ' that ShowEntranceEditor adds after clearing the grid. Its campus and floor
                ' containers are checked separately because either may still be empty.
                If GraphGrid.Children.Count > 0 AndAlso GraphGrid.Children(0) IsNot Nothing AndAlso TypeOf GraphGrid.Children(0) Is CampusToBuildingEntrancePanel Then
                    Dim EntrancePanel As CampusToBuildingEntrancePanel = DirectCast(GraphGrid.Children(0), CampusToBuildingEntrancePanel)
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        If ToolBoxCursorHelper(False) <> "PanTool" Then ToolBoxCursorHelper(False) = "PanTool"
                        If EntrancePanel.GridCampusContainer.Children.Count > 0 Then
                            ' DirectCast expects the container's first child to be a GraphPanel;
                            ' anything else throws and the exception is discarded by the outer
                            ' Catch.
                            Dim GP As GraphPanel = DirectCast(EntrancePanel.GridCampusContainer.Children(0), GraphPanel)
                            GP.ZoomControl1.ForceZoomViewModifierModePan = True
                        End If
                        If EntrancePanel.GridFloorContainer.Children.Count > 0 Then
                            Dim GP As GraphPanel = DirectCast(EntrancePanel.GridFloorContainer.Children(0), GraphPanel)
                            GP.ZoomControl1.ForceZoomViewModifierModePan = True
                        End If
                    ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                        If ToolBoxCursorHelper(False) <> "ZoomTool" Then ToolBoxCursorHelper(False) = "ZoomTool"
                        If EntrancePanel.GridCampusContainer.Children.Count > 0 Then
                            Dim GP As GraphPanel = DirectCast(EntrancePanel.GridCampusContainer.Children(0), GraphPanel)
                            GP.ZoomControl1.ForceZoomViewModifierModePan = False
                        End If
                        If EntrancePanel.GridFloorContainer.Children.Count > 0 Then
                            Dim GP As GraphPanel = DirectCast(EntrancePanel.GridFloorContainer.Children(0), GraphPanel)
                            GP.ZoomControl1.ForceZoomViewModifierModePan = False
                        End If
                    End If

                End If
            End If

            ' The entrance block above runs before this check, so Ctrl/Alt pan and zoom still work
            ' in the entrance editor while IgnoreKeyStrokes is set.
            If IgnoreKeyStrokes Then Exit Sub
            If GlobalDisplaySettings.Mode <> Action.Elevator Then
                Dim GraphPanel As GraphPanel = Nothing

                ' GetGraphPanel is called only when Shift, Ctrl or Alt is held alone; for any
                ' other key GraphPanel stays Nothing and nothing below changes.
                If Keyboard.Modifiers = ModifierKeys.Shift OrElse Keyboard.Modifiers = ModifierKeys.Control OrElse Keyboard.Modifiers = ModifierKeys.Alt Then
                    GraphPanel = GetGraphPanel()
                End If

                If Not IsNothing(GraphPanel) Then
                    If Keyboard.Modifiers = ModifierKeys.Shift Then
                        ' Shift selects the selection tool and also enables node and arc context
                        ' menus.
                        GlobalFunctions.NodeArcContextMenusEnabled = True
                        If ToolBoxCursorHelper(False) <> "SelectionTool" Then ToolBoxCursorHelper(False) = "SelectionTool"
                        GraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    ElseIf Keyboard.Modifiers = ModifierKeys.Control Then
                        If ToolBoxCursorHelper(False) <> "MoveTool" Then ToolBoxCursorHelper(False) = "MoveTool"
                        GraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                        If ToolBoxCursorHelper(False) <> "ZoomTool" Then ToolBoxCursorHelper(False) = "ZoomTool"
                        GraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    End If
                    Exit Sub
                End If
            Else
                If GlobalDisplaySettings.Mode = Action.Elevator Then
                    Dim MultiFloorGraphPanel = GetElevatorGraphPanel()
                    If Not IsNothing(MultiFloorGraphPanel) Then
                        If Keyboard.Modifiers = ModifierKeys.Control Then
                            If ToolBoxCursorHelper(False) <> "PanTool" Then ToolBoxCursorHelper(False) = "PanTool"
                            MultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
                        ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                            If ToolBoxCursorHelper(False) <> "ZoomTool" Then ToolBoxCursorHelper(False) = "ZoomTool"
                            MultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Undoes what PreviewKeyDown set: reverts the tool and clears forced panning, then restores
    ''' panning when the display mode is Pan. It also forwards the key to the POI manager and the
    ''' elevator panel.
    ''' </summary>
    Private Sub HomeWindow2_PreviewKeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            If IsNothing(MyProjectData) OrElse (MyProjectData.IsProjectLoaded = False) Then Exit Sub
            If (GlobalDisplaySettings.Mode = Action.Entrance) Then
                ' The entrance-mode revert runs before the IgnoreKeyStrokes check, so releasing
                ' Ctrl or Alt there always drops the temporary pan or zoom tool.
                ToolBoxCursorHelper(False) = "Revert"
                If GraphGrid.Children.Count > 0 AndAlso GraphGrid.Children(0) IsNot Nothing AndAlso TypeOf GraphGrid.Children(0) Is CampusToBuildingEntrancePanel Then
                    Dim EntrancePanel As CampusToBuildingEntrancePanel = DirectCast(GraphGrid.Children(0), CampusToBuildingEntrancePanel)
                    If EntrancePanel.GridCampusContainer.Children.Count > 0 Then
                        Dim GP As GraphPanel = DirectCast(EntrancePanel.GridCampusContainer.Children(0), GraphPanel)
                        GP.ZoomControl1.ForceZoomViewModifierModePan = False
                    End If
                    If EntrancePanel.GridFloorContainer.Children.Count > 0 Then
                        Dim GP As GraphPanel = DirectCast(EntrancePanel.GridFloorContainer.Children(0), GraphPanel)
                        GP.ZoomControl1.ForceZoomViewModifierModePan = False
                    End If
                End If
            End If

            If IgnoreKeyStrokes Then Exit Sub

            ' Revert is assigned on every key-up, not only when a modifier is released. It comes
            ' before the Pan-mode step so a panel in Pan mode is put back into forced panning
            ' after Ctrl or Alt set it off.
            ToolBoxCursorHelper(False) = "Revert"
            If GlobalDisplaySettings.Mode = Action.Pan Then
                Dim GraphPanel As GraphPanel = GetGraphPanel()
                If Not IsNothing(GraphPanel) Then
                    GraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
                End If
            End If

            ' The POI manager receives key-ups only while its child window is open; its Content is
            ' expected to be a PoiManagerControl.
            If Me.ChildWindow_PoiManager.IsOpen = True Then
                DirectCast(ChildWindow_PoiManager.Content, PoiManagerControl).PoiManagerControl_PreviewKeyUp(e)
            End If

            ' This runs in every mode whenever an elevator panel exists: forced panning is cleared
            ' first, then the key-up is passed to the panel.
            Dim MultiFloorGraphPanel = GetElevatorGraphPanel()
            If Not IsNothing(MultiFloorGraphPanel) Then MultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
            If Not IsNothing(MultiFloorGraphPanel) Then MultiFloorGraphPanel.ProccessKeyUp(sender, e)

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "XpanderPanelHandlers"
    ''' <summary>
    ''' The requesting toolbox is kept in the dialog's Tag for the dialog to use later. The preview
    ''' image's Tag caches the Source it had the first time. Each later opening restores that
    ''' Source, so the dialog never shows the image chosen last time.
    ''' </summary>
    Private Sub XPanderPanel1_AddNewCampusMapRequested(sender As Campus_ToolBox) Handles XPanderPanel1.AddNewCampusMapRequested
        Me.ChildWindow_NewCampusMap.Tag = sender
        If IsNothing(Me.imgCampusPreview.Tag) Then
            Me.imgCampusPreview.Tag = Me.imgCampusPreview.Source
        Else
            Me.imgCampusPreview.Source = Me.imgCampusPreview.Tag
        End If
        ChildWindow_NewCampusMap.Show()
    End Sub

    ''' <summary>
    ''' Floors are summed over every building in the toolbox and compared with the project's
    ''' MaxMaps; a MaxMaps of zero or less means no limit. Example: MaxMaps 10 with buildings of 4
    ''' and 6 floors gives 10 &gt;= 10, so the dialog is refused with "You Have used 10 of 10
    ''' allowed floors."
    ''' </summary>
    Private Sub XPanderPanel1_AddNewFloorRequested(sender As BuildingToolBoxItem) Handles XPanderPanel1.AddNewFloorRequested
        Dim TotalFloorCount As Integer = 0
        For Each Child As Object In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
            If TypeOf Child Is BuildingToolBoxItem Then
                TotalFloorCount += (DirectCast(Child, BuildingToolBoxItem).FloorCount)
            End If
        Next

        Dim MaxMaps As Integer = MyProjectData.MaxMaps
        If MaxMaps > 0 Then
            If TotalFloorCount >= MaxMaps Then
                Xceed.Wpf.Toolkit.MessageBox.Show("You Have used " & TotalFloorCount & " of " & MaxMaps & " allowed floors.", "Unable To Add New Floor", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
        End If

        ' The floor number and name are reset on every opening, and the preview is restored the
        ' same way as for a new campus map.
        Me.ChildWindow_NewFloor.Tag = sender
        nupFloorNum.Value = 0
        Me.txtFloorName.Text = ""

        If IsNothing(imgPreview.Tag) Then
            imgPreview.Tag = imgPreview.Source
        Else
            imgPreview.Source = imgPreview.Tag
        End If

        ChildWindow_NewFloor.Show()
    End Sub

    ''' <summary>
    ''' Selecting a different building removes every hosted GraphPanel, detaching its handlers first
    ''' so a removed panel no longer drives the zoom label or the undo/redo menus. Reselecting the
    ''' same building leaves the panels in place, and in both cases the building's last floor is
    ''' selected.
    ''' </summary>
    Public Sub XPanderPanel1_BuildingSelected(sender As BuildingToolBoxItem) Handles XPanderPanel1.BuildingSelected
        If Not CurrentlySelectedBuilding Is sender Then
            ' The loop runs backwards because removing children while indexing forwards would skip
            ' the item after each removal.
            For Idx As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                Dim Obj As Object = GraphGrid.Children(Idx)
                If TypeOf Obj Is GraphPanel Then
                    RemoveHandler DirectCast(Obj, GraphPanel).ZoomChanged, AddressOf GraphPanel_ZoomChanged
                    RemoveHandler DirectCast(Obj, GraphPanel).EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                    DirectCast(Obj, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                    GraphGrid.Children.Remove(Obj)
                End If
            Next
        End If

        CurrentlySelectedBuilding = sender
        If Not IsNothing(CurrentlySelectedBuilding) Then CurrentlySelectedBuilding.SelectLastFloor()

    End Sub

    ''' <summary>
    ''' FloorSelected(Nothing) runs first to clear the grid and the floor selection. It also shows
    ''' the "no floor" label, which is collapsed again below when a campus is given. Unlike a floor,
    ''' the campus panel is not zoomed to fill, so it keeps its previous zoom.
    ''' </summary>
    Public Sub XPanderPanel1_CampusMapSelected(sender As CampusMapToolBoxItem) Handles XPanderPanel1.CampusMapSelected
        XPanderPanel1_FloorSelected(Nothing)
        If IsNothing(sender) = False Then
            CurrentlySelectedBuilding = Nothing
            Me.lblNoFloorSelected.Visibility = Windows.Visibility.Collapsed

            AddHandler sender.MyGraphPanel.ZoomChanged, AddressOf GraphPanel_ZoomChanged
            AddHandler sender.MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            sender.MyGraphPanel.AddNodeInfoPopUpControlHandlers()

            ' A WPF element can have only one parent, so the panel is taken out of its previous
            ' parent before being added here; the parent is expected to be a Panel.
            If IsNothing(sender.MyGraphPanel.Parent) = False Then CType(sender.MyGraphPanel.Parent, Panel).Children.Remove(sender.MyGraphPanel)

            GraphGrid.Children.Add(sender.MyGraphPanel)

            UpdateUndoRedoStatus()
            ' The zoom factor is shown as a percentage: 1.2345 gives "123.45%", 1 gives "100%",
            ' and the "#" digits print nothing for zero, so a zero zoom shows only "%".
            lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", sender.MyGraphPanel.ZoomControl1.Zoom * 100)

            If sender.MyGraphPanel.HasZoomAnimated = True Then
                GlobalDisplaySettings.NodeVisibility = System.Windows.Visibility.Visible
                GlobalDisplaySettings.ArcVisibility = System.Windows.Visibility.Visible
            End If
            ' In Pan mode the new panel starts in forced panning, matching what PreviewKeyUp
            ' restores.
            If GlobalDisplaySettings.Mode = Action.Pan Then sender.MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
        End If
    End Sub

    ''' <summary>
    ''' Nodes and arcs are collapsed before the swap. Hosted GraphPanels (with their handlers
    ''' detached) and any entrance panel are removed, while other children of GraphGrid stay.
    ''' Passing Nothing leaves the grid empty, shows the "no floor" label and makes nodes and arcs
    ''' visible again.
    ''' </summary>
    Public Sub XPanderPanel1_FloorSelected(sender As FloorToolBoxItem) Handles XPanderPanel1.FloorSelected
        GlobalDisplaySettings.NodeVisibility = System.Windows.Visibility.Collapsed
        GlobalDisplaySettings.ArcVisibility = System.Windows.Visibility.Collapsed
        CurrentlySelectedFloor = sender

        For Idx As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim obj As Object = GraphGrid.Children(Idx)
            If TypeOf obj Is GraphPanel Then
                RemoveHandler DirectCast(obj, GraphPanel).ZoomChanged, AddressOf GraphPanel_ZoomChanged
                RemoveHandler DirectCast(obj, GraphPanel).EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                DirectCast(obj, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                GraphGrid.Children.Remove(obj)
            ElseIf TypeOf obj Is CampusToBuildingEntrancePanel Then
                GraphGrid.Children.Remove(obj)
            End If
        Next

        If IsNothing(sender) = False Then

            DoEvents()
            Me.lblNoFloorSelected.Visibility = System.Windows.Visibility.Collapsed

            AddHandler sender.MyGraphPanel.ZoomChanged, AddressOf GraphPanel_ZoomChanged
            AddHandler sender.MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            sender.MyGraphPanel.AddNodeInfoPopUpControlHandlers()

            If IsNothing(sender.MyGraphPanel.Parent) = False Then CType(sender.MyGraphPanel.Parent, Panel).Children.Remove(sender.MyGraphPanel)

            GraphGrid.Children.Add(sender.MyGraphPanel)

            ' Must follow the Add, because UpdateUndoRedoStatus reads the undo/redo state from the
            ' GraphPanel now hosted in GraphGrid.
            UpdateUndoRedoStatus()
            DoEvents()
            sender.MyGraphPanel.ZoomControl1.ZoomToFill()
            ' The label is read after ZoomToFill so it shows the fitted zoom, not the floor's
            ' previous zoom.
            lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", sender.MyGraphPanel.ZoomControl1.Zoom * 100)

            ' Nodes and arcs reappear only when the panel has already zoom-animated; otherwise
            ' they stay collapsed from the start of this method.
            If sender.MyGraphPanel.HasZoomAnimated = True Then
                GlobalDisplaySettings.NodeVisibility = System.Windows.Visibility.Visible
                GlobalDisplaySettings.ArcVisibility = System.Windows.Visibility.Visible
            End If

            If GlobalDisplaySettings.Mode = Action.Pan Then sender.MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
        Else
            Me.lblNoFloorSelected.Visibility = System.Windows.Visibility.Visible
            GlobalDisplaySettings.NodeVisibility = System.Windows.Visibility.Visible
            GlobalDisplaySettings.ArcVisibility = System.Windows.Visibility.Visible
        End If
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Detaches handlers from hosted GraphPanels and then clears the whole grid, so only the new
    ''' entrance panel remains. XPanderPanel1's campus map must be set here; the campus is locked
    ''' only when the current user can edit it.
    ''' </summary>
    Private Sub ShowEntranceEditor()
        For Idx As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(Idx) Is GraphPanel Then
                Dim GP As GraphPanel = DirectCast(GraphGrid.Children(Idx), GraphPanel)
                RemoveHandler GP.ZoomChanged, AddressOf GraphPanel_ZoomChanged
                RemoveHandler GP.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                GP.RemoveNodeInfoPopUpControlHandlers()
            End If
        Next
        GraphGrid.Children.Clear()
        Dim Campus As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.CampusMap
        If Campus.CanCurrentUserEdit = True Then GlobalFunctions.CurrentProjectData.LockCampus(Campus)
        Dim EntrancePanel As New CampusToBuildingEntrancePanel()
        GraphGrid.Children.Add(EntrancePanel)
    End Sub

    ''' <summary>
    ''' An editable campus is unlocked only if it is saved; an unsaved one stays locked. The grid is
    ''' then cleared.
    ''' </summary>
    Private Sub HideEntranceEditor()
        If Not IsNothing(Me.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            Dim Campus As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.CampusMap
            If Campus.CanCurrentUserEdit = True AndAlso Campus.IsCampusSaved = True Then
                GlobalFunctions.CurrentProjectData.UnlockCampus(Campus)
            End If
        End If

        GraphGrid.Children.Clear()
    End Sub

    ''' <summary>
    ''' The MultiFloorGraphPanel test comes first, so a child matching both types is removed rather
    ''' than made visible; other GraphPanels that were hidden are shown again.
    ''' </summary>
    Private Sub HideElevatorEditor()

        For Outdx As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim o As Object = GraphGrid.Children(Outdx)
            If TypeOf o Is MultiFloorGraphPanel Then
                GraphGrid.Children.Remove(o)
            ElseIf TypeOf o Is GraphPanel Then
                o.Visibility = System.Windows.Visibility.Visible
            End If
        Next

        ' Tears down the temporary toolbox built by ShowElevatorEditor. It expects at least one
        ' building with a merged-floors item, because First throws on an empty sequence.
        ' DataContexts and bindings are cleared before the reference is dropped and a collection
        ' is forced.
        If IsNothing(BuildingsAndFloors_ToolBox1) = False Then
            Dim B As BuildingToolBoxItem = (From cBuildings As BuildingToolBoxItem In BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem)()).First
            Dim MF As MergedFloorsToolBoxItem = (From cMergedFloors As MergedFloorsToolBoxItem In B.FloorsStackPanel.Children.OfType(Of MergedFloorsToolBoxItem)()).First
            MF.MyGraphPanel.ArcsPanel.Children.OfType(Of ArcControl).ToList.ForEach(Sub(Arc) Arc.DataContext = Nothing)
            MF.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl).ToList.ForEach(Sub(Node) Node.DataContext = Nothing)
            BindingOperations.ClearAllBindings(MF.MyGraphPanel)
            BindingOperations.ClearAllBindings(MF)
            BindingOperations.ClearAllBindings(B)
            BuildingsAndFloors_ToolBox1 = Nothing
            GC.Collect()
        End If

        Dim CurrentBuilding As BuildingToolBoxItem = GlobalFunctions.CurrentlySelectedBuilding
        If IsNothing(CurrentBuilding) = False Then

            CurrentBuilding.UpdateAllNodeVerticalLiftStatuses()

            ' Only floors this editor locked itself are unlocked, and only if saved; the list is
            ' cleared afterwards, so unsaved floors stay locked but are no longer tracked.
            For Each F As FloorToolBoxItem In CurrentBuilding.FloorsLockedByElevatorTool
                If F.IsFloorSaved = True Then
                    GlobalFunctions.CurrentProjectData.UnlockFloor(F)
                End If
            Next
            CurrentBuilding.FloorsLockedByElevatorTool.Clear()

            If CurrentBuilding.IsBuildingSaved = True Then
                GlobalFunctions.CurrentProjectData.UnlockBuilding(CurrentBuilding)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the busy indicator and builds a fresh toolbox for the merged floors. With no selected
    ''' building it undoes that setup; HideElevatorEditor then skips the toolbox teardown because
    ''' the toolbox is already Nothing.
    ''' </summary>
    Private Sub ShowElevatorEditor()
        sw.Reset()
        sw.Start()

        lblLoadingProject.Visibility = Windows.Visibility.Collapsed
        lblLoadingElevatorEditor.Visibility = Windows.Visibility.Visible
        MyBusyIndicator.IsBusy = True
        DoEvents()

        BuildingsAndFloors_ToolBox1 = New BuildingsAndFloors_ToolBox()

        Dim CurBuilding As BuildingToolBoxItem = GlobalFunctions.CurrentlySelectedBuilding
        If IsNothing(CurBuilding) Then
            sw.Stop()
            BuildingsAndFloors_ToolBox1 = Nothing
            HideElevatorEditor()
            MyBusyIndicator.IsBusy = False
            Exit Sub
        End If

        CurBuilding.FloorsLockedByElevatorTool.Clear()

        ' Locking happens only when the building is not already locked. Every floor is then
        ' locked, but only floors that were unlocked beforehand are recorded, so
        ' HideElevatorEditor releases just those. If the building was already locked, nothing is
        ' locked and the list stays empty.
        If IsNothing(CurBuilding.LockStatus) OrElse CurBuilding.LockStatus.IsLocked = False Then
            GlobalFunctions.CurrentProjectData.LockBuilding(CurBuilding)
            For Each I As Object In CurBuilding.FloorsStackPanel.Children
                If TypeOf I Is FloorToolBoxItem Then
                    Dim curFloor As FloorToolBoxItem = DirectCast(I, FloorToolBoxItem)
                    If IsNothing(curFloor.LockStatus) OrElse curFloor.LockStatus.IsLocked = False Then
                        CurBuilding.FloorsLockedByElevatorTool.Add(curFloor)
                    End If
                    GlobalFunctions.CurrentProjectData.LockFloor(curFloor)
                End If
            Next
        End If


        ' GetOffsetsListAndImagesList returns an Object array: element 0 is the list of floor
        ' offsets and element 1 the image list kept in bitmapList.
        Dim TempObj As Object() = MyProjectData.GetOffsetsListAndImagesList(CurBuilding)
        Dim FloorOffsets As List(Of FloorOffset) = TempObj(0)
        Me.bitmapList = TempObj(1)

        ' Despite its name, BuildingIndex walks the building's elevator groups. Each elevator
        ' takes the offset of the floor whose number matches its owner floor, and its nodes are
        ' rebuilt only when that offset changed.
        For BuildingIndex As Integer = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
            For ElevatorIndex As Integer = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(BuildingIndex).Elevators.Count - 1 To 0 Step -1
                Dim Elevator = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(BuildingIndex).Elevators(ElevatorIndex)
                For Each FloorOffset As FloorOffset In FloorOffsets
                    If Elevator.OwnersFloorNumber = FloorOffset.FloorNumber Then
                        If Elevator.Offset <> FloorOffset.offset Then
                            If Not IsNothing(Elevator.TrueEllipseControl) Then
                                Elevator.Offset = FloorOffset.offset
                                ' The stored node is the base point moved down by the floor
                                ' offset; the base is the ellipse control's point, rounded by
                                ' CInt. Example: point (100, 40) with offset 500 gives OwnersNode
                                ' (100, 540) and OwnersNode_NotOffset (100, 40).
                                Elevator.OwnersNode = New Node(CInt(Elevator.TrueEllipseControl.Point.X), CInt(Elevator.TrueEllipseControl.Point.Y) + Elevator.Offset, Elevator.OwnersFloorNumber)
                                Elevator.OwnersNode_NotOffset = New Node(Elevator.OwnersNode.X, (Elevator.OwnersNode.Y - Elevator.Offset), Elevator.OwnersFloorNumber)
                            Else
                                Elevator.Offset = FloorOffset.offset
                                ' Without an ellipse control, the previous unshifted node is the
                                ' base, so the offset is never applied twice.
                                Elevator.OwnersNode = New Node(CInt(Elevator.OwnersNode_NotOffset.X), CInt(Elevator.OwnersNode_NotOffset.Y) + Elevator.Offset, Elevator.OwnersFloorNumber)
                                Elevator.OwnersNode_NotOffset = New Node(Elevator.OwnersNode.X, (Elevator.OwnersNode.Y - Elevator.Offset), Elevator.OwnersFloorNumber)
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' ShowElevatorEditor returns immediately; the thread only marshals the load back onto the
        ' UI thread through Dispatcher.Invoke.
        Dim t As Thread = New Thread(AddressOf ThreadStarter)
        t.Start()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on the worker thread but does all its work inside Dispatcher.Invoke, which blocks the
    ''' worker until the UI thread finishes. The offsets are computed again and the image list is
    ''' ignored. The whole project is serialized to XML, merged with those offsets and loaded into
    ''' BuildingsAndFloors_ToolBox1, which ShowElevatorEditor must have created before starting the
    ''' thread.
    ''' </summary>
    Private Sub ThreadStarter()
        Dispatcher.Invoke(Sub()
                              Dim FloorOffsets As List(Of FloorOffset) = MyProjectData.GetOffsetsListAndImagesList(GlobalFunctions.CurrentlySelectedBuilding)(0)
                              MyProjectData.LoadMergedFloorsProject(BuildingsAndFloors_ToolBox1, MyProjectData.GetMergedMapsXml_Integers(MyProjectData.ProjectToXmlDoc.OuterXml, FloorOffsets), FloorOffsets)
                          End Sub)
    End Sub

#Region "GraphGridHelper"

    ''' <summary>
    ''' Scans GraphGrid from its last child, the one drawn on top, and takes the first GraphPanel
    ''' found. Element 0 of its status enables Undo and element 1 enables Redo. If no GraphPanel is
    ''' hosted, both menus keep their current state.
    ''' </summary>
    Private Sub UpdateUndoRedoStatus()
        For GridIndex As Integer = Me.GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf (Me.GraphGrid.Children(GridIndex)) Is GraphPanel Then
                Dim CurGraph As GraphPanel = DirectCast(Me.GraphGrid.Children(GridIndex), GraphPanel)
                Dim UndoRedoStatus = CurGraph.GetUndoRedoStatus
                Me.mnuUndo.IsEnabled = UndoRedoStatus(0)
                Me.mnuRedo.IsEnabled = UndoRedoStatus(1)
                Exit For
            End If
        Next
    End Sub

#End Region

End Class
