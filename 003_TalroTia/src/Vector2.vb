' An immutable 2-D vector of Double components with arithmetic operators, a length and a unit
' vector, implicitly convertible to a WPF Point.
Imports System.Windows

Public Structure Vector2

    Public ReadOnly X As Double
    Public ReadOnly Y As Double

    Public Sub New(p As Point)
        Me.New(p.X, p.Y)
    End Sub
    Public Sub New(x As Double, y As Double)

        Me.X = x
        Me.Y = y
    End Sub

    Public Shared Operator -(ByVal a As Vector2, ByVal b As Vector2) As Vector2
        Return New Vector2(b.X - a.X, b.Y - a.Y)
    End Operator
    Public Shared Operator +(ByVal a As Vector2, ByVal b As Vector2) As Vector2
        Return New Vector2(b.X + a.X, b.Y + a.Y)
    End Operator
    Public Shared Operator *(ByVal a As Vector2, ByVal d As Double) As Vector2
        Return New Vector2(a.X * d, a.Y * d)
    End Operator
    Public Shared Operator /(ByVal a As Vector2, ByVal d As Double) As Vector2
        Return New Vector2(a.X / d, a.Y / d)
    End Operator
    ''' <summary>
    ''' CInt rounds each component to the nearest integer, with halves going to the even integer, so
    ''' fractional positions are lost in the Point.
    ''' </summary>
    Public Shared Widening Operator CType(a As Vector2) As Point
        Return New Point(CInt(a.X), CInt(a.Y))
    End Operator

    Public ReadOnly Property UnitVector As Vector2
        Get
            ' A zero vector has Length 0, so both components of its unit vector come out as NaN.
            Return Me / Me.Length()
        End Get
    End Property
    Public ReadOnly Property Length As Double
        Get
            Return Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2))
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("[{0}, {1}]", Me.X, Me.Y)
    End Function
End Structure
