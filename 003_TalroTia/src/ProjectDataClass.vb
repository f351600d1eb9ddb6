' Loads elevator, escalator and stair groups and floor nodes from a project XmlDocument into the
' WPF toolbox of buildings and floors. The lift loader finds the building item by id, rebuilds its
' ElevatorGroups from VerticalLift elements, shifts node Y values by per-floor offsets, links the
' elevators of each lift to each other, and binds each elevator to the node control on its floor
' that sits at its unshifted X/Y. It writes the shifted Position and the rebuilt
' AssocFloorNodeString back into the XmlDocument, so the document is changed by loading. It then
' calls UpdateNodeLiftTypeStatus, which sets or clears the lift-type flags on every node control
' of every floor from the elevator groups. AddNode turns one node element into an ellipse control
' on a floor, sharing department and group objects through DepartmentsList and GroupsList.
Imports System.ComponentModel
Imports System.Xml
Imports System.Windows.Controls
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml.XPath
Imports System.Windows
Imports System.Windows.Documents
Imports PolygonImageLib
Imports System.Windows.Media
Imports WpfCustomFileDialog
Imports Ionic.Zip

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Wraps a value as an XPath string literal; a value with apostrophes is split into a concat,
    ''' so O'Brien becomes concat('O',"'",'Brien'). Nothing is treated as an empty value.
    ''' </summary>
    Private Shared Function XPathStringLiteral(ByVal value As String) As String
        If value Is Nothing Then value = ""
        If Not value.Contains("'") Then Return "'" & value & "'"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    Private Sub LoadElevatorGroupsFromXmlDocument(ByVal xmlDoc As XmlDocument, ByVal buildingName As String, ByVal buildingId As String, ByVal Offsets As List(Of FloorOffset))

        Dim ownerBuilding As BuildingToolBoxItem = Nothing
        Dim xNode As XmlNode

        For Each obj In Me.BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf obj Is BuildingToolBoxItem AndAlso CType(obj, BuildingToolBoxItem).BuildingId = buildingId Then
                ownerBuilding = CType(obj, BuildingToolBoxItem)
                Exit For
            End If
        Next

        ' With no matching building item the method returns before clearing groups and before the
        ' flag refresh.
        If IsNothing(ownerBuilding) Then
            Exit Sub
        End If

        ' Cleared first so a reload replaces the groups rather than adding to them.
        ownerBuilding.ElevatorGroups.Clear()

        ' When the building has no VerticalLiftGroups element the groups stay empty, but the flag
        ' refresh below still runs and clears lift flags.
        xNode = xmlDoc.SelectSingleNode("//building[@name=" & XPathStringLiteral(buildingName) & "][@id=" & XPathStringLiteral(buildingId) & "]" & "/VerticalLiftGroups")
        If Not IsNothing(xNode) Then
            For Each xnodeVerticalLift As XmlNode In xmlDoc.SelectNodes("//building[@name=" & XPathStringLiteral(buildingName) & "][@id=" & XPathStringLiteral(buildingId) & "]" & "/VerticalLiftGroups/VerticalLift")
                Dim verticalLift As New VerticalLiftEx
                ' ID and Name are read without checks, so a missing attribute or a non-numeric ID
                ' throws.
                verticalLift.ID = CInt(xnodeVerticalLift.Attributes("ID").Value)
                verticalLift.Name = xnodeVerticalLift.Attributes("Name").Value
                Dim typeStr As String = GetXmlAttrValue(xnodeVerticalLift.Attributes("TypeAsInt"))
                ' A missing or non-numeric TypeAsInt falls back to Elevator, and DirectionAsInt
                ' likewise falls back to Both.
                verticalLift.Type = CInt(If(IsNumeric(typeStr), typeStr, VerticalLiftTypes.Elevator))
                Dim typeDir As String = GetXmlAttrValue(xnodeVerticalLift.Attributes("DirectionAsInt"))
                verticalLift.Direction = CInt(If(IsNumeric(typeDir), typeDir, VerticalLiftDirections.Both))

                Dim elevs As New List(Of Elevator)
                ' The path starts with "//", so it is evaluated from the document root, not from
                ' this VerticalLift, and filters by building and lift ID; lifts sharing an ID
                ' would each collect the floors of all of them.
                For Each xnodeFloorNode As XmlNode In xnodeVerticalLift.SelectNodes("//building[@name=" & XPathStringLiteral(buildingName) & "][@id=" & XPathStringLiteral(buildingId) & "]" & "/VerticalLiftGroups/VerticalLift[@ID='" & xnodeVerticalLift.Attributes("ID").Value & "']/FloorNodes/FloorNode")
                    Dim newElevator As New Elevator
                    newElevator.OwnersFloorNumber = CInt(xnodeFloorNode.Attributes("FloorNumber").Value)
                    ' Takes the first Node of the FloorNode with this floor number, so two
                    ' FloorNodes with the same number both resolve to the first one's Node.
                    Dim xnodeNode As XmlNode = xnodeFloorNode.SelectSingleNode("//building[@name=" & XPathStringLiteral(buildingName) & "][@id=" & XPathStringLiteral(buildingId) & "]" & "/VerticalLiftGroups/VerticalLift[@ID='" & xnodeVerticalLift.Attributes("ID").Value & "']/FloorNodes/FloorNode[@FloorNumber='" & xnodeFloorNode.Attributes("FloorNumber").Value & "']/Node")
                    Dim data = Point3D.FromString(xnodeNode.Attributes("Position").Value)
                    ' The unshifted position is kept because node controls sit at unshifted
                    ' coordinates; the matching loop further down compares against it.
                    newElevator.OwnersNode_NotOffset = New Node(CInt(data.X), CInt(data.Y), newElevator.OwnersFloorNumber)
                    ' Only the first offset entry for this floor applies. Example: Position
                    ' 100,200,3 with an offset of 50 for floor 3 gives OwnersNode 100,250,3 and
                    ' Offset 50.
                    For Each floorOffset_ As FloorOffset In Offsets
                        If floorOffset_.FloorNumber = newElevator.OwnersFloorNumber Then
                            newElevator.Offset = floorOffset_.offset
                            data.Y += floorOffset_.offset
                            Exit For
                        End If
                    Next
                    ' Z comes from the Position attribute, not from OwnersFloorNumber; CInt rounds
                    ' X and Y to the nearest integer.
                    newElevator.OwnersNode = New Node(CInt(data.X), CInt(data.Y), CInt(data.Z))
                    ' Writes the shifted position back into the XML, so loading the same document
                    ' twice would shift it twice.
                    xnodeNode.Attributes("Position").Value = newElevator.OwnersNode.ToString()

                    ' Entries look like {x;y;floor} separated by commas; braces are stripped and
                    ' fields split on semicolons, and empty entries such as one after a trailing
                    ' comma are skipped. An entry with fewer than three fields throws.
                    Dim assocFloorNodes() As String = xnodeNode.Attributes("AssocFloorNodeString").Value.Split(",")
                    For Each afn As String In assocFloorNodes
                        If String.IsNullOrEmpty(afn) Then Continue For
                        Dim input As String = afn.Replace("{", "").Replace("}", "")
                        Dim nodeData = input.Split(";")
                        newElevator.AssocFloorNumbers.Add(CInt(nodeData(2)))
                        For Each floorOffset_ As FloorOffset In Offsets
                            ' Example: entry {10;20;2} with an offset of 5 for floor 2 becomes
                            ' Node 10,25,2.
                            If floorOffset_.FloorNumber = CDbl(nodeData(2)) Then
                                nodeData(1) = CInt(nodeData(1)) + floorOffset_.offset
                                Exit For
                            End If
                        Next
                        newElevator.AssocNodes.Add(New Node(CInt(nodeData(0)), CInt(nodeData(1)), CInt(nodeData(2))))
                        newElevator.AssocNodes(newElevator.AssocNodes.Count - 1).FloorNumber = CInt(nodeData(2))
                    Next

                    'save the assocFloorNodes but this time without the Y values having been offset
                    Dim newAfn As String = ""
                    ' Each node is converted to text before its Z is zeroed, so the written string
                    ' keeps the floor in Z while the in-memory associated nodes end with Z 0; the
                    ' string carries the Y values as they now stand.
                    For i = 0 To newElevator.AssocNodes.Count - 1
                        newAfn &= newElevator.AssocNodes(i).ToString()
                        newElevator.AssocNodes(i).Position.Z = 0
                        If (i < newElevator.AssocNodes.Count - 1) Then
                            newAfn &= ","
                        End If
                    Next
                    xnodeNode.Attributes("AssocFloorNodeString").Value = newAfn

                    newElevator.Parent = verticalLift
                    verticalLift.Elevators.Add(newElevator)
                    elevs.Add(newElevator)
                Next

                ' Every elevator of the lift is linked to every other one; three elevators give
                ' each two entries in AssocElevators.
                For Each elev As Elevator In elevs
                    For Each elev2 As Elevator In elevs
                        If Object.ReferenceEquals(elev, elev2) = False Then
                            elev.AssocElevators.Add(elev2)
                        End If
                    Next
                Next

                'Fix for Tki 2682
                For Each elev As Elevator In elevs
                    ' Searches this building's floor with the elevator's floor number for the
                    ' first node control whose integer X and Y equal the unshifted position; if
                    ' none matches, TrueEllipseControl and EllipseControlTrueId are left unset.
                    For Each buildingObj In Me.BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                        If TypeOf buildingObj Is BuildingToolBoxItem Then
                            Dim boi As BuildingToolBoxItem = DirectCast(buildingObj, BuildingToolBoxItem)
                            If boi.BuildingId = buildingId Then
                                For Each floorObj In boi.FloorsStackPanel.Children
                                    If TypeOf floorObj Is FloorToolBoxItem Then
                                        Dim ftbi As FloorToolBoxItem = DirectCast(floorObj, FloorToolBoxItem)
                                        If ftbi.FloorNumber = elev.OwnersFloorNumber Then
                                            Dim nodesPanel As CanvasEx = ftbi.MyGraphPanel.NodesPanel
                                            For Each ec As EllipseControl In nodesPanel.Children
                                                If CInt(elev.OwnersNode_NotOffset.X) = CInt(ec.Point.X) AndAlso CInt(elev.OwnersNode_NotOffset.Y) = CInt(ec.Point.Y) Then
                                                    elev.TrueEllipseControl = ec
                                                    elev.EllipseControlTrueId = ec.ID

                                                    Exit For
                                                End If
                                            Next
                                            ' Stops after the first floor with the right number,
                                            ' and the exit below stops after the first building
                                            ' with the right id.
                                            Exit For
                                        End If
                                    End If
                                Next
                                Exit For
                            End If
                        End If
                    Next
                Next

                ' The group is attached only after all its elevators are built, linked and bound
                ' to controls.
                ownerBuilding.ElevatorGroups.Add(verticalLift)
            Next
        End If
        ' Runs on every path past the building lookup, so flags match the rebuilt groups.
        UpdateNodeLiftTypeStatus()
    End Sub

    ''' <summary>
    ''' Recomputes lift flags per floor in two passes: first the controls referenced by any elevator
    ''' of the building's groups get the flags of their group's type, then every other control on
    ''' the floor is cleared. Controls are found by IndexOf in this floor's panel, so elevators
    ''' bound to controls on other floors give -1 and are skipped. A group type other than the three
    ''' listed leaves the control's flags unchanged, but its index is still recorded, so the second
    ''' pass does not clear it.
    ''' </summary>
    Private Sub UpdateNodeLiftTypeStatus()
        For Each obj In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf obj Is BuildingToolBoxItem Then
                Dim bitbi As BuildingToolBoxItem = DirectCast(obj, BuildingToolBoxItem)
                For Each obj2 In bitbi.FloorsStackPanel.Children
                    If TypeOf obj2 Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = DirectCast(obj2, FloorToolBoxItem)
                        Dim nodeIndecesThatShouldBeFlagged As New List(Of Integer)
                        'flag all nodes that should be flagged
                        'based on whether they are in one of the elevator groups for this building
                        For Each ei As VerticalLiftEx In bitbi.ElevatorGroups
                            For Each ei2 As Elevator In ei.Elevators
                                If Not IsNothing(ei2.TrueEllipseControl) Then
                                    Dim index As Integer = ftbi.MyGraphPanel.NodesPanel.Children.IndexOf(ei2.TrueEllipseControl)
                                    If index >= 0 Then
                                        nodeIndecesThatShouldBeFlagged.Add(index)
                                        Dim ec As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children(index), EllipseControl)
                                        If ei.Type = VerticalLiftTypes.Elevator Then
                                            ec.IsElevator = True
                                            ec.IsEscalator = False
                                            ec.IsStaircase = False
                                        ElseIf ei.Type = VerticalLiftTypes.Escalator Then
                                            ec.IsElevator = False
                                            ec.IsEscalator = True
                                            ec.IsStaircase = False
                                        ElseIf ei.Type = VerticalLiftTypes.Stairs Then
                                            ec.IsElevator = False
                                            ec.IsEscalator = False
                                            ec.IsStaircase = True
                                        End If
                                    End If
                                End If
                            Next
                        Next
                        'then unflag all nodes that should not be flagged
                        For i = 0 To ftbi.MyGraphPanel.NodesPanel.Children.Count - 1
                            If nodeIndecesThatShouldBeFlagged.Contains(i) = False Then
                                Dim ec As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children(i), EllipseControl)
                                ec.IsElevator = False
                                ec.IsEscalator = False
                                ec.IsStaircase = False
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reads one node element into local values, resolves its Department and Group children, and,
    ''' unless it is an extra node, adds a control at its X/Y on the floor's graph panel and copies
    ''' the values onto the control and its Node.
    ''' </summary>
    Private Sub AddNode(ByRef ftbi As FloorToolBoxItem, ByVal xNode As XmlNode)
        Dim X As Single = 0
        Dim Y As Single = 0
        Dim isWayPoint As Boolean = False
        Dim roomNumber As String = ""
        Dim roomDescription As String = ""
        Dim isElevator As Boolean = False
        Dim isStaircase As Boolean = False
        Dim assocFloorNode As String = ""
        Dim isExtraNode As Boolean = False
        ' Passable and Accessible default to True when their attributes are absent; every other
        ' flag defaults to False.
        Dim Passable As Boolean = True
        Dim PoiCategoryName As String = ""
        Dim IsKiosk As Boolean = False
        Dim Accessible As Boolean = True
        Dim IsBuildingEntrance As Boolean = False

        For i As Integer = 0 To xNode.Attributes.Count - 1
            Dim xAttributes As XmlAttributeCollection = xNode.Attributes
            ' Attribute names match case-sensitively except iskiosk. X and Y go through
            ' Single.Parse with the current culture, while the flag attributes are assigned from
            ' strings through Visual Basic's string-to-Boolean conversion.
            If xAttributes(i).Name = "x" Then X = Single.Parse(xAttributes(i).Value)
            If xAttributes(i).Name = "y" Then Y = Single.Parse(xAttributes(i).Value)
            If xAttributes(i).Name = "isWayPoint" Then isWayPoint = Boolean.Parse(xAttributes(i).Value)
            If xAttributes(i).Name = "roomNumber" Then roomNumber = xAttributes(i).Value
            If xAttributes(i).Name = "roomDescription" Then roomDescription = xAttributes(i).Value : roomDescription = base64_decode(roomDescription)
            If xAttributes(i).Name = "isElevator" Then isElevator = xAttributes(i).Value
            If xAttributes(i).Name = "isStaircase" Then isStaircase = xAttributes(i).Value
            If xAttributes(i).Name = "AssocFloorNode" Then assocFloorNode = xAttributes(i).Value
            If xAttributes(i).Name = "isExtraNode" Then isExtraNode = xAttributes(i).Value
            If xAttributes(i).Name = "Passable" Then Passable = xAttributes(i).Value
            If xAttributes(i).Name = "PoiCategoryName" Then PoiCategoryName = xAttributes(i).Value
            If xAttributes(i).Name.ToLower = "iskiosk" Then IsKiosk = xAttributes(i).Value
            If xAttributes(i).Name = "Accessible" Then Accessible = xAttributes(i).Value
            If xAttributes(i).Name = "IsBuildingEntrance" Then IsBuildingEntrance = xAttributes(i).Value
        Next

        'added to load many-many relationships on the node this node has with departments and groups
        Dim departments As New List(Of DepartmentGroup)
        Dim groups As New List(Of DepartmentGroup)
        ' Children without a name attribute are ignored. An existing entry with the same name in
        ' DepartmentsList or GroupsList is reused, so every node naming a department shares one
        ' DepartmentGroup object; a new name is added to the shared list first.
        For i = 0 To xNode.ChildNodes.Count - 1
            If (xNode.ChildNodes(i).Name = "Department") Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then
                    Dim departmentName As String = xNode.ChildNodes(i).Attributes("name").Value
                    'Look for a node in the collection of nodes that has this departmentName
                    If DepartmentsListContains(departmentName) = False Then
                        Dim department As New DepartmentGroup(departmentName)
                        'Add the department to this floor
                        DepartmentsList.Add(department)
                        departments.Add(department)
                    Else
                        Dim dpt As DepartmentGroup = (From c As DepartmentGroup In DepartmentsList Where c.Name = departmentName).ElementAtOrDefault(0)
                        departments.Add(dpt)
                    End If
                End If
            ElseIf (xNode.ChildNodes(i).Name = "Group") Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then
                    Dim groupName As String = xNode.ChildNodes(i).Attributes("name").Value
                    'Look for a node in the collection of nodes that has this groupName
                    If GroupsListContains(groupName) = False Then
                        Dim group As New DepartmentGroup(groupName)
                        'Add the group to this floor
                        GroupsList.Add(group)
                        groups.Add(group)
                    Else
                        Dim dpt = (From c As DepartmentGroup In GroupsList Where c.Name = groupName).ElementAtOrDefault(0)
                        groups.Add(dpt)
                    End If
                End If
            End If
        Next
        ' Extra nodes are read but produce no control.
        If Not isExtraNode Then
            ' Any exception ends the setup at the failing step and is swallowed, so a node can be
            ' left out or only partly configured without notice.
            Try
                ' The node is placed with Z 0; its floor is carried by FloorNumber, set further
                ' down.
                Dim eclipseControl1 As EllipseControl = ftbi.MyGraphPanel.AddNodeControl(ftbi.MyGraphPanel.NodesPanel, New Node(X, Y, 0), Colors.Black, False, False, True)
                eclipseControl1.IsWayPoint = isWayPoint
                eclipseControl1.DisplayName = roomNumber
                eclipseControl1.Description = roomDescription
                eclipseControl1.IsElevator = isElevator
                eclipseControl1.IsStaircase = isStaircase
                ' Escalator status is never read from node attributes; only
                ' UpdateNodeLiftTypeStatus sets it from the lift groups.
                eclipseControl1.IsEscalator = False
                eclipseControl1.IsPassable = Passable
                eclipseControl1.PoiCategoryName = PoiCategoryName

                For Each d As DepartmentGroup In departments
                    eclipseControl1.Departments.Add(d)
                Next
                For Each g As DepartmentGroup In groups
                    eclipseControl1.Groups.Add(g)
                Next

                eclipseControl1.IsKiosk = IsKiosk
                eclipseControl1.IsBuildingEntrance = IsBuildingEntrance
                eclipseControl1.IsAccessible = Accessible
                eclipseControl1.FloorNumber = CInt(ftbi.FloorNumber)
                Dim cnode As Node = eclipseControl1.Node
                ' When the control has no Node, only the control receives the values.
                If Not IsNothing(cnode) Then
                    cnode.isWayPoint = isWayPoint
                    cnode.roomNumber = roomNumber
                    cnode.roomDescription = roomDescription
                    cnode.isElevator = isElevator
                    cnode.isStaircase = isStaircase
                    cnode.Passable = Passable
                    cnode.PoiCategoryName = PoiCategoryName
                    ' The Node keeps the department and group names as strings, while the control
                    ' holds the shared DepartmentGroup objects.
                    cnode.Departments = DepartmentGroupListToStringArray(departments)
                    cnode.Groups = DepartmentGroupListToStringArray(groups)
                    cnode.IsKiosk = IsKiosk
                    cnode.isAccessible = Accessible

                    ' An empty AssocFloorNode leaves the Node's existing AssocFloorNodeString as
                    ' it is.
                    If assocFloorNode.Length > 0 Then
                        cnode.AssocFloorNodeString = assocFloorNode
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub

End Class
