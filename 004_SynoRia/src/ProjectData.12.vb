' Manages edit locks and reserved ("frozen") ids for the current project's campus map, buildings
' and floors, and reloads a building or the campus map after another user saves or adds one.
' Floor, building and campus locks are kept in two places: semicolon-separated keys in
' My.Settings, and records on AltMsgService, which UnlockFloor updates one after the other.
' UnlockEverything, UpdateLockedTimeForAllLockedItems and UpdateFreezeTimeForAllFrozenIds walk the
' same tree: the campus map, then each BuildingToolBoxItem in BuildingsStackPanel and each
' FloorToolBoxItem in its FloorsStackPanel. The building reload methods fetch XML from
' _RENTETORWebService, switch DoMonitorBuildingFloorChanges off while they rebuild the toolbox
' item, and show a busy indicator throughout.
Imports SynoRia.TwoD
Imports System.ComponentModel
Imports SynoRia.RENTETORWebService
Imports System.Xml
Imports System.IO
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports Ionic.Zip
Imports Xceed.Wpf.Toolkit
Imports SynoRia.ApplicationServices

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "Locking Buildings, Floors, And The Campus Map"


    ''' <summary>
    ''' Removes this floor's entry from the LockedFloors setting, saves it, then records the
    ''' unlock on the service. Returns False if the service step or the local step fails, and by
    ''' then the timer is already stopped.
    ''' </summary>
    Public Function UnlockFloor(ByVal ftbi As FloorToolBoxItem) As Boolean
        Try
            ftbi.Stop_LockedUpdateTimer()
            ' Key format is user id, project id, building id and map id joined by commas, e.g.
            ' "7,3,12,2"; an entry in LockedFloors is removed only when it matches this text
            ' exactly.
            Dim LockedItemInfoStr As String = UserInfo.id & "," & PID & "," & ftbi.ParentBuilding.BuildingId & "," & ftbi.MapID

            ' The setting is split only when it holds two or more entries. A single entry is
            ' cleared in the Else branch when it equals this floor's key.
            If Not String.IsNullOrEmpty(My.Settings.LockedFloors) AndAlso My.Settings.LockedFloors.Contains(";") Then
                ' Every entry equal to the key is dropped, so duplicates go too:
                ' "7,3,12,2;7,3,12,5" with key "7,3,12,2" leaves the list ["7,3,12,5"].
                Dim split() As String = My.Settings.LockedFloors.Split(";"c)
                Dim list As New List(Of String)
                For Each s In split
                    If s <> LockedItemInfoStr Then
                        list.Add(s)
                    End If
                Next
                ' The remaining entries are written back: none gives an empty setting, one is
                ' stored as is, and several are joined with ";" and no trailing separator.
                If list.Count = 0 Then
                    My.Settings.LockedFloors = String.Empty
                ElseIf list.Count = 1 Then
                    My.Settings.LockedFloors = list(0)
                ElseIf list.Count > 1 Then
                    ' Starting from empty lets the loop put ";" only between entries, so
                    ' ["a","b","c"] becomes "a;b;c".
                    My.Settings.LockedFloors = String.Empty
                    For i = 0 To list.Count - 1
                        If i > 0 Then
                            My.Settings.LockedFloors &= ";"
                        End If
                        My.Settings.LockedFloors &= list(i)
                    Next
                End If
            Else
                If My.Settings.LockedFloors = LockedItemInfoStr Then My.Settings.LockedFloors = String.Empty
            End If
            ' Saved before the service call, so the local entry stays removed even when the
            ' service step then fails and the function returns False.
            My.Settings.Save()

            ' Update the database
            Try
                ' The service record uses the same project, building and map ids as the settings
                ' key.
                HomeWindow2.Instance.AltMsgService.InsertLockedItem(PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, 2, False, UserInfo.id, UserInfo.firstname)

                ' The status is built locally, not read back from the service, and pushed to the
                ' floor item so its display shows the release at once; only LastUpdated comes from
                ' a service call.
                Dim status As New LockStatus
                status.IsLocked = False
                status.LockedById = UserInfo.id
                status.LockedByName = UserInfo.firstname
                status.LockedAsOf = Now
                status.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, 2)
                ftbi.RefreshLockedStatus(status)

            Catch ex As Exception
                ' An exception from either service call ends up here, after the setting has
                ' already been saved.
                Return False
            End Try


            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function GetFloorLockStatus(ByVal BuildingID As Integer, ByVal FloorID As Integer) As LockStatus
        Try
            HomeWindow2.Instance.GetLockedItems()
            Dim state As New LockStatus

            Return state
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Releases each lock the current user holds and can edit: the campus map first, then each
    ''' building followed by its floors. Each building and floor unlock has its own Try, so one
    ''' failure does not stop the rest. The settings and frozen ids are cleared only when
    ''' BuildingsAndFloorsToolBox exists.
    ''' </summary>
    Public Sub UnlockEverything()
        ' Unlock the campus Map:
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) AndAlso Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus) AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.IsLocked AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
            UnlockCampus(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap)
        End If
        If Not IsNothing(BuildingsAndFloorsToolBox) Then
            For Each child As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim btbi1 As BuildingToolBoxItem = child
                    If Not IsNothing(btbi1.LockStatus) AndAlso btbi1.LockStatus.IsLocked AndAlso btbi1.CanCurrentUserEdit Then
                        Try
                            UnlockBuilding(btbi1)
                        Catch ex As Exception
                        End Try
                    End If
                    ' Floors are visited for every building, whether or not the building itself
                    ' was locked.
                    For Each f_Child As Object In btbi1.FloorsStackPanel.Children
                        If TypeOf f_Child Is FloorToolBoxItem Then
                            Dim ftbi1 As FloorToolBoxItem = f_Child
                            If Not IsNothing(ftbi1.LockStatus) AndAlso ftbi1.LockStatus.IsLocked AndAlso ftbi1.CanCurrentUserEdit Then
                                Try
                                    UnlockFloor(ftbi1)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
            Try
                ' A failure here is ignored so that the settings below are still cleared.
                HomeWindow2.Instance.AltMsgService.ReleaseAllUsedFloorNumbers(UserInfo.id, PID)
            Catch ex As Exception
            End Try
            ' All three settings are emptied whether or not each individual unlock above
            ' succeeded.
            My.Settings.LockedFloors = String.Empty
            My.Settings.LockedCampusMaps = String.Empty
            My.Settings.LockedBuildings = String.Empty
            My.Settings.Save()
            ' Runs last and outside any Try, so an exception from its service call reaches the
            ' caller after the settings are already saved.
            UnFreezeIds()
        End If

    End Sub
    ''' <summary>
    ''' Repeats the lock call for each campus map, building and floor this user already holds and
    ''' can edit, using the same traversal and filters as UnlockEverything; unlike that method it
    ''' does not touch the settings or the frozen ids.
    ''' </summary>
    Public Sub UpdateLockedTimeForAllLockedItems()
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) AndAlso Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus) AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.LockStatus.IsLocked AndAlso HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
            LockCampus(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap)
        End If
        If Not IsNothing(BuildingsAndFloorsToolBox) Then
            For Each child As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim btbi1 As BuildingToolBoxItem = child
                    If Not IsNothing(btbi1.LockStatus) AndAlso btbi1.LockStatus.IsLocked AndAlso btbi1.CanCurrentUserEdit Then
                        Try
                            LockBuilding(btbi1)
                        Catch ex As Exception
                        End Try
                    End If
                    For Each f_Child As Object In btbi1.FloorsStackPanel.Children
                        If TypeOf f_Child Is FloorToolBoxItem Then
                            Dim ftbi1 As FloorToolBoxItem = f_Child
                            If Not IsNothing(ftbi1.LockStatus) AndAlso ftbi1.LockStatus.IsLocked AndAlso ftbi1.CanCurrentUserEdit Then
                                Try
                                    LockFloor(ftbi1)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls PushItemIdUsed with True for each building and floor flagged IsNew. Buildings pass -1
    ''' in the slot where floors pass their parent's BuildingId. Every building's floors are
    ''' checked, whether the building is new or not, and each call's exception is swallowed.
    ''' </summary>
    Public Sub UpdateFreezeTimeForAllFrozenIds()
        If Not IsNothing(BuildingsAndFloorsToolBox) Then
            For Each child As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim btbi1 As BuildingToolBoxItem = child
                    If btbi1.IsNew Then
                        Try
                            CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, btbi1.BuildingId, True)
                        Catch ex As Exception
                        End Try
                    End If
                    For Each f_Child As Object In btbi1.FloorsStackPanel.Children
                        If TypeOf f_Child Is FloorToolBoxItem Then
                            Dim ftbi1 As FloorToolBoxItem = f_Child
                            If ftbi1.IsNew Then
                                Try
                                    CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, ftbi1.ParentBuilding.BuildingId, ftbi1.MapID, True)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes all of this user's frozen ids for the project on the service, then calls
    ''' PushItemIdUsed with False for each building id and floor id marked frozen in the allowed-id
    ''' lists. Both lists are reached through HomeWindow2's toolbox, not through
    ''' BuildingsAndFloorsToolBox.
    ''' </summary>
    Private Sub UnFreezeIds()
        HomeWindow2.Instance.AltMsgService.DeleteAllFrozenIds(UserInfo.id, PID)
        For Each id In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.frozen)
            CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, id.id, False)
        Next
        For Each child As Object In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
            If TypeOf child Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = child
                For Each id In btbi.AllowedFloorIds.Where(Function(ii) ii.frozen)
                    CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, btbi.BuildingId, id.id, False)
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reloads a building that another user saved. From the XML it takes only the building name,
    ''' the elevator groups and the entrances; floors already in the item are not rebuilt here.
    ''' </summary>
    Public Sub LoadUpdatedBuilding(ByVal btbi As BuildingToolBoxItem)


        Dim name As String = btbi.BuildingName
        ' The check ignores case: "North Wing" becomes "building 'North Wing'", while "Main
        ' Building" becomes "'Main Building'".
        If Not name.ToLower.Contains("building") Then
            name = "building '" & name & "'"
        Else
            name = "'" & name & "'"
        End If
        ' The saver's name is taken from LockStatus.LockedByName, so LockStatus must be set when
        ' this is called.
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(btbi.LockStatus.LockedByName & " has saved changes to " & name & ".")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(name & " is reloading.")

        ' A failed fetch hides the indicator and returns before IsBuildingSaved is set.
        Dim xmlString As String = ""
        ' A failed fetch hides the indicator and returns without marking the building saved.
        Try
            xmlString = _RENTETORWebService.GetBuilding(PID, btbi.BuildingId)
        Catch ex As Exception
            HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
            Exit Sub
        End Try
        If Not String.IsNullOrEmpty(xmlString) Then
            ' Monitoring is off while the name, elevator groups and entrances are replaced, and is
            ' switched back on once they are loaded.
            DoMonitorBuildingFloorChanges = False

            Dim xmlDoc As New XmlDocument
            Dim fileElement As XmlNode

            xmlDoc.LoadXml(xmlString)
            fileElement = xmlDoc.SelectSingleNode("//building")

            ' The offsets list is built after the rename, and the loader gets the new name
            ' together with it.
            btbi.BuildingName = fileElement.Attributes("name").Value
            Dim offsets As List(Of FloorOffset) = GetOffsetsList(btbi)
            LoadElevatorGroupsFromXmlDocument(xmlDoc, btbi.BuildingName, btbi.BuildingId, offsets)

            LoadBuildingEntrances(btbi, xmlDoc)

            DoMonitorBuildingFloorChanges = True
        End If

        ' An empty response skips loading but still marks the building saved.
        btbi.IsBuildingSaved = True

        System.Console.WriteLine("LoadUpdatedBuilding() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
    End Sub
    ''' <summary>
    ''' Builds a newly added building's floors, nodes and edges from the server XML. A fetch
    ''' exception is swallowed and leaves the string empty, so the building is then marked saved
    ''' with no floors loaded.
    ''' </summary>
    Public Sub LoadAddedBuilding(ByVal btbi As BuildingToolBoxItem, AddedByUserName As String)
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new building.")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(AddedByUserName & "'s new building is loading.")

        Dim xmlString As String = ""
        Try
            xmlString = _RENTETORWebService.GetBuilding(PID, btbi.BuildingId)
        Catch ex As Exception
        End Try
        If Not String.IsNullOrEmpty(xmlString) Then
            DoMonitorBuildingFloorChanges = False
            ' On any parsing or loading error the Catch turns monitoring back on and hides the
            ' indicator before rethrowing; IsBuildingSaved is not set on that path.
            Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(xmlString)
            Dim BuildingNode As XmlNode = xmlDoc.SelectSingleNode("//building")
            btbi.BuildingName = BuildingNode.Attributes("name").Value
            If Not IsNothing(BuildingNode.Attributes("DataBaseId")) Then
                btbi.DataBaseId = BuildingNode.Attributes("DataBaseId").Value
            End If

            For Each child As XmlNode In BuildingNode.ChildNodes
                If child.Name = "floor" Then
                    ' Floors created here come from the server, so their graph panels are marked
                    ' as not new.
                    Dim NewFloor As FloorToolBoxItem = btbi.AddFloor(False)
                    NewFloor.MyGraphPanel.IsNewFloor = False
                    If Not IsNothing(child.Attributes("id")) Then
                        NewFloor.MapID = child.Attributes("id").Value
                    Else
                        ' With no id attribute, MapID falls back to FloorCount + 1; a count of 3
                        ' gives 4.
                        NewFloor.MapID = btbi.FloorCount + 1
                    End If
                    ' The name and floorNum attributes are read without a check; if either is
                    ' missing the exception goes to the Catch below.
                    NewFloor.FloorName = child.Attributes("name").Value
                    NewFloor.FloorNumber = child.Attributes("floorNum").Value
                    For Each propertyNode As XmlNode In child.ChildNodes
                        If propertyNode.Name = "map" Then
                            DownloadMap(NewFloor, propertyNode.Attributes("path").Value)
                        ElseIf propertyNode.Name = "nodes" Then
                            For i = 0 To propertyNode.ChildNodes.Count - 1
                                ' DoEvents between additions lets the UI process messages while
                                ' long node and edge lists load.
                                DoEvents()
                                AddNode(NewFloor, propertyNode.ChildNodes(i))
                            Next
                        ElseIf propertyNode.Name = "edges" Then
                            For i = 0 To propertyNode.ChildNodes.Count - 1
                                DoEvents()
                                AddArc(NewFloor, propertyNode.ChildNodes(i))
                            Next
                        End If
                    Next
                End If
            Next
            ' Elevator groups and entrances are loaded after every floor exists, because entrances
            ' are matched to floors by FloorNumber and to waypoints by node position.
            Dim offsets As List(Of FloorOffset) = GetOffsetsList(btbi)
            LoadElevatorGroupsFromXmlDocument(xmlDoc, btbi.BuildingName, btbi.BuildingId, offsets)
            LoadBuildingEntrances(btbi, xmlDoc)
            Catch
                DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try
            DoMonitorBuildingFloorChanges = True
        End If


        btbi.IsBuildingSaved = True

        System.Console.WriteLine("LoadAddedBuilding(" & btbi.BuildingId & "." & btbi.BuildingName & ") Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
    End Sub

    ''' <summary>
    ''' Replaces the building's entrances in both the global list and the item's own list, then
    ''' rebuilds them from every BuildingEntrance element in the document.
    ''' </summary>
    Private Sub LoadBuildingEntrances(ByVal btbi As BuildingToolBoxItem, ByVal xmlDoc As XmlDocument)
        ' Each of the item's entrances is removed from the global list first; the item's list is
        ' cleared only afterwards.
        For i = btbi.BuildingEntrances.Count - 1 To 0 Step -1
            GlobalFunctions.BuildingEntrances.Remove(btbi.BuildingEntrances(i))
        Next
        btbi.BuildingEntrances.Clear()
        Dim MaxID As Integer = -1
        Dim beNodes As XmlNodeList = xmlDoc.SelectNodes("//BuildingEntrance")
        If Not IsNothing(beNodes) AndAlso beNodes.Count <> 0 Then
            For Each be As XmlNode In beNodes
                Dim BuildingEnterence As New BuildingEntrance
                If Not IsNothing(be.Attributes("ID")) Then
                    BuildingEnterence.ID = be.Attributes("ID").Value
                End If
                ' IDs are forced to increase in document order: any ID not above the previous one
                ' becomes previous + 1, so 5, 3, 9 becomes 5, 6, 9.
                If BuildingEnterence.ID <= MaxID Then
                    BuildingEnterence.ID = MaxID + 1
                End If
                MaxID = BuildingEnterence.ID
                If Not IsNothing(be.Attributes("Name")) Then
                    BuildingEnterence.Name = be.Attributes("Name").Value
                End If
                Dim campus As String = ""
                If Not IsNothing(be.Attributes("CampusNode")) Then
                    campus = be.Attributes("CampusNode").Value
                End If
                If Not String.IsNullOrEmpty(campus) Then
                    If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                        For Each ec As EllipseControl In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children
                            ' The campus waypoint is the first node whose Point.ToString equals
                            ' the CampusNode text; with no match it stays unset.
                            If ec.Point.ToString = campus Then
                                BuildingEnterence.CampusWaypoint = ec
                                Exit For
                            End If
                        Next
                    End If
                End If

                BuildingEnterence.Building = btbi
                ' FloorNumber stays 0 when the attribute is missing, so such an entrance attaches
                ' to a floor numbered 0 if one exists.
                Dim FloorNumber As Integer
                If Not IsNothing(be.Attributes("FloorNumber")) Then
                    FloorNumber = be.Attributes("FloorNumber").Value
                End If
                ' Only the first floor with a matching number is used, and the floor waypoint is
                ' searched only among that floor's nodes.
                For Each o As Object In btbi.FloorsStackPanel.Children
                    If TypeOf o Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = o
                        If ftbi.FloorNumber = FloorNumber Then
                            BuildingEnterence.Floor = ftbi
                            Dim flr As String = ""
                            If Not IsNothing(be.Attributes("FloorNode")) Then
                                flr = be.Attributes("FloorNode").Value
                            End If
                            If Not String.IsNullOrEmpty(flr) Then
                                For Each ec As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
                                    If ec.Point.ToString = flr Then
                                        BuildingEnterence.FloorWaypoint = ec
                                        Exit For
                                    End If
                                Next
                            End If
                            Exit For
                        End If
                    End If
                Next
                ' The entrance is added even when no floor or waypoint matched.
                GlobalFunctions.BuildingEntrances.Add(BuildingEnterence)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reloads the campus map after another user saves it. Unlike the building reload, a fetch
    ''' failure is reported through ShowError and the campus is left unsaved. The graph panel is
    ''' replaced only when XML arrived, before the map, nodes and edges are added to it.
    ''' </summary>
    Public Sub LoadUpdatedCampus(ByVal cmtbi As CampusMapToolBoxItem)
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(cmtbi.LockStatus.LockedByName & " has saved changes to the 'Campus Map'.")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator("'Campus Map' is reloading.")
        Dim xmlString As String = ""
        Dim fetched As Boolean = True
        Try
            xmlString = _RENTETORWebService.GetCampus(PID)
        Catch ex As Exception
            fetched = False
            HomeWindow2.Instance.InfoBarControl1.ShowError("'Campus Map' could not be reloaded: " & ex.Message)
        End Try
        If Not String.IsNullOrEmpty(xmlString) Then
            cmtbi.ApplyNewGraphPanel()
            Dim xmlDoc As New XmlDocument
            Dim fileElement As XmlNode

            xmlDoc.LoadXml(xmlString)
            ' The element name here is capitalised, unlike "//building" in the building loaders.
            fileElement = xmlDoc.SelectSingleNode("//Campus")

            For Each child As XmlNode In fileElement.ChildNodes 'if it is a node/map/arc
                If child.Name = "map" Then
                    DownloadMap(cmtbi, child.Attributes("path").Value)
                ElseIf child.Name = "nodes" Then
                    For i = 0 To child.ChildNodes.Count - 1
                        DoEvents()
                        AddNode(cmtbi, child.ChildNodes(i))
                    Next
                ElseIf child.Name = "edges" Then
                    For i = 0 To child.ChildNodes.Count - 1
                        DoEvents()
                        AddArc(cmtbi, child.ChildNodes(i))
                    Next
                End If
            Next
        End If
        ' A failed fetch loaded nothing, so the campus is not marked saved.
        If fetched Then cmtbi.IsCampusSaved = True
        System.Console.WriteLine("LoadUpdatedCampus() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

        ' If this campus had been force-closed and nothing is shown in GraphGrid, the marker is
        ' cleared and the campus is selected again; if something else is showing, only the marker
        ' is cleared.
        If Not IsNothing(ForceClosedCampus) AndAlso ForceClosedCampus Is cmtbi AndAlso HomeWindow2.Instance.GraphGrid.Children.Count = 0 Then
            ForceClosedCampus = Nothing
            cmtbi.IsSelected = True
        ElseIf ForceClosedCampus Is cmtbi Then
            ForceClosedCampus = Nothing
        End If
    End Sub

#End Region

End Class
