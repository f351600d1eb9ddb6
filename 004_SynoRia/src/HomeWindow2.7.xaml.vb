' Handles push notifications from a shared project service and updates this window's campus,
' building and floor toolbox to match what other users do. Each message is a type tag followed by
' JSON; ProcessMessage picks a branch by the tag and drops messages for other projects, with most
' branches also skipping the current user's own events. Lock changes refresh the lock state on the
' matching toolbox item and show an info line. Added and deleted items change the toolbox, and id
' and floor-number messages keep the allowed-id lists in step. After each message, ProcessMessage
' takes the next one from GlobalFunctions.PushMessagesQueue until the queue is empty, and a
' separate trial timer shows a nag screen.
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports CrashReporterDotNET
Imports System.Windows.Interop
Imports AvalonDock

Imports Ionic.Zip
Imports System.ServiceModel

Partial Public Class HomeWindow2
    Inherits System.Windows.Window


#Region "Push Notification - ws_dualHttpBinding"


    ''' <summary>
    ''' Works through one message and then the queue, so a caller can check IsProcessingMessage to
    ''' see whether a run is still going. The ElseIf chain tests tags with Contains in a fixed order
    ''' and only the first match runs. Each branch strips its tag with Replace and deserializes the
    ''' remaining text as JSON into the matching type.
    ''' </summary>
    Public Sub ProcessMessage(ByVal message As String)

        ' Set at the start and cleared only at the end, when the queue is found empty, so it stays
        ' True while queued messages are handed on.
        IsProcessingMessage = True

        ' KeepAlive needs no work here, but it still falls through to the queue check at the end.
        If message = "KeepAlive" Then
            'will call proxy method so no need to do anything
            'at this point.
        ElseIf message.Contains("PushLockStatus") = True Then
            ' Replace removes every copy of the tag, not just the prefix, so a name in the payload
            ' that holds the same word loses it too.
            message = message.Replace("PushLockStatus", "")
            Try
                ' When building and floor monitoring is off, the message is dropped but still
                ' counts as handled for the queue.
                If GlobalFunctions.DoMonitorBuildingFloorChanges = True Then
                    Dim Item As PushLockStatus = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of PushLockStatus)(message), PushLockStatus)
                    If Item.PID = GlobalFunctions.PID Then 'only show info and update locks views if a transaction for the current project state
                        'If the user is disconnected locked status is update to the database by the 
                        'web service so here we need to get the last locked by user info and 
                        'not the logged in user info.

                        Dim LockedByUserId As Integer = Item.LockedById
                        Dim LockedByUserName As String = Item.LockedByName

                        If Item.IsLocked = False Then
                            ' The lookup returns the user id as text in element 0 and the name in
                            ' element 1; those come from the last lock holder, not from the push.
                            Dim UserInfo() As String = GetItemLastLockedByUserInfo(Item.LockType, Item.ItemID, Item.ParentItemID)
                            Try
                                ' If element 0 is not a number, the conversion fails and the empty
                                ' Catch keeps the id from the push, while the name is still
                                ' replaced.
                                LockedByUserId = CInt(UserInfo(0))
                            Catch ex As Exception
                            End Try
                            LockedByUserName = UserInfo(1)
                        End If

                        ' The info line appears only when the lock holder is known (id above 0)
                        ' and is someone else, so the user never gets a note about their own
                        ' locks.
                        If LockedByUserId > 0 AndAlso LockedByUserId <> GlobalFunctions.UserInfo.id Then

                            ' The campus map has a fixed display name; buildings and floors build
                            ' theirs from the toolbox.
                            Dim ItemName As String = "'Campus Map'"
                            If Item.LockType <> LockedItemType.CampusMap Then
                                ' This returns one element for a building, two for a floor (floor
                                ' name, then building name) and {"", ""} when nothing matches, so
                                ' the length check below guards the parent lookup.
                                Dim NameInfo() As String = GetLockedItemNameAndParentName(Item.LockType, Item.ItemID, Item.ParentItemID)
                                Dim Name As String = NameInfo(0)
                                Dim ParentName As String = ""
                                If NameInfo.Length > 1 = True Then
                                    ParentName = NameInfo(1)
                                End If
                                ' A type word is added only when the name lacks it, checked
                                ' without regard to case. For example, a floor named "Level 2" in
                                ' building "Main" shows as "floor 'Level 2' from 'Main'", while
                                ' "Floor 3" shows as "'Floor 3'".
                                If Item.LockType = LockedItemType.Building Then
                                    If Name.ToLower.Contains("building") = False Then
                                        Name = "building '" & Name & "'"
                                    Else
                                        Name = "'" & Name & "'"
                                    End If
                                ElseIf Item.LockType = LockedItemType.Floor Then
                                    If Name.ToLower.Contains("floor") = False Then
                                        Name = "floor '" & Name & "'"
                                    Else
                                        Name = "'" & Name & "'"
                                    End If
                                End If
                                ItemName = Name
                                If String.IsNullOrEmpty(ParentName) = False Then
                                    ItemName = ItemName & " from '" & ParentName & "'"
                                End If
                            End If
                            ' The wording depends on the pushed IsLocked flag, but the name shown
                            ' may come from the last-locked-by lookup above.
                            If Item.IsLocked = True Then
                                InfoBarControl1.ShowInfo(ItemName & " is locked for editing by " & LockedByUserName & ".")
                            Else
                                InfoBarControl1.ShowInfo(LockedByUserName & " has finished editing " & ItemName & ".")
                            End If

                        End If

                        ' Each case copies the push fields into a LockStatus and hands it to the
                        ' matching toolbox item; if no campus map is loaded or no item matches,
                        ' nothing is refreshed.
                        If Item.LockType = LockedItemType.CampusMap Then
                            If IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) = False Then
                                Dim lockstatus As New RENTETORWebService.LockStatus
                                lockstatus.IsLocked = Item.IsLocked
                                lockstatus.LockedById = Item.LockedById
                                lockstatus.LockedByName = Item.LockedByName
                                lockstatus.LockedAsOf = Item.LockedAsOf
                                lockstatus.LastUpdated = Item.LasUpdated
                                XPanderPanel1.Campus_ToolBox1.CampusMap.RefreshLockedStatus(lockstatus)
                            End If
                        ElseIf Item.LockType = LockedItemType.Building Then
                            ' Buildings are matched on BuildingId against the pushed item id, and
                            ' the loop stops at the first match.
                            For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                    Dim BuildingToolBoxItem As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                    If BuildingToolBoxItem.BuildingId = Item.ItemID Then
                                        Dim lockstatus As New RENTETORWebService.LockStatus
                                        lockstatus.IsLocked = Item.IsLocked
                                        lockstatus.LockedById = Item.LockedById
                                        lockstatus.LockedByName = Item.LockedByName
                                        lockstatus.LockedAsOf = Item.LockedAsOf
                                        lockstatus.LastUpdated = Item.LasUpdated
                                        BuildingToolBoxItem.RefreshLockedStatus(lockstatus)
                                        Exit For
                                    End If
                                End If
                            Next
                        ElseIf Item.LockType = LockedItemType.Floor Then
                            ' A floor is found in two steps: first its building by ParentItemID,
                            ' then the floor in that building's FloorsStackPanel by MapID.
                            Dim BuildingToolBoxItem As BuildingToolBoxItem = Nothing
                            For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                    Dim BTBI As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                    If BTBI.BuildingId = Item.ParentItemID Then
                                        BuildingToolBoxItem = BTBI
                                        Exit For
                                    End If
                                End If
                            Next
                            If IsNothing(BuildingToolBoxItem) = False Then
                                For Each TBItem In BuildingToolBoxItem.FloorsStackPanel.Children
                                    If TypeOf (TBItem) Is FloorToolBoxItem Then
                                        Dim FloorToolBoxItem As FloorToolBoxItem = CType(TBItem, FloorToolBoxItem)
                                        If FloorToolBoxItem.MapID = Item.ItemID Then
                                            Dim lockstatus As New RENTETORWebService.LockStatus
                                            lockstatus.IsLocked = Item.IsLocked
                                            lockstatus.LockedById = Item.LockedById
                                            lockstatus.LockedByName = Item.LockedByName
                                            lockstatus.LockedAsOf = Item.LockedAsOf
                                            lockstatus.LastUpdated = Item.LasUpdated
                                            FloorToolBoxItem.RefreshLockedStatus(lockstatus)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        'Show the buildings list if the toolbox is expanded and the
                        'item's lock status was changed by another user.
                        If LockedByUserId <> GlobalFunctions.UserInfo.id Then
                            ' The buildings section is opened only when the toolbox itself is
                            ' already expanded; a collapsed toolbox is not forced open.
                            If XPanderPanel1.ExpanderToolbox.IsExpanded = True Then
                                XPanderPanel1.ExpanderBuildings.IsExpanded = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors in this branch are shown in a message box and not rethrown, so the queue
                ' step at the end still runs.
                MsgBox(ex.ToString, , "HomeWindow2.MessengerService_MessageAdded()")
            End Try
        ElseIf message.Contains("AddedItem") = True Then
            message = message.Replace("AddedItem", "")
            Try
                If GlobalFunctions.DoMonitorBuildingFloorChanges = True Then
                    Dim Item As AddedItem = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of AddedItem)(message), AddedItem)
                    ' Items added by the current user are skipped, since this client already shows
                    ' them.
                    If Item.UserId <> GlobalFunctions.UserInfo.id Then
                        If Item.PID = GlobalFunctions.PID Then
                            If Item.ItemType = LockedItemType.CampusMap Then
                                ' The campus toolbox creates the new entry first, then the project
                                ' data fills it and records who added it.
                                Dim toolboxitem As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.AddCampusMap
                                GlobalFunctions.CurrentProjectData.LoadAddedCampus(toolboxitem, Item.UserName)

                            ElseIf Item.ItemType = LockedItemType.Building Then
                                ' The building entry is created first and its id is set before
                                ' LoadAddedBuilding, which relies on BuildingId to find the data.
                                Dim toolboxitem As BuildingToolBoxItem = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AddBuilding(True)
                                toolboxitem.BuildingId = CStr(Item.ItemID)
                                GlobalFunctions.CurrentProjectData.LoadAddedBuilding(toolboxitem, Item.UserName)
                                ' Marked saved and not new because it already exists on the
                                ' server, having been made by another user.
                                toolboxitem.IsBuildingSaved = True
                                toolboxitem.IsNew = False
                                ' Clears the first frozen id in the list, then marks the new
                                ' building's id as used, so this client will not offer that id for
                                ' a new building.
                                Dim IdInfoFrozen = (From ii In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds Where ii.frozen = True).ElementAtOrDefault(0)
                                IdInfoFrozen.frozen = False
                                Dim IdInfoUsed = (From ii In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds Where ii.id = CInt(toolboxitem.BuildingId) AndAlso ii.used = False).ElementAtOrDefault(0)
                                IdInfoUsed.used = True

                            ElseIf Item.ItemType = LockedItemType.Floor Then
                                'find appropriate building to add floor to
                                Dim buildingtoolboxitem As BuildingToolBoxItem = Nothing
                                ' A floor can be added only under its parent building; if that
                                ' building is not in the toolbox, the message is ignored.
                                For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                    If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                        Dim BTBI As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                        If BTBI.BuildingId = Item.ParentID Then
                                            buildingtoolboxitem = BTBI
                                            Exit For
                                        End If
                                    End If
                                Next
                                If IsNothing(buildingtoolboxitem) = False Then
                                    ' The floor entry gets the pushed MapID before LoadAddedFloor
                                    ' fills it with the other user's data.
                                    Dim floortoolboxitem As FloorToolBoxItem = buildingtoolboxitem.AddFloor(False)
                                    floortoolboxitem.MapID = Item.ItemID
                                    GlobalFunctions.CurrentProjectData.LoadAddedFloor(floortoolboxitem, Item.UserName)
                                    ' Same bookkeeping as for buildings, but on the parent
                                    ' building's own AllowedFloorIds list.
                                    Dim IdInfoFrozen = (From ii In buildingtoolboxitem.AllowedFloorIds Where ii.frozen = True).ElementAtOrDefault(0)
                                    IdInfoFrozen.frozen = False
                                    Dim IdInfoUsed = (From ii In buildingtoolboxitem.AllowedFloorIds Where ii.id = CInt(floortoolboxitem.MapID) AndAlso ii.used = False).ElementAtOrDefault(0)
                                    IdInfoUsed.used = True
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , "HomeWindow2.MessengerService_MessageAdded()")
            End Try
        ElseIf message.Contains("UsedId") = True Then
            message = message.Replace("UsedId", "")
            ' UsedId carries no user check, so frozen flags from every client, including this one,
            ' are applied.
            Dim Item As UsedId = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of UsedId)(message), UsedId)
            If Item.PID = GlobalFunctions.PID Then
                If Item.ItemType = LockedItemType.Building Then
                    ' Sets the frozen flag on the matching allowed id to the pushed value; an id
                    ' not in the list is ignored.
                    Dim IdInfoFrozen = (From ii In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds Where ii.id = Item.ItemID).ElementAtOrDefault(0)
                    If Not IsNothing(IdInfoFrozen) Then IdInfoFrozen.frozen = Item.IsFrozen
                ElseIf Item.ItemType = LockedItemType.Floor Then
                    'find appropriate building to check the floor id
                    Dim buildingtoolboxitem As BuildingToolBoxItem = Nothing
                    For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                        If TypeOf (TBItem) Is BuildingToolBoxItem Then
                            Dim BTBI As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                            If BTBI.BuildingId = Item.ParentID Then
                                buildingtoolboxitem = BTBI
                                Exit For
                            End If
                        End If
                    Next
                    If IsNothing(buildingtoolboxitem) = False Then
                        ' Floor ids are kept per building, so the parent building must be found
                        ' before the id can be looked up.
                        Dim IdInfoFrozen = (From ii In buildingtoolboxitem.AllowedFloorIds Where ii.id = Item.ItemID).ElementAtOrDefault(0)
                        If Not IsNothing(IdInfoFrozen) Then IdInfoFrozen.frozen = Item.IsFrozen
                    End If
                End If
            End If
        ElseIf message.Contains("FrozenIdListRequest") = True Then
            message = message.Replace("FrozenIdListRequest", "")
            ' Sent when another client asks which ids are frozen; this client answers by
            ' publishing each id it holds frozen.
            Dim Item As FrozenIdListRequest = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of FrozenIdListRequest)(message), FrozenIdListRequest)
            If Item.PID = GlobalFunctions.PID Then
                ' A request from the current user is ignored, so a client does not answer itself.
                If Item.UID <> GlobalFunctions.UserInfo.id Then
                    If Item.ItemType = LockedItemType.Building Then
                        For Each FrozenIdInfo In (From ii In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds Where ii.frozen = True)
                            ' Buildings have no parent, so -1 is passed as the parent id; the
                            ' final True republishes each id as frozen.
                            GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, FrozenIdInfo.id, True)
                        Next

                    ElseIf Item.ItemType = LockedItemType.Floor Then
                        For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                Dim BuildingToolBoxItem As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                For Each FrozenIdInfo In (From ii In BuildingToolBoxItem.AllowedFloorIds Where ii.frozen = True)
                                    ' Every building is scanned, and each frozen floor id is
                                    ' published with that building's id as its parent.
                                    GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, CInt(BuildingToolBoxItem.BuildingId), FrozenIdInfo.id, True)
                                Next
                            End If
                        Next
                    End If
                End If
            End If

        ElseIf message.Contains("UsedFloorNumber") = True Then
            message = message.Replace("UsedFloorNumber", "")
            ' Floor numbers are tracked apart from floor ids, in each building's
            ' AllowedFloorNumbers list.
            Dim Item As UsedFloorNumber = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of UsedFloorNumber)(message), UsedFloorNumber)
            If Item.PID = GlobalFunctions.PID Then
                For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                    If TypeOf (TBItem) Is BuildingToolBoxItem Then
                        Dim BuildingToolBoxItem As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                        If BuildingToolBoxItem.BuildingId = Item.ParentID Then
                            ' Sets the frozen flag on the matching floor number in the parent
                            ' building; an unknown number changes nothing.
                            Dim FloorNumberInfoFrozen = (From ii In BuildingToolBoxItem.AllowedFloorNumbers Where ii.number = Item.FloorNumber).ElementAtOrDefault(0)
                            If Not IsNothing(FloorNumberInfoFrozen) Then FloorNumberInfoFrozen.frozen = Item.IsFrozen
                            Exit For
                        End If
                    End If
                Next
            End If

        ElseIf message.Contains("DeletedItem") = True Then
            message = message.Replace("DeletedItem", "")
            ' Deletions by the current user are skipped, since this client has already removed the
            ' item.
            Dim Item As DeletedItem = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of DeletedItem)(message), DeletedItem)
            If Item.PID = GlobalFunctions.PID Then
                If Item.UserId <> GlobalFunctions.UserInfo.id Then
                    If Item.ItemType = LockedItemType.CampusMap Then
                        ' The info line and busy indicator are shown before the item is removed,
                        ' using the name sent in the message.
                        ShowItemDeletedInfo(LockedItemType.CampusMap, Item.UserName, Item.ItemName)
                        XPanderPanel1.Campus_ToolBox1.DeleteCampusMap()

                    ElseIf Item.ItemType = LockedItemType.Building Then
                        ShowItemDeletedInfo(LockedItemType.Building, Item.UserName, Item.ItemName)
                        For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                Dim BuildingToolBoxItem As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                If BuildingToolBoxItem.BuildingId = Item.ItemID Then
                                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.DeleteBuilding(BuildingToolBoxItem)
                                    Exit For
                                End If
                            End If
                        Next

                    ElseIf Item.ItemType = LockedItemType.Floor Then
                        'find appropriate building to delete floor from
                        Dim buildingtoolboxitem As BuildingToolBoxItem = Nothing
                        For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf (TBItem) Is BuildingToolBoxItem Then
                                Dim BTBI As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                                If BTBI.BuildingId = Item.ParentID Then
                                    buildingtoolboxitem = BTBI
                                    Exit For
                                End If
                            End If
                        Next
                        If IsNothing(buildingtoolboxitem) = False Then
                            ' For a floor, the notice is shown only once the parent building is
                            ' found, because its name is used as the parent name.
                            ShowItemDeletedInfo(LockedItemType.Floor, Item.UserName, Item.ItemName, buildingtoolboxitem.BuildingName)
                            For Each TBItem In buildingtoolboxitem.FloorsStackPanel.Children
                                If TypeOf (TBItem) Is FloorToolBoxItem Then
                                    Dim FloorToolBoxItem As FloorToolBoxItem = CType(TBItem, FloorToolBoxItem)
                                    If FloorToolBoxItem.MapID = Item.ItemID Then
                                        buildingtoolboxitem.DeleteFloor(FloorToolBoxItem)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' Runs after every deletion by another user, including a floor whose building
                    ' was not found, so the busy indicator is hidden in every case.
                    HideLoadingBuildingBusyIndicator()
                End If
            End If

        ElseIf message.Contains("LoggedInUserIdRequest") Then
            ' Tested before the response tag below; this client answers by publishing its own
            ' logged-in state.
            GlobalFunctions.PushLoggedInUser(True)

        ElseIf message.Contains("LoggedInUserIdResponse") = True Then
            message = message.Replace("LoggedInUserIdResponse", "")
            Dim Item As GlobalFunctions.LoggedInUser = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(Of GlobalFunctions.LoggedInUser)(message), GlobalFunctions.LoggedInUser)
            ' With no user logged in here, every reported user is tracked; once logged in, the
            ' user's own id is never added to the list.
            If IsNothing(GlobalFunctions.UserInfo) Then
                If Item.IsLoggedIn = False Then
                    GlobalFunctions.LoggedInUsers.Remove(Item.UserID)
                Else
                    ' Checked before adding so each id appears only once; Remove on an id that is
                    ' not in the list changes nothing.
                    If GlobalFunctions.LoggedInUsers.Contains(Item.UserID) = False Then
                        GlobalFunctions.LoggedInUsers.Add(Item.UserID)
                    End If
                End If
            Else
                If Item.UserID <> GlobalFunctions.UserInfo.id Then
                    If Item.IsLoggedIn = False Then
                        GlobalFunctions.LoggedInUsers.Remove(Item.UserID)
                    Else
                        If GlobalFunctions.LoggedInUsers.Contains(Item.UserID) = False Then
                            GlobalFunctions.LoggedInUsers.Add(Item.UserID)
                        End If
                    End If
                End If
            End If
        End If

        ' An empty queue ends the run and clears the flag, so the next incoming message starts a
        ' new run.
        If GlobalFunctions.PushMessagesQueue.Count = 0 Then
            IsProcessingMessage = False
            Exit Sub
        End If

        ' The next message is taken in the order it was queued and handed to
        ' ThreadStartProcessMessage, with the flag still True.
        Dim qmessage As String = GlobalFunctions.PushMessagesQueue.Dequeue
        ThreadStartProcessMessage(qmessage)
    End Sub

    ''' <summary>
    ''' Gives display names for a locked building or floor by reading the toolbox entries, not the
    ''' project data. Callers handle the campus map themselves, and it falls through to {"", ""}.
    ''' </summary>
    Private Function GetLockedItemNameAndParentName(ByVal itemType As LockedItemType, ByVal itemId As Integer, ByVal parentId As Integer) As String()
        If itemType = LockedItemType.Building Then
            For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf (TBItem) Is BuildingToolBoxItem Then
                    Dim BuildingToolBoxItem As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                    If BuildingToolBoxItem.BuildingId = itemId Then
                        ' A building has no parent, so a one-element array is returned.
                        Return New String() {BuildingToolBoxItem.BuildingName}
                    End If
                End If
            Next
        ElseIf itemType = LockedItemType.Floor Then
            Dim BuildingToolBoxItem As BuildingToolBoxItem = Nothing
            For Each TBItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf (TBItem) Is BuildingToolBoxItem Then
                    Dim BTBI As BuildingToolBoxItem = CType(TBItem, BuildingToolBoxItem)
                    If BTBI.BuildingId = parentId Then
                        BuildingToolBoxItem = BTBI
                        Exit For
                    End If
                End If
            Next
            If IsNothing(BuildingToolBoxItem) = False Then
                For Each TBItem In BuildingToolBoxItem.FloorsStackPanel.Children
                    If TypeOf (TBItem) Is FloorToolBoxItem Then
                        Dim FloorToolBoxItem As FloorToolBoxItem = CType(TBItem, FloorToolBoxItem)
                        If FloorToolBoxItem.MapID = itemId Then
                            ' Element 0 is the floor name and element 1 is its building name.
                            Return New String() {FloorToolBoxItem.FloorName, BuildingToolBoxItem.BuildingName}
                        End If
                    End If
                Next
            End If
        End If
        ' Returned when no entry matches, so callers always get at least one element and an empty
        ' parent name.
        Return New String() {"", ""}
    End Function

    ''' <summary>
    ''' Formats the deleted item's name like the lock notice, shows who deleted it, and starts the
    ''' busy indicator, which the DeletedItem branch hides again after removing the entry.
    ''' </summary>
    Private Sub ShowItemDeletedInfo(ByVal itemType As LockedItemType, ByVal userName As String, ByVal itemName As String, Optional ByVal parentName As String = "")
        ' A campus map name is used as given; only buildings and floors get the type word and
        ' quotes.
        If itemType = LockedItemType.Building Then
            If itemName.ToLower.Contains("building") = False Then
                itemName = "building '" & itemName & "'"
            Else
                itemName = "'" & itemName & "'"
            End If
        ElseIf itemType = LockedItemType.Floor Then
            If itemName.ToLower.Contains("floor") = False Then
                itemName = "floor '" & itemName & "'"
            Else
                itemName = "'" & itemName & "'"
            End If
        End If
        Dim FullItemName As String = itemName
        ' For example, user "Ann" deleting floor "Level 2" of "Main" gives "Ann has deleted floor
        ' 'Level 2' from 'Main'."
        If String.IsNullOrEmpty(parentName) = False Then
            FullItemName = FullItemName & " from '" & parentName & "'"
        End If

        InfoBarControl1.ShowInfo(userName & " has deleted " & FullItemName & ".")
        ShowLoadingBuildingBusyIndicator("Deleting " & FullItemName & ".")
    End Sub

#End Region

    ''' <summary>
    ''' The handler is empty, and the attribute keeps the debugger from stepping into it.
    ''' </summary>
    <DebuggerStepThrough>
    Private Sub lblCurZoom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lblCurZoom.MouseUp
    End Sub

    Private Sub MyAboutBoxControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyAboutBoxControl.Loaded
        ' Gives the About box's OK button focus when the child window opens, so Enter or Space
        ' closes it.
        ChildWindow_AboutBox.FocusedElement = MyAboutBoxControl.btnOK
    End Sub

    Private Sub NagScreenControl1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles NagScreenControl1.Loaded
        ' The nag screen opens with the Free button focused.
        ChildWindow_NagScreen.FocusedElement = NagScreenControl1.btnFree
    End Sub

    ''' <summary>
    ''' Stops any countdown in progress first, so a new call restarts the wait from the new
    ''' interval.
    ''' </summary>
    Public Sub StartTrialTimer(ByRef Interval As TimeSpan)
        TrialStatusUpdateTimer.Stop()
        ' A zero interval leaves the timer stopped, so no nag screen is scheduled.
        If Interval.TotalSeconds = 0 Then Exit Sub
        TrialStatusUpdateTimer.Interval = Interval
        TrialStatusUpdateTimer.Start()
    End Sub

    Public Sub StopTrialTimer()
        ' The null check lets this run before the timer exists.
        If IsNothing(TrialStatusUpdateTimer) = False Then
            TrialStatusUpdateTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Fires once per start, because the timer is stopped straight away; a new nag needs another
    ''' StartTrialTimer call.
    ''' </summary>
    Private Sub TrialStatusUpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TrialStatusUpdateTimer.Tick
        TrialStatusUpdateTimer.Stop()
        ' Time left is the trial end minus now in ticks, so it is negative once the trial has
        ' ended.
        Dim Remaining As TimeSpan = TimeSpan.FromTicks(GlobalFunctions.TrialEndDate.Ticks - Now.Ticks)
        ' The nag buttons are wired to this window's handlers before the screen is shown, so the
        ' user's choice reaches the window.
        AddHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        AddHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked
        NagScreenControl1.TimeRemaining = Remaining
        ChildWindow_NagScreen.Show()
    End Sub

End Class
