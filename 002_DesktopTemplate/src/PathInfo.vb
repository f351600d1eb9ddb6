''' <summary>
''' Pairs a route's points with its directions as two string lists; the second constructor stores
''' the caller's own list references.
''' </summary>
Public Class PathInfo
    Public Property pathPoints As List(Of String) = New List(Of String)
    Public Property Directions As List(Of String) = New List(Of String)

    Public Sub New()

    End Sub
    Public Sub New(ByVal _pathPoints As List(Of String), ByVal _Directions As List(Of String))
        pathPoints = _pathPoints
        Directions = _Directions
    End Sub

End Class
