' Holds the program's user and application settings as typed properties over one shared,
' synchronized settings object, reached through Default or My.Settings. Each property reads or
' writes the base class indexer under a string key that must match the property name. User-scoped
' values can be set and saved per user, while application-scoped ones are read-only here. In
' Windows Forms builds, the first read of Default attaches a shutdown handler that saves the
' settings if SaveMySettingsOnExit is on.
Option Strict On
Option Explicit On


Imports System.Configuration

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Created once when the type initializes. Synchronized wraps it so that indexer reads and
    ''' writes from several threads are serialized on this one instance.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Starts False and becomes True once AutoSaveSettings is attached to Shutdown, so the handler
    ''' is added at most once.
    ''' </summary>
    Private Shared addedHandler As Boolean

    ''' <summary>
    ''' Lock guarding the check-and-attach of the Shutdown handler in Default.
    ''' </summary>
    Private Shared addedHandlerLockObject As New Object

    ''' <summary>
    ''' Runs when the application shuts down. It writes the settings to disk only when
    ''' SaveMySettingsOnExit is True, so turning that flag off skips the save and drops unsaved
    ''' changes.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    ''' <summary>
    ''' The single shared settings object that every caller gets, including My.Settings.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
                   ' Double-checked lock: the outer test skips locking on every read after the
                   ' first, and the inner test stops two threads that both passed the outer test
                   ' from attaching the handler twice, which would save twice at shutdown.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' User-scoped, so the value is saved per user. It reads True until something sets it to False
    ''' and saves.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property CallUpgrade() As Boolean
        Get
            ' The indexer returns Object, so Option Strict requires this cast. A stored value of
            ' another type would throw InvalidCastException here.
            Return CType(Me("CallUpgrade"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("CallUpgrade") = value
        End Set
    End Property

    ''' <summary>
    ''' The text "Empty" is turned into Rect.Empty through the type's converter, so the value is an
    ''' empty rectangle until one is stored.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Empty")> _
    Public Property LastRectStruct() As Global.System.Windows.Rect
        Get
            Return CType(Me("LastRectStruct"), Global.System.Windows.Rect)
        End Get
        Set(ByVal value As Global.System.Windows.Rect)
            Me("LastRectStruct") = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the Normal member of WindowState.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property LastWindowState() As Global.System.Windows.WindowState
        Get
            Return CType(Me("LastWindowState"), Global.System.Windows.WindowState)
        End Get
        Set(ByVal value As Global.System.Windows.WindowState)
            Me("LastWindowState") = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to an empty string rather than Nothing.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property UserName() As String
        Get
            Return CType(Me("UserName"), String)
        End Get
        Set(ByVal value As String)
            Me("UserName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LastCartographerInitials() As String
        Get
            Return CType(Me("LastCartographerInitials"), String)
        End Get
        Set(ByVal value As String)
            Me("LastCartographerInitials") = value
        End Set
    End Property

    ''' <summary>
    ''' The Locked properties are stored as plain strings, each with an empty-string default.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LockedBuildings() As String
        Get
            Return CType(Me("LockedBuildings"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedBuildings") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LockedCampusMaps() As String
        Get
            Return CType(Me("LockedCampusMaps"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedCampusMaps") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LockedFloors() As String
        Get
            Return CType(Me("LockedFloors"), String)
        End Get
        Set(ByVal value As String)
            Me("LockedFloors") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads False until set to True and saved.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DidAppCrashOnLastUse() As Boolean
        Get
            Return CType(Me("DidAppCrashOnLastUse"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DidAppCrashOnLastUse") = value
        End Set
    End Property

    ''' <summary>
    ''' Application-scoped, so there is no setter and Save does not persist it. The value comes from
    ''' configuration or the default in this attribute.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://service.example/crashreporter/report.php")> _
    Public ReadOnly Property CrashReporterWebReportDestination() As String
        Get
            Return CType(Me("CrashReporterWebReportDestination"), String)
        End Get
    End Property

    ''' <summary>
    ''' User-scoped text with an empty-string default.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
    Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
    Global.System.Configuration.DefaultSettingValueAttribute("")> _
   Public Property CrashAutoSaveData() As String
        Get
            Return CType(Me("CrashAutoSaveData"), String)
        End Get
        Set(ByVal value As String)
            Me("CrashAutoSaveData") = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other user-scoped properties, it has no default value attribute.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
    Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
  Public Property CrashAutoSaveDate() As Date
        Get
            Return CType(Me("CrashAutoSaveDate"), Date)
        End Get
        Set(ByVal value As Date)
            Me("CrashAutoSaveDate") = value
        End Set
    End Property

    ''' <summary>
    ''' Application-scoped and read-only like CrashReporterWebReportDestination. Configuration can
    ''' override the default.
    ''' </summary>
    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
    Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
    Global.System.Configuration.DefaultSettingValueAttribute("http://www.service.example/users/reset_pass")> _
    Public ReadOnly Property ForgotUserPasswordUrl() As String
        Get
            Return CType(Me("ForgotUserPasswordUrl"), String)
        End Get
    End Property
End Class

Namespace My
''' <summary>
''' HideModuleName lets callers write My.Settings without naming this module.
''' </summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.TalroTia.MySettings
        Get
            ' Goes through Default, so reading My.Settings also attaches the auto-save handler on
            ' first use.
            Return Global.TalroTia.MySettings.Default
        End Get
    End Property
End Module
End Namespace
