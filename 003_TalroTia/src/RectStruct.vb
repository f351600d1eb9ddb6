' Holds a rectangle as four integer edges and converts it to and from the WPF Rect, which uses
' position plus size. Width and Height are edge differences. The widening CType operators call
' ToRectangle and FromRectangle, so either type can be assigned to the other without an explicit
' conversion.
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Specifies a Rectangle with Left, Top, Right and Bottom properties
''' </summary>
<System.Serializable()> _
Public Structure RectStruct

    ''' <summary>
    ''' Left Position
    ''' </summary>
    Dim Left As Integer

    ''' <summary>
    ''' Top Position
    ''' </summary>
    Dim Top As Integer

    ''' <summary>
    ''' Right Position
    ''' </summary>
    Dim Right As Integer

    ''' <summary>
    ''' Bottom Position
    ''' </summary>
    Dim Bottom As Integer

    Public Sub New(ByVal left_ As Integer, ByVal top_ As Integer, ByVal right_ As Integer, ByVal bottom_ As Integer)
        Left = left_
        Top = top_
        Right = right_
        Bottom = bottom_
    End Sub

    Public ReadOnly Property Height() As Integer
        Get
            ' Height is the edge difference, for example Top 10 and Bottom 50 give 40. If Bottom
            ' is less than Top, the result is negative.
            Return CInt(Bottom) - CInt(Top)
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return CInt(Right) - CInt(Left)
        End Get
    End Property

    Public ReadOnly Property Size() As System.Windows.Size
        Get
            Dim sz As New System.Windows.Size(Width, Height)
            Return sz
        End Get
    End Property

    Public ReadOnly Property Location() As System.Windows.Point
        Get
            Dim pnt As New System.Windows.Point(Left, Top)
            Return pnt
        End Get
    End Property

    Public Function ToRectangle() As System.Windows.Rect
        ' Edges (10,20,110,70) become Rect(10,20,100,50). A negative Width or Height makes the
        ' Rect constructor throw.
        Dim RET As New Rect(Left, Top, Width, Height)
        Return RET
    End Function

    Public Shared Function FromRectangle(ByVal rectangle As Rect) As RectStruct
        ' Rect.Empty has infinite coordinates, which CInt cannot convert. It therefore maps to a
        ' default structure whose edges are all zero.
        If rectangle = System.Windows.Rect.Empty Then
            Dim lp As New RectStruct
            Return lp
        End If

        ' CInt rounds fractional coordinates to the nearest even integer, so 2.5 becomes 2 and 3.5
        ' becomes 4.
        Dim RET As New RectStruct(CInt(rectangle.Left), CInt((rectangle.Top)), CInt(rectangle.Right), CInt(rectangle.Bottom))
        Return RET
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The shift pairs spread Top, Width and Height across different bit positions before the
        ' XOR. This makes rectangles that differ in only one field hash differently.
        Return (Left) Xor (Top << 13 Or Top >> 19) Xor (Width << 26 Or Width >> 6) Xor (Height << 7 Or Height >> 25)
    End Function

    Public Shared Widening Operator CType(ByVal rect As RectStruct) As System.Windows.Rect
        Return rect.ToRectangle()
    End Operator

    Public Shared Widening Operator CType(ByVal rect As System.Windows.Rect) As RectStruct
        Return FromRectangle(rect)
    End Operator

    Public Overrides Function ToString() As String
        ' Prints position and size rather than the right and bottom edges, for example
        ' {10,20,100,50}.
        Return "{" & Me.Left & "," & Me.Top & "," & Me.Width & "," & Me.Height & "}"
    End Function

End Structure
