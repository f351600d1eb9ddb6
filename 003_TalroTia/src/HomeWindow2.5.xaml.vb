' Handles push messages for this window and runs its trial timer. ProcessMessage works out a
' message's kind from a marker substring and strips the marker. It deserializes the rest with
' Newtonsoft.Json and then updates the campus map, building and floor items in the toolbox panel:
' their lock status, additions, deletions, and the frozen flags on their allowed-id and
' floor-number lists. IsProcessingMessage stays True until PushMessagesQueue is found empty;
' otherwise the next queued message is dequeued and passed to ThreadStartProcessMessage.
' GetLockedItemNameAndParentName and ShowItemDeletedInfo build the quoted item names shown in the
' info bar. The trial timer is a single DispatcherTimer that stops on its first tick and shows the
' nag screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class HomeWindow2
    Inherits Window

#Region " Fields "

#End Region

#Region " Methods "

    ''' <summary>
    ''' The branches are tested in order with Contains, so a message holding two markers goes to the
    ''' first matching branch only. "KeepAlive" must match exactly and does nothing. Every branch
    ''' falls through to the queue step at the end, including an ignored message.
    ''' </summary>
    Public Sub ProcessMessage(ByVal message As String)
        IsProcessingMessage = True
        If message = "KeepAlive" Then

        ElseIf message.Contains("PushLockStatus") Then
            ' Replace removes every occurrence of the marker, not just the prefix, so
            ' "PushLockStatus{...}" becomes "{...}". The remaining text must be JSON for
            ' PushLockStatus.
            message = message.Replace("PushLockStatus", "")
            Try
                ' When DoMonitorBuildingFloorChanges is False the lock message is dropped, but the
                ' queue step still runs.
                If DoMonitorBuildingFloorChanges = True Then
                    Dim lockStatusChanged As PushLockStatus
                    lockStatusChanged = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PushLockStatus)(message)

                    ' Only changes for the project whose PID matches GlobalFunctions.PID are
                    ' applied.
                    If lockStatusChanged.PID = GlobalFunctions.PID Then
                        Dim lockedById As Integer = lockStatusChanged.LockedById
                        Dim lockedByName As String = lockStatusChanged.LockedByName

                        ' May need to retrieve user info of the user that locked the item based
                        '  on the status change instead of using the current info.
                        If lockStatusChanged.IsLocked = False Then
                            ' On unlock, the id and name for the info text come from the
                            ' last-locker lookup: element 0 is the id, element 1 is the name. The
                            ' values carried in the message are replaced.
                            Dim lockData As String() = GetItemLastLockedByUserInfo(lockStatusChanged.LockType, lockStatusChanged.ItemID, lockStatusChanged.ParentItemID)
                            Try
                                ' The string in element 0 is converted to Integer. If that
                                ' conversion throws, the catch keeps the id from the message. The
                                ' name on the next line is still taken from the lookup.
                                lockedById = lockData(0)
                            Catch ex As Exception
                                Dim s = ""
                            End Try
                            lockedByName = lockData(1)
                        End If

                        ' Info is shown only for a positive id that belongs to another user. Id 0
                        ' or below, or the current user's own lock, shows nothing.
                        If lockedById > 0 AndAlso lockedById <> GlobalFunctions.UserInfo.id Then
                            ' A campus map is always named 'Campus Map'. Buildings and floors take
                            ' their names from the toolbox items.
                            Dim itemName As String = "'Campus Map'"
                            If lockStatusChanged.LockType <> LockedItemType.CampusMap Then
                                ' The helper returns {name} for a building, {floor name, building
                                ' name} for a floor, and {"", ""} when no item matches. A missing
                                ' item therefore still yields text such as "building ''".
                                Dim itemAndFloorNames As String() = GetLockedItemNameAndParentName(lockStatusChanged.LockType, lockStatusChanged.ItemID, lockStatusChanged.ParentItemID)
                                Dim itemNameOnly As String = itemAndFloorNames(0)
                                Dim floorName As String = ""
                                ' Element 1 exists only for floors and holds the parent building's
                                ' name, so a building lock leaves floorName empty and adds no "
                                ' from" part.
                                If itemAndFloorNames.Length > 1 Then
                                    floorName = itemAndFloorNames(1)
                                End If

                                If lockStatusChanged.LockType = LockedItemType.Building Then
                                    ' The lower-case test avoids doubled wording. A building named
                                    ' "North" becomes "building 'North'", while "North Building"
                                    ' becomes "'North Building'".
                                    If Not itemNameOnly.ToLower.Contains("building") Then
                                        itemNameOnly = "building '" & itemNameOnly & "'"
                                    Else
                                        itemNameOnly = "'" & itemNameOnly & "'"
                                    End If

                                ElseIf lockStatusChanged.LockType = LockedItemType.Floor Then
                                    If Not itemNameOnly.ToLower.Contains("floor") Then
                                        itemNameOnly = "floor '" & itemNameOnly & "'"
                                    Else
                                        itemNameOnly = "'" & itemNameOnly & "'"
                                    End If
                                End If

                                ' For a floor "2" in building "North", itemName ends as "floor '2'
                                ' from 'North'".
                                itemName = itemNameOnly
                                If Not String.IsNullOrEmpty(floorName) Then
                                    itemName = itemName & " from '" & floorName & "'"
                                End If
                            End If

                            ' Lock gives "floor '2' from 'North' is locked for editing by
                            ' <name>."; unlock gives "<name> has finished editing floor '2' from
                            ' 'North'."
                            If lockStatusChanged.IsLocked = True Then
                                InfoBarControl1.ShowInfo(itemName & " is locked for editing by " & lockedByName & ".")
                            Else
                                InfoBarControl1.ShowInfo(lockedByName & " has finished editing " & itemName & ".")
                            End If
                        End If

                        ' The toolbox item is refreshed with a RENTETORWebService.LockStatus
                        ' copied field by field from the message. It uses the message's LockedById
                        ' and LockedByName, not the values from the unlock lookup above.
                        If lockStatusChanged.LockType = LockedItemType.CampusMap Then
                            If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                                Dim updatedStatus As New RENTETORWebService.LockStatus
                                updatedStatus.IsLocked = lockStatusChanged.IsLocked
                                updatedStatus.LockedById = lockStatusChanged.LockedById
                                updatedStatus.LockedByName = lockStatusChanged.LockedByName
                                updatedStatus.LockedAsOf = lockStatusChanged.LockedAsOf
                                updatedStatus.LastUpdated = lockStatusChanged.LasUpdated
                                XPanderPanel1.Campus_ToolBox1.CampusMap.RefreshLockedStatus(updatedStatus)
                            End If
                        ElseIf lockStatusChanged.LockType = LockedItemType.Building Then
                            Dim building_Found As Boolean = False
                            ' This is a linear scan of the building stack panel. Children that are
                            ' not BuildingToolBoxItem are skipped, and only the first building
                            ' with a matching id is refreshed.
                            For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf child Is BuildingToolBoxItem Then
                                    Dim building As BuildingToolBoxItem = child
                                    If building.BuildingId = lockStatusChanged.ItemID Then
                                        building_Found = True
                                        Dim updatedStatus As New RENTETORWebService.LockStatus
                                        updatedStatus.IsLocked = lockStatusChanged.IsLocked
                                        updatedStatus.LockedById = lockStatusChanged.LockedById
                                        updatedStatus.LockedByName = lockStatusChanged.LockedByName
                                        updatedStatus.LockedAsOf = lockStatusChanged.LockedAsOf
                                        updatedStatus.LastUpdated = lockStatusChanged.LasUpdated
                                        building.RefreshLockedStatus(updatedStatus)
                                        Exit For
                                    End If
                                End If
                            Next
                        ElseIf lockStatusChanged.LockType = LockedItemType.Floor Then
                            ' A floor is found through its parent building (ParentItemID) and then
                            ' its MapID. If the parent is absent, no floor is refreshed.
                            Dim parentBuilding As BuildingToolBoxItem = Nothing
                            Dim floor_Found As Boolean = False
                            For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf child Is BuildingToolBoxItem Then
                                    Dim building As BuildingToolBoxItem = child
                                    If building.BuildingId = lockStatusChanged.ParentItemID Then
                                        parentBuilding = building
                                        Exit For
                                    End If
                                End If
                            Next

                            If Not IsNothing(parentBuilding) Then
                                For Each child In parentBuilding.FloorsStackPanel.Children
                                    If TypeOf child Is FloorToolBoxItem Then
                                        Dim floor As FloorToolBoxItem = child
                                        If floor.MapID = lockStatusChanged.ItemID Then
                                            floor_Found = True
                                            Dim updatedStatus As New RENTETORWebService.LockStatus
                                            updatedStatus.IsLocked = lockStatusChanged.IsLocked
                                            updatedStatus.LockedById = lockStatusChanged.LockedById
                                            updatedStatus.LockedByName = lockStatusChanged.LockedByName
                                            updatedStatus.LockedAsOf = lockStatusChanged.LockedAsOf
                                            updatedStatus.LastUpdated = lockStatusChanged.LasUpdated
                                            floor.RefreshLockedStatus(updatedStatus)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' Only expend the Buildings & Floors expander if a different user
                        '  just locked an item.
                        If lockedById <> GlobalFunctions.UserInfo.id AndAlso _
                           XPanderPanel1.ExpanderToolbox.IsExpanded = True Then
                            ' On unlock, lockedById here is the id from the lookup. An id of 0
                            ' also passes this test unless the current user's id is 0.
                            XPanderPanel1.ExpanderBuildings.IsExpanded = True
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure in this branch is reported in a message box, and processing
                ' continues to the queue step below.
                MsgBox(ex.ToString, , "HomeWindow2.MessengerService_MessageAdded()")
            End Try

        ElseIf message.Contains("AddedItem") Then
            message = message.Replace("AddedItem", "")
            Try
                If DoMonitorBuildingFloorChanges = True Then
                    Dim addedItem As AddedItem
                    addedItem = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AddedItem)(message)

                    ' Items added by the current user are skipped, since this session already
                    ' holds them.
                    If addedItem.UserId = UserInfo.id Then
                        ' Item was added by current user. 
                        ' No further processing is necessary for now.
                    Else
                        If addedItem.PID = PID Then
                            Select Case addedItem.ItemType
                                Case LockedItemType.CampusMap
                                    ' A campus map item is created in the toolbox first and then
                                    ' filled with data by CurrentProjectData.LoadAddedCampus.
                                    Dim newCampusMap As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.AddCampusMap()
                                    CurrentProjectData.LoadAddedCampus(newCampusMap, addedItem.UserName)
                                Case LockedItemType.Building
                                    ' BuildingId is set before LoadAddedBuilding so the loader
                                    ' works on the pushed id. The item is then marked as saved and
                                    ' not new.
                                    Dim newBuilding As BuildingToolBoxItem = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AddBuilding(True)
                                    newBuilding.BuildingId = addedItem.ItemID
                                    CurrentProjectData.LoadAddedBuilding(newBuilding, addedItem.UserName)
                                    newBuilding.IsBuildingSaved = True
                                    newBuilding.IsNew = False

                                    ' The first allowed entry with the pushed id is set unfrozen
                                    ' here and marked used on the next statement. If no entry has
                                    ' that id, the access throws and the catch below reports it.
                                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(Id)
                                                                                                                           Return Id.id = addedItem.ItemID
                                                                                                                       End Function)(0).frozen = False
                                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(Id)
                                                                                                                           Return Id.id = addedItem.ItemID
                                                                                                                       End Function)(0).used = True
                                ' A floor is added only when its parent building (ParentID) is
                                ' present in the stack panel. Otherwise the message has no effect.
                                Case LockedItemType.Floor
                                    Dim parentBuilding As BuildingToolBoxItem = Nothing
                                    For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                        If TypeOf child Is BuildingToolBoxItem Then
                                            Dim building As BuildingToolBoxItem = child
                                            If building.BuildingId = addedItem.ParentID Then
                                                parentBuilding = building
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    If Not IsNothing(parentBuilding) Then
                                        ' MapID is assigned before LoadAddedFloor, in the same
                                        ' order as for buildings.
                                        Dim newFloor As FloorToolBoxItem = parentBuilding.AddFloor(False)
                                        newFloor.MapID = addedItem.ItemID
                                        CurrentProjectData.LoadAddedFloor(newFloor, addedItem.UserName)

                                        ' The first allowed floor entry with the pushed id is
                                        ' cleared of frozen and marked used. An absent id throws
                                        ' into the catch below.
                                        parentBuilding.AllowedFloorIds.Where(Function(Id)
                                                                                 Return Id.id = addedItem.ItemID
                                                                             End Function)(0).frozen = False
                                        parentBuilding.AllowedFloorIds.Where(Function(Id)
                                                                                 Return Id.id = addedItem.ItemID
                                                                             End Function)(0).used = True
                                    End If
                            End Select
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , "HomeWindow2.MessengerService_MessageAdded()")
            End Try

        ElseIf message.Contains("UsedId") Then
            message = message.Replace("UsedId", "")
            Dim updatedUsedId As UsedId
            ' This branch and the ones after it are not gated by DoMonitorBuildingFloorChanges.
            updatedUsedId = Newtonsoft.Json.JsonConvert.DeserializeObject(Of UsedId)(message)

            ' There is no user check here, so the frozen state pushed by the current user's own
            ' sessions is applied as well.
            If updatedUsedId.PID = PID Then
                Select Case updatedUsedId.ItemType
                    Case LockedItemType.Building
                        ' Only the frozen state comes from the message. An id that is not in the
                        ' allowed list is ignored.
                        For Each allowedId In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(Id)
                                                                                                               Return Id.id = updatedUsedId.ItemID
                                                                                                           End Function)
                            allowedId.frozen = updatedUsedId.IsFrozen
                        Next
                    Case LockedItemType.Floor
                        ' The floor list is found through the building whose id equals ParentID.
                        ' Without such a building nothing changes.
                        Dim parentBuilding As BuildingToolBoxItem = Nothing
                        For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf child Is BuildingToolBoxItem Then
                                Dim building As BuildingToolBoxItem = child
                                If building.BuildingId = updatedUsedId.ParentID Then
                                    parentBuilding = building
                                    Exit For
                                End If
                            End If
                        Next

                        If Not IsNothing(parentBuilding) Then
                            ' Every allowed floor entry with a matching id takes the pushed frozen
                            ' value.
                            For Each allowedId In parentBuilding.AllowedFloorIds.Where(Function(Id)
                                                                     Return Id.id = updatedUsedId.ItemID
                                                                 End Function)
                                allowedId.frozen = updatedUsedId.IsFrozen
                            Next
                        End If
                End Select
            End If

        ElseIf message.Contains("FrozenIdListRequest") Then
            message = message.Replace("FrozenIdListRequest", "")
            Dim frozenDataRqst As FrozenIdListRequest
            frozenDataRqst = Newtonsoft.Json.JsonConvert.DeserializeObject(Of FrozenIdListRequest)(message)

            ' Only sessions of other users answer. Each answers by pushing every id it holds as
            ' frozen.
            If frozenDataRqst.PID = PID AndAlso _
               frozenDataRqst.UID <> UserInfo.id Then
                ' Note:
                '  The current logged user does not respond because he is the user who created
                '   the frozen list request message knowing that other sessions of the account
                '   will push the requested data back to the push service.

                If frozenDataRqst.ItemType = LockedItemType.Building Then
                    ' Each building id whose entry is frozen is pushed once through
                    ' PushItemIdUsed, with parent id -1 and the frozen flag True.
                    Dim list As IEnumerable(Of IdInfo) = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(Id)
                                                                                                                                                  Return Id.frozen = True
                                                                                                                                              End Function)

                    For Each building In list
                        CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, building.id, True)
                    Next
                ElseIf frozenDataRqst.ItemType = LockedItemType.Floor Then
                    ' Frozen floor ids are collected per building and pushed with that building's
                    ' BuildingId as the parent.
                    For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                        If TypeOf child Is BuildingToolBoxItem Then
                            Dim building As BuildingToolBoxItem = child
                            Dim list As IEnumerable(Of IdInfo) = building.AllowedFloorIds.Where(Function(Id)
                                                                                                    Return Id.frozen = True
                                                                                                End Function)

                            For Each floor In list
                                CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, building.BuildingId, floor.id, True)
                            Next
                        End If
                    Next
                End If
            End If

        ElseIf message.Contains("UsedFloorNumber") Then
            message = message.Replace("UsedFloorNumber", "")
            Dim updatedFloorNumber As UsedFloorNumber
            ' The payload carries the parent building id, a floor number and its frozen state.
            updatedFloorNumber = Newtonsoft.Json.JsonConvert.DeserializeObject(Of UsedFloorNumber)(message)

            If updatedFloorNumber.PID = PID Then
                For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                    If TypeOf child Is BuildingToolBoxItem Then
                        Dim building As BuildingToolBoxItem = child
                        If building.BuildingId = updatedFloorNumber.ParentID Then
                            ' Only the first building whose id matches ParentID is updated. A
                            ' floor number missing from its AllowedFloorNumbers is ignored.
                            For Each allowedNumber In building.AllowedFloorNumbers.Where(Function(num)
                                                                   Return num.number = updatedFloorNumber.FloorNumber
                                                               End Function)
                                allowedNumber.frozen = updatedFloorNumber.IsFrozen
                            Next
                            Exit For
                        End If
                    End If
                Next
            End If

        ElseIf message.Contains("DeletedItem") Then
            message = message.Replace("DeletedItem", "")
            Dim deletedItem As DeletedItem = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DeletedItem)(message)

            ' Deletions made by the current user are ignored, because that session already removed
            ' the item.
            If deletedItem.PID = PID AndAlso
               deletedItem.UserId <> UserInfo.id Then
                Select Case deletedItem.ItemType
                    Case LockedItemType.CampusMap
                        ' The info text and busy indicator are shown before the item is removed.
                        ' HideLoadingBuildingBusyIndicator after the Select closes the indicator.
                        ShowItemDeletedInfo(LockedItemType.CampusMap, deletedItem.UserName, deletedItem.ItemName)
                        XPanderPanel1.Campus_ToolBox1.DeleteCampusMap()
                    Case LockedItemType.Building
                        ShowItemDeletedInfo(LockedItemType.Building, deletedItem.UserName, deletedItem.ItemName)
                        For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf child Is BuildingToolBoxItem Then
                                Dim building As BuildingToolBoxItem = child
                                If building.BuildingId = deletedItem.ItemID Then
                                    ' The first building with the deleted id is removed through
                                    ' its toolbox, and the loop stops.
                                    XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.DeleteBuilding(building)
                                    Exit For
                                End If
                            End If
                        Next
                    Case LockedItemType.Floor
                        Dim parentBuilding As BuildingToolBoxItem = Nothing
                        For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf child Is BuildingToolBoxItem Then
                                Dim building As BuildingToolBoxItem = child
                                If building.BuildingId = deletedItem.ParentID Then
                                    parentBuilding = building
                                    Exit For
                                End If
                            End If
                        Next

                        If Not IsNothing(parentBuilding) Then
                            ' For a floor, the info and indicator appear only when the parent
                            ' building is found. The hide call below still runs either way.
                            ShowItemDeletedInfo(LockedItemType.Floor, deletedItem.UserName, deletedItem.ItemName, parentBuilding.BuildingName)
                            For Each child In parentBuilding.FloorsStackPanel.Children
                                If TypeOf child Is FloorToolBoxItem Then
                                    Dim floor As FloorToolBoxItem = child
                                    If floor.MapID = deletedItem.ItemID Then
                                        parentBuilding.DeleteFloor(floor)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    Case Else
                        ' Nothing for now.
                End Select

                ' This runs for every case, including Case Else, so the indicator opened by
                ' ShowItemDeletedInfo is always closed here.
                HideLoadingBuildingBusyIndicator()
            End If

        ElseIf message.Contains("LoggedInUserIdRequest") Then
            ' Any message containing this marker is answered, with no PID or user check and no
            ' payload read.
            PushLoggedInUser(True)

        ElseIf message.Contains("LoggedInUserIdResponse") Then
            message = message.Replace("LoggedInUserIdResponse", "")
            ' Each response adds the user id to LoggedInUsers at most once when logged in, and
            ' removes it when logged out.
            Dim loggedInUser As LoggedInUser = Newtonsoft.Json.JsonConvert.DeserializeObject(Of LoggedInUser)(message)

            ' Before UserInfo is set, every response is counted. Afterwards the current user's own
            ' id is never added or removed.
            If IsNothing(UserInfo) Then
                If loggedInUser.IsLoggedIn = False Then
                    LoggedInUsers.Remove(loggedInUser.UserID)
                Else
                    If Not LoggedInUsers.Contains(loggedInUser.UserID) Then
                        LoggedInUsers.Add(loggedInUser.UserID)
                    End If
                End If
            Else
                If loggedInUser.UserID <> UserInfo.id Then
                    If loggedInUser.IsLoggedIn = False Then
                        LoggedInUsers.Remove(loggedInUser.UserID)
                    Else
                        If Not LoggedInUsers.Contains(loggedInUser.UserID) Then
                            LoggedInUsers.Add(loggedInUser.UserID)
                        End If
                    End If
                End If
            End If
        End If

        ' This is the hand-off between messages. The flag is cleared only when nothing is queued;
        ' otherwise the next message is dequeued and started, so IsProcessingMessage stays True.
        If PushMessagesQueue.Count = 0 Then
            IsProcessingMessage = False
        Else
            Dim queuedMessage As String = PushMessagesQueue.Dequeue()
            ThreadStartProcessMessage(queuedMessage)
        End If
    End Sub

    ''' <summary>
    ''' Looks up display names for a lock message. Buildings are matched on BuildingId, and floors
    ''' on MapID within the building whose id equals parentId.
    ''' </summary>
    Private Function GetLockedItemNameAndParentName(ByVal itemType As LockedItemType,
                                                    ByVal itemId As Integer,
                                                    ByVal parentId As Integer) As String()
        If itemType = LockedItemType.Building Then
            For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim building As BuildingToolBoxItem = child
                    If building.BuildingId = itemId Then
                        ' A building result has a single element. Callers must check Length before
                        ' reading element 1.
                        Return {building.BuildingName}
                    End If
                End If
            Next

        ElseIf itemType = LockedItemType.Floor Then
            Dim parentBuilding As BuildingToolBoxItem = Nothing

            For Each child In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim building As BuildingToolBoxItem = child
                    If building.BuildingId = parentId Then
                        parentBuilding = building
                        Exit For
                    End If
                End If
            Next

            If Not IsNothing(parentBuilding) Then
                For Each child In parentBuilding.FloorsStackPanel.Children
                    If TypeOf child Is FloorToolBoxItem Then
                        Dim floor As FloorToolBoxItem = child
                        If floor.MapID = itemId Then
                            ' Floor results put the floor name first and the parent building name
                            ' second.
                            Return {floor.FloorName, parentBuilding.BuildingName}
                        End If
                    End If
                Next
            End If
        End If

        ' This is reached for a campus map, for an unknown type, or when no item matches. Callers
        ' then receive empty names instead of Nothing.
        Return {"", ""}
    End Function

    ''' <summary>
    ''' Formats the same way as the lock messages. A building "North" deleted by a user gives
    ''' "&lt;user&gt; has deleted building 'North'.", and a floor "2" with parent "North" gives
    ''' "...floor '2' from 'North'."
    ''' </summary>
    Private Sub ShowItemDeletedInfo(ByVal itemType As LockedItemType,
                                    ByVal userName As String,
                                    ByVal itemName As String,
                                    Optional ByVal parentName As String = "")
        If itemType = LockedItemType.Building Then
            ' The check is case-insensitive, so "Main BUILDING" is only quoted and not prefixed
            ' again.
            If Not itemName.ToLower.Contains("building") Then
                itemName = "building '" & itemName & "'"
            Else
                itemName = "'" & itemName & "'"
            End If
        ElseIf itemType = LockedItemType.Floor Then
            If Not itemName.ToLower.Contains("floor") Then
                itemName = "floor '" & itemName & "'"
            Else
                itemName = "'" & itemName & "'"
            End If
        End If

        Dim info As String = itemName
        ' An empty parentName, the default, leaves out the " from" part, as for buildings and
        ' campus maps.
        If Not String.IsNullOrEmpty(parentName) Then
            info = info & " from '" & parentName & "'"
        End If

        InfoBarControl1.ShowInfo(userName & " has deleted " & info & ".")
        ' The busy indicator stays open until ProcessMessage calls
        ' HideLoadingBuildingBusyIndicator after the deletion.
        ShowLoadingBuildingBusyIndicator("Deleting " & info & ".")
    End Sub

#End Region

#Region " Implementation of user controls triggers "

    ''' <summary>
    ''' An empty handler marked with DebuggerStepThrough, so the debugger does not stop in it.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub lblCurZoom_MouseUp(sender As Object,
                                   e As MouseButtonEventArgs) Handles lblCurZoom.MouseUp
    End Sub

    Private Sub MyAboutBoxControl_Loaded(sender As Object,
                                         e As RoutedEventArgs) Handles MyAboutBoxControl.Loaded
        ' Gives the OK button initial focus each time the about box control loads.
        ChildWindow_AboutBox.FocusedElement = MyAboutBoxControl.btnOK
    End Sub

    Private Sub NagScreenControl1_Loaded(sender As Object,
                                         e As RoutedEventArgs) Handles NagScreenControl1.Loaded
        ' Gives the free-option button initial focus when the nag screen control loads.
        ChildWindow_NagScreen.FocusedElement = NagScreenControl1.btnFree
    End Sub

#End Region

#Region " Implementation of trial timer "

    ''' <summary>
    ''' A zero interval only stops an existing timer and returns. Otherwise a single timer is
    ''' created once and reused. Interval is read but never reassigned, despite ByRef.
    ''' </summary>
    Public Sub StartTrialTimer(ByRef Interval As TimeSpan)
        If Interval.TotalSeconds = 0 Then
            If Not IsNothing(TrialStatusUpdateTimer) Then
                TrialStatusUpdateTimer.Stop()
            End If
            Exit Sub
        End If

        If IsNothing(TrialStatusUpdateTimer) Then
            TrialStatusUpdateTimer = New System.Windows.Threading.DispatcherTimer
        End If

        ' Stopping before setting the interval restarts the countdown. Calling this with 30
        ' minutes while running means the tick comes 30 minutes from this call.
        TrialStatusUpdateTimer.Stop()
        TrialStatusUpdateTimer.Interval = Interval
        TrialStatusUpdateTimer.Start()
    End Sub

    ''' <summary>
    ''' Safe to call before any timer exists, because the Nothing check skips it.
    ''' </summary>
    Public Sub StopTrialTimer()
        If Not IsNothing(TrialStatusUpdateTimer) Then
            TrialStatusUpdateTimer.Stop()
        End If
    End Sub

    Private Sub TrialStatusUpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrialStatusUpdateTimer.Tick
        ' The timer is stopped first, so each start gives one tick and one nag screen until
        ' StartTrialTimer is called again.
        TrialStatusUpdateTimer.Stop()

        ' Check if the trial has ended.
        Dim t1 As TimeSpan = TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks)
        AddHandler NagScreenControl1.BtnFreeClicked, AddressOf NagScreenControl_BtnFreeClicked
        AddHandler NagScreenControl1.BtnPayClicked, AddressOf NagScreenControl_BtnPayClicked

        ' The remaining time is TrialEndDate minus the current time in ticks. It is negative once
        ' the end date has passed.
        NagScreenControl1.TimeRemaining = t1
        ChildWindow_NagScreen.Show()
    End Sub

#End Region

End Class
