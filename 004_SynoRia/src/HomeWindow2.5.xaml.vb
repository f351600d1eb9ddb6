' Main window code-behind that handles the update check, client and project selection, project
' loading, new floors, zoom refitting after a window state change, merged-floor panels and saving.
' A project is picked in a chain of steps: closing ChildWindow_SelectClient builds and shows
' ChildWindow_SelectProject. Closing that one calls MyProjectData.LoadProject, and
' ProjectData_ProjectLoaded finishes the setup when the load completes. These handlers share
' GraphGrid's children, CurrentProjectData/MyProjectData, PID/prevPID, the ofd dialog field and
' the busy indicator with its three status labels, which saving and loading switch back and forth.
Option Explicit On
Option Infer On

Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Imaging

Imports System.ComponentModel
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.Xml.Serialization
Imports System.Reflection

Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Threading

Imports Ionic.Zip

Imports System.Web
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports System.Windows.Media.Animation

Imports PolygonImageLib.ConvertPolygons

Imports System.Windows.Markup

Imports WpfCustomFileDialog
Imports WPFExtensions.Controls
Imports MessageBox = Xceed.Wpf.Toolkit.MessageBox
Imports MessageBoxButtonEx = Xceed.Wpf.Toolkit.MessageBoxButtonEx

Partial Public Class HomeWindow2
    Inherits Window

    Private Sub bwLoad_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bwLoad.RunWorkerCompleted
        Try
            Dim NewestVersion As RENTETORWebService.PlotterVersion = CType(e.Result, RENTETORWebService.PlotterVersion)
            Dim CurrentVersion As Version = Assembly.GetExecutingAssembly().GetName().Version
            Dim LatestVersion As Version = Nothing
            ' If the string cannot be parsed, TryParse leaves LatestVersion as Nothing, and the
            ' whole update branch is skipped without throwing.
            Version.TryParse(NewestVersion.Version, LatestVersion)
            If Not IsNothing(LatestVersion) AndAlso LatestVersion > CurrentVersion Then
                Dim result As MessageBoxResult = MessageBoxResult.Cancel
                ' A required update offers Update/Exit buttons instead of Update/Later.
                If NewestVersion.Required Then
                    result = MessageBox.Show("Your SynoRia™ software requires a critical update.",
                                             "SynoRia™ - Software Update Required",
                                             MessageBoxButtonEx.UpdateExit,
                                             MessageBoxImage.Information)
                    ' Any answer other than Yes to a required update shuts the whole application
                    ' down. The DownloadUpdateWindow built here gets no URL and is never shown.
                    If result <> MessageBoxResult.Yes Then
                        MyDownloadUpdateWindow = New DownloadUpdateWindow()
                        Application.Current.Shutdown()
                        Exit Sub
                    End If
                Else
                    result = MessageBox.Show("A newer version of this application is available." &
                                             New String(ControlChars.Cr, 2) & "Do you want to install this update now?",
                                             "SynoRia™ - Software Update Available",
                                             MessageBoxButtonEx.UpdateLater,
                                             MessageBoxImage.Question)
                End If
                ' Yes from either prompt opens the download window with the release URL and closes
                ' this window, so browser detection is skipped. If opening it throws, the error is
                ' swallowed and startup goes on as if no update were offered.
                If result = MessageBoxResult.Yes Then
                    Try
                        MyDownloadUpdateWindow = New DownloadUpdateWindow(NewestVersion.URL)
                        MyDownloadUpdateWindow.Show()
                        Close()
                        Exit Sub
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try
        GetCompatibleWebBrowsers()
    End Sub

    ''' <summary>
    ''' Offers to save an unsaved project first, then starts the update whether the save succeeded,
    ''' failed or was declined. Any exception on the way is reported in an error box instead of
    ''' starting the update.
    ''' </summary>
    Public Sub InstallUpdates(ByVal NewestVersion As RENTETORWebService.PlotterVersion)
        Try
            ' The save prompt is skipped when there is no project object or when its changes are
            ' already saved.
            If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
                Dim buttons As MessageBoxButton = MessageBoxButton.YesNo
                If MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?",
                                   "Save Before Exit?", buttons) = MessageBoxResult.Yes Then
RetrySave:
                    If Not SaveProject() Then
                        If MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." &
                                           New String(ControlChars.Cr, 2) & "Do you want to try again?",
                                           "Save Before Exit?", buttons) = MessageBoxResult.Yes Then
                            ' Jumps back and retries the save as long as the user keeps answering
                            ' Yes, so the loop ends only on success or on No.
                            GoTo RetrySave
                        End If
                    End If
                End If
            End If
            MyDownloadUpdateWindow = New DownloadUpdateWindow(NewestVersion.URL)
            MyDownloadUpdateWindow.Show()
            Close()
        Catch ex As Exception
            MessageBox.Show("The update could not be started." & New String(ControlChars.Cr, 2) & ex.Message, "SynoRia™ - Software Update", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the splash child window once the project list has finished
    ''' loading.
    ''' </summary>
    Private Sub SelectProjectControl1_ProjectListLoaded()
        ChildWindow_SplashScreen.DialogResult = True
    End Sub

    Private Sub SelectClientControl1_ClientListLoaded()
        ChildWindow_SplashScreen.DialogResult = True
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the client picker, which triggers
    ''' ChildWindow_SelectClient_Closed.
    ''' </summary>
    Private Sub SelectClientControl1_ClientSelected()
        ChildWindow_SelectClient.DialogResult = True
    End Sub

    ''' <summary>
    ''' Raised by MyProjectData when LoadProject finishes. It re-enables the menu, removes any crash
    ''' auto-save file, switches to the pan tool, stops the busy indicator and sets the title. It
    ''' then either seeds an empty project with a first building and floor or shows the "no floor
    ''' selected" label. Last, it turns on change monitoring and asks for the frozen building and
    ''' floor ids.
    ''' </summary>
    Private Sub ProjectData_ProjectLoaded() Handles MyProjectData.ProjectLoaded
        Menu1.IsEnabled = True
        If IsRestoringFromCrash Then
            ' CrashAutoSaveData is a semicolon-separated list, and its fifth field (index 4) names
            ' a file under AppDirectory. The setting must hold at least five fields.
            Dim CrashData As String() = My.Settings.CrashAutoSaveData.Split(";"c)
            If File.Exists(AppDirectory & "\" & CrashData(4)) Then
                File.Delete(AppDirectory & "\" & CrashData(4))
            End If
            ' Clearing the flag keeps a later project load in this session from deleting the file
            ' again.
            IsRestoringFromCrash = False
        End If
        GlobalDisplaySettings.Mode = Action.Pan
        ToolBoxCursorHelper(False) = "PanTool"
        XPanderPanel1.ExpanderBuildings.IsExpanded = True
        mybusyIndicator.IsBusy = False
        sw.Stop()
        Title = SelectedProjectName & " {Project Key: " & ProjectUniqueId & "} - SynoRia™ Plotter"
        ' An empty project gets "Building #1" with id "0", which becomes the current building and
        ' is handed to the add-floor request handler. The user therefore starts with a floor ready
        ' to be created.
        If MyProjectData.IsEmptyProject Then
            Dim NewBuilding As BuildingToolBoxItem = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AddBuilding(False)
            CurrentlySelectedBuilding = NewBuilding
            NewBuilding.BuildingName = "Building #1"
            NewBuilding.BuildingId = CStr(0)
            NewBuilding.DoSelectAfterLoad = True
            XPanderPanel1_AddNewFloorRequested(NewBuilding)
        Else
            lblNoFloorSelected.Visibility = Visibility.Visible
        End If
        ' Set only after the empty-project seeding above has run.
        DoMonitorBuildingFloorChanges = True
        CurrentProjectData.RequestFrozenIds(LockedItemType.Building)
        CurrentProjectData.RequestFrozenIds(LockedItemType.Floor)
    End Sub

    Private Sub GraphPanel_ZoomChanged(ByVal NewValue As Double)
        ' The format "#.##" drops trailing zeros, so 1.2345 shows as "123.45%", 1.0 as "100%", and
        ' 0 as just "%", because # prints nothing for a zero value.
        lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", NewValue * 100)
    End Sub

    ''' <summary>
    ''' Keeps the Undo and Redo menu items in step with the graph panel's history state.
    ''' </summary>
    Private Sub GraphPanel_EnableDisableUndoRedoFeature(ByVal CanUndo As Boolean, ByVal CanRedo As Boolean)
        mnuUndo.IsEnabled = CanUndo
        mnuRedo.IsEnabled = CanRedo
    End Sub

    ''' <summary>
    ''' Initializes the fields before InitializeComponent, then wires the settings handler and
    ''' creates an empty ProjectData.
    ''' </summary>
    Public Sub New()
        IgnoreKeyStrokes = False
        TrialStatusUpdateTimer = New DispatcherTimer
        UserInfoUpdateTimer = New DispatcherTimer
        AltMsgService = New AltMessageService.Service1Client
        ' The alternate-message timer is created disabled with a 15-second interval and does
        ' nothing until something enables it.
        AltMessengerServiceTimer = New DispatcherTimer With {
            .Interval = TimeSpan.FromSeconds(15),
            .IsEnabled = False}
        Has_UnlockAllLockedItems_BeenCalled = False
        Last_UnlockAllLockedItems_UID = ""
        Last_UnlockAllLockedItems_PID = ""
        sw = New Stopwatch
        bwLoad = New BackgroundWorker
        hasScaledChildWindows = False
        LastDir = ""
        prevPID = -1
        IsNewFloorNumInValid = False
        InvalidCharacters = New Char() {"#"c, "+"c, "\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}
        IsProcessingMessage = False
        ReZoomCnt = 0
        prevZoomedNode = Nothing
        ImgSizeWarnCallback = Nothing

        InitializeComponent()

        NodeInfoPopUpControl1.Visibility = Visibility.Visible
        AddHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        CurrentProjectData = New ProjectData
        GraphGrid.Children.Clear()
        mnuViewWeb.DataContext = Application.Current
        GlobalImageNotFoundRenderSource = ImageNotFoundRenderSource

        ' Binds Menu1.IsEnabled to GlobalDisplaySettings.IsAChildWindowOpen through
        ' ReversableBooleanConverter. Each child window's Closed handler below sets that flag back
        ' to False.
        Dim IsEnabledBinding As New System.Windows.Data.Binding("IsAChildWindowOpen") With {
            .Source = GlobalDisplaySettings,
            .Converter = New ReversableBooleanConverter(True)}
        Menu1.SetBinding(UIElement.IsEnabledProperty, IsEnabledBinding)

        ' Only the first HomeWindow2 constructed becomes the shared Instance, and later windows
        ' leave it unchanged.
        If IsNothing(Instance) Then
            Instance = Me
        End If
    End Sub

#Region "New Floor Window"
    ''' <summary>
    ''' Shared by ShowOpenImageDialog_Floor, which replaces it each time, by btnOK_Click, which
    ''' checks FileName, and by ChildWindow_NewFloor_Closed, which loads the image. Until a file is
    ''' chosen, FileName is empty and OK is refused.
    ''' </summary>
    Private ofd As New OpenFileDialog(Of OpenImageWindow) ' open file dialog


    ''' <summary>
    ''' On OK, adds a floor to the BuildingToolBoxItem stored in the child window's Tag and assigns
    ''' its ID. It then loads the chosen image and applies the name, number and file name from the
    ''' dialog. The new floor is marked unsaved.
    ''' </summary>
    Private Sub ChildWindow_NewFloor_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles ChildWindow_NewFloor.Closed
        GlobalFunctions.GlobalDisplaySettings.IsAChildWindowOpen = False
        If ChildWindow_NewFloor.DialogResult = True Then
            ' Create floor
            Dim fltbi As FloorToolBoxItem
            fltbi = DirectCast(DirectCast(ChildWindow_NewFloor.Tag, BuildingToolBoxItem).AddFloor(True), FloorToolBoxItem)
            fltbi.ParentBuilding.SetFloorID(fltbi)

            '*****************
            ' Add ImgSizeWarn to fix image distortion problem
            '*****************

            Dim BmpSrc As BitmapSource = Nothing
            Dim bmpImg As BitmapImage = Imaging.ImagePathToBitmapImage(ofd.FileName)
            If Not IsNothing(bmpImg) Then
                ' Width and Height are in device-independent units, while PixelWidth and
                ' PixelHeight count pixels, and the two match only at 96 dpi. A 960-pixel-wide
                ' image at 72 dpi has Width 1280, and at 300 dpi it has Width 307.2. Both fail the
                ' test and get rebuilt. An allowance of up to 2 units above the pixel size is
                ' accepted as is.
                If bmpImg.Height < bmpImg.PixelHeight OrElse bmpImg.Height - bmpImg.PixelHeight > 2 OrElse bmpImg.Width < bmpImg.PixelWidth OrElse bmpImg.Width - bmpImg.PixelWidth > 2 Then
                    Try
                        If Not IsNothing(bmpImg) Then
                            Const dpi As Double = 96
                            Dim w As Integer = bmpImg.PixelWidth
                            Dim h As Integer = bmpImg.PixelHeight
                            ' Stride gives four bytes to each pixel, so an 800 x 600 image has a
                            ' stride of 3200 and a buffer of 1,920,000 bytes.
                            Dim stride As Integer = w * 4
                            Dim bytes(stride * h - 1) As Byte
                            bmpImg.CopyPixels(bytes, stride, 0)
                            ' Rebuilds the bitmap with the same pixels, format and palette at 96
                            ' dpi, so its displayed size equals its pixel size. If copying or
                            ' creating fails, the original bitmap is used instead.
                            BmpSrc = BitmapSource.Create(w, h, dpi, dpi, bmpImg.Format, bmpImg.Palette, bytes, stride)
                        End If
                    Catch ex As Exception
                        If Not IsNothing(bmpImg) Then
                            BmpSrc = bmpImg
                        End If
                    End Try
                Else
                    If Not IsNothing(bmpImg) Then
                        BmpSrc = bmpImg
                    End If
                End If
            End If

            ' If the image could not be loaded, MapImage is set to Nothing, but the file path is
            ' still stored.
            fltbi.MyGraphPanel.MapImage = BmpSrc
            fltbi.MyGraphPanel.MapImagePath = ofd.FileName
            fltbi.FloorName = txtFloorName.Text
            fltbi.FloorNumber = nupFloorNum.Value
            fltbi.TextBox1.Text = System.IO.Path.GetFileName(ofd.FileName)
            fltbi.IsFloorSaved = False
            fltbi.IsSelected = True ' since it was just created and added, select it.
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog with OK only when the floor number is valid, the name is not empty and the
    ''' chosen file still exists on disk. The duplicate-number message takes priority over the
    ''' missing-fields message.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnOK.Click
        ' verify ok to add floor
        If Not IsNewFloorNumInValid AndAlso
            txtFloorName.Text.Length > 0 AndAlso ofd.FileName.Length > 0 AndAlso IO.File.Exists(ofd.FileName) Then
            ChildWindow_NewFloor.DialogResult = True
        Else
            If IsNewFloorNumInValid Then
                MessageBox.Show("The selected floor number is already applied to another floor." & vbCrLf &
                           "Please select a different floor number.",
                           "Unable To Continue", MessageBoxButtonEx.OK)
            Else
                MessageBox.Show("All fields must be set before you can add a new floor.",
                           "Unable To Continue", MessageBoxButtonEx.OK)
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnCancel.Click
        ChildWindow_NewFloor.DialogResult = False
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnBrowse.Click
        ' Hands ShowOpenImageDialog_Floor to ShowChildWindow_ImgSizeWarn as a callback instead of
        ' opening the file dialog directly.
        ShowChildWindow_ImgSizeWarn(AddressOf ShowOpenImageDialog_Floor)
    End Sub

    ''' <summary>
    ''' Creates a new dialog each time and keeps IsOpenFileDialogOpen True while it is modal. The
    ''' dialog starts in the last folder used, or in DefaultMapImagesDir the first time. On success
    ''' it remembers the folder and shows a preview of the image.
    ''' </summary>
    Private Sub ShowOpenImageDialog_Floor()
        IsOpenFileDialogOpen = True

        ofd = New OpenFileDialog(Of OpenImageWindow)() With {
            .Filter = OpenFileDialogFilter_Images,
            .Multiselect = False,
            .Title = "Select A Map Image",
            .FileDlgStartLocation = AddonWindowLocation.Right,
            .FileDlgDefaultViewMode = WpfCustomFileDialog.NativeMethods.FolderViewMode.Title,
            .FileDlgOkCaption = "&Select",
            .FileDlgEnableOkBtn = False}
        If String.IsNullOrEmpty(LastDir) Then
            ofd.InitialDirectory = DefaultMapImagesDir
        Else
            ofd.InitialDirectory = LastDir
        End If
        ofd.SetPlaces("c:\", Fix(17), Fix(6), Fix(25), Fix(39))

        Dim result? As Boolean = ofd.ShowDialog()
        IsOpenFileDialogOpen = False
        ' ShowDialog returns a nullable Boolean, and both Nothing and False skip the update of the
        ' folder and preview.
        If result = True Then
            LastDir = Path.GetDirectoryName(ofd.FileName)
            Dim ImgUri As New Uri(ofd.FileName)
            imgPreview.Source = New Windows.Media.Imaging.BitmapImage(ImgUri)
        End If


    End Sub
#End Region

#Region "Select Client and Project"

    ''' <summary>
    ''' With no valid user, no selection and no floor panel loaded, offers to load the default user.
    ''' If that still yields no user, or the user refuses, the application closes. Every other path
    ''' fills the project list and shows the project picker with a new SelectProjectControl.
    ''' </summary>
    Private Sub ChildWindow_SelectClient_Closed(sender As Object, e As EventArgs) Handles ChildWindow_SelectClient.Closed
        GlobalFunctions.GlobalDisplaySettings.IsAChildWindowOpen = False

        ' A UserID of zero or below counts as no user, and a DialogResult of Nothing counts as not
        ' selected. Because GraphGrid must also be empty, cancelling while a project is open just
        ' reopens the project picker.
        If UserID <= 0 AndAlso Not ChildWindow_SelectClient.DialogResult.GetValueOrDefault() AndAlso
                GraphGrid.Children.Count = 0 Then
            Dim result As New MessageBoxResult

            result = MessageBox.Show("You did not select a user to load." & vbCrLf &
                             "Do you want to load your default user?",
                             "What do you want to do?",
                             MessageBoxButtonEx.YesNo,
                             MessageBoxImage.Question)

            If result = Windows.MessageBoxResult.Yes Then
                GetUserID()

                If UserID <= 0 Then
                    MessageBox.Show("There is an error with your user data." & vbCrLf & vbCrLf &
                                "Try reinstalling this application or contact support for further information.",
                                "User Data Error",
                                MessageBoxButtonEx.OK,
                                MessageBoxImage.Error)
                    Close()
                    Exit Sub
                End If

                ' Normally called in the child window ChildWindow_SelectProject
                ' Unless prompted to select a user one must manually call this function
                ' Populate Available Project List
                GetPoiListNames(True)

                ' Load Project Selection Dialog
                Dim myProjectView As New SelectProjectControl
                ' ProjectSelected sets DialogResult, which closes the picker and leads into
                ' ChildWindow_SelectProject_Closed.
                AddHandler myProjectView.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
                ChildWindow_SelectProject.Content = myProjectView
                ChildWindow_SelectProject.FocusedElement = myProjectView.WrapPanel1

                ChildWindow_SelectProject.Show()
            Else
                result = MessageBox.Show("You did not select a user" & vbCrLf &
                  "This application will now close.",
                  "Manager Closing",
                  MessageBoxButtonEx.OK,
                  MessageBoxImage.Error)
                Close()
            End If

        Else
            ' Normally called in the child window ChildWindow_SelectProject
            ' Unless prompted to select a user one must manually call this function
            ' Populate Available Project List
            GetPoiListNames(True)

            ' Load Project Selection Dialog
            Dim myProjectView2 As New SelectProjectControl
            AddHandler myProjectView2.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
            ChildWindow_SelectProject.Content = myProjectView2
            ChildWindow_SelectProject.FocusedElement = myProjectView2.WrapPanel1

            ChildWindow_SelectProject.Show()
        End If
    End Sub

    Private Sub SelectProjectControl1_ProjectSelected()
        ChildWindow_SelectProject.DialogResult = True
    End Sub

    ''' <summary>
    ''' With no project id and no selection, the application closes only if nothing is loaded;
    ''' otherwise the current project stays. A different PID clears the UI and loads the new project
    ''' into a fresh ProjectData, and the rest happens later in ProjectData_ProjectLoaded. Choosing
    ''' the same project again only checks whether a trial has expired.
    ''' </summary>
    Private Sub ChildWindow_SelectProject_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles ChildWindow_SelectProject.Closed
        GlobalFunctions.GlobalDisplaySettings.IsAChildWindowOpen = False

        If PID <= 0 AndAlso Not ChildWindow_SelectProject.DialogResult.GetValueOrDefault() Then
            If GraphGrid.Children.Count = 0 Then
                Dim result As New MessageBoxResult

                result = MessageBox.Show("You did not select a project" & vbCrLf &
                  "This application will now close.",
                  "Manager Closing",
                  MessageBoxButtonEx.OK,
                  MessageBoxImage.Error)
                Close()
            End If
            Exit Sub
        End If


        ' If it's a different project than what it already is then remove it completely from the UI tree

        If prevPID <> PID Then

            XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()
            ' Walks backwards so that removing a child does not shift the indices still to be
            ' visited.
            For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                Dim element As Object = GraphGrid.Children(i)
                If TypeOf element Is GraphPanel OrElse TypeOf element Is MultiFloorGraphPanel Then
                    GraphGrid.Children.Remove(DirectCast(element, UIElement))
                End If
            Next

            GetPoiListNames(False)
            DoMonitorBuildingFloorChanges = True

            '****Debug
            sw.Start()
            mybusyIndicator.IsBusy = True
            '****Debug

            GlobalDisplaySettings.Mode = Action.Design
            NodeArcContextMenusEnabled = False
            ' MaxMaps and MaxDests are copied from the previous project object before the swap.
            ' Afterwards CurrentProjectData and MyProjectData refer to the same instance.
            MyProjectData = New ProjectData
            MyProjectData.MaxMaps = CurrentProjectData.MaxMaps
            MyProjectData.MaxDests = CurrentProjectData.MaxDests
            CurrentProjectData = MyProjectData
            With XPanderPanel1.Campus_ToolBox1
                MyProjectData.LoadProject(.BuildingsAndFloors_ToolBox1, UserID, PID, "")
            End With

        Else ' same project selected
            ' A trial user here has both IsFreeUser and IsCcValid at 0 and IsTrial at 1, and the
            ' loaded user must be the signed-in account.
            If UserInfo.Status.IsFreeUser = 0 AndAlso UserInfo.Status.IsCcValid = 0 AndAlso UserInfo.Status.IsTrial = 1 AndAlso UserID = UserInfo.id Then
                ' this is a trial user
                Dim ts As New TimeSpan(
                    TrialEndDate.Ticks - Now.Ticks
                )
                ' Less than one minute also covers a negative span once the end date has passed.
                ' An end date 30 seconds ahead gives 0.5 minutes and closes the application.
                If ts.TotalMinutes < 1 Then 'expired
                    Dim result As New MessageBoxResult

                    result = MessageBox.Show("You did not select a project" & vbCrLf &
                      "This application will now close.",
                      "Manager Closing",
                      MessageBoxButtonEx.OK,
                      MessageBoxImage.Error)
                    Close()
                End If

            End If
        End If
    End Sub

#End Region

#Region " HomeWindow2 Window State Events"
    ''' <summary>
    ''' On maximize, stores the pre-maximize RestoreBounds. A new worker is then assigned to the
    ''' WithEvents field, which re-attaches the Handles methods below to it.
    ''' </summary>
    Private Sub HomeWindow2_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        If WindowState = Windows.WindowState.Maximized Then
            BeforeMaximizedBounds = RestoreBounds
        End If
        bwStateChanged = New System.ComponentModel.BackgroundWorker
        bwStateChanged.RunWorkerAsync()

    End Sub

    Private Sub bwStateChanged_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwStateChanged.DoWork
        ' The only work is a 100 ms pause. The refit in RunWorkerCompleted therefore runs back on
        ' the UI thread after that delay.
        System.Threading.Thread.Sleep(100)
    End Sub

    ''' <summary>
    ''' Finds the last GraphPanel in GraphGrid and, if it is visible, zooms it to fill. Otherwise it
    ''' looks for a MultiFloorGraphPanel. That loop has no Exit For, so it ends on the match with
    ''' the lowest index.
    ''' </summary>
    Private Sub bwStateChanged_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwStateChanged.RunWorkerCompleted
        Dim GraphPanel1 As GraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim element = GraphGrid.Children(i)
            If TypeOf element Is GraphPanel Then
                GraphPanel1 = CType(element, GraphPanel)
                Exit For
            End If
        Next
        If Not IsNothing(GraphPanel1) AndAlso GraphPanel1.Visibility = Visibility.Visible Then
            GraphPanel1.ZoomControl1.ZoomToFill()

        Else
            Dim MFGraphPanel1 As MultiFloorGraphPanel = Nothing
            For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                Dim element = GraphGrid.Children(i)
                If TypeOf element Is MultiFloorGraphPanel Then
                    MFGraphPanel1 = CType(element, MultiFloorGraphPanel)
                End If
            Next
            If Not IsNothing(MFGraphPanel1) AndAlso MFGraphPanel1.Visibility = Visibility.Visible Then

                ' When maximized in Fill mode, zooming to original first makes ZoomToFill work out
                ' the fit again for the new size.
                If Me.WindowState = Windows.WindowState.Maximized AndAlso MFGraphPanel1.ZoomControl1.Mode = ZoomControlModes.Fill Then
                    MFGraphPanel1.ZoomControl1.ZoomToOriginal()
                    MFGraphPanel1.ZoomControl1.ZoomToFill()
                Else
                    MFGraphPanel1.ZoomControl1.ZoomToFill()
                End If

            End If
        End If
    End Sub

#End Region

#Region "Multi-Floor Changes"

    ''' <summary>
    ''' Takes the first floor item of the first building, which must be a MergedFloorsToolBoxItem or
    ''' DirectCast throws. It removes existing multi-floor panels, hides single-floor panels and
    ''' adds this item's panel. It then gives the panel the collected bitmaps and the elevator
    ''' toolbox, and links elevators to their ellipse controls.
    ''' </summary>
    Private Sub MyProjectData_MergedFloorsProjectLoaded() Handles MyProjectData.MergedFloorsProjectLoaded
        ' Last Floor Loaded
        Dim fbi As MergedFloorsToolBoxItem = DirectCast(DirectCast(BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children(0), BuildingToolBoxItem).FloorsStackPanel.Children(0), MergedFloorsToolBoxItem)
        ' Remove Graph Panels
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim element As Object = GraphGrid.Children(i)
            If TypeOf element Is MultiFloorGraphPanel Then
                GraphGrid.Children.Remove(DirectCast(element, UIElement))
            ElseIf TypeOf element Is GraphPanel Then
                element.Visibility = Visibility.Hidden
            End If
        Next
        If Not IsNothing(fbi) Then
            ' Removing before adding keeps the zoom handler from being attached twice when the
            ' same panel is loaded again.
            RemoveHandler fbi.MyGraphPanel.ZoomChanged, AddressOf MultiFloorGraphPanel_ZoomChanged
            AddHandler fbi.MyGraphPanel.ZoomChanged, AddressOf MultiFloorGraphPanel_ZoomChanged
            GraphGrid.Children.Add(fbi.MyGraphPanel)
        End If
        fbi.MyGraphPanel.MapImages = bitmapList.ToArray
        fbi.MyGraphPanel.Elevator_ToolBox_ByRef = XPanderPanel1.Elevator_ToolBox1

        ' Look for valid ellipse and initialize pointer
        ' Change non-registered null ellipse pointers
        '  to registered ellipse controls
        '  by matching the x and y of the owner node


        For Each vll In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
            ' Dont care about the name
            ' Do care about Elevators
            For Each elevatorb In vll.Elevators
                ' Only elevators without an ellipse id are matched. A Node is built at the owner
                ' node's X and Y with 0 as its third argument and compared by Equals with each
                ' ellipse's node, and the first match supplies TrueID. Elevators with no match
                ' keep an empty id.
                If elevatorb.EllipseControlTrueId.Length = 0 Then
                    Dim cntr As New Node(elevatorb.OwnersNode.X, elevatorb.OwnersNode.Y, 0)
                    For Each ellip As EllipseControl In fbi.MyGraphPanel.NodesPanel.Children
                        If ellip.Node.Equals(cntr) Then
                            elevatorb.EllipseControlTrueId = ellip.TrueID
                            Exit For
                        End If
                    Next

                End If
            Next
        Next

        ' Restores the default label layout, the same one SaveProject leaves behind.
        lblLoadingProject.Visibility = Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Visibility.Collapsed
        mybusyIndicator.IsBusy = False

        '****Debug
        sw.Stop()
        '****Debug

    End Sub
    Private Sub MultiFloorGraphPanel_ZoomChanged(ByVal NewValue As Double)
        lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", NewValue * 100)
    End Sub
#End Region

#Region "Save and open with child windows of their own"
    ''' <summary>
    ''' A successful save is reported in the info bar. On failure the user can retry until the save
    ''' succeeds or they answer No.
    ''' </summary>
    Private Sub mnuSaveProject_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles mnuSaveProject.Click
RetrySave:
        If SaveProject() Then
            InfoBarControl1.ShowSuccess(SelectedProjectName & " has been saved.")
        Else
            If MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." &
                               (New String(ControlChars.Cr, 2)) & "Do you want to try again?", "Save Project Result",
                               MessageBoxButtonEx.YesNo, MessageBoxImage.Error) = Windows.MessageBoxResult.Yes Then
                GoTo RetrySave
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the busy indicator with the saving label, and DoEvents lets it render before the
    ''' blocking save. MyProjectData.SaveProject returns one result for each part saved, and the
    ''' overall result is True only if every entry is True. An empty dictionary therefore gives
    ''' True.
    ''' </summary>
    Private Function SaveProject() As Boolean
        ' Save Project data with all children Mapimages, BuildingsAndFloors, and POI ToolBox
        ' Show the busy indicator while saving

        lblSavingProject.Text = "Saving Project."

        lblSavingProject.Visibility = Visibility.Visible
        lblLoadingProject.Visibility = Visibility.Collapsed
        lblLoadingElevatorEditor.Visibility = Visibility.Collapsed
        mybusyIndicator.IsBusy = True

        DoEvents()

        '****Debug
        sw.Reset()
        sw.Start()
        '****Debug

        Dim DoSaveSuccess As New Dictionary(Of Object, Boolean)

        Try
            DoSaveSuccess = MyProjectData.SaveProject()
        Catch ex As Exception
            ' The exception object itself becomes the dictionary key, so a thrown save adds a
            ' False entry and makes the overall result fail. The full exception text is also
            ' shown.
            DoSaveSuccess(ex) = False
            MessageBox.Show(ex.ToString)
        End Try

        Dim SaveSuccess As Boolean = True
        For Each item In DoSaveSuccess
            ' And evaluates every entry with no short-circuit, so {True, False, True} gives False.
            SaveSuccess = SaveSuccess And item.Value ' if any fail the whole save has failed
        Next

        '****Debug
        sw.Stop()
        '****Debug

        ' Stop modal progress dialog
        mybusyIndicator.IsBusy = False

        ' Afterwards the loading label is left visible as the default text under the busy
        ' indicator.
        lblSavingProject.Visibility = Visibility.Collapsed
        lblLoadingProject.Visibility = Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Visibility.Collapsed

        Return SaveSuccess
    End Function


    ''' <summary>
    ''' Switching projects is left entirely to ChangeProject, and its outcome comes back through the
    ''' child window.
    ''' </summary>
    Private Sub mnuOpenProject_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles mnuOpenProject.Click
        ChangeProject() ' result returned in child window object property
    End Sub
#End Region


End Class
