' Runs a WPF application as a single instance: Main continues only for the first launch under a
' fixed name, upgrades user settings once, loads the App's resources and startup window, runs it,
' and then releases the single-instance state. A later launch reaches
' SignalExternalCommandLineArgs, which restores and activates the existing main window. The
' constructor installs a crash reporter whose handler unlocks project data and, for an unsaved
' project, writes an XML autosave and records how to find it in settings. The Bindable properties
' expose shared GlobalFunctions state through instance properties.
Imports System.Windows
Imports TalroTia.MicrosoftEx
Imports TalroTia.ExtensionMethods
Imports System.Reflection

Public Class App
Inherits Application
Implements MicrosoftEx.Shell.ISingleInstanceApp


    ''' <summary>
    ''' Name given to the single-instance check; launches passing the same string count as the same
    ''' application.
    ''' </summary>
    Private Const Unique As String = "TalroTia_Single_Instance_Sample"

    Public Sub New()
        ' Runs before InitializeComponent and Run, so crash reporting is already active while
        ' resources load and the first window opens.
        InitCrashReporter()
    End Sub

    <STAThread(), DebuggerStepThrough()> _
    Public Shared Sub Main()


        ' Enforce Single Instance
        If (MicrosoftEx.Shell.SingleInstance(Of App).InitializeAsFirstInstance(Unique)) Then

            ' VERY VERY IMPORTANT SINCE THIS IS STUPID
            Try
                ' CallUpgrade is a one-time flag: Upgrade copies settings from an earlier install,
                ' and the flag is then cleared in memory. Any failure is swallowed so that startup
                ' continues.
                If My.Settings.CallUpgrade Then
                    My.Settings.Upgrade()
                    My.Settings.CallUpgrade = False
                End If
            Catch ex As Exception

            End Try

            ' Create App object and run it
            Dim appInstance As New App()
            ' Must come before Run so that StartupUri and Resources are set when the application
            ' starts.
            appInstance.InitializeComponent()
            ' Run blocks until the application shuts down, so Cleanup runs only afterwards.
            appInstance.Run()

            ' Allow single instance code to perform cleanup operations
            MicrosoftEx.Shell.SingleInstance(Of App).Cleanup()

        End If

    End Sub


    Protected Overloads Overrides Sub OnStartup(ByVal e As StartupEventArgs)

        ' Only the first instance's arguments are kept; arguments from later launches arrive in
        ' SignalExternalCommandLineArgs, which ignores them.
        GlobalFunctions.CommandLineArgs = e.Args

        ' Call base method
        MyBase.OnStartup(e)
    End Sub


    Public Property BindableDisplaySettings() As DisplaySettings
        Get
            Return GlobalFunctions.GlobalDisplaySettings
        End Get
        Private Set(ByVal value As DisplaySettings)
            GlobalFunctions.GlobalDisplaySettings = value
        End Set
    End Property

    Public Property BindableToolSettings() As ToolSettings
        Get
            Return GlobalFunctions.GlobalToolSettings
        End Get
        Private Set(ByVal value As ToolSettings)
            GlobalFunctions.GlobalToolSettings = value
        End Set

    End Property

    Public Property BindableElevatorGroups() As ObjectModel.ObservableCollection(Of VerticalLiftEx)
        Get
            ' With no building selected, the getter returns Nothing and the setter discards the
            ' value.
            If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then Return Nothing

            Return GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of VerticalLiftEx))
            If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
                GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups = value
            End If
        End Set

    End Property

    Public Property BindableNodeArcContextMenusEnabled() As Boolean
        Get
            Return GlobalFunctions.NodeArcContextMenusEnabled
        End Get
        Private Set(ByVal value As Boolean)
            GlobalFunctions.NodeArcContextMenusEnabled = value
        End Set
    End Property

    Public Property BindableBrowsers() As ObjectModel.ObservableCollection(Of Browser)
        Get
            Return GlobalFunctions.browsers
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of Browser))
            GlobalFunctions.browsers = value
        End Set
    End Property

    Public Property BindableDepartmentsList() As ObjectModel.ObservableCollection(Of DepartmentGroup)
        Get
            ' Assumes CurrentProjectData is set; the same holds for BindableGroupsList.
            Return GlobalFunctions.CurrentProjectData.DepartmentsList
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of DepartmentGroup))
            GlobalFunctions.CurrentProjectData.DepartmentsList = value
        End Set
    End Property

    Public Property BindableGroupsList() As ObjectModel.ObservableCollection(Of DepartmentGroup)
        Get
            Return GlobalFunctions.CurrentProjectData.GroupsList
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of DepartmentGroup))
            GlobalFunctions.CurrentProjectData.GroupsList = value
        End Set
    End Property

    Public Property BindablePoiLists() As ObjectModel.ObservableCollection(Of PoiList)
        Get
            Return GlobalFunctions.PoiLists
        End Get
        Private Set(ByVal value As ObjectModel.ObservableCollection(Of PoiList))
        End Set
    End Property

    ''' <summary>
    ''' Called when another launch is detected, with that launch's arguments.
    ''' </summary>
    Public Function SignalExternalCommandLineArgs(ByVal args As System.Collections.Generic.IList(Of String)) As Boolean _
        Implements MicrosoftEx.Shell.ISingleInstanceApp.SignalExternalCommandLineArgs


        ' Bring window to foreground
        If Not IsNothing(Application.Current) AndAlso Not IsNothing(Application.Current.MainWindow) Then


            ' A minimized window is first restored to Normal so that activating it makes it
            ' visible.
            If Application.Current.MainWindow.WindowState = WindowState.Minimized Then
                Application.Current.MainWindow.WindowState = WindowState.Normal
            End If

            Application.Current.MainWindow.Activate()
            Application.Current.MainWindow.BringIntoView()

        End If


        ' Returns True in every case, whether or not a window was found.
        Return True
    End Function

    Private Sub InitCrashReporter()
        ' Make sure we haven't set the crash dialog to appear 
        ' while debugging on the visual studios machine
        If Not GlobalFunctions.AppDirectory = "abc C:\External HD BackUp\Client\WayFinding\WpfMapPlotter\WpfMapPlotter\WpfMapPlotter\bin\Debug" Then

            ' The destination comes from settings, and reports are sent automatically without
            ' asking the user.
            Dim webReportDestination As New crashreporting.WebReportDestination(My.Settings.CrashReporterWebReportDestination, "YOUR_CRASH_REPORTER_KEY")
            crashreporting.CrashReporter.Initialize(webReportDestination, crashreporting.ReportingPolicy.SendAutomatically)

            ' set the nrmap file name from the executing assembly's version - for de-obfuscating crashreports
            Dim nrmapFileName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
            nrmapFileName = nrmapFileName.Replace("{", "").Replace("}", "")
            nrmapFileName = "TalroTia_" & nrmapFileName & ".nrmap"
            crashreporting.CrashReporter.SetNrmapFileName(nrmapFileName)

            AddHandler crashreporting.CrashReporter.UnhandledException, AddressOf CrashReporter_UnhandledException

            ' remove all old nrmap files from the app directory
            Try
                ' CodeBase is a file URI, and GetDirectoryName leaves it as "file:\C:\…";
                ' stripping the prefix yields a plain directory path.
                Dim di As New IO.DirectoryInfo(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).Replace("file:\", ""))
                For Each fi As IO.FileInfo In di.GetFiles("*.nrmap")
                    ' The comparison ignores case and keeps only the current version's file; any
                    ' IO error ends the sweep silently.
                    If Not fi.Name.ToLower = nrmapFileName.ToLower Then
                        fi.Delete()
                    End If
                Next
            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub CrashReporter_UnhandledException(ByVal sender As Object, ByVal e As crashreporting.UnhandledExceptionEventArgs)

        Try
            ' Each recovery step has its own Try block, so a failure in one does not stop the
            ' steps after it.
            GlobalFunctions.PushLoggedInUser(False)
        Catch ex As Exception

        End Try

        ' When no project is loaded, nothing beyond the user push runs.
        If Not IsNothing(GlobalFunctions.CurrentProjectData) Then
            Try
                If Not IsNothing(GlobalFunctions.MessengerService) Then
                    GlobalFunctions.MessengerService.Dispose()
                End If
            Catch ex As Exception

            End Try

            Try
                GlobalFunctions.CurrentProjectData.UnlockEverything()
            Catch ex As Exception

            End Try

            ' We are recovering, so this needs to be false
            If GlobalFunctions.IsRestoringFromCrash Then
                ' A crash while restoring clears the stored crash record and skips a new autosave,
                ' so the next launch is not offered the same restore.
                My.Settings.DidAppCrashOnLastUse = False
                My.Settings.CrashAutoSaveDate = Nothing
                My.Settings.CrashAutoSaveData = String.Empty
                My.Settings.Save()
                Exit Sub
            End If

            ' Don't Auto Save if the project has already been saved
            If GlobalFunctions.CurrentProjectData.IsProjectSaved Then Exit Sub

            Try
                ' The time text is culture-formatted; slashes become dashes and colons become
                ' dots, so "10:15:30" turns into "10.15.30" in the file name.
                Dim saveName As String = "CrashAutoSave_" & Now.ToString.Replace("/", "-").Replace(":", ".") & ".xml"

                My.Settings.DidAppCrashOnLastUse = True
                My.Settings.CrashAutoSaveDate = Now
                ' A semicolon-separated record in the order user info id, user id, PID, project
                ' name, autosave file name.
                My.Settings.CrashAutoSaveData = GlobalFunctions.UserInfo.id & ";" & GlobalFunctions.UserID & ";" & GlobalFunctions.PID & ";" & GlobalFunctions.SelectedProjectName & ";" & saveName

                Dim savedDoc As Xml.XmlDocument = GlobalFunctions.CurrentProjectData.ProjectToXmlDoc
                savedDoc.Save(GlobalFunctions.AppDirectory & "\" & saveName)
                ' Settings are saved only after the XML file is written, so a failure in
                ' serialising or writing leaves the saved settings unchanged.
                My.Settings.Save()

            Catch ex As Exception

            End Try
        End If

    End Sub


    Public Sub InitializeComponent()

        ' Set up custom startup URI
        StartupUri = New System.Uri("Windows\HomeWindow2.xaml", UriKind.Relative)
        Resources = CType(LoadComponent(New System.Uri("App.xaml", UriKind.Relative)), ResourceDictionary)

    End Sub

End Class
