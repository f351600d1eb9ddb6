' The application: App.xaml opens HomeWindow2 and holds the shared resources; XAML binds to the display settings through Application.Current; an unhandled exception goes to crash reporting (001) and auto-saves an unsaved project for recovery.
Class App

    Public Sub New()
        ' Set up in the constructor, before OnStartup and any window, so exceptions during startup
        ' are caught too; reports go out without asking the user.
        crashreporting.CrashReporter.Initialize(New crashreporting.WebReportDestination(My.Settings.CrashReporterWebReportDestination, "YOUR_CRASH_REPORTER_KEY"), crashreporting.ReportingPolicy.SendAutomatically)
        AddHandler crashreporting.CrashReporter.UnhandledException, AddressOf CrashReporter_UnhandledException
    End Sub

    Private Sub CrashReporter_UnhandledException(ByVal sender As Object, ByVal e As crashreporting.UnhandledExceptionEventArgs)
        Try
            ' Runs before the project check, so the logged-in record is pushed even when no
            ' project is open; every cleanup step has its own Try, so one failure does not skip
            ' the rest.
            GlobalFunctions.PushLoggedInUser(False)
        Catch ex As Exception
        End Try
        If IsNothing(GlobalFunctions.CurrentProjectData) Then Exit Sub
        Try
            GlobalFunctions.MessengerService.Dispose()
        Catch ex As Exception
        End Try
        Try
            GlobalFunctions.CurrentProjectData.UnlockEverything()
        Catch ex As Exception
        End Try
        Try
            ' A crash while a crash save is being restored clears the recovery settings, so the
            ' next start does not offer the same recovery again.
            If GlobalFunctions.IsRestoringFromCrash Then
                My.Settings.DidAppCrashOnLastUse = False
                My.Settings.CrashAutoSaveData = String.Empty
            ElseIf GlobalFunctions.CurrentProjectData.IsProjectSaved Then
                Exit Sub
            Else
                ' Slashes and colons are not allowed in Windows file names, so they are replaced.
                Dim saveName As String = "CrashAutoSave_" & Now.ToString.Replace("/", "-").Replace(":", ".") & ".xml"
                My.Settings.DidAppCrashOnLastUse = True
                My.Settings.CrashAutoSaveDate = Now
                ' The recovery record is one ';'-joined string: user info id, UserID, PID, project
                ' name and the save file's name, in that order.
                My.Settings.CrashAutoSaveData = GlobalFunctions.UserInfo.id & ";" & GlobalFunctions.UserID & ";" & GlobalFunctions.PID & ";" & GlobalFunctions.SelectedProjectName & ";" & saveName
                GlobalFunctions.CurrentProjectData.ProjectToXmlDoc.Save(GlobalFunctions.AppDirectory & "\" & saveName)
            End If
            ' Reached after both the clear and the auto-save branches; a saved project leaves
            ' through Exit Sub and changes no settings.
            My.Settings.Save()
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        ' Stored before the base call, so handlers that run during startup already see the
        ' arguments.
        GlobalFunctions.CommandLineArgs = e.Args
        MyBase.OnStartup(e)
    End Sub

    Public ReadOnly Property BindableDisplaySettings() As DisplaySettings
        Get
            Return GlobalFunctions.GlobalDisplaySettings
        End Get
    End Property

    Public ReadOnly Property BindableBrowsers() As ObjectModel.ObservableCollection(Of Browser)
        Get
            ' The property raises no change notice, so bindings follow changes to the items of
            ' this collection but not the replacement of GlobalFunctions.browsers with a new one.
            Return GlobalFunctions.browsers
        End Get
    End Property

End Class
