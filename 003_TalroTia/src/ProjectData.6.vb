' Builds an XML snapshot of the editor's current state, read directly from the live WPF toolbox
' panels rather than from a separate model. ProjectToXmlDoc creates the RENTETOR root and fills it
' with the active POI list name, the display settings as JSON, the campus graph from
' CampusToXmlNode and one element per building from BuildingToXmlNode. BuildingToXmlNode writes
' the building's entrances and vertical lift groups, then calls FloorToXmlNode for each floor.
' Every element is created through the XmlDocument passed in, and children appear in the order of
' the panels' children. BuildingToXml repeats the entrance and lift sections into a standalone
' string that has no floors.
Imports System.ComponentModel
Imports System.Xml
Imports System.Web.HttpUtility
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports Newtonsoft.Json
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "Xml Export"
    ''' <summary>
    ''' Serializes Many Members of this instance to xml
    ''' </summary>
    ''' <returns>Returns an xml Document of the classes members</returns>
    Public Function ProjectToXmlDoc() As XmlDocument
        Dim doc As New XmlDocument()

        ' The declaration has to go in before the root element is appended. DocumentElement is
        ' still Nothing here, so InsertBefore places the declaration as the first child.
        Dim DocDelc As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        Dim DocEl As XmlElement = doc.CreateElement("RENTETOR")

        doc.InsertBefore(DocDelc, doc.DocumentElement)


        doc.AppendChild(DocEl)

        ' Despite its name, this element holds only one value: the name of the first active list
        ' in PoiLists order. It is an empty string when no list is active.
        Dim ProjectDetailsEl As XmlElement = doc.CreateElement("CategoryList")
        Dim ActivePoiList = (From a In PoiLists Where a.IsActive = True)

        If Not IsNothing(ActivePoiList.ElementAtOrDefault(0)) Then
            ProjectDetailsEl.SetAttribute("value", ActivePoiList(0).Name)
        Else
            ProjectDetailsEl.SetAttribute("value", "")
        End If

        DocEl.AppendChild(ProjectDetailsEl)
        ' A serialization failure is swallowed, so the DisplaySettings element is then missing
        ' from the output. It is the only step wrapped this way, so exceptions from the campus or
        ' building export still propagate to the caller.
        Try
            Dim GlobalDisplaySettingsString As String = JsonConvert.SerializeObject(GlobalDisplaySettings)

            Dim GSSelement As XmlElement = doc.CreateElement("DisplaySettings")
            GSSelement.SetAttribute("value", GlobalDisplaySettingsString)
            DocEl.AppendChild(GSSelement)
        Catch ex As Exception

        End Try


        ' The Campus element comes before buildings and is written only when the campus toolbox
        ' holds a map; otherwise the document has no Campus element at all.
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            Dim cmtbi As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap

            Dim CampusEl As XmlElement = CampusToXmlNode(doc, cmtbi)
            DocEl.AppendChild(CampusEl)

        End If

        Dim BuildingsEl As XmlElement = doc.CreateElement("buildings")

        ' Only BuildingToolBoxItem children are exported, in the panel's visual order; any other
        ' child of the stack panel is skipped silently.
        For Each coll As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf coll Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = DirectCast(coll, BuildingToolBoxItem)
                Dim buildingEl As XmlElement = BuildingToXmlNode(doc, btbi)

                BuildingsEl.AppendChild(buildingEl)
            End If
        Next

        DocEl.AppendChild(BuildingsEl)
        Return doc
    End Function

#Region "building xml"

    ''' <summary>
    ''' The building's DataBaseId is always written here. The sections go in a fixed order:
    ''' BuildingEntrances, then VerticalLiftGroups, then one floor element per floor.
    ''' </summary>
    Public Function BuildingToXmlNode(xmlDoc As XmlDocument, btbi As BuildingToolBoxItem) As XmlElement
        Dim buildingEl As XmlElement = xmlDoc.CreateElement("building")
        buildingEl.SetAttribute("DataBaseId", btbi.DataBaseId)
        buildingEl.SetAttribute("name", btbi.BuildingName)

        buildingEl.SetAttribute("id", btbi.BuildingId)

        Dim buildingEntrancesEl As XmlElement = xmlDoc.CreateElement("BuildingEntrances")


        For Each it As BuildingEntrance In BuildingEntrances
            ' Entrances are matched to this building by object reference, not by BuildingId, so an
            ' entrance that points at a different instance with the same id is not exported here.
            If it.Building Is btbi Then
                Dim BuildingEntranceEl As XmlElement = xmlDoc.CreateElement("BuildingEntrance")
                BuildingEntranceEl.SetAttribute("ID", it.ID)
                BuildingEntranceEl.SetAttribute("Name", it.Name)
                BuildingEntranceEl.SetAttribute("CampusNode", it.CampusWaypoint.Point.ToString())
                BuildingEntranceEl.SetAttribute("BuildingId", it.Building.BuildingId)
                BuildingEntranceEl.SetAttribute("FloorNumber", it.Floor.FloorNumber)
                BuildingEntranceEl.SetAttribute("FloorNode", it.FloorWaypoint.Point.ToString())
                buildingEntrancesEl.AppendChild(BuildingEntranceEl)

            End If
        Next
        buildingEl.AppendChild(buildingEntrancesEl)


        ' These per-floor offsets are used below to shift each associated node's Y back to the
        ' floor's own coordinates before it is written.
        Dim offsList As List(Of FloorOffset) = GetOffsetsList(btbi)


        Dim verticalLiftGroupsEl As XmlElement = xmlDoc.CreateElement("VerticalLiftGroups")


        For Each it As VerticalLiftEx In btbi.ElevatorGroups
            Dim verticalLiftEl As XmlElement = xmlDoc.CreateElement("VerticalLift")
            verticalLiftEl.SetAttribute("ID", it.ID)

            verticalLiftEl.SetAttribute("Name", it.Name)
            verticalLiftEl.SetAttribute("Type", it.Type.ToString())
            ' Passing the enum where a String is expected uses VB's implicit conversion, which
            ' yields the underlying number. A member with value 2 therefore writes its name in
            ' Type and "2" in TypeAsInt.
            verticalLiftEl.SetAttribute("TypeAsInt", it.Type)
            verticalLiftEl.SetAttribute("Direction", it.Direction.ToString()) 'ElevatorDirection
            verticalLiftEl.SetAttribute("DirectionAsInt", it.Direction)

            Dim floorNodesEl As XmlElement = xmlDoc.CreateElement("FloorNodes")

            For Each e As Elevator In it.Elevators

                Dim floorNodeEl As XmlElement = xmlDoc.CreateElement("FloorNode")
                floorNodeEl.SetAttribute("FloorNumber", e.OwnersFloorNumber)
                Dim nodeEl As XmlElement = xmlDoc.CreateElement("Node")

                ' The owner's position is written from the non-offset coordinates with Z fixed at
                ' 0. Associated nodes below instead carry their floor number in Z.
                nodeEl.SetAttribute("Position", (New Node(e.OwnersNode_NotOffset.X, e.OwnersNode_NotOffset.Y, 0)).ToString)

                Dim AssocFloorNodeString As String = ""
                For i As Integer = 0 To e.AssocNodes.Count - 1
                    ' A non-null associated node without a floor number aborts the whole export,
                    ' because its floor number is needed for both the offset lookup and the Node's
                    ' Z. Null entries are skipped instead.
                    If Not IsNothing(e.AssocNodes(i)) AndAlso Not e.AssocNodes(i).FloorNumber.HasValue Then
                        Throw New Exception("e.AssocNodes(i).FloorNumber.HasValue = False!")
                    End If

                    ' A comma goes before each non-null entry after index 0. For AssocNodes [A,
                    ' Nothing, B] the result is "A,B", and an empty list gives "".
                    If i > 0 AndAlso Not IsNothing(e.AssocNodes(i)) Then AssocFloorNodeString &= ","
                    If Not IsNothing(e.AssocNodes(i)) Then
                        Dim newY As Double = e.AssocNodes(i).Y
                        ' Only the first offset whose FloorNumber matches is subtracted. For
                        ' example, Y=1250 with an offset of 1000 for that floor writes 250, while
                        ' a floor with no offset entry keeps its Y unchanged.
                        For Each fo As FloorOffset In offsList
                            If fo.FloorNumber = e.AssocNodes(i).FloorNumber.Value Then
                                newY -= fo.offset
                                Exit For
                            End If
                        Next

                        Dim nod As New Node(e.AssocNodes(i).X, newY, e.AssocNodes(i).FloorNumber.Value)
                        AssocFloorNodeString &= nod.ToString()
                    End If
                Next

                nodeEl.SetAttribute("AssocFloorNodeString", AssocFloorNodeString)

                floorNodeEl.AppendChild(nodeEl)

                floorNodesEl.AppendChild(floorNodeEl)

            Next


            verticalLiftEl.AppendChild(floorNodesEl)

            verticalLiftGroupsEl.AppendChild(verticalLiftEl)
        Next
        buildingEl.AppendChild(verticalLiftGroupsEl)


        ' Floors become direct children of the building element, after VerticalLiftGroups, in
        ' FloorsStackPanel order. Children that are not FloorToolBoxItem are ignored.
        For Each coll As Object In btbi.FloorsStackPanel.Children
            If TypeOf coll Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = DirectCast(coll, FloorToolBoxItem)
                Dim floorEl As XmlElement = FloorToXmlNode(xmlDoc, ftbi)

                buildingEl.AppendChild(floorEl)
            End If
        Next


        Return buildingEl

    End Function
#End Region

#Region "Floors xml"
    ''' <summary>
    ''' Writes one floor as a map reference, a nodes list and an edges list. All of them are read
    ''' from the floor's graph panel at the time of the call.
    ''' </summary>
    Public Function FloorToXmlNode(xmlDoc As XmlDocument, ftbi As FloorToolBoxItem) As XmlElement
        Dim floorEl As XmlElement = xmlDoc.CreateElement("floor")
        floorEl.SetAttribute("DataBaseId", ftbi.DataBaseId)

        floorEl.SetAttribute("id", ftbi.MapID)
        floorEl.SetAttribute("name", ftbi.FloorName)
        floorEl.SetAttribute("floorNum", ftbi.FloorNumber)


        Dim imageFilePath As String

        ' The map element is written only when an image path exists. Only the file name is kept,
        ' with + and # turned into underscores, so "C:\maps\Floor+1#B.png" becomes
        ' "Floor_1_B.png".
        If Not String.IsNullOrEmpty(ftbi.MyGraphPanel.MapImagePath) Then
            Dim mapEl As XmlElement = xmlDoc.CreateElement("map")
            imageFilePath = System.IO.Path.GetFileName(ftbi.MyGraphPanel.MapImagePath)
            imageFilePath = imageFilePath.Replace("+", "_").Replace("#", "_")
            mapEl.SetAttribute("path", imageFilePath)
            floorEl.AppendChild(mapEl)
        End If

        Dim nodesEl As XmlElement = xmlDoc.CreateElement("nodes")

        For Each coll As Object In ftbi.MyGraphPanel.NodesPanel.Children
            ' DirectCast requires every child of NodesPanel to be an EllipseControl. Any other
            ' child throws InvalidCastException and ends the export.
            Dim ec As EllipseControl = DirectCast(coll, EllipseControl)
            Dim nodeEl As XmlElement = xmlDoc.CreateElement("node")
            nodeEl.SetAttribute("x", ec.Point.X.ToString())
            nodeEl.SetAttribute("y", ec.Point.Y.ToString())
            nodeEl.SetAttribute("isWayPoint", ec.IsWayPoint.ToString())
            nodeEl.SetAttribute("isElevator", ec.IsElevator.ToString())
            nodeEl.SetAttribute("isStaircase", ec.IsStaircase.ToString())
            nodeEl.SetAttribute("Passable", ec.IsPassable.ToString())
            nodeEl.SetAttribute("Accessible", ec.IsAccessible.ToString())
            nodeEl.SetAttribute("roomNumber", ec.DisplayName)
            ' Unlike roomNumber, the description goes through base64_encode before it is written,
            ' so readers must reverse that step.
            nodeEl.SetAttribute("roomDescription", base64_encode(ec.Description))

            'Required for older versions of map serial. Prevents errors, so removing wont cause any issues.
            nodeEl.SetAttribute("isExtraNode", "False")

            'New Apr 30
            nodeEl.SetAttribute("PoiCategoryName", ec.PoiCategoryName)
            nodeEl.SetAttribute("IsKiosk", ec.IsKiosk)
            nodeEl.SetAttribute("IsBuildingEntrance", ec.IsBuildingEntrance)
            'End New Apr 30


            nodeEl.SetAttribute("ID", ec.ID)


            ' The id on Department and Group children is the position in the node's list, starting
            ' at 0 for every node, not a stored identifier. A Nothing or empty list writes no
            ' children.
            If Not IsNothing(ec.Departments) AndAlso ec.Departments.Count > 0 Then
                For i As Integer = 0 To ec.Departments.Count - 1
                    Dim depEl As XmlElement = xmlDoc.CreateElement("Department")
                    depEl.SetAttribute("id", i)
                    depEl.SetAttribute("name", ec.Departments(i).Name)
                    nodeEl.AppendChild(depEl)
                Next
            End If


            If Not IsNothing(ec.Groups) AndAlso ec.Groups.Count > 0 Then
                For i As Integer = 0 To ec.Groups.Count - 1
                    Dim depEl As XmlElement = xmlDoc.CreateElement("Group")
                    depEl.SetAttribute("id", i)
                    depEl.SetAttribute("name", ec.Groups(i).Name)
                    nodeEl.AppendChild(depEl)
                Next
            End If

            nodesEl.AppendChild(nodeEl)
        Next


        floorEl.AppendChild(nodesEl)


        ' Edge IDs are generated on the fly, starting at 1 for each floor in ArcsPanel order. The
        ' same ID therefore repeats across floors and can change if arcs are reordered.
        Dim edgesCounter As Integer = 0
        Dim edgesEl As XmlElement = xmlDoc.CreateElement("edges")

        For Each coll As Object In ftbi.MyGraphPanel.ArcsPanel.Children
            ' As with nodes, every ArcsPanel child must be an ArcControl or the cast throws.
            Dim ac As ArcControl = DirectCast(coll, ArcControl)
            edgesCounter += 1
            Dim edgeEl As XmlElement = xmlDoc.CreateElement("edge")
            ' Edges reference their endpoints by coordinates rather than node IDs. A reader links
            ' edges to nodes by matching these x/y values against the node positions.
            edgeEl.SetAttribute("x", ac.Point1.X.ToString())
            edgeEl.SetAttribute("y", ac.Point1.Y.ToString())
            edgeEl.SetAttribute("endx", ac.Point2.X.ToString())
            edgeEl.SetAttribute("endy", ac.Point2.Y.ToString())
            edgeEl.SetAttribute("Passable", ac.IsPassable.ToString())
            edgeEl.SetAttribute("Accessible", ac.IsAccessible.ToString())
            ' The stored flag is the inverse of IsTwoWay, so a two-way arc writes oneway="False".
            edgeEl.SetAttribute("oneway", (Not ac.IsTwoWay).ToString())
            edgeEl.SetAttribute("weight", ac.Weight.ToString())

            'New Nov 22, 2013
            edgeEl.SetAttribute("Name", ac.DisplayName)
            ' The extra-arc flag is written as the arc's actual value, whereas nodes always write
            ' isExtraNode as "False" regardless of the control.
            edgeEl.SetAttribute("isExtraArc", ac.IsExtraArc.ToString())
            'end new

            edgeEl.SetAttribute("ID", edgesCounter.ToString)
            edgesEl.AppendChild(edgeEl)
        Next


        floorEl.AppendChild(edgesEl)
        Return floorEl
    End Function
#End Region

#Region "Campus Map xml"
    ''' <summary>
    ''' Mirrors FloorToXmlNode for the campus graph, with two differences: the element has no id,
    ''' name or floor number, and the map element is always present.
    ''' </summary>
    Public Function CampusToXmlNode(xmlDoc As XmlDocument, cmtbi As CampusMapToolBoxItem) As XmlElement
        Dim campusEl As XmlElement = xmlDoc.CreateElement("Campus")
        campusEl.SetAttribute("DataBaseId", cmtbi.DataBaseId)

        Dim nameOfFile As String

        Dim mapEl As XmlElement = xmlDoc.CreateElement("map")


        ' The If fallback turns a Nothing file name into "", so the Replace calls are safe. A
        ' campus with no image therefore writes path="".
        nameOfFile = If(System.IO.Path.GetFileName(cmtbi.MyGraphPanel.MapImagePath), "")
        nameOfFile = nameOfFile.Replace("+", "_").Replace("#", "_")

        mapEl.SetAttribute("path", nameOfFile)


        campusEl.AppendChild(mapEl)

        Dim nodesEl As XmlElement = xmlDoc.CreateElement("nodes")
        ' The same node layout as floors, so one reader can parse both. The DirectCast rule
        ' applies here too.
        For Each coll As Object In cmtbi.MyGraphPanel.NodesPanel.Children
            Dim ec As EllipseControl = DirectCast(coll, EllipseControl)
            Dim nodeEl As XmlElement = xmlDoc.CreateElement("node")
            nodeEl.SetAttribute("x", ec.Point.X.ToString())
            nodeEl.SetAttribute("y", ec.Point.Y.ToString())
            nodeEl.SetAttribute("isWayPoint", ec.IsWayPoint.ToString())
            nodeEl.SetAttribute("isElevator", ec.IsElevator.ToString())
            nodeEl.SetAttribute("isStaircase", ec.IsStaircase.ToString())
            nodeEl.SetAttribute("Passable", ec.IsPassable.ToString())
            nodeEl.SetAttribute("Accessible", ec.IsAccessible.ToString())
            nodeEl.SetAttribute("roomNumber", ec.DisplayName)
            nodeEl.SetAttribute("roomDescription", base64_encode(ec.Description))


            'Required for older versions of map serial. Prevents errors,
            'so removing wont cause any issues.
            nodeEl.SetAttribute("isExtraNode", "False")

            'New Apr 30
            nodeEl.SetAttribute("PoiCategoryName", ec.PoiCategoryName)
            nodeEl.SetAttribute("IsKiosk", ec.IsKiosk)
            nodeEl.SetAttribute("IsBuildingEntrance", ec.IsBuildingEntrance)
            'End New Apr 30

            nodeEl.SetAttribute("ID", ec.ID)


            If Not IsNothing(ec.Departments) AndAlso ec.Departments.Count > 0 Then
                For i As Integer = 0 To ec.Departments.Count - 1
                    Dim depEl As XmlElement = xmlDoc.CreateElement("Department")
                    depEl.SetAttribute("id", i)
                    depEl.SetAttribute("name", ec.Departments(i).Name)
                    nodeEl.AppendChild(depEl)
                Next
            End If


            If Not IsNothing(ec.Groups) AndAlso ec.Groups.Count > 0 Then
                For i As Integer = 0 To ec.Groups.Count - 1
                    Dim depEl As XmlElement = xmlDoc.CreateElement("Group")
                    depEl.SetAttribute("id", i)
                    depEl.SetAttribute("name", ec.Groups(i).Name)
                    nodeEl.AppendChild(depEl)
                Next
            End If


            nodesEl.AppendChild(nodeEl)
        Next

        campusEl.AppendChild(nodesEl)


        Dim edgesCounter As Integer = 0
        Dim edgesEl As XmlElement = xmlDoc.CreateElement("edges")
        ' Campus edge IDs also start at 1, so they overlap with floor edge IDs. They are unique
        ' only within the Campus element.
        For Each coll As Object In cmtbi.MyGraphPanel.ArcsPanel.Children
            Dim ac As ArcControl = DirectCast(coll, ArcControl)
            edgesCounter += 1

            Dim edgeEl As XmlElement = xmlDoc.CreateElement("edge")
            edgeEl.SetAttribute("x", ac.Point1.X.ToString())
            edgeEl.SetAttribute("y", ac.Point1.Y.ToString())
            edgeEl.SetAttribute("endx", ac.Point2.X.ToString())
            edgeEl.SetAttribute("endy", ac.Point2.Y.ToString())
            edgeEl.SetAttribute("Passable", ac.IsPassable.ToString())
            edgeEl.SetAttribute("Accessible", ac.IsAccessible.ToString())
            edgeEl.SetAttribute("oneway", (Not ac.IsTwoWay).ToString())
            edgeEl.SetAttribute("weight", ac.Weight.ToString())

            'New Nov 22, 2013
            edgeEl.SetAttribute("Name", ac.DisplayName)
            edgeEl.SetAttribute("isExtraArc", ac.IsExtraArc.ToString())
            'end new

            edgeEl.SetAttribute("ID", edgesCounter.ToString)
            edgesEl.AppendChild(edgeEl)
        Next


        campusEl.AppendChild(edgesEl)

        Return campusEl
    End Function
#End Region

    ''' <summary>
    ''' Produces a building fragment as a string rather than an element in a shared document. It
    ''' holds entrances and lift groups but no floors, and DataBaseId is included only when
    ''' requested.
    ''' </summary>
    Public Function BuildingToXml(btbi As BuildingToolBoxItem,
                                  Optional IncludeDataBaseId As Boolean = False) As String
        Dim xmlDoc As New XmlDocument
        ' The element is created by a private XmlDocument and never appended to it. It exists only
        ' long enough to be serialized at the end.
        Dim buildingEl As XmlElement = xmlDoc.CreateElement("building")
        If IncludeDataBaseId Then buildingEl.SetAttribute("DataBaseId", btbi.DataBaseId)
        buildingEl.SetAttribute("name", btbi.BuildingName)

        buildingEl.SetAttribute("id", btbi.BuildingId)

        Dim buildingEntrancesEl As XmlElement = xmlDoc.CreateElement("BuildingEntrances")

        Dim cmtbi As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap

        ' Entrance selection uses the same reference test as BuildingToXmlNode, so both outputs
        ' list the same entrances for a given building instance.
        For Each it As BuildingEntrance In BuildingEntrances
            If it.Building Is btbi Then
                Dim BuildingEntranceEl As XmlElement = xmlDoc.CreateElement("BuildingEntrance")
                BuildingEntranceEl.SetAttribute("ID", it.ID)
                BuildingEntranceEl.SetAttribute("Name", it.Name)
                BuildingEntranceEl.SetAttribute("CampusNode", it.CampusWaypoint.Point.ToString())
                BuildingEntranceEl.SetAttribute("BuildingId", it.Building.BuildingId)
                BuildingEntranceEl.SetAttribute("FloorNumber", it.Floor.FloorNumber)
                BuildingEntranceEl.SetAttribute("FloorNode", it.FloorWaypoint.Point.ToString())
                buildingEntrancesEl.AppendChild(BuildingEntranceEl)

            End If
        Next
        buildingEl.AppendChild(buildingEntrancesEl)


        ' The offsets come from the same source as in BuildingToXmlNode, so associated node Y
        ' values in both outputs match for the same building state.
        Dim offsList As List(Of FloorOffset) = GetOffsetsList(btbi)


        Dim verticalLiftGroupsEl As XmlElement = xmlDoc.CreateElement("VerticalLiftGroups")


        For Each it As VerticalLiftEx In btbi.ElevatorGroups
            Dim verticalLiftEl As XmlElement = xmlDoc.CreateElement("VerticalLift")
            verticalLiftEl.SetAttribute("ID", it.ID)

            verticalLiftEl.SetAttribute("Name", it.Name)
            verticalLiftEl.SetAttribute("Type", it.Type.ToString())
            verticalLiftEl.SetAttribute("TypeAsInt", it.Type)
            verticalLiftEl.SetAttribute("Direction", it.Direction.ToString()) 'ElevatorDirection
            verticalLiftEl.SetAttribute("DirectionAsInt", it.Direction)

            Dim floorNodesEl As XmlElement = xmlDoc.CreateElement("FloorNodes")

            For Each e As Elevator In it.Elevators

                Dim floorNodeEl As XmlElement = xmlDoc.CreateElement("FloorNode")
                floorNodeEl.SetAttribute("FloorNumber", e.OwnersFloorNumber)
                Dim nodeEl As XmlElement = xmlDoc.CreateElement("Node")

                nodeEl.SetAttribute("Position", (New Node(e.OwnersNode_NotOffset.X, e.OwnersNode_NotOffset.Y, 0)).ToString)

                Dim AssocFloorNodeString As String = ""
                ' The same rules as the element export apply here: null entries are skipped, a
                ' missing floor number throws, and commas join only the non-null entries.
                For i As Integer = 0 To e.AssocNodes.Count - 1
                    If Not IsNothing(e.AssocNodes(i)) AndAlso Not e.AssocNodes(i).FloorNumber.HasValue Then
                        Throw New Exception("e.AssocNodes(i).FloorNumber.HasValue = False!")
                    End If

                    If i > 0 AndAlso Not IsNothing(e.AssocNodes(i)) Then AssocFloorNodeString &= ","
                    If Not IsNothing(e.AssocNodes(i)) Then
                        Dim newY As Double = e.AssocNodes(i).Y
                        For Each fo As FloorOffset In offsList
                            If fo.FloorNumber = e.AssocNodes(i).FloorNumber.Value Then
                                newY -= fo.offset
                                Exit For
                            End If
                        Next

                        Dim nod As New Node(e.AssocNodes(i).X, newY, e.AssocNodes(i).FloorNumber.Value)
                        AssocFloorNodeString &= nod.ToString()
                    End If
                Next

                nodeEl.SetAttribute("AssocFloorNodeString", AssocFloorNodeString)

                floorNodeEl.AppendChild(nodeEl)

                floorNodesEl.AppendChild(floorNodeEl)

            Next


            verticalLiftEl.AppendChild(floorNodesEl)

            verticalLiftGroupsEl.AppendChild(verticalLiftEl)
        Next
        buildingEl.AppendChild(verticalLiftGroupsEl)


        ' OuterXml serializes only this element and its children, with no XML declaration or
        ' RENTETOR root around it.
        Return buildingEl.OuterXml
    End Function

#End Region

End Class
