' The partial window class runs the login, crash-recovery and project-selection startup path,
' validates the new-floor number and name, and drives the dialog for adding a campus map image. It
' also switches the busy-indicator labels and queues incoming push messages. After UserValidated,
' crash recovery is offered first, and an accepted restore loads the project directly and skips
' selection. Otherwise admins get a client selector and other users get a project selector.
' Several handlers share state: the ofd field carries the chosen image file from the browse button
' to the OK and Closed handlers, and GlobalDisplaySettings.IsAChildWindowOpen marks when a child
' window is showing.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Markup
Imports System.Xml
Imports AvalonDock.Layout
Imports UIControls
Imports WpfCustomFileDialog
Imports Xceed
Imports TalroTia.RENTETORWebService
Imports System.ComponentModel

Partial Public Class HomeWindow2
    Inherits Global.System.Windows.Window

#Region "Window Events"

    ''' <summary>
    ''' Raises the shared flag that marks a child window as open. The new campus map dialog clears
    ''' the same flag in its own Closed handler.
    ''' </summary>
    Private Sub ChildWindow_SelectProject_Opened(sender As Object, e As EventArgs) Handles ChildWindow_SelectProject.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_SplashScreen_Closed(sender As Object, e As EventArgs) Handles ChildWindow_SplashScreen.Closed
        ' A False dialog result means the user did not log in, so the main window is closed once
        ' the message is acknowledged.
        If ChildWindow_SplashScreen.DialogResult = Not True Then
            Xceed.Wpf.Toolkit.MessageBox.Show("You did not login." & vbCrLf & "This application will now close.", "MapMaker Pro Closing", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
            ' stop the app (once the user acknowledges the message)
            Me.Close()
        End If
    End Sub

    Private Sub ChildWindow_SplashScreen_Opened(sender As Object, e As EventArgs) Handles ChildWindow_SplashScreen.Opened

    End Sub

    ''' <summary>
    ''' Open child windows are re-centered on every resize so they stay in the middle of rootGrid.
    ''' Closed ones are skipped.
    ''' </summary>
    Private Sub HomeWindow2_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        'center child windows
        For Each o In rootGrid.Children
            If TypeOf o Is Xceed.Wpf.Toolkit.ChildWindow Then
                Dim cw = DirectCast(o, Xceed.Wpf.Toolkit.ChildWindow)
                If cw.IsOpen Then
                    cw.CenterChildWindow()
                End If
            End If
        Next
    End Sub

    Private Sub nupFloorNum_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles nupFloorNum.ValueChanged
        ' With no building selected there is no list of allowed floor numbers to check against.
        If IsNothing(CurrentlySelectedBuilding) Then Exit Sub

        ' NewValue arrives as Object. Converting it to Integer? lets a cleared spinner reach the
        ' Else branch, which simply hides the error.
        Dim nupValue As Integer? = e.NewValue
        If nupValue.HasValue Then
            ' Picks the first allowed-floor entry whose number matches the spinner value, or the
            ' default if none matches.
            Dim info = CurrentlySelectedBuilding.AllowedFloorNumbers.Where( _
                    Function(c)
                        Return c.number = nupValue
                    End Function).ElementAtOrDefault(0)
            ' A frozen or already used number is rejected. The message is shown and
            ' IsNewFloorNumInValid records the rejection for the rest of the window.
            If info.frozen OrElse info.used Then
                ErrorMsgFloorNum.Text = "The floor number """ & nupValue.Value.ToString() & """ has already been used by another floor."
                ErrorMsgFloorNum.Visibility = Visibility.Visible
                IsNewFloorNumInValid = True
            Else
                ErrorMsgFloorNum.Visibility = Visibility.Collapsed
                IsNewFloorNumInValid = False
                ' The name is only regenerated while it still has the automatic form. For example,
                ' "Floor 3" strips to "3", which is numeric, so a new value of 4 gives "Floor 4".
                ' A custom name such as "Lobby" is not numeric and is kept.
                If IsNumeric(txtFloorName.Text.Replace("Floor ", "").Trim()) Then
                    txtFloorName.Text = "Floor " & e.NewValue
                End If
            End If
        Else
            ErrorMsgFloorNum.Visibility = Visibility.Collapsed
            IsNewFloorNumInValid = False
        End If
    End Sub

    Private Sub mnuDisplayDefaults_Click(sender As Object, e As RoutedEventArgs) Handles mnuDisplayDefaults.Click, btnDisplayDefaults.Click
        ApplyDisplaySettingsDefaults()
    End Sub

#End Region

#Region "Text Input Validation"
    ''' <summary>
    ''' Any character of the composed input found in InvalidCharacters marks the event handled, so
    ''' none of that input reaches the text box.
    ''' </summary>
    Private Sub txtFloorName_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles txtFloorName.PreviewTextInput
        Dim s As String = e.Text
        For i As Integer = 0 To s.Length - 1
            If System.Linq.Enumerable.Contains(InvalidCharacters, s(i)) Then
                e.Handled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pasted text does not pass through PreviewTextInput, so every invalid character is stripped
    ''' from the whole text after each change.
    ''' </summary>
    Private Sub txtFloorName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFloorName.TextChanged
        If e.Changes.Any Then
            'make sure the text can't paste bad characters in
            Dim s As String = txtFloorName.Text
            For Each c As Char In InvalidCharacters
                s = s.Replace(c, "")
            Next
            txtFloorName.Text = s
        End If
    End Sub

#End Region


#Region "Window NewCampusMap Events"
    Private Sub btnCampusBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnCampusBrowse.Click
        ' IsOpenFileDialogOpen stays raised only while the modal dialog is showing and is cleared
        ' as soon as ShowDialog returns.
        IsOpenFileDialogOpen = True
        'get the image file and add the file information to our new CampusMap object to get ready save and display
        ofd = New OpenFileDialog(Of OpenImageWindow)
        ofd.Filter = OpenFileDialogFilter_Images
        ofd.Multiselect = False
        ofd.Title = "Select A Campus Map Image"
        ofd.FileDlgStartLocation = AddonWindowLocation.Right
        ofd.FileDlgDefaultViewMode = 28718
        ofd.FileDlgOkCaption = "&Select"
        ofd.FileDlgEnableOkBtn = False 'disable the "Select" button until an image has been selected
        ' Browsing starts in the folder of the last chosen map image, falling back to
        ' DefaultMapImagesDir until one has been picked.
        If String.IsNullOrEmpty(LastDir) Then
            ofd.InitialDirectory = DefaultMapImagesDir
        Else
            ofd.InitialDirectory = LastDir
        End If
        ofd.SetPlaces("c:\", Fix(17), Fix(6), Fix(25), Fix(39))
        Dim res = ofd.ShowDialog()
        IsOpenFileDialogOpen = False
        ' Only a confirmed selection updates LastDir and the preview. Cancelling leaves both as
        ' they were.
        If res AndAlso res Then
            LastDir = Path.GetDirectoryName(ofd.FileName)
            imgCampusPreview.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(ofd.FileName))
        End If
    End Sub

    Private Sub btnCampusCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCampusCancel.Click
        ' A False result lets ChildWindow_NewCampusMap_Closed skip building any toolbox item.
        ChildWindow_NewCampusMap.DialogResult = False
    End Sub

    Private Sub btnCampusOK_Click(sender As Object, e As RoutedEventArgs) Handles btnCampusOK.Click
        ' The dialog is accepted only when a file was chosen and still exists on disk. Otherwise
        ' it stays open after the message.
        If ofd.FileName.Length > 0 AndAlso IO.File.Exists(ofd.FileName) Then
            ChildWindow_NewCampusMap.DialogResult = True
        Else
            Xceed.Wpf.Toolkit.MessageBox.Show("All fields must be set before you can add a new floor.", "Unable To Continue", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK)
            Exit Sub
        End If
    End Sub

    Private Sub ChildWindow_NewCampusMap_Opened(sender As Object, e As EventArgs) Handles ChildWindow_NewCampusMap.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_NewCampusMap_Closed(sender As Object, e As EventArgs) Handles ChildWindow_NewCampusMap.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
        ' Only an accepted dialog produces a new campus map toolbox item.
        If ChildWindow_NewCampusMap.DialogResult = True Then
            Dim tbi As New CampusMapToolBoxItem(True)
            Dim imgSource As BitmapSource = Nothing
            Dim bitmap As BitmapImage = Imaging.ImagePathToBitmapImage(ofd.FileName)
            ' A bitmap whose size in device-independent units is smaller than its pixel size, or
            ' larger by more than 2, was saved at a DPI far from 96. For example, a
            ' 1000-pixel-wide image at 72 DPI reports Width 1333.3, which is over the margin, so
            ' it is rebuilt.
            If Not IsNothing(bitmap) AndAlso (bitmap.Height < bitmap.PixelHeight OrElse bitmap.Height - bitmap.PixelHeight > 2 OrElse bitmap.Width < bitmap.PixelWidth OrElse bitmap.Width - bitmap.PixelWidth > 2) Then
                'correct the issue with the image
                Try
                    If Not IsNothing(bitmap) Then
                        Dim dpi As Double = 96
                        Dim pxWidth As Integer = bitmap.PixelWidth
                        Dim pxHeight As Integer = bitmap.PixelHeight
                        ' The stride assumes 4 bytes per pixel. If copying or creating the bitmap
                        ' fails for the image's format, the Catch falls back to the bitmap as
                        ' loaded.
                        Dim stride As Integer = pxWidth * 4 ' 4 bytes per pixel
                        Dim pixelData As Byte() = New Byte(stride * pxHeight - 1) {}
                        bitmap.CopyPixels(pixelData, stride, 0)
                        ' The same pixels are recreated at 96 DPI, so the displayed size equals
                        ' the pixel size: one unit per pixel.
                        imgSource = BitmapSource.Create(pxWidth, pxHeight, dpi, dpi, bitmap.Format, bitmap.Palette, pixelData, stride)
                    End If
                Catch ex As Exception
                    If Not IsNothing(bitmap) Then
                        imgSource = bitmap
                    End If
                End Try
            Else
                'no correction is needed
                If Not IsNothing(bitmap) Then
                    imgSource = bitmap
                End If
            End If

            ' imgSource is still Nothing here when the image could not be loaded at all.
            tbi.MyGraphPanel.MapImage = imgSource
            tbi.MyGraphPanel.MapImagePath = ofd.FileName
            tbi.TextBox1.Text = IO.Path.GetFileName(ofd.FileName)
            ' The Campus_ToolBox that opened this dialog is expected in its Tag. The cast fails if
            ' Tag holds anything else.
            DirectCast(ChildWindow_NewCampusMap.Tag, Campus_ToolBox).AddCampusMapToolBoxItem(tbi)
        End If
    End Sub

#End Region

#Region "Start Up Functions"
    ''' <summary>
    ''' CrashAutoSaveData is a ';'-separated record read by position: 0 the crashed user's id, 1 the
    ''' UserID, 2 the project id, 3 the project name, 4 the autosave file name under AppDirectory.
    ''' The function returns True only when the user accepts and the project load has been started.
    ''' </summary>
    Private Function OfferToRecoverFromCrash() As Boolean
        Dim res As Boolean = False
        Dim settings() As String = My.Settings.CrashAutoSaveData.Split(";")
        ' The string converts implicitly to Integer. An empty or malformed record throws here, and
        ' the caller's Catch then continues the normal login path.
        Dim crashUserId As Integer = settings(0)
        ' Crash data belonging to a different user is discarded together with its autosave file,
        ' so the current user is never offered it.
        If Not crashUserId = UserInfo.id Then
            'reset the settings
            My.Settings.CrashAutoSaveDate = DateTime.MinValue
            My.Settings.CrashAutoSaveData = String.Empty
            'delete the file
            If System.IO.File.Exists(AppDirectory & "\" & settings(4)) Then
                System.IO.File.Delete(AppDirectory & "\" & settings(4))
            End If
            res = False
        ElseIf System.IO.File.Exists(AppDirectory & "\" & settings(4)) Then
            Dim msg As String = vbCrLf & vbCrLf
            msg &= "Project ID: " & settings(2) & vbCrLf
            msg &= "Project Name: " & settings(3) & vbCrLf
            msg &= "Crash Date: " & My.Settings.CrashAutoSaveDate.ToLocalTime.ToString()
            Dim mbr = Xceed.Wpf.Toolkit.MessageBox.Show("Your last session crashed. Do you want to restore it now?" & msg, "Restore Session", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            ' Any answer but Yes clears the record and deletes the file, so the offer is not
            ' repeated on the next login.
            If Not mbr = MessageBoxResult.Yes Then
                'reset the settings
                My.Settings.CrashAutoSaveDate = DateTime.MinValue
                My.Settings.CrashAutoSaveData = String.Empty
                'delete the file
                System.IO.File.Delete(AppDirectory & "\" & settings(4))
                res = False
            Else
                res = True
                IsRestoringFromCrash = True
                ' On restore only the date is cleared. CrashAutoSaveData itself is kept.
                My.Settings.CrashAutoSaveDate = DateTime.MinValue
                'load project data
                UserID = settings(1)
                PID = settings(2)
                Dim SProxy = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
                CurrentProjectData.MaxMaps = SProxy.GetMaxMapsEx(PID)
                SProxy.Close()
                CurrentProjectData.MaxDests = -1
                SelectedProjectName = settings(3)
                GetPoiListNames()

                'reset the campustoolbox
                XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()

                'remove BuildingGraphPanels
                For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                    Dim o As Object = GraphGrid.Children(i)
                    If TypeOf o Is GraphPanel OrElse TypeOf o Is MultiFloorGraphPanel Then
                        GraphGrid.Children.Remove(DirectCast(o, UIElement))
                    End If
                Next

                'loading project busy indicator
                sw.Start()
                MyBusyIndicator.IsBusy = True

                'always load in design mode
                GlobalDisplaySettings.Mode = Action.Design
                NodeArcContextMenusEnabled = False

                'reset the project data
                MyProjectData = New ProjectData()
                MyProjectData.MaxMaps = CurrentProjectData.MaxMaps
                MyProjectData.MaxDests = CurrentProjectData.MaxDests
                GlobalFunctions.CurrentProjectData = MyProjectData
                ' Marking the login dialog as succeeded keeps its Closed handler from shutting the
                ' window.
                ChildWindow_SplashScreen.DialogResult = True
                ' The project is loaded from the autosave file path taken from the crash record.
                MyProjectData.LoadProject(XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1, UserID, PID, AppDirectory & "\" & settings(4))
            End If
        Else
            res = False
        End If
        ' A single Save persists whichever settings were reset on the branch taken.
        My.Settings.Save()
        Return res
    End Function

    Private Sub UserLoginControl1_UserValidated() Handles UserLoginControl1.UserValidated
        'check the app settings of whether the app crashed last time or not....
        If My.Settings.DidAppCrashOnLastUse Then
            ' The crash flag is cleared and saved before recovery is tried, so a failure during
            ' recovery does not trigger the offer again on the next start.
            My.Settings.DidAppCrashOnLastUse = False
            My.Settings.Save()
            'if so, then attempt to restore the autosave file...
            Try
                ' A started restore bypasses client and project selection completely.
                If OfferToRecoverFromCrash() Then
                    Exit Sub
                End If
            Catch ex As Exception

            End Try

        End If

        'check if Admin login and if so, then select a client
        If UserInfo.UserType = RENTETORWebService.UserTypes.Admin Then
            ' A new selection control with freshly attached handlers is created on each validation
            ' and placed in the child window.
            Dim ctrl As New SelectClientControl
            AddHandler ctrl.ClientSelected, AddressOf SelectClientControl1_ClientSelected
            AddHandler ctrl.ClientListLoaded, AddressOf SelectClientControl1_ClientListLoaded
            ChildWindow_SelectClient.Content = ctrl
            ChildWindow_SelectClient.FocusedElement = ctrl.cboClient
            ChildWindow_SelectClient.Show()
        Else
            GetUserID()

            'if they do not have a valid ID, then they have not logged in correctly
            If (UserID <= 0) Then
                Dim msg As String = "There is an error with your client data."
                msg &= vbCrLf & vbCrLf & "Try reinstalling this application or contact support for further information."
                Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Client Data Error", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
                Me.Close()
                Exit Sub
            End If

            GetPoiListNames()

            'regular user
            Dim ctrl2 As New SelectProjectControl
            AddHandler ctrl2.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
            AddHandler ctrl2.ProjectListLoaded, AddressOf SelectProjectControl1_ProjectListLoaded
            ChildWindow_SelectProject.Content = ctrl2
            ChildWindow_SelectProject.FocusedElement = ctrl2.WrapPanel1
            ChildWindow_SelectProject.Show()
        End If
    End Sub

#End Region

#Region "Busy Indicator Functions"

    ''' <summary>
    ''' Hides the other labels so only lblReloadingBuilding, showing the given text, appears under
    ''' the busy indicator.
    ''' </summary>
    Public Sub ShowLoadingBuildingBusyIndicator(Optional txt As String = "Loading Building.")
        lblReloadingBuilding.Text = txt
        lblLoadingProject.Visibility = Visibility.Collapsed
        lblSavingProject.Visibility = Visibility.Collapsed
        lblLoadingElevatorEditor.Visibility = Visibility.Collapsed
        lblReloadingBuilding.Visibility = Visibility.Visible 'used when reloading blding data after changing modes ie, design, operational, transfer
        MyBusyIndicator.IsBusy = True
    End Sub

    Public Sub HideLoadingBuildingBusyIndicator()
        MyBusyIndicator.IsBusy = False
        lblLoadingProject.Visibility = Visibility.Collapsed
        lblSavingProject.Visibility = Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Visibility.Collapsed
        lblReloadingBuilding.Visibility = Visibility.Collapsed
    End Sub

#End Region

#Region "Global Settings Functions"

    Private Sub GlobalDisplaySettings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

    End Sub

#End Region

#Region "Push Message Events/Handlers"

    Private Sub MessengerService_MessageAdded(message As String, timestamp As DateTime)
        ' Before a project is selected (PID below 1), only logged-in user id request and response
        ' messages are kept. All others are dropped.
        If Not PID >= 1 Then
            If Not message.Contains("LoggedInUserIdRequest") AndAlso
                    Not message.Contains("LoggedInUserIdResponse") Then
                Exit Sub
            End If
        End If
        ' Each message is queued first. If nothing is being processed, the oldest queued message
        ' is dequeued and started, and that may be an earlier one rather than this one.
        PushMessagesQueue.Enqueue(message)
        If Not IsProcessingMessage Then
            Dim msg As String = PushMessagesQueue.Dequeue()
            ThreadStartProcessMessage(msg)
        End If
    End Sub

    ''' <summary>
    ''' A new BackgroundWorker is created per message. DoWork passes the message through unchanged,
    ''' and when started from the UI thread RunWorkerCompleted runs back on it and hands the message
    ''' to ProcessMessage.
    ''' </summary>
    Private Sub ThreadStartProcessMessage(msg As String)
        Dim bw As New BackgroundWorker()
        AddHandler bw.DoWork, AddressOf bwProcMsg_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bwProcMsg_RunWorkerCompleted
        bw.RunWorkerAsync(msg)
    End Sub

    Private Sub bwProcMsg_DoWork(sender As Object, e As DoWorkEventArgs)
        e.Result = e.Argument
    End Sub

    Private Sub bwProcMsg_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ProcessMessage(e.Result)
    End Sub

    ''' <summary>
    ''' Returns the locker's id and name for the given item, or two empty strings when no item
    ''' matches or it has no LockStatus. parentId is only used for floors.
    ''' </summary>
    Private Function GetItemLastLockedByUserInfo(itemType As LockedItemType, itemId As Integer, parentId As Integer) As String()
        If itemType = LockedItemType.Building Then
            For Each o As Object In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf o Is BuildingToolBoxItem Then
                    Dim bldg = DirectCast(o, BuildingToolBoxItem)
                    If Not IsNothing(bldg.LockStatus) Then
                        If bldg.BuildingId = itemId Then
                            Return {bldg.LockStatus.LockedById, bldg.LockStatus.LockedByName}
                        End If
                    End If
                End If
            Next
        ElseIf itemType = LockedItemType.Floor Then
            ' A floor is found in two steps: first its parent building by parentId, then the floor
            ' within that building by MapID.
            Dim bldgParent As BuildingToolBoxItem = Nothing
            For Each o As Object In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf o Is BuildingToolBoxItem Then
                    Dim bldg = DirectCast(o, BuildingToolBoxItem)
                    If bldg.BuildingId = parentId Then
                        bldgParent = bldg
                        Exit For
                    End If
                End If
            Next
            If Not IsNothing(bldgParent) Then
                For Each o As Object In bldgParent.FloorsStackPanel.Children
                    If TypeOf o Is FloorToolBoxItem Then
                        Dim flr = DirectCast(o, FloorToolBoxItem)
                        If Not IsNothing(flr.LockStatus) Then
                            If flr.MapID = itemId Then
                                Return {flr.LockStatus.LockedById, flr.LockStatus.LockedByName}
                            End If
                        End If
                    End If
                Next
            End If
        ElseIf itemType = LockedItemType.CampusMap Then
            If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) AndAlso Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus) Then
                Return {XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.LockedById, XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.LockedByName}
            End If
        End If
        Return {"", ""}
    End Function

#End Region

End Class
