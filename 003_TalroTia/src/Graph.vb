' Holds a serializable graph of Node and Arc objects in two ArrayListEx lists, with the editing,
' lookup and geometry routines built on them. Nodes enter through AddNode, which rejects
' duplicates, and arcs through AddArc, which accepts a new arc only when both its end nodes are
' already in the node list. RemoveNode and RemoveArc clear both the list entries and the arc
' references held by the end nodes. Each successful edit sets Saved to False, and the Saved setter
' raises GraphModified, the public change notification. Elevators and Stairs are extra node lists
' that SearchElevatorOrStaircase searches with an AStar over this graph, and ClosestNode,
' ClosestArc and getArcsWithinRect answer nearest-item and area queries.
Imports System.Windows

<Serializable()> _
Public Class Graph
    Implements IDisposable
    ''' <summary>
    ''' NonSerialized keeps subscribers out of the serialized graph; the only RaiseEvent for this
    ''' event is in the Saved setter.
    ''' </summary>
    <NonSerialized()> _
    Public Event GraphModified()
    Public fakeSaved As Boolean = False
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to each list's ArrayListModified event, and
    ''' assigning a new list to the field moves those handlers to the new list.
    ''' </summary>
    Dim WithEvents LN As ArrayListEx
    Dim WithEvents LA As ArrayListEx
    Private _Saved As Boolean = True
    Public selectedArcs As New List(Of Arc)
    Public selectedNodes As New List(Of Node)
    Public highlightArcs As New List(Of Arc)
    Public highlightNodes As New List(Of Node)

    ' The event that is declared here is local to the Graph and
    ' is independent from the events of the ArrayListEx class.
    ' This is needed when the user does not manipulate directly 
    ' the LA or LN collection.
    ' In such cases, we want to be able to notify the client end
    ' if and only if the information has actually changed.
    Private Event arrayListModified()
    ''' <summary>
    ''' Checked by Graph_arrayListModified, which returns at once while this is False.
    ''' </summary>
    Public enableEventArrayListModified As Boolean = False

    ''' <summary>
    ''' The setter raises GraphModified on every assignment, even when the value is unchanged or is
    ''' set back to True.
    ''' </summary>
    Public Property [Saved]() As Boolean
        Get
            Return _Saved
        End Get
        Set(ByVal value As Boolean)
            _Saved = value
            RaiseEvent GraphModified()
        End Set
    End Property

    ''' <summary>
    ''' Candidate destinations for SearchElevatorOrStaircase, which tries every elevator before it
    ''' tries any staircase.
    ''' </summary>
    Public Elevators As New List(Of Node)
    Public Stairs As New List(Of Node)
    Public MapImageName As String = ""

#Region " Constructors and Initializers "

    Public Sub New()
        LN = New ArrayListEx()
        LA = New ArrayListEx()
    End Sub

    ''' <summary>
    ''' Copies each element as it comes, without type checks and without touching Saved.
    ''' </summary>
    Public Sub New(ByVal NodeList As System.Collections.IList, ByVal ArcList As System.Collections.IList)
        LN = New ArrayListEx()
        LA = New ArrayListEx()

        For Each NewNode As Object In NodeList
            LN.Add(NewNode)
        Next

        For Each NewArc As Object In ArcList
            LA.Add(NewArc)
        Next
    End Sub

    Public Sub New(ByVal NodeList As System.Collections.ArrayList, ByVal ArcList As System.Collections.ArrayList)
        ' ArrayList.Clone returns a plain ArrayList, so the items are copied into new ArrayListEx lists.
        LN = New ArrayListEx()
        LA = New ArrayListEx()
        LN.AddRange(NodeList)
        LA.AddRange(ArcList)
    End Sub

    ''' <summary>
    ''' Shallow copy: the casts select the ArrayList constructor, so the clone gets new lists that
    ''' hold the same Node and Arc objects, and moving a node changes both graphs. Selection and
    ''' highlight lists and MapImageName are not carried over.
    ''' </summary>
    Public Function Clone() As Object
        Dim res As New Graph(DirectCast(LN, ArrayList), DirectCast(LA, ArrayList))

        For Each n As Node In Elevators
            res.Elevators.Add(n)
        Next
        For Each n As Node In Stairs
            res.Stairs.Add(n)
        Next

        Return res
    End Function

    ''' <summary>
    ''' Empties only the node and arc lists; Elevators, Stairs, selections and Saved keep their
    ''' values.
    ''' </summary>
    Public Sub Clear()
        LN.Clear()
        LA.Clear()
    End Sub


    ''' <summary>
    ''' Loads arcs first and then nodes; if either argument is Nothing, it returns before anything
    ''' is cleared. Items go straight into the lists, bypassing AddNode and AddArc, so there are no
    ''' duplicate or end-node checks, no ChangedXYZ subscription and no change to Saved.
    ''' </summary>
    Public Sub LoadNewData(ByVal ArcData As System.Collections.IList, ByVal NodeData As System.Collections.IList)
        If ArcData Is Nothing OrElse NodeData Is Nothing Then Exit Sub

        Dim X As Arc
        Arcs.Clear()
        ' Each element is cast to Arc, so a non-Arc item throws after the arc list has already
        ' been cleared.
        For Each X In ArcData
            Arcs.Add(X)
        Next

        Dim Y As Node
        Nodes.Clear()
        For Each Y In NodeData
            Nodes.Add(Y)
        Next
    End Sub
     
#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns the live list, not a copy; adding through it skips the checks and the Saved update
    ''' done by AddNode.
    ''' </summary>
    Public ReadOnly Property Nodes() As System.Collections.IList
        Get
            Return LN
        End Get
    End Property

    Public ReadOnly Property Nodes_AsArrayListEx() As ArrayListEx
        Get
            Return LN
        End Get
    End Property

    ''' <summary>
    ''' Also the live list, so direct edits bypass AddArc's end-node check and leave Saved
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property Arcs() As System.Collections.IList
        Get
            Return LA
        End Get
    End Property

    Public ReadOnly Property Arcs_AsArrayListEx() As ArrayListEx
        Get
            Return LA
        End Get
    End Property

#End Region

#Region " Events "

    Private Sub Graph_arrayListModified() Handles Me.arrayListModified
        If (enableEventArrayListModified = False) Then Exit Sub

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub LA_ArrayListModified() Handles LA.ArrayListModified

    End Sub

    Private Sub LN_ArrayListModified() Handles LN.ArrayListModified

    End Sub

    Private Sub Node_ChangedXYZ()

    End Sub

#End Region

#Region " Additional Functions "
''' <summary>
''' Prints a diagnostic line for every ordered pair of arcs, using getIntersection_2.
''' </summary>
Public Sub findInterSects()
        If Me.Arcs.Count = 0 Then
            Console.WriteLine("Arcs Is Empty!")
        Else
            Console.WriteLine("Arcs.Count: " & Me.Arcs.Count.ToString & "!")
        End If
        ' The inner loop runs over the same list, so each arc is also paired with itself, and n
        ' arcs give n*n printed lines. For a self pair both segments are identical, the shared
        ' denominator is zero, and the pair is reported as not found.
        For Each thisArc As Arc In Me.Arcs
            For Each searchArc As Arc In Me.Arcs
                ' CInt rounds each coordinate to the nearest integer, with halves going to the
                ' even integer, before the test.
                Dim edge1Start As Point = New Point(CInt(thisArc.StartNode.X), CInt(thisArc.StartNode.Y))
                Dim edge1End As Point = New Point(CInt(thisArc.EndNode.X), CInt(thisArc.EndNode.Y))
                Dim edge2Start As Point = New Point(CInt(searchArc.StartNode.X), CInt(searchArc.StartNode.Y))
                Dim edge2End As Point = New Point(CInt(searchArc.EndNode.X), CInt(searchArc.EndNode.Y))
                Dim interSect As Point = getIntersection_2(edge1Start, edge1End, edge2Start, edge2End)
                If Not IsNothing(interSect) Then
                    ' Point(0, 0) is the value getIntersection_2 returns when the segments do not
                    ' meet.
                    If interSect <> New Point(0, 0) Then
                        Console.WriteLine("interSect: " & interSect.ToString & "   was found!")
                        Continue For
                    End If
                End If
                Console.WriteLine("An interSect was Not found!")
            Next
        Next

    End Sub
    ''' <summary>
    ''' Solves for ua, the fraction along edge 1 where the two infinite lines cross, keeps it only
    ''' when 0 &lt;= ua &lt;= 1, and then uses InterSectingNodeCheck to confirm that the point lies
    ''' on edge 2's extent. Example: edge 1 from (0,0) to (10,10) and edge 2 from (0,10) to (10,0)
    ''' give XUpper = -100 and Denominator = -200, so ua = 0.5 and the result is (5,5).
    ''' </summary>
    Public Function getIntersection(ByVal edge1Start As Point, ByVal edge1End As Point, ByVal edge2Start As Point, ByVal edge2End As Point) As Point

        Dim returnResult As Point
        returnResult = New Point
        Dim x1 As Integer = 0
        Dim x2 As Integer = 0
        Dim x3 As Integer = 0
        Dim x4 As Integer = 0
        Dim y1 As Integer = 0
        Dim y2 As Integer = 0
        Dim y3 As Integer = 0
        Dim y4 As Integer = 0


        Dim XUpper As Double = 0
        Dim Denominator As Double = 0

        Dim returnX As Double = 0
        Dim returnY As Double = 0
        Dim UAverified As Double = 0
        Dim isValid As Boolean = True
        x1 = CInt(edge1Start.X)
        y1 = CInt(edge1Start.Y)
        x2 = CInt(edge1End.X)
        y2 = CInt(edge1End.Y)
        x3 = CInt(edge2Start.X)
        y3 = CInt(edge2Start.Y)
        x4 = CInt(edge2End.X)
        y4 = CInt(edge2End.Y)
        XUpper = ((x4 - x3) * (y1 - y3)) - ((y4 - y3) * (x1 - x3))
        Denominator = ((y4 - y3) * (x2 - x1)) - ((x4 - x3) * (y2 - y1))

        ' A zero denominator means the lines are parallel or collinear, so no single crossing
        ' point exists.
        If Denominator = 0 Then
            Return New Point(0, 0)
        End If
        ' XUpper = 0 gives ua = 0, a crossing at edge1Start, which is returned as no intersection.
        ' Arcs that share edge 1's start node are therefore not reported.
        If XUpper = 0 Then
            Return New Point(0, 0)
        End If
        UAverified = XUpper / Denominator

        If Between(UAverified, 0, 1) Then
            returnX = x1 + (UAverified * (x2 - x1))
            returnY = y1 + (UAverified * (y2 - y1))
            ' The crossing is rounded to whole coordinates before the box check that follows.
            returnResult = New Point(CInt(returnX), CInt(returnY))
        Else
            Return New Point(0, 0)
        End If
        ' Edge 2's range is tested through bounding boxes here rather than through its own
        ' parameter ub.
        isValid = InterSectingNodeCheck(edge1Start, edge1End, edge2Start, edge2End, returnResult)
        If isValid Then
            Return returnResult
        Else
            Return New Point(0, 0)
        End If

    End Function
    Public Function getIntersection_2(ByVal Point1 As Point, ByVal Point2 As Point, ByVal Point3 As Point, ByVal Point4 As Point) As Point
        'Point(0,0)=no interSectFound
        Dim Line1_StartPoint As Point
        Dim Line1_EndPoint As Point
        Dim Line2_StartPoint As Point
        Dim Line2_EndPoint As Point

        Line1_StartPoint = Point1
        Line1_EndPoint = Point2
        Line2_StartPoint = Point3
        Line2_EndPoint = Point4
        Dim returnValue As New Point(0, 0)
        Dim ua As Double
        Dim UpperEquationA As Double = (Line2_EndPoint.X - Line2_StartPoint.X) * (Line1_StartPoint.Y - Line2_StartPoint.Y) _
            - (Line2_EndPoint.Y - Line2_StartPoint.Y) * (Line1_StartPoint.X - Line2_StartPoint.X)
        Dim LowerEquation As Double = (Line2_EndPoint.Y - Line2_StartPoint.Y) * (Line1_EndPoint.X - Line1_StartPoint.X) _
            - (Line2_EndPoint.X - Line2_StartPoint.X) * (Line1_EndPoint.Y - Line1_StartPoint.Y)
        ' For parallel lines LowerEquation is 0, so the Double division yields Infinity or NaN,
        ' which fails the range test below and leaves (0,0).
        ua = UpperEquationA / LowerEquation
        Dim ub As Double
        Dim UpperEquationB As Double = (Line1_EndPoint.X - Line1_StartPoint.X) * (Line1_StartPoint.Y - Line2_StartPoint.Y) _
            - (Line1_EndPoint.Y - Line1_StartPoint.Y) * (Line1_StartPoint.X - Line2_StartPoint.X)
        ' Same value as the earlier LowerEquation, computed again before the division for ub.
        LowerEquation = (Line2_EndPoint.Y - Line2_StartPoint.Y) * (Line1_EndPoint.X - Line1_StartPoint.X) _
            - (Line2_EndPoint.X - Line2_StartPoint.X) * (Line1_EndPoint.Y - Line1_StartPoint.Y)

        ub = UpperEquationB / LowerEquation
        If ua >= 0 AndAlso ua <= 1 AndAlso ub >= 0 AndAlso ub <= 1 Then
            Dim xValue As Double = Line1_StartPoint.X + (ua * (Line1_EndPoint.X - Line1_StartPoint.X))
            Dim yValue As Double = Line1_StartPoint.Y + (ua * (Line1_EndPoint.Y - Line1_StartPoint.Y))
            returnValue = New Point(CInt(xValue), CInt(yValue))
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Returns True only if newNode falls inside the axis-aligned bounding box of both edges, with
    ''' bounds included. The x1 &gt; x2 branches make the test independent of endpoint order.
    ''' Example: an edge from (10,0) to (0,0) with newNode.X = 5 takes the first branch, and neither
    ''' 5 &gt; 10 nor 5 &lt; 0 holds, so it passes.
    ''' </summary>
    Public Function InterSectingNodeCheck(ByVal edge1Start As Point, ByVal edge1End As Point, ByVal edge2Start As Point, ByVal edge2End As Point, _
                                          ByVal newNode As Point) As Boolean
        Dim x1 As Integer = 0
        Dim x2 As Integer = 0
        Dim x3 As Integer = 0
        Dim x4 As Integer = 0
        Dim y1 As Integer = 0
        Dim y2 As Integer = 0
        Dim y3 As Integer = 0
        Dim y4 As Integer = 0
        x1 = CInt(edge1Start.X)
        y1 = CInt(edge1Start.Y)
        x2 = CInt(edge1End.X)
        y2 = CInt(edge1End.Y)
        x3 = CInt(edge2Start.X)
        y3 = CInt(edge2Start.Y)
        x4 = CInt(edge2End.X)
        y4 = CInt(edge2End.Y)

        If x1 > x2 Then
            If (newNode.X > x1) Or (newNode.X < x2) Then
                Return False
            End If
        Else
            If (newNode.X < x1) Or (newNode.X > x2) Then
                Return False
            End If

        End If

        If x3 > x4 Then
            If (newNode.X > x3) Or (newNode.X < x4) Then
                Return False
            End If
        Else
            If (newNode.X < x3) Or (newNode.X > x4) Then
                Return False
            End If
        End If

        If y1 > y2 Then
            If (newNode.Y > y1) Or (newNode.Y < y2) Then
                Return False
            End If
        Else
            If (newNode.Y < y1) Or (newNode.Y > y2) Then
                Return False
            End If
        End If

        If y3 > y4 Then
            If (newNode.Y > y3) Or (newNode.Y < y4) Then
                Return False
            End If
        Else
            If (newNode.Y < y3) Or (newNode.Y > y4) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Inclusive at both ends, so 0 and 1 count as inside.
    ''' </summary>
    Public Function Between(ByVal value As Double, ByVal startvalue As Double, ByVal endvalue As Double) As Boolean
        If value >= startvalue And value <= endvalue Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Rejects Nothing and any node the list already Contains, then subscribes to ChangedXYZ and
    ''' marks the graph unsaved, which raises GraphModified.
    ''' </summary>
    Public Function AddNode(ByVal NewNode As Node) As Boolean
        If NewNode Is Nothing OrElse LN.Contains(NewNode) Then Return False

        AddHandler NewNode.ChangedXYZ, AddressOf Node_ChangedXYZ
        LN.Add(NewNode)
        [Saved] = False
        Return True
    End Function

    Public Function AddNode(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Node
        Dim NewNode As New Node(x, y, z)
        ' Returns Nothing when AddNode rejects the new node, for example because an equal node is
        ' already present.
        If AddNode(NewNode) Then Return NewNode
        Return Nothing
    End Function

    Public Function AddNode(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal isWayPoint As Boolean, ByVal roomNum As String, ByVal roomDesc As String) As Node
        Dim NewNode As New Node(x, y, z)
        NewNode.isWayPoint = isWayPoint
        NewNode.roomNumber = roomNum
        NewNode.roomDescription = roomDesc
        If AddNode(NewNode) Then Return NewNode
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing only when the slot holds Nothing; the index is passed to LA.Item without a
    ''' range check.
    ''' </summary>
    Public Function getArc(ByVal index As Integer) As Arc
        If Me.LA.Item(index) IsNot Nothing Then
            Return DirectCast(Me.Arcs.Item(index), Arc)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Looks up a node from text coordinates with a cascade of looser matches and returns the first
    ''' node in list order that passes: equality through Contains, twelve-decimal formatted text,
    ''' exact values, the node rounded to twelve places, then both sides rounded.
    ''' </summary>
    Public Function getNode(ByVal x As String, ByVal y As String) As Node

        ' CDbl parses with the current culture and throws InvalidCastException on text that is not
        ' numeric. The probe node has z = 0.
        Dim FindNode As New Node(CDbl(x), CDbl(y), 0)

        If Me.LN.Contains(FindNode) Then
            Return DirectCast(Me.LN.Item(Me.LN.IndexOf(FindNode)), Node)
        End If
        ' FormatNumber renders twelve decimal places, and the result is compared as text with the
        ' node's XTwelve and YTwelve.
        Dim newFormattedXString As String = FormatNumber(x, 12)
        Dim newFormattedYString As String = FormatNumber(y, 12)
        For Each thisNode As Node In Me.LN
            'Try comparing the XTwelve and YTwelve
            If newFormattedXString = thisNode.XTwelve AndAlso newFormattedYString = thisNode.YTwelve Then
                Return thisNode
            Else
                'Try without any rounding
                If thisNode.X = CDbl(x) AndAlso thisNode.Y = CDbl(y) Then
                    Return thisNode
                Else
                    'Try with just rounding the x and y of this node by 12
                    If thisNode.X = CDbl(x) OrElse Math.Round(thisNode.X, 12) = CDbl(x) Then
                        If thisNode.Y = CDbl(y) OrElse Math.Round(thisNode.Y, 12) = CDbl(y) Then
                            Return thisNode
                        End If
                    End If
                    'Try both rounding the x and y of the node and our query by 12
                    If thisNode.X = CDbl(x) OrElse Math.Round(thisNode.X, 12) = Math.Round(CDbl(x), 12) Then
                        If thisNode.Y = CDbl(y) OrElse Math.Round(thisNode.Y, 12) = Math.Round(CDbl(y), 12) Then
                            Return thisNode
                        End If
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the LA indexes of arcs near the query rectangle, in list order.
    ''' </summary>
    Public Function getArcsWithinRect(ByVal _rect As Rect) As List(Of Integer)
        Dim returnList As New List(Of Integer)
        Dim tempArc As Arc
        Dim tempLine As System.Windows.Point
        Dim tempLine2 As System.Windows.Point
        Dim tempRect As Rect

        'get min and max points of arcs
        For i As Integer = 0 To LA.Count - 1
            tempArc = LA.Item(i)
            tempLine2 = New System.Windows.Point(tempArc.StartNode.X, tempArc.StartNode.Y)
            tempLine = New System.Windows.Point(tempArc.EndNode.X, tempArc.EndNode.Y)
            ' Rect built from two points is the axis-aligned box the arc spans, so a diagonal arc
            ' is selected when its box touches the query rectangle even if the segment itself
            ' passes outside it.
            tempRect = New Rect(tempArc.StartNode.ToPoint, tempArc.EndNode.ToPoint)

            If tempRect.IntersectsWith(_rect) Or _rect.IntersectsWith(tempRect) Then
                returnList.Add(i)
            ElseIf _rect.Contains(tempLine2) Or _rect.Contains(tempLine) Then
                returnList.Add(i)
            End If
        Next

        Return returnList
    End Function


    ''' <summary>
    ''' An arc already in the list is treated as a replace: only Passable is updated, the graph is
    ''' marked unsaved and True is returned, with no end-node check.
    ''' </summary>
    Public Function AddArc(ByVal NewArc As Arc, Optional ByVal doRaiseEvent As Boolean = True, Optional ByVal Passable As Boolean = True) As Boolean
        If IsNothing(NewArc) Then Return False

        Dim isReplace As Boolean = LA.Contains(NewArc)
        If isReplace Then
            NewArc.Passable = Passable
            [Saved] = False
            Return True
        End If

        ' A new arc is accepted only if both its end nodes are in the node list; otherwise a trace
        ' line is written and nothing changes.
        If Not LN.Contains(NewArc.StartNode) OrElse Not LN.Contains(NewArc.EndNode) Then
            Trace.WriteLine("Cannot add an arc if one of its extremity nodes does not belong to the graph.")
            Return False
        End If

        NewArc.Passable = Passable
        LA.Add(NewArc)
        [Saved] = False
        Return True
    End Function

    Public Function AddArc(ByVal StartNode As Node, ByVal EndNode As Node, ByVal Weight As Single, Optional ByVal arcName As String = "", _
                            Optional ByVal isTwoWay As Boolean = False, _
                            Optional ByVal doRaiseEvent As Boolean = True, Optional ByVal Passable As Boolean = True, _
                            Optional ByVal Accessible As Boolean = True) As Arc
        ' Builds the Arc from the arguments and passes it to the Arc overload; the internal
        ' arrayListModified event is raised only when that call succeeds.
        Dim NewArc As New Arc(StartNode, EndNode)
        NewArc.Weight = Weight
        NewArc.StreetName = arcName
        NewArc.isTwoWay = isTwoWay
        NewArc.isAccessible = Accessible
        If AddArc(NewArc, doRaiseEvent, Passable) Then
            RaiseEvent arrayListModified()
            Return NewArc
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates both directions between the two nodes, marking each as two-way and linking each to
    ''' the other as its opposite.
    ''' </summary>
    Public Sub Add2Arcs(ByVal Node1 As Node, ByVal Node2 As Node, ByVal Weight As Single, Optional ByVal arcName As String = "", Optional ByVal isExtraArc As Boolean = False, Optional ByVal Passable As Boolean = True, Optional ByVal Accessible As Boolean = True)
        Dim arc1 As Arc = AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
        Dim arc2 As Arc = AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)
        ' Either AddArc call can return Nothing when an end node is missing from the graph; the
        ' surviving arc then gets Nothing as its opposite.
        If Not IsNothing(arc1) Then arc1.isExtraArc = isExtraArc
        If Not IsNothing(arc2) Then arc2.isExtraArc = isExtraArc
        ' Each arc is linked to the other, so removing either one with its opposite removes both.
        If Not IsNothing(arc1) Then arc1.oppositeArc = arc2
        If Not IsNothing(arc2) Then arc2.oppositeArc = arc1
    End Sub
    Public Function AddAndReturn2Arcs(ByVal Node1 As Node, ByVal Node2 As Node, ByVal Weight As Single, Optional ByVal arcName As String = "", _
                                      Optional ByVal isExtraArc As Boolean = False, Optional ByVal Passable As Boolean = _
                                      True, Optional ByVal Accessible As Boolean = True) As Arc()
        ' If either AddArc call returns Nothing, the member access that follows throws, the
        ' exception is swallowed and Nothing is returned. An arc that the first call already added
        ' stays in the graph.
        Try
            Dim arc1 As Arc = AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
            Dim arc2 As Arc = AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)
            arc1.isExtraArc = isExtraArc
            arc2.isExtraArc = isExtraArc
            arc1.oppositeArc = arc2
            arc2.oppositeArc = arc1
            Return {arc1, arc2}
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same as AddAndReturn2Arcs, except that on failure it still returns the two-slot array, with
    ''' Nothing in the slot whose direction was not created.
    ''' </summary>
    Public Function AddAndReturn2ArcsTest(ByVal Node1 As Node, ByVal Node2 As Node, ByVal Weight As Single, Optional ByVal arcName As String = "", _
                                          Optional ByVal isExtraArc As Boolean = False, Optional ByVal Passable As Boolean = True, _
                                          Optional ByVal Accessible As Boolean = True) As Arc()
        Dim arc1 As Arc = Nothing
        Dim arc2 As Arc = Nothing
        Try
            arc1 = AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
            arc2 = AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)
            arc1.isExtraArc = isExtraArc
            arc2.isExtraArc = isExtraArc
            arc1.oppositeArc = arc2
            arc2.oppositeArc = arc1
            Return {arc1, arc2}
        Catch ex As Exception
        End Try
        Return {arc1, arc2}
    End Function
    ''' <summary>
    ''' Removes the node and every arc touching it from the graph lists and from the neighbouring
    ''' nodes' arc lists.
    ''' </summary>
    Public Function RemoveNode(ByVal NodeToRemove As Node) As Boolean
        If NodeToRemove Is Nothing Then Return False

        Try ' Remove adjacent arcs
            ' Only the neighbours' lists and LA change inside these loops; the node's own
            ' IncomingArcs and OutgoingArcs are enumerated but not modified.
            For Each A As Arc In NodeToRemove.IncomingArcs
                A.StartNode.OutgoingArcs.Remove(A)
                LA.Remove(A)
            Next
            For Each A As Arc In NodeToRemove.OutgoingArcs
                A.EndNode.IncomingArcs.Remove(A)
                LA.Remove(A)
            Next

            LN.Remove(NodeToRemove)
            RaiseEvent arrayListModified()

        Catch
            Return False
        End Try
        [Saved] = False
        Return True
    End Function

    ''' <summary>
    ''' Detaches the arc from both arc lists of both end nodes, so it is removed whichever side
    ''' records it. By default its opposite arc is removed the same way.
    ''' </summary>
    Public Function RemoveArc(ByVal ArcToRemove As Arc, Optional ByVal AlsoDeleteOpositeArc As Boolean = True) As Boolean
        If ArcToRemove Is Nothing Then Return False

        Try
            ArcToRemove.StartNode.OutgoingArcs.Remove(ArcToRemove)
            ArcToRemove.StartNode.IncomingArcs.Remove(ArcToRemove)

            ArcToRemove.EndNode.OutgoingArcs.Remove(ArcToRemove)
            ArcToRemove.EndNode.IncomingArcs.Remove(ArcToRemove)

            ' The opposite arc is removed only when AlsoDeleteOpositeArc is True and a link was
            ' set, as Add2Arcs does.
            If AlsoDeleteOpositeArc AndAlso Not IsNothing(ArcToRemove.oppositeArc) Then
                ArcToRemove.oppositeArc.StartNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                ArcToRemove.oppositeArc.StartNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                ArcToRemove.oppositeArc.EndNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                ArcToRemove.oppositeArc.EndNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                ArcToRemove.oppositeArc.StartNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                ArcToRemove.oppositeArc.EndNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                LA.Remove(ArcToRemove.oppositeArc)
            End If

            ArcToRemove.StartNode.OutgoingArcs.Remove(ArcToRemove)
            ArcToRemove.EndNode.IncomingArcs.Remove(ArcToRemove)
            LA.Remove(ArcToRemove)

        Catch
            Return False
        End Try
        [Saved] = False
        RaiseEvent arrayListModified()
        Return True
    End Function

    ''' <summary>
    ''' Node.BoundingBox writes into the caller's arrays, so results are visible even though the
    ''' arrays are passed ByVal. Only ArgumentException is caught and traced; other exceptions
    ''' propagate.
    ''' </summary>
    Public Sub BoundingBox(ByVal MinPoint() As Double, ByVal MaxPoint() As Double)
        Try
            Node.BoundingBox(Nodes, MinPoint, MaxPoint)
        Catch Ex As ArgumentException
            Trace.WriteLine("Impossible to determine the bounding box for this graph." & vbLf & Ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Linear scan for the node nearest the point, skipping impassable nodes unless
    ''' IgnorePassableProperty is True. Example: with candidates at distances 5 and 3, the second is
    ''' returned and Distance becomes 3.
    ''' </summary>
    Public Function ClosestNode(ByVal PtX As Double, ByVal PtY As Double, ByVal PtZ As Double, ByRef Distance As Double, ByVal IgnorePassableProperty As Boolean) As Node
        Dim res As Node = Nothing
        Dim MinDist As Double = -1
        Dim TempDist As Double = 0
        Dim P As New Point3D(PtX, PtY, PtZ)
        
        Dim d As Double
        For Each nextNode As Node In LN
            If IgnorePassableProperty = False AndAlso Not nextNode.Passable Then Continue For
            d = Point3D.DistanceBetween(nextNode.Position, P)
            ' -1 marks that no candidate has been seen yet; the strict comparison keeps the
            ' earlier node when distances tie.
            If MinDist = -1 OrElse MinDist > d Then
                TempDist = d
                MinDist = d
                res = nextNode
            End If
        Next
        ' With no candidate, an empty graph or all nodes impassable, Distance is -1 and Nothing is
        ' returned.
        Distance = MinDist

        Return res
    End Function
    ''' <summary>
    ''' Finds the nearest reachable elevator from sNode by A* path length, falling back to the
    ''' nearest reachable staircase.
    ''' </summary>
    Public Function SearchElevatorOrStaircase(ByVal sNode As Node) As Node
        Dim resultNode As Node = Nothing
        Dim MinDist As Double = -1
        Dim TempDist As Double = 0
        Dim tempPath() As Node = Nothing
        Dim elevNode As Node = Nothing
        Dim statNode As Node = Nothing
        Dim myAStar As AStar = New AStar(Me)
        Dim sNodeID As Integer = -1
        Dim shortestDistance As Double = -1
        For Each nextNode As Node In Elevators
            If myAStar.SearchPath(sNode, nextNode) = True Then
                Dim results() As Object = myAStar.ResultInformation
                ' results(0) is used as the success flag and results(2) is compared as the path
                ' length, and the shortest one found so far is kept.
                If results(0) = True Then
                    If shortestDistance = -1 OrElse results(2) < shortestDistance Then
                        tempPath = myAStar.PathByNodes
                        shortestDistance = results(2)
                        ' The last node of the found path is taken as the reached target.
                        elevNode = tempPath(tempPath.Length - 1)
                    End If
                End If
            End If
        Next
        ' Stairs are searched only when no elevator was reached; shortestDistance is still -1 at
        ' that point, so any reachable staircase can win.
        If IsNothing(elevNode) Then
            For Each nextNode As Node In Stairs
                If myAStar.SearchPath(sNode, nextNode) = True Then
                    Dim results() As Object = myAStar.ResultInformation
                    If results(0) = True Then
                        If shortestDistance = -1 OrElse results(2) < shortestDistance Then
                            tempPath = myAStar.PathByNodes
                            shortestDistance = results(2)
                            statNode = tempPath(tempPath.Length - 1)
                        End If
                    End If
                End If
            Next
        End If
        myAStar = Nothing
        tempPath = Nothing
        ' statNode is set only when no elevator was found, so the result is the nearest reachable
        ' elevator, otherwise the nearest reachable staircase, otherwise Nothing.
        If Not IsNothing(statNode) Then
            Return statNode
        ElseIf Not IsNothing(elevNode) Then
            Return elevNode
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Linear scan for the arc whose Point3D.ProjectOnLine point, taken between its end positions,
    ''' lies closest to the query point. Ties keep the earlier arc, and Distance is -1 with Nothing
    ''' returned when no arc qualifies.
    ''' </summary>
    Public Function ClosestArc(ByVal PtX As Double, ByVal PtY As Double, ByVal PtZ As Double, ByRef Distance As Double, ByVal IgnorePassableProperty As Boolean) As Arc
        Dim retVal As Arc = Nothing
        Dim MinDist As Double = -1

        Dim P As New Point3D(PtX, PtY, PtZ)
        Dim ProjectionPoint As Point3D
        Dim i As Integer = 0

        Dim txt As String = ""
        txt += "Graph.vb_ClosestArc()_Started: " + Now.ToString + vbCrLf
        For Each NextArc As Arc In LA
            i = i + 1 'just for debug purpose
            ' When IgnorePassableProperty is False, impassable arcs are skipped.
            If IgnorePassableProperty = False AndAlso Not NextArc.Passable Then Continue For
            ProjectionPoint = Point3D.ProjectOnLine(P, NextArc.StartNode.Position, NextArc.EndNode.Position)
            Dim d As Double = Point3D.DistanceBetween(P, ProjectionPoint)
            If MinDist = -1 OrElse MinDist > d Then
                MinDist = d
                retVal = NextArc
            End If
        Next
        txt += "Graph.vb_ClosestArc()_queriedArcCnt: " & i & vbCrLf
        txt += "Graph.vb_ClosestArc()_Ended: " + Now.ToString + vbCrLf
        Distance = MinDist
        Return retVal
    End Function


#End Region


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Clears every list field and then sets it to Nothing, so later calls that reach those
        ' fields throw NullReferenceException. Nodes and arcs shared with a clone stay in the
        ' clone's own lists.
        If Not Me.disposedValue Then
            If disposing Then
                LN.Clear()
                LA.Clear()
                selectedArcs.Clear()
                selectedNodes.Clear()
                highlightArcs.Clear()
                highlightNodes.Clear()
                Elevators.Clear()
                Stairs.Clear()

                LN = Nothing
                LA = Nothing
                selectedArcs = Nothing
                selectedNodes = Nothing
                highlightArcs = Nothing
                highlightNodes = Nothing
                Elevators = Nothing
                Stairs = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) skips the cleanup.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
