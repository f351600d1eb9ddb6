' The program's settings (My.Settings): user choices, window placement, locks, crash auto-save data, the crash-report address and the password-reset page.
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized marks this single shared instance so that reads and writes through its indexer
    ''' are locked. Default and My.Settings both return it, so every caller sees the same values.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property UserName() As String
        Get
            ' The indexer key must match the property name exactly. The empty default attribute
            ' makes an unset value "" rather than Nothing.
            Return CType(Me("UserName"), String)
        End Get
        Set(ByVal value As String)
            ' User-scoped values can be written at run time and are kept per user once the
            ' settings are saved.
            Me("UserName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property LockedBuildings() As String
        Get
            ' The value is held as one string. This class stores the text as given and checks
            ' nothing about it.
            Return CType(Me("LockedBuildings"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedBuildings") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property LockedFloors() As String
        Get
            Return CType(Me("LockedFloors"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedFloors") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property LockedCampusMaps() As String
        Get
            Return CType(Me("LockedCampusMaps"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedCampusMaps") = value
        End Set
    End Property

    ''' <summary>
    ''' Rect's converter parses the default text "0,0,0,0" as X, Y, Width and Height, giving a
    ''' zero-size rectangle at the origin.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")>
    Public Property LastRectStruct() As Global.System.Windows.Rect
        Get
            Return CType(Me("LastRectStruct"), Global.System.Windows.Rect)
        End Get
        Set(ByVal value As Global.System.Windows.Rect)
            Me("LastRectStruct") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Normal")>
    Public Property LastWindowState() As Global.System.Windows.WindowState
        Get
            ' The default text "Normal" is converted to WindowState.Normal.
            Return CType(Me("LastWindowState"), Global.System.Windows.WindowState)
        End Get
        Set(ByVal value As Global.System.Windows.WindowState)
            Me("LastWindowState") = value
        End Set
    End Property

    ''' <summary>
    ''' The default text "True" converts to True, so the value stays True until it is set to False.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property ShowImgWarn() As Boolean
        Get
            ' The text-to-Boolean conversion happens when the settings load; the CType here only
            ' unboxes the stored value.
            Return CType(Me("ShowImgWarn"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowImgWarn") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property DidAppCrashOnLastUse() As Boolean
        Get
            Return CType(Me("DidAppCrashOnLastUse"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DidAppCrashOnLastUse") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property CrashAutoSaveData() As String
        Get
            Return CType(Me("CrashAutoSaveData"), String)
        End Get
        Set(ByVal value As String)
            Me("CrashAutoSaveData") = value
        End Set
    End Property

    ''' <summary>
    ''' This setting has no default text, so until it is first set, the getter yields Date's default
    ''' value, 1/1/0001 00:00.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute()>
    Public Property CrashAutoSaveDate() As Date
        Get
            Return CType(Me("CrashAutoSaveDate"), Date)
        End Get
        Set(ByVal value As Date)
            Me("CrashAutoSaveDate") = value
        End Set
    End Property

    ''' <summary>
    ''' This setting is application-scoped and read-only. Its value comes from the application
    ''' configuration file, or else from the attribute's default. Saving user settings never changes
    ''' it.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://service.example/crashreporter/report.php")>
    Public ReadOnly Property CrashReporterWebReportDestination() As String
        Get
            Return CType(Me("CrashReporterWebReportDestination"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://www.service.example/users/reset_pass")>
    Public ReadOnly Property ForgotUserPasswordUrl() As String
        Get
            Return CType(Me("ForgotUserPasswordUrl"), String)
        End Get
    End Property
End Class

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.SynoRia.MySettings
            Get
                ' Returns the same instance as MySettings.Default, so My.Settings and Default can
                ' be used interchangeably.
                Return Global.SynoRia.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
