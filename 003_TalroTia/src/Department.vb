''' <summary>
''' Holds a name and a description, both starting as empty strings; the parameterless constructor
''' leaves Name empty, IsMatch lowercases Name and the given value before comparing, and ToString
''' returns only Name.
''' </summary>
Public Class Department
    Public Property Name As String = ""
    Public Property Description As String = ""

    Public Sub New(ByVal _name As String)
        MyBase.New()
        Name = _name
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function IsMatch(ByVal Value As String) As Boolean
        ' The match ignores case. A Nothing Value throws.
        Return Name.ToLower.Equals(Value.ToLower)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
