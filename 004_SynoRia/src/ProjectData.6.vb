' Serializes the whole navigation project into one XmlDocument, read straight from live UI state:
' the first active POI list, the global display settings as JSON, the campus map's graph panel,
' every building and floor in the buildings tool box, and the global building entrances. Nodes and
' edges come from each graph panel's NodesPanel and ArcsPanel, while each floor's Plotter is
' handled separately: temporary extra nodes and arcs are added to it or removed from it, and all
' extras are removed again near the end. When the call is for a save, map images that are new or
' changed are uploaded first. Their flags are cleared only if the upload succeeds. An empty
' project still yields a placeholder building holding one empty floor, so the output has at least
' one building and each building at least one floor.
#Region " Namespaces "

Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Xml
Imports Newtonsoft.Json
Imports SynoRia.GlobalFunctions
Imports WPFExtensions.Controls
Imports PolygonImageLib
Imports System.Runtime.Serialization.Formatters.Binary

#End Region

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "Server functions"


    ''' <summary>
    ''' Builds an "RENTETOR" root holding, in this order: CategoryList, DisplaySettings, Campus (only
    ''' when a campus map exists), buildings and BuildingEntrances. The floor plotters are changed
    ''' for the duration of the call.
    ''' </summary>
    Public Function ProjectToXml(Optional ByVal IsProjectBeingSaved As Boolean = False) As XmlDocument
        ' arcKey numbers the edges within one edge list. buildingKey only counts written
        ' buildings, so an empty project can be detected after the loop.
        Dim arcKey As Integer = 0
        Dim buildingKey As Integer = 0
        Dim opXmlDoc As New XmlDocument()
        Dim xmldecl = opXmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)

        Dim HTwoTElement = opXmlDoc.CreateElement("RENTETOR")

        ' When the root does not exist yet, DocumentElement is Nothing and the declaration is
        ' simply added. The root is appended after it, so the declaration comes first.
        opXmlDoc.InsertBefore(xmldecl, opXmlDoc.DocumentElement)
        opXmlDoc.AppendChild(HTwoTElement)

        Dim CategoryListElement = opXmlDoc.CreateElement("CategoryList")

        ' Only the first active list is used, even if several are active. When none is active, the
        ' indexed lookup yields Nothing and the else branch writes an empty value.
        Dim ActivePoiList As IEnumerable(Of PoiList) = GlobalFunctions.PoiLists.Where(Function(pl) pl.IsActive = True)

        If Not IsNothing(ActivePoiList(0)) Then
            CategoryListElement.SetAttribute("value", ActivePoiList(0).Name)
        Else
            CategoryListElement.SetAttribute("value", "")
        End If

        HTwoTElement.AppendChild(CategoryListElement)

        Try

            ' The settings object is stored as JSON text inside an attribute. If serialization or
            ' element creation throws, the catch drops the whole DisplaySettings element without
            ' notice and the export continues.
            Dim serializedString As String = JsonConvert.SerializeObject(GlobalFunctions.GlobalDisplaySettings)

            Dim DisplaySettingsElement = opXmlDoc.CreateElement("DisplaySettings")

            DisplaySettingsElement.SetAttribute("value", serializedString)

            HTwoTElement.AppendChild(DisplaySettingsElement)

        Catch ex As Exception

        End Try


        ' The Campus section is written only when a campus map item exists. Its id is always -1,
        ' whereas floors use their MapID.
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then

            Dim CampusMap As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap

            ' Upload happens only on save, with an image present, and when the image changed or
            ' the floor is new. The flags are cleared only on success, so a failed upload is tried
            ' again on the next save.
            If IsProjectBeingSaved AndAlso Not IsNothing(CampusMap.MyGraphPanel.MapImage) Then
                If CampusMap.MyGraphPanel.MapImageUpdated OrElse CampusMap.MyGraphPanel.IsNewFloor Then
                    If CampusMap.MyGraphPanel.UploadMapImage() = True Then
                        CampusMap.MyGraphPanel.MapImageUpdated = False
                        CampusMap.MyGraphPanel.IsNewFloor = False
                    End If
                End If
            End If

            Dim CampusElement = opXmlDoc.CreateElement("Campus")
            CampusElement.SetAttribute("id", -1)
            Dim MapElement = opXmlDoc.CreateElement("map")
            ' Only the file name is kept, with "+" and "#" turned into "_". For example,
            ' "C:\maps\Hall #2+.png" becomes "Hall _2_.png". A Nothing path falls back to ""
            ' through If, so the campus always gets a map element.
            Dim mapPath As String = If(Path.GetFileName(CampusMap.MyGraphPanel.MapImagePath), "")
            mapPath = mapPath.Replace("+", "_").Replace("#", "_")
            MapElement.SetAttribute("path", mapPath)
            CampusElement.AppendChild(MapElement)

            Dim NodesElement = opXmlDoc.CreateElement("nodes")

            ' Each node on the panel becomes a node element. The description is stored through
            ' base64_encode, and isExtraNode is written as "False" for every node here.
            For Each node As EllipseControl In CampusMap.MyGraphPanel.NodesPanel.Children
                Dim nodeElement = opXmlDoc.CreateElement("node")
                nodeElement.SetAttribute("x", node.Point.X.ToString())
                nodeElement.SetAttribute("y", node.Point.Y.ToString())
                nodeElement.SetAttribute("isWayPoint", node.IsWayPoint.ToString())
                nodeElement.SetAttribute("isElevator", node.IsElevator.ToString())
                nodeElement.SetAttribute("isStaircase", node.IsStaircase.ToString())
                nodeElement.SetAttribute("Passable", node.IsPassable.ToString())
                nodeElement.SetAttribute("Accessible", node.IsAccessible.ToString())
                nodeElement.SetAttribute("roomNumber", node.DisplayName)
                nodeElement.SetAttribute("roomDescription", base64_encode(node.Description))
                nodeElement.SetAttribute("isExtraNode", "False")
                nodeElement.SetAttribute("PoiCategoryName", node.PoiCategoryName)
                nodeElement.SetAttribute("IsKiosk", node.IsKiosk.Value)
                nodeElement.SetAttribute("IsBuildingEntrance", node.IsBuildingEntrance)
                nodeElement.SetAttribute("ID", node.ID)
                ' Departments and groups become child elements whose id is their 0-based list
                ' position, not an id of their own. A null or empty list adds no children.
                If Not IsNothing(node.Departments) AndAlso node.Departments.Count > 0 Then
                    For index As Integer = 0 To node.Departments.Count - 1
                        Dim deptElement = opXmlDoc.CreateElement("Department")
                        deptElement.SetAttribute("id", index)
                        deptElement.SetAttribute("name", node.Departments(index).Name)
                        nodeElement.AppendChild(deptElement)
                    Next
                End If
                If Not IsNothing(node.Groups) AndAlso node.Groups.Count > 0 Then
                    For index As Integer = 0 To node.Groups.Count - 1
                        Dim grElement = opXmlDoc.CreateElement("Group")
                        grElement.SetAttribute("id", index)
                        grElement.SetAttribute("name", node.Groups(index).Name)
                        nodeElement.AppendChild(grElement)
                    Next
                End If
                NodesElement.AppendChild(nodeElement)
            Next
            CampusElement.AppendChild(NodesElement)

            arcKey = 0
            Dim EdgesElement = opXmlDoc.CreateElement("edges")

            ' Edge IDs are not read from the arc. They are the 1-based position in ArcsPanel, so
            ' the first edge gets "1". "oneway" is the negation of IsTwoWay.
            For Each arc As ArcControl In CampusMap.MyGraphPanel.ArcsPanel.Children

                arcKey = arcKey + 1
                Dim arcElement = opXmlDoc.CreateElement("edge")

                arcElement.SetAttribute("x", arc.Point1.X.ToString())
                arcElement.SetAttribute("y", arc.Point1.Y.ToString())

                arcElement.SetAttribute("endx", arc.Point2.X.ToString())
                arcElement.SetAttribute("endy", arc.Point2.Y.ToString())

                arcElement.SetAttribute("Passable", arc.IsPassable.ToString())
                arcElement.SetAttribute("Accessible", arc.IsAccessible.ToString())

                arcElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString())
                arcElement.SetAttribute("weight", arc.Weight.ToString())

                arcElement.SetAttribute("Name", arc.DisplayName)
                arcElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString())

                arcElement.SetAttribute("ID", arcKey.ToString())

                EdgesElement.AppendChild(arcElement)

            Next

            CampusElement.AppendChild(EdgesElement)

            HTwoTElement.AppendChild(CampusElement)
        End If

        Dim BuildingsElement = opXmlDoc.CreateElement("buildings")
        buildingKey = 0

        ' Only BuildingToolBoxItem children are exported; any other child of the stack panel is
        ' skipped and not counted.
        For Each o As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf (o) Is BuildingToolBoxItem Then
                Dim bd As BuildingToolBoxItem = o

                Dim BuildingElement = opXmlDoc.CreateElement("building")
                BuildingElement.SetAttribute("name", bd.BuildingName)
                BuildingElement.SetAttribute("id", bd.BuildingId)
                buildingKey = buildingKey + 1


                ' Floors are reordered by FloorNumber so they are written in ascending order,
                ' whatever their order in the panel.
                Dim SortedFloorList As New List(Of FloorToolBoxItem)
                Dim FloorIdList As New List(Of Integer)

                For Each o2 As Object In bd.FloorsStackPanel.Children
                    If TypeOf (o2) Is FloorToolBoxItem Then
                        Dim fld As FloorToolBoxItem = o2
                        FloorIdList.Add(fld.FloorNumber)
                    End If
                Next

                FloorIdList.Sort()

                ' Each pass scans the panel and takes the first floor whose number equals the
                ' smallest id left, then removes that id. For example, panel order 3,1,2 gives ids
                ' [1,2,3]; the passes add floors 1, 2 and 3 in turn. With no floors, the body
                ' finds nothing and the loop ends after one pass.
                Do
                    For Each o2 As Object In bd.FloorsStackPanel.Children
                        If TypeOf (o2) Is FloorToolBoxItem Then
                            Dim fld As FloorToolBoxItem = o2
                            If fld.FloorNumber = FloorIdList(0) Then
                                SortedFloorList.Add(fld)
                                FloorIdList.RemoveAt(0)
                                Exit For
                            End If
                        End If
                    Next
                Loop Until FloorIdList.Count <= 0


                ' A building with no floors still gets one placeholder floor, numbered 1, with an
                ' empty map path and empty nodes and edges.
                If SortedFloorList.Count = 0 Then
                    Dim newfloorElement = opXmlDoc.CreateElement("floor")
                    newfloorElement.SetAttribute("name", "Floor #1")
                    newfloorElement.SetAttribute("floorNum", "1")

                    Dim newMapElement = opXmlDoc.CreateElement("map")
                    newMapElement.SetAttribute("path", "")
                    newfloorElement.AppendChild(newMapElement)

                    Dim newNodesElement = opXmlDoc.CreateElement("nodes")
                    newfloorElement.AppendChild(newNodesElement)

                    Dim newEdgesElement = opXmlDoc.CreateElement("edges")
                    newfloorElement.AppendChild(newEdgesElement)

                    BuildingElement.AppendChild(newfloorElement)


                End If


                For Each fl As FloorToolBoxItem In SortedFloorList

                    ' The flag stays True only when no arc in the Plotter is two-way, which
                    ' includes an empty Plotter. In that case two extra nodes at (0,0) and (1,1)
                    ' are added, joined through Add2Arcs with weight 3. Otherwise, extra arcs and
                    ' nodes left over from an earlier call are removed.
                    Dim bTwoWay As Boolean = True


                    For Each ar As Arc In fl.MyGraphPanel.Plotter.Arcs
                        If ar.isTwoWay Then
                            bTwoWay = False
                            Exit For
                        End If
                    Next

                    If bTwoWay = True Then
                        Dim n1 As Node = fl.MyGraphPanel.Plotter.AddNode(0.0F, 0.0F, 0.0F)
                        Dim n2 As Node = fl.MyGraphPanel.Plotter.AddNode(1.0F, 1.0F, 0.0F)
                        n1.isExtraNode = True
                        n2.isExtraNode = True
                        fl.MyGraphPanel.Plotter.Add2Arcs(n1, n2, 3.0F, "", True, True, True)
                    Else
                        ' Both removal loops run from the last index down, so RemoveAt never
                        ' shifts an entry that has not been checked yet.
                        For k As Integer = fl.MyGraphPanel.Plotter.Arcs.Count - 1 To 0 Step -1
                            Dim ar As Arc = fl.MyGraphPanel.Plotter.Arcs(k)
                            If ar.isExtraArc Then
                                fl.MyGraphPanel.Plotter.Arcs.RemoveAt(k)
                            End If
                        Next
                        For k As Integer = fl.MyGraphPanel.Plotter.Nodes.Count - 1 To 0 Step -1
                            Dim nd As Node = fl.MyGraphPanel.Plotter.Nodes(k)
                            If nd.isExtraNode Then
                                fl.MyGraphPanel.Plotter.Nodes.RemoveAt(k)
                            End If
                        Next
                    End If

                    ' Same upload rule as the campus map: only on save, only for new or changed
                    ' images, and flags cleared only after a successful upload.
                    If IsProjectBeingSaved AndAlso Not IsNothing(fl.MyGraphPanel.MapImage) Then
                        If fl.MyGraphPanel.MapImageUpdated OrElse fl.MyGraphPanel.IsNewFloor Then
                            If fl.MyGraphPanel.UploadMapImage() = True Then
                                fl.MyGraphPanel.MapImageUpdated = False
                                fl.MyGraphPanel.IsNewFloor = False
                            End If
                        End If
                    End If

                    arcKey = 0

                    'create an element for this floor
                    Dim floorElement = opXmlDoc.CreateElement("floor")
                    floorElement.SetAttribute("name", fl.FloorName)
                    ' The floor id comes from MapID, and floorNum from FloorNumber, the value the
                    ' floors were sorted by.
                    floorElement.SetAttribute("id", fl.MapID)
                    floorElement.SetAttribute("floorNum", fl.FloorNumber)


                    ' Unlike the campus map, a floor with an empty or missing image path gets no
                    ' map element at all.
                    If Not String.IsNullOrEmpty(fl.MyGraphPanel.MapImagePath) Then

                        Dim mapElement = opXmlDoc.CreateElement("map")
                        Dim mapPath As String = Path.GetFileName(fl.MyGraphPanel.MapImagePath)
                        mapPath = mapPath.Replace("+", "_").Replace("#", "_")
                        mapElement.SetAttribute("path", mapPath)
                        floorElement.AppendChild(mapElement)
                    End If

                    Dim nodesElement = opXmlDoc.CreateElement("nodes")

                    ' Floor nodes carry the same attributes and child elements as campus nodes, so
                    ' both sections can be read the same way.
                    For Each node As EllipseControl In fl.MyGraphPanel.NodesPanel.Children

                        Dim nodeElement = opXmlDoc.CreateElement("node")
                        nodeElement.SetAttribute("x", node.Point.X.ToString())
                        nodeElement.SetAttribute("y", node.Point.Y.ToString())
                        nodeElement.SetAttribute("isWayPoint", node.IsWayPoint.ToString())
                        nodeElement.SetAttribute("isElevator", node.IsElevator.ToString())
                        nodeElement.SetAttribute("isStaircase", node.IsStaircase.ToString())
                        nodeElement.SetAttribute("Passable", node.IsPassable.ToString())
                        nodeElement.SetAttribute("Accessible", node.IsAccessible.ToString())
                        nodeElement.SetAttribute("roomNumber", node.DisplayName)
                        nodeElement.SetAttribute("roomDescription", base64_encode(node.Description))
                        nodeElement.SetAttribute("isExtraNode", "False")
                        nodeElement.SetAttribute("PoiCategoryName", node.PoiCategoryName)
                        nodeElement.SetAttribute("IsKiosk", node.IsKiosk.Value)
                        nodeElement.SetAttribute("IsBuildingEntrance", node.IsBuildingEntrance)
                        nodeElement.SetAttribute("ID", node.ID)
                        If Not IsNothing(node.Departments) AndAlso node.Departments.Count > 0 Then
                            For index As Integer = 0 To node.Departments.Count - 1
                                Dim deptElement = opXmlDoc.CreateElement("Department")
                                deptElement.SetAttribute("id", index)
                                deptElement.SetAttribute("name", node.Departments(index).Name)
                                nodeElement.AppendChild(deptElement)
                            Next
                        End If
                        If Not IsNothing(node.Groups) AndAlso node.Groups.Count > 0 Then
                            For index As Integer = 0 To node.Groups.Count - 1
                                Dim grElement = opXmlDoc.CreateElement("Group")
                                grElement.SetAttribute("id", index)
                                grElement.SetAttribute("name", node.Groups(index).Name)
                                nodeElement.AppendChild(grElement)
                            Next
                        End If
                        nodesElement.AppendChild(nodeElement)
                    Next
                    floorElement.AppendChild(nodesElement)

                    ' Edge IDs restart at 1 on every floor, so an edge is identified only by its
                    ' floor and position, not across the building.
                    arcKey = 0

                    Dim edgesElement = opXmlDoc.CreateElement("edges")

                    For Each arc As ArcControl In fl.MyGraphPanel.ArcsPanel.Children

                        arcKey = arcKey + 1
                        Dim arcElement = opXmlDoc.CreateElement("edge")

                        arcElement.SetAttribute("x", arc.Point1.X.ToString())
                        arcElement.SetAttribute("y", arc.Point1.Y.ToString())

                        arcElement.SetAttribute("endx", arc.Point2.X.ToString())
                        arcElement.SetAttribute("endy", arc.Point2.Y.ToString())
                        arcElement.SetAttribute("Passable", arc.IsPassable.ToString())
                        arcElement.SetAttribute("Accessible", arc.IsAccessible.ToString())
                        arcElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString())
                        arcElement.SetAttribute("weight", arc.Weight.ToString())

                        arcElement.SetAttribute("Name", arc.DisplayName)
                        arcElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString())

                        arcElement.SetAttribute("ID", arcKey.ToString())

                        edgesElement.AppendChild(arcElement)
                    Next

                    floorElement.AppendChild(edgesElement)

                    BuildingElement.AppendChild(floorElement)
                Next

                ' The per-floor offsets are used below to turn associated node Y values back into
                ' floor-local coordinates.
                Dim Offsets As List(Of FloorOffset) = GetOffsetsList(bd)

                Dim verticalLiftGroupsElement = opXmlDoc.CreateElement("VerticalLiftGroups")

                ' Each lift group records Type and Direction twice, as the member name and as its
                ' numeric value.
                For Each vlGroup As VerticalLiftEx In bd.ElevatorGroups

                    Dim groupElement = opXmlDoc.CreateElement("VerticalLift")
                    groupElement.SetAttribute("ID", vlGroup.ID)
                    groupElement.SetAttribute("Name", vlGroup.Name)
                    groupElement.SetAttribute("Type", vlGroup.Type.ToString())
                    groupElement.SetAttribute("TypeAsInt", vlGroup.Type)
                    groupElement.SetAttribute("Direction", vlGroup.Direction.ToString())
                    groupElement.SetAttribute("DirectionAsInt", vlGroup.Direction)
                    groupElement.SetAttribute("IsDisabled", vlGroup.IsDisabled)

                    Dim floorNodesElement = opXmlDoc.CreateElement("FloorNodes")

                    ' Each elevator becomes one FloorNode carrying its owner's floor number and
                    ' TrueID. Its Position is the owner node before offset, with Z fixed at 0.
                    For Each elvtr As Elevator In vlGroup.Elevators
                        Dim floorNodeElement = opXmlDoc.CreateElement("FloorNode")

                        floorNodeElement.SetAttribute("FloorNumber", elvtr.OwnersFloorNumber)
                        floorNodeElement.SetAttribute("TrueID", elvtr.EllipseControlTrueId)

                        Dim currentNodeElement = opXmlDoc.CreateElement("Node")
                        currentNodeElement.SetAttribute("Position", New Node(elvtr.OwnersNode_NotOffset.X, elvtr.OwnersNode_NotOffset.Y, 0.0).ToString())
                        Dim assocFloorNodeString As String = ""

                        ' Builds a comma-separated list of Node strings for the associated nodes.
                        ' Entries that are Nothing or have no floor number are skipped, and a
                        ' comma is added only after something has already been written.
                        For a As Integer = 0 To elvtr.AssocNodes.Count - 1
                            If IsNothing(elvtr.AssocNodes(a)) OrElse elvtr.AssocNodes(a).FloorNumber Is Nothing Then
                                ' A missing associated node, or one without a floor number, is
                                ' left out of the list.
                            Else
                                If assocFloorNodeString.Length > 0 AndAlso Not IsNothing(elvtr.AssocNodes(a)) Then
                                    assocFloorNodeString = assocFloorNodeString & ","
                                End If
                                If Not IsNothing(elvtr.AssocNodes(a)) Then
                                    Dim yValue = elvtr.AssocNodes(a).Y

                                    ' Only the first offset whose floor number matches is
                                    ' subtracted. For example, Y 500 on floor 2 with offset 300
                                    ' becomes 200. If no floor matches, Y is kept as is.
                                    For Each offsetObj In Offsets
                                        If offsetObj.FloorNumber = elvtr.AssocNodes(a).FloorNumber.Value Then
                                            yValue = yValue - offsetObj.offset
                                            Exit For
                                        End If
                                    Next

                                    ' X is copied unchanged, and Z carries the associated node's
                                    ' floor number, so each entry says which floor it is on.
                                    Dim n As New Node(elvtr.AssocNodes(a).X, yValue, elvtr.AssocNodes(a).FloorNumber.Value)
                                    assocFloorNodeString = assocFloorNodeString & n.ToString()
                                End If
                            End If
                        Next

                        ' The attribute is written even when no usable associated node exists; it
                        ' is then an empty string.
                        currentNodeElement.SetAttribute("AssocFloorNodeString", assocFloorNodeString)
                        floorNodeElement.AppendChild(currentNodeElement)
                        floorNodesElement.AppendChild(floorNodeElement)
                    Next

                    groupElement.AppendChild(floorNodesElement)

                    verticalLiftGroupsElement.AppendChild(groupElement)
                Next

                BuildingElement.AppendChild(verticalLiftGroupsElement)

                BuildingsElement.AppendChild(BuildingElement)
            End If
        Next

        ' With no building items, a placeholder building is written. It has a name but no id, and
        ' holds one empty floor numbered 1.
        If buildingKey = 0 Then
            Dim newBuildingElement = opXmlDoc.CreateElement("building")
            newBuildingElement.SetAttribute("name", "Building #1")

            Dim newfloorElement = opXmlDoc.CreateElement("floor")
            newfloorElement.SetAttribute("name", "Floor #1")
            newfloorElement.SetAttribute("floorNum", "1")

            Dim newMapElement = opXmlDoc.CreateElement("map")
            newMapElement.SetAttribute("path", "")
            newfloorElement.AppendChild(newMapElement)

            Dim newNodesElement = opXmlDoc.CreateElement("nodes")
            newfloorElement.AppendChild(newNodesElement)

            Dim newEdgesElement = opXmlDoc.CreateElement("edges")
            newfloorElement.AppendChild(newEdgesElement)

            newBuildingElement.AppendChild(newfloorElement)
            BuildingsElement.AppendChild(newBuildingElement)

        End If


        HTwoTElement.AppendChild(BuildingsElement)

        ' Removes the extra arcs and nodes from every floor's plotter again, so they only exist
        ' while the XML is being built. This runs after the buildings loop.
        For Each o As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children

            If TypeOf (o) Is BuildingToolBoxItem Then
                Dim bd As BuildingToolBoxItem = o

                For Each o2 As Object In bd.FloorsStackPanel.Children

                    If TypeOf (o2) Is FloorToolBoxItem Then
                        Dim fld As FloorToolBoxItem = o2

                        ' This runs for every floor, including floors where nothing was added
                        ' above. In that case no arc or node is flagged and nothing is removed.
                        For f As Integer = fld.MyGraphPanel.Plotter.Arcs.Count - 1 To 0 Step -1
                            Dim ar As Arc = fld.MyGraphPanel.Plotter.Arcs(f)
                            If ar.isExtraArc Then
                                fld.MyGraphPanel.Plotter.Arcs.RemoveAt(f)
                            End If
                        Next
                        For f As Integer = fld.MyGraphPanel.Plotter.Nodes.Count - 1 To 0 Step -1
                            Dim nd As Node = fld.MyGraphPanel.Plotter.Nodes(f)
                            If nd.isExtraNode Then
                                fld.MyGraphPanel.Plotter.Nodes.RemoveAt(f)
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Dim BuildingEntrancesElement = opXmlDoc.CreateElement("BuildingEntrances")

        ' If any entrance throws, a message box is shown. Entrances appended before the failure
        ' stay in the element, and the element is still added to the root.
        Try

            For Each bldgEntrance As BuildingEntrance In GlobalFunctions.BuildingEntrances

                Dim bldgEntranceElement = opXmlDoc.CreateElement("BuildingEntrance")

                bldgEntranceElement.SetAttribute("ID", bldgEntrance.ID)
                bldgEntranceElement.SetAttribute("Name", bldgEntrance.Name)
                ' An entrance refers to its building by BuildingId and to its floor by
                ' FloorNumber. The two waypoints are stored as Point.ToString text, not as node
                ' IDs.
                bldgEntranceElement.SetAttribute("CampusNode", bldgEntrance.CampusWaypoint.Point.ToString())
                bldgEntranceElement.SetAttribute("BuildingId", bldgEntrance.Building.BuildingId)
                bldgEntranceElement.SetAttribute("FloorNumber", bldgEntrance.Floor.FloorNumber)
                bldgEntranceElement.SetAttribute("FloorNode", bldgEntrance.FloorWaypoint.Point.ToString())

                BuildingEntrancesElement.AppendChild(bldgEntranceElement)
            Next

        Catch ex As Exception
            MsgBox("Please tell Sam that an error occurred while creating XML data for 'BuildingEntrances' at line #1914 in file 'ProjectData.vb'")
        End Try

        HTwoTElement.AppendChild(BuildingEntrancesElement)

        ' The document is only returned; writing it to disk or sending it anywhere is left to the
        ' caller.
        Return opXmlDoc
    End Function

#End Region


End Class
