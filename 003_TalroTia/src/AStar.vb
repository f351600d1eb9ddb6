' A* search over a Graph: the cheapest route by arc cost (length × weight) through passable arcs and nodes, Euclidean distance as the estimate.
Public Class AStar
    Private _Graph As Graph
    Private _PathByArcs() As Arc
    Private _PathByNodes() As Node
    Private _Cost As Double

    Public Sub New(ByVal G As Graph)
        _Graph = G
    End Sub

    Public Function SearchPath(ByVal NDepart As Node, ByVal NArrivee As Node) As Boolean
        ' Results are cleared first, so a failed search leaves Nothing and cost 0 in
        ' ResultInformation.
        _PathByArcs = Nothing : _PathByNodes = Nothing : _Cost = 0
        If NDepart Is Nothing OrElse NArrivee Is Nothing Then Return False
        ' Couts holds the best cost found so far from the start, and Via holds the arc that
        ' reached each node at that cost.
        Dim Couts As New Dictionary(Of Node, Double) From {{NDepart, 0}}
        Dim Via As New Dictionary(Of Node, Arc)
        Dim Ouverts As New List(Of Node) From {NDepart}
        Dim Fermes As New HashSet(Of Node)
        Do While Ouverts.Count > 0
            ' The open node with the least cost plus straight-line estimate is found by sorting
            ' the whole list each step; on a tie the node added earlier wins.
            Dim N As Node = Ouverts.OrderBy(Function(x) Couts(x) + Node.EuclidianDistance(x, NArrivee)).First
            If N.Equals(NArrivee) Then
                Dim Chemin As New List(Of Arc)
                ' Walks Via back from the arrival; the start has no entry, so the walk stops
                ' there, and when start and arrival are the same node the path is that node alone
                ' at cost 0.
                Do While Via.ContainsKey(N)
                    Chemin.Insert(0, Via(N))
                    N = Via(N).StartNode
                Loop
                _PathByArcs = Chemin.ToArray
                _PathByNodes = {NDepart}.Concat(Chemin.Select(Function(a) a.EndNode)).ToArray
                _Cost = Couts(NArrivee)
                Return True
            End If
            Ouverts.Remove(N)
            Fermes.Add(N)
            ' Nodes that bar pass-through are closed without being expanded, so they can end a
            ' route but never lie inside one; the start is exempt.
            If Not N.Equals(NDepart) AndAlso Not N.AllowPassThrough Then Continue Do
            For Each A As Arc In N.OutgoingArcs
                If Not A.Passable OrElse Not A.EndNode.Passable OrElse Fermes.Contains(A.EndNode) Then Continue For
                ' Example: Couts(N) = 3 and an arc of length 5 and weight 2 give 13.
                Dim Cout As Double = Couts(N) + A.Cost
                If Not Couts.ContainsKey(A.EndNode) OrElse Cout < Couts(A.EndNode) Then
                    Couts(A.EndNode) = Cout
                    Via(A.EndNode) = A
                    If Not Ouverts.Contains(A.EndNode) Then Ouverts.Add(A.EndNode)
                End If
            Next
        Loop
        Return False
    End Function

    Public ReadOnly Property PathByNodes As Node()
        Get
            Return _PathByNodes
        End Get
    End Property

    Public ReadOnly Property PathByArcs As Arc()
        Get
            Return _PathByArcs
        End Get
    End Property

    Public ReadOnly Property ResultInformation As Object()
        Get
            Return {_PathByNodes IsNot Nothing, If(_PathByArcs Is Nothing, 0, _PathByArcs.Length), _Cost}
        End Get
    End Property
End Class
