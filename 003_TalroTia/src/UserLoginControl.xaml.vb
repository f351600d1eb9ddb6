' Runs the login form. A click hides the form and checks the credentials on a BackgroundWorker
' through the SOAP service, and the completion handler then decides the outcome from the shared
' UserInfo value. Errors, unknown credentials and accounts already in LoggedInUsers put the form
' back. Trial users without a valid card may be sent to the nag screen on HomeWindow2, whose Free
' button finishes the login and whose Pay button opens a web page and shuts the app down. A
' finished login saves the remembered user name, pushes the logged-in state and raises
' UserValidated.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Crashreporting

Public Class UserLoginControl
    Inherits UserControl

    Public Event UserValidated()
    Private WithEvents bw As BackgroundWorker
    ''' <summary>
    ''' Guards the logged-in-users request, because WPF can raise Loaded more than once for the same
    ''' control.
    ''' </summary>
    Private hasCalled_RequestLoggedInUsers As Boolean = False

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub btnLogin_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnLogin.Click

        ' Swaps the form for the animation while validation runs; every failure path in the
        ' completion handler puts it back.
        LoginPanel.Visibility = Windows.Visibility.Hidden
        txtForgotPass.Visibility = Windows.Visibility.Hidden
        AnimationPanel.Visibility = Windows.Visibility.Visible
        ' Assigning a new instance to the WithEvents field moves the Handles wiring to it, so each
        ' click gets a fresh worker.
        bw = New BackgroundWorker

        ' The text values are read here on the UI thread and packed into an array, because DoWork
        ' runs off the UI thread; index 0 is the user name and 1 the password.
        bw.RunWorkerAsync({txtUserName.Text, txtPass.Password})

    End Sub

    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork

        Dim client As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")

        ' An exception thrown here does not crash the app: BackgroundWorker puts it in e.Error for
        ' the completion handler.
        UserInfo = client.ValidateUser(e.Argument(0), e.Argument(1))
        client.Close()

    End Sub

    ''' <summary>
    ''' Runs on the UI thread when the worker was started from it, so the controls and UserInfo can
    ''' be used here safely.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted

        If e.Error IsNot Nothing Then
            Xceed.Wpf.Toolkit.MessageBox.Show(e.Error.Message, "Login Failed", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)

            LoginPanel.Visibility = Windows.Visibility.Visible
            txtForgotPass.Visibility = Windows.Visibility.Visible
            AnimationPanel.Visibility = Windows.Visibility.Hidden
            Return
        End If

        If IsNothing(UserInfo) Then
            Dim msgTxt As String = "The email address or password is incorrect. Please try again."

            Xceed.Wpf.Toolkit.MessageBox.Show(msgTxt, "Login Failed", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)

            LoginPanel.Visibility = Windows.Visibility.Visible
            txtForgotPass.Visibility = Windows.Visibility.Visible
            AnimationPanel.Visibility = Windows.Visibility.Hidden
            Return
        Else
            ' An id already in LoggedInUsers blocks the login, and UserInfo is cleared so nothing
            ' later treats this user as signed in.
            If LoggedInUsers.Contains(UserInfo.id) Then
                Dim msgTxt = ""
                ' Two carriage returns leave a blank line between the two sentences.
                Dim vbLineBreak As String = New String(ControlChars.Cr, 2)
                msgTxt = "Your account, " & UserInfo.email & ", is already in use."
                msgTxt &= vbLineBreak & "Please check whether you are logged in on another PC, and whether a colleague is using the same account."
                Xceed.Wpf.Toolkit.MessageBox.Show(msgTxt, "Account In Use", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, Windows.MessageBoxImage.Error)
                UserInfo = Nothing
                LoginPanel.Visibility = Windows.Visibility.Visible
                txtForgotPass.Visibility = Windows.Visibility.Visible
                AnimationPanel.Visibility = Windows.Visibility.Hidden
                Return
            Else
                '******************************************************************************************************08/19/2015
                'New Trial Nag Logic
                If UserInfo.Status.IsFreeUser = 0 AndAlso UserInfo.Status.IsCcValid = 0 AndAlso UserInfo.Status.IsTrial = 1 Then
                    ' Only users who are not free, have no valid card and are in a trial reach
                    ' this branch; everyone else takes the plain login at the Else below.
                    Dim hoursToAdd As Integer

                    'Get the Eastern time zone
                    Dim estZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById("eastern Standard Time")
                    'Get the current UTC offset of the Eastern time zone
                    Dim timeDiff As TimeSpan = estZone.GetUtcOffset(Now)
                    'convert
                    hoursToAdd = timeDiff.Hours
                    'Add UTC difference to users registration date to get registration date for the current user
                    Dim registrationDate As Date = DateAdd(DateInterval.Hour, hoursToAdd, UserInfo.Status.TrialStartDate)
                    'Get the end date for the current user
                    TrialEndDate = DateAdd(DateInterval.Hour, UserInfo.Status.TrialDurationHours, registrationDate)
                    'Get the time left in the trial for the current user
                    Dim timeLeft As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)

                    'Check if trial has ended
                    If timeLeft.TotalMinutes < 1 AndAlso UserInfo.ownedprojectscount > 0 Then
                        ' An expired trial with owned projects goes to the nag screen; the login
                        ' finishes only if its Free button is clicked.
                        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
                        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
                        HomeWindow2.Instance.NagScreenControl1.TimeRemaining = timeLeft
                        HomeWindow2.Instance.ChildWindow_NagScreen.Show()
                        'Continue with Login
                    ElseIf timeLeft.TotalMinutes < 1 Then
                        Try
                            CrashReporter.SetUserID(CStr(UserInfo.id))
                        Catch ex As Exception

                        End Try

                        Dim client As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
                        client.UpdateUserLastLoginDate(UserInfo.id)
                        client.Close()

                        If cbxRememberMe.IsChecked Then
                            My.Settings.UserName = txtUserName.Text
                        Else
                            My.Settings.UserName = String.Empty
                        End If

                        My.Settings.Save()
                        PushLoggedInUser(True)
                        RaiseEvent UserValidated()
                    End If

                    ' A trial with time left still shows the nag screen, with the remaining time,
                    ' before login can finish.
                    If timeLeft.TotalMinutes > 1 Then
                        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
                        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
                        HomeWindow2.Instance.NagScreenControl1.TimeRemaining = timeLeft
                        HomeWindow2.Instance.ChildWindow_NagScreen.Show()
                    Else

                        ' Marks the trial as ended on the cached user data for later code.
                        UserInfo.Status.HasTrialEnded = 1

                    End If
                Else
                    ' Setting the crash reporter's user id is best effort; a failure is ignored so
                    ' the login still goes ahead.
                    Try
                        CrashReporter.SetUserID(CStr(UserInfo.id))
                    Catch ex As Exception

                    End Try

                    Dim client As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
                    ' Records the login time on the server before the local state changes.
                    client.UpdateUserLastLoginDate(UserInfo.id)
                    client.Close()

                    ' Keeps the user name only when Remember Me is checked, otherwise clears it,
                    ' so the next load either fills it in or starts empty.
                    If cbxRememberMe.IsChecked Then
                        My.Settings.UserName = txtUserName.Text
                    Else
                        My.Settings.UserName = String.Empty
                    End If

                    My.Settings.Save()
                    PushLoggedInUser(True)
                    ' Raised last, after the settings are saved and the logged-in state is pushed.
                    RaiseEvent UserValidated()

                End If

                '******************************************************************************************************08/19/2015
            End If

        End If

    End Sub

    Private Sub NagScreenControl_BtnFreeClicked()

        ' Both handlers are removed, so a later login does not add a second subscription and fire
        ' twice.
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        Try
            CrashReporter.SetUserID(CStr(UserInfo.id))
        Catch ex As Exception

        End Try

        Dim client As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        client.UpdateUserLastLoginDate(UserInfo.id)
        client.Close()

        If cbxRememberMe.IsChecked Then
            My.Settings.UserName = txtUserName.Text
        Else
            My.Settings.UserName = String.Empty
        End If

        My.Settings.Save()
        PushLoggedInUser(True)
        RaiseEvent UserValidated()

    End Sub

    ''' <summary>
    ''' The Pay choice does not log in: it opens the vendor page, ignoring any launch failure, and
    ''' then closes the whole application.
    ''' </summary>
    Private Sub NagScreenControl_BtnPayClicked()

        Try
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo("http://www.vendor-site.example")
            Process.Start(startInfo)
        Catch ex As Exception

        End Try

        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        Windows.Application.Current.Shutdown()

    End Sub

    ''' <summary>
    ''' The logged-in-users request is made once per control instance, before the user can log in.
    ''' </summary>
    Private Sub UserLoginControl_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        If Not hasCalled_RequestLoggedInUsers Then

            hasCalled_RequestLoggedInUsers = True

            RequestLoggedInUsers()

        End If

        ' A remembered name fills the box, keeps Remember Me checked so it is saved again, and
        ' moves focus to the password.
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

    Private Sub txtForgotPass_MouseUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles txtForgotPass.MouseUp

        Try
            ' Opens the configured password-reset address with the shell's default handler;
            ' failures are ignored.
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo(My.Settings.ForgotUserPasswordUrl)
            Process.Start(startInfo)
        Catch ex As Exception

        End Try

    End Sub

End Class
