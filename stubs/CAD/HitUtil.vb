' Stand-in for the CAD library's UnitPoint and HitUtil.OrthoPointD: snaps a line's end to the nearest multiple of an angle.
Namespace CAD
    Public Structure UnitPoint
        Public X As Double
        Public Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public NotInheritable Class HitUtil
        Public Shared Function OrthoPointD(ByVal basePoint As UnitPoint, ByVal point As UnitPoint, ByVal angleStep As Double) As UnitPoint
            Dim dx As Double = point.X - basePoint.X, dy As Double = point.Y - basePoint.Y
            Dim angle As Double = Math.Round(Math.Atan2(dy, dx) / (angleStep * Math.PI / 180)) * angleStep * Math.PI / 180
            Dim length As Double = dx * Math.Cos(angle) + dy * Math.Sin(angle)
            Return New UnitPoint(basePoint.X + length * Math.Cos(angle), basePoint.Y + length * Math.Sin(angle))
        End Function
    End Class
End Namespace
