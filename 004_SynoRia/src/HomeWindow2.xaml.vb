Imports Newtonsoft.Json
Imports System.ServiceModel
Imports System.IO.Ports
Imports System.Runtime.Serialization.Formatters.Binary
Imports SynoRia.Odyssey.TypeExtensions
Imports SynoRia.UIControls.Converters
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "DECLARATIONS"


    Public WithEvents MyProjectData As ProjectData

    Dim bitmapList As List(Of BitmapSource)


#Region "BackgroundWorker Variables"

    Private WithEvents bwLoadMultiFloorEditor As BackgroundWorker

    Dim BeforeMaximizedBounds As Rect
    Private WithEvents bwStateChanged As BackgroundWorker

    Dim IgnoreKeyStrokes As Boolean

    Public Shared Property Instance As HomeWindow2

    Dim FloorNumbers As IEnumerable(Of FloorNumberInfo)

    Dim MyDownloadUpdateWindow As DownloadUpdateWindow

    Private WithEvents TrialStatusUpdateTimer As System.Windows.Threading.DispatcherTimer
    Private WithEvents UserInfoUpdateTimer As System.Windows.Threading.DispatcherTimer


#End Region


#Region "Altmessage Queue Declarations"


    Public AltMsgService As AltMessageService.Service1Client

    Private WithEvents AltMessengerServiceTimer As System.Windows.Threading.DispatcherTimer

    Private Has_UnlockAllLockedItems_BeenCalled As Boolean
    Private Last_UnlockAllLockedItems_UID As String
    Private Last_UnlockAllLockedItems_PID As String

#End Region

#Region "Quick ProjectWideFunctions Var Declarations"

    Dim sw As Stopwatch

#End Region

    Private hasScaledChildWindows As Boolean

    Private LastDir As String

    Private prevPID As Integer

    Private InvalidCharacters() As Char

#End Region

    Private IsProcessingMessage As Boolean

#Region "Controls"

    Friend WithEvents mnuDisplay As MenuItem
    Friend WithEvents mnuDisplayDefaults As MenuItem
    Friend WithEvents btnDisplayDefaults As Button
    Friend WithEvents LineOptionsMenuControl1 As LineOptionsMenuControl
    Friend WithEvents mnuManageUsers As MenuItem
    Friend WithEvents mnuDestManager As MenuItem
    Friend WithEvents mnuViewWeb As MenuItem
    Friend WithEvents mnuViewDesk As MenuItem
    Friend WithEvents mnuViewDesk2 As MenuItem
    Friend WithEvents mnuHelp As MenuItem
    Friend WithEvents mnuShowHelp As MenuItem
    Friend WithEvents mnuShowAbout As MenuItem
    Friend WithEvents lblCurZoom As TextBlock
    Friend WithEvents OutlookBar1 As Global.Odyssey.Controls.OutlookBar
    Friend WithEvents OutlookSection1 As Global.Odyssey.Controls.OutlookSection
    Friend WithEvents rectDisableToolBox As System.Windows.Shapes.Rectangle
    Friend WithEvents StatusBar1 As System.Windows.Controls.Primitives.StatusBar
    Friend WithEvents txtActiveToolName As TextBlock
    Friend WithEvents lblNoFloorSelected As TextBlock
    Friend WithEvents InfoBarControl1 As InfoBarControl
    Friend WithEvents ChildWindow_NewFloor As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents nupFloorNum As Xceed.Wpf.Toolkit.IntegerUpDown
    Friend WithEvents ErrorMsgFloorNum As ContentControlDerivedControl
    Friend WithEvents txtFloorName As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents imgPreview As Image
    Friend WithEvents btnBrowse As Button
    Friend WithEvents ChildWindow_SelectClient As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents ChildWindow_SelectProject As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents ChildWindow_AboutBox As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents MyAboutBoxControl As AboutBoxControl
    Friend WithEvents ChildWindow_SplashScreen As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents ChildWindow_PoiManager As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents ChildWindow_NewCampusMap As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents btnCampusOK As Button
    Friend WithEvents btnCampusCancel As Button
    Friend WithEvents imgCampusPreview As Image
    Friend WithEvents btnCampusBrowse As Button
    Friend WithEvents ChildWindow_NagScreen As Xceed.Wpf.Toolkit.ChildWindow
    Friend WithEvents btnNewNameOK As Button
    Friend WithEvents btnNewNameCancel As Button
    Friend WithEvents NodeInfoPopUpControl1 As NodeInfoPopUpControl
    Friend WithEvents gridImgSzWrnMsgBody As Grid
    Friend WithEvents dpImgSzWrn As DockPanel
    Friend WithEvents btnImgWarnOk As Button
    Friend WithEvents txtImgSzWrnMsg As TextBlock

#End Region

#Region "Altmessage Queue"

    ''' <summary>
    ''' Polling fallback: each tick runs one round of service queries, and the timer is restarted
    ''' only while the messenger service is reported as not working.
    ''' </summary>
    Private Sub AltMessengerServiceTimer_Tick(sender As Object, e As EventArgs) Handles AltMessengerServiceTimer.Tick
        ' Stopping first means ticks cannot pile up while the synchronous service calls run, and a
        ' restart begins a full new interval after the round ends.
        AltMessengerServiceTimer.Stop()
        ' Once the messenger service reports it is working, the timer stays stopped and polling
        ' ends until Start is called again.
        If Not GlobalFunctions.IsMessengerServiceWorking Then
            CallAllRecurringAltMsgSubs()
            AltMessengerServiceTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs the first round at once instead of waiting one interval, then starts the timer whether
    ''' or not that round succeeded.
    ''' </summary>
    Public Sub DoInitialAltMessengerServiceRequest()
        CallAllRecurringAltMsgSubs()
        AltMessengerServiceTimer.Start()
    End Sub

    ''' <summary>
    ''' One round of queries, in a fixed order. The login status goes out first, and the lock and
    ''' freeze times are updated only after the latest locks and frozen ids have been fetched.
    ''' </summary>
    Private Sub CallAllRecurringAltMsgSubs()
        ' One Try covers every call, so an exception in any call skips all later calls in this
        ' round and is swallowed without a report.
        Try
            UpdateUserLoginStatus()
            GetLoggedInUsers()
            GetLockedItems()
            GetFrozenIds()
            GetUsedFloorNumbers()
            GetAddedItems()
            GetDeletedItems()
            ' The per-item time updates need a loaded project; without one, only the global lists
            ' are refreshed.
            If Not IsNothing(MyProjectData) AndAlso MyProjectData.IsProjectLoaded Then
                MyProjectData.UpdateLockedTimeForAllLockedItems()
                MyProjectData.UpdateFreezeTimeForAllFrozenIds()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UpdateUserLoginStatus()
        ' Only a logged-in user with a positive id is reported; with no user, nothing is sent.
        If Not IsNothing(GlobalFunctions.UserInfo) AndAlso GlobalFunctions.UserInfo.id > 0 Then
            Try
                ' The project id is sent as an empty string when PID is zero or negative. IIf
                ' evaluates both branches and returns Object, hence the outer CStr.
                AltMsgService.UpdateLoggedInUserRecord(CStr(GlobalFunctions.UserInfo.id), CStr(True), CStr(IIf(GlobalFunctions.PID > 0, GlobalFunctions.PID, "")))
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub GetLoggedInUsers()
        ' The list is only cleared after this call returns, so a service failure leaves the
        ' previous list untouched.
        Dim loggedInUserIds As Integer() = AltMsgService.GetLoggedInUsers()
        ' If the service returns Nothing, AddRange throws after the Clear, and the list is left
        ' empty.
        GlobalFunctions.LoggedInUsers.Clear()
        GlobalFunctions.LoggedInUsers.AddRange(loggedInUserIds)
    End Sub

#End Region

End Class
