' Stand-in for PolygonImageLib.PolyStar: a five-pointed star shape stretched to its box.
Namespace PolygonImageLib

    Public Class PolyStar
        Inherits Shape

        Private Shared ReadOnly Star As Geometry = MakeStar()

        Public Sub New()
            Stretch = Stretch.Uniform
        End Sub

        Protected Overrides ReadOnly Property DefiningGeometry As Geometry
            Get
                Return Star
            End Get
        End Property

        Private Shared Function MakeStar() As Geometry
            Dim points As New PointCollection
            For i = 0 To 9
                Dim r = If(i Mod 2 = 0, 50, 19), a = Math.PI * (i / 5.0 - 0.5)
                points.Add(New Point(50 + r * Math.Cos(a), 50 + r * Math.Sin(a)))
            Next
            Dim figure As New PathFigure(points(0), {New PolyLineSegment(points, True)}, True)
            Dim star As New PathGeometry({figure})
            star.Freeze()
            Return star
        End Function
    End Class

End Namespace
