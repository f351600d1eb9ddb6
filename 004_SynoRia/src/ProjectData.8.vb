' Turns an XML merged-floors document into temporary buildings and merged floors inside the given
' toolbox, and draws each floor's nodes and arcs on that floor's graph panel.
' LoadMergedFloorsProject walks buildings, then floors, then each floor's "nodes" and "edges"
' elements in document order, handing every child to AddNode or AddArc with the same floor item.
' AddArc finds its endpoints by matching coordinates against controls already on the panel, so a
' floor's nodes must come before its edges in the XML. The class also exposes PropertyChanged and
' holds lists of deleted buildings, floors and the deleted campus.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Media
Imports System.Xml

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Builds the whole toolbox in one pass and then raises MergedFloorsProjectLoaded. Any
    ''' exception from parsing or a missing required attribute ends the load part-way, and the event
    ''' is not raised.
    ''' </summary>
    Public Sub LoadMergedFloorsProject(ByVal MergedFloorsBuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox, ByVal MergedFloorsDataStr As String, ByVal FloorOffsets As List(Of FloorOffset))
        MergedFloorsBuildingsAndFloorsToolBox.IsForElevatorEditor = True
        Dim doc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the text are not fetched
        ' while loading.
        doc.XmlResolver = Nothing

        doc.LoadXml(MergedFloorsDataStr)

        ' The root element's name is never checked; only its children named "buildings" are read,
        ' and any other child is ignored.
        Dim x As XmlElement = doc.DocumentElement 'Wayfinding

        For Each xNode As XmlNode In x.ChildNodes
            If xNode.Name = "buildings" Then
                For Each xSubNode As XmlNode In xNode.ChildNodes
                    If xSubNode.Name = "building" Then
                        Dim bldg As BuildingToolBoxItem = MergedFloorsBuildingsAndFloorsToolBox.AddBuilding(False)
                        bldg.IsFakeOrTempBuilding = True
                        ' Each building element needs a "name" attribute; if it is missing,
                        ' Attributes returns Nothing and the load stops with an exception.
                        bldg.BuildingName = xSubNode.Attributes("name").Value

                        For Each xSubNode2 As XmlNode In xSubNode.ChildNodes
                            If xSubNode2.Name = "floor" Then

                                Dim mftbi As MergedFloorsToolBoxItem = bldg.AddMergedFloor
                                ' Every floor's panel gets the same list instance, so a change to
                                ' FloorOffsets made through one floor is seen by all of them.
                                mftbi.MyGraphPanel.FloorOffsets = FloorOffsets
                                mftbi.FloorName = xSubNode2.Attributes("name").Value
                                ' The "floorNum" attribute must exist and convert to a number, or
                                ' the whole load fails.
                                mftbi.FloorNumber = CInt(xSubNode2.Attributes("floorNum").Value)

                                For Each xSubNode3 As XmlNode In xSubNode2.ChildNodes
                                    ' A "map" element is recognised but deliberately does nothing,
                                    ' so it cannot fall into the other branches.
                                    If xSubNode3.Name = "map" Then
                                    ElseIf xSubNode3.Name = "nodes" Then 'loopthru
                                        For i As Integer = 0 To xSubNode3.ChildNodes.Count - 1
                                            ' Called before each node or edge is added, so a large
                                            ' floor does not hold the loop without a break.
                                            GlobalFunctions.DoEvents()
                                            ' Nodes must exist before the edges of the same floor
                                            ' are read. If "edges" comes before "nodes", no
                                            ' endpoints are found and every arc is dropped
                                            ' silently.
                                            AddNode(mftbi, xSubNode3.ChildNodes(i))
                                        Next
                                    ElseIf xSubNode3.Name = "edges" Then
                                        For i As Integer = 0 To xSubNode3.ChildNodes.Count - 1
                                            GlobalFunctions.DoEvents()
                                            AddArc(mftbi, xSubNode3.ChildNodes(i))
                                        Next
                                    End If

                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Only the first building in the stack panel is marked for selection. With no buildings,
        ' nothing is marked.
        If MergedFloorsBuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Count > 0 Then
            CType(MergedFloorsBuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0), BuildingToolBoxItem).DoSelectAfterLoad = True
        End If

        RaiseEvent MergedFloorsProjectLoaded()

    End Sub
    ''' <summary>
    ''' Reads the node's attributes into locals with defaults, collects Department and Group names,
    ''' and adds a control unless the node is marked extra. Attributes not present keep their
    ''' defaults: Passable and Accessible become True, FloorNumber stays Nothing, and the others
    ''' become False or empty.
    ''' </summary>
    Private Sub AddNode(ByRef mftbi As MergedFloorsToolBoxItem, ByVal xNode As XmlNode)
        Dim x As Single = 0
        Dim y As Single = 0
        Dim isWayPoint As Boolean = False
        Dim roomNumber As String = ""
        Dim roomDescription As String = ""
        Dim isElev As Boolean = False
        Dim isStairs As Boolean = False
        Dim AssocFloorNode As String = ""
        Dim isExtraNode As Boolean = False
        Dim iPassable As Boolean = True
        Dim PoiCategoryName As String = ""
        Dim isKiosk As Boolean = False
        Dim isAccessible As Boolean = True
        Dim FloorNumber As Integer?
        Dim NodeID As String = ""

        ' Attribute names are matched case-sensitively, except the kiosk flag, which is compared
        ' in lower case. Unknown attributes are ignored.
        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "x" Then
                    ' A comma is turned into a dot before invariant parsing, so "12,5" reads as
                    ' 12.5. A value with a thousands separator such as "1,234.5" becomes "1.234.5"
                    ' and throws.
                    x = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "y" Then
                    y = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "isWayPoint" Then
                    ' Boolean.Parse accepts only "True" or "False" (any case). The flags read with
                    ' CBool also accept numbers, such as "0" for False and "1" for True.
                    isWayPoint = Boolean.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "roomNumber" Then
                    roomNumber = .Item(i).Value
                End If
                If .Item(i).Name = "roomDescription" Then
                    roomDescription = .Item(i).Value
                End If
                If .Item(i).Name = "floorNumber" Then
                    ' A missing "floorNumber" leaves the nullable value empty, and it is passed on
                    ' as Nothing to the control and the node.
                    FloorNumber = Integer.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "isElevator" Then
                    isElev = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "isStaircase" Then
                    isStairs = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "AssocFloorNode" Then
                    AssocFloorNode = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraNode" Then
                    isExtraNode = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Passable" Then
                    iPassable = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "PoiCategoryName" Then
                    PoiCategoryName = .Item(i).Value
                End If
                If .Item(i).Name.ToLower = "iskiosk" Then
                    isKiosk = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "ID" Then
                    NodeID = .Item(i).Value
                End If

            End With
        Next


        Dim lDepartments As New List(Of String)
        Dim lGroups As New List(Of String)

        For i As Integer = 0 To xNode.ChildNodes.Count - 1

            If xNode.ChildNodes(i).Name = "Department" Then
                ' Department or Group children without a "name" attribute are skipped rather than
                ' added as empty entries.
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then lDepartments.Add(xNode.ChildNodes(i).Attributes("name").Value)
            ElseIf xNode.ChildNodes(i).Name = "Group" Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes("name")) Then lGroups.Add(xNode.ChildNodes(i).Attributes("name").Value)
            End If
        Next

        ' Extra nodes are parsed but never drawn, so arcs that end on their coordinates find no
        ' control.
        If isExtraNode = False Then
            ' Any exception while creating the control or copying properties is swallowed. A
            ' control may already be on the panel with only some of its properties set.
            Try
                ' The node is placed with a third coordinate of 0. The file's ID is passed to the
                ' panel and also stored as TrueID.
                Dim ec As EllipseControl = mftbi.MyGraphPanel.AddNodeControl(mftbi.MyGraphPanel.NodesPanel, New Node(x, y, 0), FloorNumber, NodeID)
                ec.TrueID = NodeID
                Dim n As Node = ec.Node
                ' If the control has no Node, it stays on the panel without the parsed attributes.
                If Not IsNothing(n) Then
                    n.isWayPoint = isWayPoint
                    n.roomNumber = roomNumber
                    n.roomDescription = roomDescription
                    n.FloorNumber = FloorNumber
                    n.isElevator = isElev
                    n.isStaircase = isStairs
                    n.Passable = iPassable
                    n.PoiCategoryName = PoiCategoryName

                    n.Departments = lDepartments.ToArray
                    n.Groups = lGroups.ToArray
                    n.IsKiosk = isKiosk
                    n.isAccessible = isAccessible


                    ' An empty association leaves AssocFloorNodeString unchanged instead of
                    ' overwriting it with "".
                    If AssocFloorNode.Length > 0 Then
                        n.AssocFloorNodeString = AssocFloorNode
                    End If

                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reads the edge's attributes and connects the two existing node controls found at its start
    ''' and end coordinates. Missing attributes make the arc one-way, passable and not accessible,
    ''' which differs from the node default where Accessible is True.
    ''' </summary>
    Private Sub AddArc(ByRef mftbi As MergedFloorsToolBoxItem, ByVal xNode As XmlNode)
        Dim x As Single = 0
        Dim y As Single = 0
        Dim endx As Single = 0
        Dim endy As Single = 0
        Dim isOneWay As Boolean = True
        Dim weight As Single = 0
        Dim displayName As String = ""
        Dim isExtraArc As Boolean = False
        Dim Passable As Boolean = True
        Dim Accessible As Boolean = False
        Dim isElevator As Boolean = False
        Dim LiftType As VerticalLiftTypes = VerticalLiftTypes.None

        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    ' The weight is parsed with the current culture and no comma replacement,
                    ' unlike the coordinates.
                    weight = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    isOneWay = GlobalFunctions.strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    x = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "y" Then
                    y = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endx" Then
                    endx = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endy" Then
                    endy = Single.Parse(.Item(i).Value.Replace(",", "."), CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "Name" Then 'displayName
                    displayName = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then ' isExtraArc
                    isExtraArc = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Passable" Then
                    Passable = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Accessible" Then
                    Accessible = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "IsElevator" Then
                    ' Reads the same attribute by name rather than by index.
                    ' GlobalFunctions.strToBool converts the text, as it does for "oneway".
                    isElevator = GlobalFunctions.strToBool(.Item("IsElevator").Value)
                End If
                If .Item(i).Name = "LiftTypeAsInt" Then
                    Dim liftTypeString As String = .Item(i).Value
                    ' Non-numeric text gives None. A number is cast straight to the enum, so a
                    ' value with no named member is kept as that number.
                    LiftType = If(IsNumeric(liftTypeString), CType(CInt(liftTypeString), VerticalLiftTypes), VerticalLiftTypes.None)
                End If
            End With
        Next

        ' Extra arcs are skipped entirely.
        If isExtraArc = False Then
            Dim n1 As New Node(x, y, 0)
            Dim n2 As New Node(endx, endy, 0)

            Dim c1 As EllipseControl = Nothing
            Dim c2 As EllipseControl = Nothing

            ' Every child of NodesPanel is cast to EllipseControl, so any other child type throws
            ' here. Coordinates must match exactly as Singles. If several controls share a point,
            ' the last one scanned wins.
            For Each c As EllipseControl In mftbi.MyGraphPanel.NodesPanel.Children
                If c.Point.X = x AndAlso c.Point.Y = y Then
                    c1 = c
                End If
                If c.Point.X = endx AndAlso c.Point.Y = endy Then
                    c2 = c
                End If
            Next
            ' An arc whose start or end point matches no control is dropped without notice.
            If Not IsNothing(c1) And Not IsNothing(c2) Then
                Dim pcoll As New PointCollection
                pcoll.Add(c1.Point)
                pcoll.Add(c2.Point)

                If isOneWay = True Then
                    ' The fourth argument is False here and True in the two-way branch; that is
                    ' the only difference between the two calls.
                    Dim oneWayArrow As ArcControl = mftbi.MyGraphPanel.AddArcControl(pcoll, Colors.Black, Colors.Black, False, c1, c2, True)
                    If Not IsNothing(oneWayArrow) Then
                        oneWayArrow.IsElevator = isElevator
                        oneWayArrow.LiftType = LiftType

                        ' The lift type is copied onto each inner Arc as well as the control, so
                        ' both carry the same value.
                        For Each arcItem As Arc In oneWayArrow.Arcs
                            arcItem.LiftType = LiftType
                        Next

                        oneWayArrow.IsPassable = Passable
                        ' Both the current and the stored passable values start from the file's
                        ' value.
                        oneWayArrow.IsPassable_TrueValue = Passable
                        oneWayArrow.IsAccessible = Accessible
                        ' Without a lift type, the file's weight is ignored and the weight set by
                        ' AddArcControl is doubled, so 10 becomes 20. With a lift type, the file's
                        ' weight is used, rounded by CInt, so "12.6" gives 13.
                        If LiftType = VerticalLiftTypes.None Then
                            oneWayArrow.Weight *= 2
                        Else
                            oneWayArrow.Weight = CInt(weight)
                        End If

                        oneWayArrow.DisplayName = displayName
                    End If
                Else
                    ' Mirrors the one-way branch exactly, except that the arc is created as
                    ' two-way.
                    Dim twodirectinalArrow As ArcControl = mftbi.MyGraphPanel.AddArcControl(pcoll, Colors.Black, Colors.Black, True, c1, c2, True)
                    If Not IsNothing(twodirectinalArrow) Then
                        twodirectinalArrow.IsElevator = isElevator
                        twodirectinalArrow.LiftType = LiftType

                        For Each arcItem As Arc In twodirectinalArrow.Arcs
                            arcItem.LiftType = LiftType
                        Next

                        twodirectinalArrow.IsPassable = Passable
                        twodirectinalArrow.IsPassable_TrueValue = Passable
                        twodirectinalArrow.IsAccessible = Accessible
                        If LiftType = VerticalLiftTypes.None Then
                            twodirectinalArrow.Weight *= 2
                        Else
                            twodirectinalArrow.Weight = CInt(weight)
                        End If

                        twodirectinalArrow.DisplayName = displayName
                    End If
                End If
            End If
        End If

    End Sub


#Region " Stuff for DeletedBuilding and Floor items. "

#Region " Implements INotifyPropertyChanged "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the PropertyChanged event.
    ''' </summary>
    ''' <param name="propertyName">A string containing the property name.</param>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        ' The sender is always this ProjectData instance. Callers pass the property name as a
        ' plain string.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

    ''' <summary>
    ''' This list has no initializer and stays Nothing until a caller assigns one. The setter raises
    ''' no PropertyChanged.
    ''' </summary>
    Private _DeletedBuildings As List(Of BuildingToolBoxItem)
    Public Property DeletedBuildings() As List(Of BuildingToolBoxItem)
        Get
            Return _DeletedBuildings
        End Get
        Set(ByVal value As List(Of BuildingToolBoxItem))
            _DeletedBuildings = value
        End Set
    End Property

    ''' <summary>
    ''' Like DeletedBuildings, this list starts as Nothing, and assigning it does not notify
    ''' listeners.
    ''' </summary>
    Private _DeletedFloors As List(Of FloorToolBoxItem)
    Public Property DeletedFloors() As List(Of FloorToolBoxItem)
        Get
            Return _DeletedFloors
        End Get
        Set(ByVal value As List(Of FloorToolBoxItem))
            _DeletedFloors = value
        End Set
    End Property


    ''' <summary>
    ''' Holds a single campus item rather than a list. It is Nothing until set, and setting it
    ''' raises no PropertyChanged.
    ''' </summary>
    Private _DeletedCampus As CampusMapToolBoxItem
    Public Property DeletedCampus() As CampusMapToolBoxItem
        Get
            Return _DeletedCampus
        End Get
        Set(ByVal value As CampusMapToolBoxItem)
            _DeletedCampus = value
        End Set
    End Property


#End Region


End Class
