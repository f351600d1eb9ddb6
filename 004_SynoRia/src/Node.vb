''' <summary>
''' A graph vertex for an indoor map: it holds a 3D position, incoming and outgoing Arc lists, and
''' room, point-of-interest, elevator, staircase, kiosk, department and group data. Arcs are
''' expected to appear on both ends, in the start node's outgoing list and the end node's incoming
''' list, and Isolate and the Untie methods remove them from both sides together. Changing Position
''' or Passable is pushed out to every attached arc, so moving a node or blocking it affects the
''' arcs that touch it. Equals and GetHashCode both go through Position, so two separate Node
''' objects at the same point count as equal in list lookups and in the duplicate removal that the
''' arc getters do. The AssocFloorNode setter takes a FloorNode, a point string or a Node, turns
''' each into a FloorNode and collects it in AssocFloorNodes.
''' </summary>
<Serializable()>
Public Class Node
    ''' <summary>
    ''' ChangeXYZ raises this before it replaces Position, so a handler still reads the old
    ''' coordinates.
    ''' </summary>
    Public Event ChangedXYZ()

    Public isZoomed As Boolean = False
    Private _isWayPoint As Boolean = False
    Private _roomNumber As String = ""
    Private _roomDescription As String = ""

    Private _Position As Point3D
    Private _Passable As Boolean
    Private _IncomingArcs As ArrayList
    Private _OutgoingArcs As ArrayList
    Public ID As String = ""
    Private _PoiCategoryName As String = ""
    'this is a generalization of floor node:
    Public _AssocFloorNode As FloorNode = Nothing
    Public AssocFloorNodeString As String = ""
    ''' <summary>
    ''' Every FloorNode set through AssocFloorNode is appended here if Contains does not find it
    ''' already, so the list only grows through that setter.
    ''' </summary>
    Private _AssocFloorNodes As New List(Of FloorNode)
    Private _isElevator As Boolean = False
    Private _isStaircase As Boolean = False
    Public isExtraNode As Boolean = False
    Private _Departments As String()
    Private _Groups As String()
    Private _IsKiosk As Boolean = False
    Public isAccessible As Boolean = True

    Public IsBuildingEntrance As String = ""

    Public trueX As String = ""
    Public trueY As String = ""
    Public FloorNumber As Integer?

    Public ReadOnly Property DisplayName As String
        Get
            Return Me.Position.ToString
        End Get
    End Property

    Public Property AssocFloorNodes As List(Of FloorNode)
        Get
            Return _AssocFloorNodes
        End Get
        Set(value As List(Of FloorNode))
            ' The message box is only a warning; the Nothing or empty list is still stored, and
            ' the AssocFloorNode setter later calls Contains and Add on whatever is stored here.
            If IsNothing(value) OrElse value.Count = 0 Then
                MsgBox("Setting [Node].AssocFloorNodes == Nothing!!")
            End If
            _AssocFloorNodes = value
        End Set
    End Property

    Public Property IsKiosk As Boolean
        Get
            Return _IsKiosk
        End Get
        Set(value As Boolean)
            _IsKiosk = value
        End Set
    End Property

    Public Property Departments() As String()
        Get
            Return _Departments
        End Get
        Set(ByVal value As String())
            _Departments = value
        End Set
    End Property

    Public Property Groups() As String()
        Get
            Return _Groups
        End Get
        Set(ByVal value As String())
            _Groups = value
        End Set
    End Property

    Public ReadOnly Property AllowPassThrough As Boolean
        Get
            Return Not _isWayPoint
        End Get
    End Property

    ''' <summary>
    ''' Typed Object so that one property can take three input kinds; a value of any other type,
    ''' including Nothing, matches no TypeOf test and leaves both fields unchanged.
    ''' </summary>
    Public Property AssocFloorNode As Object
        Get
            Return _AssocFloorNode
        End Get
        Set(value As Object)
            If TypeOf value Is FloorNode Then
                _AssocFloorNode = value
                If Not IsNothing(_AssocFloorNode) Then
                    If Not Me.AssocFloorNodes.Contains(_AssocFloorNode) Then
                        Me.AssocFloorNodes.Add(_AssocFloorNode)
                    End If
                End If
                Exit Property
            End If
            If TypeOf value Is String Then
                ' Each comma-separated piece must parse on its own as a Point3D. Pieces whose
                ' parse returns Nothing are skipped, and _AssocFloorNode ends up holding the floor
                ' node of the last piece that parsed, while all of them are added to the list.
                If value.ToString.Contains(",") Then
                    Dim points() As String = value.Split(",")
                    For i As Integer = 0 To points.Length - 1
                        Dim pt As Point3D = Point3D.FromString(points(i))
                        If Not IsNothing(pt) Then
                            ' The new FloorNode's floor comes from the parsed Z, and it wraps a
                            ' fresh Node at that point, not this node.
                            _AssocFloorNode = New FloorNode(pt.Z, New Node(pt.X, pt.Y, pt.Z))
                            If Not IsNothing(_AssocFloorNode) Then
                                If Not Me.AssocFloorNodes.Contains(_AssocFloorNode) Then
                                    Me.AssocFloorNodes.Add(_AssocFloorNode)
                                End If
                            End If
                        End If
                    Next
                    Exit Property
                End If
                Dim p As Point3D = Point3D.FromString(value)
                If Not IsNothing(p) Then
                    _AssocFloorNode = New FloorNode(p.Z, New Node(p.X, p.Y, p.Z))
                    If Not IsNothing(_AssocFloorNode) Then
                        If Not Me.AssocFloorNodes.Contains(_AssocFloorNode) Then
                            Me.AssocFloorNodes.Add(_AssocFloorNode)
                        End If
                    End If
                End If
                Exit Property
            End If
            If TypeOf value Is Node Then
                ' Late-bound access to value.Position; the given Node itself is wrapped, with its
                ' Z used as the floor.
                _AssocFloorNode = New FloorNode(value.Position.Z, value)
                If Not IsNothing(_AssocFloorNode) Then
                    If Not Me.AssocFloorNodes.Contains(_AssocFloorNode) Then
                        Me.AssocFloorNodes.Add(_AssocFloorNode)
                    End If
                End If
                Exit Property
            End If
        End Set
    End Property

    Public Property isElevator As Boolean
        Get
            Return _isElevator
        End Get
        Set(value As Boolean)
            _isElevator = value
        End Set
    End Property

    Public Property isStaircase As Boolean
        Get
            Return _isStaircase
        End Get
        Set(value As Boolean)
            _isStaircase = value
        End Set
    End Property

    ''' <summary>
    ''' A new node is passable and has empty arc lists; all other fields keep their declared
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal PositionX As Double, ByVal PositionY As Double, ByVal PositionZ As Double)
        Me._Position = New Point3D(PositionX, PositionY, PositionZ)
        Me._Passable = True
        Me._IncomingArcs = New ArrayList
        Me._OutgoingArcs = New ArrayList
    End Sub

    Public Property PoiCategoryName As String
        Get
            Return Me._PoiCategoryName
        End Get
        Set(value As String)
            Me._PoiCategoryName = value
        End Set
    End Property

    Public Property roomDescription As String
        Get
            Return Me._roomDescription
        End Get
        Set(value As String)
            Me._roomDescription = value
        End Set
    End Property

    Public Property roomNumber As String
        Get
            Return Me._roomNumber
        End Get
        Set(value As String)
            Me._roomNumber = value
        End Set
    End Property


    Public Property isWayPoint As Boolean
        Get
            Return Me._isWayPoint
        End Get
        Set(value As Boolean)
            Me._isWayPoint = value
        End Set
    End Property

    Public ReadOnly Property IncomingArcs As IList
        Get
            ' Reading this property changes the list: it removes arcs that Equals reports as
            ' duplicates. For [A, A2] with A equal to A2, i=1 meets j=0 and index 1 is removed, so
            ' the earliest copy stays. The For bounds are fixed when each loop starts, which is
            ' why the Count checks guard against indexes past the shrunken end. Code that reads
            ' _IncomingArcs directly skips this step.
            For i As Integer = _IncomingArcs.Count - 1 To 0 Step -1
                For j As Integer = _IncomingArcs.Count - 1 To 0 Step -1
                    If i <> j AndAlso i < _IncomingArcs.Count AndAlso j < _IncomingArcs.Count AndAlso _IncomingArcs(i).Equals(_IncomingArcs(j)) Then
                        _IncomingArcs.RemoveAt(i)
                    End If
                Next j
            Next
            Return Me._IncomingArcs
        End Get
    End Property
    Public ReadOnly Property OutgoingArcs As IList
        Get
            ' Same in-place duplicate removal as IncomingArcs, keeping the earliest copy of each
            ' arc.
            For i As Integer = _OutgoingArcs.Count - 1 To 0 Step -1
                For j As Integer = _OutgoingArcs.Count - 1 To 0 Step -1
                    If i <> j AndAlso i < _OutgoingArcs.Count AndAlso j < _OutgoingArcs.Count AndAlso _OutgoingArcs(i).Equals(_OutgoingArcs(j)) Then
                        _OutgoingArcs.RemoveAt(i)
                    End If
                Next j
            Next
            Return Me._OutgoingArcs
        End Get
    End Property


    Public Property Passable() As Boolean
        Get
            Return (Me._Passable)
        End Get
        Set(ByVal V As Boolean)
            ' Passable is copied to every attached arc before the node's own flag is stored, so
            ' blocking a node blocks travel into and out of it.
            For Each A As Arc In Me._IncomingArcs
                A.Passable = V
            Next
            For Each A As Arc In Me._OutgoingArcs
                A.Passable = V
            Next
            Me._Passable = V
        End Set
    End Property

    Public ReadOnly Property X As Double
        Get
            Return (Me.Position.X)
        End Get
    End Property
    Public ReadOnly Property Y As Double
        Get
            Return (Me.Position.Y)
        End Get
    End Property
    Public ReadOnly Property Z As Double
        Get
            Return (Me.Position.Z)
        End Get
    End Property
    Public ReadOnly Property XTwelve As String
        Get
            Return (Me.Position.XTwelve)
        End Get
    End Property
    Public ReadOnly Property YTwelve As String
        Get
            Return (Me.Position.YTwelve)
        End Get
    End Property

    ''' <summary>
    ''' Goes through the Position setter so attached arcs are flagged as well, and returns Me so
    ''' calls can be chained.
    ''' </summary>
    Public Function ChangeXYZ(ByVal PositionX As Double, ByVal PositionY As Double, ByVal PositionZ As Double) As Node

        RaiseEvent ChangedXYZ()

        Me.Position = New Point3D(PositionX, PositionY, PositionZ)
        Return (Me)
    End Function
    Public Property Position() As Point3D
        Get
            Return (Me._Position)
        End Get
        Set(ByVal V As Point3D)
            ' A Nothing position is only traced; the loops below still run and Nothing is stored.
            If V Is Nothing Then Trace.WriteLine("ArgumentNullException")
            For Each A As Arc In Me._IncomingArcs
                ' Marks each arc touching this node as having a length that is no longer up to
                ' date after the move.
                A.LengthUpdated = False
            Next
            For Each A As Arc In Me._OutgoingArcs
                A.LengthUpdated = False
            Next
            Me._Position = V
        End Set
    End Property

    Public ReadOnly Property AccessibleNodes() As Node()
        Get
            Dim NodesGroup(Me._OutgoingArcs.Count - 1) As Node
            Dim Index As Integer = 0
            For Each SomeOutgoingArc As Arc In Me.OutgoingArcs
                NodesGroup(Index) = SomeOutgoingArc.EndNode
                Index += 1
            Next
            Return (NodesGroup)
        End Get
    End Property

    Public ReadOnly Property AccessingNodes() As Node()
        Get
            ' Reading IncomingArcs here removes duplicates before the array is sized, so the array
            ' length matches the number of arcs the loop visits.
            Dim NodesGroup(Me.IncomingArcs.Count - 1) As Node
            Dim Index As Integer = 0
            For Each SomeIncomingArc As Arc In Me.IncomingArcs
                NodesGroup(Index) = SomeIncomingArc.StartNode
                Index += 1
            Next
            Return (NodesGroup)
        End Get
    End Property

    Public ReadOnly Property Molecule() As Node()
        Get
            ' Upper bound out+in gives out+in+1 slots: slot 0 is this node, then the end nodes of
            ' outgoing arcs, then the start nodes of incoming arcs. With 2 outgoing and 1 incoming
            ' arc the array has 4 entries, and a neighbour linked both ways appears twice.
            Dim NodesGroup(Me.OutgoingArcs.Count + Me.IncomingArcs.Count) As Node
            NodesGroup(0) = Me

            Dim Index As Integer = 1

            For Each SomeOutgoingArc As Arc In Me.OutgoingArcs
                NodesGroup(Index) = SomeOutgoingArc.EndNode
                Index += 1
            Next

            For Each SomeIncomingArc As Arc In Me.IncomingArcs
                NodesGroup(Index) = SomeIncomingArc.StartNode
                Index += 1
            Next

            Return (NodesGroup)
        End Get
    End Property

    ''' <summary>
    ''' Detaches the node from the graph on both sides; the node keeps its own data and position.
    ''' </summary>
    Public Sub Isolate()
        Me.UntieIncomingArcs()
        Me.UntieOutgoingArcs()
    End Sub

    Public Sub UntieIncomingArcs()
        ' Each arc is removed from the other node's outgoing list, which uses ArrayList.Remove and
        ' so Equals, before this side is cleared.
        For Each SomeIncomingArc As Arc In Me._IncomingArcs
            SomeIncomingArc.StartNode.OutgoingArcs.Remove(SomeIncomingArc)
        Next
        Me._IncomingArcs.Clear()
    End Sub
    Public Sub UntieOutgoingArcs()
        ' Mirror of UntieIncomingArcs: each arc is dropped from its end node's incoming list, then
        ' this list is cleared.
        For Each SomeOutgoingArc As Arc In Me._OutgoingArcs
            SomeOutgoingArc.EndNode.IncomingArcs.Remove(SomeOutgoingArc)
        Next
        Me._OutgoingArcs.Clear()
    End Sub

    ''' <summary>
    ''' Matches by reference with Is, not Node.Equals, so another node at the same position does not
    ''' match. Returns the first match, or Nothing when there is none or N is Nothing.
    ''' </summary>
    Public Function ArcGoingTo(ByVal N As Node) As Arc
        If N Is Nothing Then Trace.WriteLine("ArgumentNullException") : Return (Nothing)
        For Each SomeOutgoingArc As Arc In Me._OutgoingArcs
            If SomeOutgoingArc.EndNode Is N Then Return (SomeOutgoingArc)
        Next
        Return (Nothing)
    End Function
    Public Function ArcComingFrom(ByVal N As Node) As Arc
        If N Is Nothing Then Trace.WriteLine("ArgumentNullException") : Return (Nothing)
        For Each SomeIncomingArc As Arc In Me._IncomingArcs
            If SomeIncomingArc.StartNode Is N Then Return (SomeIncomingArc)
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Flags every attached arc's length as out of date, the same work the Position setter does
    ''' before it stores a new point.
    ''' </summary>
    Private Sub Invalidate()
        For Each SomeIncomingArc As Arc In Me._IncomingArcs
            SomeIncomingArc.LengthUpdated = False
        Next
        For Each SomeOutgoingArc As Arc In Me._OutgoingArcs
            SomeOutgoingArc.LengthUpdated = False
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return _Position.ToString
    End Function

    Public Function ToString2() As String
        ' For X=1.5, Y=2 and FloorNumber 3 this gives "{1.5;2;3}". Z is left out, and an empty
        ' FloorNumber prints as nothing between the last ";" and "}".
        Return "{" & Me.Position.X & ";" & Me.Position.Y & ";" & FloorNumber.ToString & "}"
    End Function

    Public Overrides Function Equals(ByVal O As Object) As Boolean
        ' CType returns Nothing for a Nothing argument, giving False; any other non-Node argument
        ' makes CType throw instead of returning False.
        Dim N As Node = CType(O, Node)
        If N Is Nothing Then Return (False)
        Return (Me.Position.Equals(N.Position))
    End Function

    ''' <summary>
    ''' Compares only X and Y, ignoring Z, and accepts a match after rounding to 12 decimals.
    ''' 0.1+0.2 against 0.3 fails the exact test but passes the last one, because both round to 0.3.
    ''' The argument must be a non-Nothing Node.
    ''' </summary>
    Public Function EqualsEx(ByVal O As Object) As Boolean
        Dim N As Node = CType(O, Node)
        If N.X = Me.X AndAlso N.Y = Me.Y Then Return (True)
        If (N.X = Me.X OrElse Math.Round(N.X, 12) = Me.X) AndAlso (N.Y = Me.Y OrElse Math.Round(N.Y, 12) = Me.Y) Then Return (True)
        If (N.X = Me.X OrElse Math.Round(N.X, 12) = Math.Round(Me.X, 12)) AndAlso (N.Y = Me.Y OrElse Math.Round(N.Y, 12) = Math.Round(Me.Y, 12)) Then Return (True)
        Return (False)
    End Function

    Public Function isGreaterThan(ByVal O As Object) As Boolean
        Dim N As Node = CType(O, Node)
        If N Is Nothing Then
            Trace.WriteLine("Type Nothing cannot be compared with type " & Convert.ToString(Me.GetType) & " !")
            Return (False)
        End If
        ' Strict in both axes, so it is not a total order: (1,5) and (2,3) are each not greater
        ' than the other.
        Return (Me.Position.X > N.Position.X AndAlso Me.Position.Y > N.Position.Y)
    End Function

    Public Function Clone() As Object
        ' The clone shares the same arc list objects, so adding or removing an arc on either node
        ' changes both. ID, room fields, flags and floor nodes other than AssocFloorNodeString are
        ' not copied.
        Return (New Node(Me.X, Me.Y, Me.Z) With {._OutgoingArcs = Me._OutgoingArcs, ._IncomingArcs = Me._IncomingArcs, ._Passable = Me._Passable, .Departments = Me._Departments, .Groups = Me._Groups, .AssocFloorNodeString = Me.AssocFloorNodeString})
    End Function
    'get_hashcode that is based on _Position.GetHashCode
    Public Overrides Function GetHashCode() As Integer
        ' Delegates to Position just as Equals does, so nodes that Equals treats as equal also
        ' hash the same way.
        Return _Position.GetHashCode
    End Function
    Public Shared Function EuclidianDistance(ByVal N1 As Node, ByVal N2 As Node) As Double
        ' A 3D distance that includes the Z difference: (0,0,0) to (3,4,0) gives 5.
        Return (Math.Sqrt(Node.SquareEuclidianDistance(N1, N2)))
    End Function
    Public Shared Function SquareEuclidianDistance(ByVal N1 As Node, ByVal N2 As Node) As Double
        ' Return Nothing in a Double function yields 0, so a missing node gives a distance of 0
        ' rather than an error.
        If N1 Is Nothing OrElse N2 Is Nothing Then Trace.WriteLine("ArgumentNullException") : Return (Nothing)
        Dim DiffX As Double = N1.Position.X - N2.Position.X
        Dim DiffY As Double = N1.Position.Y - N2.Position.Y
        Dim DiffZ As Double = N1.Position.Z - N2.Position.Z
        Return (DiffX * DiffX + DiffY * DiffY + DiffZ * DiffZ)
    End Function
    ''' <summary>
    ''' Sum of absolute axis differences: (0,0,0) to (3,4,1) gives 8. A Nothing node gives 0.
    ''' </summary>
    Public Shared Function ManhattanDistance(ByVal N1 As Node, ByVal N2 As Node) As Double
        If N1 Is Nothing OrElse N2 Is Nothing Then Trace.WriteLine("ArgumentNullException") : Return (Nothing)
        Dim DiffX As Double = N1.Position.X - N2.Position.X
        Dim DiffY As Double = N1.Position.Y - N2.Position.Y
        Dim DiffZ As Double = N1.Position.Z - N2.Position.Z
        Return (Math.Abs(DiffX) + Math.Abs(DiffY) + Math.Abs(DiffZ))
    End Function
    ''' <summary>
    ''' Largest single-axis difference: (0,0,0) to (3,4,1) gives 4. A Nothing node gives 0.
    ''' </summary>
    Public Shared Function MaxDistanceAlongAxis(ByVal N1 As Node, ByVal N2 As Node) As Double
        If N1 Is Nothing OrElse N2 Is Nothing Then Trace.WriteLine("ArgumentNullException") : Return (Nothing)
        Dim DiffX As Double = Math.Abs(N1.Position.X - N2.Position.X)
        Dim DiffY As Double = Math.Abs(N1.Position.Y - N2.Position.Y)
        Dim DiffZ As Double = Math.Abs(N1.Position.Z - N2.Position.Z)
        Return (Math.Max(DiffX, Math.Max(DiffY, DiffZ)))
    End Function
    Public Shared Sub BoundingBox(ByVal NodesGroup As IList, ByRef MinPoint() As Double, ByRef MaxPoint() As Double)
        ' An empty list, or a first element that is Nothing or not a Node, returns early and
        ' leaves MinPoint and MaxPoint as the caller passed them.
        If NodesGroup.Count = 0 Then Trace.WriteLine("The list of nodes is empty.") : Return
        Dim N As Node = TryCast(NodesGroup(0), Node)
        If N Is Nothing Then Trace.WriteLine("The list must only contain elements of type Node.") : Return
        Dim NumberOfDimensions As Integer = 3
        ReDim MinPoint(NumberOfDimensions - 1)
        ReDim MaxPoint(NumberOfDimensions - 1)
        For I As Integer = 0 To NumberOfDimensions - 1
            ' Seeds both MaxPoint(I) and MinPoint(I) with the first node's coordinate on axis I,
            ' with Position indexed by dimension 0 to 2.
            MinPoint(I) = InlineAssignHelper(MaxPoint(I), N.Position(I))
        Next
        ' Later Nothing entries are skipped, but each element is cast to Node, so the list may
        ' hold only Node or Nothing.
        For Each SomeNode As Node In NodesGroup
            If IsNothing(SomeNode) Then Continue For
            For I As Integer = 0 To NumberOfDimensions - 1
                If MinPoint(I) > SomeNode.Position(I) Then MinPoint(I) = SomeNode.Position(I)
                If MaxPoint(I) < SomeNode.Position(I) Then MaxPoint(I) = SomeNode.Position(I)
            Next
        Next
    End Sub
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

#Region "Printing"
    Public Function PrintData2(ByVal Indents As Integer) As String
        Dim Separator As String = StrDup(Indents, ControlChars.Tab)
        ' Any field whose value is Nothing makes ToString throw; Resume Next moves on, so that
        ' field's line is dropped and the dump carries on.
        On Error Resume Next
        Dim Result As String = ""
        ' GetFields returns only public fields, so the private position and arc lists are added by
        ' hand below.
        For Each Item As System.Reflection.FieldInfo In Me.GetType.GetFields
            Result = Result & Separator & Item.Name & ": " & Item.GetValue(Me).ToString & vbCrLf
        Next
        Result = Result & Separator & "_Position: " & Me._Position.ToString & vbCrLf
        Result = Result & Separator & "_IncomingArcs.Count: " & Me._IncomingArcs.Count & vbCrLf
        Result = Result & Separator & "_OutgoingArcs.Count: " & Me._OutgoingArcs.Count & vbCrLf
        Return (Result)
    End Function

    Public Function PrintData() As String
        Dim Result As String = ""
        For Each Item As System.Reflection.FieldInfo In Me.GetType.GetFields
            ' Convert.ToString turns Nothing into an empty string, so this version needs no error
            ' handling.
            Result &= Item.Name & ": " & Convert.ToString(Item.GetValue(Me)) & vbCrLf
        Next
        Return (Result)
    End Function
#End Region

#Region "Explicit conversion between a point and a node"
    Public Function ToPoint() As Windows.Point
        ' The Z coordinate is dropped; FromPoint below puts a node on Z = 0.
        Return (New Windows.Point(Me._Position.X, Me._Position.Y))
    End Function
    Public Shared Function FromPoint(ByVal pnt As Windows.Point) As Node
        Return (New Node(pnt.X, pnt.Y, 0))
    End Function
#End Region

    Private _IsPointBound As Boolean = False
    Public Property IsPointBound As Boolean
        Get
            Return _IsPointBound
        End Get
        Set(value As Boolean)
            _IsPointBound = value
            ' Also sets the flag on the current Position object, so Position must be set before
            ' this is.
            Position.IsPointBound = value
        End Set
    End Property

    Private _Point As Windows.Point
    Public Overloads Property xPoint As Windows.Point
        Get
            Return _Point
        End Get
        Set(value As Windows.Point)
            _Point = value

            ' The point is always stored, but the node moves only when it is not the origin and
            ' neither coordinate is NaN. A move keeps the current Z and goes through ChangeXYZ,
            ' which raises ChangedXYZ and flags the attached arcs.
            If Not IsNothing(value) AndAlso Not value.Equals(New Windows.Point(0, 0)) AndAlso Not Double.IsNaN(value.X) AndAlso Not Double.IsNaN(value.Y) Then
                ChangeXYZ(value.X, value.Y, Position.Z)
            End If
        End Set
    End Property

End Class
