' Flattens one building of a project XML into a single combined floor in which node and edge
' coordinates are integers and each floor is shifted along Y by its own offset, so every floor
' shares one plane. The one function loads the XML, drops the other buildings, builds lift groups
' on the shared CurrentlySelectedBuilding if it has none, then builds a Graph per floor from
' offset coordinates, collecting every node and arc in two merged lists. It then deletes the
' per-floor elements and writes one "AllFloorsCombined" floor holding all nodes, the floor arcs
' without reverse duplicates, and generated lift arcs that join the floors.
Imports System.Xml
Imports System.Xml.Linq
Imports System.ComponentModel
Imports System.Windows

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "get map xml"
    ''' <summary>
    ''' Returns the modified XML text; Offsets supplies one Y shift per floor number, and a floor
    ''' with no matching entry keeps its coordinates unshifted.
    ''' </summary>
    Public Function GetMergedMapsXml_Integers(ByVal origProjXml As String, ByVal Offsets As List(Of FloorOffset)) As String

        ' One GraphWrapper per floor, filled in floor order; the two lists below gather every node
        ' and arc across all floors for the merged output.
        Dim BuildingGraphWrapperList As New List(Of GraphWrapper)
        Dim listOfAllFloorsNodes As New List(Of Node)
        Dim listOfAllFloorsArcs As New List(Of Arc)
        Dim xdoc As New XmlDocument
        xdoc.LoadXml(origProjXml)

        ' Falls back to the first building item in the toolbox when nothing is selected, and that
        ' choice stays in the shared selection after this call.
        If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
            GlobalFunctions.CurrentlySelectedBuilding = _
                    HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.
                    BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem)().FirstOrDefault
        End If

        Dim currBuildingName As String = GlobalFunctions.CurrentlySelectedBuilding.BuildingName
        Dim currBuildingId As String = GlobalFunctions.CurrentlySelectedBuilding.BuildingId

        ' A building is removed only when both its name and its id differ from the selected one,
        ' so a building matching either value survives the filter.
        Dim xBuildings As XmlNode = xdoc.SelectSingleNode("//buildings")
        Dim allBuildings As XmlNodeList = xdoc.SelectNodes("//building")
        For currInd As Integer = allBuildings.Count - 1 To 0 Step -1
            If allBuildings(currInd).Attributes("name").Value <> currBuildingName AndAlso _
            allBuildings(currInd).Attributes("id").Value <> currBuildingId Then
                xBuildings.RemoveChild(allBuildings(currInd))
            End If
        Next

        ' All later XPath queries are narrowed by name and id, with values passed through
        ' XPathLiteral before being placed in the expression.
        Dim xBuildng As XmlNode = xdoc.SelectSingleNode("//building[@id=" & XPathLiteral(currBuildingId) & "]")
        If IsNothing(xBuildng) Then
            Throw New Exception("Failed To Load Building Data For The Building ID {" & currBuildingId & "}")
        End If
        Dim xVlGroups As XmlNode = xdoc.SelectSingleNode("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/VerticalLiftGroups")
        ' Lift groups are parsed only while the selected building has none; on later calls the
        ' groups built earlier, with the offsets applied then, are reused and the VerticalLift XML
        ' is left as loaded.
        If GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count = 0 AndAlso Not IsNothing(xVlGroups) Then

            For Each xlift As XmlNode In xdoc.SelectNodes("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/VerticalLiftGroups/VerticalLift")

                Dim currNewVL As New VerticalLiftEx
                currNewVL.ID = xlift.Attributes("ID").Value
                currNewVL.Name = xlift.Attributes("Name").Value
                ' The query starts with "//", so it is matched against the whole document rather
                ' than under xlift, and it is narrowed back to this lift by its ID.
                For Each xFloorNode As XmlNode In xlift.SelectNodes("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & xlift.Attributes("ID").Value & "']/FloorNodes/FloorNode")
                    Dim NewElev As New Elevator
                    NewElev.OwnersFloorNumber = xFloorNode.Attributes("FloorNumber").Value

                    Dim xnode As XmlNode = xFloorNode.SelectSingleNode("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & xlift.Attributes("ID").Value & "']/FloorNodes/FloorNode[@FloorNumber='" & xFloorNode.Attributes("FloorNumber").Value & "']/Node")
                    ' Position holds the lift node's location as a Point3D string; the unshifted
                    ' copy is kept in OwnersNode_NotOffset before the floor offset is added.
                    Dim liftPoint As Point3D = Point3D.FromString(xnode.Attributes("Position").Value)

                    NewElev.OwnersNode_NotOffset = New Node(liftPoint.X, liftPoint.Y, NewElev.OwnersFloorNumber)
                    ' Only the first offset entry for the floor is applied. Example: floor 2 with
                    ' offset 1000 turns a lift point at Y 300 into Y 1300, and that shifted
                    ' position is written back into the XML.
                    For Each currOffset As FloorOffset In Offsets
                        If currOffset.FloorNumber = NewElev.OwnersFloorNumber Then
                            NewElev.Offset = currOffset.offset
                            liftPoint.Y += currOffset.offset
                            Exit For
                        End If
                    Next

                    NewElev.OwnersNode = New Node(liftPoint.X, liftPoint.Y, liftPoint.Z)
                    xnode.Attributes("Position").Value = NewElev.OwnersNode.ToString

                    ' Each entry looks like "{x;y;floor}" and entries are comma separated; empty
                    ' pieces, such as after a trailing comma, are skipped.
                    Dim arrayOfAssocFloorNodes As String() = xnode.Attributes("AssocFloorNodeString").Value.Split(",")
                    For Each FloorNodeString As String In arrayOfAssocFloorNodes
                        If String.IsNullOrEmpty(FloorNodeString) Then Continue For

                        ' After braces are stripped, index 0 is X, 1 is Y and 2 is the floor
                        ' number. Example: "{10;20;3}" with offset 2000 for floor 3 gives Y
                        ' "2020".
                        Dim TempArray As String() = FloorNodeString.Replace("{", "").Replace("}", "").Split(";")

                        NewElev.AssocFloorNumbers.Add(TempArray(2))
                        For Each currOffset As FloorOffset In Offsets
                            If currOffset.FloorNumber = TempArray(2) Then
                                TempArray(1) = CInt(TempArray(1)) + currOffset.offset
                                Exit For
                            End If
                        Next

                        NewElev.AssocNodes.Add(New Node(TempArray(0), TempArray(1), TempArray(2)))
                        NewElev.AssocNodes(NewElev.AssocNodes.Count - 1).FloorNumber = TempArray(2)
                    Next

                    ' Rebuilds the comma-joined list from the shifted nodes so the XML matches the
                    ' in-memory nodes, with no trailing comma.
                    Dim strADSEndwithcommaifassocNodesiscount As String = ""
                    For I As Integer = 0 To NewElev.AssocNodes.Count - 1
                        strADSEndwithcommaifassocNodesiscount &= NewElev.AssocNodes(I).ToString
                        ' Each node's text is appended before its Z is cleared, so the saved
                        ' string keeps the floor number while the in-memory node ends with Z 0.
                        NewElev.AssocNodes(I).Position.Z = 0
                        If I < NewElev.AssocNodes.Count - 1 Then
                            strADSEndwithcommaifassocNodesiscount &= ","
                        End If
                    Next
                    xnode.Attributes("AssocFloorNodeString").Value = strADSEndwithcommaifassocNodesiscount

                    ' Each Elevator points back to its group, and each group is added to the
                    ' selected building so the lift-arc pass below can find it.
                    NewElev.Parent = currNewVL
                    currNewVL.Elevators.Add(NewElev)
                Next

                GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Add(currNewVL)
            Next
        End If

        ' This list is kept until the end because the same floor elements are removed once the
        ' combined floor has been built.
        Dim allFoors As XmlNodeList = xdoc.SelectNodes("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/floor")

        For Each floor As XmlNode In allFoors
            Dim currGraphWrapper As New GraphWrapper
            Dim g As Graph = currGraphWrapper.g
            Dim currFloorName As String = floor.Attributes("name").Value
            Dim currFloorNum As String = floor.Attributes("floorNum").Value
            currGraphWrapper.FloorNumber = currFloorNum
            ' The map lookup matches only floor name and number, without the building filter, so
            ' the first matching floor anywhere in the document is used.
            Dim xMap As XmlNode = xdoc.SelectSingleNode("//floor[@name=" & XPathLiteral(currFloorName) & "][@floorNum=" & XPathLiteral(currFloorNum) & "]/map")
            If (Not IsNothing(xMap)) AndAlso (Not IsNothing(xMap.Attributes("path"))) Then

                g.MapImageName = xMap.Attributes("path").Value
                ' A stored path containing a backslash is reduced to its bare file name; other
                ' values are kept as they are.
                g.MapImageName = IIf(g.MapImageName.Contains("\"), System.IO.Path.GetFileName(g.MapImageName), g.MapImageName)

            End If

            Dim allNodes As XmlNodeList = xdoc.SelectNodes("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/floor[@name=" & XPathLiteral(currFloorName) & "][@floorNum=" & XPathLiteral(currFloorNum) & "]/nodes/node")

            For Each tempNode As XmlNode In allNodes
                ' Nodes flagged isExtraNode are left out of both the floor graph and the merged
                ' node list.
                If GlobalFunctions.strToBool(GlobalFunctions.GetXmlAttrValue(tempNode.Attributes("isExtraNode"))) Then
                    Continue For
                End If
                ' Attribute strings are converted implicitly to Integer, so coordinates here are
                ' whole numbers before the floor offset is added.
                Dim x1 As Integer = tempNode.Attributes("x").Value
                Dim y1 As Integer = tempNode.Attributes("y").Value
                ' Z carries the floor number, which keeps nodes at the same X and Y on different
                ' floors apart.
                Dim z1 As Integer = currFloorNum

                For Each currOffset As FloorOffset In Offsets
                    If currOffset.FloorNumber = currFloorNum Then
                        y1 += currOffset.offset
                        Exit For
                    End If
                Next

                ' These attributes are read with .Value directly, so each is required on every
                ' node; AssocFloorNode, ID and PoiCategoryName go through GetXmlAttrValue instead.
                Dim wp1 As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("isWayPoint").Value)
                Dim isEl As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("isElevator").Value)
                Dim isStairs As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("isStaircase").Value)
                Dim isPass As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("Passable").Value)
                Dim roomNum As String = tempNode.Attributes("roomNumber").Value
                Dim roomDesc As String = tempNode.Attributes("roomDescription").Value
                Dim assocFloorNodeStr As String = GlobalFunctions.GetXmlAttrValue(tempNode.Attributes("AssocFloorNode"))
                Dim nodeIdValue As String = GlobalFunctions.GetXmlAttrValue(tempNode.Attributes("ID"))
                Dim isAccessibleGraph As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("Accessible").Value)
                Dim IsKiosk As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("IsKiosk").Value)
                Dim IsBuildingEntrance As Boolean = GlobalFunctions.strToBool(tempNode.Attributes("IsBuildingEntrance").Value)

                ' AddNode may return Nothing; such a node is neither configured nor merged, and
                ' edges ending at its position will not find a match below.
                Dim addedNode As Node = g.AddNode(x1, y1, z1, wp1, roomNum, roomDesc)
                If Not IsNothing(addedNode) Then

                    addedNode.ID = nodeIdValue
                    addedNode.FloorNumber = currFloorNum
                    addedNode.isElevator = isEl
                    addedNode.isStaircase = isStairs
                    addedNode.Passable = isPass
                    ' trueX and trueY store the offset coordinates as text.
                    addedNode.trueX = x1.ToString
                    addedNode.trueY = y1.ToString
                    addedNode.Position.Z = z1
                    addedNode.isAccessible = isAccessibleGraph
                    addedNode.IsKiosk = IsKiosk
                    addedNode.IsBuildingEntrance = IsBuildingEntrance
                    addedNode.PoiCategoryName = GlobalFunctions.GetXmlAttrValue(tempNode.Attributes("PoiCategoryName"))

                    ' The associated-floor text is stored only when present, since it is later
                    ' read for elevator and staircase nodes when writing the merged XML.
                    If assocFloorNodeStr.Length > 0 Then
                        addedNode.AssocFloorNode = assocFloorNodeStr
                        addedNode.AssocFloorNodeString = assocFloorNodeStr
                    End If

                    If isEl Then
                        g.Elevators.Add(addedNode)
                    End If

                    If isStairs Then
                        g.Stairs.Add(addedNode)
                    End If

                End If

                If Not IsNothing(addedNode) Then
                    listOfAllFloorsNodes.Add(addedNode)
                End If

            Next

            For Each edge As XmlNode In xdoc.SelectNodes("//building[@name=" & XPathLiteral(currBuildingName) & "][@id=" & XPathLiteral(currBuildingId) & "]/floor[@name=" & XPathLiteral(currFloorName) & "][@floorNum=" & XPathLiteral(currFloorNum) & "]/edges/edge")
                ' Defaults for attributes an edge omits: one-way, weight 0, no name, not extra,
                ' passable, not accessible.
                Dim x1 As Integer = 0
                Dim y1 As Integer = 0
                Dim x2 As Integer = 0
                Dim y2 As Integer = 0
                Dim sn1 As Node = Nothing
                Dim en1 As Node = Nothing
                Dim isOneWay As Boolean = True
                Dim weight1 As Integer = 0
                Dim streetName1 As String = ""
                Dim isExtraArc1 As Boolean = False
                Dim isPassable1 As Boolean = True
                Dim isAccessible1 As Boolean = False


                ' Attributes are matched by name in any order; numeric values are parsed as Single
                ' and then rounded to an Integer on assignment.
                For ai As Integer = 0 To edge.Attributes.Count - 1
                    Dim edg As XmlAttributeCollection = edge.Attributes
                    If edg(ai).Name = "weight" Then
                        weight1 = Single.Parse(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "oneway" Then
                        isOneWay = GlobalFunctions.strToBool(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "x" Then
                        x1 = Single.Parse(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "y" Then
                        ' Edge endpoints get the same per-floor Y offset as the nodes, so they can
                        ' be matched against the shifted node coordinates.
                        y1 = Single.Parse(edg.Item(ai).Value)
                        For Each currOffset As FloorOffset In Offsets
                            If currOffset.FloorNumber = currFloorNum Then
                                y1 += currOffset.offset
                                Exit For
                            End If
                        Next
                    End If
                    If edg(ai).Name = "endx" Then
                        x2 = Single.Parse(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "endy" Then
                        y2 = Single.Parse(edg.Item(ai).Value)
                        For Each currOffset As FloorOffset In Offsets
                            If currOffset.FloorNumber = currFloorNum Then
                                y2 += currOffset.offset
                                Exit For
                            End If
                        Next
                    End If
                    If edg(ai).Name = "Name" Then
                        streetName1 = edg.Item(ai).Value
                    End If
                    If edg(ai).Name = "isExtraArc" Then
                        isExtraArc1 = CBool(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "Passable" Then
                        isPassable1 = CBool(edg.Item(ai).Value)
                    End If
                    If edg(ai).Name = "Accessible" Then
                        isAccessible1 = CBool(edg.Item(ai).Value)
                    End If
                Next ai
                ' Extra arcs are skipped after parsing, like extra nodes, so they never reach the
                ' graph or the merged list.
                If isExtraArc1 Then
                    Continue For
                End If
                sn1 = New Node(x1, y1, 0)
                en1 = New Node(x2, y2, 0)
                Dim foundstart As Boolean = False
                Dim foundEnd As Boolean = False
                ' Endpoints are matched on X and Y only within this floor's graph; the loop does
                ' not stop early, so the last node at a position wins.
                For Each graphNode As Node In g.Nodes
                    If graphNode.X = sn1.X AndAlso graphNode.Y = sn1.Y Then
                        sn1 = graphNode
                        foundstart = True
                    End If
                    If graphNode.X = en1.X AndAlso graphNode.Y = en1.Y Then
                        en1 = graphNode
                        foundEnd = True
                    End If
                Next

                ' An arc is added only when both endpoints match existing nodes; otherwise the
                ' edge is dropped without notice.
                If foundstart = True Then
                    If foundEnd = True Then
                        If g.Nodes.Contains(sn1) AndAlso g.Nodes.Contains(en1) Then
                            ' A one-way edge adds a single arc; otherwise AddAndReturn2Arcs
                            ' creates both directions and each non-null arc is merged.
                            If isOneWay = True Then
                                Dim addedArc As Arc = g.AddArc(sn1, en1, weight1, streetName1, False, False, isPassable1, isAccessible1)

                                If Not IsNothing(addedArc) Then
                                    listOfAllFloorsArcs.Add(addedArc)
                                End If
                            Else

                                Dim addedarcs() As Arc = g.AddAndReturn2Arcs(sn1, en1, weight1, streetName1, False, isPassable1, isAccessible1)

                                If Not IsNothing(addedarcs) Then
                                    If Not IsNothing(addedarcs(0)) Then
                                        listOfAllFloorsArcs.Add(addedarcs(0))
                                    End If
                                    If Not IsNothing(addedarcs(1)) Then
                                        listOfAllFloorsArcs.Add(addedarcs(1))
                                    End If
                                End If

                            End If

                        End If

                    End If
                End If

            Next

            BuildingGraphWrapperList.Add(currGraphWrapper)
        Next


        ' The original floor elements are deleted in reverse order and replaced by the single
        ' combined floor built below.
        For I = allFoors.Count - 1 To 0 Step -1
            xBuildng.RemoveChild(allFoors(I))
        Next

        Dim xEleNewFirstFloorObj As XmlElement = xdoc.CreateElement("floor")
        xEleNewFirstFloorObj.SetAttribute("name", "AllFloorsCombined")
        ' The combined floor is numbered 0; each node keeps its real floor in its own floorNumber
        ' attribute.
        xEleNewFirstFloorObj.SetAttribute("floorNum", 0)
        Dim allNodesInAllFloors As XmlElement = xdoc.CreateElement("nodes")
        Dim nodeCounter As Integer = 0
        For Each mergedNode As Node In listOfAllFloorsNodes
            nodeCounter += 1
            Dim xNode As XmlElement = xdoc.CreateElement("node")
            xNode.SetAttribute("x", mergedNode.Position.X.ToString())
            xNode.SetAttribute("y", mergedNode.Position.Y.ToString())
            xNode.SetAttribute("z", mergedNode.Position.Z.ToString())
            xNode.SetAttribute("isWayPoint", mergedNode.isWayPoint.ToString())
            xNode.SetAttribute("isElevator", mergedNode.isElevator.ToString())
            xNode.SetAttribute("isStaircase", mergedNode.isStaircase.ToString())
            xNode.SetAttribute("floorNumber", mergedNode.FloorNumber.ToString())
            ' For elevators and staircases, repeated entries in the associated-node list are
            ' removed. Example: "a,b,a" becomes "a,b", because at the last "a" IndexOf and
            ' LastIndexOf differ, so that entry is dropped.
            If mergedNode.isElevator OrElse mergedNode.isStaircase Then
                Dim isStr As String = mergedNode.AssocFloorNodeString
                If isStr.Contains(",") Then
                    Dim DifArr1() As String = isStr.Split(",")
                    Dim DifArr As New List(Of String)
                    For partIndex As Integer = 0 To DifArr1.Length - 1
                        DifArr.Add(DifArr1(partIndex))
                    Next

                    For IHK As Integer = DifArr.Count - 1 To 0 Step -1
                        ' IndexOf matches substrings, so an entry that also appears inside a
                        ' longer entry is treated as repeated and removed.
                        Dim ind1 As Integer = isStr.IndexOf(DifArr(IHK))
                        Dim ind2 As Integer = isStr.LastIndexOf(DifArr(IHK))
                        If ind1 <> ind2 Then
                            DifArr.RemoveAt(IHK)
                            isStr = ""
                            For IHK2 As Integer = 0 To DifArr.Count - 1
                                isStr &= DifArr(IHK2)
                                If IHK2 < DifArr.Count - 1 Then
                                    isStr &= ","
                                End If
                            Next
                        End If
                    Next

                    ' The list is joined again after the loop so the result is also set when
                    ' nothing was removed.
                    isStr = ""
                    For IHK2 As Integer = 0 To DifArr.Count - 1
                        isStr &= DifArr(IHK2)
                        If IHK2 < DifArr.Count - 1 Then
                            isStr &= ","
                        End If
                    Next

                End If
                ' Doubled commas left by empty entries collapse to one before the value is
                ' written.
                xNode.SetAttribute("AssocFloorNode", isStr.Replace(",,", ","))
            End If

            xNode.SetAttribute("Passable", mergedNode.Passable.ToString())
            xNode.SetAttribute("roomNumber", mergedNode.roomNumber)
            xNode.SetAttribute("roomDescription", mergedNode.roomDescription)
            xNode.SetAttribute("isExtraNode", mergedNode.isExtraNode.ToString())
            xNode.SetAttribute("PoiCategoryName", mergedNode.PoiCategoryName)
            ' The Boolean flags are written in their "True"/"False" text form, as strToBool reads
            ' them on load.
            xNode.SetAttribute("IsKiosk", mergedNode.IsKiosk)
            xNode.SetAttribute("Accessible", mergedNode.isAccessible.ToString())
            xNode.SetAttribute("IsBuildingEntrance", mergedNode.IsBuildingEntrance)
            xNode.SetAttribute("ID", mergedNode.ID)

            ' Each department becomes a child element whose id is its index in the array, starting
            ' at 0.
            If Not IsNothing(mergedNode.Departments) AndAlso mergedNode.Departments.Length > 0 Then
                For I As Integer = 0 To mergedNode.Departments.Length - 1
                    Dim xDepartment As XmlElement = xdoc.CreateElement("Department")
                    xDepartment.SetAttribute("id", I)
                    xDepartment.SetAttribute("name", mergedNode.Departments(I))
                    xNode.AppendChild(xDepartment)
                Next
            End If


            allNodesInAllFloors.AppendChild(xNode)
        Next
        xEleNewFirstFloorObj.AppendChild(allNodesInAllFloors)


        Dim arcid2 As Integer = 0
        Dim allArcsInAllFloors As XmlElement = xdoc.CreateElement("edges")
        ' This count is of the collected floor arcs, including both directions of two-way edges,
        ' before reverse duplicates are skipped and before lift arcs are added.
        allArcsInAllFloors.SetAttribute("ArcsList_Count", listOfAllFloorsArcs.Count)
        Dim twowaylistarcs As New List(Of Arc)
        For I = 0 To listOfAllFloorsArcs.Count - 1
            Dim floorArc As Arc = listOfAllFloorsArcs(I)
            ' When a two-way arc is written, its opposite arc is recorded here and skipped later,
            ' so each two-way pair appears once with oneway False.
            If twowaylistarcs.Contains(floorArc) Then
                Continue For
            End If
            arcid2 += 1
            Dim xArc As XmlElement = xdoc.CreateElement("edge")
            xArc.SetAttribute("IsElevator", "False")
            xArc.SetAttribute("x", floorArc.StartNode.X.ToString())
            xArc.SetAttribute("y", floorArc.StartNode.Y.ToString())
            xArc.SetAttribute("endx", floorArc.EndNode.X.ToString())
            xArc.SetAttribute("endy", floorArc.EndNode.Y.ToString())

            Dim isTwowaytempb As Boolean = True
            If floorArc.isTwoWay Then
                isTwowaytempb = False
                If Not twowaylistarcs.Contains(floorArc.oppositeArc) Then
                    twowaylistarcs.Add(floorArc.oppositeArc)
                End If
            End If
            xArc.SetAttribute("Passable", floorArc.Passable.ToString())
            xArc.SetAttribute("Accessible", floorArc.isAccessible.ToString())

            xArc.SetAttribute("oneway", isTwowaytempb.ToString())
            xArc.SetAttribute("weight", floorArc.Weight.ToString())
            xArc.SetAttribute("Name", floorArc.StreetName)
            xArc.SetAttribute("isExtraArc", floorArc.isExtraArc.ToString())
            ' IDs are numbered from 1 across floor arcs and then lift arcs, in the order they are
            ' written.
            xArc.SetAttribute("ID", arcid2.ToString())
            allArcsInAllFloors.AppendChild(xArc)
        Next

        Dim allelevatorarcs As New List(Of Arc)
        For Each elevGroup As VerticalLiftEx In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
            For I = 0 To elevGroup.Elevators.Count - 1
                Dim elevator1 As Elevator = elevGroup.Elevators(I)
                ' Each lift node gets one arc to every floor node it is associated with.
                For Each ajk As Node In elevator1.AssocNodes
                    Dim elevanode As Node = elevator1.OwnersNode
                    Dim floornode As Node = ajk
                    Dim f1found As Boolean = False
                    Dim f2found As Boolean = False
                    Dim fval1 As Double = 0
                    Dim fval2 As Double = 0
                    ' Both ends are looked up in the merged node list by exact X and Y or, failing
                    ' that, by values rounded with CInt, so a fractional lift position still binds
                    ' to an integer node; fval1 and fval2 keep the Y values used for the direction
                    ' test.
                    For Each candidateNode As Node In listOfAllFloorsNodes
                        If candidateNode.X = elevanode.X AndAlso candidateNode.Y = elevanode.Y Then

                            fval1 = elevanode.Y
                            elevanode = candidateNode
                            f1found = True
                        ElseIf (CInt(candidateNode.X) = CInt(elevanode.X) AndAlso CInt(candidateNode.Y) = CInt(elevanode.Y)) Then

                            fval1 = elevanode.Y
                            elevanode = candidateNode
                            f1found = True
                        End If
                        If candidateNode.X = floornode.X AndAlso candidateNode.Y = floornode.Y Then

                            fval2 = floornode.Y
                            floornode = candidateNode
                            f2found = True
                        ElseIf (CInt(candidateNode.X) = CInt(floornode.X) AndAlso CInt(candidateNode.Y) = CInt(floornode.Y)) Then

                            fval2 = floornode.Y
                            floornode = candidateNode
                            f2found = True
                        End If
                        If f1found AndAlso f2found Then Exit For
                    Next

                    If f1found AndAlso f2found Then
                        ' Both directions are prepared; the group's direction decides which one is
                        ' kept, the weight comes from the group, and the arc is passable unless
                        ' the group is disabled.
                        Dim possible1 As Arc = New Arc(elevanode, floornode)
                        possible1.Weight = elevGroup.Weight
                        possible1.StreetName = ""
                        possible1.isTwoWay = True
                        possible1.isAccessible = True
                        possible1.Passable = Not elevGroup.IsDisabled
                        possible1.StreetName = elevGroup.Name

                        Dim possible2 As Arc = New Arc(floornode, elevanode)
                        possible2.Weight = elevGroup.Weight
                        possible2.StreetName = ""
                        possible2.isTwoWay = True
                        possible2.isAccessible = True
                        possible2.Passable = Not elevGroup.IsDisabled
                        possible2.StreetName = elevGroup.Name

                        Dim repeatPoss1 As Boolean = False
                        Dim repeatPoss2 As Boolean = False
                        For Each existingArc As Arc In allelevatorarcs
                            If existingArc.StartNode.Equals(possible1.StartNode) AndAlso _
                               existingArc.EndNode.Equals(possible1.EndNode) Then
                                repeatPoss1 = True
                            End If
                            If existingArc.StartNode.Equals(possible1.StartNode) AndAlso _
                               existingArc.EndNode.Equals(possible1.EndNode) Then
                                repeatPoss2 = True
                            End If
                            If repeatPoss1 AndAlso repeatPoss2 Then
                                Exit For
                            End If
                        Next
                        ' Up keeps only the arc from the endpoint with the larger offset Y to the
                        ' one with the smaller. Example: lift node Y 300, floor node Y 1300 gives
                        ' possible2, from 1300 to 300.
                        If elevGroup.Direction = VerticalLiftDirections.Up Then
                            possible1.isTwoWay = False
                            possible2.isTwoWay = False
                            If fval1 > fval2 Then
                                If repeatPoss1 = False AndAlso allelevatorarcs.Contains(possible1) = False Then
                                    possible1.LiftType = elevGroup.Type
                                    allelevatorarcs.Add(possible1)
                                End If
                            Else
                                If repeatPoss2 = False AndAlso allelevatorarcs.Contains(possible2) = False Then
                                    possible2.LiftType = elevGroup.Type
                                    allelevatorarcs.Add(possible2)
                                End If

                            End If
                        ElseIf elevGroup.Direction = VerticalLiftDirections.Down Then
                            possible1.isTwoWay = False
                            possible2.isTwoWay = False
                            If fval1 < fval2 Then
                                If repeatPoss1 = False AndAlso allelevatorarcs.Contains(possible1) = False Then
                                    possible1.LiftType = elevGroup.Type
                                    allelevatorarcs.Add(possible1)
                                End If
                            Else
                                If repeatPoss2 = False AndAlso allelevatorarcs.Contains(possible2) = False Then
                                    possible2.LiftType = elevGroup.Type
                                    allelevatorarcs.Add(possible2)
                                End If

                            End If
                        Else 'both ways
                            ' For lifts running both ways, only possible2 is stored, still marked
                            ' two-way, so it is written with oneway False and no reverse edge is
                            ' emitted.
                            If repeatPoss2 = False AndAlso allelevatorarcs.Contains(possible2) = False Then
                                possible2.LiftType = elevGroup.Type
                                allelevatorarcs.Add(possible2)
                            End If
                        End If
                    End If

                Next
            Next
        Next
        For I = 0 To allelevatorarcs.Count - 1
            Dim liftArc As Arc = allelevatorarcs(I)
            If twowaylistarcs.Contains(liftArc) Then
                Continue For
            End If
            arcid2 += 1

            Dim xArc As XmlElement = xdoc.CreateElement("edge")
            ' Lift edges are marked IsElevator True and carry the lift type from the group, which
            ' separates them from floor edges in the same list.
            xArc.SetAttribute("IsElevator", "True")
            xArc.SetAttribute("x", liftArc.StartNode.X.ToString())
            xArc.SetAttribute("y", liftArc.StartNode.Y.ToString())
            xArc.SetAttribute("endx", liftArc.EndNode.X.ToString())
            xArc.SetAttribute("endy", liftArc.EndNode.Y.ToString())
            xArc.SetAttribute("LiftTypeAsInt", liftArc.LiftType)
            Dim isTwowaytempb As Boolean = True
            If liftArc.isTwoWay Then
                isTwowaytempb = False
                If Not twowaylistarcs.Contains(liftArc.oppositeArc) Then
                    twowaylistarcs.Add(liftArc.oppositeArc)
                End If
            End If
            xArc.SetAttribute("Passable", liftArc.Passable.ToString())
            xArc.SetAttribute("Accessible", liftArc.isAccessible.ToString())

            xArc.SetAttribute("oneway", isTwowaytempb.ToString())
            xArc.SetAttribute("weight", liftArc.Weight.ToString())
            xArc.SetAttribute("Name", liftArc.StreetName)
            xArc.SetAttribute("isExtraArc", liftArc.isExtraArc.ToString())
            xArc.SetAttribute("ID", arcid2.ToString())
            allArcsInAllFloors.AppendChild(xArc)
        Next


        xEleNewFirstFloorObj.AppendChild(allArcsInAllFloors)
        ' The combined floor is placed before the VerticalLiftGroups element; when that element is
        ' missing, InsertBefore with Nothing appends the floor at the end of the building.
        xBuildng.InsertBefore(xEleNewFirstFloorObj, xVlGroups)

        ' The whole document is returned, including the VerticalLift positions that were offset
        ' when the lift groups were built in this call.
        Return xdoc.InnerXml
    End Function
#End Region
   
End Class
