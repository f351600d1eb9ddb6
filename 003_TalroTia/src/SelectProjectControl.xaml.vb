' Shows the user's projects as thumbnails in two panels and hands the chosen one to the rest of
' the program. On load, a BackgroundWorker fetches the project list from a SOAP web service off
' the UI thread. It chooses between all projects and shared-only projects based on the user's
' trial status. The completion handler then builds one ProjectPreviewThumb per entry, placing
' owned projects in WrapPanel1 and the rest in WrapPanel2. A busy indicator stays up until every
' thumb in WrapPanel1 reports its image loaded. Clicking a thumb checks locks and permissions,
' restarts or stops the trial timer, copies the project's details into GlobalFunctions and raises
' ProjectSelected.
Imports System.Windows
Imports System.Windows.Controls
Imports Odyssey
Imports Newtonsoft.Json
Imports System.ComponentModel

Public Class SelectProjectControl

    ''' <summary>
    ''' Raised after the chosen project's identifiers and limits have been written to
    ''' GlobalFunctions, so handlers can read the project to open from there.
    ''' </summary>
    Public Event ProjectSelected()
    ''' <summary>
    ''' Raised at the very start of Loaded, before the list is fetched, so handlers run while both
    ''' panels are still empty.
    ''' </summary>
    Public Event ProjectListLoaded()

    ''' <summary>
    ''' Declared WithEvents so that assigning a new worker in Loaded hooks up the Handles bw.DoWork
    ''' and bw.RunWorkerCompleted handlers below.
    ''' </summary>
    Dim WithEvents bw As BackgroundWorker

    Private MyProjects As List(Of ProjectInfo)
    Private SharedProjects As List(Of ProjectInfo)

    Private Sub SelectProjectControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        RaiseEvent ProjectListLoaded()

        WrapPanel1.Focus()

        '-----------------------------------------------------
        'Show busy indicator while loading projects
        '-----------------------------------------------------
        MyBusyIndicator.IsBusy = True

        '-----------------------------------------------------
        'Create (instantiate) background worker object
        '-----------------------------------------------------
        bw = New BackgroundWorker()

        '-----------------------------------------------------
        'Run the background worker
        '-----------------------------------------------------
        bw.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Attached to each thumb in RunWorkerCompleted. The lock check and the permission check each
    ''' end the click outright; only a click that passes both changes global state and raises
    ''' ProjectSelected.
    ''' </summary>
    Private Sub ProjectPreviewThumb_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)


        Dim ctl As ProjectPreviewThumb
        ctl = sender

        'Yes, project is locked and cannot be opened for editting
        If ctl.IsLocked Then
            Dim dblNewLine = New String(vbCrLf, 2)
            ' Shows the second comma-separated field of LockedBy, so "x,y" gives "y", followed by
            ' the lock date, with blank lines between them.
            Dim sMsg = "This project is currently being edited by:" & dblNewLine _
            & ctl.LockedBy.Split(",")(1) & dblNewLine & ctl.LockedDate
            Xceed.Wpf.Toolkit.MessageBox.Show(sMsg,
                            "Project Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        '-------------------------------------------------------
        'Check if user can load project
        '-------------------------------------------------------
        If Not ctl.CanLoadProject() Then
            Exit Sub
        End If

        '-------------------------------------------------------
        'Check if project is disabled, or demo project
        '-------------------------------------------------------
        Dim demo = ctl.IsDemo


        '-------------------------------------------------------
        'Check If Trial user And trial has expired
        '-------------------------------------------------------
        If GlobalFunctions.UserInfo.Status.IsFreeUser = False AndAlso
                GlobalFunctions.UserInfo.Status.IsCcValid = False AndAlso
                GlobalFunctions.UserInfo.Status.IsTrial = 1 Then

            ' The trial timer is restarted only when the chosen project belongs to this user;
            ' opening anyone else's project stops it instead.
            If ctl.UserID = GlobalFunctions.UserInfo.id Then

                '-------------------------------------------------------
                'Check if trial time has expired
                '-------------------------------------------------------
                Dim iTicksLeft As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)

                ' Picks the timer interval from the time left. With 45 minutes left, Hours is 0
                ' and Minutes is 45, so a 15-minute timer starts. With 10 minutes it is 5, with 3
                ' minutes the else branch uses 3, and under one minute it is 1.
                If iTicksLeft.Hours > 1 Then
                    Call HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(30))
                ElseIf iTicksLeft.Minutes > 15 Then
                    Call HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(15))
                ElseIf iTicksLeft.Minutes >= 5 Then
                    Call HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(5))
                ElseIf iTicksLeft.Minutes < 1 Then
                    Call HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(1))
                Else
                    Call HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(iTicksLeft.Minutes))
                End If


            Else
                HomeWindow2.Instance.StopTrialTimer()
            End If
        End If

        '-------------------------------------------------------
        '   Load project
        '-------------------------------------------------------


        GlobalFunctions.UserID = ctl.UserID
        ' Together with the UserID line above, these globals identify the project ProjectSelected
        ' handlers will open. UserID now holds the project owner's id, which for a WrapPanel2
        ' project differs from the value it had before.
        GlobalFunctions.PID = ctl.PID
        GlobalFunctions.ProjectUniqueId = ctl.UniqueId
        GlobalFunctions.SelectedProjectName = ctl.ProjectName


        '-------------------------------------
        'Set project (user security) options
        '-------------------------------------
        GlobalFunctions.CurrentProjectData.MaxMaps = ctl.MaxMaps
        ' MaxMaps comes from the service record and defaults to 1 when the JSON omits it.
        GlobalFunctions.CurrentProjectData.MaxDests = ctl.MaxDests

        '--------------------------------------
        'Raise event to open project
        '--------------------------------------
        RaiseEvent ProjectSelected()


    End Sub

    ''' <summary>
    ''' Raises ProjectSelected for callers outside this control without setting any GlobalFunctions
    ''' values, so those must already describe the project to open.
    ''' </summary>
    Public Sub RaiseEventProjectSelected()
        RaiseEvent ProjectSelected()
    End Sub

    ''' <summary>
    ''' Called each time a thumb finishes loading its image. It checks only WrapPanel1, so
    ''' WrapPanel2 thumbs never hold the busy indicator; the indicator clears on the first call
    ''' where no WrapPanel1 thumb is still loading.
    ''' </summary>
    Private Sub ProjectPreviewThumb_ImageLoaded()


        For Each ctl In WrapPanel1.Children
            If TypeOf ctl Is ProjectPreviewThumb Then
                '-----------------------------------------------------
                'Check if all project images have been loaded
                '-----------------------------------------------------
                If Not ctl.isImageLoaded Then
                    Exit Sub

                End If
            End If
        Next

        '-----------------------------------------------------
        'Done loading. Hide busy indicator
        '-----------------------------------------------------
        MyBusyIndicator.IsBusy = False

    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so it touches no controls and hands the parsed list to
    ''' RunWorkerCompleted through e.Result.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        '-----------------------------------------------------
        'GET PROJECT LIST (Do Work)
        '-----------------------------------------------------
        Dim ctlProjects As List(Of ProjectPreviewThumb) = New List(Of ProjectPreviewThumb)

        ' "RENTETORSoap" is an endpoint name and must match an endpoint in the application
        ' configuration.
        Dim svcRENTETOR = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")

        Dim arrProjectData As String() = Nothing

        Dim projectList As List(Of ProjectInfo)

        ' Trial users (not free, no valid card, IsTrial 1) whose trial has ended get only shared
        ' projects; everyone else gets all their projects.
        If GlobalFunctions.UserInfo.Status.IsFreeUser = False AndAlso
           GlobalFunctions.UserInfo.Status.IsCcValid = False AndAlso
           GlobalFunctions.UserInfo.Status.IsTrial = 1 Then

            If GlobalFunctions.UserInfo.Status.HasTrialEnded = 1 Then
                arrProjectData = svcRENTETOR.GetSharedProjectsByUser(GlobalFunctions.UserID)
            Else
                '-------------------------------------------------------
                'Check if trial time has expired
                '-------------------------------------------------------
                Dim iTicksLeft As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)

                ' With under one minute left the trial counts as over. The flag is set here so
                ' that RunWorkerCompleted, which tests the flag first, treats the trial as ended
                ' too.
                If iTicksLeft.TotalMinutes < 1 Then
                    GlobalFunctions.UserInfo.Status.HasTrialEnded = 1
                    arrProjectData = svcRENTETOR.GetSharedProjectsByUser(GlobalFunctions.UserID)
                Else
                    arrProjectData = svcRENTETOR.GetAllProjectsByUser(GlobalFunctions.UserID)
                End If
            End If
        Else
            arrProjectData = svcRENTETOR.GetAllProjectsByUser(GlobalFunctions.UserID)
        End If


        ' Element 1 of the returned array carries the JSON list, and Json.NET fills ProjectInfo's
        ' public fields by name.
        projectList = JsonConvert.DeserializeObject(Of List(Of ProjectInfo))(arrProjectData(1))

        e.Result = projectList

    End Sub

    ''' <summary>
    ''' Runs back on the UI thread once DoWork finishes, so it can build and place controls.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted

        '-----------------------------------------------------
        'Verify data retrieval was successful
        '-----------------------------------------------------
        If TypeOf e.Result Is List(Of ProjectInfo) = False Then
            ' Shows whatever e.Result holds when it is not a project list; processing continues
            ' after the message.
            Xceed.Wpf.Toolkit.MessageBox.Show(If(e.Result Is Nothing, "The project list could not be read.", e.Result.ToString))
        End If

        'Handle Trial User
        If GlobalFunctions.UserInfo.Status.IsFreeUser = False AndAlso
        GlobalFunctions.UserInfo.Status.IsCcValid = False AndAlso
        GlobalFunctions.UserInfo.Status.IsTrial = 1 Then

            ' Once the trial is over, the view switches to shared projects and the My Projects
            ' choice is disabled.
            If GlobalFunctions.UserInfo.Status.HasTrialEnded = 1 Then
                radSharedProjects.IsChecked = True
                radMyProjects.IsChecked = False
                radMyProjects.IsEnabled = False

            Else
                '-------------------------------------------------------
                'Check if trial time has expired
                '-------------------------------------------------------
                Dim iTicksLeft As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)

                If iTicksLeft.TotalMinutes < 1 Then
                    GlobalFunctions.UserInfo.Status.HasTrialEnded = 1
                    radSharedProjects.IsChecked = True
                    radMyProjects.IsChecked = False
                    radMyProjects.IsEnabled = False

                End If

            End If
        End If

        '-------------------------------------------
        'Verify user selected projects are available
        '-------------------------------------------
        Dim ProjectInfoList As List(Of ProjectInfo) = e.Result
        Dim ctlProjects As List(Of ProjectPreviewThumb) = New List(Of ProjectPreviewThumb)

        ' A null or empty list stops here with the busy indicator cleared, since no thumb will
        ' ever raise ImageLoaded.
        If IsNothing(ProjectInfoList) OrElse ProjectInfoList.Count = 0 Then
            MyBusyIndicator.IsBusy = False
            txtNoProjects.Text = "You do not have any available projects to work on." & vbCrLf _
            & "Go to www.projecthub.example to manage your account."
            txtNoProjects.Visibility = Windows.Visibility.Visible
            Return
        End If

        '----------------------------------------------
        'Load projects
        '----------------------------------------------
        Dim dblNewLine = New String(vbCrLf, 2)

        ' Placeholders 0 to 4 are filled per project with owner name, unique id, name, last update
        ' time and last updater.
        Dim strToolTipDefault As String = "Owner: {0}" & vbCrLf & vbCrLf & "Project Key: {1}" & vbCrLf & "Project Name: {2}" & vbCrLf & "Last Updated: {3}" & vbCrLf & "Last Updated By: {4}"

        For Each pi In ProjectInfoList

            Dim strOwner As String = pi.OwnerName
            Dim strLastUpdatedBy As String = pi.LastUpdatedBy
            ' A last updater of "Unknown" is shown as the owner's name instead.
            If strLastUpdatedBy = "Unknown" Then
                strLastUpdatedBy = strOwner
            End If

            Dim strToolTip As String = ""
            strToolTip = String.Format(strToolTipDefault, strOwner, pi.UniqueId, pi.Name, pi.LastUpdated, strLastUpdatedBy)

            '----------------------------------------------------
            'Create new project thumbnail object
            '----------------------------------------------------
            Dim NewProject As New ProjectPreviewThumb
            NewProject.Margin = New Thickness(3)
            NewProject.PID = pi.ID
            NewProject.UniqueId = pi.UniqueId
            NewProject.UserID = pi.Owner
            NewProject.ProjectName = pi.Name
            NewProject.MaxMaps = pi.MaxMaps
            ' The flags arrive as strings; a value of 1 means enabled or demo respectively, and
            ' anything else means the opposite.
            NewProject.IsDisabled = IIf(pi.IsEnabled = 1, False, True)
            NewProject.IsDemo = IIf(pi.IsDemoUser = 1, True, False)


            '----------------------------------------------------
            'Add loaded (image) event
            '----------------------------------------------------
            AddHandler NewProject.MouseUp, AddressOf ProjectPreviewThumb_MouseUp
            AddHandler NewProject.ImageLoaded, AddressOf ProjectPreviewThumb_ImageLoaded

            ' The same text serves as both the visible label and the tooltip.
            NewProject.txtLabel.Text = strToolTip
            NewProject.ToolTip = strToolTip

            '----------------------------------------------------
            'Add (place) project thumbnail in (wrap) panel
            '----------------------------------------------------
            If pi.Owner = GlobalFunctions.UserID Then
                WrapPanel1.Children.Add(NewProject)
            Else
                WrapPanel2.Children.Add(NewProject)
            End If

        Next

        '----------------------------------------------
        'Verify projects exist
        '----------------------------------------------
        If WrapPanel1.Children.Count = 0 Then

            ' With no owned projects the busy indicator is cleared here, because
            ' ProjectPreviewThumb_ImageLoaded waits only on WrapPanel1 thumbs.
            MyBusyIndicator.IsBusy = False
            txtNoProjects.Text = "You do not have any projects to work on." & vbCrLf _
            & "Go to www.projecthub.example to manage your account."
            txtNoProjects.Visibility = Windows.Visibility.Visible

        End If
        ' An empty shared panel only shows a message and leaves the busy indicator to the owned
        ' thumbs.
        If WrapPanel2.Children.Count = 0 Then

            txtNoSharedProjects.Text = "You do not have any shared projects to work on." & vbCrLf _
            & "Go to www.projecthub.example to manage your account."
            txtNoSharedProjects.Visibility = Windows.Visibility.Visible

        End If
    End Sub

    Private Sub TextBlock1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles TextBlock1.MouseUp
        ' Throws whenever TextBlock1 is clicked, with a message marking that no project has been
        ' loaded yet.
        Throw New Exception("Forced Exception *Before Project Loaded*")
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons. The checked one turns bold and unchecks the other, whose
    ''' Unchecked handler then sets it back to normal weight.
    ''' </summary>
    Private Sub radSharedProjects_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles radMyProjects.Checked, radSharedProjects.Checked
        DirectCast(sender, RadioButton).FontWeight = FontWeights.Bold


        If DirectCast(sender, RadioButton) Is radMyProjects Then

            ' Guards against the other button's field not yet being assigned when Checked fires
            ' while the XAML is still loading.
            If Not IsNothing(radSharedProjects) Then
                radSharedProjects.IsChecked = False
            End If

        Else
            If Not IsNothing(radMyProjects) Then
                radMyProjects.IsChecked = False
            End If
        End If

    End Sub

    Private Sub radSharedProjects_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles radMyProjects.Unchecked, radSharedProjects.Unchecked
        DirectCast(sender, RadioButton).FontWeight = FontWeights.Normal
    End Sub


    ''' <summary>
    ''' Target type for the JSON list. Every field is a String, and MaxMaps and MaxBuildings hold
    ''' "1" when the JSON leaves them out.
    ''' </summary>
    Private Class ProjectInfo
        Public ID As String = ""
        Public UniqueId As String = ""
        Public Owner As String = ""
        Public OwnerName As String = ""
        Public ClientName As String = ""
        Public Name As String = ""
        Public LastUpdated As String = ""
        Public LastUpdatedBy As String = ""
        Public IsEnabled As String = ""
        Public IsDemoUser As String = ""
        Public ExpireDate As String = ""
        Public MaxMaps As String = 1
        Public MaxBuildings As String = 1
    End Class
End Class
