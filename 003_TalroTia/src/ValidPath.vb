' Holds a path as an array of Node values together with its cost.
Imports UIControls

Public Class ValidPath
    Public Chemin As Node()
    Public Cost As Double

    Public Sub New()
    End Sub

    Public Sub New(_chemin As Node(), _cost As Double)
        Chemin = _chemin
        Cost = _cost
    End Sub

End Class
