' Stores a numeric offset for one floor number, along with a rectangle for that floor; JsonIgnore
' keeps Bounds out of Newtonsoft.Json serialization.
Imports System.Windows
Imports Newtonsoft.Json

Public Class FloorOffset

    Private _FloorNumber As Integer
    Public Property FloorNumber() As Integer
        Get
            Return _FloorNumber
        End Get
        Set(ByVal value As Integer)
            _FloorNumber = value
        End Set
    End Property

    Private _offset As Double
    Public Property offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property

    Private _Bounds As Rect
    <JsonIgnore()> _
    Public Property Bounds() As Rect
        Get
            Return _Bounds
        End Get
        Set(ByVal value As Rect)
            _Bounds = value
        End Set
    End Property

    ''' <summary>
    ''' A new instance starts at floor zero with a zero offset.
    ''' </summary>
    Public Sub New()
        FloorNumber = 0
        offset = 0
    End Sub

End Class
