' Handles several main-window tasks: the choice on the trial reminder screen, periodic re-checking
' of the user's credentials on a background worker, opening a destinations window filled with
' waypoint nodes from the campus and floor graph panels, zooming a graph panel onto one node with
' delayed follow-up zooms, the rename and image-size-warning child windows, and starting companion
' executables for the current project. ZoomToNode shares prevZoomedNode, ReZoomCnt and
' bwZoomToAgain with the worker handlers that repeat the zoom. ShowChildWindow_ImgSizeWarn stores
' a callback that the warning window's Closed handler runs once and then clears.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.IO
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Windows.Interop
Imports System.Threading
Imports ImageManipulation
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports Newtonsoft.Json
Imports Ookii.Dialogs.Wpf
Imports SynoRia.CacheDictionary
Imports Ionic.Zip
Imports System.Windows.Media.Animation
Imports PolygonTools
Imports Microsoft.VisualBasic.ApplicationServices


Partial Public Class HomeWindow2
    Inherits System.Windows.Window

    Friend BuildingsAndFloors_ToolBox1 As BuildingsAndFloors_ToolBox
    Private DestsWindow1 As DestsWindow

    ''' <summary>
    ''' Both reminder handlers are detached first, so the next reminder must attach them again. The
    ''' next timer comes from the time left. For 2h10m left, Hours=2 gives 30 minutes. For 1h20m,
    ''' Hours=1 fails the first test and Minutes=20 gives 15. For 12 minutes it gives 5. For under
    ''' one minute the trial is ended.
    ''' </summary>
    Private Sub NagScreenControl_BtnFreeClicked()
        RemoveHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        Dim tspan As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)

        If tspan.Hours > 1 Then
            StartTrialTimer(TimeSpan.FromMinutes(30))
        ElseIf tspan.Minutes > 15 Then
            StartTrialTimer(TimeSpan.FromMinutes(15))
        ElseIf tspan.Minutes >= 10 Then
            StartTrialTimer(TimeSpan.FromMinutes(5))
        Else
            If tspan.TotalMinutes < 1 Then
                ' The trial is marked ended in every case, but the workspace is torn down only
                ' when the validated account's id equals UserID.
                UserInfo.Status.HasTrialEnded = 1
                If UserID = UserInfo.id Then
                    ' Floor change monitoring is turned off before the buildings and graph panels
                    ' are cleared below.
                    DoMonitorBuildingFloorChanges = False

                    If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
                        Dim btns As MessageBoxButton = MessageBoxButton.YesNo
                        If Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?", "Save Before Exit?", btns) = MessageBoxResult.Yes Then
                            ' The empty loop body retries SaveProject until it returns True or the
                            ' user declines another attempt.
                            Do
                            Loop While Not SaveProject() AndAlso Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(vbCr, 2) & "Do you want to try again?", "Save Before Exit?", btns) = MessageBoxResult.Yes
                        End If
                    End If

                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()

                    ' The loop walks backwards because removing a child shifts the indexes of the
                    ' ones after it, so a forward walk would skip items.
                    For e As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                        Dim o = GraphGrid.Children.Item(e)
                        If TypeOf (o) Is GraphPanel OrElse TypeOf (o) Is MultiFloorGraphPanel Then
                            GraphGrid.Children.Remove(o)
                        End If
                    Next

                    ChangeProject()
                End If
            Else
                ' This branch covers 1 to 9 whole minutes left. For 7m30s, Minutes=7 sets a 7
                ' minute timer.
                StartTrialTimer(TimeSpan.FromMinutes(tspan.Minutes))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detaches both reminder handlers, offers to save unsaved changes, opens the purchase page in
    ''' the default browser and closes the window.
    ''' </summary>
    Private Sub NagScreenControl_BtnPayClicked()
        RemoveHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
        If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
            Dim btns As MessageBoxButton = MessageBoxButton.YesNo
            If Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & SelectedProjectName & "?", "Save Before Exit?", btns) = MessageBoxResult.Yes Then
                Do
                Loop While Not SaveProject() AndAlso Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(vbCr, 2) & "Do you want to try again?", "Save Before Exit?", btns) = MessageBoxResult.Yes
            End If
        End If
        ' A failure to launch the browser is swallowed, so the window still closes.
        Try
            Process.Start(New ProcessStartInfo("http://www.vendor-site.example"))
        Catch ex As Exception

        End Try

        Me.Close()
    End Sub

    ''' <summary>
    ''' Each tick makes a new worker and passes the user name and password as an object array.
    ''' DoWork reads them back by index 0 and 1.
    ''' </summary>
    Private Sub UserInfoUpdateTimer_Tick(sender As Object, e As EventArgs) Handles UserInfoUpdateTimer.Tick
        Dim userCredentialsBW As New BackgroundWorker
        AddHandler userCredentialsBW.DoWork, AddressOf UserInfoUpdateBW_DoWork
        AddHandler userCredentialsBW.RunWorkerCompleted, AddressOf UserInfoUpdateBW_RunWorkerCompleted
        userCredentialsBW.RunWorkerAsync(New Object() _
                    {UserLoginControl1.txtUserName.Text, _
                     UserLoginControl1.txtPass.Password})
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and writes the shared UserInfo directly. The client is closed on
    ''' success and aborted on failure. The exception is then rethrown, so BackgroundWorker hands it
    ''' to the completed event as e.Error.
    ''' </summary>
    Private Sub UserInfoUpdateBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim RentetorManagerApi As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
        Try
            UserInfo = RentetorManagerApi.ValidateUser(e.Argument(0), e.Argument(1))
            RentetorManagerApi.Close()
        Catch
            RentetorManagerApi.Abort()
            Throw
        End Try
    End Sub

    Private Sub UserInfoUpdateBW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub

    ''' <summary>
    ''' Only one destinations window is kept. An open one is restored and activated. Otherwise the
    ''' tool switches to pan, the POI manager menu is disabled, and a new window is built from the
    ''' waypoint nodes.
    ''' </summary>
    Private Sub mnuDestManager_Click(sender As Object, e As RoutedEventArgs) Handles mnuDestManager.Click

        If Not IsNothing(DestsWindow.Instance) Then
            DestsWindow.Instance.WindowState = WindowState.Normal
            DestsWindow.Instance.Activate()
        Else
            GlobalDisplaySettings.Mode = Action.Pan

            ToolBoxCursorHelper(False) = "PanTool"
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
            mnuPoiManager.IsEnabled = False
            Dim destlist As New List(Of EllipseControl)

            If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                Dim campusDests = From ec In XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                                    Where ec.IsWayPoint
                                    Select ec
                destlist.AddRange(campusDests)
            End If

            For Each bi In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem)()
                For Each fi In bi.FloorsStackPanel.Children.OfType(Of FloorToolBoxItem)()
                    Dim flrDests = From ec In fi.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                                Where ec.IsWayPoint
                                Select ec
                    destlist.AddRange(flrDests)
                Next
            Next

            DestsWindow1 = New DestsWindow
            DestsWindow1.WindowStartupLocation = WindowStartupLocation.Manual
            ' Placement tries the left side of the main window with a 10 pixel gap, then the right
            ' side, then centring on the owner. With Left=300 and a window 250 wide, the left
            ' position is 40, which fits a work area starting at 0.
            Dim mainLeftPosOnLeft As Double = Me.Left - DestsWindow1.Width - 10
            Dim mainLeftPosOnRight As Double = Me.Left + Me.ActualWidth + 10

            Dim workArea As Rect = ScreensClass.WorkAreaBoundsForNearestMonitor(Me).ToRectangle

            If mainLeftPosOnLeft >= workArea.Left Then
                DestsWindow1.Left = mainLeftPosOnLeft
                DestsWindow1.Top = Me.Top
            Else
                If mainLeftPosOnRight + DestsWindow1.Width <= workArea.Right Then
                    DestsWindow1.Left = mainLeftPosOnRight
                    DestsWindow1.Top = Me.Top
                Else
                    DestsWindow1.WindowStartupLocation = WindowStartupLocation.CenterOwner
                End If
            End If

            ' The list is a snapshot taken now, so waypoints added later do not show in the
            ' window.
            DestsWindow1.DataContext = destlist
            DestsWindow1.Owner = Me
            DestsWindow1.Show()

        End If
    End Sub

    ''' <summary>
    ''' Counts delayed re-zoom passes. ZoomToNode resets it, and it is reset again once two passes
    ''' have run.
    ''' </summary>
    Private ReZoomCnt As Integer

    ''' <summary>
    ''' The node highlighted by the last ZoomToNode, so the next call can unselect it and restore
    ''' its fill binding.
    ''' </summary>
    Private prevZoomedNode As EllipseControl

    ''' <summary>
    ''' Finds the node's GraphPanel through the visual tree, or through ParentGraphPanel when it is
    ''' not in the tree yet. It selects the owning campus or floor, highlights the node in red and
    ''' zooms to a square five node sizes wide. With NodeSize 10 and the node at (200,300), the
    ''' square runs from (175,275) to (225,325) in content coordinates before translation into
    ''' ZoomControl coordinates.
    ''' </summary>
    Public Sub ZoomToNode(ec As EllipseControl)

        Dim parGP = VisualTreeHelperExtensions.FindAncestor(Of GraphPanel)(ec)
        If IsNothing(parGP) Then
            If IsNothing(ec.ParentGraphPanel) = False Then
                parGP = ec.ParentGraphPanel
            Else
                Exit Sub
            End If
        End If

        If Not IsNothing(parGP.ParentCampus) Then
            If parGP.ParentCampus.IsSelected = False Then
                parGP.ParentCampus.IsSelected = True
            End If
        ElseIf Not IsNothing(parGP.ParentFloor) Then
            If parGP.ParentFloor.IsSelected = False Then
                parGP.ParentFloor.IsSelected = True
            End If
        End If
        ReZoomCnt = 0
        If Not IsNothing(prevZoomedNode) Then
            prevZoomedNode.Selected = False
            ' The binding must be set again because assigning Fill directly replaced it.
            prevZoomedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
        End If

        If Not IsNothing(parGP) Then
            ec.Fill = Brushes.Red
            ec.Selected = True
            prevZoomedNode = ec
            Dim boundsWidth = (GlobalDisplaySettings.NodeSize * 5)

            Dim ulPoint As New Point(ec.Point.X - (boundsWidth / 2), ec.Point.Y - (boundsWidth / 2))
            Dim lrPoint As New Point(ulPoint.X + boundsWidth, ulPoint.Y + boundsWidth)

            Dim newulpoint As Point = parGP.ZoomControlContentBase.TranslatePoint(ulPoint, parGP.ZoomControl1)
            Dim newlrpoint As Point = parGP.ZoomControlContentBase.TranslatePoint(lrPoint, parGP.ZoomControl1)

            Dim newrect As New Rect(newulpoint, newlrpoint)
            ' The view is reset to the full extent before zooming to the translated square.
            parGP.ZoomControl1.ZoomToFill()
            parGP.ZoomControl1.ZoomTo(newrect)
            bwZoomToAgain = New BackgroundWorker
            ' Follow-up zooms run only for floor panels, because the completed handler always
            ' zooms CurrentlySelectedFloor's panel.
            If IsNothing(parGP.ParentCampus) Then bwZoomToAgain.RunWorkerAsync(ec)

        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so each new worker assigned here is wired to the Handles clauses below
    ''' without AddHandler.
    ''' </summary>
    Private WithEvents bwZoomToAgain As BackgroundWorker

    ''' <summary>
    ''' Runs off the UI thread. It counts the pass, waits one second and passes the node on as the
    ''' result.
    ''' </summary>
    Private Sub bwZoomToAgain_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwZoomToAgain.DoWork
        ReZoomCnt += 1
        Thread.Sleep(1000)
        e.Result = e.Argument
    End Sub

    ''' <summary>
    ''' Repeats the same square zoom on the selected floor's panel once the delay ends. Starting
    ''' from 0, the first pass sets the count to 1 and starts another worker. The second sets it to
    ''' 2, zooms and resets it to 0, so two delayed zooms follow the first.
    ''' </summary>
    Private Sub bwZoomToAgain_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwZoomToAgain.RunWorkerCompleted
        Dim EC As EllipseControl = e.Result
        Dim boundsWidth = (GlobalDisplaySettings.NodeSize * 5)

        Dim ulPoint As New Point(EC.Point.X - (boundsWidth / 2), EC.Point.Y - (boundsWidth / 2))
        Dim lrPoint As New Point(ulPoint.X + boundsWidth, ulPoint.Y + boundsWidth)

        Dim newulpoint As Point = CurrentlySelectedFloor.MyGraphPanel.ZoomControlContentBase.TranslatePoint(ulPoint, CurrentlySelectedFloor.MyGraphPanel.ZoomControl1)
        Dim newlrpoint As Point = CurrentlySelectedFloor.MyGraphPanel.ZoomControlContentBase.TranslatePoint(lrPoint, CurrentlySelectedFloor.MyGraphPanel.ZoomControl1)

        Dim newrect As New Rect(newulpoint, newlrpoint)
        CurrentlySelectedFloor.MyGraphPanel.ZoomControl1.ZoomTo(newrect)
        If ReZoomCnt < 2 Then
            bwZoomToAgain = New BackgroundWorker
            bwZoomToAgain.RunWorkerAsync(EC)
        Else
            ReZoomCnt = 0
        End If

    End Sub

    ''' <summary>
    ''' An empty name leaves the rename dialog open, because DialogResult is set only for non-empty
    ''' text.
    ''' </summary>
    Private Sub btnNewNameOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnNewNameOK.Click
        If txtNewName.Text.Length > 0 Then
            ChildWindow_Rename.DialogResult = True
        End If
    End Sub

    Private Sub btnNewNameCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnNewNameCancel.Click
        ChildWindow_Rename.DialogResult = False
    End Sub

    Private Sub btnImgWarnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnImgWarnOk.Click
        ChildWindow_ImgSizeWarn.DialogResult = True
    End Sub

    ''' <summary>
    ''' The checkbox shows the opposite of ShowImgWarn: checked means the warning is suppressed.
    ''' </summary>
    Private Sub cbxImgWarn_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbxImgWarn.Loaded
        cbxImgWarn.IsChecked = Not My.Settings.ShowImgWarn
    End Sub

    ''' <summary>
    ''' Saving only when the value changes means the check set on Loaded does not write the settings
    ''' again.
    ''' </summary>
    Private Sub cbxImgWarn_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbxImgWarn.Checked
        If My.Settings.ShowImgWarn Then
            My.Settings.ShowImgWarn = False
            My.Settings.Save()
        End If
    End Sub

    Private Sub cbxImgWarn_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbxImgWarn.Unchecked
        If Not My.Settings.ShowImgWarn Then
            My.Settings.ShowImgWarn = True
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Holds the action waiting for the image-size warning to close. It is Nothing when no warning
    ''' is pending.
    ''' </summary>
    Private ImgSizeWarnCallback As System.Action

    ''' <summary>
    ''' With the warning turned off, the callback runs at once. Otherwise it is stored and runs
    ''' after the child window closes.
    ''' </summary>
    Public Sub ShowChildWindow_ImgSizeWarn(callback As System.Action)
        If My.Settings.ShowImgWarn Then
            ImgSizeWarnCallback = callback
            ChildWindow_ImgSizeWarn.Visibility = Windows.Visibility.Visible
            ChildWindow_ImgSizeWarn.Show()
        Else
            callback.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' The callback runs once and is cleared, so a later close without a pending callback does
    ''' nothing.
    ''' </summary>
    Private Sub ChildWindow_ImgSizeWarn_Closed(sender As Object, e As System.EventArgs) Handles ChildWindow_ImgSizeWarn.Closed
        If Not IsNothing(ImgSizeWarnCallback) Then
            ChildWindow_ImgSizeWarn.Visibility = Windows.Visibility.Hidden
            ImgSizeWarnCallback.Invoke()
            ImgSizeWarnCallback = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shared by both launch menus, so each launch replaces the previous process reference.
    ''' </summary>
    Private WithEvents dt_process As Process

    ''' <summary>
    ''' Starts DesktopTemplate.exe from AppDirectory with its own folder as working directory.
    ''' Arguments look like /ProjectUniqueId=&lt;id&gt; /ProjectName="&lt;name&gt;", and the name is
    ''' quoted so spaces survive.
    ''' </summary>
    Private Sub mnuViewDesk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuViewDesk.Click
        dt_process = New Process
        Dim DesktopAppDirectoryFullPath = AppDirectory & "\" & "DesktopTemplate.exe"
        Dim arguments = "/ProjectUniqueId=" & ProjectUniqueId & " /ProjectName=" & Chr(34) & SelectedProjectName & Chr(34)
        With dt_process
            With .StartInfo
                .FileName = DesktopAppDirectoryFullPath
                .Arguments = arguments
                .WorkingDirectory = Path.GetDirectoryName(DesktopAppDirectoryFullPath)
            End With
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Same launch as the desktop view, but for PublicKioskApp_Light.exe.
    ''' </summary>
    Private Sub mnuViewDesk2_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mnuViewDesk2.Click
        dt_process = New Process
        Dim DesktopAppDirectoryFullPath = AppDirectory & "\" & "PublicKioskApp_Light.exe"
        Dim arguments = "/ProjectUniqueId=" & ProjectUniqueId & " /ProjectName=" & Chr(34) & SelectedProjectName & Chr(34)
        With dt_process
            With .StartInfo
                .FileName = DesktopAppDirectoryFullPath
                .Arguments = arguments
                .WorkingDirectory = Path.GetDirectoryName(DesktopAppDirectoryFullPath)
            End With
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Shows each error-stream line received from the launched process in a message box.
    ''' </summary>
    Private Sub dt_process_ErrorDataReceived(sender As Object, e As System.Diagnostics.DataReceivedEventArgs) Handles dt_process.ErrorDataReceived
        Xceed.Wpf.Toolkit.MessageBox.Show(e.Data, "dt_process_ErrorDataReceived")
    End Sub

    Private Sub dt_process_OutputDataReceived(sender As Object, e As System.Diagnostics.DataReceivedEventArgs) Handles dt_process.OutputDataReceived
        Xceed.Wpf.Toolkit.MessageBox.Show(e.Data, "dt_process_OutputDataReceived")
    End Sub

End Class
