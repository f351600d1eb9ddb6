' Handles login completion and the main window's shared busy overlay, and funnels pushed messages
' into ProcessMessage. After a user is validated, a pending crash recovery is offered first; then
' an admin picks a client, while any other user must resolve a valid user ID before the project
' picker opens. Incoming messages are queued in GlobalFunctions.PushMessagesQueue and handed one
' at a time to a BackgroundWorker. Lock owner lookups read the lock status already held by the
' toolbox items rather than querying again.
Imports System.ComponentModel
Imports SynoRia.BuildingsAndFloors_ToolBox
Imports System.Web
Imports System.Data.SqlClient
Imports SynoRia.FloorPlanEditor
Imports System.Windows.Threading
Imports SynoRia.GlobalFunctions
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Ionic.Zip
Imports Xceed.Wpf.Toolkit

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

    Private Sub UserLoginControl1_UserValidated() Handles UserLoginControl1.UserValidated

        ' The crash flag is cleared and saved before recovery is offered, so the prompt is not
        ' raised again on the next launch even if recovery throws. Exceptions from the offer are
        ' swallowed so login can go on to selection.
        If My.Settings.DidAppCrashOnLastUse Then
            My.Settings.DidAppCrashOnLastUse = False
            My.Settings.Save()

            Try
                ' A True result means recovery took over, so client and project selection are
                ' skipped.
                If OfferToRecoverFromCrash() Then
                    Exit Sub
                End If
            Catch ex As Exception

            End Try

        End If

        Dim client_ctrl As SelectClientControl
        Dim project_ctrl As SelectProjectControl


        ' Admins pick a client first. Everyone else goes straight to project selection under their
        ' own user ID.
        If GlobalFunctions.UserInfo.UserType = RENTETORWebService.UserTypes.SynoRiaAdmin Then

            client_ctrl = New SelectClientControl
            AddHandler client_ctrl.ClientSelected, AddressOf SelectClientControl1_ClientSelected
            AddHandler client_ctrl.ClientListLoaded, AddressOf SelectClientControl1_ClientListLoaded
            ChildWindow_SelectClient.Content = client_ctrl

            ChildWindow_SelectClient.FocusedElement = client_ctrl.cboClient

            ChildWindow_SelectClient.Show()

        Else
            GetUserID()

            ' A user ID of zero or below means the client data could not be resolved, so the
            ' window closes instead of opening a project.
            If GlobalFunctions.UserID <= 0 Then
                MessageBox.Show("There is an error with your client data." & vbCrLf & vbCrLf _
                                  & "Try reinstalling this application or contact support for further information.",
                                  "Client Data Error",
                                  MessageBoxButtonEx.OK,
                                  MessageBoxImage.Error)
                Me.Close()
                Exit Sub
            End If

            'Pre-load point of interest names.

            GetPoiListNames(True)

            project_ctrl = New SelectProjectControl
            AddHandler project_ctrl.ProjectSelected, AddressOf SelectProjectControl1_ProjectSelected
            AddHandler project_ctrl.ProjectListLoaded, AddressOf SelectProjectControl1_ProjectListLoaded
            ChildWindow_SelectProject.Content = project_ctrl

            ChildWindow_SelectProject.FocusedElement = CType(ChildWindow_SelectProject.Content, SelectProjectControl).WrapPanel1

            ChildWindow_SelectProject.Show()

        End If

    End Sub

    ''' <summary>
    ''' The one busy indicator is shared by several operations, so only the label for the current
    ''' operation is left visible.
    ''' </summary>
    Public Sub ShowLoadingBuildingBusyIndicator(Optional txt As String = "Loading Building.")

        lblReloadingBuilding.Text = txt
        lblLoadingProject.Visibility = Windows.Visibility.Collapsed
        lblSavingProject.Visibility = Windows.Visibility.Collapsed
        lblLoadingElevatorEditor.Visibility = Windows.Visibility.Collapsed
        lblReloadingBuilding.Visibility = Windows.Visibility.Visible
        MyBusyIndicator.IsBusy = True

    End Sub

    Public Sub HideLoadingBuildingBusyIndicator()

        MyBusyIndicator.IsBusy = False
        lblLoadingProject.Visibility = Windows.Visibility.Collapsed
        ' Hiding the overlay leaves the saving label as the visible one for the next time the
        ' indicator is shown.
        lblSavingProject.Visibility = Windows.Visibility.Visible
        lblLoadingElevatorEditor.Visibility = Windows.Visibility.Collapsed
        lblReloadingBuilding.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub GlobalDisplaySettings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

    End Sub

    Private Sub MessengerService_MessageAdded(message As String, timestamp As Date)

        ' Until a project is loaded (PID below 1), only the logged-in user ID request and response
        ' messages are queued. All other messages are dropped.
        If GlobalFunctions.PID >= 1 OrElse message.Contains("LoggedInUserIdRequest") OrElse message.Contains("LoggedInUserIdResponse") Then

            GlobalFunctions.PushMessagesQueue.Enqueue(message)
            ' Dequeuing right after enqueuing means an idle window processes the message at once.
            ' While busy, messages wait in the queue.
            If Me.IsProcessingMessage = False Then
                Dim nextmsg As String = GlobalFunctions.PushMessagesQueue.Dequeue
                ThreadStartProcessMessage(nextmsg)
            End If

        End If

    End Sub

    Private Sub ThreadStartProcessMessage(msg As String)

        Dim bwProcMsg As New BackgroundWorker
        AddHandler bwProcMsg.DoWork, AddressOf bwProcMsg_DoWork
        AddHandler bwProcMsg.RunWorkerCompleted, AddressOf bwProcMsg_RunWorkerCompleted
        ' DoWork only passes the message through. BackgroundWorker raises RunWorkerCompleted
        ' through the synchronization context captured by RunWorkerAsync, so ProcessMessage runs
        ' there and not on the pool thread.
        bwProcMsg.RunWorkerAsync(msg)

    End Sub

    Private Sub bwProcMsg_DoWork(sender As Object, e As DoWorkEventArgs)

        e.Result = e.Argument

    End Sub

    Private Sub bwProcMsg_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        ProcessMessage(CType(e.Result, String))

    End Sub

    ''' <summary>
    ''' Returns {LockedById, LockedByName} for a building, floor or campus, or {"", ""} when no
    ''' matching item with a lock status is found. For a floor, parentId names the building. For
    ''' example, itemType Floor, itemId 12 and parentId 3 first finds building 3, then the floor
    ''' whose MapID is 12.
    ''' </summary>
    Private Function GetItemLastLockedByUserInfo(ByVal itemType As LockedItemType, ByVal itemId As Integer, ByVal parentId As Integer) As String()

        If itemType = LockedItemType.Building Then
            For Each item As Object In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf item Is BuildingToolBoxItem Then
                    Dim bldg_tbi As BuildingToolBoxItem = CType(item, BuildingToolBoxItem)
                    ' Buildings without a lock status are passed over, so a later item with the
                    ' same ID could still match.
                    If Not IsNothing(bldg_tbi.LockStatus) AndAlso bldg_tbi.BuildingId = itemId Then
                        Return {bldg_tbi.LockStatus.LockedById, bldg_tbi.LockStatus.LockedByName}
                    End If
                End If
            Next

        ElseIf itemType = LockedItemType.Floor Then

            Dim parent_bldg_tbi As BuildingToolBoxItem = Nothing

            For Each item As Object In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf item Is BuildingToolBoxItem Then
                    Dim bldg_tbi As BuildingToolBoxItem = CType(item, BuildingToolBoxItem)
                    ' The parent is matched on ID alone, whatever its lock status. The first match
                    ' ends the search.
                    If bldg_tbi.BuildingId = parentId Then
                        parent_bldg_tbi = bldg_tbi
                        Exit For
                    End If
                End If
            Next

            If Not IsNothing(parent_bldg_tbi) Then
                For Each item As Object In parent_bldg_tbi.FloorsStackPanel.Children
                    If TypeOf item Is FloorToolBoxItem Then
                        Dim flr_tbi As FloorToolBoxItem = CType(item, FloorToolBoxItem)
                        If Not IsNothing(flr_tbi.LockStatus) AndAlso flr_tbi.MapID = itemId Then
                            Return {flr_tbi.LockStatus.LockedById, flr_tbi.LockStatus.LockedByName}
                        End If
                    End If
                Next
            End If


        ElseIf itemType = LockedItemType.Campus Then

            ' The campus map may be unloaded or carry no lock status. Either case falls through to
            ' the empty result.
            If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) AndAlso Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus) Then
                Return {XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.LockedById, _
                        XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.LockedByName}
            End If
        End If

        Return {"", ""}

    End Function

End Class
