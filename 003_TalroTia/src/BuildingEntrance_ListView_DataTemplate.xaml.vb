' One row of the entrance editor's list: an entrance's name with the building and floor it leads to.
Public Class BuildingEntrance_ListView_DataTemplate
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
