' Describes a flag size as a display name, a numeric size and a selected flag.
Imports Newtonsoft.Json

Public Class FlagSize
    Public Property Name() As String = ""
    Public Property Size() As Double = 0.0
    Private _Selected As Boolean = False
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            _Selected = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal _Name As String, ByVal _Size As Double)
        Name = _Name
        Size = _Size
    End Sub

    ''' <summary>
    ''' Name comes from the number by implicit conversion, so New(2) gives Name "2" and Size 2.
    ''' </summary>
    Public Sub New(ByVal _Size As Double)
        Name = _Size
        Size = _Size
    End Sub

End Class
