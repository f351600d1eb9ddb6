' Handles the main window's menu commands and the child windows it hosts: switching client or
' project, undo and redo on the top graph panel, reloading the project, the POI manager, the
' new-floor and new-campus-map dialogs, and recovery after a crash. Reload and crash restore run
' the same sequence: clear the buildings tool box and the graph panels in GraphGrid, start sw and
' the busy indicator, build a fresh ProjectData that keeps MaxMaps and MaxDests, make it the
' current project, then call LoadProject. Most child windows set
' GlobalDisplaySettings.IsAChildWindowOpen to True when opened, and the POI manager, about box and
' campus map windows set it back to False when closed. The campus map flow keeps the chosen file
' in the shared ofd field, which is read by the browse routine, the OK check and the Closed
' handler that builds the tool box item.
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.Toolkit
Imports System.IO
Imports System.ServiceModel
Imports Newtonsoft.Json
Imports System.Windows.Media.Effects
Imports WindowsFormsApplication1
Imports SynoRia.RENTETORWebService
Imports System.Timers
Imports WpfCustomFileDialog
Imports System.Windows.Threading
Imports SynoRia.RENTETORWebService.FloorInfo
Imports System.Windows.Ink

Partial Public Class HomeWindow2
    Inherits Window

    ''' <summary>
    ''' Stores the current PID in prevPID before any picker opens. Admins get the client selector
    ''' and other users get the project selector. Each selector control is created, and its event
    ''' hooked, only while its child window has no content, so later calls reuse the same control
    ''' and the handler is never added twice.
    ''' </summary>
    Private Sub ChangeProject()
        prevPID = PID
        If UserInfo.UserType = RENTETORWebService.UserTypes.Admin Then
            If ChildWindow_SelectClient.HasContent = False Then
                Dim SelectClientControl1 As New SelectClientControl()
                AddHandler SelectClientControl1.ClientSelected,
                    AddressOf SelectClientControl1_ClientSelected
                ChildWindow_SelectClient.Content = SelectClientControl1
            End If
            ' FocusedElement is set before Show so the client combo box has focus when the window
            ' opens.
            ChildWindow_SelectClient.FocusedElement = CType(ChildWindow_SelectClient.Content, SelectClientControl).cboClient
            ChildWindow_SelectClient.Show()
        Else
            If ChildWindow_SelectProject.HasContent = False Then
                Dim SelectProjectControl1 As New SelectProjectControl()
                AddHandler SelectProjectControl1.ProjectSelected,
                    AddressOf SelectProjectControl1_ProjectSelected
                ChildWindow_SelectProject.Content = SelectProjectControl1
            End If
            ChildWindow_SelectProject.FocusedElement = CType(ChildWindow_SelectProject.Content, SelectProjectControl).WrapPanel1
            ChildWindow_SelectProject.Show()
        End If

    End Sub

    Private Sub mnuWebPreview_Click(sender As Object, e As RoutedEventArgs)
        Dim x = sender.Name
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Scans GraphGrid from the last child to the first, so the first GraphPanel found is the one
    ''' added last. For example, with children Image, GraphPanel A, MultiFloorGraphPanel, GraphPanel
    ''' B, panel B is chosen. If B is hidden, nothing is undone, even when A is visible.
    ''' </summary>
    Private Sub mnuUndo_Click(sender As Object, e As RoutedEventArgs) Handles mnuUndo.Click
        Dim CurrentGraphPanel As GraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then
                CurrentGraphPanel = CType(GraphGrid.Children(i), GraphPanel)
                Exit For
            End If
        Next
        If Not IsNothing(CurrentGraphPanel) Then
            If CurrentGraphPanel.Visibility = Windows.Visibility.Visible Then CurrentGraphPanel.Undo()
        End If
    End Sub

    ''' <summary>
    ''' Finds the target panel with the same backward search as undo and applies the same visibility
    ''' rule, then calls ReDo.
    ''' </summary>
    Private Sub mnuRedo_Click(sender As Object, e As RoutedEventArgs) Handles mnuRedo.Click
        Dim CurrentGraphPanel As GraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then
                CurrentGraphPanel = CType(GraphGrid.Children(i), GraphPanel)
                Exit For
            End If
        Next
        If Not IsNothing(CurrentGraphPanel) Then
            If CurrentGraphPanel.Visibility = Windows.Visibility.Visible Then CurrentGraphPanel.ReDo()
        End If
    End Sub

    Private Sub mnuReloadProject_Click(sender As Object, e As RoutedEventArgs) Handles mnuReloadProject.Click
        ' Unsaved changes trigger a Yes/No/Cancel prompt: Yes saves first, No reloads and discards
        ' the changes, and Cancel leaves the project as it is.
        If GlobalFunctions.CurrentProjectData.IsProjectSaved = False Then

            Dim MBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?",
                                                               "Save Before Reload?", MessageBoxButton.YesNoCancel)
            If MBoxResult = MessageBoxResult.Yes Then
' When a save fails, answering Yes to the retry prompt jumps back to this label and saves again.
' No falls through and reloads without saving, and Cancel exits.
TrySaving:
                Dim WasSaveSuccessful = SaveProject()
                If WasSaveSuccessful = False Then
                    Dim MBoxRes = Xceed.Wpf.Toolkit.MessageBox.Show(
                        "Saving changes to " & SelectedProjectName & " has failed." & New String(ControlChars.Cr, 2) &
                        "Do you want to try again?", "Save Before Reload?", MessageBoxButton.YesNoCancel)
                    If MBoxRes = MessageBoxResult.Yes Then
                        GoTo TrySaving
                    ElseIf MBoxRes = MessageBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
            ElseIf MBoxResult = MessageBoxResult.Cancel Then
                Exit Sub
            End If
        End If
        ' Undo and redo are turned off because the graph panels whose history they act on are
        ' removed below.
        mnuUndo.IsEnabled = False
        mnuRedo.IsEnabled = False
        sw.Start()
        MyBusyIndicator.IsBusy = True
        XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()
        ' Walks backwards so removing a child does not shift the indexes still to be visited. Only
        ' GraphPanel and MultiFloorGraphPanel children are removed; any other child stays. Each
        ' GraphPanel first detaches its node info pop-up handlers.
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim ctrl = GraphGrid.Children(i)
            If TypeOf (ctrl) Is GraphPanel OrElse TypeOf (ctrl) Is MultiFloorGraphPanel Then
                If TypeOf (ctrl) Is GraphPanel Then
                    CType(ctrl, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                End If
                GraphGrid.Children.Remove(ctrl)
            End If
        Next
        ' The new ProjectData takes the limits from the current project and is installed as
        ' GlobalFunctions.CurrentProjectData before LoadProject runs. Crash restore passes the
        ' autosave file path in the last argument; this call passes none.
        MyProjectData = New ProjectData
        MyProjectData.MaxMaps = GlobalFunctions.CurrentProjectData.MaxMaps
        MyProjectData.MaxDests = GlobalFunctions.CurrentProjectData.MaxDests
        GlobalFunctions.CurrentProjectData = MyProjectData
        MyProjectData.LoadProject(XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1, UserID, PID, "")
    End Sub

    ''' <summary>
    ''' Visits every building and floor tool box item. For each floor's graph panel it clears
    ''' bindings on the arc and node controls, then on the panel, the floor item and the building
    ''' item, and then forces a full collection. ToList copies each Children collection before the
    ''' loops run.
    ''' </summary>
    Private Sub ClearOldProjectDataBindingsAndGC()
        For Each bldg In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem).ToList
            For Each flr In bldg.FloorsStackPanel.Children.OfType(Of FloorToolBoxItem).ToList
                flr.MyGraphPanel.ArcsPanel.Children.OfType(Of ArcControl).ToList.ForEach(Sub(ac) BindingOperations.ClearAllBindings(ac))
                flr.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl).ToList.ForEach(Sub(ac) BindingOperations.ClearAllBindings(ac))
                BindingOperations.ClearAllBindings(flr.MyGraphPanel)
                BindingOperations.ClearAllBindings(flr)
            Next
            BindingOperations.ClearAllBindings(bldg)
        Next
        GC.Collect()
    End Sub

    Private Sub mnuManageUsers_Click(sender As Object, e As RoutedEventArgs) Handles mnuManageUsers.Click
        MsgBox("*ManageUsers* Needs To Be Programmed!")
    End Sub

    Private Sub mnuShowHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuShowHelp.Click

        ' The help document is opened through the shell. Any exception from Process.Start, such as
        ' no handler for the link, is caught and ignored, so the window stays as it was.
        Try
            Dim sInfo1 = New ProcessStartInfo(
                "https://help.example/uploads/default/files/" &
                "77dce4acf71ca184885f56ed801659d8.pdf")
            Process.Start(sInfo1)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub mnuShowAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuShowAbout.Click
        ChildWindow_AboutBox.Show()
    End Sub

    Private Sub MyAboutBoxControl_ButtonOkClicked() Handles MyAboutBoxControl.ButtonOkClicked
        ' Setting DialogResult is how the OK button ends the about box. Its Closed handler then
        ' clears the open-window flag.
        ChildWindow_AboutBox.DialogResult = True
    End Sub

    Public Sub BrowserMenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' The clicked item's DataContext must be a Browser. OriginalSource is typed as Object, so
        ' DataContext is reached by late binding.
        CType(e.OriginalSource.DataContext, Browser).OpenBrowser()
    End Sub

    Private Sub mnuPoiManager_Click(sender As Object, e As RoutedEventArgs) Handles mnuPoiManager.Click
        ShowPoiManager()
    End Sub

    ''' <summary>
    ''' Three cases. With no content, a new control is created and its close request is hooked. If
    ''' the existing control belongs to a different UserID, it is replaced by a new one. For the
    ''' same user the control is reused, and if ActivePoiListChanged is set, the flag is cleared and
    ''' the first active PoiList is selected.
    ''' </summary>
    Private Sub ShowPoiManager()
        If IsNothing(ChildWindow_PoiManager.Content) Then
            Dim c = New PoiManagerControl()
            AddHandler c.CloseWindow_Requested, AddressOf PoiManagerControl_CloseWindow_Requested
            ChildWindow_PoiManager.Content = c
        Else
            If (CType(ChildWindow_PoiManager.Content, PoiManagerControl)._UserID) <> UserID Then
                Dim c = New PoiManagerControl()
                AddHandler c.CloseWindow_Requested, AddressOf PoiManagerControl_CloseWindow_Requested
                ChildWindow_PoiManager.Content = c
            Else
                If ActivePoiListChanged = True Then
                    ActivePoiListChanged = False
                    With CType(ChildWindow_PoiManager.Content, PoiManagerControl)
                        .cboCatLists.IsDropDownOpen = True
                        ' If no list is active, ElementAtOrDefault yields Nothing and IndexOf
                        ' returns -1, which clears the combo box selection.
                        .cboCatLists.SelectedIndex =
                        .cboCatLists.Items.IndexOf(PoiLists.Where(Function(p) p.IsActive = True).ElementAtOrDefault(0))
                        .cboCatLists.IsDropDownOpen = False
                    End With
                End If
            End If
        End If
        ChildWindow_PoiManager.FocusedElement = CType(ChildWindow_PoiManager.Content, PoiManagerControl).btnListBox
        ChildWindow_PoiManager.Show()
    End Sub

    Private Sub PoiManagerControl_CloseWindow_Requested()
        ChildWindow_PoiManager.Close()
    End Sub

    Private Sub mnuDisplay_Click(sender As Object, e As RoutedEventArgs) Handles mnuDisplay.Click
        ' Marking the click handled stops it from bubbling up to parent menu items.
        e.Handled = True
    End Sub

    Private Sub mnuDisplay_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles mnuDisplay.SubmenuClosed
    End Sub

    Private Sub ChildWindow_PoiManager_Closed(sender As Object, e As EventArgs) _
            Handles ChildWindow_PoiManager.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
    End Sub

    ''' <summary>
    ''' If the control does not allow closing yet, the close is cancelled and handed to the
    ''' control's DelayedClose.
    ''' </summary>
    Private Sub ChildWindow_PoiManager_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles ChildWindow_PoiManager.Closing
        Dim Pmc = CType(ChildWindow_PoiManager.Content, PoiManagerControl)
        If Not Pmc.AllowClose Then
            e.Cancel = True
            Pmc.DelayedClose()
        End If
    End Sub

    Private Sub ChildWindow_AboutBox_Closed(sender As Object, e As EventArgs) _
            Handles ChildWindow_AboutBox.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
    End Sub

    Private Sub ChildWindow_AboutBox_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_AboutBox.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_NewFloor_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_NewFloor.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
        ' FloorNumbers keeps the building's allowed numbers that are not frozen, not used and not
        ' negative, sorted ascending. The first one becomes the default number and name. For
        ' example, allowed numbers -1, 0 (used), 1 (frozen), 2 and 3 give 2 and 3, so the dialog
        ' opens with 2 and "Floor 2".
        FloorNumbers = CurrentlySelectedBuilding.AllowedFloorNumbers _
                .Where(Function(fni) fni.frozen = False AndAlso fni.used = False AndAlso fni.number >= 0) _
                .OrderBy(Function(fni) fni.number)
        nupFloorNum.Value = FloorNumbers(0).number
        txtFloorName.Text = "Floor " & FloorNumbers(0).number
    End Sub

    Private Sub ChildWindow_PoiManager_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_PoiManager.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_SelectClient_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_SelectClient.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_SelectProject_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_SelectProject.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_SplashScreen_Closed(sender As Object, e As EventArgs) _
            Handles ChildWindow_SplashScreen.Closed
        ' When the splash screen closes with DialogResult False, the user is told and the main
        ' window closes. Crash restore sets DialogResult to True so this path does not run.
        If ChildWindow_SplashScreen.DialogResult <> True Then
            Xceed.Wpf.Toolkit.MessageBox.Show(
                "You did not login." & ControlChars.CrLf & "This application will now close.", "SynoRia™ Closing",
                                              MessageBoxButton.OK, MessageBoxImage.Hand)
            Me.Close()
        End If
    End Sub

    Private Sub ChildWindow_SplashScreen_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_SplashScreen.Opened

    End Sub

    ''' <summary>
    ''' Re-centres every open ChildWindow that is a direct child of rootGrid whenever the main
    ''' window is resized. Closed child windows are skipped.
    ''' </summary>
    Private Sub HomeWindow2_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        For Each obj In rootGrid.Children
            If TypeOf (obj) Is ChildWindow Then
                Dim child = CType(obj, ChildWindow)
                If child.IsOpen Then
                    child.CenterChildWindow()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when the number in nupFloorNum matches an allowed floor number that is frozen or used.
    ''' It is reset to False when the number is free or the box is cleared.
    ''' </summary>
    Private IsNewFloorNumInValid As Boolean


    ''' <summary>
    ''' Checks the spinner value against CurrentlySelectedBuilding.AllowedFloorNumbers and does
    ''' nothing when no building is selected.
    ''' </summary>
    Private Sub nupFloorNum_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) _
            Handles nupFloorNum.ValueChanged
        If IsNothing(CurrentlySelectedBuilding) = False Then
            Dim val As Integer? = e.NewValue
            If val IsNot Nothing Then
                Dim lbfni = CurrentlySelectedBuilding.AllowedFloorNumbers _
                    .Where(Function(ni) ni.number = val).ElementAtOrDefault(0)
                If lbfni.frozen = True OrElse lbfni.used = True Then
                    ErrorMsgFloorNum.Text = "The floor number """ & val.ToString & """ has already been used by" &
                                            " another floor."
                    ErrorMsgFloorNum.Visibility = Windows.Visibility.Visible
                    IsNewFloorNumInValid = True
                Else
                    ErrorMsgFloorNum.Visibility = Windows.Visibility.Hidden
                    IsNewFloorNumInValid = False
                    ' The name follows the number only while it is "Floor " plus a number. For
                    ' example, "Floor 2" strips to "2", which is numeric, so moving to 3 gives
                    ' "Floor 3". A typed name such as "Lobby" is left as it is.
                    If IsNumeric((txtFloorName.Text.Replace("Floor ", "")).Trim) Then
                        txtFloorName.Text = "Floor " & e.NewValue
                    End If
                End If
            Else
                ' A cleared spinner hides the error and counts as valid.
                ErrorMsgFloorNum.Visibility = Windows.Visibility.Hidden
                IsNewFloorNumInValid = False
            End If
        End If
    End Sub

    Private Sub mnuDisplayDefaults_Click(sender As Object, e As RoutedEventArgs) _
            Handles mnuDisplayDefaults.Click, btnDisplayDefaults.Click
        ApplyDisplaySettingsDefaults()
    End Sub

    Private Sub txtFloorName_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) _
            Handles txtFloorName.PreviewTextInput
        ' The first of two filters: typed characters in InvalidCharacters are refused before they
        ' reach the text box.
        For Each ch As Char In e.Text
            If InvalidCharacters.Contains(ch) Then
                e.Handled = True
            End If
        Next
    End Sub

    Private Sub txtFloorName_TextChanged(sender As Object, e As TextChangedEventArgs) _
            Handles txtFloorName.TextChanged
        ' The second filter strips InvalidCharacters from changes that bypass typing, such as a
        ' paste or code setting Text. Writing Text here raises TextChanged again, and that second
        ' pass finds nothing left to remove.
        If e.Changes.Any Then
            Dim str = txtFloorName.Text
            For Each ch In InvalidCharacters
                str = str.Replace(ch, "")
            Next
            txtFloorName.Text = str
        End If
    End Sub


    Private Sub btnCampusBrowse_Click(sender As Object, e As RoutedEventArgs) _
            Handles btnCampusBrowse.Click
        ' The dialog routine is passed as a delegate to the image size warning window rather than
        ' being opened here.
        ShowChildWindow_ImgSizeWarn(AddressOf ShowOpenImageDialog_Campus)
    End Sub
    ''' <summary>
    ''' IsOpenFileDialogOpen is True only while the modal dialog is up. A fresh dialog is stored in
    ''' ofd on each browse, because the OK button and the Closed handler read ofd.FileName.
    ''' </summary>
    Private Sub ShowOpenImageDialog_Campus()
        IsOpenFileDialogOpen = True
        ofd = New OpenFileDialog(Of OpenImageWindow)()
        With ofd
            .Filter = OpenFileDialogFilter_Images
            .Multiselect = False
            .Title = "Select A Campus Map Image"
            .FileDlgStartLocation = CType(1, AddonWindowLocation)
            .FileDlgDefaultViewMode = CType(28718, WpfCustomFileDialog.NativeMethods.FolderViewMode)
            .FileDlgOkCaption = "&Select"
            .FileDlgEnableOkBtn = False
            ' The dialog starts in the last folder a campus image was picked from, or in
            ' DefaultMapImagesDir on the first use.
            If String.IsNullOrEmpty(LastDir) Then
                .InitialDirectory = DefaultMapImagesDir
            Else
                .InitialDirectory = LastDir
            End If
            .SetPlaces(CType("c:\", Object), Fix(17), Fix(6), Fix(25), Fix(39))
        End With
        Dim result = ofd.ShowDialog()
        IsOpenFileDialogOpen = False
        ' Only a confirmed pick updates LastDir and the preview image. Cancelling leaves the
        ' preview as it was.
        If result.HasValue AndAlso result.Value = True Then
            LastDir = Path.GetDirectoryName(ofd.FileName)
            imgCampusPreview.Source = New BitmapImage(New Uri(ofd.FileName))

        End If
    End Sub

    Private Sub btnCampusCancel_Click(sender As Object, e As RoutedEventArgs) _
            Handles btnCampusCancel.Click
        ChildWindow_NewCampusMap.DialogResult = False
    End Sub
    Private Sub btnCampusOK_Click(sender As Object, e As RoutedEventArgs) _
            Handles btnCampusOK.Click
        ' Accepts only after a dialog has been shown and its FileName names a file that still
        ' exists. Otherwise the window stays open with a message.
        If ofd IsNot Nothing AndAlso ofd.FileName.Length > 0 AndAlso File.Exists(ofd.FileName) Then
            ChildWindow_NewCampusMap.DialogResult = True
        Else
            Xceed.Wpf.Toolkit.MessageBox.Show("All fields must be set before you can add a new floor.",
                                              "Unable To Continue", MessageBoxButton.OK)
        End If
    End Sub

    Private Sub ChildWindow_NewCampusMap_Opened(sender As Object, e As EventArgs) _
            Handles ChildWindow_NewCampusMap.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_NewCampusMap_Closed(sender As Object, e As EventArgs) _
            Handles ChildWindow_NewCampusMap.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
        ' On acceptance, the chosen file becomes a new campus map tool box item. On cancel,
        ' nothing is built.
        If ChildWindow_NewCampusMap.DialogResult = True Then
            Dim tbi = New CampusMapToolBoxItem(True)
            Dim MapBS As BitmapSource = Nothing
            Dim TempBmpImging = Imaging.ImagePathToBitmapImage(ofd.FileName)
            ' The image is redrawn at 96 dpi when its size in device-independent units is smaller
            ' than its pixel size or larger by more than 2. For example, a 1000×800 pixel image at
            ' 72 dpi measures about 1333×1067 units, so it is rebuilt; at 96 dpi the sizes match
            ' and the image is used as loaded.
            If IsNothing(TempBmpImging) = False AndAlso
                    (TempBmpImging.Height < TempBmpImging.PixelHeight OrElse
                    TempBmpImging.Height - TempBmpImging.PixelHeight > 2.0 OrElse
                    TempBmpImging.Width < TempBmpImging.PixelWidth OrElse
                    TempBmpImging.Width - TempBmpImging.PixelWidth > 2.0) Then
                Try
                    If IsNothing(TempBmpImging) = False Then
                        Dim dpi As Double = 96
                        Dim width As Integer = TempBmpImging.PixelWidth
                        Dim height As Integer = TempBmpImging.PixelHeight
                        ' Stride is four bytes per pixel. For example, a width of 1000 gives 4000
                        ' and, with a height of 800, a buffer of 3,200,000 bytes. If CopyPixels or
                        ' Create throws, the catch falls back to the image as loaded.
                        Dim StrideCFB0RP0 As Integer = width * 4
                        Dim rawImage(StrideCFB0RP0 * height - 1) As Byte
                        TempBmpImging.CopyPixels(rawImage, StrideCFB0RP0, 0)
                        MapBS = BitmapSource.Create(width, height, dpi, dpi, TempBmpImging.Format, TempBmpImging.Palette,
                                                   rawImage, StrideCFB0RP0)
                    End If
                Catch ex As Exception
                    If IsNothing(TempBmpImging) = False Then
                        MapBS = TempBmpImging
                    End If
                End Try
            Else
                If IsNothing(TempBmpImging) = False Then
                    MapBS = TempBmpImging
                End If
            End If

            ' The panel keeps the possibly rebuilt image and the original file path, and the
            ' item's label shows only the file name.
            tbi.MyGraphPanel.MapImage = MapBS
            tbi.MyGraphPanel.MapImagePath = ofd.FileName
            tbi.TextBox1.Text = Path.GetFileName(ofd.FileName)
            ' ChildWindow_NewCampusMap.Tag must hold the Campus_ToolBox that receives the new
            ' item.
            CType(ChildWindow_NewCampusMap.Tag, Campus_ToolBox).AddCampusMapToolBoxItem(tbi)
        End If
    End Sub

    ''' <summary>
    ''' The crash record is a semicolon-separated string: field 0 is the user id, 1 the project
    ''' owner, 2 the project id, 3 the project name and 4 a file name under AppDirectory. Returns
    ''' True only when the user accepts the restore. Settings are saved on every path.
    ''' </summary>
    Private Function OfferToRecoverFromCrash() As Boolean
        Dim IsRestoringFromCrash As Boolean = False
        Dim autosavedata = My.Settings.CrashAutoSaveData
        Dim CrashSaveDataParts = autosavedata.Split(CType(";", Char))
        ' A record left by a different user is discarded without asking: both settings are cleared
        ' and its autosave file is deleted.
        If CType(CrashSaveDataParts(0), Integer) <> UserInfo.id Then
            My.Settings.CrashAutoSaveDate = DateTime.MinValue
            My.Settings.CrashAutoSaveData = String.Empty
            If File.Exists(AppDirectory & "\" & CrashSaveDataParts(4)) Then _
                File.Delete(AppDirectory & "\" & CrashSaveDataParts(4))
            IsRestoringFromCrash = False
        Else
            ' If the autosave file is gone, the record is kept and the method returns False.
            If File.Exists(AppDirectory & "\" & CrashSaveDataParts(4)) Then
                Dim s As String = ControlChars.NewLine & ControlChars.NewLine
                s = s & "Project ID: " & CType(CrashSaveDataParts(2), String) & ControlChars.NewLine
                s = s & "Project Name: " & CType(CrashSaveDataParts(3), String) & ControlChars.NewLine
                s = s & "Crash Date: " & My.Settings.CrashAutoSaveDate.ToLocalTime.ToString
                Dim msgResult = Xceed.Wpf.Toolkit.MessageBox.Show(
                        "Your last session crashed. Do you want to restore it now?" & s,
                        "Restore Session", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
                ' Declining, which is also the default button, clears the record and deletes the
                ' autosave file.
                If msgResult <> MessageBoxResult.Yes Then
                    My.Settings.CrashAutoSaveDate = DateTime.MinValue
                    My.Settings.CrashAutoSaveData = String.Empty
                    File.Delete(AppDirectory & "\" & CrashSaveDataParts(4))
                    IsRestoringFromCrash = False
                Else
                    ' Accepting clears only the date and keeps the record text. UserID comes from
                    ' field 1, the project owner, rather than the logged-in user. For example,
                    ' "12;34;567;Campus;a.dat" for user 12 loads project 567 as owner 34 from
                    ' AppDirectory\a.dat.
                    IsRestoringFromCrash = True
                    GlobalFunctions.IsRestoringFromCrash = True
                    My.Settings.CrashAutoSaveDate = DateTime.MinValue
                    UserID = CType(CrashSaveDataParts(1), Integer)
                    PID = CType(CrashSaveDataParts(2), Integer)
                    ' MaxMaps for the restored project is read from the ManagerApiSoap web
                    ' service, and the client is closed straight after. MaxDests is set to -1.
                    Dim svc = New ManagerApiSoapClient("ManagerApiSoap")
                    CurrentProjectData.MaxMaps = svc.GetMaxMapsEx(PID)
                    svc.Close()
                    CurrentProjectData.MaxDests = -1
                    SelectedProjectName = CType(CrashSaveDataParts(3), String)
                    GetPoiListNames(False)
                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()
                    ' Clears the tool box and graph panels the same way a reload does, before the
                    ' autosave file is loaded.
                    For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                        Dim ctrl = GraphGrid.Children(i)
                        If TypeOf (ctrl) Is GraphPanel OrElse TypeOf (ctrl) Is MultiFloorGraphPanel Then
                            GraphGrid.Children.Remove(ctrl)
                        End If
                    Next
                    sw.Start()
                    MyBusyIndicator.IsBusy = True
                    GlobalDisplaySettings.Mode = Action.Design

                    NodeArcContextMenusEnabled = False

                    MyProjectData = New ProjectData
                    MyProjectData.MaxMaps = CurrentProjectData.MaxMaps
                    MyProjectData.MaxDests = CurrentProjectData.MaxDests
                    CurrentProjectData = MyProjectData
                    ' Setting the splash screen's DialogResult to True marks the session as logged
                    ' in, so the splash Closed handler does not shut the application.
                    ChildWindow_SplashScreen.DialogResult = True

                    MyProjectData.LoadProject(XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1, UserID, PID,
                                              AppDirectory & "\" & CrashSaveDataParts(4))

                End If
            Else
                IsRestoringFromCrash = False
            End If
        End If
        My.Settings.Save()
        Return IsRestoringFromCrash
    End Function

End Class
