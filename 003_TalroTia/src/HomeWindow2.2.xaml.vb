' Runs the main editor window's startup and tool handling. On load it restores the saved window
' placement, shows the splash screen and starts bwLoad. That worker sends stored building, campus
' and floor lock entries to the SOAP service, clears them and fetches the latest version record.
' The completion handler compares that record with the running assembly and may hand over to a
' DownloadUpdateWindow. Tool choices from XPanderPanel1 set GlobalDisplaySettings.Mode, show or
' hide the elevator and entrance editors, and are then rebroadcast. The new-floor child window and
' its Closed handler share ofd, which supplies the floor's map image.
Imports WpfCustomFileDialog
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Xceed.Wpf.Toolkit
Imports System.IO
Imports System.Windows.Controls
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.ServiceModel

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "Events"
    Private Sub XPanderPanel1_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String) Handles XPanderPanel1.SelectedToolChanged
        ' The label prefers the toolbox display name and falls back to the internal tool name when
        ' that is empty.
        txtActiveToolName.Text = XPanderPanel1.ToolBox1.SelectedToolDisplayName
        If String.IsNullOrEmpty(txtActiveToolName.Text) = True Then txtActiveToolName.Text = NewTool


        ' Only the elevator and entrance tools need cleanup when left. Cleanup runs before the new
        ' tool is set up, so going from ElevatorTool to EntranceTool hides the elevator editor
        ' before the entrance editor is shown.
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
                ' Entrance editing suppresses window keystrokes while it is active, so leaving the
                ' tool must turn them back on.
                IgnoreKeyStrokes = False

        End Select


        ' The destination manager menu stays disabled for as long as either editor tool is active.
        If NewTool = "EntranceTool" OrElse NewTool = "ElevatorTool" Then
            mnuDestManager.IsEnabled = False
        Else
            mnuDestManager.IsEnabled = True
        End If

        ' A tool name not listed here leaves the current mode unchanged.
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
                IgnoreKeyStrokes = True
                GlobalDisplaySettings.Mode = Action.Entrance
                ShowEntranceEditor()

        End Select

        ' The event is raised last, so listeners already see the new mode and editor state.
        GlobalEventThingy.Raise_SelectedToolChanged(OldTool, NewTool)

    End Sub

#Region "GraphPanel Events"

    ''' <summary>
    ''' The loop runs from the last child to the first and overwrites on each match, so the
    ''' lowest-index GraphPanel wins. With children [GraphPanel A, other, GraphPanel B], i=2 picks B
    ''' and then i=0 replaces it with A. Returns Nothing when no child is a GraphPanel.
    ''' </summary>
    Private Function GetGraphPanel() As GraphPanel

        Dim MyGraphPanel As GraphPanel = Nothing

        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then
                MyGraphPanel = CType(GraphGrid.Children(i), GraphPanel)
            End If
        Next

        Return MyGraphPanel


    End Function


    ''' <summary>
    ''' Uses the same backward scan as GetGraphPanel, so the first MultiFloorGraphPanel in child
    ''' order is returned, or Nothing if there is none.
    ''' </summary>
    Private Function GetElevatorGraphPanel() As MultiFloorGraphPanel

        Dim MyGraphPanel As MultiFloorGraphPanel = Nothing

        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is MultiFloorGraphPanel Then
                MyGraphPanel = CType(GraphGrid.Children(i), MultiFloorGraphPanel)
            End If
        Next

        Return MyGraphPanel


    End Function

    Private Sub XPanderPanel1_ShowPoiManagerRequested() Handles XPanderPanel1.ShowPoiManagerRequested

        ShowPoiManager()

    End Sub

    Private Sub XPanderPanel1_ZoomIn() Handles XPanderPanel1.ZoomIn
        Dim gp As GraphPanel = GetGraphPanel()
        If IsNothing(gp) = False Then gp.ZoomControl1.ZoomIn()
    End Sub

    Private Sub XPanderPanel1_ZoomOut() Handles XPanderPanel1.ZoomOut
        Dim gp As GraphPanel = GetGraphPanel()
        If IsNothing(gp) = False Then gp.ZoomControl1.ZoomOut()
    End Sub

    ''' <summary>
    ''' Acts as a toggle: when the zoom control is in Fill mode it goes back to the original size,
    ''' and otherwise it fits to fill.
    ''' </summary>
    Private Sub XPanderPanel1_ZoomReset() Handles XPanderPanel1.ZoomReset
        Dim gp As GraphPanel = GetGraphPanel()

        If IsNothing(gp) = False Then
            If gp.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                gp.ZoomControl1.ZoomToOriginal()
            Else
                gp.ZoomControl1.ZoomToFill()
            End If
        End If

    End Sub

    Sub MenuItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Runs the lock cleanup and version query off the UI thread. Its result is handled in
    ''' bwLoad_RunWorkerCompleted.
    ''' </summary>
    Private WithEvents bwLoad As New BackgroundWorker

    Private Sub HomeWindow2_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

#Region "Splash Screen Menu"
        ' Skips everything at design time, so the designer never starts the background load or the
        ' web calls.
        If DesignerProperties.GetIsInDesignMode(Me) Then Exit Sub

        Try


            ' Holding Shift while the window loads skips restoring the saved placement and
            ' maximized state.
            If System.Windows.Input.Keyboard.Modifiers <> ModifierKeys.Shift Then

                If My.Settings.LastRectStruct <> Rect.Empty AndAlso _
                (My.Settings.LastRectStruct.Left <> Nothing OrElse _
                My.Settings.LastRectStruct.Top <> Nothing OrElse _
                My.Settings.LastRectStruct.Width <> Nothing OrElse _
                My.Settings.LastRectStruct.Height <> Nothing) Then

                    Dim LastRect As System.Windows.Rect = My.Settings.LastRectStruct
                    Dim CurrentRect As System.Windows.Rect = ScreensClass.GetWindowBounds(Me)

                    Me.Left = LastRect.Left
                    Me.Top = LastRect.Top
                    Me.Width = LastRect.Width
                    Me.Height = LastRect.Height


                    ' The monitor is looked up after the window has moved to the saved rectangle.
                    ' If that monitor's work area does not fully contain the saved rectangle, the
                    ' bounds captured before the move are put back.
                    Dim MonitorRect As System.Windows.Rect = ScreensClass.WorkAreaBoundsForNearestMonitor(Me).ToRectangle()

                    If MonitorRect.Contains(LastRect.Location) = False OrElse MonitorRect.Contains(LastRect) = False Then
                        Me.Left = CurrentRect.Left
                        Me.Top = CurrentRect.Top
                        Me.Width = CurrentRect.Width
                        Me.Height = CurrentRect.Height

                    End If


                End If

                If My.Settings.LastWindowState = WindowState.Maximized Then
                    Me.WindowState = WindowState.Maximized
                End If

            End If

        Catch ex As Exception
        End Try


        ' The argument check ignores case, and the notice is shown at most once even if the flag
        ' repeats.
        For Each Str As String In CommandLineArgs
            If Str.ToLower = "/updated" Then
                Xceed.Wpf.Toolkit.MessageBox.Show("Your software has been successfully updated.", "MapMaker Pro Update", MessageBoxButtonEx.OK, System.Windows.MessageBoxImage.Information)
                Exit For

            End If
        Next

        ' The messenger service and its handler are in place before the splash screen appears and
        ' the background work starts.
        GlobalFunctions.MessengerService = New MessengerServices

        AddHandler GlobalFunctions.MessengerService.MessageAdded, AddressOf MessengerService_MessageAdded
        ChildWindow_SplashScreen.Show()
        bwLoad.RunWorkerAsync()


#End Region

    End Sub


    ''' <summary>
    ''' Any exception here skips the settings save and leaves the stored lock strings for a later
    ''' run. It surfaces in RunWorkerCompleted, where reading e.Result throws into that method's
    ''' empty Catch.
    ''' </summary>
    Private Sub bwLoad_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles bwLoad.DoWork

        Dim rentetor As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        Try

        ' Entries are separated by ';' and fields by ','. Each building entry needs at least three
        ' fields, or the indexing throws. An entry whose third field is not numeric is skipped, so
        ' in "a,b,12;c,d,x" only the first entry is sent.
        If String.IsNullOrEmpty(My.Settings.LockedBuildings) = False Then
            If My.Settings.LockedBuildings.Contains(";") = True Then
                Dim Items() As String = My.Settings.LockedBuildings.Split(";"c)
                For Each itm As String In Items
                    Dim SubItms() As String = itm.Split(","c)
                    If IsNumeric(SubItms(2)) Then

                        rentetor.UpdateBuildingLock(SubItms(0), SubItms(1), SubItms(2), False)
                    End If
                Next
            Else

                Dim Itms As String = My.Settings.LockedBuildings
                Dim SubItms() As String = Itms.Split(","c)

                If IsNumeric(SubItms(2)) Then

                    rentetor.UpdateBuildingLock(SubItms(0), SubItms(1), SubItms(2), False)
                End If

            End If
            My.Settings.LockedBuildings = String.Empty
        End If

        ' Campus entries use two fields and are sent without a numeric check.
        If String.IsNullOrEmpty(My.Settings.LockedCampusMaps) = False Then
            If My.Settings.LockedCampusMaps.Contains(";") Then
                Dim Items() As String = My.Settings.LockedCampusMaps.Split(";"c)
                For Each itm As String In Items


                    Dim SubItms() As String = itm.Split(","c)
                    rentetor.UpdateCampusLock(SubItms(0), SubItms(1), False)

                Next
            Else

                Dim Itms As String = My.Settings.LockedCampusMaps
                Dim SubItms() As String = Itms.Split(","c)


                rentetor.UpdateCampusLock(SubItms(0), SubItms(1), False)
            End If

            My.Settings.LockedCampusMaps = String.Empty

        End If

        ' Floor entries use four fields, all passed through to UpdateFloorLock.
        If String.IsNullOrEmpty(My.Settings.LockedFloors) = False Then
            If My.Settings.LockedFloors.Contains(";") Then
                Dim Items() As String = My.Settings.LockedFloors.Split(";"c)
                For Each itm As String In Items


                    Dim SubItms() As String = itm.Split(","c)
                    rentetor.UpdateFloorLock(SubItms(0), SubItms(1), SubItms(2), SubItms(3), False)

                Next
            Else

                Dim Itms As String = My.Settings.LockedFloors
                Dim SubItms() As String = Itms.Split(","c)


                rentetor.UpdateFloorLock(SubItms(0), SubItms(1), SubItms(2), SubItms(3), False)
            End If

            My.Settings.LockedFloors = String.Empty
        End If

        ' All three lock strings are blanked here whether or not they held anything, then
        ' persisted before the version query.
        My.Settings.LockedFloors = String.Empty
        My.Settings.LockedCampusMaps = String.Empty
        My.Settings.LockedBuildings = String.Empty

        My.Settings.Save()


        ' The version record becomes the worker result and is read back on the UI thread in
        ' RunWorkerCompleted.
        Dim tmpVersion As RENTETORWebService.PlotterVersion = rentetor.GetLatestPlotterVersion()
        e.Result = tmpVersion
        Finally
            ' Close can throw when the channel has faulted, and Abort then tears the channel down
            ' without waiting.
            Try
                rentetor.Close()
            Catch ex As Exception
                rentetor.Abort()
            End Try
        End Try

    End Sub

    Private Sub bwLoad_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bwLoad.RunWorkerCompleted

        Try
            Dim tmpNewVersion As RENTETORWebService.PlotterVersion

            tmpNewVersion = CType(e.Result, RENTETORWebService.PlotterVersion)

            Dim tmpCurrentVersion As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version

            Dim tmpNewestVersion As Version = Nothing

            ' A version string that does not parse leaves tmpNewestVersion as Nothing, so no
            ' update prompt appears.
            Version.TryParse(tmpNewVersion.Version, tmpNewestVersion)

            If IsNothing(tmpNewestVersion) = False Then

                If tmpNewestVersion > tmpCurrentVersion Then
                    Dim WhatDidYouDo As MessageBoxResult = MessageBoxResult.Cancel

                    If tmpNewVersion.Required = True Then
                        WhatDidYouDo = Xceed.Wpf.Toolkit.MessageBox.Show("Your MapMaker Pro software requires a critical update.", "MapMaker Pro - Software Update Required", MessageBoxButtonEx.UpdateExit, MessageBoxImage.Information)
                        ' For a required update, any answer other than Yes shuts the application
                        ' down. A Yes falls through to the download branch below.
                        If WhatDidYouDo <> MessageBoxResult.Yes Then

                            MyDownloadUpdateWindow = New DownloadUpdateWindow()

                            System.Windows.Application.Current.Shutdown()

                            Exit Sub

                        End If
                    Else
                            WhatDidYouDo = Xceed.Wpf.Toolkit.MessageBox.Show("A newer version of this application is available." & New String(Chr(13), 2) & "Do you want to install this update now?", "MapMaker Pro - Software Update Available", MessageBoxButtonEx.YesNo, System.Windows.MessageBoxImage.Question)
                    End If

                        ' Choosing Yes opens the download window with the record's URL and closes
                        ' this window. The Exit Sub skips GetCompatibleWebBrowsers.
                        If WhatDidYouDo = MessageBoxResult.Yes Then
                        Try
                            MyDownloadUpdateWindow = New DownloadUpdateWindow(tmpNewVersion.URL)
                            MyDownloadUpdateWindow.Show()
                            Me.Close()
                            Exit Sub
                        Catch ex As Exception
                        End Try

                        End If

                    End If

            End If

        Catch ex As Exception
        End Try

        ' Reached when no update was taken or when an error was swallowed above.
        GlobalFunctions.GetCompatibleWebBrowsers()

    End Sub

    ''' <summary>
    ''' Offers to save an unsaved project first. Failed saves are retried for as long as the user
    ''' answers Yes. The download window then opens whether or not the save succeeded. Any exception
    ''' is reported in a message box instead of starting the update.
    ''' </summary>
    Sub InstallUpdates(ByVal NewestVersion As RENTETORWebService.PlotterVersion)

        Try


            If IsNothing(CurrentProjectData) = False AndAlso CurrentProjectData.IsProjectSaved = False Then
                Dim BTN As MessageBoxButton = MessageBoxButton.YesNo
                Dim Result As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?", "Save Before Exit?", BTN)
                If Result = System.Windows.MessageBoxResult.Yes Then

                    Do
                        If SaveProject() = True Then
                            Exit Do
                        Else
                            Result = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(Chr(13), 2) & "Do you want to try again?", "Save Before Exit?", BTN)
                        End If

                    Loop While Result = System.Windows.MessageBoxResult.Yes

                End If
            End If

            MyDownloadUpdateWindow = New DownloadUpdateWindow(NewestVersion.URL)
            MyDownloadUpdateWindow.Show()
            Me.Close()
        Catch ex As Exception
            Xceed.Wpf.Toolkit.MessageBox.Show("The update could not be started." & New String(Chr(13), 2) & ex.Message, "MapMaker Pro - Software Update", MessageBoxButtonEx.OK, System.Windows.MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub SelectProjectControl1_ProjectListLoaded()
        ' Marks the splash dialog as accepted once the list has loaded.
        ChildWindow_SplashScreen.DialogResult = True
    End Sub

    Private Sub SelectClientControl1_ClientListLoaded()
        ChildWindow_SplashScreen.DialogResult = True
    End Sub

    Private Sub SelectClientControl1_ClientSelected()
        ChildWindow_SelectClient.DialogResult = True
    End Sub

    Private Sub ProjectData_ProjectLoaded() Handles MyProjectData.ProjectLoaded

        ' After a crash restore the auto-save file is no longer needed, so it is removed and the
        ' flag is reset. Later loads then skip this step.
        If IsRestoringFromCrash = True Then

            Dim CrashData() As String = My.Settings.CrashAutoSaveData.Split(";"c)

            ' The fifth field of the crash data names a file under AppDirectory, which is deleted
            ' once the project has loaded. Fewer than five fields throws here.
            If File.Exists(AppDirectory & "\" & CrashData(4)) = True Then
                File.Delete(AppDirectory & "\" & CrashData(4))
            End If

            IsRestoringFromCrash = False
        End If

        ' Every loaded project starts in pan mode, with the toolbox cursor set to match.
        GlobalDisplaySettings.Mode = Action.Pan
        ToolBoxCursorHelper(False) = "PanTool"

        XPanderPanel1.ExpanderBuildings.IsExpanded = True

        MyBusyIndicator.IsBusy = False

        sw.Stop()
        ' The title carries the project name, user ID and PID.
        Title = SelectedProjectName & " {UserID: " & CStr(UserID) & "}{PID: " & CStr(PID) & "} - Mapmaker Pro™"

        ' An empty project gets a first building named "Building #1" with ID "0". The new-floor
        ' flow opens at once so that building gets a floor.
        If MyProjectData.IsEmptyProject = True Then
            Dim tmpBuilding As BuildingToolBoxItem = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AddBuilding(False)
            GlobalFunctions.CurrentlySelectedBuilding = tmpBuilding
            tmpBuilding.BuildingName = "Building #1"
            tmpBuilding.BuildingId = CStr(0)
            tmpBuilding.DoSelectAfterLoad = True

            Me.XPanderPanel1_AddNewFloorRequested(tmpBuilding)
        Else
            lblNoFloorSelected.Visibility = Visibility.Visible
        End If

        ' Building and floor change monitoring is switched on only after the initial setup above,
        ' so that setup is not treated as edits.
        DoMonitorBuildingFloorChanges = True

        ' Frozen IDs are requested for buildings and for floors separately.
        CurrentProjectData.RequestFrozenIds(LockedItemType.Building)
        CurrentProjectData.RequestFrozenIds(LockedItemType.Floor)

    End Sub


    Private Sub GraphPanel_ZoomChanged(ByVal NewValue As Double)
        ' The value is scaled by 100 and formatted with optional digits. 1.5 shows "150%", 0.12345
        ' shows "12.35%", and 0 shows just "%" because the "#" placeholders drop zeros.
        lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", NewValue * 10 ^ 2)
    End Sub

    Private Sub GraphPanel_EnableDisableUndoRedoFeature(ByVal CanUndo As Boolean, ByVal CanRedo As Boolean)
        mnuUndo.IsEnabled = CanUndo
        mnuRedo.IsEnabled = CanRedo
    End Sub

    Public Sub New()

        InitializeComponent()

        NodeInfoPopUpControl1.Visibility = Visibility.Visible
        AddHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        ' CurrentProjectData is created before any handler that reads it can run.
        CurrentProjectData = New ProjectData()
        ' GraphGrid starts empty, so graph panels appear in it only when they are added later.
        GraphGrid.Children.Clear()
        mnuViewWeb.DataContext = System.Windows.Application.Current
        GlobalImageNotFoundRenderSource = ImageNotFoundRenderSource

        ' Menu1.IsEnabled follows GlobalDisplaySettings.IsAChildWindowOpen through a
        ' ReversableBooleanConverter built with True.
        Dim ChildWindowBinding As New Binding("IsAChildWindowOpen")
        ChildWindowBinding.Source = GlobalDisplaySettings
        ChildWindowBinding.Converter = New ReversableBooleanConverter(True)
        Menu1.SetBinding(UIElement.IsEnabledProperty, ChildWindowBinding)

        ' Only the first window constructed becomes Instance. Later ones leave it as it is.
        If IsNothing(Instance) Then Instance = Me

    End Sub

    Private Sub ChildWindow_NewFloor_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChildWindow_NewFloor.Closed

        ' The flag is cleared on every close, including a cancel.
        GlobalDisplaySettings.IsAChildWindowOpen = False

        If ChildWindow_NewFloor.DialogResult = True Then

            ' The dialog's Tag must hold the target BuildingToolBoxItem. The new floor gets its ID
            ' from its parent building before it is filled in.
            Dim NewFloor As FloorToolBoxItem = CType(ChildWindow_NewFloor.Tag, BuildingToolBoxItem).AddFloor(True)

            NewFloor.ParentBuilding.SetFloorID(NewFloor)

            Dim MyBitmap As BitmapSource = Nothing

            Dim MyBI As BitmapImage = Imaging.ImagePathToBitmapImage(ofd.FileName)

            If IsNothing(MyBI) = False Then
                ' Rebuilds the image when its device-independent size differs from its pixel size:
                ' smaller than the pixel size, or larger by more than 2. A 1000-pixel-wide image
                ' at 72 DPI measures about 1333 units, so it is recreated at 96 DPI, where it
                ' measures 1000. At 96 DPI it is used as it is.
                If MyBI.Height < MyBI.PixelHeight OrElse MyBI.Height - MyBI.PixelHeight > 2 OrElse MyBI.Width < MyBI.PixelWidth OrElse MyBI.Width - MyBI.PixelWidth > 2 Then


                    Try
                        If IsNothing(MyBI) = False Then


                            Dim imgScale As Double = 96
                            Dim imgEmbMatrixW As Integer = MyBI.PixelWidth
                            Dim imgEmbMatrixH As Integer = MyBI.PixelHeight
                            ' The stride assumes four bytes per pixel. If the copy or the create
                            ' fails, the Catch keeps the original image.
                            Dim imgStride As Integer = imgEmbMatrixW * 4

                            Dim bit(imgStride * imgEmbMatrixH - 1) As Byte

                            MyBI.CopyPixels(bit, imgStride, 0)

                            MyBitmap = BitmapSource.Create(imgEmbMatrixW, imgEmbMatrixH, imgScale, imgScale, MyBI.Format, MyBI.Palette, bit, imgStride)

                        End If


                    Catch ex As Exception
                        If IsNothing(MyBI) = False Then
                            MyBitmap = MyBI
                        End If
                    End Try

                Else
                    If IsNothing(MyBI) = False Then
                        MyBitmap = MyBI
                    End If
                End If


            End If


            ' The floor takes its name and number from the dialog fields and shows the image's
            ' file name. It is marked unsaved and selected.
            With NewFloor
                .MyGraphPanel.MapImage = MyBitmap
                .MyGraphPanel.MapImagePath = ofd.FileName
                .FloorName = txtFloorName.Text
                .FloorNumber = nupFloorNum.Value
                .TextBox1.Text = Path.GetFileName(ofd.FileName)
                .IsFloorSaved = False
                .IsSelected = True

            End With


        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        ' Accepts only when the floor number is not flagged, a name is entered and the chosen file
        ' exists. The duplicate-number message takes priority over the missing-fields message.
        If IsNewFloorNumInValid = False AndAlso txtFloorName.Text.Length > 0 AndAlso ofd.FileName.Length > 0 AndAlso File.Exists(ofd.FileName) = True Then
            ChildWindow_NewFloor.DialogResult = True
        Else
            If IsNewFloorNumInValid = True Then
                Xceed.Wpf.Toolkit.MessageBox.Show("The selected floor number is already applied to another floor." & vbNewLine & "Please select a different floor number.", "Unable To Continue", MessageBoxButtonEx.OK)
            Else
                Xceed.Wpf.Toolkit.MessageBox.Show("All fields must be set before you can add a new floor.", "Unable To Continue", MessageBoxButtonEx.OK)
            End If
        End If


    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        ChildWindow_NewFloor.DialogResult = False
    End Sub

#End Region
#End Region

#Region "Declarations"


    ''' <summary>
    ''' The new-floor dialog and its Closed handler share this dialog, so the Closed handler reads
    ''' the file chosen here.
    ''' </summary>
    Dim ofd As New OpenFileDialog(Of OpenImageWindow)()
    ''' <summary>
    ''' True while the entrance tool is active. It is set and cleared in
    ''' XPanderPanel1_SelectedToolChanged.
    ''' </summary>
    Public Property IgnoreKeyStrokes As Boolean = False

    Private WithEvents TrialStatusUpdateTimer As New DispatcherTimer()
    Private WithEvents UserInfoUpdateTimer As New DispatcherTimer()
    Private sw As New System.Diagnostics.Stopwatch


    Public Property LastDir As String = ""
    Public Property prevPID As Integer = -1
    Public Property IsNewFloorNumInValid As Boolean = False
    ''' <summary>
    ''' The characters are kept as a list of Chars, with ControlChars.Quote supplying the double
    ''' quote.
    ''' </summary>
    Public Property InvalidCharacters As Char() = {"#"c, "+"c, "\"c, "/"c, ":"c, "*"c, "?"c, ControlChars.Quote, "<"c, ">"c, "|"c}

    Private Property IsProcessingMessage As Boolean = False
    Private Property ReZoomCnt As Integer = 0


#End Region


End Class
