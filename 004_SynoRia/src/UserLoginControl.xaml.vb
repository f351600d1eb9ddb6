' Logs a user in from a WPF control by validating the typed credentials through a SOAP web service
' on a BackgroundWorker, then finishing on the UI thread. The result lands in the shared
' GlobalFunctions.UserInfo, which the completion handler checks for server failure, a rejected
' password, or an account already in use. Trial accounts may be shown a nag screen whose buttons
' either finish the login or shut the application down. Every successful path updates the
' last-login date, saves or clears the remembered user name, pushes the logged-in user, and then
' raises UserValidated.
Imports System.ComponentModel
Imports CrashReporter
Imports CrashReporter.DAL
Imports Newtonsoft.Json
Imports SynoRia.RENTETORWebService

Imports SynoRia.Classes
Imports SynoRia.GlobalFunctions

Public Class UserLoginControl
  ''' <summary>
  ''' Raised only after settings are saved and PushLoggedInUser has run, so listeners can rely on
  ''' UserInfo being set.
  ''' </summary>
  Public Event UserValidated()
  ''' <summary>
  ''' A new worker is created for each click, so its DoWork runs off the UI thread and
  ''' RunWorkerCompleted runs back on it.
  ''' </summary>
  WithEvents bw As BackgroundWorker
  ''' <summary>
  ''' Ensures RequestLoggedInUsers is called once per control instance, even if Loaded fires again.
  ''' </summary>
  Private hasCalled_RequestLoggedInUsers As Boolean = False
  Public Sub New()
    ' ok2crash
    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
  End Sub

  Private Sub btnLogin_Click(sender As Object, e As RoutedEventArgs) Handles btnLogin.Click
    ' Hides input while validating; each failure branch in RunWorkerCompleted restores these three
    ' visibilities.
    LoginPanel.Visibility = Visibility.Hidden
    txtForgotPass.Visibility = Visibility.Hidden
    AnimationPanel.Visibility = Visibility.Visible

    bw = New BackgroundWorker
    ' DoWork reads these by index: 0 is the user name and 1 is the password.
    bw.RunWorkerAsync(New Object() {txtUserName.Text, txtPass.Password})

  End Sub

  Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
    ' ok2crash
    Dim svc As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
    Try
      ' Nothing here means the credentials were rejected, which RunWorkerCompleted tells apart
      ' from an exception.
      GlobalFunctions.UserInfo = svc.ValidateUser(e.Argument(0), e.Argument(1))
      svc.Close()
    Catch
      ' Abort rather than Close on failure; the rethrow surfaces the exception as e.Error in
      ' RunWorkerCompleted.
      svc.Abort()
      Throw
    End Try

  End Sub

  Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
    ' ok2crash
    If e.Error IsNot Nothing Then
      ' Clears any earlier value so a failed attempt leaves no user set.
      GlobalFunctions.UserInfo = Nothing
      Xceed.Wpf.Toolkit.MessageBox.Show("The server could not be reached. Please try again.", "Login Failed", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
      LoginPanel.Visibility = Visibility.Visible
      txtForgotPass.Visibility = Visibility.Visible
      AnimationPanel.Visibility = Visibility.Hidden
      Return
    End If

    If IsNothing(GlobalFunctions.UserInfo) Then
      ' failed password
      Dim MsgBoxString = "The email address or password is incorrect. Please try again."
      Xceed.Wpf.Toolkit.MessageBox.Show(MsgBoxString, "Login Failed", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
      LoginPanel.Visibility = Visibility.Visible
      txtForgotPass.Visibility = Visibility.Visible
      AnimationPanel.Visibility = Visibility.Hidden
      Return
    End If

    ' the user is already logged in, do not allow another login
    If GlobalFunctions.LoggedInUsers.Contains(GlobalFunctions.UserInfo.id) Then
      Dim BreakSeparator As String = New String(vbCrLf, 2)
      Dim MsgBoxString = "Your account, " & GlobalFunctions.UserInfo.email & ", is already in use." & BreakSeparator _
        & "Please check whether you are logged in on another PC, and whether a colleague is using the same account."
      Xceed.Wpf.Toolkit.MessageBox.Show(MsgBoxString, "Account In Use", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
      GlobalFunctions.UserInfo = Nothing

      LoginPanel.Visibility = Visibility.Visible
      txtForgotPass.Visibility = Visibility.Visible
      AnimationPanel.Visibility = Visibility.Hidden
      Return
    End If

    ' A failure in the crash reporter is swallowed so it cannot stop the login.
    Try : crashreporting.CrashReporter.SetUserID(GlobalFunctions.UserInfo.id)
    Catch ex As Exception
    End Try

    Dim HoursOffset As Integer
    ' The trial branch runs only for a non-free user without a valid card who is on trial; any
    ' other combination finishes the login in the Else branch.
    If GlobalFunctions.UserInfo.Status.IsFreeUser = 0 AndAlso GlobalFunctions.UserInfo.Status.IsCcValid = 0 AndAlso GlobalFunctions.UserInfo.Status.IsTrial = 1 Then
      ' If user is NOT a free user and NOT have a valid credit card, and are on trial, handle trial period until above is false

      Dim utcZone = System.TimeZoneInfo.FindSystemTimeZoneById("eastern Standard Time")
      Dim utcOffset = utcZone.GetUtcOffset(Now)
      ' Only whole hours are kept, so a -5:00 offset gives HoursOffset = -5.
      HoursOffset = utcOffset.Hours

      Dim TrialStartDateAsLocalTime As Date = DateAdd(DateInterval.Hour, HoursOffset, GlobalFunctions.UserInfo.Status.TrialStartDate)
      ' For example, a TrialStartDate of 14:00 with an offset of -5 becomes 09:00, and 72 trial
      ' hours put the end three days later at 09:00.
      GlobalFunctions.TrialEndDate = DateAdd(DateInterval.Hour, GlobalFunctions.UserInfo.Status.TrialDurationHours, TrialStartDateAsLocalTime)
      ' Negative once the end date has passed.
      Dim TimeRemaining As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)
      If TimeRemaining.TotalMinutes < 1 Then
        ' Users who own projects are shown the nag screen; the others complete the login at once.
        If GlobalFunctions.UserInfo.ownedprojectscount > 0 Then
          ' give warning
          AddHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
          AddHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
          HomeWindow2.Instance.NagScreenControl1.TimeRemaining = TimeRemaining
          HomeWindow2.Instance.ChildWindow_NagScreen.Show()
        Else
          Dim svc As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
          svc.UpdateUserLastLoginDate(GlobalFunctions.UserInfo.id)
          svc.Close()

          If cbxRememberMe.IsChecked Then
            My.Settings.UserName = txtUserName.Text
          Else
            My.Settings.UserName = String.Empty
          End If
          My.Settings.Save()

          GlobalFunctions.PushLoggedInUser(True)
          RaiseEvent UserValidated()
        End If
      End If

      ' With more than a minute left, the nag screen decides whether the login continues;
      ' otherwise the trial is flagged as ended on UserInfo.
      If TimeRemaining.TotalMinutes > 1 Then
        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        AddHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        HomeWindow2.Instance.NagScreenControl1.TimeRemaining = TimeRemaining
        HomeWindow2.Instance.ChildWindow_NagScreen.Show()
      Else

        GlobalFunctions.UserInfo.Status.HasTrialEnded = 1
      End If
    Else
      ' Non-trial path: the same completion steps as NagScreenControl_BtnFreeClicked.
      Dim svc As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
      svc.UpdateUserLastLoginDate(GlobalFunctions.UserInfo.id)
      svc.Close()

      If cbxRememberMe.IsChecked Then
        My.Settings.UserName = txtUserName.Text
      Else
        My.Settings.UserName = String.Empty
      End If
      My.Settings.Save()

      GlobalFunctions.PushLoggedInUser(True)
      RaiseEvent UserValidated()
    End If

  End Sub

  Private Sub NagScreenControl_BtnFreeClicked()
    ' Detaches both handlers so that repeated logins do not stack duplicate subscriptions.
    RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
    RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

    Dim svc As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
    svc.UpdateUserLastLoginDate(GlobalFunctions.UserInfo.id)
    svc.Close()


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
  ''' Opens the product site, ignoring any launch failure, then detaches the handlers and exits the
  ''' application.
  ''' </summary>
  Private Sub NagScreenControl_BtnPayClicked()
    Try
      System.Diagnostics.Process.Start(New ProcessStartInfo("http://www.product-site.example"))
    Catch ex As Exception

    End Try
    RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
    RemoveHandler HomeWindow2.Instance.NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
    Application.Current.Shutdown()
  End Sub

  Private Sub UserLoginControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    If Not hasCalled_RequestLoggedInUsers Then
      hasCalled_RequestLoggedInUsers = True
      GlobalFunctions.RequestLoggedInUsers()
    End If

    ' A remembered user name is filled in with the checkbox ticked, and focus goes straight to the
    ' password.
    If Not String.IsNullOrEmpty(My.Settings.UserName) Then
      txtUserName.Text = My.Settings.UserName
      cbxRememberMe.IsChecked = True
      txtPass.Focus()
    Else
      txtUserName.Focus()
    End If

    If DesignerProperties.GetIsInDesignMode(Me) Then

    End If
  End Sub

  Private Sub txtForgotPass_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles txtForgotPass.MouseUp
    Try
      ' The URL comes from settings; any failure to start the browser is ignored.
      System.Diagnostics.Process.Start(New ProcessStartInfo(My.Settings.ForgotUserPasswordUrl))
    Catch ex As Exception

    End Try
  End Sub
End Class
