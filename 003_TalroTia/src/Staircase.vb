''' <summary>
''' Serializable list of per-floor nodes for one staircase.
''' </summary>
<Serializable()>
Public Class Staircase
    Public FloorNodes As New List(Of FloorNode)

End Class
