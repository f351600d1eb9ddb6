''' <summary>
''' Holds a department's name and description; IsMatch compares names with case ignored, and
''' ToString returns the name so lists display it.
''' </summary>
Public Class Department

    'A name for Department
    Public Property Name() As String = ""

    'A description for Department
    Public Property Description() As String = ""
    Public Sub New(ByVal _name As String)
        Name = _name
    End Sub

    Public Sub New()
    End Sub

    Public Function IsMatch(ByVal Value As String) As Boolean
        Return Name.ToLower = Value.ToLower
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
