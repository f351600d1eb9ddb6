''' <summary>
''' Orders Browser objects by Name using String.CompareTo, for sorting lists of browsers.
''' </summary>
Public Class browsersComparer
    Implements IComparer(Of Browser)

    Public Function Compare(ByVal p1 As Browser, ByVal p2 As Browser) As Integer Implements IComparer(Of Browser).Compare
        Return p1.Name.CompareTo(p2.Name)
    End Function
End Class
