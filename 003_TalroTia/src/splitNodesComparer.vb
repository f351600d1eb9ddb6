''' <summary>
''' Pairs a Node with its distance from a start node. splitNodesComparer orders these pairs by
''' ascending distance when they are sorted.
''' </summary>
Public Class splitNodes
    Public N As Node
    Public distance As Double
    Public Sub New(ByVal newNode As Node, ByVal DistanceFromStartNode As Double)
        N = newNode
        distance = DistanceFromStartNode
    End Sub
End Class

Public Class splitNodesComparer
    Implements IComparer(Of splitNodes)

    Public Function Compare(ByVal p1 As splitNodes, ByVal p2 As splitNodes) As Integer Implements IComparer(Of splitNodes).Compare
        Return p1.distance.CompareTo(p2.distance)
    End Function
End Class
