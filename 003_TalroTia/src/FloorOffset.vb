' Holds one floor's offset; Bounds is left out of JSON serialization.
Imports System.Windows
Imports Newtonsoft.Json

Public Class FloorOffset
    Public Property FloorNumber As Integer = 0
    Public Property offset As Double = 0

    <JsonIgnore()>
    Public Property Bounds As Rect

End Class
