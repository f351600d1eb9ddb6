' Runs the map editor window's top menu, its child dialogs and the flow of picking a client, then
' a project, then loading that project into the graph area. Choosing a project stores the old id
' in prevPID, and when the picker closes, that id is compared with PID to decide whether to end
' the app, reload or run a trial check. Loading replaces MyProjectData and CurrentProjectData, and
' building graph panels are removed from GraphGrid before new ones are added. The stopwatch sw and
' MyBusyIndicator are started when a load or save begins and stopped when the load event fires or
' the save returns. Each child window sets the shared IsAChildWindowOpen flag to True when it
' opens and False when it closes.
Imports WpfCustomFileDialog
Imports WPFExtensions
Imports WPFExtensions.Controls
Imports Xceed.Wpf.Toolkit
Imports PolygonImageLib.PolygonImage
Imports System.Threading
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates


Partial Public Class HomeWindow2
    Inherits Window

#Region "  Menu Handlers  "

    ''' <summary>
    ''' This Section Is For Only Code That Deals With The Top Menu Bar.
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub btnBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnBrowse.Click
        ' The flag stays True for the whole time the modal dialog is open and is cleared right
        ' after ShowDialog returns.
        IsOpenFileDialogOpen = True
        ofd = New OpenFileDialog(Of OpenImageWindow)
        With ofd
            .Filter = GlobalFunctions.OpenFileDialogFilter_Images
            .Multiselect = False
            .Title = "Select A Map Image"
            .FileDlgStartLocation = AddonWindowLocation.Right
            .FileDlgDefaultViewMode = NativeMethods.FolderViewMode.Title
            .FileDlgOkCaption = "&Select"
            .FileDlgEnableOkBtn = False
            ' The folder of the last picked image is remembered in LastDir, so the dialog opens
            ' there next time; until one is picked, it opens in the default map images folder.
            If String.IsNullOrEmpty(LastDir) Then
                .InitialDirectory = GlobalFunctions.DefaultMapImagesDir
            Else
                .InitialDirectory = LastDir
            End If
            .SetPlaces("c:\", 17, 6, 25, 39) '<~~ Set Common FileDialog Places...
        End With
        Dim Result As Boolean? = ofd.ShowDialog()
        IsOpenFileDialogOpen = False
        ' A Nothing result (no choice made) counts as False here, so the preview only changes when
        ' the user confirms a file.
        If Result Then
            LastDir = Path.GetDirectoryName(ofd.FileName)
            imgPreview.Source = New BitmapImage(New Uri(ofd.FileName))
        End If
    End Sub

    Private Sub ChildWindow_SelectClient_Closed(sender As Object, e As EventArgs) Handles ChildWindow_SelectClient.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False

        Dim Result As MessageBoxResult
        Dim Msg As String
        ' The default-user offer is made only when the dialog was not confirmed, no graph is
        ' loaded yet and no user id is set. In every other case, the code goes straight to the
        ' project picker.
        If Not ChildWindow_SelectClient.DialogResult.GetValueOrDefault() AndAlso GraphGrid.Children.Count = 0 AndAlso UserID <= 0 Then
            Msg = "You did not select a user to load." & vbNewLine & "Do you want to load your default user?"
            Result = MessageBox.Show(Msg, "What do you want to do?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            If Result = MessageBoxResult.Yes Then
                ' GetUserID is expected to fill UserID, and a value of zero or less afterwards is
                ' treated as bad user data, which closes the window.
                GetUserID()
                If UserID <= 0 Then
                    Msg = "There is an error with your user data."
                    Msg &= vbNewLine & vbNewLine & "Try reinstalling this application or contact support for further information."
                    MessageBox.Show(Msg, "User Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Me.Close()
                    Exit Sub
                End If
                GetPoiListNames()
                ' A new SelectProjectControl replaces any earlier content, and its ProjectSelected
                ' event is wired so that choosing a project confirms and closes the child window.
                Dim sl As New SelectProjectControl
                AddHandler sl.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
                ChildWindow_SelectProject.Content = sl
                ChildWindow_SelectProject.FocusedElement = CType(ChildWindow_SelectProject.Content, SelectProjectControl).WrapPanel1
                ChildWindow_SelectProject.Show()
            Else
                ' Answering No or Cancel here, with no user chosen, ends the app.
                MessageBox.Show("You did not select a user" & vbNewLine & "This application will now close.", "Manager Closing", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.Close()
            End If
        Else
            GetPoiListNames()
            Dim sl As New SelectProjectControl
            AddHandler sl.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
            ChildWindow_SelectProject.Content = sl
            ChildWindow_SelectProject.FocusedElement = CType(ChildWindow_SelectProject.Content, SelectProjectControl).WrapPanel1
            ChildWindow_SelectProject.Show()
        End If
    End Sub

    Private Sub SelectProjectControl1_ProjectSelected()
        ' Setting DialogResult closes the child window, so ChildWindow_SelectProject_Closed runs
        ' with a True result.
        ChildWindow_SelectProject.DialogResult = True
    End Sub

    Private Sub ChildWindow_SelectProject_Closed(sender As Object, e As EventArgs) Handles ChildWindow_SelectProject.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False

        ' There are three outcomes. If nothing was confirmed and no project id exists, the app
        ' closes, but only when no graph is loaded yet. If the id differs from the one saved in
        ' ChangeProject, the new project is loaded. Otherwise the old project stays and the trial
        ' check runs.
        If Not ChildWindow_SelectProject.DialogResult.GetValueOrDefault() AndAlso PID <= 0 Then
            If GraphGrid.Children.Count = 0 Then
                MessageBox.Show("You did not select a project" & vbNewLine & "This application will now close.", "Manager Closing", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.Close()
                Exit Sub
            End If
        ElseIf prevPID <> PID Then
            'The user cancels then makes another selection
            '**(a new project)**, so we need to reset the toolbox
            '(the current building/floor will be as it was).
            XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()

            ' Removing from GraphGrid while counting down keeps the remaining indices valid, so no
            ' child is skipped.
            For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
                Dim child As Object = GraphGrid.Children(i)
                If TypeOf child Is GraphPanel OrElse
                    TypeOf child Is MultiFloorGraphPanel Then
                    GraphGrid.Children.Remove(child)
                End If
            Next

            DoMonitorBuildingFloorChanges = True

            ' The stopwatch and busy indicator started here are stopped in
            ' MyProjectData_MergedFloorsProjectLoaded, which runs after the load finishes.
            sw.Start()

            MyBusyIndicator.IsBusy = True
            GlobalDisplaySettings.Mode = Action.Design
            NodeArcContextMenusEnabled = False
            MyProjectData = New ProjectData
            ' The map and destination limits are copied from the old project data before
            ' CurrentProjectData is pointed at the new instance, so the limits carry over into the
            ' load.
            MyProjectData.MaxMaps = CurrentProjectData.MaxMaps
            MyProjectData.MaxDests = CurrentProjectData.MaxDests
            CurrentProjectData = MyProjectData
            With XPanderPanel1.Campus_ToolBox1
                MyProjectData.LoadProject(.BuildingsAndFloors_ToolBox1, UserID, PID, "")
            End With
        Else
            'The user cancels then makes **THE SAME (old project)** selection.
            'Do Trial Users Check Here
            If UserInfo.Status.IsFreeUser = 0 AndAlso
                    UserInfo.Status.IsCcValid = 0 AndAlso
                    UserInfo.Status.IsTrial = 1 AndAlso
                    UserID = UserInfo.id Then
                ' The time left in the trial is worked out from ticks. For example, an end 30
                ' seconds from now gives 0.5 minutes, which is under 1, so the app closes.
                Dim stsp As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)
                If stsp.TotalMinutes < 1 Then
                    MessageBox.Show("You did not select a project" & vbNewLine & "This application will now close.", "Manager Closing", MessageBoxButton.OK, MessageBoxImage.Error)
                    Me.Close()
                    Exit Sub
                End If
            End If
        End If
    End Sub

    Private Sub HomeWindow2_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        If Me.WindowState = Windows.WindowState.Maximized Then
            ' RestoreBounds is saved only on the way to maximized, so BeforeMaximizedBounds keeps
            ' the normal-size bounds.
            BeforeMaximizedBounds = RestoreBounds
        End If
        ' The worker only sleeps for 100 ms. Its completion handler then runs on the UI thread
        ' after the state change, and that is where the zoom is fixed.
        bwStateChanged = New BackgroundWorker
        bwStateChanged.RunWorkerAsync()
    End Sub

    Private Sub bwStateChanged_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwStateChanged.DoWork
        System.Threading.Thread.Sleep(100)
    End Sub

    Private Sub bwStateChanged_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwStateChanged.RunWorkerCompleted
        '** This code is to display the last graph so that if you maximize the window it zooms to fill.
        '** If you do not and your graph is zoomed smaller than the current zoom maximum then when you
        '** maximize the window the graph jumps to the zoom maximum as if it were minimized and appropriately
        '** doesn't jump if it's not initially minimized.  This code is to keep it from jumping when initially
        '** switching back to the 1st and only graph from having just completely loaded a project.
        '**
        '** This code below is to handle having zoomed to the 1st graph,
        '** at which point the prevous graphs reset to the zoom maximum.  We get out of that state by causing the
        '** prevous state to be when you return to the graph, then when you maximize the window, again it jumps to
        '** the zoom maximum as if it were minimized and appropriately doesn't jump if it's not initially minimized.
        Dim oldGraph As GraphPanel = Nothing
        ' The last GraphPanel in the child order is taken as the current one. Nothing is zoomed if
        ' that panel is hidden.
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then oldGraph = GraphGrid.Children(i) : Exit For
        Next
        If Not IsNothing(oldGraph) AndAlso oldGraph.Visibility = Visibility.Visible Then
            oldGraph.ZoomControl1.ZoomToFill()
            Exit Sub
        End If
        Dim oldMFGP As MultiFloorGraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            ' This loop has no Exit For, so oldMFGP ends up as the MultiFloorGraphPanel with the
            ' lowest index.
            If TypeOf GraphGrid.Children(i) Is MultiFloorGraphPanel Then oldMFGP = GraphGrid.Children(i)
        Next
        If Not IsNothing(oldMFGP) AndAlso oldMFGP.Visibility = Visibility.Visible Then
            ' When the window is maximized and the panel is already in Fill mode, the code zooms
            ' to the original size first, so that ZoomToFill works out the fit again for the new
            ' size.
            If Me.WindowState = Windows.WindowState.Maximized AndAlso oldMFGP.ZoomControl1.Mode = ZoomControlModes.Fill Then
                oldMFGP.ZoomControl1.ZoomToOriginal()
                oldMFGP.ZoomControl1.ZoomToFill()
            Else
                oldMFGP.ZoomControl1.ZoomToFill()
            End If
            Exit Sub
        End If
    End Sub

    Private Sub MyProjectData_MergedFloorsProjectLoaded() Handles MyProjectData.MergedFloorsProjectLoaded

        ' The merged-floors graph is read from the first floor item of the first building, so both
        ' stack panels must already hold those items in that order.
        Dim bld As BuildingToolBoxItem = CType(BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children(0), BuildingToolBoxItem)
        Dim floor As MergedFloorsToolBoxItem = CType(bld.FloorsStackPanel.Children(0), MergedFloorsToolBoxItem)

        'Clear previous items to be ready for the new graph
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim child As Object = GraphGrid.Children(i)
            If TypeOf child Is MultiFloorGraphPanel Then
                GraphGrid.Children.Remove(child)
            ElseIf TypeOf child Is GraphPanel Then
                ' Single-floor GraphPanels are only hidden, not removed. Only old
                ' MultiFloorGraphPanels are taken out.
                child.Visibility = Visibility.Hidden
            End If
        Next

        If Not IsNothing(floor) Then
            ' The handler is removed before it is added, so loading the same floor again does not
            ' subscribe twice, and the zoom label is updated once per change.
            RemoveHandler floor.MyGraphPanel.ZoomChanged, AddressOf MultiFloorGraphPanel_ZoomChanged
            AddHandler floor.MyGraphPanel.ZoomChanged, AddressOf MultiFloorGraphPanel_ZoomChanged
            GraphGrid.Children.Add(floor.MyGraphPanel)
        End If
        ' The map images collected in bitmapList during the load are given to the merged graph as
        ' an array.
        floor.MyGraphPanel.MapImages = bitmapList.ToArray

        'Provide the current graph to the Elevator_ToolBox_Control.
        floor.MyGraphPanel.Elevator_ToolBox_ByRef = XPanderPanel1.Elevator_ToolBox1


        '** Get quicker lookup of Elevator.TrueEllipseControl by setting the value as soon as possible.
        For Each elevatorGroup As VerticalLiftEx In CurrentlySelectedBuilding.ElevatorGroups
            For Each elevator As Elevator In elevatorGroup.Elevators
                ' The ellipse TrueID is looked up only when the elevator does not already have
                ' one. A node is built at the owner node's X and Y with a third value of 0 and
                ' compared with Equals against each node ellipse. The first match wins.
                If elevator.EllipseControlTrueId.Length = 0 Then
                    Dim LookupNode As New Node(elevator.OwnersNode.X, elevator.OwnersNode.Y, 0)
                    ' For Each casts every child of NodesPanel to EllipseControl, so that panel is
                    ' expected to hold only ellipses.
                    For Each ellipse As EllipseControl In floor.MyGraphPanel.NodesPanel.Children
                        If ellipse.Node.Equals(LookupNode) Then
                            elevator.EllipseControlTrueId = ellipse.TrueID
                            Exit For
                        End If
                    Next
                End If
                If IsNothing(elevator.TrueEllipseControl) Then
                End If
            Next
        Next

        lblLoadingProject.Visibility = Windows.Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Windows.Visibility.Hidden

        ' This ends the busy state and the timing that were started when the load began.
        MyBusyIndicator.IsBusy = False
        sw.Stop()

    End Sub

    Private Sub MultiFloorGraphPanel_ZoomChanged(NewValue As Double)
        ' The zoom factor is shown as a percentage. For example, 1.2345 becomes "123.45%" and 0.5
        ' becomes "50%"; the "#" format drops trailing zeros.
        lblCurZoom.Text = "Current Zoom:  " & String.Format("{0:#.##}%", NewValue * 100)
    End Sub

    Private Sub mnuSaveProject_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveProject.Click
        Dim Result As Boolean
        Dim Answer As MessageBoxResult
        ' The save is tried again for as long as the user answers Yes. A success, No or Cancel
        ' ends the loop. Answer starts as None, so a first-time success never loops.
        Do
            Result = SaveProject()
            If Result = True Then
                InfoBarControl1.ShowSuccess(SelectedProjectName & " has been saved.")
                Exit Do
            Else
                Answer = MessageBox.Show("Saving changes to " + SelectedProjectName + " has failed." & New String(vbCr, 2) + "Do you want to try again?",
                            "Save Project Result", MessageBoxButton.YesNoCancel, MessageBoxImage.Error)
            End If
        Loop While Answer = MessageBoxResult.Yes

    End Sub

    Private Function SaveProject() As Boolean
        ' The saving label replaces the loading labels while the busy indicator is shown. The same
        ' labels are switched back after the save.
        lblSavingProject.Text = "Saving Project."
        lblSavingProject.Visibility = Visibility.Visible
        lblLoadingProject.Visibility = Visibility.Hidden
        lblLoadingElevatorEditor.Visibility = Visibility.Hidden
        MyBusyIndicator.IsBusy = True
        DoEvents()

        ' The stopwatch is reset so that it times only this save.
        sw.Reset()
        sw.Start()
        ' If the save throws, Saved stays this empty dictionary, and the result then depends only
        ' on the exception.
        Dim Saved As New Dictionary(Of Object, Boolean)
        Dim Exc As Exception = Nothing

        Try
            Saved = MyProjectData.SaveProject()
        Catch ex As Exception
            Exc = ex
            MessageBox.Show(Exc.ToString)
        End Try

        ' The result is True only when nothing was thrown and every entry in the dictionary
        ' reports True. If no exception occurs and the dictionary is empty, the result is True.
        Dim result As Boolean = Exc Is Nothing
        For Each kv As KeyValuePair(Of Object, Boolean) In Saved
            result = result And kv.Value
        Next

        sw.Stop()

        MyBusyIndicator.IsBusy = False
        lblSavingProject.Visibility = Visibility.Hidden
        lblLoadingProject.Visibility = Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Visibility.Hidden

        Return result
    End Function

    Private Sub mnuOpenProject_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenProject.Click
        ChangeProject()
    End Sub

    Private Sub ChangeProject()
        ' The current project id is kept so that the project picker's Closed handler can tell a
        ' new choice from the same one.
        prevPID = PID
        ' Admins pick a client first, and the client picker's Closed handler then opens the
        ' project picker. Other users go straight to the project picker.
        If UserInfo.UserType = RENTETORWebService.UserTypes.Admin Then
            ' The picker controls are created only once and then reused each time the menu is
            ' opened.
            If ChildWindow_SelectClient.HasContent = False Then
                Dim sl As New SelectClientControl
                AddHandler sl.ClientSelected, AddressOf SelectClientControl1_ClientSelected
                ChildWindow_SelectClient.Content = sl
            End If
            ChildWindow_SelectClient.FocusedElement = CType(ChildWindow_SelectClient.Content, SelectClientControl).cboClient
            ChildWindow_SelectClient.Show()
        Else
            If ChildWindow_SelectProject.HasContent = False Then
                Dim sl As New SelectProjectControl
                AddHandler sl.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
                ChildWindow_SelectProject.Content = sl
            End If
            ChildWindow_SelectProject.FocusedElement = CType(ChildWindow_SelectProject.Content, SelectProjectControl).WrapPanel1
            ChildWindow_SelectProject.Show()
        End If
    End Sub

    Private Sub mnuWebPreview_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuUndo_Click(sender As Object, e As RoutedEventArgs) Handles mnuUndo.Click
        Dim oldGraph As GraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then oldGraph = GraphGrid.Children(i) : Exit For
        Next
        If Not IsNothing(oldGraph) AndAlso oldGraph.Visibility = Visibility.Visible Then
            oldGraph.Undo()
        End If
    End Sub

    Private Sub mnuRedo_Click(sender As Object, e As RoutedEventArgs) Handles mnuRedo.Click
        Dim oldGraph As GraphPanel = Nothing
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            If TypeOf GraphGrid.Children(i) Is GraphPanel Then oldGraph = GraphGrid.Children(i) : Exit For
        Next
        If Not IsNothing(oldGraph) AndAlso oldGraph.Visibility = Visibility.Visible Then
            oldGraph.ReDo()
        End If
    End Sub

    Private Sub mnuReloadProject_Click(sender As Object, e As RoutedEventArgs) Handles mnuReloadProject.Click
        ' The reload only asks about saving when the current project has unsaved changes.
        If CurrentProjectData.IsProjectSaved = False Then
            Dim Result As MessageBoxResult = MessageBox.Show("Do you want to save changes to " + SelectedProjectName + "?",
                        "Save Before Reload?", MessageBoxButton.YesNoCancel)
            If Result = MessageBoxResult.Yes Then
                'Keep the user from finding themselves in some weird situation
                'because they were getting an error saving their changes.
                Do
                    ' Each failed save asks again. Yes retries, Cancel stops the reload, and No
                    ' goes on to reload and drop the changes.
                    If SaveProject() Then Exit Do
                    Result = MessageBox.Show("Saving changes to " + SelectedProjectName + " has failed." & New String(vbCr, 2) + "Do you want to try again?",
                                            "Save Before Reload?", MessageBoxButton.YesNoCancel)
                Loop While Result = MessageBoxResult.Yes
                If Result = MessageBoxResult.Cancel Then Exit Sub
            ElseIf Result = MessageBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' Undo and redo are disabled because the old graphs that hold their history are about to
        ' be removed.
        mnuUndo.IsEnabled = False
        mnuRedo.IsEnabled = False
        sw.Start()
        MyBusyIndicator.IsBusy = True

        ' This must run before BuildingsStackPanel is cleared on the next line, because it walks
        ' the building and floor items in that panel.
        ClearOldProjectDataBindingsAndGC()

        'Clear previous items to be ready for the new graph
        XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Clear()
        For i As Integer = GraphGrid.Children.Count - 1 To 0 Step -1
            Dim child As Object = GraphGrid.Children(i)
            If TypeOf child Is GraphPanel OrElse TypeOf child Is MultiFloorGraphPanel Then
                If TypeOf child Is GraphPanel Then
                    ' GraphPanels have their node info pop-up handlers removed before they are
                    ' taken out of the grid.
                    DirectCast(child, GraphPanel).RemoveNodeInfoPopUpControlHandlers()
                End If
                GraphGrid.Children.Remove(child)
            End If
        Next

        MyProjectData = New ProjectData
        MyProjectData.MaxMaps = CurrentProjectData.MaxMaps
        MyProjectData.MaxDests = CurrentProjectData.MaxDests
        CurrentProjectData = MyProjectData
        With XPanderPanel1.Campus_ToolBox1
            MyProjectData.LoadProject(.BuildingsAndFloors_ToolBox1, UserID, PID, "")
        End With
    End Sub

    Private Sub ClearOldProjectDataBindingsAndGC()
        ' The children are copied into lists with ToList before the loops, so the panels are not
        ' walked live while their items are disposed.
        Dim BuildingsList As List(Of BuildingToolBoxItem) = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem).ToList

        For Each bldTBI As BuildingToolBoxItem In BuildingsList
            Dim FloorsList As List(Of FloorToolBoxItem) = bldTBI.FloorsStackPanel.Children.OfType(Of FloorToolBoxItem).ToList
            For Each FlrTBI As FloorToolBoxItem In FloorsList
                ' Every arc and ellipse control on each floor graph is disposed. Then the bindings
                ' on the graph, the floor item and the building item are cleared, before the
                ' forced collection at the end.
                FlrTBI.MyGraphPanel.ArcsPanel.Children.OfType(Of ArcControl).ToList.ForEach(Sub(ArcCntrl) ArcCntrl.DisposeOfArcControl())
                FlrTBI.MyGraphPanel.NodesPanel.Children.OfType(Of EllipseControl).ToList.ForEach(Sub(EllipseCntrl) EllipseCntrl.DisposeOfEllipseControl())
                BindingOperations.ClearAllBindings(FlrTBI.MyGraphPanel)
                BindingOperations.ClearAllBindings(FlrTBI)
            Next
            BindingOperations.ClearAllBindings(bldTBI)
        Next
        GC.Collect()


    End Sub

    Private Sub mnuManageUsers_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles mnuManageUsers.Click
        MsgBox("*ManageUsers* Needs To Be Programmed!")
    End Sub

    Private Sub mnuShowHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuShowHelp.Click
        Try
            ' The guide is opened through the shell with ProcessStartInfo. Any failure to start it
            ' is shown to the user instead of being thrown.
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("https://docs.example/files/user-guide.pdf"))
        Catch ex As Exception
            MessageBox.Show("The help document could not be opened." & vbNewLine & ex.Message, "Help", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub mnuShowAbout_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles mnuShowAbout.Click
        ChildWindow_AboutBox.Show()
    End Sub

    Private Sub MyAboutBoxControl_ButtonOkClicked() Handles MyAboutBoxControl.ButtonOkClicked
        ChildWindow_AboutBox.DialogResult = True
    End Sub

    Sub BrowserMenuItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The DataContext is read late-bound from the clicked element and must be a Browser for
        ' the cast to work.
        CType(e.OriginalSource.DataContext, Browser).OpenBrowser()
    End Sub

    Private Sub ShowPoiManager()
        ' The POI manager control is reused while the same user is loaded and rebuilt when UserID
        ' has changed since it was created.
        If IsNothing(ChildWindow_PoiManager.Content) Then
            Dim sl As New PoiManagerControl
            AddHandler sl.CloseWindow_Requested, AddressOf PoiManagerControl_CloseWindow_Requested
            ChildWindow_PoiManager.Content = sl
        Else
            Dim CurrentPoiUserId As Double = (CType(ChildWindow_PoiManager.Content, PoiManagerControl))._UserID
            If Not CurrentPoiUserId = UserID Then
                Dim sl As New PoiManagerControl
                AddHandler sl.CloseWindow_Requested, AddressOf PoiManagerControl_CloseWindow_Requested
                ChildWindow_PoiManager.Content = sl
            Else
                ' ActivePoiListChanged is cleared before the combo box is pointed at the list that
                ' is now active, so the reselect happens only once per change.
                If ActivePoiListChanged Then
                    ActivePoiListChanged = False
                    With CType(ChildWindow_PoiManager.Content, PoiManagerControl)
                        .cboCatLists.IsDropDownOpen = True '<~~ allows comboBox to load first
                        ' Where(...)(0) gives Nothing when no list is active. IndexOf gives -1
                        ' when that list is not in Items, which clears the selection.
                        .cboCatLists.SelectedIndex = .cboCatLists.Items.IndexOf(PoiLists.Where(Function(pl) pl.IsActive)(0))
                        .cboCatLists.IsDropDownOpen = False '<~~ once loaded we close it
                    End With
                End If
            End If
        End If
        ' Every path reaches this point with a PoiManagerControl as content, so the cast and focus
        ' always work.
        ChildWindow_PoiManager.FocusedElement = CType(ChildWindow_PoiManager.Content, PoiManagerControl).btnListBox
        ChildWindow_PoiManager.Show()
    End Sub

    Private Sub PoiManagerControl_CloseWindow_Requested()
        ChildWindow_PoiManager.Close()
    End Sub

    Private Sub mnuPoiManager_Click(sender As Object, e As RoutedEventArgs) Handles mnuPoiManager.Click
        ShowPoiManager()
    End Sub

#End Region

    Private Sub mnuDisplay_Click(sender As Object, e As RoutedEventArgs) Handles mnuDisplay.Click
        ' Marking the click handled stops it from being routed further up the element tree.
        e.Handled = True
    End Sub

    Private Sub mnuDisplay_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles mnuDisplay.SubmenuClosed
    End Sub

#Region "  ChildWindow_PoiManager  "

    Private Sub ChildWindow_PoiManager_Closed(sender As Object, e As EventArgs) Handles ChildWindow_PoiManager.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
    End Sub

    Private Sub ChildWindow_PoiManager_Closing(sender As Object, e As CancelEventArgs) Handles ChildWindow_PoiManager.Closing
        Dim PoiMCtrl As PoiManagerControl = CType(ChildWindow_PoiManager.Content, PoiManagerControl)
        ' When the control does not yet allow closing, the close is cancelled and handed to
        ' DelayedClose instead.
        If Not PoiMCtrl.AllowClose Then
            e.Cancel = True
            PoiMCtrl.DelayedClose()
        End If

    End Sub

#End Region

    Private Sub ChildWindow_AboutBox_Closed(sender As Object, e As EventArgs) Handles ChildWindow_AboutBox.Closed
        GlobalDisplaySettings.IsAChildWindowOpen = False
    End Sub

    Private Sub ChildWindow_AboutBox_Opened(sender As Object, e As EventArgs) Handles ChildWindow_AboutBox.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub


    Private Sub ChildWindow_PoiManager_Opened(sender As Object, e As EventArgs) Handles ChildWindow_PoiManager.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_SelectClient_Opened(sender As Object, e As EventArgs) Handles ChildWindow_SelectClient.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
    End Sub

    Private Sub ChildWindow_NewFloor_Opened(sender As Object, e As EventArgs) Handles ChildWindow_NewFloor.Opened
        GlobalDisplaySettings.IsAChildWindowOpen = True
        ' The floor numbers offered are those that are not frozen, not used and zero or above,
        ' sorted ascending. For example, with -1 free, 0 used, 1 free and 2 frozen, only 1 is
        ' offered. The Tag must hold the building item.
        FloorNumbers = CType(ChildWindow_NewFloor.Tag, BuildingToolBoxItem).AllowedFloorNumbers.Where(Function(fni) Not fni.frozen AndAlso Not fni.used AndAlso fni.number >= 0).OrderBy(Function(fni) fni.number)
        ' The lowest free number is picked as the default, and the floor name is built from it,
        ' for example "Floor 1". The filtered list must have at least one entry, because the first
        ' item is read directly.
        nupFloorNum.Value = FloorNumbers(0).number
        txtFloorName.Text = "Floor " & FloorNumbers(0).number
    End Sub

End Class
