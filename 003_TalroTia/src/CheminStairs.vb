''' <summary>
''' Holds a stair type, defaulting to entry stairs, and the array of nodes given to the constructor.
''' </summary>
Public Class CheminStairs
    Public StairType As StairTypes = StairTypes.EntryStairs
    Public Stairs() As Node

    Public Sub New(sType As StairTypes, Nodes() As Node)
        StairType = sType
        Stairs = Nodes
    End Sub

End Class
