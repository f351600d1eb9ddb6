' Turns the in-memory map model into XML: floors and the campus become node and edge lists, and
' buildings become their entrances and lift groups. FloorToXmlNode and CampusToXmlNode create
' elements through the caller's XmlDocument and return them unattached, so the caller can append
' them into its own tree. BuildingToXml and FloorToXml each build inside a private XmlDocument and
' return only the element's OuterXml string. Node and edge data come straight from the children of
' each graph panel's NodesPanel and ArcsPanel, in their current order, so the same drawing always
' gives the same element order.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The returned element belongs to xmlDoc but is not attached, so the caller must append it.
    ''' Unlike FloorToXml, this always writes DataBaseId and writes no description on Department or
    ''' Group children.
    ''' </summary>
    Public Function FloorToXmlNode(xmlDoc As XmlDocument, ftbi As FloorToolBoxItem) As XmlElement
        Dim floorElement As XmlElement = xmlDoc.CreateElement("floor")
        floorElement.SetAttribute("DataBaseId", CStr(ftbi.DataBaseId))
        floorElement.SetAttribute("id", CStr(ftbi.MapID))
        floorElement.SetAttribute("name", ftbi.FloorName)
        floorElement.SetAttribute("floorNum", CStr(ftbi.FloorNumber.Value))

        ' When the floor has no map image path, the map element is left out entirely rather than
        ' written with an empty path.
        If Not String.IsNullOrEmpty(ftbi.MyGraphPanel.MapImagePath) Then
            Dim mapElement As XmlElement = xmlDoc.CreateElement("map")
            ' Only the file name is kept and the directory is dropped. Each "+" and "#" is then
            ' replaced with "_", so "C:\maps\Level+1#b.png" is stored as "Level_1_b.png".
            Dim mapFileName As String = Path.GetFileName(ftbi.MyGraphPanel.MapImagePath)
            mapFileName = mapFileName.Replace("+", "_").Replace("#", "_")
            mapElement.SetAttribute("path", mapFileName)
            floorElement.AppendChild(mapElement)
        End If

        Dim nodesElement As XmlElement = xmlDoc.CreateElement("nodes")
        ' The typed For Each casts every child of NodesPanel to EllipseControl, so any other kind
        ' of child element raises an InvalidCastException here.
        For Each ellipse As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
            Dim nodeElement As XmlElement = xmlDoc.CreateElement("node")
            nodeElement.SetAttribute("x", ellipse.Point.X.ToString())
            nodeElement.SetAttribute("y", ellipse.Point.Y.ToString())
            ' Boolean flags are written with ToString, which gives "True" or "False".
            nodeElement.SetAttribute("isWayPoint", ellipse.IsWayPoint.ToString())
            nodeElement.SetAttribute("isElevator", ellipse.IsElevator.ToString())
            nodeElement.SetAttribute("isStaircase", ellipse.IsStaircase.ToString())
            nodeElement.SetAttribute("Passable", ellipse.IsPassable.ToString())
            nodeElement.SetAttribute("Accessible", ellipse.IsAccessible.ToString())
            nodeElement.SetAttribute("roomNumber", ellipse.DisplayName)
            ' The free-text description is not stored as plain text. It is passed through
            ' GlobalFunctions.base64_encode, so any reader must decode it with the matching
            ' routine.
            nodeElement.SetAttribute("roomDescription", GlobalFunctions.base64_encode(ellipse.Description))
            ' Every node written by this method is marked as not an extra node, whatever the
            ' control holds.
            nodeElement.SetAttribute("isExtraNode", "False")
            nodeElement.SetAttribute("PoiCategoryName", ellipse.PoiCategoryName)
            nodeElement.SetAttribute("IsKiosk", CStr(ellipse.IsKiosk.Value))
            nodeElement.SetAttribute("IsBuildingEntrance", CStr(ellipse.IsBuildingEntrance))
            nodeElement.SetAttribute("ID", ellipse.ID)
            ' Department ids are positions in the list (0, 1, 2, …), not ids taken from the
            ' department objects. If the list is Nothing or empty, no Department elements are
            ' written.
            If Not IsNothing(ellipse.Departments) AndAlso ellipse.Departments.Count > 0 Then
                For i As Integer = 0 To ellipse.Departments.Count - 1
                    Dim departmentElement As XmlElement = xmlDoc.CreateElement("Department")
                    departmentElement.SetAttribute("id", CStr(i))
                    departmentElement.SetAttribute("name", ellipse.Departments(i).Name)
                    nodeElement.AppendChild(departmentElement)
                Next
            End If
            ' Group elements use the same positional numbering. A node with two groups gets ids
            ' "0" and "1".
            If Not IsNothing(ellipse.Groups) AndAlso ellipse.Groups.Count > 0 Then
                For i As Integer = 0 To ellipse.Groups.Count - 1
                    Dim groupElement As XmlElement = xmlDoc.CreateElement("Group")
                    groupElement.SetAttribute("id", CStr(i))
                    groupElement.SetAttribute("name", ellipse.Groups(i).Name)
                    nodeElement.AppendChild(groupElement)
                Next
            End If
            nodesElement.AppendChild(nodeElement)
        Next
        floorElement.AppendChild(nodesElement)

        ' Edge IDs are 1-based and follow the arc's position in ArcsPanel, so the third arc gets
        ' ID "3". Reordering or removing arcs renumbers every later edge.
        Dim edgeCount As Integer = 0
        Dim edgesElement As XmlElement = xmlDoc.CreateElement("edges")
        ' As with nodes, every child of ArcsPanel must be an ArcControl or the loop throws.
        For Each arc As ArcControl In ftbi.MyGraphPanel.ArcsPanel.Children
            edgeCount += 1
            Dim edgeElement As XmlElement = xmlDoc.CreateElement("edge")
            edgeElement.SetAttribute("x", arc.Point1.X.ToString())
            edgeElement.SetAttribute("y", arc.Point1.Y.ToString())
            edgeElement.SetAttribute("endx", arc.Point2.X.ToString())
            edgeElement.SetAttribute("endy", arc.Point2.Y.ToString())
            edgeElement.SetAttribute("Passable", arc.IsPassable.ToString())
            edgeElement.SetAttribute("Accessible", arc.IsAccessible.ToString())
            ' The stored flag is the inverse of IsTwoWay, so a two-way arc is written with
            ' oneway="False".
            edgeElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString())
            edgeElement.SetAttribute("weight", arc.Weight.ToString())
            edgeElement.SetAttribute("Name", arc.DisplayName)
            edgeElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString())
            edgeElement.SetAttribute("ID", edgeCount.ToString())
            edgesElement.AppendChild(edgeElement)
        Next
        floorElement.AppendChild(edgesElement)

        Return floorElement
    End Function

    ''' <summary>
    ''' Writes the campus graph in the same node and edge layout as a floor. The root is "Campus"
    ''' and carries only DataBaseId, with no id, name or floor number.
    ''' </summary>
    Public Function CampusToXmlNode(xmlDoc As XmlDocument, cmtbi As CampusMapToolBoxItem) As XmlElement
        Dim campusElement As XmlElement = xmlDoc.CreateElement("Campus")
        campusElement.SetAttribute("DataBaseId", CStr(cmtbi.DataBaseId))

        ' Unlike the floor methods, a map element is always written here, even when there is no
        ' image.
        Dim mapElement As XmlElement = xmlDoc.CreateElement("map")
        ' Path.GetFileName returns Nothing for a Nothing path, and the If operator turns that into
        ' "". A missing image therefore gives path="" instead of failing in the Replace calls
        ' below.
        Dim mapFileName As String = If(Path.GetFileName(cmtbi.MyGraphPanel.MapImagePath), "")
        mapFileName = mapFileName.Replace("+", "_").Replace("#", "_")
        mapElement.SetAttribute("path", mapFileName)
        campusElement.AppendChild(mapElement)

        Dim nodesElement As XmlElement = xmlDoc.CreateElement("nodes")
        ' The node loop matches FloorToXmlNode attribute for attribute, including the fixed
        ' isExtraNode value and the positional Department and Group ids.
        For Each ellipse As EllipseControl In cmtbi.MyGraphPanel.NodesPanel.Children
            Dim nodeElement As XmlElement = xmlDoc.CreateElement("node")
            nodeElement.SetAttribute("x", ellipse.Point.X.ToString())
            nodeElement.SetAttribute("y", ellipse.Point.Y.ToString())
            nodeElement.SetAttribute("isWayPoint", ellipse.IsWayPoint.ToString())
            nodeElement.SetAttribute("isElevator", ellipse.IsElevator.ToString())
            nodeElement.SetAttribute("isStaircase", ellipse.IsStaircase.ToString())
            nodeElement.SetAttribute("Passable", ellipse.IsPassable.ToString())
            nodeElement.SetAttribute("Accessible", ellipse.IsAccessible.ToString())
            nodeElement.SetAttribute("roomNumber", ellipse.DisplayName)
            nodeElement.SetAttribute("roomDescription", GlobalFunctions.base64_encode(ellipse.Description))
            nodeElement.SetAttribute("isExtraNode", "False")
            nodeElement.SetAttribute("PoiCategoryName", ellipse.PoiCategoryName)
            nodeElement.SetAttribute("IsKiosk", CStr(ellipse.IsKiosk.Value))
            nodeElement.SetAttribute("IsBuildingEntrance", CStr(ellipse.IsBuildingEntrance))
            nodeElement.SetAttribute("ID", ellipse.ID)
            If Not IsNothing(ellipse.Departments) AndAlso ellipse.Departments.Count > 0 Then
                For i As Integer = 0 To ellipse.Departments.Count - 1
                    Dim departmentElement As XmlElement = xmlDoc.CreateElement("Department")
                    departmentElement.SetAttribute("id", CStr(i))
                    departmentElement.SetAttribute("name", ellipse.Departments(i).Name)
                    nodeElement.AppendChild(departmentElement)
                Next
            End If
            If Not IsNothing(ellipse.Groups) AndAlso ellipse.Groups.Count > 0 Then
                For i As Integer = 0 To ellipse.Groups.Count - 1
                    Dim groupElement As XmlElement = xmlDoc.CreateElement("Group")
                    groupElement.SetAttribute("id", CStr(i))
                    groupElement.SetAttribute("name", ellipse.Groups(i).Name)
                    nodeElement.AppendChild(groupElement)
                Next
            End If
            nodesElement.AppendChild(nodeElement)
        Next
        campusElement.AppendChild(nodesElement)

        ' The counter gives campus edges the same 1-based positional IDs as floor edges.
        Dim edgeCount As Integer = 0
        Dim edgesElement As XmlElement = xmlDoc.CreateElement("edges")
        For Each arc As ArcControl In cmtbi.MyGraphPanel.ArcsPanel.Children
            edgeCount += 1
            Dim edgeElement As XmlElement = xmlDoc.CreateElement("edge")
            edgeElement.SetAttribute("x", arc.Point1.X.ToString())
            edgeElement.SetAttribute("y", arc.Point1.Y.ToString())
            edgeElement.SetAttribute("endx", arc.Point2.X.ToString())
            edgeElement.SetAttribute("endy", arc.Point2.Y.ToString())
            edgeElement.SetAttribute("Passable", arc.IsPassable.ToString())
            edgeElement.SetAttribute("Accessible", arc.IsAccessible.ToString())
            edgeElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString())
            edgeElement.SetAttribute("weight", arc.Weight.ToString())
            edgeElement.SetAttribute("Name", arc.DisplayName)
            edgeElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString())
            edgeElement.SetAttribute("ID", edgeCount.ToString())
            edgesElement.AppendChild(edgeElement)
        Next
        campusElement.AppendChild(edgesElement)

        Return campusElement
    End Function

    ''' <summary>
    ''' The building element is written as a string. DataBaseId is included only when
    ''' IncludeDataBaseId is True, and the lift groups and entrances become child elements.
    ''' </summary>
    Public Function BuildingToXml(btbi As BuildingToolBoxItem, Optional IncludeDataBaseId As Boolean = False) As String
        Dim xmlDoc As New XmlDocument()
        Dim buildingElement As XmlElement = xmlDoc.CreateElement("building")
        If IncludeDataBaseId Then
            buildingElement.SetAttribute("DataBaseId", CStr(btbi.DataBaseId))
        End If
        buildingElement.SetAttribute("name", btbi.BuildingName)
        buildingElement.SetAttribute("id", btbi.BuildingId)

        Dim entrancesElement As XmlElement = xmlDoc.CreateElement("BuildingEntrances")
        ' Entrances come from the shared GlobalFunctions.BuildingEntrances list. Only those whose
        ' Building is the very same object as btbi (reference equality through Is) are kept. A
        ' building with no matching entrances still gets an empty BuildingEntrances element.
        For Each entrance As BuildingEntrance In GlobalFunctions.BuildingEntrances
            If entrance.Building Is btbi Then
                Dim entranceElement As XmlElement = xmlDoc.CreateElement("BuildingEntrance")
                entranceElement.SetAttribute("ID", CStr(entrance.ID))
                entranceElement.SetAttribute("Name", entrance.Name)
                ' Both waypoints are written as their Point's ToString text, not as separate x and
                ' y attributes like the graph nodes above.
                entranceElement.SetAttribute("CampusNode", entrance.CampusWaypoint.Point.ToString())
                entranceElement.SetAttribute("BuildingId", entrance.Building.BuildingId)
                ' The floor is identified by its floor number, not by its map id or database id.
                entranceElement.SetAttribute("FloorNumber", CStr(entrance.Floor.FloorNumber.Value))
                entranceElement.SetAttribute("FloorNode", entrance.FloorWaypoint.Point.ToString())
                entrancesElement.AppendChild(entranceElement)
            End If
        Next
        buildingElement.AppendChild(entrancesElement)

        ' The offsets are fetched once per building and reused for every associated node below,
        ' where they remove a per-floor Y offset.
        Dim offsets As List(Of FloorOffset) = GetOffsetsList(btbi)

        Dim liftGroupsElement As XmlElement = xmlDoc.CreateElement("VerticalLiftGroups")
        For Each lift As VerticalLiftEx In btbi.ElevatorGroups
            Dim liftElement As XmlElement = xmlDoc.CreateElement("VerticalLift")
            liftElement.SetAttribute("ID", CStr(lift.ID))
            liftElement.SetAttribute("Name", lift.Name)
            liftElement.SetAttribute("Type", lift.Type.ToString())
            ' Both the enum name and its integer value are written, so a reader can use either
            ' form.
            liftElement.SetAttribute("TypeAsInt", CStr(CInt(lift.Type)))
            liftElement.SetAttribute("Direction", lift.Direction.ToString())
            liftElement.SetAttribute("DirectionAsInt", CStr(CInt(lift.Direction)))
            liftElement.SetAttribute("IsDisabled", CStr(lift.IsDisabled))
            liftElement.SetAttribute("Weight", CStr(lift.Weight))

            Dim floorNodesElement As XmlElement = xmlDoc.CreateElement("FloorNodes")
            ' Each Elevator in the group becomes one FloorNode, tagged with its owner's floor
            ' number and the EllipseControlTrueId of its control.
            For Each liftElevator As Elevator In lift.Elevators
                Dim floorNodeElement As XmlElement = xmlDoc.CreateElement("FloorNode")
                floorNodeElement.SetAttribute("FloorNumber", CStr(liftElevator.OwnersFloorNumber))
                floorNodeElement.SetAttribute("TrueID", liftElevator.EllipseControlTrueId)

                Dim nodeElement As XmlElement = xmlDoc.CreateElement("Node")
                ' Position uses the owner's not-offset coordinates, with 0 in the third Node
                ' argument. The associated nodes below put their floor number in that slot.
                nodeElement.SetAttribute("Position", New Node(liftElevator.OwnersNode_NotOffset.X, liftElevator.OwnersNode_NotOffset.Y, 0).ToString())

                ' Builds a comma-separated list of the associated nodes' Node.ToString texts.
                ' Nothing entries contribute no text.
                Dim assocNodeString As String = ""
                For i As Integer = 0 To liftElevator.AssocNodes.Count - 1
                    ' A present associated node must carry a floor number, because the offset
                    ' lookup and the Node constructor below both read FloorNumber.Value. Otherwise
                    ' the whole serialization aborts with an exception.
                    If Not IsNothing(liftElevator.AssocNodes(i)) AndAlso Not liftElevator.AssocNodes(i).FloorNumber.HasValue Then
                        Throw New Exception("e.AssocNodes(i).FloorNumber.HasValue = False!")
                    End If
                    ' A comma goes before each non-Nothing entry after index 0. Entries [A,
                    ' Nothing, B] give "A,B".
                    If i > 0 AndAlso Not IsNothing(liftElevator.AssocNodes(i)) Then
                        assocNodeString &= ","
                    End If
                    If Not IsNothing(liftElevator.AssocNodes(i)) Then
                        Dim nodeY As Double = liftElevator.AssocNodes(i).Y
                        ' Only the first FloorOffset whose floor number matches is subtracted. For
                        ' example, Y=1250 on floor 2 with an entry of offset 1000 is written as
                        ' 250. If no entry matches, Y is written unchanged.
                        For Each offsetEntry As FloorOffset In offsets
                            If offsetEntry.FloorNumber = liftElevator.AssocNodes(i).FloorNumber.Value Then
                                nodeY -= offsetEntry.offset
                                Exit For
                            End If
                        Next
                        ' Only Y is adjusted. X is copied as is, and the floor number goes into
                        ' the third constructor argument.
                        Dim assocNode As New Node(liftElevator.AssocNodes(i).X, nodeY, liftElevator.AssocNodes(i).FloorNumber.Value)
                        assocNodeString &= assocNode.ToString()
                    End If
                Next
                nodeElement.SetAttribute("AssocFloorNodeString", assocNodeString)
                floorNodeElement.AppendChild(nodeElement)
                floorNodesElement.AppendChild(floorNodeElement)
            Next
            liftElement.AppendChild(floorNodesElement)
            liftGroupsElement.AppendChild(liftElement)
        Next
        buildingElement.AppendChild(liftGroupsElement)

        ' buildingElement is never appended to xmlDoc, which only serves to create elements. The
        ' returned string is the building element's own markup.
        Return buildingElement.OuterXml
    End Function

    ''' <summary>
    ''' Produces the same floor, map, node and edge layout as FloorToXmlNode but returns a string.
    ''' DataBaseId is optional here, and Department and Group entries also carry an encoded
    ''' description.
    ''' </summary>
    Public Function FloorToXml(ftbi As FloorToolBoxItem, Optional IncludeDataBaseId As Boolean = False) As String
        Dim xmlDoc As New XmlDocument()
        Dim floorElement As XmlElement = xmlDoc.CreateElement("floor")
        ' DataBaseId is omitted by default, so callers that need it must pass IncludeDataBaseId =
        ' True.
        If IncludeDataBaseId Then
            floorElement.SetAttribute("DataBaseId", CStr(ftbi.DataBaseId))
        End If
        floorElement.SetAttribute("id", CStr(ftbi.MapID))
        floorElement.SetAttribute("name", ftbi.FloorName)
        floorElement.SetAttribute("floorNum", CStr(ftbi.FloorNumber.Value))

        ' The map element follows the same rule as in FloorToXmlNode: it is omitted when there is
        ' no path, and otherwise the file name is kept with "+" and "#" replaced by "_".
        If Not String.IsNullOrEmpty(ftbi.MyGraphPanel.MapImagePath) Then
            Dim mapElement As XmlElement = xmlDoc.CreateElement("map")
            Dim mapFileName As String = Path.GetFileName(ftbi.MyGraphPanel.MapImagePath)
            mapFileName = mapFileName.Replace("+", "_").Replace("#", "_")
            mapElement.SetAttribute("path", mapFileName)
            floorElement.AppendChild(mapElement)
        End If

        Dim nodesElement As XmlElement = xmlDoc.CreateElement("nodes")
        ' The node attributes match FloorToXmlNode, including the base64 description and
        ' isExtraNode fixed to "False".
        For Each ellipse As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
            Dim nodeElement As XmlElement = xmlDoc.CreateElement("node")
            nodeElement.SetAttribute("x", ellipse.Point.X.ToString())
            nodeElement.SetAttribute("y", ellipse.Point.Y.ToString())
            nodeElement.SetAttribute("isWayPoint", ellipse.IsWayPoint.ToString())
            nodeElement.SetAttribute("isElevator", ellipse.IsElevator.ToString())
            nodeElement.SetAttribute("isStaircase", ellipse.IsStaircase.ToString())
            nodeElement.SetAttribute("Passable", ellipse.IsPassable.ToString())
            nodeElement.SetAttribute("Accessible", ellipse.IsAccessible.ToString())
            nodeElement.SetAttribute("roomNumber", ellipse.DisplayName)
            nodeElement.SetAttribute("roomDescription", GlobalFunctions.base64_encode(ellipse.Description))
            nodeElement.SetAttribute("isExtraNode", "False")
            nodeElement.SetAttribute("PoiCategoryName", ellipse.PoiCategoryName)
            nodeElement.SetAttribute("IsKiosk", CStr(ellipse.IsKiosk.Value))
            nodeElement.SetAttribute("IsBuildingEntrance", CStr(ellipse.IsBuildingEntrance))
            nodeElement.SetAttribute("ID", ellipse.ID)
            If Not IsNothing(ellipse.Departments) AndAlso ellipse.Departments.Count > 0 Then
                For i As Integer = 0 To ellipse.Departments.Count - 1
                    Dim departmentElement As XmlElement = xmlDoc.CreateElement("Department")
                    departmentElement.SetAttribute("id", CStr(i))
                    departmentElement.SetAttribute("name", ellipse.Departments(i).Name)
                    ' Department descriptions are base64-encoded with the same helper as node
                    ' descriptions, so the text survives as an attribute value.
                    departmentElement.SetAttribute("description", GlobalFunctions.base64_encode(ellipse.Departments(i).Description))
                    nodeElement.AppendChild(departmentElement)
                Next
            End If
            If Not IsNothing(ellipse.Groups) AndAlso ellipse.Groups.Count > 0 Then
                For i As Integer = 0 To ellipse.Groups.Count - 1
                    Dim groupElement As XmlElement = xmlDoc.CreateElement("Group")
                    groupElement.SetAttribute("id", CStr(i))
                    groupElement.SetAttribute("name", ellipse.Groups(i).Name)
                    ' Group descriptions are encoded the same way. This attribute appears only in
                    ' this method's output, not in the node-returning methods.
                    groupElement.SetAttribute("description", GlobalFunctions.base64_encode(ellipse.Groups(i).Description))
                    nodeElement.AppendChild(groupElement)
                Next
            End If
            nodesElement.AppendChild(nodeElement)
        Next
        floorElement.AppendChild(nodesElement)

        ' Edge IDs here are again 1-based positions in ArcsPanel, matching the numbering in
        ' FloorToXmlNode for the same floor.
        Dim edgeCount As Integer = 0
        Dim edgesElement As XmlElement = xmlDoc.CreateElement("edges")
        For Each arc As ArcControl In ftbi.MyGraphPanel.ArcsPanel.Children
            edgeCount += 1
            Dim edgeElement As XmlElement = xmlDoc.CreateElement("edge")
            edgeElement.SetAttribute("x", arc.Point1.X.ToString())
            edgeElement.SetAttribute("y", arc.Point1.Y.ToString())
            edgeElement.SetAttribute("endx", arc.Point2.X.ToString())
            edgeElement.SetAttribute("endy", arc.Point2.Y.ToString())
            edgeElement.SetAttribute("Passable", arc.IsPassable.ToString())
            edgeElement.SetAttribute("Accessible", arc.IsAccessible.ToString())
            edgeElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString())
            edgeElement.SetAttribute("weight", arc.Weight.ToString())
            edgeElement.SetAttribute("Name", arc.DisplayName)
            edgeElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString())
            edgeElement.SetAttribute("ID", edgeCount.ToString())
            edgesElement.AppendChild(edgeElement)
        Next
        floorElement.AppendChild(edgesElement)

        ' Only the floor element's markup is returned. The element was never attached to xmlDoc,
        ' so the document itself stays empty.
        Return floorElement.OuterXml
    End Function

End Class
