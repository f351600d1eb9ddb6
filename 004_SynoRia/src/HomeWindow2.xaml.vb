' Part of the main WPF window: it polls a remote messaging service on a dispatcher timer to keep
' shared state current. Each round sends this user's login status, then refreshes logged-in users,
' locked items, frozen ids, used floor numbers, and added and deleted items, and finally updates
' lock and freeze times in the loaded project. DoInitialAltMessengerServiceRequest starts the
' cycle. AltMsgService and AltMessengerServiceTimer must already be assigned before it is called.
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


#Region "Altmessage Queue"

    Private Sub AltMessengerServiceTimer_Tick(sender As Object, e As EventArgs) Handles AltMessengerServiceTimer.Tick
        ' The timer stops first so ticks cannot overlap while a round runs. It restarts only while
        ' IsMessengerServiceWorking is false, so polling ends once that flag becomes true.
        AltMessengerServiceTimer.Stop()
        If Not GlobalFunctions.IsMessengerServiceWorking Then
            CallAllRecurringAltMsgSubs()
            AltMessengerServiceTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs one round at once instead of waiting a full timer interval.
    ''' </summary>
    Public Sub DoInitialAltMessengerServiceRequest()
        CallAllRecurringAltMsgSubs()
        AltMessengerServiceTimer.Start()
    End Sub

    ''' <summary>
    ''' A failure in any call silently skips every later step of that round, including the time
    ''' updates.
    ''' </summary>
    Private Sub CallAllRecurringAltMsgSubs()
        Try
            UpdateUserLoginStatus()
            GetLoggedInUsers()
            GetLockedItems()
            GetFrozenIds()
            GetUsedFloorNumbers()
            GetAddedItems()
            GetDeletedItems()
            ' Lock and freeze times are refreshed only when a project is loaded.
            If Not IsNothing(MyProjectData) AndAlso MyProjectData.IsProjectLoaded Then
                MyProjectData.UpdateLockedTimeForAllLockedItems()
                MyProjectData.UpdateFreezeTimeForAllFrozenIds()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UpdateUserLoginStatus()
        If Not IsNothing(GlobalFunctions.UserInfo) AndAlso GlobalFunctions.UserInfo.id > 0 Then
            Try
                ' The PID is sent as an empty string when it is zero or negative.
                AltMsgService.UpdateLoggedInUserRecord(CStr(GlobalFunctions.UserInfo.id), CStr(True), CStr(IIf(GlobalFunctions.PID > 0, GlobalFunctions.PID, "")))
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The shared list is replaced rather than merged. A service error leaves it unchanged and
    ''' propagates to the caller.
    ''' </summary>
    Public Sub GetLoggedInUsers()
        Dim loggedInUserIds As Integer() = AltMsgService.GetLoggedInUsers()
        GlobalFunctions.LoggedInUsers.Clear()
        GlobalFunctions.LoggedInUsers.AddRange(loggedInUserIds)
    End Sub

#End Region

End Class
