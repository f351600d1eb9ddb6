' Saves the edited project to a web service and builds its XML form. SaveProject first carries out
' pending building, floor and campus deletions, then uploads the trimmed project XML, the campus
' map, and each building and floor the current user may save, recording each outcome in one
' dictionary. After each building it also pushes the whole project's XML with that building's
' floor offsets. Previously existing items that were saved are unlocked at the end.
' ProjectToXmlDoc builds a RENTETOR document, and BuildingToXmlNode nests a building's entrances,
' vertical lift groups and floors under it.
Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json
Imports System.IO.Compression
Imports System.Collections.Generic

Partial Public Class ProjectData

#Region "Save Project"

    ''' <summary>
    ''' Runs the full save and returns its outcome per step. Keys are either string labels
    ''' ("DeletedBuildings", "DeletedFloors", "DeletedCampus", "Project") or the toolbox item
    ''' instances that were sent, each mapped to whether that step succeeded. Each key is added at
    ''' most once, so Dictionary.Add never sees a duplicate.
    ''' </summary>
    Public Function SaveProject() As Dictionary(Of Object, Boolean)
        'Contains buildings, floors, or campus. 
        'Used to check if edits are allowed for concurrent editing. 
        Dim projectItemsSaved As New List(Of Object)

        Dim xmlWriteResponse As New Dictionary(Of Object, Boolean)

        'Process Deleted Buildings
        If DeletedBuildings.Count > 0 Then
            ' Deletions are applied before anything is saved. The list is cleared afterwards so
            ' the next save does not repeat them. The entry is recorded as True because
            ' DeleteBuilding's result is not checked.
            For Each bld In DeletedBuildings
                DeleteBuilding(bld)
            Next
            DeletedBuildings.Clear()
            xmlWriteResponse.Add("DeletedBuildings", True)
        End If

        'Process Deleted Floors
        If DeletedFloors.Count > 0 Then
            For Each floor In DeletedFloors
                DeleteFloor(floor)
            Next
            DeletedFloors.Clear()
            xmlWriteResponse.Add("DeletedFloors", True)
        End If
        If Not IsNothing(DeletedCampus) Then
            DeleteCampusMap()
            Me.DeletedCampus = Nothing
            xmlWriteResponse.Add("DeletedCampus", True)
        End If

        'Save Display settings into project
        Dim newSerializedDisplaySettings As String = ""
        ' The display settings are only serialized when an earlier snapshot exists. The frozen
        ' flag is switched on just for serialization, so the stored JSON carries it as True while
        ' the live object returns to False.
        If String.IsNullOrEmpty(OriginalSerializedDisplaySettings) = False Then
            GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True
            newSerializedDisplaySettings = JsonConvert.SerializeObject(GlobalDisplaySettings)
            GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False
        End If


        '*************************************
        'Save Project
        '*************************************
        Dim projectXml As String = TrimmedProjectToXml()
        If String.IsNullOrEmpty(projectXml) = False Then
            projectXml = HttpUtility.UrlEncode(projectXml).Replace("%20", "+")
            Dim projectSaved As Boolean = _RENTETORWebService.UpdateProject(UserInfo.id, GlobalFunctions.PID, projectXml)
            xmlWriteResponse.Add("Project", projectSaved)
            ' The snapshot only advances when the service accepts the project. After a failure,
            ' the next save still compares against the old settings.
            If projectSaved Then
                'If UpdateProject() is successful make sure this is set so that the next time the project is saved we
                'know if it has changed or not since the last save.
                OriginalSerializedDisplaySettings = newSerializedDisplaySettings

            End If
        Else
            ' An empty trimmed XML is reported as a failed project save, and nothing is sent.
            xmlWriteResponse.Add("Project", False)
        End If


        '*************************
        'Save Campus Map
        '*************************

        Dim IsCampusMapSaved As Boolean = False
        ' The campus is only sent when it has never been stored (DataBaseId -1) or has unsaved
        ' changes. It must also have no lock, an inactive lock, or a lock held by the current
        ' user.
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            Dim campus As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap
            If campus.DataBaseId = -1 OrElse campus.IsCampusSaved = False Then
                'Check that user has the item locked before they can save the item.
                If IsNothing(campus.LockStatus) OrElse campus.LockStatus.IsLocked = False OrElse campus.LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
                    UploadCampusMapImage(campus)
                    Dim xmlCampus As String = CampusToXml(campus, False)
                    xmlCampus = HttpUtility.UrlEncode(xmlCampus).Replace("%20", "+")
                    ' The campus goes through the floor update call with building and map ids of
                    ' -1 and the flag True, where real floors pass False.
                    Dim isSaved As Boolean = _RENTETORWebService.UpdateFloor(UserInfo.id, GlobalFunctions.PID, -1, -1, "Campus Map", Nothing, True, xmlCampus)
                    xmlWriteResponse.Add(campus, isSaved)
                    If isSaved Then
                        IsCampusMapSaved = True
                        campus.IsCampusSaved = True

                        ' Only items that already existed are queued for unlocking at the end. New
                        ' items are instead announced through AltMsgService and their frozen id is
                        ' removed. Errors there are swallowed so the save continues.
                        If campus.IsNew = False Then projectItemsSaved.Add(campus)
                        If campus.IsNew Then
                            Try
                                HomeWindow2.Instance.AltMsgService.InsertAddedItem(GlobalFunctions.PID, Nothing, -1, LockedItemType.CampusMap, "Campus Map", UserInfo.id, UserInfo.firstname)
                                HomeWindow2.Instance.AltMsgService.DeleteFrozenId(UserInfo.id, PID, Nothing, -1, LockedItemType.CampusMap)
                            Catch ex As Exception

                            End Try
                        End If
                        campus.IsNew = False
                    End If
                End If
            End If
        End If

        '*********************************
        'Save Buildings
        '*********************************

        For index As Integer = GlobalFunctions.BuildingEntrances.Count - 1 To 0 Step -1
            ' Walking the list from the end lets RemoveAt drop entries without shifting ones not
            ' yet visited.
            Dim bet As BuildingEntrance = GlobalFunctions.BuildingEntrances(index)
            ' An entrance is discarded when its building or floor is no longer in the panels, or
            ' when either of its waypoints is deleted.
            If BuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Contains(bet.Building) = False OrElse bet.Building.FloorsStackPanel.Children.Contains(bet.Floor) = False Then
                GlobalFunctions.BuildingEntrances.RemoveAt(index)
            ElseIf bet.CampusWaypoint.IsDeleted OrElse bet.FloorWaypoint.IsDeleted Then
                GlobalFunctions.BuildingEntrances.RemoveAt(index)
            End If
        Next

        ' This must run before the building loop below. Marking each editable building with an
        ' entrance as unsaved makes that loop re-upload it against the newly saved campus.
        If IsCampusMapSaved Then
            'Force them to save the entrances to match the new data if Campus Map changed
            For Each bldEnt As BuildingEntrance In GlobalFunctions.BuildingEntrances
                If bldEnt.Building.CanCurrentUserEdit Then
                    bldEnt.Building.IsBuildingSaved = False
                End If
            Next
        End If

        For Each item In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf item Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = CType(item, BuildingToolBoxItem)
                ' A building is only uploaded when the user can edit it and it is new or has
                ' unsaved changes. Its floors are still visited below either way.
                If btbi.CanCurrentUserEdit Then
                    If btbi.DataBaseId = -1 OrElse btbi.IsBuildingSaved = False Then
                        Dim xmlBuilding As String = BuildingToXml(btbi, False)
                        xmlBuilding = HttpUtility.UrlEncode(xmlBuilding).Replace("%20", "+")
                        Dim isSaved As Boolean = _RENTETORWebService.UpdateBuilding(UserInfo.id, GlobalFunctions.PID, CInt(btbi.BuildingId), btbi.BuildingName, xmlBuilding)
                        xmlWriteResponse.Add(btbi, isSaved)
                        If isSaved Then
                            btbi.IsBuildingSaved = True

                            If btbi.IsNew = False Then projectItemsSaved.Add(btbi)
                            If btbi.IsNew Then
                                ' A new building registers its id with parent -1, while floors
                                ' below pass their building id as parent.
                                PushItemIdUsed(LockedItemType.Building, -1, CInt(btbi.BuildingId), False)
                                Try
                                    HomeWindow2.Instance.AltMsgService.InsertAddedItem(GlobalFunctions.PID, Nothing, btbi.BuildingId, LockedItemType.Building, btbi.BuildingName, UserInfo.id, UserInfo.firstname)
                                    HomeWindow2.Instance.AltMsgService.DeleteFrozenId(UserInfo.id, PID, Nothing, btbi.BuildingId, LockedItemType.Building)
                                Catch ex As Exception

                                End Try

                            End If
                            btbi.IsNew = False
                        End If
                    End If
                End If
                '*********************************
                'Save Floors
                '*********************************
                For Each floor In btbi.FloorsStackPanel.Children
                    ' Floors are gated by their own lock, not by the building's edit right. A
                    ' floor can therefore be saved even when its building was skipped.
                    If TypeOf floor Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = DirectCast(floor, FloorToolBoxItem)
                        'Check that user has the item locked before they can save the item.
                        If IsNothing(ftbi.LockStatus) OrElse ftbi.LockStatus.IsLocked = False OrElse ftbi.LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
                            If ftbi.DataBaseId = -1 OrElse ftbi.IsFloorSaved = False Then
                                UploadFloorMapImage(ftbi)
                                Dim xmlFloor As String = FloorToXml(ftbi, False)
                                xmlFloor = HttpUtility.UrlEncode(xmlFloor).Replace("%20", "+")
                                ' Floors are sent with their building id, map id, label text and
                                ' floor number. The flag False marks them as floors rather than
                                ' the campus.
                                Dim isSaved As Boolean = _RENTETORWebService.UpdateFloor(UserInfo.id, GlobalFunctions.PID, CInt(btbi.BuildingId), ftbi.MapID, ftbi.lblFloorName.Text, ftbi.FloorNumber, False, xmlFloor)

                                xmlWriteResponse.Add(ftbi, isSaved)
                                If isSaved Then
                                    ' Marks the floor clean. The next call records the current
                                    ' undo/redo position as the saved state.
                                    ftbi.IsFloorSaved = True
                                    'Tell the floor that it has been saved so that its "Document is up to date with the data stored
                                    'in the data store" flag will still check the document if the user does an undo followed
                                    ' by the action that caused the data to be saved.
                                    ftbi.MyGraphPanel.SetLastSavedUndoRedoIds()

                                    If ftbi.IsNew = False Then projectItemsSaved.Add(ftbi)
                                    If ftbi.IsNew Then
                                        PushItemIdUsed(LockedItemType.Floor, CInt(btbi.BuildingId), ftbi.MapID, False)

                                        Try
                                            HomeWindow2.Instance.AltMsgService.InsertAddedItem(GlobalFunctions.PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, LockedItemType.Floor, ftbi.FloorName, UserInfo.id, UserInfo.firstname)
                                            HomeWindow2.Instance.AltMsgService.DeleteFrozenId(UserInfo.id, PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, LockedItemType.Floor)
                                        Catch ex As Exception

                                        End Try

                                    End If

                                    ' Expects exactly one allowed floor number to match. The
                                    ' indexed query yields Nothing when none does, and setting
                                    ' used would then fail.
                                    btbi.AllowedFloorNumbers.Where(Function(p) p.number = ftbi.FloorNumber)(0).used = True

                                    ' Floor numbers that were frozen are also pushed to the
                                    ' project as used.
                                    If btbi.AllowedFloorNumbers.Where(Function(p) p.number = ftbi.FloorNumber)(0).frozen Then
                                        CurrentProjectData.PushFloorNumberUsed(CInt(btbi.BuildingId), ftbi.FloorNumber.Value, False)
                                    End If

                                    ftbi.IsNew = False
                                End If
                            End If
                        End If
                    End If
                Next

                ' Runs for every building, whether or not it was saved or editable. With three
                ' buildings, the full project XML is built and sent three times, once per building
                ' id.
                SaveBuildingXmlToDataBase(btbi)

            End If
        Next

        ' After all items are processed, every frozen id held by this user in the project is
        ' cleared in one call.
        HomeWindow2.Instance.AltMsgService.DeleteAllFrozenIds(UserInfo.id, GlobalFunctions.PID)

        'Reset lock time on updated items so it has time to save a little more.
        For i As Integer = 0 To projectItemsSaved.Count - 1
            ' Entries are typed Object, so Stop_LockedUpdateTimer is resolved late-bound. The
            ' timer is stopped before each item's lock is released.
            If TypeOf projectItemsSaved(i) Is CampusMapToolBoxItem Then
                projectItemsSaved(i).Stop_LockedUpdateTimer()
                UnlockCampus(DirectCast(projectItemsSaved(i), CampusMapToolBoxItem))
            ElseIf TypeOf projectItemsSaved(i) Is BuildingToolBoxItem Then
                projectItemsSaved(i).Stop_LockedUpdateTimer()
                UnlockBuilding(DirectCast(projectItemsSaved(i), BuildingToolBoxItem))
            ElseIf TypeOf projectItemsSaved(i) Is FloorToolBoxItem Then
                projectItemsSaved(i).Stop_LockedUpdateTimer()
                UnlockFloor(DirectCast(projectItemsSaved(i), FloorToolBoxItem))
            End If
        Next

        Return xmlWriteResponse
    End Function

#Region "Saves XML for entire Project"
    ''' <summary>
    ''' Builds the full project XML and rewrites it with this building's floor offsets via
    ''' GetMergedMapsXml_Integers. It then URL-encodes the result and sends it asynchronously with
    ''' the offsets as JSON, keyed by the building id. Element 0 of the offsets result must be the
    ''' floor offset list.
    ''' </summary>
    Private Sub SaveBuildingXmlToDataBase(btbi As BuildingToolBoxItem)
        Dim offsets = GetOffsetsListAndImagesList(btbi)
        Dim ListOfFloorOffsets As List(Of FloorOffset) = DirectCast(offsets(0), List(Of FloorOffset))

        Dim projectXml As String = ProjectToXml(False).OuterXml

        'Integer has 4 bytes while shorts only have 2. This reduces xml string by 1/4th 
        Dim resultingXml As String = GetMergedMapsXml_Integers(projectXml, ListOfFloorOffsets)
        resultingXml = HttpUtility.UrlEncode(resultingXml).Replace("%20", "+")

        Dim jsOffList As String = JsonConvert.SerializeObject(ListOfFloorOffsets)

        _RENTETORWebService.UpdateProjectXMLAsync(PID, CInt(btbi.BuildingId), resultingXml, jsOffList)
    End Sub

    ''' <summary>
    ''' Pushes the offset-adjusted project XML for every building without saving any individual
    ''' item. Non-building children of the panel are skipped.
    ''' </summary>
    Public Sub SaveProjectXmlToDataBase()
        For Each item In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf item Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = CType(item, BuildingToolBoxItem)

                SaveBuildingXmlToDataBase(btbi)

            End If
        Next
    End Sub

#End Region

#Region "Variables / Methods for validating the project can be saved"
    Public Function GetMaxMaps() As Integer
        ' The limit comes from the service for the current project id on each call; nothing is
        ' cached.
        Return _RENTETORWebService.GetMaxMapsEx(PID)
    End Function

    Public Function GetMaxDests() As Integer
        Return -1 'each map needs at least one dest. There's no other point limit. this is checked on map level.
    End Function

#End Region
#Region "TO XML"

    Public Function ProjectToXmlDoc() As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        Dim xmlRoot As XmlElement = xmlDoc.CreateElement("RENTETOR")
        ' DocumentElement is still Nothing here, so InsertBefore appends the declaration. The root
        ' appended next then follows it.
        xmlDoc.InsertBefore(xmlDeclaration, xmlDoc.DocumentElement)
        xmlDoc.AppendChild(xmlRoot)

        'Save active category list
        Dim xmlCategoryList As XmlElement = xmlDoc.CreateElement("CategoryList")
        ' The query is deferred and is re-evaluated at each indexed access below. VB's indexer on
        ' a query returns Nothing when there is no element, so a project with no active list
        ' writes an empty value.
        Dim CategoryListQuery = From pl In PoiLists Where pl.IsActive = True

        If Not IsNothing(CategoryListQuery(0)) Then
            xmlCategoryList.SetAttribute("value", CategoryListQuery(0).Name)
        Else
            xmlCategoryList.SetAttribute("value", "")
        End If
        xmlRoot.AppendChild(xmlCategoryList)

        'Save Display Settings for all maps and building.
        Try 'this could save display settings for the current floor map. I may need to make a new mode to save "ALL" sets.
            ' If serialization throws, the document simply has no DisplaySettings element.
            Dim diplaySettings As String = JsonConvert.SerializeObject(GlobalDisplaySettings)
            Dim xmlDisplaySettings As XmlElement = xmlDoc.CreateElement("DisplaySettings")
            xmlDisplaySettings.SetAttribute("value", diplaySettings)
            xmlRoot.AppendChild(xmlDisplaySettings)
        Catch ex As Exception
        End Try

        ' The campus element is only written when a campus exists. The buildings element below is
        ' always appended, even when empty.
        If IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) = False Then
            Dim camp As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap
            Dim xmlCampus As XmlElement = CampusToXmlNode(xmlDoc, camp)
            xmlRoot.AppendChild(xmlCampus)
        End If

        Dim xmlBuildingParent As XmlElement = xmlDoc.CreateElement("buildings")
        For Each objChild In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf objChild Is BuildingToolBoxItem Then
                Dim xmlbtb As BuildingToolBoxItem = DirectCast(objChild, BuildingToolBoxItem)
                Dim xmlBuilding As XmlElement = BuildingToXmlNode(xmlDoc, xmlbtb)
                xmlBuildingParent.AppendChild(xmlBuilding)
            End If
        Next
        xmlRoot.AppendChild(xmlBuildingParent)

        Return xmlDoc
    End Function

    ''' <summary>
    ''' Builds one building element with attributes, then a BuildingEntrances child, then
    ''' VerticalLiftGroups, then one child per floor in panel order.
    ''' </summary>
    Public Function BuildingToXmlNode(xmlDoc As XmlDocument, btbi As BuildingToolBoxItem) As XmlElement
        'Building element
        Dim xmlBuilding As XmlElement = DirectCast(xmlDoc.CreateElement("building"), XmlElement)
        xmlBuilding.SetAttribute("DataBaseId", btbi.DataBaseId)
        xmlBuilding.SetAttribute("name", btbi.BuildingName)
        xmlBuilding.SetAttribute("id", btbi.BuildingId)

        ' - Building Entrance elements
        Dim xmlentrances As XmlElement = DirectCast(xmlDoc.CreateElement("BuildingEntrances"), XmlElement)
        For Each entrance As BuildingEntrance In GlobalFunctions.BuildingEntrances
            ' Entrances are matched to this building by reference, not by id. Each one requires
            ' its floor to have a number, since Value is read directly.
            If entrance.Building Is DirectCast(btbi, BuildingToolBoxItem) Then
                Dim xmlEntrance = xmlDoc.CreateElement("BuildingEntrance")
                xmlEntrance.SetAttribute("ID", entrance.ID)
                xmlEntrance.SetAttribute("Name", entrance.Name)
                xmlEntrance.SetAttribute("CampusNode", entrance.CampusWaypoint.Point.ToString)
                xmlEntrance.SetAttribute("BuildingId", entrance.Building.BuildingId)
                xmlEntrance.SetAttribute("FloorNumber", entrance.Floor.FloorNumber.Value)
                xmlEntrance.SetAttribute("FloorNode", entrance.FloorWaypoint.Point.ToString)
                xmlentrances.AppendChild(xmlEntrance)
            End If
        Next
        xmlBuilding.AppendChild(xmlentrances)

        'Get the offsets for each of the floors (for elevators/escalators)
        '   Though not yet required, this list could be used to calculate the
        '   offset to entrances for parking lot maps
        Dim offsetList = GetOffsetsList(DirectCast(btbi, BuildingToolBoxItem))

        ' - Vertical Lift Group elements
        Dim xmlElevators As XmlElement = DirectCast(xmlDoc.CreateElement("VerticalLiftGroups"), XmlElement)
        ' Each lift group becomes a VerticalLift element. Type and Direction are stored both as
        ' enum names and as integers.
        For Each vlg As VerticalLiftEx In btbi.ElevatorGroups

            Dim xmlElevator As XmlElement = xmlDoc.CreateElement("VerticalLift")
            xmlElevator.SetAttribute("ID", vlg.ID)
            xmlElevator.SetAttribute("Name", vlg.Name)
            xmlElevator.SetAttribute("Type", vlg.Type.ToString)
            xmlElevator.SetAttribute("TypeAsInt", CInt(vlg.Type))
            xmlElevator.SetAttribute("Direction", vlg.Direction.ToString)
            xmlElevator.SetAttribute("DirectionAsInt", CInt(vlg.Direction))

            ' - - Floor Node elements
            Dim xmlFloorNodes As XmlElement = xmlDoc.CreateElement("FloorNodes")

            For Each e As Elevator In vlg.Elevators

                Dim xmlFloorNode = xmlDoc.CreateElement("FloorNode")
                xmlFloorNode.SetAttribute("FloorNumber", e.OwnersFloorNumber)
                xmlFloorNode.SetAttribute("TrueID", e.EllipseControlTrueId)

                ' - - - Node elements
                Dim xmlNode = xmlDoc.CreateElement("Node")
                ' The owning node is written without offset and with 0 as its third component.
                ' Associated nodes below carry their floor number instead.
                xmlNode.SetAttribute("Position", New Node(e.OwnersNode_NotOffset.X, e.OwnersNode_NotOffset.Y, 0).ToString)

                Dim strAssocFNodes As String = ""
                ' Builds a comma-joined list of the associated nodes, skipping Nothing entries.
                ' For example, A, Nothing, B gives "A,B".
                For i As Integer = 0 To e.AssocNodes.Count - 1
                    ' Every non-null associated node must have a floor number. Otherwise the exception
                    ' stops the XML for the whole building and for the project.
                    If IsNothing(e.AssocNodes(i)) = False AndAlso e.AssocNodes(i).FloorNumber.HasValue = False Then
                        Throw New Exception("e.AssocNodes(i).FloorNumber.HasValue = False!")
                    End If
                    If i > 0 AndAlso IsNothing(e.AssocNodes(i)) = False Then strAssocFNodes &= ","
                    If IsNothing(e.AssocNodes(i)) = False Then

                        ' Subtracts the first offset listed for the node's floor. For example, Y
                        ' 1500 on a floor with offset 1000 becomes 500. If no offset matches, Y is
                        ' unchanged.
                        Dim tempY As Double = e.AssocNodes(i).Y
                        For Each fo As FloorOffset In offsetList
                            If fo.FloorNumber = e.AssocNodes(i).FloorNumber Then
                                tempY -= fo.offset
                                Exit For
                            End If
                        Next

                        Dim tempNode As New Node(e.AssocNodes(i).X, tempY, e.AssocNodes(i).FloorNumber)
                        strAssocFNodes &= tempNode.ToString
                    End If
                Next
                xmlNode.SetAttribute("AssocFloorNodeString", strAssocFNodes)

                'Build Node and FloorNode Element tree
                xmlFloorNode.AppendChild(xmlNode)
                xmlFloorNodes.AppendChild(xmlFloorNode)


            Next

            'Build Elevator(VerLiftGrp) Element tree
            xmlElevator.AppendChild(xmlFloorNodes)
            xmlElevators.AppendChild(xmlElevator)

        Next
        xmlBuilding.AppendChild(xmlElevators)

        '--- Save Floors on this Building
        For Each floor In btbi.FloorsStackPanel.Children
            ' Only FloorToolBoxItem children become floor elements, appended after entrances and
            ' lifts.
            If TypeOf floor Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = DirectCast(floor, FloorToolBoxItem)
                Dim xmlFloor As XmlElement = FloorToXmlNode(xmlDoc, ftbi)
                xmlBuilding.AppendChild(xmlFloor)
            End If
        Next

        Return xmlBuilding
    End Function

#End Region

#End Region

End Class
