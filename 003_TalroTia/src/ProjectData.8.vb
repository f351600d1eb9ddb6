' Keeps the user's edit locks and the on-screen buildings and campus map in step with the
' `_RENTETORWebService` service. Unlocking a floor removes its entry from the semicolon-separated
' `My.Settings.LockedFloors` setting before the service is told to release the lock;
' `UnlockEverything` walks the campus, each building and each floor, then clears all three lock
' settings and releases frozen ids. The load methods fetch an XML string from the service and show
' a busy indicator while it is parsed into the toolbox items. They mark the item saved and hide
' the indicator afterwards. The building loads and the added-campus load set
' `GlobalFunctions.DoMonitorBuildingFloorChanges` to False while parsing and back to True
' afterwards; the two added-item loads also restore it and hide the indicator before rethrowing a
' parse failure.
Imports TalroTia.RENTETORWebService
Imports System.Xml
Imports TalroTia.Common
Imports System.IO
Imports System.ComponentModel

Partial Public Class ProjectData
    Implements INotifyPropertyChanged


#Region "New Locking Stuff"

    ''' <summary>
    ''' UnLocks a floor and removes the floor from the lockedSettings if it is saved as a setting.
    ''' </summary>
    Public Function UnlockFloor(ftbi As FloorToolBoxItem) As Boolean
        Try
            ftbi.Stop_LockedUpdateTimer()
            ' The key is user id, project id, building id and map id joined by commas, for example
            ' "7,3,12,2". A stored entry must equal this text exactly to be removed.
            Dim s As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & ftbi.ParentBuilding.BuildingId & "," & ftbi.MapId

            'remove session item. (the one I am reloading)
            If Not String.IsNullOrEmpty(My.Settings.LockedFloors) AndAlso My.Settings.LockedFloors.Contains(";") Then

                Dim bFound As Boolean = False

                ' Every entry that differs from s is kept, so duplicate copies of s are all
                ' dropped. Example: "7,3,12,2;7,3,12,5" with s = "7,3,12,2" leaves one entry,
                ' which the single-item branch stores without a separator.
                Dim arr() As String = My.Settings.LockedFloors.Split(";"c)
                Dim arrList As New List(Of String)

                For Each str As String In arr

                    If str <> s Then
                        arrList.Add(str)
                    End If

                Next

                ' The list is empty only when every piece equals s, for example
                ' "7,3,12,2;7,3,12,2".
                If arrList.Count = 0 Then '//shouldn't happen.
                    My.Settings.LockedFloors = String.Empty
                ElseIf arrList.Count = 1 Then
                    My.Settings.LockedFloors = arrList.Item(0)
                ElseIf arrList.Count > 1 Then
                    ' Rebuilds the setting by appending to it directly, with ';' placed only
                    ' between entries, so the result has no leading or trailing separator.
                    My.Settings.LockedFloors = String.Empty
                    For i = 0 To arrList.Count - 1
                        If i > 0 Then
                            My.Settings.LockedFloors &= ";"
                        End If

                        My.Settings.LockedFloors &= arrList.Item(i)
                    Next

                End If

            Else '//no ';'  (only one item)
                ' With zero or one entry, the entry is cleared only when it equals s. An unrelated
                ' lone entry is left unchanged.
                If My.Settings.LockedFloors = s Then My.Settings.LockedFloors = String.Empty
            End If



            ' The settings are saved before the service call, so the local entry is gone even if
            ' the service then fails.
            My.Settings.Save()

            ' The method returns whatever the service reports; False is passed as the final
            ' argument for this floor's ids. Any exception, local or remote, makes the method
            ' return False.
            Return _RENTETORWebService.UpdateFloorLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, ftbi.ParentBuilding.BuildingId, ftbi.MapId, False)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the service for the lock status of a floor in the current project. A failing call
    ''' returns Nothing, so callers must check for Nothing before reading IsLocked.
    ''' </summary>
    Public Function GetFloorLockStatus(BuildingID As Integer, FloorID As Integer) As RENTETORWebService.LockStatus
        Try
            Return _RENTETORWebService.GetFloorLockStatus(GlobalFunctions.PID, BuildingID, FloorID)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' A campus, building or floor is unlocked only when it has a lock status, is locked, and the
    ''' current user can edit it.
    ''' </summary>
    Public Sub UnlockEverything()

        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus) AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.IsLocked AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then

                UnlockCampus(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap)
            End If
        End If


        ' Without a buildings toolbox the method returns here, before the lock settings are
        ' cleared and before frozen ids are released.
        If IsNothing(BuildingsAndFloorsToolBox) Then

            Exit Sub
        End If

        For Each o In Me.BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf o Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = o

                If Not IsNothing(btbi.LockStatus) AndAlso btbi.LockStatus.IsLocked AndAlso btbi.CanCurrentUserEdit Then

                    ' A failure on one building is swallowed so the remaining buildings and floors
                    ' are still processed.
                    Try
                        UnlockBuilding(btbi)
                    Catch ex As Exception

                    End Try
                End If

                ' The floors are checked even when their building was not locked or failed to
                ' unlock.
                For Each o2 In btbi.FloorsStackPanel.Children
                    If TypeOf o2 Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = o2

                        If Not IsNothing(ftbi.LockStatus) AndAlso ftbi.LockStatus.IsLocked AndAlso ftbi.CanCurrentUserEdit Then

                            Try
                                UnlockFloor(ftbi)
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                Next

            End If
        Next

        ' All three lock settings are cleared whatever the outcome of the individual unlock calls.
        My.Settings.LockedFloors = String.Empty
        My.Settings.LockedCampusMaps = String.Empty
        My.Settings.LockedBuildings = String.Empty
        My.Settings.Save()

        UnFreezeIds()
    End Sub

    ''' <summary>
    ''' Building ids are released in the first loop, and only then are each building's frozen floor
    ''' ids released. Floor pushes pass the building id as the parent id.
    ''' </summary>
    Private Sub UnFreezeIds()
        ' Frozen ids are pushed back as released. Buildings pass -1 as the parent id.
        Dim filterItems = From f As IdInfo In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds Where f.frozen

        For Each item As IdInfo In filterItems
            GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, item.id, False)
        Next


        For Each item As Object In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children 'let's not loop through the floors until the buildings are done.

            If TypeOf item Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = item

                Dim filterFloorItems = From f As IdInfo In btbi.AllowedFloorIds Where f.frozen

                For Each item2 In filterFloorItems
                    GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, CInt(btbi.BuildingId), item2.id, False)

                Next

            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Handles another user's saved changes to a building. Only the name, the elevator groups and
    ''' the entrances are refreshed from the XML; the floors already shown are not rebuilt.
    ''' </summary>
    Public Sub LoadUpdatedBuilding(btbi As BuildingToolBoxItem)

        Dim msg As String = btbi.BuildingName

        ' The check ignores case. A building named "North" gives "building 'North'", while "Main
        ' Building" gives "'Main Building'".
        If Not msg.ToLower.Contains("building") Then

            msg = "building '" & msg & "'"
        Else

            msg = "'" & msg & "'"
        End If

        'let's load everything up again. 
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(btbi.LockStatus.LockedByName & " has saved changes to " & msg & ".")

        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(msg & " is reloading.")

        Dim s As String = ""

        ' A failed fetch hides the indicator and returns without marking the building saved.
        Try
            s = _RENTETORWebService.GetBuilding(GlobalFunctions.PID, btbi.BuildingId)
        Catch ex As Exception
            HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
            Exit Sub
        End Try

        ' An empty response skips parsing, yet the building is still marked saved below.
        If Not String.IsNullOrEmpty(s) Then

            GlobalFunctions.DoMonitorBuildingFloorChanges = False

            'LoadBuildingFromString
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(s)

            ' Takes the first building element anywhere in the document; its name attribute is
            ' read without a null check.
            Dim xmlBuilding As XmlNode = xmlDoc.SelectSingleNode("//building")
            btbi.BuildingName = xmlBuilding.Attributes("name").Value

            ' Offsets are computed from the building's current floors before the elevator groups
            ' that use them are loaded.
            Dim offsetList As List(Of FloorOffset) = GetOffsetsList(btbi)

            LoadElevatorGroupsFromXmlDocument(xmlDoc, btbi.BuildingName, btbi.BuildingId, offsetList)
            LoadBuildingEntrances(btbi, xmlDoc)

            GlobalFunctions.DoMonitorBuildingFloorChanges = True

        End If
        btbi.IsBuildingSaved = True
        Console.WriteLine("LoadUpdatedBuilding() Finished!")

        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

    End Sub

    ''' <summary>
    ''' Builds the floors of a building another user added. A failed fetch is swallowed and leaves s
    ''' empty, so no floors are added but the building is still marked saved.
    ''' </summary>
    Public Sub LoadAddedBuilding(btbi As BuildingToolBoxItem, AddedByUserName As String)

        'let's load everything up again. 
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new building.")

        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(AddedByUserName & "'s new building is loading.")

        Dim s As String = ""
        Try
            s = _RENTETORWebService.GetBuilding(GlobalFunctions.PID, btbi.BuildingId)
        Catch ex As Exception

        End Try

        If Not String.IsNullOrEmpty(s) Then

            GlobalFunctions.DoMonitorBuildingFloorChanges = False
            Try

            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(s)

            Dim xmlBuilding As XmlNode = xmlDoc.SelectSingleNode("//building")
            btbi.BuildingName = xmlBuilding.Attributes("name").Value

            If Not IsNothing(xmlBuilding.Attributes("DataBaseId")) Then
                btbi.DataBaseId = xmlBuilding.Attributes("DataBaseId").Value
            End If

            For Each xmlNode As XmlNode In xmlBuilding.ChildNodes
                If xmlNode.Name = "floor" Then

                    ' Each floor element produces a new floor item. IsNewFloor is set to False
                    ' because its content comes from the server.
                    Dim ftbi As FloorToolBoxItem = btbi.AddFloor(False)

                    ftbi.MyGraphPanel.IsNewFloor = False

                    If Not IsNothing(xmlNode.Attributes("id")) Then
                        ftbi.MapID = xmlNode.Attributes("id").Value
                    Else

                        ' When the id attribute is missing, FloorCount + 1 is used instead; a
                        ' count of 3 gives map id 4.
                        ftbi.MapID = btbi.FloorCount + 1
                    End If

                    ftbi.FloorName = xmlNode.Attributes("name").Value
                    ftbi.FloorNumber = CInt(xmlNode.Attributes("floorNum").Value)
                    For Each xmlNode1 As XmlNode In xmlNode.ChildNodes
                        If xmlNode1.Name = "map" Then
                            ' The map, nodes and edges children are handled in document order.
                            ' DoEvents runs before each node or edge so the window keeps
                            ' responding during long loads.
                            DownloadMap(ftbi, xmlNode1.Attributes("path").Value)
                        ElseIf xmlNode1.Name = "nodes" Then
                            For i = 0 To xmlNode1.ChildNodes.Count - 1
                                GlobalFunctions.DoEvents()
                                AddNode(ftbi, xmlNode1.ChildNodes(i))
                            Next
                        ElseIf xmlNode1.Name = "edges" Then
                            For i = 0 To xmlNode1.ChildNodes.Count - 1
                                'LoadEdge
                                GlobalFunctions.DoEvents()

                                AddArc(ftbi, xmlNode1.ChildNodes(i))

                            Next
                        End If
                    Next
                End If
            Next

            ' Offsets are taken only after every floor element has been turned into a floor item.
            Dim offsetList As List(Of FloorOffset) = GetOffsetsList(btbi)

            LoadElevatorGroupsFromXmlDocument(xmlDoc, btbi.BuildingName, btbi.BuildingId, offsetList)
            LoadBuildingEntrances(btbi, xmlDoc)

            Catch
                ' On any parse error, monitoring is restored and the indicator hidden before
                ' rethrowing. IsBuildingSaved is then not set.
                GlobalFunctions.DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try

            GlobalFunctions.DoMonitorBuildingFloorChanges = True

        End If
        btbi.IsBuildingSaved = True
        Console.WriteLine("LoadAddedBuilding(" & btbi.BuildingId & "." & btbi.BuildingName & ") Finished!")


        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

    End Sub

    ''' <summary>
    ''' Removes this building's old entrances from the global list, then rebuilds them from every
    ''' BuildingEntrance element in the whole document.
    ''' </summary>
    Private Sub LoadBuildingEntrances(btbi As BuildingToolBoxItem, xmlDoc As XmlDocument)

        For i = btbi.BuildingEntrances.Count - 1 To 0 Step -1
            GlobalFunctions.BuildingEntrances.Remove(btbi.BuildingEntrances(i))
        Next

        btbi.BuildingEntrances.Clear()

        Dim highestId As Integer = -1
        Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes("//BuildingEntrance")
        If Not IsNothing(xmlNodeList) Then

            ' With no entrance elements, the building is left with none.
            If xmlNodeList.Count = 0 Then
                Exit Sub
            End If

            For Each node As XmlNode In xmlNodeList
                Dim BuildingEntrance As New BuildingEntrance

                If Not IsNothing(node.Attributes("ID")) Then
                    BuildingEntrance.ID = node.Attributes("ID").Value
                End If

                ' Keeps ids strictly increasing in document order. Ids 3, 3, 1 become 3, 4, 5. An
                ' element without an ID keeps the new object's starting value and then follows the
                ' same rule.
                If BuildingEntrance.ID <= highestId Then
                    BuildingEntrance.ID = highestId + 1
                End If

                highestId = BuildingEntrance.ID

                If Not IsNothing(node.Attributes("Name")) Then
                    BuildingEntrance.Name = node.Attributes("Name").Value
                End If

                Dim campusWaypoint As String = ""
                If Not IsNothing(node.Attributes("CampusNode")) Then
                    campusWaypoint = node.Attributes("CampusNode").Value

                End If

                ' A campus waypoint is matched by comparing each campus node's Point.ToString with
                ' the stored text, and the first match wins. With no match or no campus map,
                ' CampusWaypoint stays unset.
                If Not String.IsNullOrEmpty(campusWaypoint) AndAlso Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then

                    For Each nc As EllipseControl In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children

                        If nc.Point.ToString = campusWaypoint Then
                            BuildingEntrance.CampusWaypoint = nc
                            Exit For
                        End If
                    Next
                End If
                BuildingEntrance.Building = btbi

                ' floorNum stays 0 when the FloorNumber attribute is missing, so such an entrance
                ' binds to a floor numbered 0 if one exists.
                Dim floorNum As Integer

                If Not IsNothing(node.Attributes("FloorNumber")) Then
                    floorNum = CInt(node.Attributes("FloorNumber").Value)
                End If

                ' The first floor with a matching number is used. The entrance is still added to
                ' the global list when no floor matches, with Floor unset.
                For Each o In btbi.FloorsStackPanel.Children
                    If TypeOf o Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = o
                        If ftbi.FloorNumber = floorNum Then

                            BuildingEntrance.Floor = ftbi

                            Dim floorWaypoint As String = ""
                            If Not IsNothing(node.Attributes("FloorNode")) Then
                                floorWaypoint = node.Attributes("FloorNode").Value
                            End If

                            ' An empty floor waypoint leaves Floor set and FloorWaypoint unset.
                            If String.IsNullOrEmpty(floorWaypoint) Then
                                Exit For
                            End If

                            For Each nc As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
                                If nc.Point.ToString = floorWaypoint Then
                                    BuildingEntrance.FloorWaypoint = nc
                                    Exit For
                                End If
                            Next

                            Exit For
                        End If
                    End If
                Next

                GlobalFunctions.BuildingEntrances.Add(BuildingEntrance)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Reloads the campus after another user saved it. A fetch error shows a message and leaves the
    ''' campus unmarked; an empty but successful response keeps the old graph and still marks it
    ''' saved.
    ''' </summary>
    Public Sub LoadUpdatedCampus(cmtbi As CampusMapToolBoxItem)
        'let's load everything up again. 

        HomeWindow2.Instance.InfoBarControl1.ShowInfo(cmtbi.LockStatus.LockedByName & " has saved changes to the 'Campus Map'.")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator("'Campus Map' is reloading.")

        Dim s As String = ""
        Dim fetched As Boolean = True
        Try
            s = _RENTETORWebService.GetCampus(GlobalFunctions.PID)
        Catch ex As Exception
            fetched = False
            HomeWindow2.Instance.InfoBarControl1.ShowError("'Campus Map' could not be reloaded: " & ex.Message)
        End Try

        ' The graph panel is replaced only when there is content to load into it.
        If Not String.IsNullOrEmpty(s) Then

            'delete the Graph Panel
            cmtbi.ApplyNewGraphPanel()

            'LoadBuildingFromString
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(s)

            Dim xmlCampus As XmlNode = xmlDoc.SelectSingleNode("//Campus")

            For Each xmlNode As XmlNode In xmlCampus.ChildNodes
                If xmlNode.Name = "map" Then
                    DownloadMap(cmtbi, xmlNode.Attributes("path").Value)
                ElseIf xmlNode.Name = "nodes" Then
                    For i = 0 To xmlNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()

                        AddNode(cmtbi, xmlNode.ChildNodes(i))

                    Next
                ElseIf xmlNode.Name = "edges" Then
                    For i = 0 To xmlNode.ChildNodes.Count - 1
                        'LoadEdge
                        GlobalFunctions.DoEvents()

                        AddArc(cmtbi, xmlNode.ChildNodes(i))
                    Next
                End If
            Next
        End If
        ' A failed fetch loaded nothing, so the campus is not marked saved.
        If fetched Then cmtbi.IsCampusSaved = True
        Console.WriteLine("LoadUpdatedCampus() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

        ' If this campus had been force-closed and nothing is shown in the graph area, the marker
        ' is cleared and the campus is selected again. Otherwise the marker is cleared only when
        ' it points at this campus.
        If Not IsNothing(GlobalFunctions.ForceClosedCampus) AndAlso GlobalFunctions.ForceClosedCampus Is cmtbi AndAlso HomeWindow2.Instance.GraphGrid.Children.Count = 0 Then
            GlobalFunctions.ForceClosedCampus = Nothing

            cmtbi.IsSelected = True
        ElseIf GlobalFunctions.ForceClosedCampus Is cmtbi Then
            GlobalFunctions.ForceClosedCampus = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Loads a campus another user added. A fetch error is shown, but the campus is still marked
    ''' saved with nothing loaded.
    ''' </summary>
    Public Sub LoadAddedCampus(cmtbi As CampusMapToolBoxItem, AddedByUserName As String)
        'let's load everything up again. 
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new 'Campus Map'.")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator("'Campus Map' is loading.")

        Dim s As String = ""
        Try
            s = _RENTETORWebService.GetCampus(GlobalFunctions.PID)
        Catch ex As Exception
            HomeWindow2.Instance.InfoBarControl1.ShowError("The new 'Campus Map' could not be loaded: " & ex.Message)
        End Try

        If Not String.IsNullOrEmpty(s) Then

            GlobalFunctions.DoMonitorBuildingFloorChanges = False
            Try
            cmtbi.MyGraphPanel.IsNewFloor = False

            'LoadBuildingFromString
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(s)

            Dim xmlCampus As XmlNode = xmlDoc.SelectSingleNode("//Campus")

            ' DataBaseId is converted with CInt; a non-numeric value throws into the handler,
            ' which restores monitoring and the indicator before rethrowing.
            If Not IsNothing(xmlCampus.Attributes("DataBaseId")) Then
                cmtbi.DataBaseId = CInt(xmlCampus.Attributes("DataBaseId").Value)
            End If

            For Each xmlNode As XmlNode In xmlCampus.ChildNodes
                If xmlNode.Name = "map" Then
                    DownloadMap(cmtbi, xmlNode.Attributes("path").Value)
                ElseIf xmlNode.Name = "nodes" Then
                    For i = 0 To xmlNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddNode(cmtbi, xmlNode.ChildNodes(i))
                    Next
                ElseIf xmlNode.Name = "edges" Then
                    For i = 0 To xmlNode.ChildNodes.Count - 1
                        'LoadEdge
                        GlobalFunctions.DoEvents()

                        AddArc(cmtbi, xmlNode.ChildNodes(i))

                    Next
                End If
            Next
            Catch
                GlobalFunctions.DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try
            GlobalFunctions.DoMonitorBuildingFloorChanges = True

        End If
        cmtbi.IsCampusSaved = True
        Console.WriteLine("LoadAddedCampus() Finished!")

        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

    End Sub


End Class
