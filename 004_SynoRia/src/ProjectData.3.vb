' Rebuilds a building's vertical-lift groups from a project XML document and ties each lift stop
' to a node control already on its floor canvas. The lift loader finds the building's toolbox item
' and replaces its ElevatorGroups. For each lift it reads the floor entries, shifts positions by
' the per-floor Y offsets, writes the shifted values back into the XML, and links every stop to an
' ellipse by exact or nearest coordinates. It then calls the lift-status pass, which sets the
' elevator, escalator and staircase flags on every floor's node controls. AddNode turns one node
' element into an EllipseControl and its Node data. Matching only sees controls already on the
' canvases, so nodes must be loaded before lifts.
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Xml

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Takes the offsets list as the only source of per-floor Y shifts, and changes the passed
    ''' XmlDocument in place as well as the toolbox items.
    ''' </summary>
    Private Sub LoadElevatorGroupsFromXmlDocument(xmlDoc As XmlDocument, buildingName As String, buildingId As String, Offsets As List(Of FloorOffset))
        Dim buildingTbi As BuildingToolBoxItem = Nothing

        ' Finds the toolbox item whose BuildingId matches; the first match wins and other child
        ' types are skipped.
        For Each bItem In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf bItem Is BuildingToolBoxItem Then
                If (TryCast(bItem, BuildingToolBoxItem)).BuildingId = buildingId Then
                    buildingTbi = TryCast(bItem, BuildingToolBoxItem)
                    Exit For
                End If
            End If
        Next

        'if not found, then why bother
        If IsNothing(buildingTbi) Then
            Exit Sub
        End If

        ' Cleared before the XML is checked, so a building with no VerticalLiftGroups element ends
        ' up with no groups at all.
        buildingTbi.ElevatorGroups.Clear()


        ' A building must match on both name and id; XPathLiteral quotes each value so apostrophes
        ' in names do not break the query.
        If Not IsNothing(xmlDoc.SelectSingleNode("//building[@name=" & XPathLiteral(buildingName) & "][@id=" & XPathLiteral(buildingId) & "]/VerticalLiftGroups")) Then

            For Each xNode As XmlNode In xmlDoc.SelectNodes("//building[@name=" & XPathLiteral(buildingName) & "][@id=" & XPathLiteral(buildingId) & "]/VerticalLiftGroups/VerticalLift")

                Dim vl As New VerticalLiftEx

                ' ID and Name are required; a missing attribute makes this line throw.
                vl.ID = xNode.Attributes("ID").Value
                vl.Name = xNode.Attributes("Name").Value


                Dim typeAsInt As String = GetXmlAttrValue(xNode.Attributes("TypeAsInt"))
                ' A missing or non-numeric TypeAsInt falls back to the Elevator type.
                vl.Type = CInt(If(IsNumeric(typeAsInt), typeAsInt, VerticalLiftTypes.Elevator))

                Dim DirectionAsInt As String = GetXmlAttrValue(xNode.Attributes("DirectionAsInt"))
                ' A missing or non-numeric direction falls back to the value 2.
                vl.Direction = CType(If(IsNumeric(DirectionAsInt), DirectionAsInt, 2), Global.SynoRia.VerticalLiftDirections)

                Dim disabled As String = GetXmlAttrValue(xNode.Attributes("IsDisabled"))
                ' Only a non-empty value is passed to strToBool; an absent attribute means the
                ' lift is enabled.
                vl.IsDisabled = Not String.IsNullOrEmpty(disabled) AndAlso strToBool(disabled)

                Dim weight As String = GetXmlAttrValue(xNode.Attributes("Weight"))
                ' A missing or non-numeric weight falls back to 3.
                vl.Weight = CInt(If(IsNumeric(weight), weight, 3))

                Dim myElevList As New List(Of Elevator)

                ' The path starts with // and re-filters by building and lift ID, so it searches
                ' the whole document rather than only under xNode. Lift IDs must therefore be
                ' unique within a building, or lifts would share floor entries.
                For Each FloorNodeNode As XmlNode In xNode.SelectNodes("//building[@name=" & XPathLiteral(buildingName) & "][@id=" & XPathLiteral(buildingId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & xNode.Attributes("ID").Value & "']/FloorNodes/FloorNode")
                    Dim e As New Elevator
                    e.OwnersFloorNumber = FloorNodeNode.Attributes("FloorNumber").Value

                    ' The Node child of this floor entry; if it is absent, elevNode is Nothing and
                    ' the next line throws.
                    Dim elevNode As XmlNode = FloorNodeNode.SelectSingleNode("//building[@name=" & XPathLiteral(buildingName) & "][@id=" & XPathLiteral(buildingId) & "]/VerticalLiftGroups/VerticalLift[@ID='" & xNode.Attributes("ID").Value & "']/FloorNodes/FloorNode[@FloorNumber='" & FloorNodeNode.Attributes("FloorNumber").Value & "']/Node")
                    Dim elevNodeOrgPosition As Point3D = Point3D.FromString(elevNode.Attributes("Position").Value)
                    ' Keeps an unshifted copy with the floor number as the third coordinate; the
                    ' ellipse matching below uses it because the canvas controls sit at unshifted
                    ' positions.
                    e.OwnersNode_NotOffset = New Node(CInt(elevNodeOrgPosition.X), CInt(elevNodeOrgPosition.Y), e.OwnersFloorNumber)

                    ' Uses the first offset entry for this floor; with no entry, Offset keeps its
                    ' default and Y is not shifted.
                    For Each fNode As FloorOffset In Offsets
                        If fNode.FloorNumber = e.OwnersFloorNumber Then
                            e.Offset = fNode.offset
                            elevNodeOrgPosition.Y += fNode.offset
                            Exit For
                        End If
                    Next

                    ' The shifted node keeps the Z value from the XML. Example: a Position with Y
                    ' 300 on a floor with offset 50 gives an OwnersNode with Y 350.
                    e.OwnersNode = New Node(CInt(elevNodeOrgPosition.X), CInt(elevNodeOrgPosition.Y), CInt(elevNodeOrgPosition.Z))
                    ' Writes the shifted position back into the document, so it holds offset
                    ' coordinates once this method has run.
                    elevNode.Attributes("Position").Value = e.OwnersNode.ToString

                    ' The attribute holds comma-separated entries of the form {x;y;floor}; empty
                    ' pieces, such as the one after a trailing comma, are skipped.
                    For Each CurLinksString As String In elevNode.Attributes("AssocFloorNodeString").Value.Split(","c)
                        If Not String.IsNullOrEmpty(CurLinksString) Then
                            Dim linkAttributes() As String = CurLinksString.Replace("{", "").Replace("}", "").Split(";"c)
                            ' Each entry needs at least three fields; a shorter entry or a
                            ' non-numeric floor makes CInt or the index throw.
                            e.AssocFloorNumbers.Add(CInt(linkAttributes(2)))

                            'there's an issue where the offset between the two floors wasn't properly calculated
                            For Each fNode As FloorOffset In Offsets
                                ' The linked floor's own offset is applied to the linked Y, not
                                ' the offset of the owning floor.
                                If fNode.FloorNumber = CDbl(linkAttributes(2)) Then
                                    ' Example: {10;20;3} with an offset of 50 for floor 3 becomes
                                    ' x 10, y 70, floor 3.
                                    linkAttributes(1) = CInt(linkAttributes(1)) + fNode.offset
                                    Exit For
                                End If
                            Next

                            e.AssocNodes.Add(New Node(CInt(linkAttributes(0)), CInt(linkAttributes(1)), CInt(linkAttributes(2))))
                            ' The floor is set explicitly as well as being passed as the third
                            ' constructor argument.
                            e.AssocNodes(e.AssocNodes.Count - 1).FloorNumber = CInt(linkAttributes(2))
                        End If
                    Next

                    ' The shifted links are rebuilt from Node.ToString and joined with commas with
                    ' no trailing comma, then written back over the original attribute.
                    Dim newAssocLinksString As String = ""

                    For n As Integer = 0 To e.AssocNodes.Count - 1
                        newAssocLinksString &= e.AssocNodes(n).ToString
                        ' Z is zeroed only after the node has been serialized, so the written
                        ' string keeps the floor value while the in-memory node has Z 0.
                        e.AssocNodes(n).Position.Z = 0
                        If n < e.AssocNodes.Count - 1 Then
                            newAssocLinksString &= ","
                        End If
                    Next
                    elevNode.Attributes("AssocFloorNodeString").Value = newAssocLinksString

                    ' Each stop points back to its lift and is kept in myElevList for the pairing
                    ' and matching passes below.
                    e.Parent = vl
                    vl.Elevators.Add(e)
                    myElevList.Add(e)
                Next

                'init assocElevators
                For Each el In myElevList
                    ' Links every stop to every other stop of the same lift but not to itself;
                    ' three stops give each stop two links.
                    For Each l In myElevList
                        If el IsNot l Then
                            el.AssocElevators.Add(l)
                        End If
                    Next
                Next

                ' set true empty floor toolBoxItem
                Dim trueFtbiList As New List(Of Elevator)

                'first pass will have the diameter attribute.  if the coords are dead on there will be no pass 2
                For Each ev As Elevator In myElevList
                    ' Looks up the floor canvas for this stop by searching the toolbox again by
                    ' building id and then by floor number.
                    For Each theBuildingTbi In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                        If TypeOf theBuildingTbi Is BuildingToolBoxItem Then
                            If (TryCast(theBuildingTbi, BuildingToolBoxItem)).BuildingId = buildingId Then
                                For Each FloorTbi In (TryCast(theBuildingTbi, BuildingToolBoxItem)).FloorsStackPanel.Children
                                    If TypeOf FloorTbi Is FloorToolBoxItem Then
                                        ' Only the first floor item with this number is searched;
                                        ' the Exit For at the end of this block stops the floor
                                        ' loop either way.
                                        If (TryCast(FloorTbi, FloorToolBoxItem)).FloorNumber = ev.OwnersFloorNumber Then
                                            Dim nodeCanvas As CanvasEx = (TryCast(FloorTbi, FloorToolBoxItem)).MyGraphPanel.NodesPanel

                                            Dim foundTrueEllipse As Boolean = False
                                            ' The loop casts every canvas child to EllipseControl,
                                            ' so the nodes panel is expected to hold only those.
                                            For Each ellpctrl As EllipseControl In nodeCanvas.Children
                                                ' An exact match compares unshifted coordinates
                                                ' after CInt rounding on both sides.
                                                If CInt(ev.OwnersNode_NotOffset.X) = CInt(ellpctrl.Point.X) Then
                                                    If CInt(ev.OwnersNode_NotOffset.Y) = CInt(ellpctrl.Point.Y) Then
                                                        ev.TrueEllipseControl = ellpctrl
                                                        ev.EllipseControlTrueId = ellpctrl.ID
                                                        foundTrueEllipse = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next

                                            ' An exact match ends the search without marking the
                                            ' building unsaved.
                                            If foundTrueEllipse Then
                                                Exit For
                                            End If

                                            Dim possibleMatches As New List(Of Object())

                                            For Each ellpctrl As EllipseControl In nodeCanvas.Children
                                                Dim dx As Integer = Math.Abs(CInt(ev.OwnersNode_NotOffset.X) - CInt(ellpctrl.Point.X))
                                                Dim dy As Integer = Math.Abs(CInt(ev.OwnersNode_NotOffset.Y) - CInt(ellpctrl.Point.Y))

                                                ' Candidates must lie strictly within 100 units on
                                                ' both axes.
                                                If dx < 100 AndAlso dy < 100 Then
                                                    possibleMatches.Add({dx, ellpctrl})
                                                End If
                                            Next

                                            If possibleMatches.Count = 1 Then
                                                ev.TrueEllipseControl = possibleMatches(0)(1)
                                                ev.EllipseControlTrueId = possibleMatches(0)(1).ID
                                                foundTrueEllipse = True
                                            ElseIf possibleMatches.Count > 0 Then
                                                ' With several candidates, only dx decides and ties
                                                ' keep the earlier one. Example: from (200,300),
                                                ' controls at (250,310) and (180,390) give dx 50 and
                                                ' 20, so the second wins despite its larger dy.
                                                Dim dx As Integer = Integer.MaxValue
                                                Dim bestMatch As Object = Nothing
                                                For Each cm In possibleMatches
                                                    If cm(0) < dx Then
                                                        dx = CInt(cm(0))
                                                        bestMatch = cm(1)
                                                    End If
                                                Next

                                                If Not IsNothing(bestMatch) Then
                                                    ev.TrueEllipseControl = bestMatch
                                                    ev.EllipseControlTrueId = bestMatch.ID
                                                    foundTrueEllipse = True
                                                End If
                                            End If

                                            ' A nearby but inexact match marks the building
                                            ' unsaved, since the stored lift position differs from
                                            ' the control it was tied to.
                                            If foundTrueEllipse Then
                                                TryCast(theBuildingTbi, BuildingToolBoxItem).IsBuildingSaved = False
                                            End If

                                            Exit For
                                        End If

                                    End If
                                Next
                                ' Stops after the matching building; its floors are searched only
                                ' once for this stop.
                                Exit For
                            End If

                        End If
                    Next

                    If IsNothing(ev.TrueEllipseControl) Then
                        Continue For
                    End If
                Next

                ' The lift is added even when some of its stops found no control; those stops keep
                ' a Nothing TrueEllipseControl.
                buildingTbi.ElevatorGroups.Add(vl)
            Next
        End If
        ' Runs whenever the building was found, even with no lift groups, and refreshes the flags
        ' for every building in the toolbox, not just this one.
        UpdateNodeLiftTypeStatus()

    End Sub

    ''' <summary>
    ''' Produces an XPath string literal for any text. Nothing becomes ''. Text without an
    ''' apostrophe is wrapped in single quotes, and text with one but no double quote in double
    ''' quotes. Text with both is split at each apostrophe: a'b"c becomes concat('a',"'",'b"c').
    ''' </summary>
    Private Shared Function XPathLiteral(value As String) As String
        If value Is Nothing Then value = ""
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' called when loading (this) project from a .wfp file
    ''' </summary>
    Private Sub UpdateNodeLiftTypeStatus()
        'show which nodes are lifts, escs, stairs
        For Each oBtbi In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            ' Non-building children of the stack panel are ignored, as are non-floor children
            ' below.
            If TypeOf oBtbi Is BuildingToolBoxItem Then
                Dim Btbi As BuildingToolBoxItem = TryCast(oBtbi, BuildingToolBoxItem)

                For Each oFtbi In Btbi.FloorsStackPanel.Children
                    If TypeOf oFtbi Is FloorToolBoxItem Then
                        Dim Ftbi As FloorToolBoxItem = TryCast(oFtbi, FloorToolBoxItem)
                        ' Collects the indices of controls on this floor that some lift stop
                        ' claims, so the reset loop below leaves them alone.
                        Dim lst As New List(Of Integer)

                        For Each group In Btbi.ElevatorGroups
                            For Each ev As Elevator In group.Elevators
                                If Not IsNothing(ev.TrueEllipseControl) Then
                                    ' IndexOf matches by reference, so a stop only affects the
                                    ' floor whose nodes panel actually holds its control; on every
                                    ' other floor it returns -1.
                                    Dim pnodeIdx As Integer = Ftbi.MyGraphPanel.NodesPanel.Children.IndexOf(ev.TrueEllipseControl)

                                    If pnodeIdx >= 0 Then
                                        lst.Add(pnodeIdx)
                                        Dim Ectrl As EllipseControl = Ftbi.MyGraphPanel.NodesPanel.Children(pnodeIdx)

                                        ' A group type other than these three leaves the control's
                                        ' flags unchanged, but its index is still recorded, so the
                                        ' reset below skips it too.
                                        If group.Type = VerticalLiftTypes.Elevator Then
                                            Ectrl.IsElevator = True
                                            Ectrl.IsEscalator = False
                                            Ectrl.IsStaircase = False
                                        ElseIf group.Type = VerticalLiftTypes.Escalator Then
                                            Ectrl.IsElevator = False
                                            Ectrl.IsEscalator = True
                                            Ectrl.IsStaircase = False
                                        ElseIf group.Type = VerticalLiftTypes.Stairs Then
                                            Ectrl.IsElevator = False
                                            Ectrl.IsEscalator = False
                                            Ectrl.IsStaircase = True
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        ' Any control not claimed by a lift stop on this floor has all three flags
                        ' cleared. A stale flag read from the XML by AddNode is overwritten here.
                        For n = 0 To Ftbi.MyGraphPanel.NodesPanel.Children.Count - 1
                            If Not lst.Contains(n) Then
                                Dim Ectrl As EllipseControl = Ftbi.MyGraphPanel.NodesPanel.Children(n)
                                Ectrl.IsElevator = False
                                Ectrl.IsEscalator = False
                                Ectrl.IsStaircase = False
                            End If
                        Next

                    End If
                Next

            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds one floor node from a node element: attributes first, then Department and Group
    ''' children, then the canvas control and its Node.
    ''' </summary>
    Private Sub AddNode(ByRef ftbi As FloorToolBoxItem, xNode As XmlNode)
        Dim x As Single = 0.0F, y As Single = 0.0F
        Dim iswaypoint As Boolean = False
        Dim roomNumber As String = "", roomdesc As String = ""
        Dim iselevator As Boolean = False, isstaircase As Boolean = False
        Dim assocfloornodestring As String = ""
        Dim isExtraNode As Boolean = False
        Dim isPassable As Boolean = True
        Dim poiCategoryName As String = ""
        Dim isKiosk As Boolean = False
        Dim Accessible As Boolean = True
        Dim IsBuildingEntrance As Boolean = False

        ' Each attribute overrides only its own default above, so absent attributes keep them.
        ' Passable and Accessible default to True, and the rest to False or empty.
        For xmlNodeAttribCounter As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                ' Commas are turned into dots before an invariant-culture parse, so "12,5" and
                ' "12.5" both give 12.5.
                If .Item(xmlNodeAttribCounter).Name = "x" Then x = Single.Parse(.Item(xmlNodeAttribCounter).Value.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                If .Item(xmlNodeAttribCounter).Name = "y" Then y = Single.Parse(.Item(xmlNodeAttribCounter).Value.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
                ' Boolean.Parse accepts only true or false text, while the flags below rely on
                ' Visual Basic string-to-Boolean conversion, which also accepts numbers.
                If .Item(xmlNodeAttribCounter).Name = "isWayPoint" Then iswaypoint = Boolean.Parse(.Item(xmlNodeAttribCounter).Value)
                If .Item(xmlNodeAttribCounter).Name = "roomNumber" Then roomNumber = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "roomDescription" Then
                    roomdesc = .Item(xmlNodeAttribCounter).Value
                    ' The room description is stored base64-encoded and decoded here.
                    roomdesc = base64_decode(roomdesc)
                End If
                If .Item(xmlNodeAttribCounter).Name = "isElevator" Then iselevator = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "isStaircase" Then isstaircase = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "AssocFloorNode" Then assocfloornodestring = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "isExtraNode" Then isExtraNode = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "Passable" Then isPassable = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "PoiCategoryName" Then poiCategoryName = .Item(xmlNodeAttribCounter).Value
                ' The only attribute name compared case-insensitively.
                If .Item(xmlNodeAttribCounter).Name.ToLower = "iskiosk" Then isKiosk = CBool(.Item(xmlNodeAttribCounter).Value)
                If .Item(xmlNodeAttribCounter).Name = "Accessible" Then Accessible = .Item(xmlNodeAttribCounter).Value
                If .Item(xmlNodeAttribCounter).Name = "IsBuildingEntrance" Then IsBuildingEntrance = .Item(xmlNodeAttribCounter).Value
            End With
        Next

        Dim deps As New List(Of DepartmentGroup)
        Dim groups As New List(Of DepartmentGroup)

        For i As Integer = 0 To xNode.ChildNodes.Count - 1
            If xNode.ChildNodes(i).Name = "Department" Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then
                    Dim dName As String = xNode.ChildNodes(i).Attributes("name").Value

                    ' An existing department with the same name is reused, so nodes share one
                    ' DepartmentGroup object; the Where lookup takes the first by name.
                    If Not DepartmentsListContains(dName) Then
                        Dim dpt As New DepartmentGroup(dName)

                        If Not IsNothing(xNode.ChildNodes(i).Attributes("description")) Then
                            dpt.Description = xNode.ChildNodes(i).Attributes("description").Value
                            dpt.Description = base64_decode(dpt.Description)
                        End If


                        ' A new department is attached only to this node's list; unlike groups
                        ' below, it is not added to DepartmentsList here.
                        deps.Add(dpt)
                    Else
                        deps.Add(DepartmentsList.Where(Function(dg As DepartmentGroup) dg.Name = dName)(0))
                    End If

                End If
            ElseIf xNode.ChildNodes(i).Name = "Group" Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then
                    Dim groupName As String = xNode.ChildNodes(i).Attributes("name").Value

                    If Not GroupsListContains(groupName) Then
                        Dim grp As New DepartmentGroup(groupName)

                        If Not IsNothing(xNode.ChildNodes(i).Attributes("description")) Then
                            grp.Description = xNode.ChildNodes(i).Attributes("description").Value
                            grp.Description = base64_decode(grp.Description)
                        End If

                        ' A new group is added to the shared GroupsList, so later nodes naming it
                        ' reuse this object.
                        GroupsList.Add(grp)
                        groups.Add(grp)
                    Else
                        groups.Add(GroupsList.Where(Function(dg As DepartmentGroup) dg.Name = groupName)(0))
                    End If

                End If
            End If
        Next

        ' Extra nodes create no control or Node; everything parsed above is discarded.
        If isExtraNode = False Then
            ' Any exception ends the setup silently. A control already added to the canvas may
            ' then be left with only some of its properties set.
            Try
                ' The control is created black at the parsed x, y with Z 0.
                Dim myEllipseControl As EllipseControl = ftbi.MyGraphPanel.AddNodeControl(ftbi.MyGraphPanel.NodesPanel, New Node(x, y, 0.0R), Colors.Black, False, False, True)
                myEllipseControl.IsWayPoint = iswaypoint
                myEllipseControl.DisplayName = roomNumber
                myEllipseControl.Description = roomdesc
                myEllipseControl.IsElevator = iselevator
                myEllipseControl.IsStaircase = isstaircase
                ' Escalators are not stored on nodes; UpdateNodeLiftTypeStatus sets this flag from
                ' the lift groups after loading.
                myEllipseControl.IsEscalator = False
                myEllipseControl.IsPassable = isPassable
                myEllipseControl.PoiCategoryName = poiCategoryName

                For Each dp As DepartmentGroup In deps
                    myEllipseControl.Departments.Add(dp)
                Next

                For Each gp As DepartmentGroup In groups
                    myEllipseControl.Groups.Add(gp)
                Next

                myEllipseControl.IsKiosk = isKiosk
                myEllipseControl.IsBuildingEntrance = IsBuildingEntrance
                myEllipseControl.IsAccessible = Accessible
                myEllipseControl.FloorNumber = ftbi.FloorNumber.Value

                Dim _node As Node = myEllipseControl.Node

                ' The Node's copies of the attributes are set only when the control exposes one;
                ' departments and groups are stored there as name arrays.
                If Not IsNothing(_node) Then
                    _node.isWayPoint = iswaypoint
                    _node.roomNumber = roomNumber
                    _node.roomDescription = roomdesc
                    _node.isElevator = iselevator
                    _node.isStaircase = isstaircase
                    _node.Passable = isPassable
                    _node.PoiCategoryName = poiCategoryName
                    _node.Departments = DepartmentGroupListToStringArray(deps)
                    _node.Groups = DepartmentGroupListToStringArray(groups)
                    _node.IsKiosk = isKiosk
                    _node.isAccessible = Accessible
                    ' An empty AssocFloorNode value leaves the Node's existing string unchanged.
                    If assocfloornodestring.Length > 0 Then _node.AssocFloorNodeString = assocfloornodestring
                End If

            Catch ex As Exception

            End Try
        End If

    End Sub

End Class
