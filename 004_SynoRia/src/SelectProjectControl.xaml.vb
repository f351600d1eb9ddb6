' Shows the user's own projects and the projects shared with them as clickable thumbnails, and
' records which project was picked. On load, or on Ctrl+R, a BackgroundWorker fetches the project
' list as JSON from the web service and deserializes it off the UI thread. The completion handler
' then builds one thumbnail per project and sorts it into the own or shared panel. The busy
' indicator stays up until every own-project thumbnail reports its image loaded. Clicking a
' thumbnail writes the choice into shared state, adjusts the trial timer and raises
' ProjectSelected.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Newtonsoft.Json

Public Class SelectProjectControl
    Public Event ProjectSelected()
    Public Event ProjectListLoaded()
    ''' <summary>
    ''' One SOAP client is used both by the worker's list request and by every thumbnail, which
    ''' receives it through its constructor.
    ''' </summary>
    Dim _RENTETORWebService As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
    ''' <summary>
    ''' The field is WithEvents, so assigning a new worker moves the DoWork and RunWorkerCompleted
    ''' handlers onto it and detaches them from the previous one.
    ''' </summary>
    Private WithEvents bw As BackgroundWorker

    Dim MyProjects As List(Of ProjectInfo)
    Dim SharedProjects As List(Of ProjectInfo)

    Private Sub SelectProjectControl_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        RaiseEvent ProjectListLoaded()
        Me.WrapPanel1.Focus()

        Me.MyBusyIndicator.IsBusy = True
        bw = New System.ComponentModel.BackgroundWorker()
        bw.RunWorkerAsync()


    End Sub

    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+Shift+R does not refresh. Both panels are
    ''' cleared first because the completion handler only appends thumbnails.
    ''' </summary>
    Private Sub SelectProjectControl_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If Keyboard.Modifiers = ModifierKeys.Control AndAlso e.Key = Key.R Then
            Me.WrapPanel1.Children.Clear()
            Me.WrapPanel2.Children.Clear()
            Me.MyBusyIndicator.IsBusy = True
            bw = New System.ComponentModel.BackgroundWorker()
            bw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' The sender is cast to ProjectPreviewThumb, so this handler is only wired to thumbnails
    ''' created in bw_RunWorkerCompleted. For a locked project, the message shows the second
    ''' comma-separated part of LockedBy, e.g. "x,y" shows "y".
    ''' </summary>
    Private Sub ProjectPreviewThumb_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ''Load Project
        Dim SelectedCtrl As ProjectPreviewThumb = sender

        If SelectedCtrl.IsLocked Then
            Dim strNewLines As New String(vbNewLine, 2)
            Xceed.Wpf.Toolkit.MessageBox.Show("This project is currently being edited by:" & strNewLines & SelectedCtrl.LockedBy.Split(",")(1) & strNewLines & SelectedCtrl.LockedDate, "Project Unavailable", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
        Else
            ' The selection goes into shared state that other code reads after ProjectSelected.
            ' UserID becomes the project's owner, and bw_DoWork sends that same UserID, so a later
            ' refresh requests that owner's list.
            If SelectedCtrl.CanLoadProject Then
                UserID = SelectedCtrl.UserID
                PID = SelectedCtrl.PID
                ProjectUniqueId = SelectedCtrl.UniqueId
                SelectedProjectName = SelectedCtrl.ProjectName

                CurrentProjectData.MaxMaps = SelectedCtrl.MaxMaps
                CurrentProjectData.MaxDests = SelectedCtrl.MaxDests

                ' Only trial users who are neither free nor holding a valid card get a timer.
                ' TimeLeft.Hours is the hours component of the span. With 1h50m left, Hours is 1,
                ' so the else branch runs and Minutes 50 gives 15. 20 minutes gives 15, 10 gives
                ' 5, 3 gives 3, and zero or negative gives 1.
                If UserInfo.Status.IsFreeUser = 0 AndAlso UserInfo.Status.IsCcValid = 0 AndAlso UserInfo.Status.IsTrial = 1 Then
                    Dim TimeLeft As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)
                    ' A project owned by someone else stops the trial timer.
                    If UserID <> UserInfo.id Then
                        HomeWindow2.Instance.StopTrialTimer()
                    ElseIf TimeLeft.Hours > 1 Then
                        HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(30))
                    Else
                        HomeWindow2.Instance.StartTrialTimer(TimeSpan.FromMinutes(If(TimeLeft.Minutes > 15, 15, If(TimeLeft.Minutes >= 5, 5, Math.Max(1, TimeLeft.Minutes)))))
                    End If
                End If

                HomeWindow2.Instance.UpdateUserLoginStatus()
                RaiseEvent ProjectSelected()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets outside code raise ProjectSelected without a thumbnail click.
    ''' </summary>
    Public Sub RaiseEventProjectSelected()
        RaiseEvent ProjectSelected()
    End Sub

    ''' <summary>
    ''' Runs each time a thumbnail finishes its image and exits as soon as one own-project thumbnail
    ''' is still loading. The last one to finish clears the busy indicator. Shared-panel thumbnails
    ''' are not checked. The property is read late-bound because the loop variable is Object.
    ''' </summary>
    Private Sub ProjectPreviewThumb_ImageLoaded()
        For Each thumb In WrapPanel1.Children
            If TypeOf thumb Is ProjectPreviewThumb Then
                If Not thumb.isImageLoaded Then
                    Exit Sub
                End If
            End If
        Next
        MyBusyIndicator.IsBusy = False
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so it touches no controls. Element 1 of the service's reply is the
    ''' JSON text. Any exception surfaces as e.Error in the completion handler.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        Dim ProjectPreviewList As New List(Of ProjectPreviewThumb)

        Dim projectList = JsonConvert.DeserializeObject(Of List(Of ProjectInfo))(_RENTETORWebService.GetAllProjectsByUser(UserID)(1))
        e.Result = projectList
    End Sub

    ''' <summary>
    ''' Runs on the UI thread that started the worker, so it can add controls. Each early exit
    ''' clears the busy indicator itself, because no thumbnail will raise ImageLoaded.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            MyBusyIndicator.IsBusy = False
            Xceed.Wpf.Toolkit.MessageBox.Show(e.Error.Message)
            Exit Sub
        End If
        ' DeserializeObject returns Nothing for JSON null, which takes the "could not be read"
        ' message.
        If Not (TypeOf e.Result Is List(Of ProjectInfo)) Then
            MyBusyIndicator.IsBusy = False
            Xceed.Wpf.Toolkit.MessageBox.Show(If(e.Result Is Nothing, "The project list could not be read.", e.Result.ToString()))
            Exit Sub
        End If

        Dim projectList As List(Of ProjectInfo) = e.Result

        If projectList.Count = 0 Then
            MyBusyIndicator.IsBusy = False

            txtNoProjects.Text = "You do not have any available projects to work on." & vbCrLf & "Go to www.projectportal.example to manage your account."
            txtNoProjects.Visibility = Windows.Visibility.Visible

            txtNoSharedProjects.Text = "You do not have any shared projects to work on." & vbCrLf & "Go to www.projectportal.example to manage your account."
            txtNoSharedProjects.Visibility = Windows.Visibility.Visible

            Exit Sub
        End If

        Dim strNewLines As New String(vbNewLine, 2)
        ' Placeholders 0 to 4 are filled in order: owner, name, key, last update, last updater.
        Dim ProjectPreviewDetail As String = "Owner: {0}" & vbCrLf & "Project: {1}" & vbCrLf & "Project Key: {2}" & vbCrLf & "Last Updated: {3}" & vbCrLf & "Last Updated By: {4}"

        For Each proj As ProjectInfo In projectList

            Dim ownerName As String = proj.OwnerName

            Dim LastUpdatedByUser As String = proj.LastUpdatedBy
            ' A last updater of "Unknown" is shown as the owner instead.
            If LastUpdatedByUser = "Unknown" Then LastUpdatedByUser = ownerName

            Dim previewThumbInfo As String = ""
            previewThumbInfo = String.Format(ProjectPreviewDetail, ownerName, proj.Name, proj.UniqueId, proj.LastUpdated, LastUpdatedByUser)

            ' IsEnabled equal to 1 leaves the thumbnail enabled, and any other value disables it.
            ' IsDemoUser equal to 1 marks it as a demo.
            Dim previewThumb As New ProjectPreviewThumb(_RENTETORWebService) With {
                                        .Margin = New Thickness(3),
                                        .PID = proj.ID,
                                        .UniqueId = proj.UniqueId,
                                        .UserID = proj.Owner,
                                        .ProjectName = proj.Name,
                                        .MaxMaps = proj.MaxMaps,
                                        .IsDisabled = IIf(proj.IsEnabled = 1, False, True),
                                        .IsDemo = IIf(proj.IsDemoUser = 1, True, False)
                                    }

            AddHandler previewThumb.MouseUp, AddressOf Me.ProjectPreviewThumb_MouseUp
            AddHandler previewThumb.ImageLoaded, AddressOf Me.ProjectPreviewThumb_ImageLoaded
            previewThumb.txtLabel.Text = previewThumbInfo
            previewThumb.ToolTip = previewThumbInfo

            ' Projects owned by the current UserID go to the own panel, and all others go to the
            ' shared panel.
            If proj.Owner = UserID Then
                WrapPanel1.Children.Add(previewThumb)
            Else
                WrapPanel2.Children.Add(previewThumb)
            End If
        Next

        ' With no own thumbnails, the busy indicator is cleared here rather than waiting for
        ' images.
        If WrapPanel1.Children.Count = 0 Then
            MyBusyIndicator.IsBusy = False

            txtNoProjects.Text = "You do not have any projects to work on." & vbCrLf & "Go to www.projectportal.example to manage your account."
            txtNoProjects.Visibility = Windows.Visibility.Visible
        End If

        ' The busy indicator is not touched here, because own-panel thumbnails clear it through
        ' ImageLoaded.
        If WrapPanel2.Children.Count = 0 Then
            txtNoSharedProjects.Text = "You do not have any shared projects to work on." & vbCrLf & "Go to www.projectportal.example to manage your account."
            txtNoSharedProjects.Visibility = Windows.Visibility.Visible
        End If

    End Sub

    Private Sub TextBlock1_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles TextBlock1.MouseUp

    End Sub

    ''' <summary>
    ''' One handler serves both radio buttons. It bolds the checked one and unchecks the other. The
    ''' IsNothing checks cover the case where the other button's field is not yet set when this
    ''' fires.
    ''' </summary>
    Private Sub radSharedProjects_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radSharedProjects.Checked, radMyProjects.Checked
        CType(sender, RadioButton).FontWeight = Windows.FontWeights.Bold
        If CType(sender, RadioButton) Is radMyProjects Then
            If Not IsNothing(radSharedProjects) Then
                radSharedProjects.IsChecked = False
            End If
        Else
            If Not IsNothing(radMyProjects) Then
                radMyProjects.IsChecked = False
            End If
        End If

    End Sub

    Private Sub radSharedProjects_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radSharedProjects.Unchecked, radMyProjects.Unchecked
        CType(sender, RadioButton).FontWeight = Windows.FontWeights.Normal
    End Sub

#Region "Collection Class"

    ''' <summary>
    ''' Holds one project deserialized by Newtonsoft.Json, matched by field name. Every field is a
    ''' String, and MaxMaps and MaxBuildings start as "1". A key missing from the JSON keeps its
    ''' default.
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

#End Region

End Class
