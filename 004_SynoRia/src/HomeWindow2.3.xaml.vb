' Handles the main editing window's closing, its keyboard shortcuts and modifier-driven tool
' switching, the swapping of GraphGrid's content between the entrance editor and the elevator
' editor, and the opening of the new campus map and new floor dialogs. Key handling is split in
' two: the preview handlers temporarily change the active tool while Shift, Ctrl or Alt is held
' and revert it on any key release, and the bubbling handlers run the commands. Most handlers
' share the same gates: a loaded project, IgnoreKeyStrokes, and whether the POI manager child
' window is open. The show and hide editor methods come in pairs, because the locks a show method
' takes on the campus, building or floors are released only by its hide method, and only for items
' that are saved.
Imports Odyssey
Imports UIControls
Imports System.Windows
Imports System.Windows.Input
Imports System.Net.WebClient
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports Ookii.Dialogs.Wpf
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Windows.Media
Imports Ionic.Zip
Imports System.Windows.Controls.Primitives
Imports System.Threading
Imports System.Windows.Documents
Imports System.Windows.Automation.Peers
Imports System.Windows.Data
Imports System.Windows.Threading
Imports WPFExtensions
Imports System.Web

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

    ''' <summary>
    ''' Does nothing at all while MyDownloadUpdateWindow exists, so no save prompt and no teardown
    ''' happen in that case. A trial counts as expired when less than one minute remains, for
    ''' example 30 seconds left gives TotalMinutes of 0.5, and an already passed end date gives a
    ''' negative value; either way the save prompt is skipped.
    ''' </summary>
    Private Sub HomeWindow2_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If IsNothing(MyDownloadUpdateWindow) Then
            Dim IsTrialExpired As Boolean = False
            ' A TrialEndDate equal to the default Date value is treated as no trial, and the
            ' expiry check is skipped.
            If Not IsNothing(TrialEndDate) AndAlso TrialEndDate <> Nothing Then
                Dim TimeRemaining As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)
                If TimeRemaining.TotalMinutes < 1 Then IsTrialExpired = True
            End If

            If Not IsTrialExpired Then
                If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
                    Dim MyButtons As MessageBoxButton = MessageBoxButton.YesNoCancel
                    ' Yes starts a save-and-retry loop, No closes without saving, and Cancel keeps
                    ' the window open.
                    Dim SaveResult As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?", "Save Before Exit?", MyButtons)
                    If SaveResult = MessageBoxResult.Yes Then
                        Dim SavedProject As Boolean = False
                        Dim RetryResult As MessageBoxResult
                        ' Repeats until a save succeeds or the retry prompt gets any answer other
                        ' than Yes. RetryResult keeps its default value if the first save works.
                        ' So only a Cancel on the retry prompt cancels closing, and No closes with
                        ' the changes unsaved.
                        Do
                            SavedProject = SaveProject()
                            If Not SavedProject Then RetryResult = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(Chr(13), 2) & "Do you want to try again?", "Save Before Exit?", MyButtons)
                        Loop Until SavedProject OrElse RetryResult <> MessageBoxResult.Yes

                        If RetryResult = MessageBoxResult.Cancel Then e.Cancel = True
                    ElseIf SaveResult = MessageBoxResult.Cancel Then
                        e.Cancel = True
                    End If
                End If
            End If

            ' Runs only once closing is certain. It stops both timers, disposes the messenger
            ' service, marks the user as logged out in both services, releases every project lock,
            ' saves window placement, and closes AltMsgService last, after its logged-out update
            ' has been sent.
            If Not e.Cancel Then
                AltMessengerServiceTimer.Stop()
                TrialStatusUpdateTimer.Stop()
                MessengerService.Dispose()
                If Not IsNothing(UserInfo) AndAlso UserInfo.id > 0 Then AltMsgService.UpdateLoggedInUserRecord(UserInfo.id, False, "")
                PushLoggedInUser(False)
                CurrentProjectData.UnlockEverything()
                ' Holding Shift while the window closes skips saving its placement. When the
                ' window is maximized, the stored rectangle is BeforeMaximizedBounds rather than
                ' the screen-filling bounds, so a later restore has a normal size to return to.
                If Keyboard.Modifiers <> ModifierKeys.Shift Then
                    If WindowState = WindowState.Maximized Then
                        My.Settings.LastRectStruct = BeforeMaximizedBounds
                    Else
                        My.Settings.LastRectStruct = ScreensClass.GetWindowBounds(Me)
                    End If
                    My.Settings.LastWindowState = WindowState
                    My.Settings.Save()
                End If
                AltMsgService.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+S saves with the same retry loop as closing, but only Yes and No are offered, and a
    ''' success shows an info bar message. F8 saves a 96 DPI screenshot of the most specific open
    ''' surface: first the first open ChildWindow in rootGrid, then the first open Popup in the
    ''' graph panel, and otherwise the whole window.
    ''' </summary>
    Private Sub HomeWindow2_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If Not IgnoreKeyStrokes Then
            Try
                If Keyboard.Modifiers = ModifierKeys.Control AndAlso e.Key = Key.S AndAlso Not IsNothing(MyProjectData) AndAlso CurrentProjectData.IsProjectLoaded Then
                    Dim SavedProject As Boolean = False
                    Dim RetryResult As MessageBoxResult
                    Do
                        SavedProject = SaveProject()
                        If SavedProject Then
                            InfoBarControl1.ShowSuccess(SelectedProjectName & " has been saved.")
                        Else
                            RetryResult = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(Chr(13), 2) & "Do you want to try again?", "Save Project Result", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo)
                        End If
                    Loop Until SavedProject OrElse RetryResult = MessageBoxResult.No
                    Exit Sub
                ElseIf e.Key = Key.F8 Then
                    Dim DidSomething As Boolean = False
                    For Each MyChildWindow In rootGrid.Children
                        If TypeOf MyChildWindow Is Xceed.Wpf.Toolkit.ChildWindow AndAlso DirectCast(MyChildWindow, Xceed.Wpf.Toolkit.ChildWindow).IsOpen Then
                            DidSomething = True
                            Imaging.SaveScreenShot(MyChildWindow, 96, 96)
                            Exit For
                        End If
                    Next

                    If Not DidSomething Then
                        Dim DidOpenPopup As Boolean = False
                        Dim MyGraphPanel = GetGraphPanel()
                        If Not IsNothing(MyGraphPanel) Then
                            For Each MyPopup In MyGraphPanel.GraphPanel_1.Children
                                If TypeOf MyPopup Is Popup AndAlso DirectCast(MyPopup, Popup).IsOpen Then
                                    DidOpenPopup = True
                                    Imaging.SaveScreenShot(DirectCast(MyPopup, Popup).Child, 96, 96)
                                    Exit For
                                End If
                            Next
                        End If

                        If Not DidOpenPopup Then
                            Imaging.SaveScreenShot(Me, 96, 96)
                        End If
                    End If
                End If

                ' For any other key, including after an F8 screenshot, releasing either Shift key
                ' turns node and arc context menus off again. KeyDown turned them on. This happens
                ' only with a project loaded and the POI manager closed.
                If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then Exit Sub

                If ChildWindow_PoiManager.IsOpen Then Exit Sub

                If e.Key = Key.LeftShift OrElse e.Key = Key.RightShift Then
                    NodeArcContextMenusEnabled = False
                End If
            Catch ex As Exception
                ' Errors are reported only for F8 screenshots, and errors from every other key are
                ' silently dropped.
                If e.Key = Key.F8 Then
                    Xceed.Wpf.Toolkit.MessageBox.Show("Saving the screenshot has failed." & New String(Chr(13), 2) & ex.Message, "Screenshot", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs after PreviewKeyDown and handles commands: Ctrl+O changes project, and Shift enables
    ''' node and arc context menus, which KeyUp disables. The modifier tests use equality, so
    ''' Ctrl+Shift+Z, for example, matches none of the Ctrl branches.
    ''' </summary>
    Private Sub Window_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If Not IgnoreKeyStrokes Then
            Try
                If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then Exit Sub
                If ChildWindow_PoiManager.IsOpen Then Exit Sub

                If Keyboard.Modifiers = ModifierKeys.Control AndAlso e.Key = Key.O AndAlso CurrentProjectData.IsProjectLoaded Then
                    ChangeProject()
                    Exit Sub
                End If

                If e.Key = Key.LeftShift OrElse e.Key = Key.RightShift Then NodeArcContextMenusEnabled = True

                Dim MyGraphPanel As GraphPanel = Nothing
                ' Walking the children in reverse and overwriting on every match leaves
                ' MyGraphPanel set to the GraphPanel with the lowest index in GraphGrid.
                For Each MyObject In GraphGrid.Children.Cast(Of Object).Reverse
                    If TypeOf MyObject Is GraphPanel Then MyGraphPanel = DirectCast(MyObject, GraphPanel)
                Next

                ' Only a visible single-floor panel gets the full set: Ctrl+0 toggles between fill
                ' and original zoom, Ctrl+plus and Ctrl+minus zoom, Ctrl+Z and Ctrl+Y undo and
                ' redo, and Shift+Escape clears the undo history. For example, in Fill mode Ctrl+0
                ' returns to original zoom, and pressing it again fills.
                If Not IsNothing(MyGraphPanel) AndAlso MyGraphPanel.Visibility = Visibility.Visible Then
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        If e.Key = Key.NumPad0 OrElse e.Key = Key.D0 Then
                            If MyGraphPanel.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                                MyGraphPanel.ZoomControl1.ZoomToOriginal()
                            Else
                                MyGraphPanel.ZoomControl1.ZoomToFill()
                            End If
                        ElseIf e.Key = Key.OemPlus OrElse e.Key = Key.Add Then
                            MyGraphPanel.ZoomIn()
                        ElseIf e.Key = Key.OemMinus OrElse e.Key = Key.Subtract Then
                            MyGraphPanel.ZoomOut()
                        ElseIf e.Key = Key.Z Then
                            MyGraphPanel.Undo()
                        ElseIf e.Key = Key.Y Then
                            MyGraphPanel.ReDo()
                        End If
                    ElseIf Keyboard.Modifiers = ModifierKeys.Shift AndAlso e.Key = Key.Escape Then
                        MyGraphPanel.ClearUndoRedo()
                    End If
                Else
                    ' The fallback multi-floor panel is chosen the same way, by lowest index, and
                    ' it gets only the zoom shortcuts.
                    Dim MyMultiFloorGraphPanel As MultiFloorGraphPanel = Nothing
                    For Each MyObject In GraphGrid.Children.Cast(Of Object).Reverse
                        If TypeOf MyObject Is MultiFloorGraphPanel Then MyMultiFloorGraphPanel = DirectCast(MyObject, MultiFloorGraphPanel)
                    Next

                    If Not IsNothing(MyMultiFloorGraphPanel) AndAlso MyMultiFloorGraphPanel.Visibility = Visibility.Visible AndAlso Keyboard.Modifiers = ModifierKeys.Control Then
                        If e.Key = Key.NumPad0 OrElse e.Key = Key.D0 Then
                            If MyMultiFloorGraphPanel.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                                MyMultiFloorGraphPanel.ZoomControl1.ZoomToOriginal()
                            Else
                                MyMultiFloorGraphPanel.ZoomControl1.ZoomToFill()
                            End If
                        ElseIf e.Key = Key.OemPlus OrElse e.Key = Key.Add Then
                            MyMultiFloorGraphPanel.ZoomIn()
                        ElseIf e.Key = Key.OemMinus OrElse e.Key = Key.Subtract Then
                            MyMultiFloorGraphPanel.ZoomOut()
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs before KeyDown and KeyUp and sets the tool that matches the held modifier, so a drag
    ''' started while the key is down uses that tool. The entrance editor is recognised only as the
    ''' first child of GraphGrid. Within it, the first child of each container is taken to be a
    ''' GraphPanel, and both the campus and floor panels get the same forced-pan setting.
    ''' </summary>
    Private Sub HomeWindow2_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Try
            If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then Exit Sub


            'ALWAYS process the alt control key checks FIRST!!!Otherwise modifier key strokes will not be detected when changing tools. Make sure that you're using IgnoreKeyStrokes correctly.
            'It can create two sets of ifs (Action.Entrance and the rest with the same ^key checks...None worked before any of these key checks were moved to the top of this function.)

            If GlobalDisplaySettings.Mode = Action.Entrance Then
                If GraphGrid.Children.Count > 0 AndAlso TypeOf GraphGrid.Children(0) Is CampusToBuildingEntrancePanel Then
                    Dim MyEntrancePanel As CampusToBuildingEntrancePanel = DirectCast(GraphGrid.Children(0), CampusToBuildingEntrancePanel)
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        ' The tool is assigned only when it differs from the current one, so key
                        ' auto-repeat firing this event again and again does not reassign it.
                        If ToolBoxCursorHelper.ActiveTool(False) <> "PanTool" Then ToolBoxCursorHelper.ActiveTool(False) = "PanTool"
                        If MyEntrancePanel.GridCampusContainer.Children.Count > 0 Then
                            DirectCast(MyEntrancePanel.GridCampusContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = True
                        End If

                        If MyEntrancePanel.GridFloorContainer.Children.Count > 0 Then
                            DirectCast(MyEntrancePanel.GridFloorContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = True
                        End If
                    ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                        If ToolBoxCursorHelper.ActiveTool(False) <> "ZoomTool" Then ToolBoxCursorHelper.ActiveTool(False) = "ZoomTool"
                        If MyEntrancePanel.GridCampusContainer.Children.Count > 0 Then
                            DirectCast(MyEntrancePanel.GridCampusContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = False
                        End If
                        If MyEntrancePanel.GridFloorContainer.Children.Count > 0 Then
                            DirectCast(MyEntrancePanel.GridFloorContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = False
                        End If
                    End If
                End If
            End If
            ' The entrance editor branch above runs even while IgnoreKeyStrokes is set, but
            ' everything below it does not.
            If IgnoreKeyStrokes Then Exit Sub

            If GlobalDisplaySettings.Mode <> Action.Elevator Then 'elevator editor shares the graph grid...just not now, not gonna fuck with it since it works for some reason...
                Dim MyGraphPanel As GraphPanel = Nothing
                ' The graph panel is looked up only when exactly one of Shift, Ctrl or Alt is
                ' held, so combinations such as Ctrl+Shift change no tool. Shift selects and
                ' enables context menus, Ctrl moves, and Alt zooms. Each of them turns forced pan
                ' off.
                If Keyboard.Modifiers = ModifierKeys.Shift OrElse Keyboard.Modifiers = ModifierKeys.Control OrElse Keyboard.Modifiers = ModifierKeys.Alt Then MyGraphPanel = GetGraphPanel()
                If Not IsNothing(MyGraphPanel) Then
                    If Keyboard.Modifiers = ModifierKeys.Shift Then
                        NodeArcContextMenusEnabled = True

                        If ToolBoxCursorHelper.ActiveTool(False) <> "SelectionTool" Then ToolBoxCursorHelper.ActiveTool(False) = "SelectionTool"
                        MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    ElseIf Keyboard.Modifiers = ModifierKeys.Control Then
                        If ToolBoxCursorHelper.ActiveTool(False) <> "MoveTool" Then ToolBoxCursorHelper.ActiveTool(False) = "MoveTool"
                        MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                        If ToolBoxCursorHelper.ActiveTool(False) <> "ZoomTool" Then ToolBoxCursorHelper.ActiveTool(False) = "ZoomTool"
                        MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    End If
                End If

            ElseIf GlobalDisplaySettings.Mode = Action.Elevator Then
                ' In the elevator editor Ctrl means panning and not moving, so forced pan is
                ' switched on for it and off for Alt.
                Dim MyMultiFloorGraphPanel As MultiFloorGraphPanel = GetElevatorGraphPanel()
                If Not IsNothing(MyMultiFloorGraphPanel) Then 'bring alt control and pan tool interactions in line with multi floor graph panel
                    If Keyboard.Modifiers = ModifierKeys.Control Then
                        If ToolBoxCursorHelper.ActiveTool(False) <> "PanTool" Then ToolBoxCursorHelper.ActiveTool(False) = "PanTool"
                        MyMultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
                    ElseIf Keyboard.Modifiers = ModifierKeys.Alt Then
                        If ToolBoxCursorHelper.ActiveTool(False) <> "ZoomTool" Then ToolBoxCursorHelper.ActiveTool(False) = "ZoomTool"
                        MyMultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Any key release reverts the temporary tool and clears forced pan. In entrance mode this
    ''' happens even while IgnoreKeyStrokes is set. When the global mode is Pan, forced pan is set
    ''' back on the single-floor panel so that panning continues after the modifier is released. The
    ''' release is then forwarded to the open POI manager and to the elevator panel.
    ''' </summary>
    Private Sub HomeWindow2_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then Exit Sub

            If GlobalDisplaySettings.Mode = Action.Entrance Then
                ToolBoxCursorHelper.ActiveTool(False) = "Revert"
                If GraphGrid.Children.Count > 0 AndAlso TypeOf GraphGrid.Children(0) Is CampusToBuildingEntrancePanel Then
                    Dim MyEntrancePanel As CampusToBuildingEntrancePanel = DirectCast(GraphGrid.Children(0), CampusToBuildingEntrancePanel)
                    If MyEntrancePanel.GridCampusContainer.Children.Count > 0 Then
                        DirectCast(MyEntrancePanel.GridCampusContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = False
                    End If

                    If MyEntrancePanel.GridFloorContainer.Children.Count > 0 Then
                        DirectCast(MyEntrancePanel.GridFloorContainer.Children(0), GraphPanel).ZoomControl1.ForceZoomViewModifierModePan = False
                    End If

                End If
            End If


            If IgnoreKeyStrokes Then Exit Sub


            ToolBoxCursorHelper.ActiveTool(False) = "Revert"
            If GlobalDisplaySettings.Mode = Action.Pan Then
                Dim MyGraphPanel As GraphPanel = GetGraphPanel()
                If Not IsNothing(MyGraphPanel) Then
                    MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
                End If
            End If

            If ChildWindow_PoiManager.IsOpen Then
                DirectCast(ChildWindow_PoiManager.Content, PoiManagerControl).PoiManagerControl_PreviewKeyUp(e)
            End If


            Dim MyMultiFloorGraphPanel As MultiFloorGraphPanel = GetElevatorGraphPanel()
            If Not IsNothing(MyMultiFloorGraphPanel) Then
                MyMultiFloorGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = False
            End If

            If Not IsNothing(MyMultiFloorGraphPanel) Then
                MyMultiFloorGraphPanel.ProccessKeyUp(sender, e)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks GraphGrid from the end and removes this window's ZoomChanged, undo/redo and node popup
    ''' handlers from every GraphPanel before clearing the grid, so the discarded panels no longer
    ''' call back into the window. The campus is locked only for users who can edit it.
    ''' </summary>
    Private Sub ShowEntranceEditor()
        For Cnt As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim x = GraphGrid.Children.Item(Cnt)
            If TypeOf x Is GraphPanel Then
                RemoveHandler CType(x, GraphPanel).ZoomChanged, AddressOf GraphPanel_ZoomChanged
                RemoveHandler CType(x, GraphPanel).EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                CType(x, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
            End If
        Next
        GraphGrid.Children.Clear()
        Dim MyCampusMap As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.CampusMap
        If MyCampusMap.CanCurrentUserEdit Then CurrentProjectData.LockCampus(MyCampusMap)
        Dim MyCampusToBuildingEntrancePanel As New CampusToBuildingEntrancePanel()
        GraphGrid.Children.Add(MyCampusToBuildingEntrancePanel)
    End Sub

    Private Sub HideEntranceEditor()
        If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            Dim MyCampusMap As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.CampusMap

            ' The campus lock taken by ShowEntranceEditor is released only if the user can edit
            ' and the campus is saved, so an unsaved campus stays locked when the editor closes.
            If MyCampusMap.CanCurrentUserEdit AndAlso MyCampusMap.IsCampusSaved Then CurrentProjectData.UnlockCampus(MyCampusMap)
        End If
        GraphGrid.Children.Clear()
    End Sub


    ''' <summary>
    ''' Uses the first building item and its first merged-floors item, and First throws if either is
    ''' missing. Bindings are cleared on every arc and node control, on the panel and on both items.
    ''' The toolbox reference is then dropped and a collection is forced, so the whole tree can be
    ''' reclaimed.
    ''' </summary>
    Private Sub ClearElevatorEditorDataBindingsAndGC()
        If Not IsNothing(BuildingsAndFloors_ToolBox1) Then
            Dim MyBuildingToolBoxItem As BuildingToolBoxItem = BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem).First
            Dim MyMergedFloorsToolBoxItem As MergedFloorsToolBoxItem = MyBuildingToolBoxItem.FloorsStackPanel.Children.OfType(Of MergedFloorsToolBoxItem).First

            Dim AllArcControls As List(Of ArcControl) = MyMergedFloorsToolBoxItem.MyGraphPanel.ArcsPanel.Children.OfType(Of ArcControl).ToList
            AllArcControls.ForEach(Sub(ac) BindingOperations.ClearAllBindings(ac))

            Dim AllEllipseControls As List(Of EllipseControl) = MyMergedFloorsToolBoxItem.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl).ToList
            AllEllipseControls.ForEach(Sub(ac) BindingOperations.ClearAllBindings(ac))

            BindingOperations.ClearAllBindings(MyMergedFloorsToolBoxItem.MyGraphPanel)
            BindingOperations.ClearAllBindings(MyMergedFloorsToolBoxItem)
            BindingOperations.ClearAllBindings(MyBuildingToolBoxItem)

            BuildingsAndFloors_ToolBox1 = Nothing
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Iterating backwards lets multi-floor panels be removed without shifting the indices still to
    ''' be visited, and GraphPanels hidden for the editor are shown again. Only floors recorded in
    ''' FloorsLockedByElevatorTool that are also saved get unlocked. The list is then cleared either
    ''' way, and the building is unlocked only if it is saved.
    ''' </summary>
    Private Sub HideElevatorEditor()
        Dim MyBuilding As BuildingToolBoxItem
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim MyUIElement As Object = GraphGrid.Children.Item(i)

            If TypeOf MyUIElement Is MultiFloorGraphPanel Then
                GraphGrid.Children.Remove(MyUIElement)
            ElseIf TypeOf MyUIElement Is GraphPanel Then
                MyUIElement.Visibility = Visibility.Visible
            End If

        Next
        MyBuilding = CurrentlySelectedBuilding
        If Not IsNothing(MyBuilding) Then
            MyBuilding.UpdateAllNodeVerticalLiftStatuses()

            For Each MyFloorTool In MyBuilding.FloorsLockedByElevatorTool
                If MyFloorTool.IsFloorSaved Then CurrentProjectData.UnlockFloor(MyFloorTool)
            Next
            MyBuilding.FloorsLockedByElevatorTool.Clear()

            If MyBuilding.IsBuildingSaved Then CurrentProjectData.UnlockBuilding(MyBuilding)
        End If
    End Sub

    ''' <summary>
    ''' DoEvents lets the busy indicator and loading label draw before the slow setup starts.
    ''' Without a selected building, the method undoes that UI state and returns.
    ''' </summary>
    Private Sub ShowElevatorEditor()
        sw.Reset()
        sw.Start()

        lblLoadingProject.Visibility = Visibility.Hidden
        lblLoadingElevatorEditor.Visibility = Visibility.Visible
        MyBusyIndicator.IsBusy = True
        DoEvents()
        BuildingsAndFloors_ToolBox1 = New BuildingsAndFloors_ToolBox

        Dim MyBuilding As BuildingToolBoxItem = CurrentlySelectedBuilding
        If IsNothing(MyBuilding) Then
            sw.Stop()
            HideElevatorEditor()
            lblLoadingProject.Visibility = Visibility.Visible
            lblLoadingElevatorEditor.Visibility = Visibility.Collapsed
            MyBusyIndicator.IsBusy = False
            Exit Sub
        End If

        MyBuilding.FloorsLockedByElevatorTool.Clear()
        ' Locking happens only when the building is not already locked. Every floor is then
        ' locked, but only the floors that had no lock beforehand are recorded, so
        ' HideElevatorEditor releases just the locks this editor added.
        If IsNothing(MyBuilding.LockStatus) OrElse Not MyBuilding.LockStatus.IsLocked Then
            CurrentProjectData.LockBuilding(MyBuilding)

            For Each MyFloorOrBuildingToolBoxItem In MyBuilding.FloorsStackPanel.Children
                If TypeOf MyFloorOrBuildingToolBoxItem Is FloorToolBoxItem Then
                    Dim MyFloorTool As FloorToolBoxItem = MyFloorOrBuildingToolBoxItem
                    If IsNothing(MyFloorTool.LockStatus) OrElse Not MyFloorTool.LockStatus.IsLocked Then MyBuilding.FloorsLockedByElevatorTool.Add(MyFloorTool)
                    CurrentProjectData.LockFloor(MyFloorTool)
                End If
            Next
        End If
        ' Element 0 of the returned array holds the per-floor offsets and element 1 holds the
        ' floor images, which are kept in bitmapList.
        Dim MyArray() = MyProjectData.GetOffsetsListAndImagesList(MyBuilding)
        Dim offsetList As List(Of FloorOffset) = DirectCast(MyArray(0), List(Of FloorOffset))
        bitmapList = DirectCast(MyArray(1), List(Of BitmapSource))

        For i2 As Integer = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
            For j As Integer = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(i2).Elevators.Count - 1 To 0 Step -1

                Dim MyElevator As Elevator = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(i2).Elevators(j)
                ' Re-bases each elevator whose floor offset has changed. For example, an ellipse
                ' at (120, 40) with offset 300 gives OwnersNode (120, 340) and
                ' OwnersNode_NotOffset (120, 40). Without an ellipse control, the un-offset node
                ' is the base, so the stored position survives repeated offset changes.
                For Each MyFloorOffset In offsetList
                    If MyFloorOffset.FloorNumber = MyElevator.OwnersFloorNumber AndAlso MyElevator.Offset <> MyFloorOffset.offset Then
                        If Not IsNothing(MyElevator.TrueEllipseControl) Then
                            MyElevator.Offset = MyFloorOffset.offset
                            MyElevator.OwnersNode = New Node(CInt(MyElevator.TrueEllipseControl.Point.X), CInt(MyElevator.TrueEllipseControl.Point.Y) + MyElevator.Offset, MyElevator.OwnersFloorNumber)
                            MyElevator.OwnersNode_NotOffset = New Node(MyElevator.OwnersNode.X, MyElevator.OwnersNode.Y - MyElevator.Offset, MyElevator.OwnersFloorNumber)
                        Else
                            MyElevator.Offset = MyFloorOffset.offset
                            MyElevator.OwnersNode = New Node(CInt(MyElevator.OwnersNode_NotOffset.X), CInt(MyElevator.OwnersNode_NotOffset.Y) + MyElevator.Offset, MyElevator.OwnersFloorNumber)
                            MyElevator.OwnersNode_NotOffset = New Node(MyElevator.OwnersNode.X, MyElevator.OwnersNode.Y - MyElevator.Offset, MyElevator.OwnersFloorNumber)
                        End If
                    End If
                Next
            Next
        Next

        Using Me.Dispatcher.DisableProcessing

        End Using

        ' CreateEditorGrid runs on a new thread, so this method returns while the busy indicator
        ' is still showing and the stopwatch is still running.
        Dim NewThread As New System.Threading.Thread(AddressOf MyBuilding.CreateEditorGrid)
        NewThread.Start()

    End Sub

    ''' <summary>
    ''' The sending toolbox is kept in the dialog's Tag. The first request caches the original
    ''' preview source in the image's Tag, and later requests restore it, so a preview left from an
    ''' earlier dialog is cleared.
    ''' </summary>
    Private Sub XPanderPanel1_AddNewCampusMapRequested(sender As Campus_ToolBox) Handles XPanderPanel1.AddNewCampusMapRequested
        ChildWindow_NewCampusMap.Tag = sender
        If IsNothing(imgCampusPreview.Tag) Then
            imgCampusPreview.Tag = imgCampusPreview.Source
        Else
            imgCampusPreview.Source = DirectCast(imgCampusPreview.Tag, ImageSource)
        End If
        ChildWindow_NewCampusMap.Show()
    End Sub

    ''' <summary>
    ''' Floors are counted across every building item, and MaxMaps of zero or less means no limit.
    ''' For example, buildings with 4, 5 and 1 floors use 10, so with MaxMaps of 10 the request is
    ''' refused. Otherwise the floor number, name and preview are reset before the dialog opens.
    ''' </summary>
    Private Sub XPanderPanel1_AddNewFloorRequested(sender As BuildingToolBoxItem) Handles XPanderPanel1.AddNewFloorRequested
        Dim UsedFloors As Integer = 0
        Dim MaxFloors As Integer
        For Each MyBuildingItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
            If TypeOf MyBuildingItem Is BuildingToolBoxItem Then
                UsedFloors += DirectCast(MyBuildingItem, BuildingToolBoxItem).FloorCount
            End If
        Next

        MaxFloors = MyProjectData.MaxMaps
        If MaxFloors > 0 AndAlso UsedFloors >= MaxFloors Then
            Xceed.Wpf.Toolkit.MessageBox.Show("You Have used " & UsedFloors & " of " & MaxFloors & " allowed floors.", "Unable To Add New Floor", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Hand)
            Exit Sub
        End If

        GetUsedFloorNumbers()
        ChildWindow_NewFloor.Tag = sender
        nupFloorNum.Value = 0
        txtFloorName.Text = ""
        If IsNothing(imgPreview.Tag) Then
            imgPreview.Tag = imgPreview.Source
        Else
            imgPreview.Source = DirectCast(imgPreview.Tag, ImageSource)
        End If
        ChildWindow_NewFloor.Show()
    End Sub
End Class
