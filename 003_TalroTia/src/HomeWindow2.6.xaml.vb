' Handles the trial nag screen, the background refresh of the user's account status, the
' destination manager window, zooming to a chosen node, and the rename dialog's buttons for the
' main window. Choosing the free trial sets a recheck timer whose interval shrinks as the trial
' end nears; once under a minute remains, it offers to save and then tears down the open project.
' Buying offers the same save and then closes the window. ZoomToNode zooms once at once, then for
' floor nodes two background workers each wait a second and zoom again, with ReZoomCnt counting
' the passes.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports System.Windows.Shell
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Media.Animation
Imports Monitor
Imports System.Timers
Imports TalroTia.GlobalFunctions
Imports TalroTia.GraphPanel
Imports System.Windows.Controls.Primitives
Imports VBChangeDetectorLib
Imports System.ComponentModel.Design
Imports TalroTia.FastAddBldgsElevsZoomControl

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

    Private Sub NagScreenControl_BtnFreeClicked()
        ' Both nag-screen handlers are detached first, so either button's choice is handled only
        ' once until the handlers are added again.
        RemoveHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        ' The checks below use the Hours and Minutes components, not the totals. For 2h40m left,
        ' Hours is 2, so the timer is 30 minutes. For 1h40m, Hours is 1 and Minutes is 40, so it
        ' is 15 minutes. For 12 minutes it is 5 minutes, and for 5 minutes the final Else waits
        ' exactly 5.
        Dim timeLeft As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)
        If timeLeft.Hours > 1 Then
            StartTrialTimer(TimeSpan.FromMinutes(30))
        ElseIf timeLeft.Minutes > 15 Then
            StartTrialTimer(TimeSpan.FromMinutes(15))
        ElseIf timeLeft.Minutes >= 10 Then
            StartTrialTimer(TimeSpan.FromMinutes(5))
        ElseIf timeLeft.TotalMinutes < 1 Then  'user has not re-upped on time; must exit this project and clean up widgets

            ' From here on the trial counts as over. Project cleanup runs only when the logged-in
            ' UserID matches the refreshed user record.
            UserInfo.Status.HasTrialEnded = 1

            If UserID = UserInfo.id Then

                DoMonitorBuildingFloorChanges = False

                If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
                    Dim buttons As MessageBoxButton = MessageBoxButton.YesNo
                    Dim result As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " + SelectedProjectName + "?", "Save Before Exit?", buttons)

                    If result = MessageBoxResult.Yes Then
                        ' Each failed save asks whether to retry. Answering No leaves the loop and
                        ' the unsaved changes are dropped.
                        Do
                            If SaveProject() Then
                                Exit Do
                            Else
                                result = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " + SelectedProjectName + " has failed." & New String(vbCr, 2) & "Do you want to try again?", "Save Before Exit?", buttons)
                            End If
                        Loop While result = MessageBoxResult.Yes
                    End If
                End If
                XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()

                Dim k As Integer
                Dim aChild As Object
                ' The loop walks backwards, because removing a child shifts the indexes of those
                ' after it. Going forward would skip the child that follows each removed one.
                For k = GraphGrid.Children.Count - 1 To 0 Step -1
                    aChild = GraphGrid.Children(k)
                    If TypeOf aChild Is GraphPanel OrElse TypeOf aChild Is MultiFloorGraphPanel Then
                        GraphGrid.Children.Remove(aChild)
                    End If
                Next
                ' This runs only after the toolbox buildings and graph panels are cleared, so the
                ' next project starts from an empty view.
                ChangeProject()
            End If
        Else
            StartTrialTimer(TimeSpan.FromMinutes(timeLeft.Minutes))
        End If

    End Sub

    Private Sub NagScreenControl_BtnPayClicked()
        RemoveHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        If Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then
            Dim buttons As MessageBoxButton = MessageBoxButton.YesNo
            Dim result As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " + SelectedProjectName + "?", "Save Before Exit?", buttons)

            If result = MessageBoxResult.Yes Then
                Do
                    If SaveProject() Then
                        Exit Do
                    Else
                        result = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " + SelectedProjectName + " has failed." & New String(vbCr, 2) & "Do you want to try again?", "Save Before Exit?", buttons)
                    End If
                Loop While result = MessageBoxResult.Yes
            End If
        End If
        'take user to purchase page
        Try
            ' Opens the purchase page in the default browser. Any failure to launch it is
            ' swallowed, so the window still closes below.
            Process.Start(New ProcessStartInfo("http://www.vendor-site.example"))

        Catch ex As Exception
        End Try

        Me.Close()

    End Sub

    Private Sub UserInfoUpdateTimer_Tick(sender As Object, e As EventArgs) Handles UserInfoUpdateTimer.Tick
        Dim bwUserInfoUpdate As New BackgroundWorker
        AddHandler bwUserInfoUpdate.DoWork, AddressOf UserInfoUpdateBW_DoWork
        AddHandler bwUserInfoUpdate.RunWorkerCompleted, AddressOf UserInfoUpdateBW_RunWorkerCompleted
        ' Each tick makes a fresh worker. The user name and password go in as a two-element array
        ' that DoWork reads by index 0 and 1.
        bwUserInfoUpdate.RunWorkerAsync({UserLoginControl1.txtUserName.Text, UserLoginControl1.txtPass.Password})

    End Sub

    Private Sub UserInfoUpdateBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim h2tsoap As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        Try
            ' Runs on the worker thread and replaces the whole UserInfo object with the service's
            ' answer.
            UserInfo = h2tsoap.ValidateUser(e.Argument(0), e.Argument(1))
            h2tsoap.Close()
        Catch
            ' Abort is used instead of Close, because closing a faulted channel throws. Rethrowing
            ' puts the error into the completed event's Error.
            h2tsoap.Abort()
            Throw
        End Try
    End Sub

    Private Sub UserInfoUpdateBW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

    End Sub

    Private Sub mnuDestManager_Click(sender As Object, e As RoutedEventArgs) Handles mnuDestManager.Click
        ' Only one destination window exists at a time. If it is already open, it is restored and
        ' brought forward rather than rebuilt.
        If Not IsNothing(DestsWindow.Instance) Then  'just push to front if the window is already open
            DestsWindow.Instance.WindowState = WindowState.Normal
            DestsWindow.Instance.Activate()
        Else 'we'll need to create a new one, but first we'll  have to pass it the nodes we want to list

            ' The map is switched to pan mode and the POI manager menu is disabled while the
            ' destination window is open.
            GlobalDisplaySettings.Mode = Action.Pan
            ToolBoxCursorHelper(False) = "PanTool"
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
            mnuPoiManager.IsEnabled = False

            Dim locations As New List(Of EllipseControl)

            'get campus-based locations
            If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                ' Nodes come from the campus map, if one exists, and then from every floor of
                ' every building, all gathered into one list that becomes the window's
                ' DataContext.
                Dim campusLocations = From location As EllipseControl In XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                locations.AddRange(campusLocations)
            End If
            'get all the floor-based locations for all buildings
            For Each bldgTBI As BuildingToolBoxItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem)
                For Each floorTBI As FloorToolBoxItem In bldgTBI.FloorsStackPanel.Children.OfType(Of FloorToolBoxItem)
                    Dim flrLocations = From location As EllipseControl In floorTBI.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                    locations.AddRange(flrLocations)
                Next
            Next

            DestsWindow1 = New DestsWindow()
            DestsWindow1.WindowStartupLocation = WindowStartupLocation.Manual
            Dim xOffsetLeft As Double = Me.Left - DestsWindow1.Width - 10
            Dim xOffsetRight As Double = Me.Left + Me.ActualWidth + 10

            Dim currMonArea As Rect = ScreensClass.WorkAreaBoundsForNearestMonitor(Me).ToRectangle

            ' Placement tries 10 px left of this window first, then 10 px right, then centred on
            ' the owner. For example, with Left 100 and a 300-wide window, xOffsetLeft is -210.
            ' That fails on a work area starting at 0, so the right side is tried next.
            If xOffsetLeft >= currMonArea.Left Then
                DestsWindow1.Left = xOffsetLeft
                DestsWindow1.Top = Me.Top
            ElseIf xOffsetRight + DestsWindow1.Width <= currMonArea.Right Then
                DestsWindow1.Left = xOffsetRight
                DestsWindow1.Top = Me.Top
            Else
                DestsWindow1.WindowStartupLocation = WindowStartupLocation.CenterOwner
            End If
            DestsWindow1.DataContext = locations
            DestsWindow1.Owner = Me
            DestsWindow1.Show()
        End If

    End Sub

    Public Sub ZoomToNode(ByVal ec As EllipseControl)

        ' The panel is found through the visual tree first. The node's ParentGraphPanel is the
        ' fallback, and with neither there is nothing to zoom.
        Dim gp As GraphPanel = ec.FindAncestor(Of GraphPanel)()

        If IsNothing(gp) Then
            If IsNothing(ec.ParentGraphPanel) Then Exit Sub
            gp = ec.ParentGraphPanel
        End If

        If Not IsNothing(gp.ParentCampus) Then
            If gp.ParentCampus.IsSelected = False Then gp.ParentCampus.IsSelected = True
        ElseIf Not IsNothing(gp.ParentFloor) Then
            If gp.ParentFloor.IsSelected = False Then gp.ParentFloor.IsSelected = True
        End If

        ReZoomCnt = 0

        If Not IsNothing(prevZoomedNode) Then
            prevZoomedNode.Selected = False
            ' Setting Fill to red below replaces its binding, so the previous node gets its
            ' binding back here to return to the display-setting colour.
            prevZoomedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
        End If

        If Not IsNothing(gp) Then
            ec.Fill = Brushes.Red
            ec.Selected = True
            prevZoomedNode = ec
            ' The target is a square of side 5×NodeSize centred on the node. With NodeSize 4 and
            ' the node at (100,50), it runs from (90,40) to (110,60) before being translated into
            ' zoom-control coordinates.
            Dim ecOuterThickness As Double = GlobalFunctions.GlobalDisplaySettings.NodeSize * 5.0
            Dim ecOuterOffset As Double = ecOuterThickness / 2
            Dim ecOuter_TL As New Point(ec.Point.X - ecOuterOffset, ec.Point.Y - ecOuterOffset)
            Dim ecOuter_BR As New Point(ecOuter_TL.X + ecOuterThickness, ecOuter_TL.Y + ecOuterThickness)
            Dim zoomRectTL = gp.ZoomControlContentBase.TranslatePoint(ecOuter_TL, gp.ZoomControl1)
            Dim zoomRectBR = gp.ZoomControlContentBase.TranslatePoint(ecOuter_BR, gp.ZoomControl1)
            Dim zoomRect As New Rect(zoomRectTL, zoomRectBR)
            'removed the UpdatePointer call here which seems to screw up the zoom-to-rect feature for our logic here to center on the node from the location browser
            gp.ZoomControl1.ZoomToFill()
            gp.ZoomControl1.ZoomTo(zoomRect)
            bwZoomToAgain = New BackgroundWorker
            ' Delayed re-zooms start only for floor panels. The completed handler zooms on the
            ' currently selected floor's panel, which a campus node does not live on.
            If IsNothing(gp.ParentCampus) Then bwZoomToAgain.RunWorkerAsync(ec)
        End If

    End Sub

    ''' <summary>
    ''' for some reason, setting the node selected and zooming to its center doesn't work all that great unless we perform 2 zooms
    ''' when we decided to select a node from the Destination Manager.  For now, this 2-time works just fine.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub bwZoomToAgain_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwZoomToAgain.DoWork
        ' Runs on the worker thread. ZoomToNode sets the count to 0, the first pass makes it 1,
        ' and the second makes it 2.
        ReZoomCnt += 1
        System.Threading.Thread.Sleep(1000)
        e.Result = e.Argument

    End Sub

    Private Sub bwZoomToAgain_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwZoomToAgain.RunWorkerCompleted
        ' The node comes back as the worker's result. The rectangle is rebuilt because the layout
        ' may have changed during the one-second wait.
        Dim myec As EllipseControl = CType(e.Result, EllipseControl)
        Dim ecOuterThickness As Double = GlobalFunctions.GlobalDisplaySettings.NodeSize * 5.0
        Dim ecOuterOffset As Double = ecOuterThickness / 2
        Dim ecOuter_TL As New Point(myec.Point.X - ecOuterOffset, myec.Point.Y - ecOuterOffset)
        Dim ecOuter_BR As New Point(ecOuter_TL.X + ecOuterThickness, ecOuter_TL.Y + ecOuterThickness)
        Dim zoomRectTL = GlobalFunctions.CurrentlySelectedFloor.MyGraphPanel.ZoomControlContentBase.TranslatePoint(ecOuter_TL, GlobalFunctions.CurrentlySelectedFloor.MyGraphPanel.ZoomControl1)
        Dim zoomRectBR = GlobalFunctions.CurrentlySelectedFloor.MyGraphPanel.ZoomControlContentBase.TranslatePoint(ecOuter_BR, GlobalFunctions.CurrentlySelectedFloor.MyGraphPanel.ZoomControl1)
        Dim zoomRect As New Rect(zoomRectTL, zoomRectBR)

        GlobalFunctions.CurrentlySelectedFloor.MyGraphPanel.ZoomControl1.ZoomTo(zoomRect)
        ' After the first delayed zoom the count is 1, so one more worker starts. After the second
        ' it is 2, so it is reset, giving two delayed zooms about a second apart.
        If ReZoomCnt < 2 Then
            ' A new worker is assigned to the WithEvents field, which wires its DoWork and
            ' RunWorkerCompleted handlers to this pair again.
            bwZoomToAgain = New BackgroundWorker
            bwZoomToAgain.RunWorkerAsync(myec)
        Else
            ReZoomCnt = 0
        End If

    End Sub

    Private Sub btnNewNameOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnNewNameOK.Click
        ' An empty name leaves DialogResult unset, so the rename dialog stays open until text is
        ' entered or Cancel is pressed.
        If txtNewName.Text.Length > 0 Then ChildWindow_Rename.DialogResult = True
    End Sub

    Private Sub btnNewNameCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnNewNameCancel.Click
        ' Setting DialogResult to False closes the rename dialog without accepting the name.
        ChildWindow_Rename.DialogResult = False

    End Sub

End Class
