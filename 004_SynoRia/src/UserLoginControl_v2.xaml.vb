' Signs a user in. The login button hides the form and passes the typed name and password to a
' BackgroundWorker, whose DoWork asks the web service to validate them and stores the reply in
' GlobalFunctions.UserInfo. The completion handler runs on the UI thread. It brings the form back
' after a connection error, a null reply or an account already listed as logged in. Trial accounts
' may go through the nag screen, whose Free and Pay handlers either finish the login or close the
' application.
Imports Xceed.Wpf.Toolkit
Imports Newtonsoft.Json
Imports System.Web

Public Class UserLoginControl_v2
    Public Event UserValidated()
    ''' <summary>
    ''' A new worker is assigned on every click; because the field is WithEvents, the Handles
    ''' clauses below attach to whichever instance it currently holds.
    ''' </summary>
    Private WithEvents bw As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Kept per control instance so the logged-in-users request goes out once, even if Loaded fires
    ''' again.
    ''' </summary>
    Dim hasCalled_RequestLoggedInUsers As Boolean = False

    Private Sub btnLogin_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnLogin.Click
        LoginPanel.Visibility = Windows.Visibility.Collapsed
        txtForgotPass.Visibility = Windows.Visibility.Collapsed
        AnimationPanel.Visibility = Windows.Visibility.Visible

        bw = New System.ComponentModel.BackgroundWorker()

        ' The worker reads index 0 as the user name and index 1 as the password.
        bw.RunWorkerAsync(New Object() {txtUserName.Text, txtPass.Password})
    End Sub

    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        Dim client As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")

        Try
            ' Runs off the UI thread; the result reaches the completion handler only through this
            ' shared global, and a null reply there means bad credentials.
            GlobalFunctions.UserInfo = client.ValidateUser(e.Argument(0), e.Argument(1))
            client.Close()
        Catch
            client.Abort()
            Throw
        End Try
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        ' e.Error is set only when DoWork threw, so this branch covers transport failures, not
        ' wrong passwords.
        If e.Error IsNot Nothing Then
            MessageBox.Show("Unable to contact the server. Please check your connection and try again.", "Login Failed", MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)
            LoginPanel.Visibility = Windows.Visibility.Visible
            txtForgotPass.Visibility = Windows.Visibility.Visible
            AnimationPanel.Visibility = Windows.Visibility.Collapsed
            Return
        End If

        If IsNothing(GlobalFunctions.UserInfo) Then
            MessageBox.Show("The email address or password is incorrect. Please try again.", "Login Failed", MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)
            LoginPanel.Visibility = Windows.Visibility.Visible
            txtForgotPass.Visibility = Windows.Visibility.Visible
            AnimationPanel.Visibility = Windows.Visibility.Collapsed
            Return
        End If

        'do not allow login if user has already been logged-in.
        HomeWindow2.Instance.GetLoggedInUsers()
        ' UserInfo is cleared before the message so the rejected account is not left as the
        ' current user once the form returns.
        If GlobalFunctions.LoggedInUsers.Contains(GlobalFunctions.UserInfo.id) Then
            Dim temp As String = New String(vbNewLine, 2)
            Dim msg As String = "Your account, " & GlobalFunctions.UserInfo.email & ", is already in use." & temp &
                "Please check whether you are logged in on another PC, and whether a colleague is using the same account."
            GlobalFunctions.UserInfo = Nothing
            MessageBox.Show(msg, "Account In Use", MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)
            LoginPanel.Visibility = Windows.Visibility.Visible
            txtForgotPass.Visibility = Windows.Visibility.Visible
            AnimationPanel.Visibility = Windows.Visibility.Collapsed
            Return
        End If

        Try
            crashreporting.CrashReporter.SetUserID(GlobalFunctions.UserInfo.id)
        Catch ex As Exception

        End Try

        With GlobalFunctions.UserInfo.Status
            If .IsFreeUser = 0 AndAlso .IsCcValid = 0 AndAlso .IsTrial = 1 Then
                ' The end is the start plus the whole-hour Eastern offset plus the trial length;
                ' with an offset of -5 and 72 trial hours, 67 hours are added.
                GlobalFunctions.TrialEndDate = .TrialStartDate.AddHours(TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time").GetUtcOffset(Now).Hours + .TrialDurationHours)
                Dim TimeRemaining As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)
                ' One minute or less left counts as ended.
                If TimeRemaining.TotalMinutes <= 1 Then .HasTrialEnded = 1
                ' The nag screen appears while time remains or the user owns projects; an ended
                ' trial with no owned projects falls through to the normal login below.
                If TimeRemaining.TotalMinutes > 1 OrElse GlobalFunctions.UserInfo.ownedprojectscount > 0 Then
                    ' These subscriptions wait for the nag screen's buttons; the login finishes
                    ' later in one of the two handlers.
                    AddHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, New NagScreenControl.BtnFreeClickedEventHandler(AddressOf NagScreenControl_BtnFreeClicked)
                    AddHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, New NagScreenControl.BtnPayClickedEventHandler(AddressOf NagScreenControl_BtnPayClicked)
                    HomeWindow2.Instance.NagScreenControl1.TimeRemaining = TimeRemaining
                    HomeWindow2.Instance.ChildWindow_NagScreen.Show()
                    Return
                End If
            End If
        End With

        HomeWindow2.Instance.UpdateUserLoginStatus()

        Dim client As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
        client.UpdateUserLastLoginDate(GlobalFunctions.UserInfo.id)
        client.Close()

        ' Only the name is stored; Loaded reads it back and ticks the box when it is not empty.
        If cbxRememberMe.IsChecked Then
            My.Settings.UserName = txtUserName.Text
        Else
            My.Settings.UserName = String.Empty
        End If
        My.Settings.Save()

        ' The same closing steps run in NagScreenControl_BtnFreeClicked.
        GlobalFunctions.PushLoggedInUser(True)
        RaiseEvent UserValidated()
    End Sub

    Private Sub NagScreenControl_BtnFreeClicked() 'BtnFreeClicked
        ' Both handlers are detached on either button, so repeated logins do not stack
        ' subscriptions.
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, New NagScreenControl.BtnFreeClickedEventHandler(AddressOf NagScreenControl_BtnFreeClicked)
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, New NagScreenControl.BtnPayClickedEventHandler(AddressOf NagScreenControl_BtnPayClicked)

        Dim client As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
        client.UpdateUserLastLoginDate(GlobalFunctions.UserInfo.id)
        client.Close()

        If cbxRememberMe.IsChecked Then
            My.Settings.UserName = txtUserName.Text
        Else
            My.Settings.UserName = String.Empty
        End If

        My.Settings.Save()

        GlobalFunctions.PushLoggedInUser(True)
        RaiseEvent UserValidated()
    End Sub

    ''' <summary>
    ''' Opens the purchase page in the default browser, ignoring launch failures so that the
    ''' shutdown still happens.
    ''' </summary>
    Private Sub NagScreenControl_BtnPayClicked()
        Try
            Dim sInfo As New ProcessStartInfo("http://www.vendor.example")
            Process.Start(sInfo)
        Catch ex As Exception

        End Try

        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, New NagScreenControl.BtnFreeClickedEventHandler(AddressOf NagScreenControl_BtnFreeClicked)
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, New NagScreenControl.BtnPayClickedEventHandler(AddressOf NagScreenControl_BtnPayClicked)

        Windows.Application.Current.Shutdown()
    End Sub

    Private Sub UserLoginControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If hasCalled_RequestLoggedInUsers = False Then
            hasCalled_RequestLoggedInUsers = True
            GlobalFunctions.RequestLoggedInUsers()
        End If

        ' With a remembered name, focus goes straight to the password box.
        If Not String.IsNullOrEmpty(My.Settings.UserName) Then
            txtUserName.Text = My.Settings.UserName
            cbxRememberMe.IsChecked = True
            txtPass.Focus()
        Else
            txtUserName.Focus()
        End If

        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
        End If
    End Sub

    ''' <summary>
    ''' Opens the configured password-reset address; launch errors are swallowed and the form is
    ''' left as is.
    ''' </summary>
    Private Sub txtForgotPass_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles txtForgotPass.MouseUp
        Try
            Dim sInfo As New ProcessStartInfo(My.Settings.ForgotUserPasswordUrl)
            Process.Start(sInfo)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtCC.Content = txtCC.Content.ToString.Replace("2014", Now.Year)
    End Sub

End Class
