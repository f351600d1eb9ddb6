' Rebuilds the in-memory project from downloaded XML text once a background download finishes, and
' works out how a building's floor maps stack into one vertical layout. The completion handler
' parses xmlDataStr and first decides whether the project is empty; if it is, it only picks a
' default category list. Otherwise it walks the root's children to restore display settings, the
' campus map, buildings with their floors, nodes and edges, and the category list name. Elevator
' groups (placed using the offsets from GetOffsetsList) and building entrances are handled only
' after every floor and waypoint exists, because both look those items up. It ends by sorting
' floors, raising ProjectLoaded and setting IsProjectLoaded.
Imports Newtonsoft.Json
Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.ComponentModel

Partial Public Class ProjectData
    Implements INotifyPropertyChanged


#Region "Local Variables"

#End Region


#Region "Major Functions"


    ''' <summary>
    ''' Reads xmlDataStr, which must already hold the downloaded XML. Required attributes such as a
    ''' building's name, a floor's name and floorNum, or a map's path are read without checks, so a
    ''' missing one raises an exception outside the try blocks.
    ''' </summary>
    Private Sub Handle_bw_Download_RunWorkerCompleted()

        Dim xmlDoc As XmlDocument = New XmlDocument
        ' With XmlResolver set to Nothing, loading does not fetch external entities or DTDs.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(xmlDataStr)


#Region "Check for empty project file"

        Try

            ' The XPaths '//floor', '//nodes' and '//map' start at the document root, so each
            ' returns the first such element in the whole document, not necessarily one inside the
            ' node it is called on.
            Dim BuildingNode As XmlNode = xmlDoc.SelectNodes("//building")(0)
            If Not (IsNothing(BuildingNode)) Then
                Dim FloorNode As XmlNode = BuildingNode.SelectNodes("//floor")(0)
                If Not (IsNothing(FloorNode)) Then
                    Dim NodeNode As XmlNode = FloorNode.SelectNodes("//nodes")(0)
                    Dim MapNode As XmlNode = FloorNode.SelectNodes("//map")(0)
                    Dim mapPath As String = ""
                    ' A map with no path attribute counts the same as one with an empty path.
                    If Not (IsNothing(MapNode)) AndAlso Not (IsNothing(MapNode.Attributes.Item("path"))) Then
                        mapPath = MapNode.Attributes.Item("path").Value
                    End If
                    ' A project counts as empty when no map has a path and no nodes element has
                    ' children.
                    IsEmptyProject = ((String.IsNullOrEmpty(mapPath)) And Not NodeNode.HasChildNodes) _
                        AndAlso xmlDoc.SelectNodes("//map[@path != '']").Count = 0 _
                        AndAlso xmlDoc.SelectNodes("//nodes[node()]").Count = 0
                End If
            Else
                ' Campus-only projects take this branch. If the XML has neither a building nor a
                ' Campus element, IsEmptyProject is not assigned here.
                Dim CampusNode As XmlNode = xmlDoc.SelectNodes("//Campus")(0)
                If Not (IsNothing(CampusNode)) Then
                    Dim NodeNode As XmlNode = CampusNode.SelectNodes("//nodes")(0)
                    Dim MapNode As XmlNode = CampusNode.SelectNodes("//map")(0)
                    Dim mapPath As String = ""
                    If Not (IsNothing(MapNode)) AndAlso Not (IsNothing(MapNode.Attributes.Item("path"))) Then
                        mapPath = MapNode.Attributes.Item("path").Value
                    End If
                    ' Unlike the building branch, this checks only the first map and first nodes
                    ' element, not the whole document.
                    IsEmptyProject = ((String.IsNullOrEmpty(mapPath)) And Not NodeNode.HasChildNodes)
                End If
            End If


        Catch ex As Exception
            ' Any failure in the checks makes the project count as empty. For example, a missing
            ' nodes element leaves NodeNode as Nothing, and HasChildNodes then throws.
            IsEmptyProject = True
        End Try


        If (IsEmptyProject) Then

            ' Falls back to the first entry of PoiLists, so PoiLists must hold at least one list
            ' when no name is set.
            If String.IsNullOrEmpty(ProjectCategoryListName) Then
                ProjectCategoryListName = PoiLists(0).Name
            End If

            ' The event fires before IsProjectLoaded becomes True, so handlers still see the flag
            ' as False.
            RaiseEvent ProjectLoaded()
            IsProjectLoaded = True

            Return
        End If
#End Region


        ' Only the first building in document order is selected as it is created.
        Dim IsFirstBuilding As Boolean = True

        Dim RootElement As XmlElement = xmlDoc.DocumentElement

        ' Root children are handled in document order. Elements with other names are ignored.
        For Each nodeIndex As XmlNode In RootElement.ChildNodes

            If nodeIndex.Name = "DisplaySettings" Then

                If Not (IsNothing(nodeIndex.Attributes.Item("value"))) Then
                    Try
                        ' The raw JSON is stored only if it deserializes. A parse error, or any
                        ' error during the copy, is swallowed and the rest of the element is
                        ' skipped.
                        Dim ds As DisplaySettings = JsonConvert.DeserializeObject(Of DisplaySettings)(nodeIndex.Attributes.Item("value").Value)
                        OriginalSerializedDisplaySettings = nodeIndex.Attributes.Item("value").Value

                        ' Node border thickness stays frozen while the properties are copied one
                        ' by one, and is released afterwards.
                        GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True

                        ' Values are copied onto the existing GlobalDisplaySettings object instead
                        ' of replacing it, so holders of that object keep the same reference.
                        ' Properties that are read-only or write-only are skipped.
                        For Each prop As System.Reflection.PropertyInfo In GetType(DisplaySettings).GetProperties

                            If Not prop.CanWrite OrElse Not prop.CanRead Then
                                Continue For
                            End If

                            Dim pt As Object = prop.GetValue(ds, Nothing)

                            prop.SetValue(GlobalFunctions.GlobalDisplaySettings, pt, Nothing)

                            DoEvents()
                        Next

                        GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False

                    Catch ex As Exception

                    End Try


                End If

            ElseIf nodeIndex.Name = "Campus" Then

                ' Each Campus element creates a new campus map through the campus toolbox.
                Dim CampusMap As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.AddCampusMap

                CampusMap.MyGraphPanel.IsNewFloor = False
                CampusMap.MapID = -1
                If Not (IsNothing(nodeIndex.Attributes.Item("DataBaseId"))) Then
                    CampusMap.DataBaseId = nodeIndex.Attributes.Item("DataBaseId").Value
                End If

                ' The map, nodes and edges children are handled in the order they appear, and
                ' other child names are ignored.
                For Each node4 As XmlNode In nodeIndex.ChildNodes

                    If node4.Name = "map" Then


                        DownloadMap(CampusMap, node4.Attributes.Item("path").Value)

                    ElseIf node4.Name = "nodes" Then


                        For i As Integer = 0 To node4.ChildNodes.Count - 1
                            DoEvents()
                            AddNode(CampusMap, node4.ChildNodes(i))
                        Next

                    ElseIf node4.Name = "edges" Then


                        For i As Integer = 0 To node4.ChildNodes.Count - 1
                            DoEvents()
                            AddArc(CampusMap, node4.ChildNodes(i))
                        Next

                    End If

                Next

                ' Called only after every child of the Campus element has been added.
                CampusMap.GetInitialLockedStatus()

            ElseIf nodeIndex.Name = "buildings" Then


                For Each BuildingsNode As XmlNode In nodeIndex.ChildNodes

                    If BuildingsNode.Name = "building" Then

                        Dim NewBuilding As BuildingToolBoxItem = BuildingsAndFloorsToolBox.AddBuilding(False)

                        ' NewBuilding is the first building only while IsFirstBuilding is still
                        ' True, so later buildings never replace the selection here.
                        If IsFirstBuilding Then
                            NewBuilding.DoSelectAfterLoad = True
                            CurrentlySelectedBuilding = NewBuilding
                        End If
                        IsFirstBuilding = False

                        NewBuilding.BuildingName = BuildingsNode.Attributes.Item("name").Value

                        If Not (IsNothing(BuildingsNode.Attributes.Item("id"))) Then
                            NewBuilding.BuildingId = BuildingsNode.Attributes.Item("id").Value

                        Else
                            ' Without an id attribute, the building takes the toolbox's
                            ' BuildingCount as read after AddBuilding has run.
                            NewBuilding.BuildingId = BuildingsAndFloorsToolBox.BuildingCount
                        End If

                        If Not (IsNothing(BuildingsNode.Attributes.Item("DataBaseId"))) Then
                            NewBuilding.DataBaseId = BuildingsNode.Attributes.Item("DataBaseId").Value
                        End If


                        'START BUILDING DOWNLOADING FLOORS
                        Dim mapList As New List(Of Integer)

                        For Each node2 As XmlNode In BuildingsNode.ChildNodes

                            If node2.Name = "floor" Then

                                Dim NewFloor As FloorToolBoxItem = NewBuilding.AddFloor(False)

                                NewFloor.MyGraphPanel.IsNewFloor = False
                                ' SetFloorID takes the id attribute when it is present; otherwise
                                ' the building assigns one.
                                If Not (IsNothing(node2.Attributes.Item("id"))) Then
                                    NewBuilding.SetFloorID(NewFloor, node2.Attributes.Item("id").Value)
                                Else
                                    NewBuilding.SetFloorID(NewFloor)
                                End If

                                NewFloor.FloorName = node2.Attributes.Item("name").Value
                                ' floorNum text is converted implicitly to FloorNumber's type, so
                                ' non-numeric text throws.
                                NewFloor.FloorNumber = node2.Attributes.Item("floorNum").Value

                                If Not (IsNothing(node2.Attributes.Item("DataBaseId"))) Then
                                    NewFloor.DataBaseId = node2.Attributes.Item("DataBaseId").Value
                                End If


                                ' Floor children follow the same map, nodes and edges handling as
                                ' the campus.
                                For Each node3 As XmlNode In node2.ChildNodes

                                    If node3.Name = "map" Then


                                        DownloadMap(NewFloor, node3.Attributes.Item("path").Value)

                                    ElseIf node3.Name = "nodes" Then


                                        For i As Integer = 0 To node3.ChildNodes.Count - 1
                                            DoEvents()
                                            AddNode(NewFloor, node3.ChildNodes(i))
                                        Next

                                    ElseIf node3.Name = "edges" Then


                                        For i As Integer = 0 To node3.ChildNodes.Count - 1
                                            DoEvents()
                                            AddArc(NewFloor, node3.ChildNodes(i))
                                        Next

                                    End If

                                Next

                            End If

                        Next
                        'END BUILDING DOWNLOADING FLOORS
                    End If

                Next


            ElseIf nodeIndex.Name = "CategoryList" Then

                ' A later CategoryList element overrides an earlier one.
                ProjectCategoryListName = nodeIndex.Attributes.Item("value").Value

            End If
        Next


        ' Same PoiLists fallback as the empty-project path.
        If String.IsNullOrEmpty(ProjectCategoryListName) Then
            ProjectCategoryListName = PoiLists(0).Name
        End If

        For Each BuildingsStackItem In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf BuildingsStackItem Is BuildingToolBoxItem Then
                Dim Building As BuildingToolBoxItem = CType(BuildingsStackItem, BuildingToolBoxItem)

                ' Only buildings with more than one floor load elevator groups. They are matched
                ' in the XML by building name and id and positioned using the stacked floor
                ' offsets.
                If (Building.FloorCount > 1) Then
                    Dim FloorOffsets As List(Of FloorOffset) = GetOffsetsList(Building)
                    LoadElevatorGroupsFromXmlDocument(xmlDoc, Building.BuildingName, Building.BuildingId, FloorOffsets)
                End If

            End If
        Next

        ' If nothing was selected while loading, the first stack panel item becomes the selected
        ' building. It is marked to select after load in every case.
        If (BuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Count > 0) AndAlso (TypeOf BuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0) Is BuildingToolBoxItem) Then
            Dim Building As BuildingToolBoxItem = CType(BuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0), BuildingToolBoxItem)
            If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
                GlobalFunctions.CurrentlySelectedBuilding = Building
            End If
            Building.DoSelectAfterLoad = True
        End If

        Dim BuildingCount As Integer
        BuildingEntrances.Clear()
        ' BuildingCount here holds the last entrance ID assigned. Starting at -1 means a first ID
        ' of 0 or more is kept as it is.
        BuildingCount = -1

        ' The search runs over the whole document, so BuildingEntrance elements are found at any
        ' depth.
        Dim sList As XmlNodeList = xmlDoc.SelectNodes("//BuildingEntrance")

        Dim BuildingEntranceNode As XmlNode
        Dim NewBuildingEntrance As BuildingEntrance
        For Each BuildingEntranceNode In sList
            NewBuildingEntrance = New BuildingEntrance

            If Not IsNothing(BuildingEntranceNode.Attributes.Item("ID")) Then
                NewBuildingEntrance.ID = BuildingEntranceNode.Attributes.Item("ID").Value
            End If

            ' IDs are forced to increase strictly in document order. For example, file IDs 0, 0,
            ' 5, 3 become 0, 1, 5, 6.
            If NewBuildingEntrance.ID <= BuildingCount Then
                NewBuildingEntrance.ID = BuildingCount + 1
            End If

            BuildingCount = NewBuildingEntrance.ID

            If Not IsNothing(BuildingEntranceNode.Attributes.Item("Name")) Then
                NewBuildingEntrance.Name = BuildingEntranceNode.Attributes.Item("Name").Value
            End If

            Dim campusWayPointName As String = ""
            If Not IsNothing(BuildingEntranceNode.Attributes.Item("CampusNode")) Then
                campusWayPointName = BuildingEntranceNode.Attributes.Item("CampusNode").Value
            End If
            If Not String.IsNullOrEmpty(campusWayPointName) Then
                ' With no campus map loaded, the entrance gets no campus waypoint.
                If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
                    For Each node As EllipseControl In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children
                        Dim pt As Point
                        pt = node.Point
                        pt.ToString()
                        pt = node.Point
                        pt.ToString().StartsWith("701")
                        campusWayPointName.Split(",")

                        ' CampusNode holds "x,y". The text is parsed with Single.Parse, rebuilt as
                        ' a Point and compared to each campus node by ToString text, so both sides
                        ' must format identically. The first match wins.
                        Dim pts As String() = campusWayPointName.Split(",")
                        Dim Ppoint As Point = New Point(Single.Parse(pts(0)), Single.Parse(pts(1)))
                        pt = node.Point
                        If pt.ToString() = Ppoint.ToString() Then
                            NewBuildingEntrance.CampusWaypoint = node
                            Exit For
                        End If

                    Next
                End If


            End If

            ' buildingId stays 0 when the attribute is missing, so such an entrance attaches to a
            ' building whose id is 0, if one exists.
            Dim buildingId As Integer
            If Not IsNothing(BuildingEntranceNode.Attributes.Item("BuildingId")) Then
                buildingId = BuildingEntranceNode.Attributes.Item("BuildingId").Value
            End If

            For Each BuildingsStackItem In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                If TypeOf BuildingsStackItem Is BuildingToolBoxItem Then
                    Dim Building As BuildingToolBoxItem = CType(BuildingsStackItem, BuildingToolBoxItem)

                    ' Only the first building with a matching id is used, because of the Exit For
                    ' below.
                    If Building.BuildingId = buildingId Then
                        NewBuildingEntrance.Building = Building

                        Dim floorInt As Integer

                        ' floorInt likewise defaults to 0 when FloorNumber is absent.
                        If Not IsNothing(BuildingEntranceNode.Attributes.Item("FloorNumber")) Then
                            floorInt = BuildingEntranceNode.Attributes.Item("FloorNumber").Value
                        End If

                        For Each FloorItem In Building.FloorsStackPanel.Children
                            If TypeOf FloorItem Is FloorToolBoxItem Then
                                Dim Floor As FloorToolBoxItem = CType(FloorItem, FloorToolBoxItem)
                                If Floor.FloorNumber = floorInt Then
                                    NewBuildingEntrance.Floor = Floor

                                    Dim FloorNodeName As String = ""
                                    If Not IsNothing(BuildingEntranceNode.Attributes.Item("FloorNode")) Then
                                        FloorNodeName = BuildingEntranceNode.Attributes.Item("FloorNode").Value
                                    End If

                                    ' Unlike CampusNode, FloorNode text is compared directly with
                                    ' each floor node's Point.ToString, without parsing.
                                    If Not String.IsNullOrEmpty(FloorNodeName) Then
                                        For Each node As EllipseControl In Floor.MyGraphPanel.NodesPanel.Children
                                            Dim pt As Point
                                            pt = node.Point
                                            If pt.ToString() = FloorNodeName Then
                                                NewBuildingEntrance.FloorWaypoint = node
                                                Exit For
                                            End If

                                        Next
                                    End If

                                    Exit For
                                End If
                            End If
                        Next

                        Exit For
                    End If

                End If
            Next

            Dim ObjectTest As Boolean = IsNothing(NewBuildingEntrance.CampusWaypoint)
            ' An entrance is added even when no building, floor or waypoint matched.
            BuildingEntrances.Add(NewBuildingEntrance)

        Next

        ' Floors are sorted only after entrances have been resolved by FloorNumber.
        For Each BuildingsStackItem In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf BuildingsStackItem Is BuildingToolBoxItem Then
                CType(BuildingsStackItem, BuildingToolBoxItem).SortFloors()
            End If
        Next


        ' As on the empty path, the event is raised before the flag is set.
        RaiseEvent ProjectLoaded()
        IsProjectLoaded = True
    End Sub

    ''' <summary>
    ''' Returns one FloorOffset for each floor that has a map image, stacking the maps from the top
    ''' floor down. For floors 1, 2 and 3 with image heights 800, 600 and 500, floor 3 gets offset
    ''' 0, floor 2 gets 500 and floor 1 gets 1100. Each Bounds spans that image's pixel width and
    ''' height at its offset.
    ''' </summary>
    Private Function GetOffsetsList(ByVal btbi As BuildingToolBoxItem) As List(Of FloorOffset)

        Dim mapList As New List(Of FloorToolBoxItem)

        Dim ProjectFloors As New List(Of Integer)
        For Each Floorstack In btbi.FloorsStackPanel.Children
            If TypeOf Floorstack Is FloorToolBoxItem Then
                Dim floor As FloorToolBoxItem = CType(Floorstack, FloorToolBoxItem)
                ProjectFloors.Add(floor.FloorNumber)
            End If
        Next
        ' Each pass of the Do loop finds the first child with the smallest remaining number, so
        ' mapList ends up in ascending floor order. Two floors with the same number both resolve
        ' to the first of them. The loop body runs before the count check, so a building with no
        ' floors fails at ProjectFloors(0).
        ProjectFloors.Sort()
        Do
            For Each FloorstacK In btbi.FloorsStackPanel.Children
                If TypeOf FloorstacK Is FloorToolBoxItem Then
                    Dim floor As FloorToolBoxItem = CType(FloorstacK, FloorToolBoxItem)
                    If floor.FloorNumber = ProjectFloors(0) Then
                        mapList.Add(floor)
                        ProjectFloors.RemoveAt(0)
                        Exit For
                    End If
                End If
            Next

        Loop Until ProjectFloors.Count = 0

        Dim sum As Integer = 0

        Dim Offsets As New List(Of FloorOffset)
        Dim FloorOffset As FloorOffset

        ' Walking mapList backwards puts the highest floor at y = 0.
        For i As Integer = mapList.Count - 1 To 0 Step -1
            If TypeOf mapList(i) Is FloorToolBoxItem Then
                Dim floor As FloorToolBoxItem = CType(mapList(i), FloorToolBoxItem)

                ' Floors without a graph panel or map image are left out and add no height, so the
                ' floors below them move up.
                If Not IsNothing(floor.MyGraphPanel) AndAlso Not IsNothing(floor.MyGraphPanel.MapImage) Then
                    FloorOffset = New FloorOffset
                    FloorOffset.FloorNumber = floor.FloorNumber
                    FloorOffset.offset = sum
                    FloorOffset.Bounds = New Rect(0, sum, floor.MyGraphPanel.MapImage.PixelWidth, floor.MyGraphPanel.MapImage.PixelHeight)
                    Offsets.Add(FloorOffset)
                    ' sum accumulates pixel heights, so each floor's offset equals the total
                    ' height of the included floors above it.
                    sum += floor.MyGraphPanel.MapImage.PixelHeight
                End If
            End If
        Next

        Return Offsets

    End Function

    ''' <summary>
    ''' Uses the same ordering and stacking as GetOffsetsList, but includes every floor, and each
    ''' must have a MapImage because its size is read without a check. Returns a two-element array:
    ''' index 0 is the List(Of FloorOffset) and index 1 is the List(Of BitmapSource), with entries
    ''' at the same index describing the same floor.
    ''' </summary>
    Public Function GetOffsetsListAndImagesList(ByVal btbi As BuildingToolBoxItem) As Object()

        Dim mapList As New List(Of FloorToolBoxItem)

        Dim ProjectFloors As New List(Of Integer)
        For Each Floorstack In btbi.FloorsStackPanel.Children
            If TypeOf Floorstack Is FloorToolBoxItem Then
                Dim floor As FloorToolBoxItem = CType(Floorstack, FloorToolBoxItem)
                ProjectFloors.Add(floor.FloorNumber)
            End If
        Next
        ProjectFloors.Sort()
        Do
            For Each FloorstacK In btbi.FloorsStackPanel.Children
                If TypeOf FloorstacK Is FloorToolBoxItem Then
                    Dim floor As FloorToolBoxItem = CType(FloorstacK, FloorToolBoxItem)
                    If floor.FloorNumber = ProjectFloors(0) Then
                        mapList.Add(floor)
                        ProjectFloors.RemoveAt(0)
                        Exit For
                    End If
                End If
            Next

        Loop Until ProjectFloors.Count = 0

        Dim Offsets As New List(Of FloorOffset)
        Dim FloorOffset As FloorOffset

        Dim BitMaps As New List(Of BitmapSource)

        Dim sum As Integer = 0
        For i As Integer = mapList.Count - 1 To 0 Step -1
            If TypeOf mapList(i) Is FloorToolBoxItem Then
                Dim floor As FloorToolBoxItem = CType(mapList(i), FloorToolBoxItem)
                ' The bitmap is added in the same pass as its offset, which keeps the two lists
                ' aligned.
                BitMaps.Add(floor.MyGraphPanel.MapImage)
                FloorOffset = New FloorOffset
                FloorOffset.FloorNumber = floor.FloorNumber
                FloorOffset.offset = sum
                FloorOffset.Bounds = New Rect(0, sum, floor.MyGraphPanel.MapImage.PixelWidth, floor.MyGraphPanel.MapImage.PixelHeight)
                Offsets.Add(FloorOffset)
                sum += floor.MyGraphPanel.MapImage.PixelHeight
            End If
        Next

        ' Callers must cast each element back to its list type.
        Return {Offsets, BitMaps}

    End Function

#End Region


End Class
