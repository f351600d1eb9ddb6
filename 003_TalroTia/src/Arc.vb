' A directed link of the graph between two nodes: it registers itself in their arc lists; its cost is length × weight.
<Serializable()>
Public Class Arc
    Private _StartNode As Node
    Private _EndNode As Node
    Private _Length As Double
    ''' <summary>
    ''' Cache flag for Length; each endpoint setter clears it, so the next read recomputes the
    ''' length.
    ''' </summary>
    Public LengthUpdated As Boolean = False
    Public Passable As Boolean = True
    ''' <summary>
    ''' Multiplies Length in Cost, the value AStar adds up; a weight of 2 makes an arc cost twice
    ''' its length.
    ''' </summary>
    Public Weight As Double = 1
    Public StreetName As String = ""
    Public isTwoWay As Boolean = False
    Public isExtraArc As Boolean = False
    Public isAccessible As Boolean = True
    Public oppositeArc As Arc
    Public LiftType As VerticalLiftTypes = VerticalLiftTypes.None
    Public ArcControl As Object

    Public Sub New(ByVal StartNode As Node, ByVal EndNode As Node)
        ' Going through the property setters registers the new arc in StartNode.OutgoingArcs and
        ' EndNode.IncomingArcs.
        Me.StartNode = StartNode
        Me.EndNode = EndNode
    End Sub

    Public Property StartNode As Node
        Get
            Return _StartNode
        End Get
        Set(ByVal value As Node)
            ' The arc leaves the old node's list before it joins the new one; assigning Nothing
            ' only detaches it.
            If _StartNode IsNot Nothing Then _StartNode.OutgoingArcs.Remove(Me)
            _StartNode = value
            If value IsNot Nothing Then value.OutgoingArcs.Add(Me)
            LengthUpdated = False
        End Set
    End Property

    Public Property EndNode As Node
        Get
            Return _EndNode
        End Get
        Set(ByVal value As Node)
            If _EndNode IsNot Nothing Then _EndNode.IncomingArcs.Remove(Me)
            _EndNode = value
            If value IsNot Nothing Then value.IncomingArcs.Add(Me)
            LengthUpdated = False
        End Set
    End Property

    Public ReadOnly Property Length As Double
        Get
            If Not LengthUpdated Then
                _Length = Node.EuclidianDistance(_StartNode, _EndNode)
                LengthUpdated = True
            End If
            Return _Length
        End Get
    End Property

    Public ReadOnly Property Cost As Double
        Get
            Return Weight * Length
        End Get
    End Property

    Public Overrides Function Equals(ByVal O As Object) As Boolean
        Dim A As Arc = TryCast(O, Arc)
        ' Arcs are equal when they join the same nodes in the same direction, whatever their
        ' weight or flags.
        Return A IsNot Nothing AndAlso Object.Equals(_StartNode, A._StartNode) AndAlso Object.Equals(_EndNode, A._EndNode)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Shifting the end node's hash by 5 keeps A-to-B and B-to-A from always hashing alike; a
        ' missing node counts as 0.
        Return If(_StartNode Is Nothing, 0, _StartNode.GetHashCode) Xor (If(_EndNode Is Nothing, 0, _EndNode.GetHashCode) << 5)
    End Function

    Public Overrides Function ToString() As String
        Return _StartNode.ToString & "-->" & _EndNode.ToString
    End Function
End Class
