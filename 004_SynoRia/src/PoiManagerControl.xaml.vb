' The POI manager: picks the project's active POI list, shows its categories and edits them in lists the user owns.
Public Class PoiManagerControl

    Public Event CloseWindow_Requested()
    Public _UserID As Integer = GlobalFunctions.UserID

    Public ReadOnly Property AllowClose As Boolean
        Get
            Return PoiEditorControl1.Visibility <> Visibility.Visible
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        cboCatLists.ItemsSource = PoiLists
        cboCatLists.SelectedItem = PoiLists.FirstOrDefault(Function(p) p.IsActive)
    End Sub

    Private Sub cboCatLists_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboCatLists.SelectionChanged
        Dim pl As PoiList = cboCatLists.SelectedItem
        If IsNothing(pl) Then Exit Sub
        GlobalFunctions.LoadPoiList(pl, Sub() lbPois.ItemsSource = pl)
        pl.IsActive = True
    End Sub

    Private Sub btnListBox_Click(sender As Object, e As RoutedEventArgs) Handles btnListBox.Click
        cboCatLists.IsDropDownOpen = True
    End Sub

    Private Sub lbPois_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lbPois.MouseDoubleClick
        Dim pl As PoiList = cboCatLists.SelectedItem
        If IsNothing(lbPois.SelectedItem) OrElse IsNothing(pl) OrElse pl.IsReadOnly Then Exit Sub
        PoiEditorControl1.DataContext = lbPois.SelectedItem
        PoiEditorControl1.Visibility = Visibility.Visible
    End Sub

    Private Sub PoiEditorControl1_btnSave_Clicked() Handles PoiEditorControl1.btnSave_Clicked
        CType(cboCatLists.SelectedItem, PoiList).IsListSaved = False
        PoiEditorControl1.Visibility = Visibility.Collapsed
    End Sub

    Private Sub PoiEditorControl1_btnCancel_Clicked() Handles PoiEditorControl1.btnCancel_Clicked
        PoiEditorControl1.Visibility = Visibility.Collapsed
    End Sub

    Public Sub DelayedClose()
        If AllowClose Then RaiseEvent CloseWindow_Requested()
    End Sub

    Public Sub PoiManagerControl_PreviewKeyUp(e As KeyEventArgs)
        If e.Key = Key.Escape AndAlso AllowClose Then RaiseEvent CloseWindow_Requested()
    End Sub

End Class
