' The graph's own 3-D point: a node's position, written and read as "{X;Y;Z}", with distance and projection helpers.
<Serializable()>
Public Class Point3D
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public IsPointBound As Boolean = False

    Public Sub New(ByVal PositionX As Double, ByVal PositionY As Double, ByVal PositionZ As Double)
        X = PositionX
        Y = PositionY
        Z = PositionZ
    End Sub

    Default Public Property Item(ByVal Index As Integer) As Double
        Get
            ' Any index other than 0 or 1 reads Z, so the property never throws: for example,
            ' Item(5) gives Z.
            Return If(Index = 0, X, If(Index = 1, Y, Z))
        End Get
        Set(ByVal value As Double)
            ' Any index other than 0 or 1 writes Z.
            If Index = 0 Then X = value Else If Index = 1 Then Y = value Else Z = value
        End Set
    End Property

    Public ReadOnly Property XTwelve As String
        Get
            ' FormatNumber gives 12 digits after the decimal point and uses the regional settings,
            ' so 1.5 gives "1.500000000000".
            Return FormatNumber(X, 12)
        End Get
    End Property
    Public ReadOnly Property YTwelve As String
        Get
            Return FormatNumber(Y, 12)
        End Get
    End Property

    Public Shared Function DistanceBetween(ByVal P1 As Point3D, ByVal P2 As Point3D) As Double
        ' Plain Euclidean distance over all three axes: (0,0,0) to (3,4,0) gives 5.
        Return Math.Sqrt((P1.X - P2.X) ^ 2 + (P1.Y - P2.Y) ^ 2 + (P1.Z - P2.Z) ^ 2)
    End Function

    Public Shared Function ProjectOnLine(ByVal Pt As Point3D, ByVal P1 As Point3D, ByVal P2 As Point3D) As Point3D
        Dim dx As Double = P2.X - P1.X, dy As Double = P2.Y - P1.Y, dz As Double = P2.Z - P1.Z
        Dim len2 As Double = dx * dx + dy * dy + dz * dz
        If len2 = 0 Then Return New Point3D(P1.X, P1.Y, P1.Z)
        ' t is the fraction along P1 to P2 and is clamped to 0..1, so the result stays on the
        ' segment: with P1 (0,0,0), P2 (10,0,0) and Pt (4,5,0), t is 0.4 and gives (4,0,0); Pt
        ' (15,3,0) gives t 1.5, clamped to 1, and so (10,0,0).
        Dim t As Double = Math.Max(0, Math.Min(1, ((Pt.X - P1.X) * dx + (Pt.Y - P1.Y) * dy + (Pt.Z - P1.Z) * dz) / len2))
        Return New Point3D(P1.X + t * dx, P1.Y + t * dy, P1.Z + t * dz)
    End Function

    Public Shared Function FromString(ByVal S As String) As Point3D
        If S Is Nothing Then Return Nothing
        ' "{1;2;3}" becomes "1","2","3"; the ";" separator does not clash with a comma decimal
        ' mark.
        Dim parts() As String = S.Trim.TrimStart("{"c).TrimEnd("}"c).Split(";"c)
        Dim v(2) As Double
        If parts.Length <> 3 Then Return Nothing
        For i As Integer = 0 To 2
            ' TryParse uses the current culture, the same one ToString uses, so a point read back
            ' under the same culture matches the one written; any bad part returns Nothing.
            If Not Double.TryParse(parts(i), v(i)) Then Return Nothing
        Next
        Return New Point3D(v(0), v(1), v(2))
    End Function

    Public Overrides Function ToString() As String
        Return "{" & X & ";" & Y & ";" & Z & "}"
    End Function

    Public Overrides Function Equals(ByVal O As Object) As Boolean
        Dim P As Point3D = TryCast(O, Point3D)
        ' Coordinates are compared exactly, with no tolerance, so points that differ only by
        ' rounding are not equal.
        Return P IsNot Nothing AndAlso P.X = X AndAlso P.Y = Y AndAlso P.Z = Z
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Equal points have equal X, Y and Z, so they always get the same hash, and the shifts
        ' keep points with swapped coordinates from colliding as often.
        Return X.GetHashCode Xor (Y.GetHashCode << 7) Xor (Z.GetHashCode << 14)
    End Function
End Class
