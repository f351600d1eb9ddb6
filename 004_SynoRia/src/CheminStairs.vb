''' <summary>
''' Holds a stair type, defaulting to EntryStairs, together with its array of nodes.
''' </summary>
Public Class CheminStairs
    Public StairType As StairTypes = StairTypes.EntryStairs
    Public Stairs() As Node

    Public Sub New(ByVal sType As StairTypes, ByVal Nodes() As Node)
        Me.StairType = sType
        Me.Stairs = Nodes
    End Sub


End Class
