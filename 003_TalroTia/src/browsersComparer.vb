''' <summary>
''' Orders Browser objects by Name through String.CompareTo, so sorting arranges browsers
''' alphabetically by name.
''' </summary>
Public Class browsersComparer
    Implements System.Collections.Generic.IComparer(Of Browser)

    Public Function Compare(ByVal p1 As Browser,
                            ByVal p2 As Browser) As Integer _
            Implements System.Collections.Generic.IComparer(Of Browser).Compare

        Return p1.Name.CompareTo(p2.Name)
    End Function
End Class
