' Flattens the selected building of a project XML document into one combined floor whose nodes and
' edges span every floor, and returns the rewritten XML. GetMergedMapsXml_Integers shifts each
' floor's Y coordinates by its FloorOffset so all floors share one plane. It builds a Graph per
' floor to resolve edge endpoints to real nodes, then replaces every floor element with a single
' "AllFloorsCombined" floor. Elevator groups are read from the VerticalLiftGroups XML into
' CurrentlySelectedBuilding.ElevatorGroups only while that list is empty, so a later call reuses
' the groups, and their offsets, built by an earlier one. Elevator links between floors are
' written as extra edges flagged IsElevator, after the ordinary edges.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Web
Imports System.ComponentModel

#Region " Framwork "
Partial Public Class ProjectData
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Only the first FloorOffset whose FloorNumber matches a floor is applied, and floors with no
    ''' entry keep offset 0. The input string is parsed into a new document, but
    ''' CurrentlySelectedBuilding.ElevatorGroups can be filled as a side effect.
    ''' </summary>
    Public Function GetMergedMapsXml_Integers(ByVal origProjXml As String, ByVal Offsets As List(Of FloorOffset)) As String


        ' Receives one GraphWrapper per floor; each wrapper's graph is used only to match edge
        ' endpoints on its own floor.
        Dim arcsList As New List(Of GraphWrapper)
        ' Every non-extra node read from all floors, in floor order; it becomes the node list of
        ' the combined floor and the pool searched when linking elevators.
        Dim nodesList As New List(Of Node)
        ' Arcs created on all floors; two-way edges contribute both directions here, which the
        ' writer later collapses back into one edge element.
        Dim archs As New List(Of Arc)

        'Declare a Xmldocument from the string
        Dim xmlDoc As New XmlDocument
        ' LoadXml throws on malformed input before any state is touched.
        xmlDoc.LoadXml(origProjXml)

        'Remove all but first bulding (selected building)
        Dim buildName As String = CurrentlySelectedBuilding.BuildingName
        Dim buildId As String = CurrentlySelectedBuilding.BuildingId
        Dim XMLBuildings As XmlNode = xmlDoc.SelectSingleNode("//buildings")
        Dim xmlBuildingsList As XmlNodeList = xmlDoc.SelectNodes("//building")
        For bc As Integer = xmlBuildingsList.Count - 1 To 0 Step -1
            ' A building is removed only when both its name and its id differ from the selected
            ' building, so a building matching either one stays. Walking backwards means a removal
            ' never shifts an index still to be visited.
            If Not xmlBuildingsList.Item(bc).Attributes("name").Value = buildName AndAlso Not xmlBuildingsList.Item(bc).Attributes("id").Value = buildId Then
                XMLBuildings.RemoveChild(xmlBuildingsList.Item(bc))
            End If
        Next

        ' The lookup is by id alone; if no such building exists the merge stops with an exception
        ' before anything is built.
        Dim MainBuildingNode As XmlNode = xmlDoc.SelectSingleNode("//building[@id=" & XPathStringLiteral(buildId) & "]")
        If IsNothing(MainBuildingNode) Then
            Throw New Exception("Failed To Load Building Data For The Building ID {" & buildId & "}")
        End If

        '' Set the list of compiled elevators for the mergedMapsXML projects
        Dim XMLDoc2 As XmlDocument = xmlDoc


        '' Save the Elevator Groups
        Dim VerticleLiftGrpsBuilding As XmlNode = xmlDoc.SelectSingleNode("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/VerticalLiftGroups")
        ' Groups are built from XML only when the selected building has none yet and the document
        ' has a VerticalLiftGroups element; otherwise the existing groups are used as they are for
        ' the elevator edges below, and the XML positions are not shifted here.
        If CurrentlySelectedBuilding.ElevatorGroups.Count = 0 AndAlso Not IsNothing(VerticleLiftGrpsBuilding) Then

            For Each VerticleLift As XmlNode In XMLDoc2.SelectNodes("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/VerticalLiftGroups/VerticalLift")


                ' Each VerticalLift element becomes one group; its ID attribute must parse as an
                ' integer.
                Dim ElevG As New VerticalLiftEx
                ElevG.ID = CInt(VerticleLift.Attributes("ID").Value)
                ElevG.Name = VerticleLift.Attributes("Name").Value

                ' The XPath starts with // so it is evaluated from the document root, not relative
                ' to VerticleLift; the ID predicate is what limits it to this lift's floor nodes.
                For Each FloorNode As XmlNode In VerticleLift.SelectNodes("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & VerticleLift.Attributes("ID").Value & "']/FloorNodes/FloorNode")


                    Dim elev As New Elevator
                    ' Each FloorNode becomes one Elevator owned by that floor; FloorNumber must
                    ' parse as an integer.
                    elev.OwnersFloorNumber = CInt(FloorNode.Attributes("FloorNumber").Value)

                    ' Also an absolute path, narrowed by lift ID and floor number to the owner's
                    ' Node element; if that element were missing, the next line would fail on
                    ' Nothing.
                    Dim xmlNodeOwnersNode As XmlNode = FloorNode.SelectSingleNode("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & VerticleLift.Attributes("ID").Value & "']/FloorNodes/FloorNode[@FloorNumber='" & FloorNode.Attributes("FloorNumber").Value & "']/Node")

                    Dim pointOwner As Point3D = Point3D.FromString(xmlNodeOwnersNode.Attributes("Position").Value)
                    ' The unshifted copy takes the floor number as Z, while OwnersNode below takes
                    ' Z from the Position string.
                    elev.OwnersNode_NotOffset = New Node(CInt(pointOwner.X), CInt(pointOwner.Y), elev.OwnersFloorNumber)

                    'Offset the owners node
                    For Each offset As FloorOffset In Offsets
                        If offset.FloorNumber = elev.OwnersFloorNumber Then
                            elev.Offset = offset.offset
                            ' Only Y is shifted. Example: floor 3 with offset 1200 turns a
                            ' Position Y of 150 into 1350, and elev.Offset records 1200.
                            pointOwner.Y += offset.offset
                            Exit For
                        End If
                    Next
                    elev.OwnersNode = New Node(CInt(pointOwner.X), CInt(pointOwner.Y), CInt(pointOwner.Z))


                    ' The shifted position is written back into the document, so the returned XML
                    ' carries shifted elevator positions.
                    xmlNodeOwnersNode.Attributes("Position").Value = elev.OwnersNode.ToString

                    ' The attribute is a comma-separated list of entries shaped like {x;y;floor};
                    ' empty entries, for example from a trailing comma, are skipped.
                    Dim nodeMatchString As String = xmlNodeOwnersNode.Attributes("AssocFloorNodeString").Value
                    Dim nodeArray As String() = nodeMatchString.Split(CChar(","))
                    For Each nodeSubstring As String In nodeArray
                        If Not String.IsNullOrEmpty(nodeSubstring) Then
                            ' After the braces are stripped and the entry is split on semicolons,
                            ' index 0 is X, 1 is Y and 2 the floor number; an entry with fewer
                            ' than three parts fails at index 2.
                            Dim nodeNumsArray As String() = nodeSubstring.Replace("{", "").Replace("}", "").Split(CChar(";"))

                            elev.AssocFloorNumbers.Add(CInt(nodeNumsArray(2))) ' Add the Floor Number to the Elevators visible floor nodes
                            For Each offset As FloorOffset In Offsets
                                ' The floor text is compared with FloorNumber through VB
                                ' conversion, and the shifted Y is stored back into the array as
                                ' text. Example: {40;75;2} with floor 2 offset 600 becomes X 40, Y
                                ' 675, floor 2.
                                If offset.FloorNumber = nodeNumsArray(2) Then
                                    'Offset the floorNode
                                    nodeNumsArray(1) = CInt(nodeNumsArray(1)) + offset.offset
                                    Exit For
                                End If
                            Next

                            ' The floor number is used as the Node's third coordinate and is also
                            ' set as FloorNumber.
                            elev.AssocNodes.Add(New Node(CInt(nodeNumsArray(0)), CInt(nodeNumsArray(1)), CInt(nodeNumsArray(2)))) 'Single value string
                            elev.AssocNodes(elev.AssocNodes.Count - 1).FloorNumber = CInt(nodeNumsArray(2)) ' if we decide to draw the entire elevator loop, then this will not be used
                        End If
                    Next

                    ' Rebuilds the attribute from the shifted nodes; each node is turned into text
                    ' before its Z is zeroed, so the saved string keeps the floor while the
                    ' in-memory AssocNodes end with Z 0.
                    Dim AssocNodeString As String = ""
                    For i As Integer = 0 To elev.AssocNodes.Count - 1
                        AssocNodeString &= elev.AssocNodes(i).ToString
                        elev.AssocNodes(i).Position.Z = 0
                        If i < elev.AssocNodes.Count - 1 Then
                            AssocNodeString &= ","
                        End If
                    Next
                    ' Overwrites the XML attribute so the returned document holds the shifted
                    ' associated positions.
                    xmlNodeOwnersNode.Attributes("AssocFloorNodeString").Value = AssocNodeString



                    elev.Parent = ElevG
                    ElevG.Elevators.Add(elev)

                Next

                ' Adding the group to CurrentlySelectedBuilding is what keeps this whole block
                ' from running again on later calls.
                CurrentlySelectedBuilding.ElevatorGroups.Add(ElevG)

            Next
        End If

        '' Lets make sure that the code is too get all the floor nodes for each floor nodes .... Although the windows6 project has its xml in the correct format
        Dim floorXmlNodes As XmlNodeList
        ' Only floor elements directly under the selected building, matched by both name and id,
        ' are merged; the same list is used later to delete the originals.
        floorXmlNodes = xmlDoc.SelectNodes("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/floor")

        'Declare Variables
        Dim _Name As String
        Dim _FloorNum As String

        Dim xmlNodes As XmlNodeList
        Dim xmlMap As XmlNode
        Dim SinglegFloorNodes As Graph

        'Loop through floorXmlNodes which contains all of the section to be added
        For Each floorXml As XmlNode In floorXmlNodes
            ' A new wrapper per floor keeps the node lookups for edges confined to that floor.
            Dim NewGraphWrapper As New GraphWrapper
            SinglegFloorNodes = NewGraphWrapper.g
            _Name = floorXml.Attributes("name").Value()
            _FloorNum = floorXml.Attributes("floorNum").Value()

            ' floorNum must be an integer; it also becomes the Z coordinate and FloorNumber of
            ' every node on the floor.
            NewGraphWrapper.FloorNumber = CInt(_FloorNum)

            ' This lookup matches any floor in the document with the same name and number, not
            ' only floors under the selected building.
            xmlMap = xmlDoc.SelectSingleNode("//floor[@name=" & XPathStringLiteral(_Name) & "][@floorNum=" & XPathStringLiteral(_FloorNum) & "]/map")
            If Not IsNothing(xmlMap) Then
                If Not IsNothing(xmlMap.Attributes("path")) Then
                    SinglegFloorNodes.MapImageName = xmlMap.Attributes("path").Value
                    ' A path containing a backslash is reduced to its file name; any other path is
                    ' kept as written.
                    SinglegFloorNodes.MapImageName = CStr(IIf(SinglegFloorNodes.MapImageName.Contains("\"), Path.GetFileName(SinglegFloorNodes.MapImageName), SinglegFloorNodes.MapImageName))
                End If
            End If

            xmlNodes = xmlDoc.SelectNodes("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/floor[@name=" & XPathStringLiteral(_Name) & "][@floorNum=" & XPathStringLiteral(_FloorNum) & "]/nodes/node")
            For Each nodeXml As XmlNode In xmlNodes

                ' Extra nodes are skipped entirely, so they appear neither in the floor graph nor
                ' in the combined output.
                If Not strToBool(GetXmlAttrValue(nodeXml.Attributes("isExtraNode"))) Then


                    Dim nx, ny, nz As Integer
                    nx = CInt(nodeXml.Attributes("x").Value)
                    ny = CInt(nodeXml.Attributes("y").Value)
                    nz = CInt(_FloorNum) ' We only do this so it can be 3D. However we still need to Force flat painting


                    Dim CurrentFloorOffsetY As Double = 0
                    ' Y is shifted by the first offset whose FloorNumber equals this floor, the
                    ' same rule the edges use, so edge endpoints still line up with node
                    ' positions.
                    For Each offset As FloorOffset In Offsets
                        If offset.FloorNumber = _FloorNum Then
                            CurrentFloorOffsetY = offset.offset
                            ny += offset.offset
                            Exit For
                        End If
                    Next

                    Dim _isWayPoint, _isElevator, _isStaircase, _isPassable As Boolean
                    Dim _roomNumber, _description, _AssocFNString, _ID As String
                    ' These attributes are read through .Value directly, so each must exist on
                    ' every non-extra node; AssocFloorNode, ID and PoiCategoryName go through
                    ' GetXmlAttrValue instead.
                    _isWayPoint = strToBool(nodeXml.Attributes("isWayPoint").Value)
                    _isElevator = strToBool(nodeXml.Attributes("isElevator").Value)
                    _isStaircase = strToBool(nodeXml.Attributes("isStaircase").Value)
                    _isPassable = strToBool(nodeXml.Attributes("Passable").Value)
                    _roomNumber = nodeXml.Attributes("roomNumber").Value
                    _description = nodeXml.Attributes("roomDescription").Value
                    _AssocFNString = CStr(GetXmlAttrValue(nodeXml.Attributes("AssocFloorNode")))
                    _ID = CStr(GetXmlAttrValue(nodeXml.Attributes("ID")))

                    ' AddNode can return Nothing, in which case no properties are set below and
                    ' the node is not collected.
                    Dim n As Node = SinglegFloorNodes.AddNode(CSng(nx), CSng(ny), CSng(nz), _isWayPoint, _roomNumber, _description)

                    If Not IsNothing(n) Then
                        n.ID = _ID
                        n.FloorNumber = CInt(_FloorNum) ' We only do this so it can be 3D. However we still need to Force flat painting

                        n.isElevator = _isElevator
                        n.isStaircase = _isStaircase
                        n.Passable = _isPassable

                        ' Note: Since this node is not an extra node it will not have a different true node

                        'Use trueX and trueY to save the original node location
                        n.trueX = CStr(nx)
                        ' ny already includes the floor offset at this point, so trueY holds the
                        ' shifted Y.
                        n.trueY = CStr(ny)
                        n.Position.Z = nz
                        n.PoiCategoryName = CStr(GetXmlAttrValue(nodeXml.Attributes("PoiCategoryName")))


                        ' Only a non-empty association string is copied; for elevator and stair
                        ' nodes it is what the writer later deduplicates.
                        If _AssocFNString.Length > 0 Then
                            n.AssocFloorNode = _AssocFNString
                            n.AssocFloorNodeString = _AssocFNString
                        End If


                        If _isElevator Then
                            SinglegFloorNodes.Elevators.Add(n)
                        End If


                        If _isStaircase Then
                            SinglegFloorNodes.Stairs.Add(n)
                        End If
                    End If

                    If Not IsNothing(n) Then 'able to successfully read in the current Node
                        ' Collected across every floor; the combined floor writes the nodes in
                        ' this order.
                        nodesList.Add(n)
                    End If


                End If

            Next

            '######## LOOP ARCS ########
            xmlNodes = xmlDoc.SelectNodes("//building[@name=" & XPathStringLiteral(buildName) & "][@id=" & XPathStringLiteral(buildId) & "]/floor[@name=" & XPathStringLiteral(_Name) & "][@floorNum=" & XPathStringLiteral(_FloorNum) & "]/edges/edge")
            ' Attributes are scanned by name, so their order does not matter and any missing
            ' attribute keeps the default set below.
            For Each edgeXml As XmlNode In xmlNodes

                'Declare Variables
                Dim _x, _y, _endx, _endy As Integer
                Dim _cNode, _eNode As Node
                _x = 0
                _y = 0
                _endx = 0
                _endy = 0
                _cNode = Nothing
                _eNode = Nothing

                Dim _weight As Integer
                ' Defaults: an edge without a oneway attribute is treated as one-way, with weight
                ' 0, passable and not accessible.
                Dim isOneWay As Boolean = True
                Dim _ArcName As String
                _weight = 0
                _ArcName = ""
                Dim _isExtraArcB As Boolean = False
                Dim _Passable As Boolean = True

                Dim isAccessible As Boolean = False

                For i As Integer = 0 To edgeXml.Attributes.Count - 1
                    With edgeXml.Attributes


                        If .Item(i).Name = "weight" Then
                            ' Numbers are parsed as Single under the current culture and converted
                            ' by CInt, which rounds halves to even: 12.5 becomes 12 and 13.5
                            ' becomes 14.
                            _weight = CInt(Single.Parse(.Item(i).Value))
                        End If

                        If .Item(i).Name = "oneway" Then
                            isOneWay = strToBool(.Item(i).Value)
                        End If

                        If .Item(i).Name = "x" Then
                            _x = CInt(Single.Parse(.Item(i).Value))
                        End If

                        If .Item(i).Name = "y" Then
                            ' Only an edge's Y values are shifted, matching the shift applied to
                            ' nodes, so the endpoint lookups below compare like with like.
                            _y = CInt(Single.Parse(.Item(i).Value))

                            'Offset the endarc


                            For Each offset As FloorOffset In Offsets
                                If offset.FloorNumber = _FloorNum Then
                                    _y += offset.offset
                                    Exit For
                                End If
                            Next

                        End If

                        If .Item(i).Name = "endx" Then
                            _endx = CInt(Single.Parse(.Item(i).Value))

                        End If

                        If .Item(i).Name = "endy" Then
                            _endy = CInt(Single.Parse(.Item(i).Value))
                            'Offset the endarc

                            For Each offset As FloorOffset In Offsets
                                If offset.FloorNumber = _FloorNum Then
                                    _endy += offset.offset
                                    Exit For
                                End If
                            Next

                        End If

                        If .Item(i).Name = "Name" Then
                            _ArcName = .Item(i).Value
                        End If

                        If .Item(i).Name = "isExtraArc" Then
                            ' CBool converts the attribute text; text it cannot convert throws.
                            _isExtraArcB = CBool(.Item(i).Value)
                        End If

                        If .Item(i).Name = "Passable" Then
                            _Passable = CBool(.Item(i).Value)
                        End If

                        If .Item(i).Name = "Accessible" Then
                            isAccessible = CBool(.Item(i).Value)
                        End If

                    End With
                Next

                'Only check to see if the Arc is extra if the file is built form the mapmaker. 
                If _isExtraArcB = False Then

                    ' Since the start and end nodes could be highway nodes, we should reference the Graph Node List not the "_cNode" created here for nodes

                    _cNode = New Node(_x, _y, 0)
                    ' These temporary nodes at Z 0 only carry the coordinates to look up.
                    _eNode = New Node(_endx, _endy, 0)

                    Dim BoolFoundCNode As Boolean = False
                    Dim BoolFoundENode As Boolean = False

                    ' Endpoints are matched by exact X and Y against this floor's graph nodes;
                    ' there is no Exit For, so if several nodes share a position the last one
                    ' wins.
                    For Each nodeTmp As Node In SinglegFloorNodes.Nodes
                        If nodeTmp.X = _cNode.X AndAlso nodeTmp.Y = _cNode.Y Then
                            _cNode = nodeTmp
                            BoolFoundCNode = True
                        End If

                        If nodeTmp.X = _eNode.X AndAlso nodeTmp.Y = _eNode.Y Then
                            _eNode = nodeTmp
                            BoolFoundENode = True
                        End If
                    Next


                    ' An edge is added only when both endpoints resolve to existing nodes;
                    ' otherwise it is dropped without notice.
                    If BoolFoundCNode Then
                        'Since the CNode already exists in the map, complete any 
                        If Not BoolFoundENode Then
                            Continue For
                        End If

                        If Not SinglegFloorNodes.Nodes.Contains(_cNode) Then
                            Continue For
                        End If

                        If Not SinglegFloorNodes.Nodes.Contains(_eNode) Then
                            Continue For
                        End If

                        'Check to see if only one direction is allowed
                        If isOneWay Then
                            ' AddArc may return Nothing, in which case nothing is collected.
                            Dim newArc As Arc = SinglegFloorNodes.AddArc(_cNode, _eNode, _weight, _ArcName, , , _Passable, isAccessible)
                            If Not IsNothing(newArc) Then
                                archs.Add(newArc)
                            End If

                        Else 'Otherwise create two arcs 
                            Dim arcs() As Arc

                            ' For a two-way edge both directions are created, and each non-null
                            ' arc is collected.
                            arcs = SinglegFloorNodes.AddAndReturn2Arcs(_cNode, _eNode, _weight, _ArcName, , _Passable, isAccessible)
                            If Not IsNothing(arcs) Then
                                If Not IsNothing(arcs(0)) Then
                                    archs.Add(arcs(0))
                                End If
                                If Not IsNothing(arcs(1)) Then
                                    archs.Add(arcs(1))
                                End If

                            End If

                        End If


                    End If

                End If


            Next

            arcsList.Add(NewGraphWrapper)
        Next

        ' The original floor elements are deleted in reverse order, leaving only the combined
        ' floor built below; each must be a direct child of MainBuildingNode for RemoveChild to
        ' succeed.
        For i As Integer = floorXmlNodes.Count - 1 To 0 Step -1
            'Remove the node 
            MainBuildingNode.RemoveChild(floorXmlNodes.Item(i))
        Next
        Dim combinedFloor As XmlElement = xmlDoc.CreateElement("floor")
        ' The combined floor uses the fixed name AllFloorsCombined and floor number 0; each node
        ' keeps its real floor in floorNumber and z.
        combinedFloor.SetAttribute("name", "AllFloorsCombined")
        combinedFloor.SetAttribute("floorNum", CStr(0))

        ' Create the Nodes
        Dim NodeList As XmlElement = xmlDoc.CreateElement("nodes")
        Dim totalnumberofstreetnodes As Integer = 0
        For Each mapNode As Node In nodesList
            totalnumberofstreetnodes += 1
            Dim n As XmlElement = xmlDoc.CreateElement("node")
            ' Positions are written after the floor shift, so y is the shifted value.
            n.SetAttribute("x", mapNode.Position.X.ToString)
            n.SetAttribute("y", mapNode.Position.Y.ToString)
            n.SetAttribute("z", mapNode.Position.Z.ToString)

            n.SetAttribute("isWayPoint", mapNode.isWayPoint.ToString)
            n.SetAttribute("isElevator", mapNode.isElevator.ToString)
            n.SetAttribute("isStaircase", mapNode.isStaircase.ToString)

            n.SetAttribute("floorNumber", mapNode.FloorNumber.ToString)

            If mapNode.isElevator OrElse mapNode.isStaircase Then
                Dim strSaveString As String = mapNode.AssocFloorNodeString
                ' Multi-entry association strings are deduplicated: walking from the end, an entry
                ' whose text still occurs more than once in the current string is removed and the
                ' string is rebuilt. Example: A,B,A drops the last A to give A,B, after which B
                ' and A each occur once and stay. The test is a substring search, so an entry
                ' contained inside another also counts as repeated.
                If strSaveString.Contains(",") Then
                    Dim ArrayStrParts() As String = strSaveString.Split(CChar(","))
                    Dim listStrParts As New List(Of String)
                    For i As Integer = 0 To ArrayStrParts.Length - 1
                        listStrParts.Add(ArrayStrParts(i))
                    Next

                    For i As Integer = listStrParts.Count - 1 To 0 Step -1
                        Dim indexOfThisInList As Integer = strSaveString.IndexOf(listStrParts(i))
                        Dim lastindexOfThisInList As Integer = strSaveString.LastIndexOf(listStrParts(i))
                        If Not indexOfThisInList = lastindexOfThisInList Then
                            'This means we are any index of strSaveString contains 2 or more listStrParts(i)
                            listStrParts.RemoveAt(i)
                            strSaveString = ""
                            For tmpLoopCount As Integer = 0 To listStrParts.Count - 1
                                strSaveString &= listStrParts(tmpLoopCount)
                                If tmpLoopCount < listStrParts.Count - 1 Then
                                    strSaveString &= ","
                                End If
                            Next
                        End If
                    Next

                    ' Joins the surviving entries with commas.
                    strSaveString = ""
                    For tmpLoopCount As Integer = 0 To listStrParts.Count - 1
                        strSaveString &= listStrParts(tmpLoopCount)
                        If tmpLoopCount < listStrParts.Count - 1 Then
                            strSaveString &= ","
                        End If
                    Next

                End If


                ' Any doubled comma left by empty entries is collapsed once; a string without a
                ' comma is written unchanged.
                n.SetAttribute("AssocFloorNode", strSaveString.Replace(",,", ","))


            End If


            n.SetAttribute("Passable", mapNode.Passable.ToString)

            n.SetAttribute("roomNumber", mapNode.roomNumber)
            n.SetAttribute("roomDescription", mapNode.roomDescription)
            n.SetAttribute("isExtraNode", mapNode.isExtraNode.ToString)
            n.SetAttribute("PoiCategoryName", mapNode.PoiCategoryName)
            n.SetAttribute("IsKiosk", CStr(mapNode.IsKiosk))
            n.SetAttribute("ID", mapNode.ID)

            ' Each department becomes a child element whose id is its index in the array, starting
            ' at 0.
            If Not IsNothing(mapNode.Departments) AndAlso mapNode.Departments.Length > 0 Then
                For i As Integer = 0 To mapNode.Departments.Length - 1
                    Dim d As XmlElement = xmlDoc.CreateElement("Department")
                    d.SetAttribute("id", CStr(i))
                    d.SetAttribute("name", mapNode.Departments(i))
                    n.AppendChild(d)
                Next
            End If

            NodeList.AppendChild(n)

        Next


        combinedFloor.AppendChild(NodeList)

        ' Create the Arcs
        Dim ArcList As XmlElement = xmlDoc.CreateElement("edges")
        Dim totalnumberofstreetarcs As Integer = 0
        ' The count covers every collected arc, both directions of two-way edges included, so it
        ' can exceed the number of edge elements written.
        ArcList.SetAttribute("ArcsList_Count", CStr(archs.Count))
        Dim arcsAdded As New List(Of Arc)
        For m As Integer = 0 To archs.Count - 1
            Dim mapArc As Arc = archs(m)
            ' arcsAdded holds opposite arcs already covered by a written two-way edge, so a pair
            ' created from one two-way edge produces a single edge element.
            If Not arcsAdded.Contains(mapArc) Then
                totalnumberofstreetarcs += 1
                Dim a As XmlElement = xmlDoc.CreateElement("edge")
                a.SetAttribute("IsElevator", CStr(False))
                a.SetAttribute("x", mapArc.StartNode.X.ToString)
                a.SetAttribute("y", mapArc.StartNode.Y.ToString)
                a.SetAttribute("endx", mapArc.EndNode.X.ToString)
                a.SetAttribute("endy", mapArc.EndNode.Y.ToString)
                Dim TwoWay As Boolean = True
                ' TwoWay holds the value written to oneway: False for two-way arcs and True
                ' otherwise, matching how oneway was read.
                If mapArc.isTwoWay Then
                    TwoWay = False
                    If Not arcsAdded.Contains(mapArc.oppositeArc) Then
                        arcsAdded.Add(mapArc.oppositeArc)
                    End If
                End If

                a.SetAttribute("Passable", mapArc.Passable.ToString)
                a.SetAttribute("Accessible", mapArc.isAccessible.ToString)

                a.SetAttribute("oneway", TwoWay.ToString)
                a.SetAttribute("weight", mapArc.Weight.ToString)

                a.SetAttribute("Name", mapArc.StreetName)
                a.SetAttribute("isExtraArc", mapArc.isExtraArc.ToString)
                ' IDs are assigned from 1 in writing order and continue through the elevator
                ' edges.
                a.SetAttribute("ID", totalnumberofstreetarcs.ToString)

                ArcList.AppendChild(a)

            End If

        Next

        'Save the elevators Now that we are adding the elevators to all the groups
        Dim ElevArcsAdded As New List(Of Arc)

        ' Elevator edges link each elevator's owner node to its associated nodes, resolved against
        ' the combined node list.
        For Each Elevg As VerticalLiftEx In CurrentlySelectedBuilding.ElevatorGroups
            Dim isAdjacent_ToElevWithinGroup As Boolean = False ' This will be used as a flag so we do not combine grp nodes for the current Elevator(which is in another group) if 2 elevators found in the neighboring elevator loop
            If Elevg.Elevators.Count = 2 Then
                isAdjacent_ToElevWithinGroup = True
            End If

            ' The loop stops before the last elevator of each group, so a group with a single
            ' elevator produces no edges.
            For i As Integer = 0 To Elevg.Elevators.Count - 2
                Dim elev As Elevator = Elevg.Elevators(i)


                For Each AssocNode As Node In elev.AssocNodes

                    Dim OwnerNode As Node = elev.OwnersNode
                    Dim tmpNode As Node = AssocNode

                    Dim BoolFoundMatchForOwnerNode As Boolean = False
                    Dim boolFoundMatchForTmpNode As Boolean = False
                    Dim OwnerNodeY As Double = 0
                    Dim TmpNodeY As Double = 0
                    Dim Id_Of_OwnerNode As String
                    Dim NodeAt_Id_Of_OwnerNode As String


                    ' The owner and associated node are resolved to real nodes in nodesList, first
                    ' by exact X and Y, then by the values rounded with CInt; the Y from before
                    ' the match is kept for the direction test. The search ends once both are
                    ' found.
                    For Each singleNode As Node In nodesList
                        NodeAt_Id_Of_OwnerNode = singleNode.ID
                        Id_Of_OwnerNode = elev.EllipseControlTrueId

                        If singleNode.X = OwnerNode.X AndAlso singleNode.Y = OwnerNode.Y Then
                            OwnerNodeY = OwnerNode.Y
                            OwnerNode = singleNode
                            BoolFoundMatchForOwnerNode = True

                        ElseIf CInt(singleNode.X) = CInt(OwnerNode.X) AndAlso CInt(singleNode.Y) = CInt(OwnerNode.Y) Then ' For now just check to see if the (int) equivalent matches
                            OwnerNodeY = OwnerNode.Y
                            OwnerNode = singleNode
                            BoolFoundMatchForOwnerNode = True
                        End If

                        If singleNode.X = tmpNode.X AndAlso singleNode.Y = tmpNode.Y Then
                            TmpNodeY = tmpNode.Y
                            tmpNode = singleNode
                            boolFoundMatchForTmpNode = True

                        ElseIf CInt(singleNode.X) = CInt(tmpNode.X) AndAlso CInt(singleNode.Y) = CInt(tmpNode.Y) Then ' For now just check to see if the (int) equivalent matches
                            TmpNodeY = tmpNode.Y
                            tmpNode = singleNode
                            boolFoundMatchForTmpNode = True

                        End If

                        If BoolFoundMatchForOwnerNode AndAlso boolFoundMatchForTmpNode Then
                            ' A match has been made and the Current OwnerNode and CurrentAssocNode are  2 seperate nodes with their own unique ID and may be the same x,y or close
                            Exit For
                        End If
                    Next

                    ' Unless both the owner and the associated node matched, no edge is made for
                    ' this pair.
                    If BoolFoundMatchForOwnerNode Then
                        If Not boolFoundMatchForTmpNode Then
                            'Not all elev.AssocNodes. reference a node in the map. If we went from 1 floor to many floors, then majority of the nodes should reference the map
                            Continue For
                        End If
                        ' Both directions are prepared with weight 1, passable and accessible;
                        ' which one is kept depends on the group's direction.
                        Dim elevatorArc1 As New Arc(OwnerNode, tmpNode)
                        elevatorArc1.Weight = 1
                        elevatorArc1.StreetName = ""
                        elevatorArc1.isTwoWay = True
                        elevatorArc1.isAccessible = True
                        elevatorArc1.Passable = True

                        Dim elevatorArc2 As New Arc(tmpNode, OwnerNode)
                        elevatorArc2.Weight = 1
                        elevatorArc2.StreetName = ""
                        elevatorArc2.isTwoWay = True
                        elevatorArc2.isAccessible = True
                        elevatorArc2.Passable = True

                        'Check that the acrs were not already made
                        Dim foundmatchforelevatorArc1 As Boolean = False
                        Dim foundmatchforelevatorArc2 As Boolean = False
                        ' The flags are set when an already collected elevator arc has
                        ' elevatorArc1's start and end nodes, compared with Equals; the search
                        ' stops once both flags are set.
                        For Each addedArc As Arc In ElevArcsAdded
                            If addedArc.StartNode.Equals(elevatorArc1.StartNode) AndAlso _
                               addedArc.EndNode.Equals(elevatorArc1.EndNode) Then
                                foundmatchforelevatorArc1 = True
                            End If

                            If addedArc.StartNode.Equals(elevatorArc1.StartNode) AndAlso _
                               addedArc.EndNode.Equals(elevatorArc1.EndNode) Then
                                foundmatchforelevatorArc2 = True
                            End If

                            If foundmatchforelevatorArc1 AndAlso foundmatchforelevatorArc2 Then
                                Exit For
                            End If
                        Next

                        ' For an Up group only one one-way arc is kept: owner to associated node
                        ' when the owner's Y is larger. Example: owner Y 1400 and associated Y 200
                        ' keep elevatorArc1; with the values swapped, elevatorArc2 is kept.
                        If Elevg.Direction = VerticalLiftDirections.Up Then
                            elevatorArc1.isTwoWay = False
                            elevatorArc2.isTwoWay = False
                            If OwnerNodeY > TmpNodeY Then
                                If foundmatchforelevatorArc1 = False AndAlso Not ElevArcsAdded.Contains(elevatorArc1) Then
                                    elevatorArc1.LiftType = Elevg.Type
                                    ElevArcsAdded.Add(elevatorArc1)
                                End If
                            Else
                                If foundmatchforelevatorArc2 = False AndAlso Not ElevArcsAdded.Contains(elevatorArc2) Then
                                    elevatorArc2.LiftType = Elevg.Type
                                    ElevArcsAdded.Add(elevatorArc2)
                                End If
                            End If
                        ElseIf Elevg.Direction = VerticalLiftDirections.Down Then
                            elevatorArc1.isTwoWay = False
                            elevatorArc2.isTwoWay = False
                            ' Down mirrors Up: the owner-to-associated arc is kept when the
                            ' owner's Y is smaller.
                            If OwnerNodeY < TmpNodeY Then
                                If foundmatchforelevatorArc1 = False AndAlso Not ElevArcsAdded.Contains(elevatorArc1) Then
                                    elevatorArc1.LiftType = Elevg.Type
                                    ElevArcsAdded.Add(elevatorArc1)
                                End If
                            Else
                                If foundmatchforelevatorArc2 = False AndAlso Not ElevArcsAdded.Contains(elevatorArc2) Then
                                    elevatorArc2.LiftType = Elevg.Type
                                    ElevArcsAdded.Add(elevatorArc2)
                                End If
                            End If
                        Else
                            'Leave as Two way
                            If foundmatchforelevatorArc2 = False AndAlso Not ElevArcsAdded.Contains(elevatorArc2) Then
                                ' Any other direction keeps only elevatorArc2, still marked
                                ' two-way, so the writer emits it with oneway False and records
                                ' its opposite arc as covered.
                                elevatorArc2.LiftType = Elevg.Type
                                ElevArcsAdded.Add(elevatorArc2)
                            End If
                        End If

                    End If

                Next

            Next

        Next

        ' Add The Elevator Arcs to arcs List
        For i As Integer = 0 To ElevArcsAdded.Count - 1
            Dim elevArc As Arc = ElevArcsAdded(i)
            ' Elevator arcs go through the same arcsAdded check and oneway encoding as ordinary
            ' edges, and also record IsElevator True and the lift type as its integer value.
            If Not arcsAdded.Contains(elevArc) Then
                totalnumberofstreetarcs += 1
                Dim a As XmlElement = xmlDoc.CreateElement("edge")
                a.SetAttribute("IsElevator", CStr(True))
                a.SetAttribute("x", elevArc.StartNode.X.ToString)
                a.SetAttribute("y", elevArc.StartNode.Y.ToString)
                a.SetAttribute("endx", elevArc.EndNode.X.ToString)
                a.SetAttribute("endy", elevArc.EndNode.Y.ToString)
                a.SetAttribute("LiftTypeAsInt", CStr(CInt(elevArc.LiftType)))

                Dim TwoWay As Boolean = True
                If elevArc.isTwoWay Then
                    TwoWay = False
                    If Not arcsAdded.Contains(elevArc.oppositeArc) Then
                        arcsAdded.Add(elevArc.oppositeArc)
                    End If
                End If

                a.SetAttribute("Passable", elevArc.Passable.ToString)
                a.SetAttribute("Accessible", elevArc.isAccessible.ToString)

                a.SetAttribute("oneway", TwoWay.ToString)
                a.SetAttribute("weight", elevArc.Weight.ToString)

                a.SetAttribute("Name", elevArc.StreetName)
                a.SetAttribute("isExtraArc", elevArc.isExtraArc.ToString)
                a.SetAttribute("ID", totalnumberofstreetarcs.ToString)

                ArcList.AppendChild(a)

            End If

        Next


        combinedFloor.AppendChild(ArcList)

        ' InsertBefore with a null reference node appends at the end, so without a
        ' VerticalLiftGroups element the combined floor goes last; otherwise it goes just before
        ' that element, which must be a child of MainBuildingNode.
        MainBuildingNode.InsertBefore(combinedFloor, VerticleLiftGrpsBuilding)

        ' InnerXml serializes the whole modified document, including any other building that
        ' survived the name-or-id filter.
        Dim combinedXml As String = xmlDoc.InnerXml


        Return combinedXml
    End Function

End Class
#End Region
