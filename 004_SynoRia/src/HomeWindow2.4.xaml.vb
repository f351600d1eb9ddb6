' Coordinates the main editing window's graph area, tool selection and startup. Choosing a
' building, floor or campus map tears down the GraphPanel children in GraphGrid, detaching their
' zoom, undo/redo and node-info popup handlers, then mounts and wires the chosen item's panel.
' Tool changes are translated from tool-name strings into GlobalDisplaySettings.Mode, open or
' close the elevator and entrance editors, and are rebroadcast through GlobalEventThingy. On load
' the window may shrink child windows on high-DPI screens, restores its saved bounds, shows a
' splash and starts bwLoad. That worker releases edit locks recorded in settings through the web
' service and returns the latest plotter version.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "Sub Routines"

    ''' <summary>
    ''' Teardown runs only when a different building is chosen, so reselecting the current one
    ''' leaves its panel mounted. The new building is then told to select its last floor; a Nothing
    ''' sender clears the selection without mounting anything.
    ''' </summary>
    Public Sub XPanderPanel1_BuildingSelected(ByVal sender As BuildingToolBoxItem) Handles XPanderPanel1.BuildingSelected
        If CurrentlySelectedBuilding IsNot sender Then
            Dim Cnt As Integer
            ' The loop runs backwards so removing the child at Cnt does not shift the indices
            ' still to be visited.
            For Cnt = GraphGrid.Children.Count - 1 To 0 Step -1
                Dim x = GraphGrid.Children.Item(Cnt)
                If TypeOf (x) Is GraphPanel Then
                    ' Handlers are detached before removal so a panel that is no longer shown
                    ' cannot update this window's zoom label or undo/redo menu items.
                    RemoveHandler CType(x, GraphPanel).ZoomChanged, AddressOf GraphPanel_ZoomChanged
                    RemoveHandler CType(x, GraphPanel).EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                    CType(x, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                    GraphGrid.Children.Remove(CType(x, GraphPanel))
                End If
            Next
        End If

        CurrentlySelectedBuilding = sender

        If Not IsNothing(CurrentlySelectedBuilding) Then
            CurrentlySelectedBuilding.SelectLastFloor()
        End If

    End Sub

    ''' <summary>
    ''' FloorSelected(Nothing) is reused to clear the grid, including entrance panels, and reset the
    ''' floor state before the campus panel is mounted. Unlike floor selection, no ZoomToFill is
    ''' done here, so the campus map keeps whatever zoom it last had.
    ''' </summary>
    Public Sub XPanderPanel1_CampusMapSelected(ByVal sender As CampusMapToolBoxItem) Handles XPanderPanel1.CampusMapSelected
        XPanderPanel1_FloorSelected(Nothing)

        If Not IsNothing(sender) Then
            ' Clearing the building means that picking the previous building again counts as a
            ' change and triggers the teardown in BuildingSelected.
            CurrentlySelectedBuilding = Nothing


            lblNoFloorSelected.Visibility = Windows.Visibility.Collapsed
            AddHandler sender.MyGraphPanel.ZoomChanged, AddressOf GraphPanel_ZoomChanged
            AddHandler sender.MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            sender.MyGraphPanel.AddNodeInfoPopUpControlHandlers()
            ' A WPF element can have only one parent, so the panel is taken out of its current
            ' Panel before being added to GraphGrid; the cast assumes that parent is a Panel.
            If Not IsNothing(sender.MyGraphPanel.Parent) Then
                CType(sender.MyGraphPanel.Parent, Panel).Children.Remove(sender.MyGraphPanel)
            End If
            GraphGrid.Children.Add(sender.MyGraphPanel)
            Me.UpdateUndoRedoStatus()
            ' The percentage uses #.##, so a zoom of 1.5 shows "150%" and 0.5 shows "50%", with
            ' trailing zeros dropped.
            Me.lblCurZoom.Text = "Current Zoom:  " + String.Format("{0:#.##}%", sender.MyGraphPanel.ZoomControl1.Zoom * 100)
            ' Nodes and arcs are shown again only when the panel has already animated its zoom;
            ' otherwise they stay collapsed as FloorSelected left them.
            If sender.MyGraphPanel.HasZoomAnimated Then
                GlobalDisplaySettings.NodeVisibility = Visibility.Visible
                GlobalDisplaySettings.ArcVisibility = Visibility.Visible
            End If
            ' The mode is global, so a newly mounted panel is forced into pan mode to match a Pan
            ' tool that is already active.
            If GlobalDisplaySettings.Mode = Action.Pan Then
                sender.MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nodes and arcs are hidden first and are shown again only at the end, once the new panel is
    ''' mounted and zoomed. Every GraphPanel and CampusToBuildingEntrancePanel is removed whatever
    ''' the sender, so a Nothing sender leaves an empty grid with the "no floor" label showing.
    ''' </summary>
    Public Sub XPanderPanel1_FloorSelected(ByVal sender As FloorToolBoxItem) Handles XPanderPanel1.FloorSelected
        GlobalDisplaySettings.NodeVisibility = Visibility.Collapsed
        GlobalDisplaySettings.ArcVisibility = Visibility.Collapsed
        CurrentlySelectedFloor = sender
        'Should remove all floors
        Dim Cnt As Integer
        ' Unlike the building handler, this loop also removes CampusToBuildingEntrancePanel
        ' children.
        For Cnt = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim x = GraphGrid.Children.Item(Cnt)
            If TypeOf x Is GraphPanel Then
                RemoveHandler CType(x, GraphPanel).ZoomChanged, AddressOf GraphPanel_ZoomChanged
                RemoveHandler CType(x, GraphPanel).EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
                CType(x, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                GraphGrid.Children.Remove(CType(x, GraphPanel))
            ElseIf TypeOf x Is CampusToBuildingEntrancePanel Then
                GraphGrid.Children.Remove(x)
            End If

        Next
        If Not IsNothing(sender) Then

            'Check to make sure we know when we zoom
            DoEvents()
            lblNoFloorSelected.Visibility = Windows.Visibility.Collapsed
            AddHandler sender.MyGraphPanel.ZoomChanged, AddressOf GraphPanel_ZoomChanged
            AddHandler sender.MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature

            sender.MyGraphPanel.AddNodeInfoPopUpControlHandlers()
            If Not IsNothing(sender.MyGraphPanel.Parent) Then
                CType(sender.MyGraphPanel.Parent, Panel).Children.Remove(sender.MyGraphPanel)
            End If
            GraphGrid.Children.Add(sender.MyGraphPanel)
            Me.UpdateUndoRedoStatus()
            DoEvents()
            ' ZoomToFill runs after the panel has been added to GraphGrid, so the label below
            ' reports the zoom after fitting.
            sender.MyGraphPanel.ZoomControl1.ZoomToFill()
            Me.lblCurZoom.Text = "Current Zoom:  " + String.Format("{0:#.##}%", sender.MyGraphPanel.ZoomControl1.Zoom * 100)
            'Check to make sure that the zoom animation is enabled.
            If sender.MyGraphPanel.HasZoomAnimated Then
                GlobalDisplaySettings.NodeVisibility = Visibility.Visible
                GlobalDisplaySettings.ArcVisibility = Visibility.Visible
            End If
            If GlobalDisplaySettings.Mode = Action.Pan Then
                sender.MyGraphPanel.ZoomControl1.ForceZoomViewModifierModePan = True
            End If

        Else
            ' With no floor, the placeholder label is shown and the global visibility is restored
            ' so nodes and arcs are not left collapsed for the next view.
            lblNoFloorSelected.Visibility = Windows.Visibility.Visible
            GlobalDisplaySettings.NodeVisibility = Visibility.Visible
            GlobalDisplaySettings.ArcVisibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Uses the first GraphPanel found scanning from the last child; GetUndoRedoStatus gives index
    ''' 0 for undo and index 1 for redo. If there is no GraphPanel, the menu items keep their
    ''' current state.
    ''' </summary>
    Private Sub UpdateUndoRedoStatus()
        Dim Cnt As Integer
        For Cnt = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(Cnt) Is GraphPanel Then
                Dim UndoRedoStatus As Boolean() = CType(GraphGrid.Children(Cnt), GraphPanel).GetUndoRedoStatus()
                Me.mnuUndo.IsEnabled = UndoRedoStatus(0)
                Me.mnuRedo.IsEnabled = UndoRedoStatus(1)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The old tool's cleanup runs before the new tool's setup. For example, switching from
    ''' EntranceTool to PanTool hides the entrance editor, turns IgnoreKeyStrokes off, enables the
    ''' destination manager menu and sets the mode to Pan. When the toolbox gives no display name,
    ''' the raw tool name is shown instead.
    ''' </summary>
    Private Sub XPanderPanel1_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String) Handles XPanderPanel1.SelectedToolChanged
        Me.txtActiveToolName.Text = Me.XPanderPanel1.ToolBox1.SelectedToolDisplayName

        If String.IsNullOrEmpty(Me.txtActiveToolName.Text) Then
            Me.txtActiveToolName.Text = NewTool
        End If
        ' Only ElevatorTool and EntranceTool need cleanup when left; the empty cases do nothing.
        Select Case OldTool
            Case "PanTool"

            Case "PathTool"

            Case "PoiTool"

            Case "MoveTool"

            Case "SelectionTool"

            Case "EraserTool"

            Case "DestinationTool"

            Case "RouteTestTool"

            Case "NodeArcInfoTool"

            Case "ZoomTool"

            Case "ElevatorTool"
                HideElevatorEditor()
            Case "EntranceTool"
                HideEntranceEditor()
                IgnoreKeyStrokes = False
        End Select

        ' The destination manager menu stays disabled while the entrance or elevator editor is
        ' open.
        If NewTool = "EntranceTool" OrElse NewTool = "ElevatorTool" Then
            Me.mnuDestManager.IsEnabled = False
        Else
            Me.mnuDestManager.IsEnabled = True
        End If
        ' A tool name not listed here leaves GlobalDisplaySettings.Mode unchanged.
        Select Case NewTool
            Case "PanTool"
                GlobalDisplaySettings.Mode = Action.Pan
            Case "PathTool"
                GlobalDisplaySettings.Mode = Action.Design
            Case "PoiTool"
                GlobalDisplaySettings.Mode = Action.POI
            Case "MoveTool"
                GlobalDisplaySettings.Mode = Action.Move
            Case "SelectionTool"
                GlobalDisplaySettings.Mode = Action.SelectCursor
            Case "EraserTool"
                GlobalDisplaySettings.Mode = Action.Eraser
            Case "DestinationTool"
                GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint
            Case "RouteTestTool"
                GlobalDisplaySettings.Mode = Action.Route
            Case "NodeArcInfoTool"
                GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit
            Case "ZoomTool"
                GlobalDisplaySettings.Mode = Action.Zoom
            Case "ElevatorTool"
                GlobalDisplaySettings.Mode = Action.Elevator
                ShowElevatorEditor()
            Case "EntranceTool"
                ' Key strokes stay ignored while the entrance editor is open and are re-enabled
                ' only when EntranceTool is left.
                IgnoreKeyStrokes = True
                GlobalDisplaySettings.Mode = Action.Entrance
                ShowEntranceEditor()
        End Select

        ' The event is raised after Mode is updated, so listeners see the new mode.
        GlobalEventThingy.Raise_SelectedToolChanged(OldTool, NewTool)

    End Sub

    ''' <summary>
    ''' The loop does not exit early, so it keeps overwriting GpMain and returns the GraphPanel with
    ''' the lowest index, or Nothing when there is none. UpdateUndoRedoStatus, by contrast, takes
    ''' the one with the highest index.
    ''' </summary>
    Private Function GetGraphPanel() As GraphPanel
        Dim Cnt As Integer
        Dim GpMain As GraphPanel = Nothing
        For Cnt = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(Cnt) Is GraphPanel Then
                GpMain = GraphGrid.Children(Cnt)
            End If
        Next
        Return GpMain
    End Function

    ''' <summary>
    ''' Same scan as GetGraphPanel: it returns the lowest-index MultiFloorGraphPanel, or Nothing.
    ''' </summary>
    Private Function GetElevatorGraphPanel() As MultiFloorGraphPanel
        Dim Cnt As Integer
        Dim EGP As MultiFloorGraphPanel = Nothing
        For Cnt = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(Cnt) Is MultiFloorGraphPanel Then
                EGP = GraphGrid.Children(Cnt)
            End If
        Next
        Return EGP
    End Function

    Private Sub XPanderPanel1_ShowPoiManagerRequested() Handles XPanderPanel1.ShowPoiManagerRequested
        Me.ShowPoiManager()
    End Sub

    ''' <summary>
    ''' The zoom buttons act on the panel returned by GetGraphPanel and do nothing when no graph
    ''' panel is mounted.
    ''' </summary>
    Private Sub XPanderPanel1_ZoomIn() Handles XPanderPanel1.ZoomIn
        Dim GpMain As GraphPanel = Me.GetGraphPanel()
        If Not IsNothing(GpMain) Then
            GpMain.ZoomControl1.ZoomIn()
        End If
    End Sub

    Private Sub XPanderPanel1_ZoomOut() Handles XPanderPanel1.ZoomOut
        Dim GpMain As GraphPanel = Me.GetGraphPanel()
        If Not IsNothing(GpMain) Then
            GpMain.ZoomControl1.ZoomOut()
        End If
    End Sub

    ''' <summary>
    ''' Reset toggles the view: in Fill mode it returns to the original scale, and in any other mode
    ''' it fills.
    ''' </summary>
    Private Sub XPanderPanel1_ZoomReset() Handles XPanderPanel1.ZoomReset
        Dim GpMain As GraphPanel = Me.GetGraphPanel()
        If Not IsNothing(GpMain) Then
            If GpMain.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                GpMain.ZoomControl1.ZoomToOriginal()
            Else
                GpMain.ZoomControl1.ZoomToFill()
            End If
        End If
    End Sub
#End Region
    Public Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

#Region "Load Background Worker"

    ''' <summary>
    ''' Declared WithEvents so that bwLoad_DoWork attaches through its Handles clause.
    ''' </summary>
    Private WithEvents bwLoad As BackgroundWorker

    ''' <summary>
    ''' Returns early in the designer. The DPI scaling happens at most once because of
    ''' hasScaledChildWindows. The remaining order is to restore bounds, report an update, create
    ''' the messenger service, show the splash, and finally start the worker.
    ''' </summary>
    Private Sub HomeWindow2_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            Return
        End If

        Dim binding As New System.ServiceModel.BasicHttpBinding()

        If Not hasScaledChildWindows Then
            hasScaledChildWindows = True
            Dim presentationSource = System.Windows.PresentationSource.FromVisual(Me)
            ' M11 and M22 of the device transform are the horizontal and vertical DPI scale
            ' factors, for example 1.5 at 144 DPI.
            Dim dpiScaleX = presentationSource.CompositionTarget.TransformToDevice.M11
            Dim dpiScaleY = presentationSource.CompositionTarget.TransformToDevice.M22

            If dpiScaleX > 1 OrElse dpiScaleY > 1 Then 'We need to do this to the tab items so we scale safely.
                ' Threshold example: with an ActualHeight of 900 and a scale of 1.5, yPercent is
                ' 600 + 101 = 701, so a 900-high child window becomes 600.
                Dim yPercent = rootGrid.ActualHeight / dpiScaleY
                yPercent = yPercent + 101
                For Each cw In rootGrid.Children.OfType(Of Xceed.Wpf.Toolkit.ChildWindow)()
                    If cw.Height > yPercent Then
                        cw.Height = cw.Height / dpiScaleY
                    End If
                Next

                If Me.NodeInfoPopUpControl1.mainChildWindow.Height > yPercent Then
                    Me.NodeInfoPopUpControl1.mainChildWindow.Height = Me.NodeInfoPopUpControl1.mainChildWindow.Height / dpiScaleY
                End If
            End If
        End If

        Try
            If Keyboard.Modifiers <> ModifierKeys.Shift Then 'User is holding down the shift key, don't restore window positoin.
#Region "Take Previous Location/Size"
                ' The saved rectangle is used only when it is neither Empty nor all zeros.
                If Not My.Settings.LastRectStruct = System.Windows.Rect.Empty AndAlso Not (My.Settings.LastRectStruct.Left = 0 AndAlso My.Settings.LastRectStruct.Top = 0 _
                    AndAlso My.Settings.LastRectStruct.Width = 0 AndAlso My.Settings.LastRectStruct.Height = 0) Then
                    Dim rect As System.Windows.Rect = My.Settings.LastRectStruct 'Using local for prior rect. As long as we don't close until moving to monitor, 
                    'make sure we stay on that monitor.
                    Dim currentrect As System.Windows.Rect = ScreensClass.GetWindowBounds(Me)
                    ' The window is first moved to the saved bounds so that
                    ' WorkAreaBoundsForNearestMonitor measures the monitor at the saved location.
                    ' If the saved top-left lies outside that work area, the bounds captured
                    ' before the move are put back.
                    Me.Left = My.Settings.LastRectStruct.Left
                    Me.Top = My.Settings.LastRectStruct.Top
                    Me.Width = My.Settings.LastRectStruct.Width
                    Me.Height = My.Settings.LastRectStruct.Height
                    Dim SecondaryMonitorArea As Rect = ScreensClass.WorkAreaBoundsForNearestMonitor(Me).ToRectangle()

                    If Not SecondaryMonitorArea.Contains(rect.Location) OrElse Not rect.Contains(rect) Then
                        Me.Left = currentrect.Left
                        Me.Top = currentrect.Top
                        Me.Width = currentrect.Width
                        Me.Height = currentrect.Height
                    End If
                End If
#End Region
                ' Maximized is applied after the bounds are set, and only when the Shift check
                ' above allowed restoring.
                If My.Settings.LastWindowState = WindowState.Maximized Then
                    WindowState = WindowState.Maximized
                End If
            End If
        Catch ex As Exception

        End Try
        ' Matching is case-insensitive, and the message is shown at most once even if /updated
        ' appears several times.
        For Each arg As String In GlobalFunctions.CommandLineArgs
            If arg.ToLower = "/updated" Then
                Dim Message As String = "Your software has been successfully updated."
                Dim Caption As String = "SynoRia™ Update"
                Xceed.Wpf.Toolkit.MessageBox.Show(Message, Caption, Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, System.Windows.MessageBoxImage.Information)
                Exit For
            End If
        Next

        ' Each load creates a new messenger service and subscribes this window to its MessageAdded
        ' event.
        GlobalFunctions.MessengerService = New MessengerServices()
        AddHandler GlobalFunctions.MessengerService.MessageAdded, AddressOf MessengerService_MessageAdded

        Me.ChildWindow_SplashScreen.Show()

        bwLoad.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. Each locked-items setting holds entries separated by ";", with
    ''' comma-separated fields: buildings use three fields (the third must be numeric for the entry
    ''' to be released), campus maps use two and floors use four. For each entry,
    ''' UnlockAllLockedItems gets the first two fields and the matching web service call releases
    ''' the lock with False. The settings are then cleared and saved, and the latest version is
    ''' placed in e.Result for the completion event.
    ''' </summary>
    Private Sub bwLoad_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwLoad.DoWork
        Dim webClient As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
        Try

        Dim ClientVersion As RENTETORWebService.PlotterVersion

        If Not String.IsNullOrEmpty(My.Settings.LockedBuildings) Then
            ' For example, "1,2,3;4,5,6" yields two entries. Without a ";" the whole string is
            ' split as a single entry, which must still have at least three fields.
            If My.Settings.LockedBuildings.Contains(";") Then
                Dim Strikngs() = My.Settings.LockedBuildings.Split(";")
                For Each s In Strikngs
                    Dim ss As String() = s.Split(",")
                    If IsNumeric(ss(2)) Then
                        UnlockAllLockedItems(ss(0), ss(1))
                        webClient.UpdateBuildingLock(ss(0), ss(1), ss(2), False)
                    End If
                Next
            Else
                Dim Strikngs() = My.Settings.LockedBuildings.Split(",")
                If IsNumeric(Strikngs(2)) Then
                    UnlockAllLockedItems(Strikngs(0), Strikngs(1))
                    webClient.UpdateBuildingLock(Strikngs(0), Strikngs(1), Strikngs(2), False)
                End If
            End If
            My.Settings.LockedBuildings = String.Empty
        End If


        If Not String.IsNullOrEmpty(My.Settings.LockedCampusMaps) Then
            If My.Settings.LockedCampusMaps.Contains(";") Then
                Dim Strikngs() = My.Settings.LockedCampusMaps.Split(";")
                For Each s In Strikngs
                    Dim ss As String() = s.Split(",")
                    UnlockAllLockedItems(ss(0), ss(1))
                    webClient.UpdateCampusLock(ss(0), ss(1), False)
                Next
            Else
                Dim Strikngs() = My.Settings.LockedCampusMaps.Split(",")
                UnlockAllLockedItems(Strikngs(0), Strikngs(1))
                webClient.UpdateCampusLock(Strikngs(0), Strikngs(1), False)
            End If
            My.Settings.LockedCampusMaps = String.Empty
        End If

        If Not String.IsNullOrEmpty(My.Settings.LockedFloors) Then
            If My.Settings.LockedFloors.Contains(";") Then
                Dim Strikngs() = My.Settings.LockedFloors.Split(";")
                For Each s In Strikngs
                    Dim ss As String() = s.Split(",")
                    UnlockAllLockedItems(ss(0), ss(1))
                    webClient.UpdateFloorLock(ss(0), ss(1), ss(2), ss(3), False)
                Next
            Else
                Dim Strikngs() = My.Settings.LockedFloors.Split(",")
                UnlockAllLockedItems(Strikngs(0), Strikngs(1))
                webClient.UpdateFloorLock(Strikngs(0), Strikngs(1), Strikngs(2), Strikngs(3), False)
            End If
            My.Settings.LockedFloors = String.Empty
        End If
        ' All three settings are cleared again unconditionally before Save, so the persisted
        ' values are empty even if none of the branches above ran.
        My.Settings.LockedFloors = String.Empty
        My.Settings.LockedCampusMaps = String.Empty
        My.Settings.LockedBuildings = String.Empty
        My.Settings.Save()

        ' The version is requested only after every recorded lock has been released.
        ClientVersion = webClient.GetLatestPlotterVersion()

        e.Result = ClientVersion

        Finally
            ' The Finally block runs whether or not the work above throws. A faulted WCF client
            ' cannot be closed normally, so it is aborted; otherwise it is closed.
            If webClient.State = System.ServiceModel.CommunicationState.Faulted Then
                webClient.Abort()
            Else
                webClient.Close()
            End If
        End Try
    End Sub
#End Region

End Class
