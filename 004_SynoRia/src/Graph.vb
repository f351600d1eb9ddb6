Imports System.Windows

<Serializable()> _
Public Class Graph
    Implements IDisposable
    ''' <summary>
    ''' The event's handler list is not serialized, so a deserialized graph has no GraphModified
    ''' subscribers until they are attached again.
    ''' </summary>
    <NonSerialized()> _
    Event GraphModified()
    Public fakeSaved As Boolean = False
    Private WithEvents LN As ArrayListEx
    Private WithEvents LA As ArrayListEx
    ' List of nodes in the graph
    ' List of arcs in the graph

    Private _Saved As Boolean = True
    ' Tels if the graph is saved (True) or not (False)
    Public selectedArcs As New List(Of Arc)
    Public selectedNodes As New List(Of Node)

    Public highlightArcs As New List(Of Arc)
    Public highlightNodes As New List(Of Node)


    Private Event arrayListModified()
    Public enableEventArrayListModified As Boolean = False


    Public Elevators As New List(Of Node)
    Public Stairs As New List(Of Node)
    Public MapImageName As String = ""


    Public Sub New()
        LN = New ArrayListEx
        LA = New ArrayListEx
    End Sub

    Public Sub New(ByVal NodeList As IList, ByVal ArcList As IList)
        LN = New ArrayListEx
        LA = New ArrayListEx

        Dim NodeEnumerator As IEnumerator
        Dim objCurrentNode As Object
        NodeEnumerator = NodeList.GetEnumerator()
        Do While NodeEnumerator.MoveNext
            objCurrentNode = NodeEnumerator.Current
            LN.Add(objCurrentNode)
        Loop

        Dim ArcEnumerator As IEnumerator
        Dim objCurrentArc As Object
        ArcEnumerator = ArcList.GetEnumerator()
        Do While ArcEnumerator.MoveNext
            objCurrentArc = ArcEnumerator.Current
            LA.Add(objCurrentArc)
        Loop
    End Sub
    ' Initialize a graph from a list of 3D node and a list of arcs.
    ' the lists can be of any object implementing the ilist interface. 
    ' however : the list of arcs must be filled with objects of class Arc
    ' the list of nodes must be filled with objects of class Point3D and the type Point3D must define the function ToString

    Public Sub New(ByVal NodeList As ArrayList, ByVal ArcList As ArrayList)
        LN = New ArrayListEx
        LA = New ArrayListEx
        For Each objNode As Object In NodeList
            LN.Add(objNode)
        Next
        For Each objArc As Object In ArcList
            LA.Add(objArc)
        Next
    End Sub

    ' Initialize a graph from a list of 3D node and a list of arcs.
    ' the lists can be ArrayList. 
    ' however : the list of arcs must be filled with objects of class Arc
    ' the list of nodes must be filled with objects of class Point3D and the type Point3D must define the function ToString


    Public Property Saved() As Boolean
        ' Dit si tout est enregistré ou pas
        Get
            Return _Saved
        End Get
        Set(ByVal NewValue As Boolean)
            _Saved = NewValue
            ' Raised on every set, even when the value does not change.
            RaiseEvent GraphModified()
        End Set
    End Property
    ' indicates if the graph is saved or not (Node and Arc list
    ' all saved (True) vs. modifications not saved (False)
    ' each time it is set, the event GraphModified is sent


    Public ReadOnly Property Nodes() As IList
        Get
            ' This is the same list object the graph uses, so adds and removes through it skip the
            ' AddNode and AddArc checks.
            Return LN
        End Get
    End Property
    Public ReadOnly Property Nodes_AsArrayListEx() As ArrayListEx
        Get
            Return LN
        End Get
    End Property
    ' List of the 3D nodes of the graph
    ' List is read-only but content can change (no way for the user to replace the references)


    Public ReadOnly Property Arcs() As IList
        Get
            Return LA
        End Get
    End Property
    Public ReadOnly Property Arcs_AsArrayListEx() As ArrayListEx
        Get
            Return LA
        End Get
    End Property
    ' List of the arcs of the graph
    ' List is read-only but content can change (no way for the user to replace the references)


    Public Function Clone() As Object
        ' Retourne une copie de ce graphe.

        Dim GraphCopy As New Graph(LN, LA)
        ' The copy gets its own Elevators and Stairs lists holding the same Node objects. The
        ' selection lists, highlight lists and MapImageName are not carried over.
        For Each p As Node In Me.Elevators
            GraphCopy.Elevators.Add(p)
        Next
        For Each p As Node In Me.Stairs
            GraphCopy.Stairs.Add(p)
        Next
        Return GraphCopy
    End Function
    ' returns the copy of the current graph.


    Public Sub Clear()
        LN.Clear()
        LA.Clear()
    End Sub
    ' Empties the graph


    ''' <summary>
    ''' LoadNewData
    ''' </summary>
    ''' <param name="ArcData"></param>
    ''' <param name="NodeData"></param>
    ''' <remarks></remarks>
    Sub LoadNewData(ByVal ArcData As IList, ByVal NodeData As IList)
        ' Both lists are needed; if either is Nothing the graph is left untouched. Items go
        ' straight into the lists, so the AddNode and AddArc checks, the ChangedXYZ handler and
        ' Saved are all bypassed. An item of the wrong type throws mid-loop and leaves the graph
        ' partly refilled.
        If ArcData Is Nothing = False AndAlso NodeData Is Nothing = False Then
            Arcs.Clear()
            For Each this_arc As Arc In ArcData
                Arcs.Add(this_arc)
            Next

            Nodes.Clear()
            For Each this_node As Node In NodeData
                Nodes.Add(this_node)
            Next
        End If
    End Sub

    Sub findInterSects()
        If Me.Arcs.Count = 0 Then
            Console.WriteLine("Arcs Is Empty!")
        Else
            Console.WriteLine("Arcs.Count: " & Me.Arcs.Count.ToString & "!")
        End If

        For Each arc_1 As Arc In Me.Arcs
            For Each arc_2 As Arc In Me.Arcs
                ' CType from Double to Integer rounds to the nearest whole number, so crossings
                ' are found on rounded coordinates.
                Dim point1 As New Point(CType(arc_1.StartNode.X, Integer), CType(arc_1.StartNode.Y, Integer))
                Dim point2 As New Point(CType(arc_1.EndNode.X, Integer), CType(arc_1.EndNode.Y, Integer))
                Dim point3 As New Point(CType(arc_2.StartNode.X, Integer), CType(arc_2.StartNode.Y, Integer))
                Dim point4 As New Point(CType(arc_2.EndNode.X, Integer), CType(arc_2.EndNode.Y, Integer))
                Dim interSect As Point = getIntersection_2(point1, point2, point3, point4)
                ' IsNothing is never true for a Point structure, so only the (0,0) test separates
                ' hits from misses. Every arc is also paired with itself, and each pair is tested
                ' in both orders.
                If IsNothing(interSect) = False AndAlso interSect <> New Point(0, 0) Then
                    Console.WriteLine("interSect: " & interSect.ToString & "   was found!")
                Else
                    Console.WriteLine("An interSect was Not found!")
                End If
            Next
        Next
    End Sub

    Public Function getIntersection(edge1Start As Point, edge1End As Point, edge2Start As Point, edge2End As Point) As Point
        Dim interSect As New Point
        Dim x1, y1 As Integer ' edge1Start.X  -  edge1Start.Y
        Dim x2, y2 As Integer ' edge1End.X    -  edge1End.Y
        Dim x3, y3 As Integer ' edge2Start.X  -  edge2Start.Y
        Dim x4, y4 As Integer ' edge2End.X    -  edge2End.Y

        Dim d1 As Double = 0
        Dim d2 As Double = 0
        Dim ub As Double = 0
        Dim x As Double = 0
        Dim y As Double = 0

        x1 = CType(edge1Start.X, Integer)
        y1 = CType(edge1Start.Y, Integer)

        x2 = CType(edge1End.X, Integer)
        y2 = CType(edge1End.Y, Integer)

        x3 = CType(edge2Start.X, Integer)
        y3 = CType(edge2Start.Y, Integer)

        x4 = CType(edge2End.X, Integer)
        y4 = CType(edge2End.Y, Integer)

        ' d1/d2 gives ub, the position of the crossing along edge 1 only. Example: edge1
        ' (0,0)-(10,0) and edge2 (5,-5)-(5,5) give d1 = 50, d2 = 100, ub = 0.5, point (5,0).
        d1 = (((x4 - x3) * (y1 - y3)) - ((y4 - y3) * (x1 - x3)))
        d2 = ((y4 - y3) * (x2 - x1)) - ((x4 - x3) * (y2 - y1))

        ' check that lines don't fall on top of each other
        If d2 = 0 Then
            Return New Point(0, 0)
        ElseIf d1 = 0 Then
            Return New Point(0, 0)
        End If

        ub = d1 / d2

        ' test that our calculated constant is in bounds
        ' if so calculate intercept point
        If Between(ub, 0, 1) Then
            x = x1 + (ub * (x2 - x1))
            y = y1 + (ub * (y2 - y1))

            interSect = New Point(CType(x, Integer), CType(y, Integer))

            ' if it is check if we are intersecting on a node
            If InterSectingNodeCheck(edge1Start, edge1End, edge2Start, edge2End, interSect) = True Then
                Return interSect
            Else
                Return New Point(0, 0)
            End If
        Else
            Return New Point(0, 0)
        End If
    End Function

    Public Function getIntersection_2(ByVal Point1 As Point, ByVal Point2 As Point, ByVal Point3 As Point, ByVal Point4 As Point) As Point
        Dim interSectPoint As New Point(0, 0)
        ' r is the position of the crossing along Point1→Point2, and s is its position along
        ' Point3→Point4. Both must lie in 0..1 for the segments to meet. Example: (0,0)-(10,0)
        ' against (5,-5)-(5,5) gives 50/100 = 0.5 for each, so the point is (5,0).
        Dim denominator = (Point4.X - Point3.X) * (Point1.Y - Point3.Y) - (Point4.Y - Point3.Y) * (Point1.X - Point3.X)
        Dim numerator = (Point4.Y - Point3.Y) * (Point2.X - Point1.X) - (Point4.X - Point3.X) * (Point2.Y - Point1.Y)

        ' Parallel segments make the divisor zero. The Double result is then infinite or NaN,
        ' every range test below fails, and (0,0) is returned.
        Dim r = denominator / numerator

        Dim numerator2 = (Point2.X - Point1.X) * (Point1.Y - Point3.Y) - (Point2.Y - Point1.Y) * (Point1.X - Point3.X)
        Dim denominator2 = (Point4.Y - Point3.Y) * (Point2.X - Point1.X) - (Point4.X - Point3.X) * (Point2.Y - Point1.Y)

        Dim s = numerator2 / denominator2

        If r >= 0 AndAlso r <= 1 AndAlso s >= 0 AndAlso s <= 1 Then
            Dim x_interSect = Point1.X + r * (Point2.X - Point1.X)
            Dim y_interSect = Point1.Y + r * (Point2.Y - Point1.Y)

            interSectPoint = New Point(CType(x_interSect, Integer), CType(y_interSect, Integer))
        End If
        ' (0,0) also serves as the "no crossing" value, so a real crossing at the origin cannot be
        ' told apart from none.
        Return interSectPoint
    End Function

    ''' <summary>
    ''' Returns True only when newNode lies inside the X and Y ranges of both edges, ends included.
    ''' Coordinates are rounded to whole numbers first.
    ''' </summary>
    Public Function InterSectingNodeCheck(edge1Start As Point, edge1End As Point, edge2Start As Point, edge2End As Point, newNode As Point) As Boolean

        ' this is for checking to see if it is a sharing node
        Dim x1, x2, x3, x4 As Integer
        Dim y1, y2, y3, y4 As Integer
        x1 = CType(edge1Start.X, Integer)
        y1 = CType(edge1Start.Y, Integer)
        x2 = CType(edge1End.X, Integer)
        y2 = CType(edge1End.Y, Integer)
        x3 = CType(edge2Start.X, Integer)
        y3 = CType(edge2Start.Y, Integer)
        x4 = CType(edge2End.X, Integer)
        y4 = CType(edge2End.Y, Integer)

        If (x1 > x2) Then
            If ((newNode.X > x1 Or newNode.X < x2)) Then
                Return False
            End If
        Else
            If (newNode.X < x1 Or newNode.X > x2) Then
                Return False
            End If
        End If

        If (x3 > x4) Then
            If ((newNode.X > x3 Or newNode.X < x4)) Then
                Return False
            End If
        Else
            If (newNode.X < x3 Or newNode.X > x4) Then
                Return False
            End If
        End If

        If (y1 > y2) Then
            If ((newNode.Y > y1 Or newNode.Y < y2)) Then
                Return False
            End If
        Else
            If (newNode.Y < y1 Or newNode.Y > y2) Then
                Return False
            End If
        End If

        If (y3 > y4) Then
            If ((newNode.Y > y3 Or newNode.Y < y4)) Then
                Return False
            End If
        Else
            If (newNode.Y < y3 Or newNode.Y > y4) Then
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Both ends are inclusive.
    ''' </summary>
    Public Function Between(ByVal value As Double, ByVal startvalue As Double, ByVal endvalue As Double) As Boolean
        If value >= startvalue And value <= endvalue Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function AddNode(ByVal NewNode As Node) As Boolean
        ' Add a new node to the graph.
        ' If there is a conflict (the node is already there), no node is added and the function returns FALSE, TRUE if it succeeds.

        If NewNode Is Nothing OrElse LN.Contains(NewNode) Then
            Return False
        Else
            AddHandler NewNode.ChangedXYZ, AddressOf Node_ChangedXYZ
            LN.Add(NewNode)
            ' Setting Saved raises GraphModified.
            Saved = False
            Return True
        End If
    End Function
    Public Overloads Function AddNode(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Node
        Dim NewNode As New Node(x, y, z)
        If AddNode(NewNode) Then
            Return NewNode
        Else
            Return Nothing
        End If
    End Function
    ' return newly added node if success, nothing if fail

    Public Overloads Function AddNode(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal isWayPoint As Boolean, ByVal roomNum As String, ByVal roomDesc As String) As Node
        Dim NewNode As New Node(x, y, z)
        NewNode.isWayPoint = isWayPoint
        NewNode.roomNumber = roomNum
        NewNode.roomDescription = roomDesc
        If AddNode(NewNode) Then
            Return NewNode
        Else
            Return Nothing
        End If
    End Function

    Public Function getArc(ByVal index As Integer) As Arc
        If LA.Item(index) IsNot Nothing Then
            Return CType(Arcs.Item(index), Arc)
        Else
            Return Nothing
        End If
    End Function

    Public Function getNode(ByVal x As String, ByVal y As String) As Node

        ' x and y are converted with the current culture, and text that is not a number throws.
        Dim MatchingPoint As New Node(CType(x, Double), CType(y, Double), 0)

        If LN.Contains(MatchingPoint) Then
            Return CType(LN.Item(LN.IndexOf(MatchingPoint)), Node)
        Else
            Dim NewX As String = FormatNumber(x, 12)
            Dim NewY As String = FormatNumber(y, 12)

            ' Falls back to matching at 12 decimal places, both as text and as rounded numbers.
            ' The first node in list order that matches wins, and Nothing means no match.
            For Each currentNode As Node In LN
                If NewX = currentNode.XTwelve AndAlso NewY = currentNode.YTwelve Then
                    Return currentNode
                End If
                If currentNode.X = CType(x, Double) AndAlso currentNode.Y = CType(y, Double) Then
                    Return currentNode
                End If
                If currentNode.X = CType(x, Double) OrElse Math.Round(currentNode.X, 12) = CType(x, Double) Then
                    If currentNode.Y = CType(y, Double) OrElse Math.Round(currentNode.Y, 12) = CType(y, Double) Then
                        Return currentNode
                    End If
                End If
                If currentNode.X = CType(x, Double) OrElse Math.Round(currentNode.X, 12) = Math.Round(CType(x, Double), 12) Then
                    If currentNode.Y = CType(y, Double) OrElse Math.Round(currentNode.Y, 12) = Math.Round(CType(y, Double), 12) Then
                        Return currentNode
                    End If
                End If
            Next

            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns positions in Arcs, not the arcs themselves, so the values go stale after any removal
    ''' from Arcs.
    ''' </summary>
    Public Function getArcsWithinRect(ByVal _rect As Rect) As List(Of Integer)
        Dim indexes As New List(Of Integer)
        For i = 0 To Me.LA.Count - 1
            Dim ar As Arc = CType(LA.Item(i), Arc)
            Dim sp As New Point(ar.StartNode.X, ar.StartNode.Y)
            Dim ep As New Point(ar.EndNode.X, ar.EndNode.Y)
            ' A Rect built from two corners is normalised, so arcs drawn in any direction give a
            ' valid box.
            Dim rect_ As New Rect(ar.StartNode.ToPoint, ar.EndNode.ToPoint)

            If rect_.IntersectsWith(_rect) Or _rect.IntersectsWith(rect_) Then
                indexes.Add(i)
            ElseIf _rect.Contains(sp) Or _rect.Contains(ep) Then
                indexes.Add(i)
            End If
        Next
        Return indexes
    End Function

    Public Overloads Function AddArc(ByVal NewArc As Arc, Optional ByVal doRaiseEvent As Boolean = True, Optional ByVal Passable As Boolean = True) As Boolean
        ' Add a new arc to the graph
        ' If the arc is incorrect (extremity nodes not in the graph 
        ' or the arc is already in the graph) the function returns False (no add)
        ' Otherwise the function adds the arc to the graph and returns True

        If IsNothing(NewArc) Then
            Return False
        ElseIf LA.Contains(NewArc) Then
            NewArc.Passable = Passable
            Me.Saved = False
            Return True
        ElseIf Not LN.Contains(NewArc.StartNode) OrElse Not LN.Contains(NewArc.EndNode) Then
            Trace.WriteLine("Cannot add an arc if one of its extremity nodes does not belong to the graph.")
            Return False
        Else
            NewArc.Passable = Passable
            LA.Add(NewArc)
            Saved = False
            Return True
        End If
    End Function
    Public Overloads Function AddArc(ByVal StartNode As Node, ByVal EndNode As Node, _
                                        ByVal Weight As Single, _
                                        Optional ByVal arcName As String = "", _
                                        Optional ByVal isTwoWay As Boolean = False, _
                                        Optional ByVal doRaiseEvent As Boolean = True, _
                                        Optional ByVal Passable As Boolean = True, _
                                        Optional ByVal Accessible As Boolean = True) As Arc
        ' Creates a new arc (if possible) and add it to the graph
        ' return the arc if it is possible, notefing elsewise
        If StartNode.Equals(EndNode) = False Then
            Dim NewArc As New Arc(StartNode, EndNode)
            NewArc.Weight = Weight
            NewArc.StreetName = arcName
            NewArc.isTwoWay = isTwoWay
            NewArc.isAccessible = Accessible

            ' arrayListModified is raised only when the arc was added or was already present.
            If AddArc(NewArc, doRaiseEvent, Passable) Then
                RaiseEvent arrayListModified()
                Return NewArc
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    Public Sub Add2Arcs(ByVal Node1 As Node, ByVal Node2 As Node, _
                            ByVal Weight As Single, _
                            Optional ByVal arcName As String = "", _
                            Optional ByVal isExtraArc As Boolean = False, _
                            Optional ByVal Passable As Boolean = True,
                            Optional ByVal Accessible As Boolean = True)
        ' Creates two directed arcs, one each way, both with isTwoWay True. If one fails, the
        ' other is still kept.
        Dim Arc1 As Arc = Me.AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
        Dim Arc2 As Arc = Me.AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)

        If IsNothing(Arc1) = False Then
            Arc1.isExtraArc = isExtraArc
        End If
        If IsNothing(Arc2) = False Then
            Arc2.isExtraArc = isExtraArc
        End If

        If IsNothing(Arc1) = False Then
            Arc1.oppositeArc = Arc2
        End If
        If IsNothing(Arc2) = False Then
            Arc2.oppositeArc = Arc1
        End If
    End Sub


    Public Function AddAndReturn2Arcs(ByVal Node1 As Node, ByVal Node2 As Node, _
                        ByVal Weight As Single, _
                        Optional ByVal arcName As String = "", _
                        Optional ByVal isExtraArc As Boolean = False, _
                        Optional ByVal Passable As Boolean = True,
                        Optional ByVal Accessible As Boolean = True) As Arc()
        Try
            ' If either AddArc returns Nothing (same node twice, or an endpoint not in the graph),
            ' the assignments below throw, the exception is swallowed and Nothing is returned. An
            ' arc already added by the first call stays in the graph.
            Dim Arc1 As Arc = Me.AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
            Dim Arc2 As Arc = Me.AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)

            Arc1.isExtraArc = isExtraArc
            Arc2.isExtraArc = isExtraArc

            Arc1.oppositeArc = Arc2
            Arc2.oppositeArc = Arc1

            Dim ArcArr As Arc() = {Arc1, Arc2}
            Return ArcArr
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    Public Function AddAndReturn2ArcsTest(ByVal Node1 As Node, ByVal Node2 As Node, _
                ByVal Weight As Single, _
                Optional ByVal arcName As String = "", _
                Optional ByVal isExtraArc As Boolean = False, _
                Optional ByVal Passable As Boolean = True,
                Optional ByVal Accessible As Boolean = True) As Arc()

        Dim Arc1 As Arc = Nothing
        Dim Arc2 As Arc = Nothing
        Try
            Arc1 = Me.AddArc(Node1, Node2, Weight, arcName, True, False, Passable, Accessible)
            Arc2 = Me.AddArc(Node2, Node1, Weight, arcName, True, False, Passable, Accessible)
            Arc1.isExtraArc = isExtraArc
            Arc2.isExtraArc = isExtraArc
            Arc1.oppositeArc = Arc2
            Arc2.oppositeArc = Arc1

            Dim ArcArr As Arc() = {Arc1, Arc2}
            Return ArcArr
        Catch ex As Exception
        End Try

        ' On failure the pair is returned anyway, with Nothing in place of any arc that was not
        ' created.
        Return New Arc() {Arc1, Arc2}

    End Function

    Public Function RemoveNode(ByVal NodeToRemove As Node) As Boolean
        ' Remove the node given in parameter
        ' Return TRUE if success, FALSE elsewise
        If NodeToRemove Is Nothing Then
            Return False
        Else
            Try
                Dim ArcItr As Arc
                ' Only the far end's arc list is changed here, because removing from
                ' NodeToRemove's own lists inside these loops would break the enumeration.
                ' NodeToRemove keeps its own arc lists.
                For Each ArcItr In NodeToRemove.IncomingArcs
                    ArcItr.StartNode.OutgoingArcs.Remove(ArcItr)
                    Me.LA.Remove(ArcItr)
                Next

                For Each ArcItr In NodeToRemove.OutgoingArcs
                    ArcItr.EndNode.IncomingArcs.Remove(ArcItr)
                    Me.LA.Remove(ArcItr)
                Next


                LN.Remove(NodeToRemove)
                RaiseEvent arrayListModified()
            Catch ex As Exception
                Return False
            End Try
            Saved = False
            Return True
        End If
    End Function

    Public Function RemoveArc(ByVal ArcToRemove As Arc, Optional ByVal AlsoDeleteOpositeArc As Boolean = True) As Boolean
        ' Remove an existing arc in the graph, in fact, the link between two nodes.
        ' Returns TRUE if success, FALSE elsewise 

        If ArcToRemove Is Nothing Then
            Return False
        Else
            ' Remove the arc on a reference level
            Try
                ' Clearing all four lists covers the arc whichever end it was registered on. These
                ' run even if the arc is not in Arcs, and the call still returns True.
                ArcToRemove.StartNode.OutgoingArcs.Remove(ArcToRemove)
                ArcToRemove.StartNode.IncomingArcs.Remove(ArcToRemove)
                ArcToRemove.EndNode.OutgoingArcs.Remove(ArcToRemove)
                ArcToRemove.EndNode.IncomingArcs.Remove(ArcToRemove)
                '----------------------------------------------------------------------------------------------------------
                If (AlsoDeleteOpositeArc) Then
                    If IsNothing(ArcToRemove.oppositeArc) = False Then
                        ArcToRemove.oppositeArc.StartNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                        ArcToRemove.oppositeArc.StartNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                        ArcToRemove.oppositeArc.EndNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                        ArcToRemove.oppositeArc.EndNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                        ArcToRemove.oppositeArc.StartNode.OutgoingArcs.Remove(ArcToRemove.oppositeArc)
                        ArcToRemove.oppositeArc.EndNode.IncomingArcs.Remove(ArcToRemove.oppositeArc)
                        LA.Remove(ArcToRemove.oppositeArc)
                    End If
                End If
                ArcToRemove.StartNode.OutgoingArcs.Remove(ArcToRemove)
                ArcToRemove.EndNode.IncomingArcs.Remove(ArcToRemove)
                LA.Remove(ArcToRemove)
            Catch ex As Exception
                Return False
            End Try
            Saved = False
            RaiseEvent arrayListModified()
            Return True
        End If
    End Function
    ' Returns TRUE if success, FALSE elsewise 

    Public Sub BoundingBox(ByVal MinPoint() As Double, ByVal MaxPoint() As Double)
        ' Return the bounding box of the graph under the following form:
        ' MinPoint(0) = Xmin, MinPoint(1) = Ymin, MinPoint(2) = Zmin
        ' MaxPoint(0) = Xmax, MaxPoint(1) = Ymax, MaxPoint(2) = Zmax
        Try
            ' An ArgumentException is only traced, so the caller gets no error and cannot assume
            ' the arrays were filled.
            Call Node.BoundingBox(Me.Nodes, MinPoint, MaxPoint)
        Catch Exc As ArgumentException
            Trace.WriteLine("Impossible to determine the bounding box for this graph." & vbLf & Exc.ToString())
        End Try
        Return
    End Sub

    Public Function ClosestNode(ByVal PtX As Double, ByVal PtY As Double, ByVal PtZ As Double, ByRef Distance As Double, ByVal IgnorePassableProperty As Boolean) As Node
        ' Return the closest node of the current graph from the point given in parameter.
        ' If IgnorePassableProperty is false, returns only nodes with property Passable = True
        Dim result As Node = Nothing
        ' -1 marks "nothing found yet". If no node qualifies, Distance comes back -1 and the
        ' result is Nothing. On equal distances the earlier node in the list is kept.
        Dim candidateDist As Double = -1

        Dim pt As New Point3D(PtX, PtY, PtZ)

        For Each CurNode As Node In LN
            If (IgnorePassableProperty OrElse CurNode.Passable) Then
                Dim CurNodeDist As Double = Point3D.DistanceBetween(CurNode.Position, pt)
                If candidateDist = -1 OrElse candidateDist > CurNodeDist Then
                    'newly found minimal distance
                    candidateDist = CurNodeDist
                    result = CurNode
                End If
            End If
        Next
        Distance = candidateDist
        Return result
    End Function

    Public Function SearchElevatorOrStaircase(ByVal sNode As Node) As Node
        Dim nearestStairNode As Node = Nothing
        Dim nearestElevatorNode As Node = Nothing

        Dim aStarAlg As New AStar(Me)
        Dim candidateDist As Double = -1
        For Each elevNode As Node In Elevators
            ' Elevators are tried first, and Stairs are searched only when no elevator is
            ' reachable, so a reachable elevator wins even if a stairway is nearer. The Elevators
            ' result is held in nearestStairNode and the Stairs result in nearestElevatorNode.
            If aStarAlg.SearchPath(sNode, elevNode) Then
                Dim descriptions() = aStarAlg.ResultInformation()
                ' descriptions(0) flags success and descriptions(2) is compared as the path cost.
                ' The same AStar object is reused for every target.
                If descriptions(0) = True Then  'a path was found
                    If candidateDist = -1 OrElse descriptions(2) < candidateDist Then
                        Dim pathnodes() As Node = aStarAlg.PathByNodes()
                        candidateDist = descriptions(2)
                        ' The last node of the path is the target, so this is elevNode itself.
                        nearestStairNode = pathnodes(pathnodes.Length - 1)
                    End If
                End If
            End If
        Next

        If IsNothing(nearestStairNode) Then
            For Each elevNode As Node In Stairs
                If aStarAlg.SearchPath(sNode, elevNode) Then
                    Dim descriptions() = aStarAlg.ResultInformation()
                    If descriptions(0) = True Then  'a path was found
                        If candidateDist = -1 OrElse descriptions(2) < candidateDist Then
                            Dim pathnodes() As Node = aStarAlg.PathByNodes()
                            candidateDist = descriptions(2)
                            nearestElevatorNode = pathnodes(pathnodes.Length - 1)
                        End If
                    End If
                End If
            Next
        End If

        'delete search algorithm object
        aStarAlg = Nothing

        If IsNothing(nearestElevatorNode) = False Then
            Return nearestElevatorNode
        ElseIf IsNothing(nearestStairNode) = False Then
            Return nearestStairNode
        Else
            Return Nothing
        End If
    End Function


    Public Function ClosestArc(ByVal PtX As Double, _
                                ByVal PtY As Double, _
                                ByVal PtZ As Double, _
                                ByRef Distance As Double, _
                                ByVal IgnorePassableProperty As Boolean) As Arc
        ' Return the closest arc of the current graph from the point given in parameter.
        ' If IgnorePassableProperty is false, returns only arcs with property Passable = True
        Dim result As Arc = Nothing
        ' As in ClosestNode, Distance is -1 and the result is Nothing when no arc qualifies, and
        ' ties keep the earlier arc.
        Dim candidateDist As Double = -1
        Dim pt As New Point3D(PtX, PtY, PtZ)
        For Each CurArc As Arc In LA
            If IgnorePassableProperty OrElse CurArc.Passable Then
                Dim proj As Point3D = Point3D.ProjectOnLine(pt, CurArc.StartNode.Position, CurArc.EndNode.Position)
                Dim CurArcDist As Double = Point3D.DistanceBetween(pt, proj)
                If candidateDist = -1 OrElse candidateDist > CurArcDist Then
                    'newly found minimal distance
                    candidateDist = CurArcDist
                    result = CurArc
                End If
            End If
        Next
        Distance = candidateDist
        Return result
    End Function

    Private Sub Graph_arrayListModified() Handles Me.arrayListModified
    End Sub

    Private Sub LA_ArrayListModified() Handles LA.ArrayListModified

    End Sub

    Private Sub LN_ArrayListModified() Handles LN.ArrayListModified
    End Sub

    Private Sub Node_ChangedXYZ()

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Clearing LN and LA also empties any list a caller got from Nodes or Arcs. After
                ' Dispose most members are Nothing, so further use throws.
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
        ' Set even when disposing is False.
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
