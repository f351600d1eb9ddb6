' Keeps this window's project toolbox in step with changes that other users make to the same
' project, by polling AltMsgService and then acknowledging what was handled. Most of the Get
' methods follow one pattern. Each fetches messages for the current PID and UserInfo.id, keeps
' only those whose PID matches, finds the target item by walking BuildingsStackPanel children (and
' a building's FloorsStackPanel for floors), updates it, and collects it; the collected messages
' are acknowledged only after the loop. GetFrozenIds differs: it acknowledges nothing. PID,
' UserInfo, DoMonitorBuildingFloorChanges and the XPanderPanel1 toolbox tree are state shared by
' all of them. The file also holds command handlers for saving with retry and for switching
' between expander panes.
Imports System.Net.Mail
Imports System.Windows
Imports Xceed.Wpf.Toolkit
Imports AvalonDock
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports SynoRia.LocationProviderWebService
Imports System.ServiceModel
Imports SynoRia.CrossFloorConnectionWebService
Imports SynoRia.LocationProviderCampusWebService
Imports SynoRia.BuildingWebService
Imports SynoRia.CampusWebService
Imports SynoRia.MapDataWebService
Imports System.Windows.Media.Animation
Imports UIControls
Imports System.Windows.Ink
Imports SynoRia.RENTETORWebService
Imports System.Windows.Controls.Primitives
Imports SynoRia.LanguageManagerWebService
Imports System.Runtime.CompilerServices
Imports System.Threading.Thread
Imports System.Windows.Interop
Imports Xceed.Wpf.Toolkit.Primitives
Imports SynoRia.CampusMap_ToolBox
Imports SynoRia.BuildingsAndFloors_ToolBox
Imports System.ServiceModel.Description

Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "General Members"

#End Region 'General Members

#Region "Inter Process Communications"

    ''' <summary>
    ''' Marks ids as frozen in the toolbox's allowed-id lists, so the building and floor items can
    ''' treat those ids as taken. Unlike the other Get methods, it sends no acknowledgement and does
    ''' not check UserInfo.
    ''' </summary>
    Public Sub GetFrozenIds()

        'send web call
        Dim _frozenId As AltMessageService.FrozenId
        ' Fetches the full frozen list on each call; entries for other projects are filtered out
        ' just below.
        For Each _frozenId In AltMsgService.GetFrozenIds

            ' Only messages for the project open in this window are applied; the rest are ignored.
            If _frozenId.PID = PID Then
                Select Case _frozenId.ItemType
                    Case AltMessageService.LockedItemType.Building
                        ' For a building, the id to freeze comes from ParentID, not ItemID. The
                        ' line relies on that id already being in AllowedBuildingIds, because
                        ' ElementAtOrDefault(0) gives Nothing when no entry matches.
                        XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(IdInfo) IdInfo.id = _frozenId.ParentID).ElementAtOrDefault(0).frozen = True
                    Case AltMessageService.LockedItemType.Floor
                        Dim _currentBuildingItem As BuildingToolBoxItem = Nothing
                        ' Finds the first building item whose BuildingId equals the floor's
                        ' ParentID; other children of the stack panel are skipped by the type
                        ' test.
                        For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf _curItem Is BuildingToolBoxItem Then
                                Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                If _curBuildingItem.BuildingId = _frozenId.ParentID Then
                                    _currentBuildingItem = _curBuildingItem
                                    Exit For
                                End If
                            End If
                        Next
                        ' If the parent building is not in the toolbox, the frozen floor is
                        ' skipped without any notice.
                        If Not IsNothing(_currentBuildingItem) Then
                            ' The floor id comes from ItemID and is looked up in that building's
                            ' own AllowedFloorIds list.
                            _currentBuildingItem.AllowedFloorIds.Where(Function(IdInfo) IdInfo.id = _frozenId.ItemID).ElementAtOrDefault(0).frozen = True
                        End If
                End Select
            End If

        Next

    End Sub

    ''' <summary>
    ''' Creates toolbox items for campus maps, buildings and floors that another user added, loads
    ''' their data through CurrentProjectData, and acknowledges them.
    ''' </summary>
    Private Sub GetAddedItems()

        ' Does nothing unless change monitoring is on and a user with a positive id is signed in.
        If DoMonitorBuildingFloorChanges = True Then
            If Not IsNothing(UserInfo) AndAlso UserInfo.id > 0 Then
                ' The service is asked for additions for this project and user; the PID is checked
                ' again per item below.
                Dim _addedItems As AltMessageService.AddedItem() = AltMsgService.GetAddedItems(PID, UserInfo.id)

                Dim _allAddItems As New List(Of AltMessageService.AddedItem)
                For Each _addedItem As AltMessageService.AddedItem In _addedItems
                    If _addedItem.PID = PID Then
                        ' Starts True so every recognised item type is acknowledged; only the Case
                        ' Else branch clears it.
                        Dim _finishedProcessing As Boolean = True
                        Select Case _addedItem.ItemType
                            Case AltMessageService.LockedItemType.CampusMap
                                ' AddCampusMap creates the toolbox entry, and LoadAddedCampus
                                ' fills it, passing the name of the user who added it.
                                Dim _CampusMapToolBoxItem As CampusMapToolBoxItem = XPanderPanel1.Campus_ToolBox1.AddCampusMap
                                CurrentProjectData.LoadAddedCampus(_CampusMapToolBoxItem, _addedItem.UserName)
                            Case AltMessageService.LockedItemType.Building
                                ' The BuildingId must be set before LoadAddedBuilding so the load
                                ' works on the right building. The item is then flagged as saved
                                ' and not new, so it is treated as already stored on the server.
                                Dim _NewBuildingToolBoxItem As BuildingToolBoxItem = XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AddBuilding(True)
                                _NewBuildingToolBoxItem.BuildingId = _addedItem.ItemID
                                CurrentProjectData.LoadAddedBuilding(_NewBuildingToolBoxItem, _addedItem.UserName)
                                _NewBuildingToolBoxItem.IsBuildingSaved = True
                                _NewBuildingToolBoxItem.IsNew = False
                                XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(IdInfo) IdInfo.id = _addedItem.ItemID).ElementAtOrDefault(0).frozen = False 'keep this item un-frozen so we can save it
                                XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(IdInfo) IdInfo.id = _addedItem.ItemID).ElementAtOrDefault(0).used = True  'mark as used so other 'new' items wont try to overwrite the building id of with this building id
                            Case AltMessageService.LockedItemType.Floor
                                Dim _currentFloorParentBuildingToolBoxItem As BuildingToolBoxItem = Nothing
                                For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                    If TypeOf _curItem Is BuildingToolBoxItem Then
                                        Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                        If _curBuildingItem.BuildingId = _addedItem.ParentID Then
                                            _currentFloorParentBuildingToolBoxItem = _curBuildingItem
                                            Exit For
                                        End If
                                    End If
                                Next
                                ' When the parent building is not present, no floor is created.
                                ' _finishedProcessing stays True, so the message is still
                                ' acknowledged and will not be applied later.
                                If Not IsNothing(_currentFloorParentBuildingToolBoxItem) Then
                                    ' The MapID is assigned right after AddFloor(False) and before
                                    ' LoadAddedFloor, in the same order as for buildings.
                                    Dim _NewFloorToolBoxItem As FloorToolBoxItem = _currentFloorParentBuildingToolBoxItem.AddFloor(False)
                                    _NewFloorToolBoxItem.MapID = _addedItem.ItemID
                                    CurrentProjectData.LoadAddedFloor(_NewFloorToolBoxItem, _addedItem.UserName)
                                    _currentFloorParentBuildingToolBoxItem.AllowedFloorIds.Where(Function(IdInfo) IdInfo.id = _addedItem.ItemID).ElementAtOrDefault(0).frozen = False 'keep this item un-frozen so we can save it
                                    _currentFloorParentBuildingToolBoxItem.AllowedFloorIds.Where(Function(IdInfo) IdInfo.id = _addedItem.ItemID).ElementAtOrDefault(0).used = True  'mark as used so other 'new' items wont try to overwrite the floor id with this floor id
                                End If
                            ' Unknown item types are neither applied nor acknowledged.
                            Case Else
                                _finishedProcessing = False
                        End Select

                        ' Only messages that were handled go into the acknowledgement list.
                        If _finishedProcessing Then
                            _allAddItems.Add(_addedItem)
                        End If

                    End If

                Next

                'send web call for item done processing
                For Each _addedItem In _allAddItems
                    ' Each acknowledgement echoes every field of the original message back to the
                    ' service, after all additions have been applied.
                    AltMsgService.AcknowledgeAddedItem(UserInfo.id, _addedItem.PID, _addedItem.ParentID, _addedItem.ItemID, _addedItem.ItemType, _addedItem.ItemName, _addedItem.UserId, _addedItem.UserName)
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes campus maps, buildings and floors that other users deleted, shows a notice for each,
    ''' and acknowledges them.
    ''' </summary>
    Private Sub GetDeletedItems()

        ' Each guard exits early: no project open (PID 0), no user, or a user id below 1.
        If PID = 0 Then Exit Sub

        If IsNothing(UserInfo) Then Exit Sub

        If UserInfo.id < 1 Then Exit Sub

        ' Deletions are requested per project and user, and the PID is checked again for each
        ' item.
        Dim _deleteItems As AltMessageService.DeletedItem() = AltMsgService.GetDeletedItems(PID, UserInfo.id)

        Dim _allDeletedItems As New List(Of AltMessageService.DeletedItem)

        For Each _deletedItem As AltMessageService.DeletedItem In _deleteItems
            If _deletedItem.PID = PID Then
                ' Deletions made by the current user are skipped, so they are not shown, removed
                ' or acknowledged here.
                If _deletedItem.UserId <> UserInfo.id Then
                    Dim _finishedProcessing As Boolean = True
                    Select Case _deletedItem.ItemType
                        Case AltMessageService.LockedItemType.CampusMap
                            ' The notice is shown before the map is removed; campus maps and
                            ' buildings pass an empty parent name.
                            ShowItemDeletedInfo(LockedItemType.CampusMap, _deletedItem.UserName, _deletedItem.ItemName, "")
                            XPanderPanel1.Campus_ToolBox1.DeleteCampusMap()
                        Case AltMessageService.LockedItemType.Building
                            ShowItemDeletedInfo(LockedItemType.Building, _deletedItem.UserName, _deletedItem.ItemName, "")
                            ' Deletes the first building item whose BuildingId equals ItemID; if
                            ' none matches, only the notice has been shown.
                            For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf _curItem Is BuildingToolBoxItem Then
                                    Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                    If _curBuildingItem.BuildingId = _deletedItem.ItemID Then
                                        XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.DeleteBuilding(_curBuildingItem)
                                        Exit For
                                    End If
                                End If
                            Next
                        Case AltMessageService.LockedItemType.Floor
                            Dim _currentFloorParentBuildingToolBoxItem As BuildingToolBoxItem = Nothing
                            For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                If TypeOf _curItem Is BuildingToolBoxItem Then
                                    Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                    If _curBuildingItem.BuildingId = _deletedItem.ParentID Then
                                        _currentFloorParentBuildingToolBoxItem = _curBuildingItem
                                        Exit For
                                    End If
                                End If
                            Next
                            ' If the parent building is not found, no notice is shown and nothing
                            ' is removed, but the message is still acknowledged.
                            If Not IsNothing(_currentFloorParentBuildingToolBoxItem) Then
                                ShowItemDeletedInfo(LockedItemType.Floor, _deletedItem.UserName, _deletedItem.ItemName, _currentFloorParentBuildingToolBoxItem.BuildingName)
                                For Each _curItem In _currentFloorParentBuildingToolBoxItem.FloorsStackPanel.Children
                                    If TypeOf _curItem Is FloorToolBoxItem Then
                                        Dim _curFloorItem As FloorToolBoxItem = _curItem
                                        If _curFloorItem.MapID = _deletedItem.ItemID Then
                                            _currentFloorParentBuildingToolBoxItem.DeleteFloor(_curFloorItem)
                                            Exit For
                                        End If
                                    End If

                                Next

                            End If
                        Case Else
                            _finishedProcessing = False
                    End Select

                    If _finishedProcessing Then
                        _allDeletedItems.Add(_deletedItem)
                    End If

                    ' Runs once for each deletion from another user that matches the project,
                    ' whatever its type.
                    HideLoadingBuildingBusyIndicator()
                End If
            End If
        Next

        For Each _deletedItem As AltMessageService.DeletedItem In _allDeletedItems 'send web call for item done processing
            ' Only deletions collected in the loop are acknowledged, after all removals are done.
            AltMsgService.AcknowledgeDeletedItem(UserInfo.id, _deletedItem.PID, _deletedItem.ParentID, _deletedItem.ItemID, _deletedItem.ItemType, _deletedItem.ItemName, _deletedItem.UserId, _deletedItem.UserName)
        Next

    End Sub

    ''' <summary>
    ''' Copies the frozen state of floor numbers that other users have used onto each matching
    ''' building's AllowedFloorNumbers list, then acknowledges them.
    ''' </summary>
    Public Sub GetUsedFloorNumbers()

        If IsNothing(UserInfo) = False Then
            If UserInfo.id > 0 Then
                Dim _UsedFloorNumbers As AltMessageService.UsedFloorNumber() = AltMsgService.GetUsedFloorNumbers(PID, UserInfo.id)

                Dim _allUsedFloorNumbers As New List(Of AltMessageService.UsedFloorNumber)
                For Each _usedFloorNumber As AltMessageService.UsedFloorNumber In _UsedFloorNumbers
                    If _usedFloorNumber.PID = PID Then

                        ' There is no Exit For, so every building item whose BuildingId equals
                        ' ParentID is updated and adds the message once more to the
                        ' acknowledgement list.
                        For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                            If TypeOf _curItem Is BuildingToolBoxItem Then
                                Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                If _curBuildingItem.BuildingId = _usedFloorNumber.ParentID Then
                                    _allUsedFloorNumbers.Add(_usedFloorNumber)
                                    ' Sets frozen to the message's IsFrozen value, so a message
                                    ' can also unfreeze a number. It relies on that floor number
                                    ' being present in the list.
                                    _curBuildingItem.AllowedFloorNumbers.Where(Function(FloorNumberInfo) FloorNumberInfo.number = _usedFloorNumber.FloorNumber).ElementAtOrDefault(0).frozen = _usedFloorNumber.IsFrozen
                                End If
                            End If
                        Next
                    End If

                Next

                For Each _usedFloorNumber As AltMessageService.UsedFloorNumber In _allUsedFloorNumbers 'send web call for item done processing
                    ' Floor numbers whose parent building is not in the toolbox were never
                    ' collected, so they are not acknowledged.
                    AltMsgService.AcknowledgeUsedFloorNumber(UserInfo.id, _usedFloorNumber.PID, _usedFloorNumber.ParentID, _usedFloorNumber.FloorNumber, _usedFloorNumber.UserID, _usedFloorNumber.IsFrozen)
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns lock and unlock messages into info-bar text and refreshes the lock status on the
    ''' campus map, building or floor item, then acknowledges them.
    ''' </summary>
    Public Sub GetLockedItems()

        If Not IsNothing(UserInfo) Then
            If UserInfo.id > 0 Then
                Dim _lockedItems As AltMessageService.LockedItem() = AltMsgService.GetLockedItems(PID, UserInfo.id)

                Dim _allLockedItems As New List(Of AltMessageService.LockedItem)
                For Each _lockedItem As AltMessageService.LockedItem In _lockedItems

                    ' The monitoring flag is checked per item. When it is off, nothing is applied
                    ' or acknowledged, although the messages were still fetched.
                    If DoMonitorBuildingFloorChanges = True Then

                        With _lockedItem
                            If .PID = PID Then 'is current project

                                Dim _lockedById As Integer = .LockedById
                                Dim _lockedByName As String = .LockedByName

                                ' An unlock message may not say who held the lock. The id and name
                                ' are then taken from GetItemLastLockedByUserInfo, which returns
                                ' the id in element 0 and the name in element 1.
                                If .IsLocked = False Then

                                    'get who locked the item
                                    Dim _itemLastLockedByUserInfo As String() = GetItemLastLockedByUserInfo(.LockType, .ItemID, .ParentItemID)

                                    Try
                                        ' Converting element 0 to Integer can fail; the Catch then
                                        ' keeps the LockedById from the message.
                                        _lockedById = _itemLastLockedByUserInfo(0)
                                    Catch ex As Exception
                                        'remember last _lockedById
                                    End Try

                                    ' The name is read outside the Try, so it is replaced even
                                    ' when the id conversion failed.
                                    _lockedByName = _itemLastLockedByUserInfo(1)
                                End If

                                ' Notices appear only for a known user (id above 0) who is not the
                                ' current user.
                                If (_lockedById > 0) Then
                                    If (_lockedById <> UserInfo.id) Then

                                        ' LockType 0 stands for the campus map, which keeps the
                                        ' fixed label; other types build a label from names.
                                        Dim _itemTypeTranslated As String = "'Campus Map'"
                                        ' The service returns the item name in element 0 and, when
                                        ' there is one, the parent name in element 1.
                                        If .LockType <> 0 Then

                                            Dim _itemNameAndParentItemNameAry As String() = GetLockedItemNameAndParentName(.LockType, .ItemID, .ParentItemID)
                                            Dim _itemName As String = _itemNameAndParentItemNameAry(0)
                                            Dim _parentItemName As String = ""
                                            If _itemNameAndParentItemNameAry.Length > 1 Then
                                                _parentItemName = _itemNameAndParentItemNameAry(1)
                                            End If

                                            If (.LockType = AltMessageService.LockedItemType.Building) Then
                                                ' A type word is added only if the name lacks it,
                                                ' checked case-insensitively. For example, "North"
                                                ' becomes "building 'North'", while "Building A"
                                                ' becomes "'Building A'".
                                                If _itemName.ToLower.Contains("building") = False Then
                                                    _itemName = "building '" + _itemName + "'"
                                                Else
                                                    _itemName = "'" + _itemName + "'"
                                                End If

                                            ElseIf (.LockType = AltMessageService.LockedItemType.Floor) Then
                                                If _itemName.ToLower.Contains("floor") = False Then
                                                    _itemName = "floor '" + _itemName + "'"
                                                Else
                                                    _itemName = "'" + _itemName + "'"
                                                End If
                                            End If

                                            _itemTypeTranslated = _itemName

                                            ' A floor named "2" in building "North" gives "floor
                                            ' '2' from 'North'".
                                            If String.IsNullOrEmpty(_parentItemName) = False Then
                                                _itemTypeTranslated += " from '" + _parentItemName + "'"
                                            End If

                                        End If

                                        ' Lock messages say who locked the item; unlock messages
                                        ' say who finished editing it, using the looked-up name.
                                        If .IsLocked Then
                                            InfoBarControl1.ShowInfo(_itemTypeTranslated + " is locked for editing by " + _lockedByName + ".")
                                        Else
                                            InfoBarControl1.ShowInfo(_lockedByName + " has finished editing " + _itemTypeTranslated + ".")
                                        End If
                                    End If
                                End If

                                ' Each branch builds a LockStatus for the matching item only. If
                                ' no campus map, building or floor matches, no status changes, but
                                ' the message is still acknowledged.
                                If .LockType = 0 Then
                                    If Not IsNothing(XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                                        ' The status uses the message's own LockedById and
                                        ' LockedByName, not the looked-up values. LockedAsOf
                                        ' records the local time when the message was received.
                                        Dim _newLockStatus As New LockStatus
                                        _newLockStatus.IsLocked = .IsLocked
                                        _newLockStatus.LockedById = .LockedById
                                        _newLockStatus.LockedByName = .LockedByName
                                        _newLockStatus.LastUpdated = .LastSaved
                                        _newLockStatus.LockedAsOf = Now()
                                        XPanderPanel1.Campus_ToolBox1.CampusMap.RefreshLockedStatus(_newLockStatus)
                                    End If

                                ElseIf .LockType = AltMessageService.LockedItemType.Building Then
                                    ' Matches buildings on ItemID and refreshes only the first
                                    ' match.
                                    For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                        If TypeOf _curItem Is BuildingToolBoxItem Then
                                            Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                            If _curBuildingItem.BuildingId = .ItemID Then
                                                Dim _newLockStatus As New LockStatus
                                                _newLockStatus.IsLocked = .IsLocked
                                                _newLockStatus.LockedById = .LockedById
                                                _newLockStatus.LockedByName = .LockedByName
                                                _newLockStatus.LastUpdated = .LastSaved
                                                _newLockStatus.LockedAsOf = Now()
                                                _curBuildingItem.RefreshLockedStatus(_newLockStatus)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                ElseIf .LockType = AltMessageService.LockedItemType.Floor Then

                                    Dim _currentFloorParentBuildingToolBoxItem As BuildingToolBoxItem = Nothing
                                    ' A floor is found in two steps: first the parent building by
                                    ' ParentItemID, then the floor with MapID equal to ItemID in
                                    ' its FloorsStackPanel.
                                    For Each _curItem In XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                                        If TypeOf _curItem Is BuildingToolBoxItem Then
                                            Dim _curBuildingItem As BuildingToolBoxItem = _curItem
                                            If _curBuildingItem.BuildingId = .ParentItemID Then
                                                _currentFloorParentBuildingToolBoxItem = _curBuildingItem
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If Not IsNothing(_currentFloorParentBuildingToolBoxItem) Then
                                        For Each _curItem In _currentFloorParentBuildingToolBoxItem.FloorsStackPanel.Children
                                            If TypeOf _curItem Is FloorToolBoxItem Then
                                                Dim _curFloorItem As FloorToolBoxItem = _curItem
                                                If _curFloorItem.MapID = .ItemID Then
                                                    Dim _newLockStatus As New LockStatus
                                                    _newLockStatus.IsLocked = .IsLocked
                                                    _newLockStatus.LockedById = .LockedById
                                                    _newLockStatus.LockedByName = .LockedByName
                                                    _newLockStatus.LastUpdated = .LastSaved
                                                    _newLockStatus.LockedAsOf = Now()
                                                    _curFloorItem.RefreshLockedStatus(_newLockStatus)
                                                    Exit For
                                                End If
                                            End If
                                        Next


                                    End If


                                End If

                                ' When someone other than the current user is involved and the
                                ' toolbox pane is open, the buildings pane is expanded. This also
                                ' runs when _lockedById is 0.
                                If _lockedById <> UserInfo.id Then
                                    If XPanderPanel1.ExpanderToolbox.IsExpanded Then
                                        XPanderPanel1.ExpanderBuildings.IsExpanded = True
                                    End If
                                End If

                                ' Every message for this project is acknowledged, whatever its
                                ' lock type and whether or not an item matched.
                                _allLockedItems.Add(_lockedItem)

                            End If
                        End With
                    End If

                Next

                For Each _lockedItem As AltMessageService.LockedItem In _allLockedItems 'send web call for item done processing
                    ' A ParentItemID of -1 means the item has no parent and is sent as Nothing.
                    ' IIf evaluates both branches, and the result is converted to String.
                    AltMsgService.AcknowledgeLockedItem(UserInfo.id, _lockedItem.PID, CType(IIf(_lockedItem.ParentItemID = -1, Nothing, _lockedItem.ParentItemID), String), _lockedItem.ItemID, _lockedItem.LockType, _lockedItem.IsLocked, _lockedItem.LockedById, _lockedItem.LockedByName)
                Next

            End If
        End If


    End Sub

    ''' <summary>
    ''' Asks the service to release every lock that user _uid holds in project _pid, with repeat
    ''' calls suppressed.
    ''' </summary>
    Private Sub UnlockAllLockedItems(_uid As String, _pid As String)

        If Not String.IsNullOrEmpty(_uid) AndAlso Not String.IsNullOrEmpty(_pid) Then
            ' The service is called the first time, and afterwards only when the user or project
            ' differs from the previous call. For example, (5, 12) followed by (5, 12) makes one
            ' call; (5, 13) then makes a second.
            If Has_UnlockAllLockedItems_BeenCalled = False OrElse (Last_UnlockAllLockedItems_UID <> _uid OrElse Last_UnlockAllLockedItems_PID <> _pid) Then
                Last_UnlockAllLockedItems_UID = _uid
                Last_UnlockAllLockedItems_PID = _pid
                ' The last pair and the flag are stored before the web call, so a call that fails
                ' is still recorded as done for that pair.
                Has_UnlockAllLockedItems_BeenCalled = True
                AltMsgService.UnlockAllLockedItems(_pid, _uid)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Like the other lock methods, it needs a signed-in user with a positive id.
    ''' </summary>
    Public Sub ForceUnlockAllByCurUser()

        If Not IsNothing(UserInfo) Then

            If UserInfo.id > 0 Then

                ' Nothing is passed in place of a project id, unlike GetLockedItems, which passes
                ' PID.
                Dim _lockedItems As AltMessageService.LockedItem() = AltMsgService.GetLockedItems(Nothing, UserInfo.id)

                For Each _lockedItem As AltMessageService.LockedItem In _lockedItems

                Next

            End If

        End If

    End Sub

#End Region 'Inter Process Communications

#Region "CommandBinding Command Methods"

    Private Sub CommandBinding_SaveProject()

        ' Saving is only offered when project data is loaded.
        If Not IsNothing(MyProjectData) = True Then

            ' Retries SaveProject for as long as the user answers Yes after a failure. Success
            ' shows a confirmation, and any other answer ends the loop with the failure left as it
            ' is.
            Do
                If SaveProject() = True Then
                    InfoBarControl1.ShowSuccess(SelectedProjectName + " has been saved.")
                    Exit Do
                Else
                    ' StrDup(2, vbCrLf) puts a blank line between the failure text and the
                    ' question. No and Cancel both end the loop.
                    If (Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " + SelectedProjectName + " has failed." + StrDup(2, vbCrLf) + "Do you want to try again?", "Save Project Result", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNoCancel, MessageBoxImage.Error) = MessageBoxResult.Yes) Then
                        Continue Do
                    Else
                        Exit Do
                    End If
                End If

            Loop

        End If

    End Sub

    Private Sub CommandBinding_OpenElevatorEditor()
        ' Works as a toggle: if the elevator pane is already expanded, the buildings pane is
        ' expanded instead.
        If XPanderPanel1.ExpanderElevator.IsExpanded Then
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
        Else
            XPanderPanel1.ExpanderElevator.IsExpanded = True
        End If
    End Sub

    Private Sub CommandBinding_OpenEntranceEditor()
        ' Same toggle as the elevator command, between the entrances pane and the buildings pane.
        If XPanderPanel1.ExpanderEntrances.IsExpanded Then
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
        Else
            XPanderPanel1.ExpanderEntrances.IsExpanded = True
        End If
    End Sub

#End Region 'CommandBinding Command Methods

#Region "Closing and Closed Window Events"

    Private Sub HomeWindow2_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed

    End Sub

#End Region 'Closing and Closed Window Events

End Class
