''' <summary>
''' Pairs a label with a numeric Size and a Selected flag that reads and writes its backing field
''' directly. Name and Size default to empty and zero. The single-argument constructor derives Name
''' from Size by implicit conversion.
''' </summary>
Public Class FlagSize

    Public Property Name As String = ""

    Public Property Size As Double = 0

    Private _Selected As Boolean = False
    Public Property Selected As Boolean
        Get
            Return _Selected
        End Get
        Set(value As Boolean)
            _Selected = value
        End Set
    End Property


    Public Sub New()

    End Sub

    Public Sub New(_Name As String, _Size As Double)
        Name = _Name
        Size = _Size
    End Sub

    Public Sub New(_Size As Double)
        ' Name gets the size's text form, e.g. 2.5 gives "2.5".
        Name = _Size
        Size = _Size
    End Sub
End Class
