' The POI manager: makes a POI category list the active one and edits the categories of the chosen list.
Public Class PoiManagerControl
    Public Event CloseWindow_Requested()
    ''' <summary>
    ''' Copied once, when the control is built, so it does not follow later changes to
    ''' GlobalFunctions.UserID.
    ''' </summary>
    Public _UserID As Double = GlobalFunctions.UserID
    Private WithEvents PoiEditorControl1 As New PoiEditorControl With {.Visibility = Visibility.Collapsed}

    Public ReadOnly Property AllowClose As Boolean
        Get
            ' Closing is refused while an item is open in the editor; DelayedClose closes the
            ' editor itself before asking to close.
            Return PoiEditorControl1.Visibility <> Visibility.Visible
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        PoiEditorHost.Content = PoiEditorControl1
        cboCatLists.ItemsSource = PoiLists
        ' Setting SelectedItem raises SelectionChanged, but the list it picks is already active,
        ' so the handler only fills btnListBox; with no active list it stays Nothing.
        cboCatLists.SelectedItem = PoiLists.Where(Function(pl) pl.IsActive).FirstOrDefault
    End Sub

    Private Sub cboCatLists_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboCatLists.SelectionChanged
        Dim SelectedList As PoiList = cboCatLists.SelectedItem
        btnListBox.ItemsSource = SelectedList
        ' Only choosing a list that is not yet active marks it active, flags the project data and
        ' reloads it, and the callback raises the global change event once LoadPoiList calls it.
        If IsNothing(SelectedList) OrElse SelectedList.IsActive Then Exit Sub
        SelectedList.IsActive = True
        CurrentProjectData.HasActiveCategoryListChanged = True
        LoadPoiList(SelectedList, Sub() GlobalEventThingy.Raise_ActivePoiListChanged_Event())
    End Sub

    Private Sub btnListBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles btnListBox.MouseDoubleClick
        ' Items of a read-only list open nothing; otherwise the editor works on the selected item
        ' itself through its DataContext.
        If IsNothing(btnListBox.SelectedItem) OrElse CType(cboCatLists.SelectedItem, PoiList).IsReadOnly Then Exit Sub
        PoiEditorControl1.DataContext = btnListBox.SelectedItem
        PoiEditorControl1.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Save and Cancel both hide the editor; Save also runs the handler below.
    ''' </summary>
    Private Sub PoiEditorControl1_Closed() Handles PoiEditorControl1.btnSave_Clicked, PoiEditorControl1.btnCancel_Clicked
        PoiEditorControl1.Visibility = Visibility.Collapsed
    End Sub

    Private Sub PoiEditorControl1_btnSave_Clicked() Handles PoiEditorControl1.btnSave_Clicked
        CType(cboCatLists.SelectedItem, PoiList).IsListSaved = False
    End Sub

    Public Sub DelayedClose()
        ' Raising Click on the editor's Cancel button runs its own cancel handling for the open
        ' item before the editor is hidden.
        If PoiEditorControl1.Visibility = Visibility.Visible AndAlso Not IsNothing(PoiEditorControl1.DataContext) Then PoiEditorControl1.btnCancel.[RaiseEvent](New RoutedEventArgs(Button.ClickEvent))
        PoiEditorControl1.Visibility = Visibility.Collapsed
        RaiseEvent CloseWindow_Requested()
    End Sub

    ''' <summary>
    ''' This is not wired by Handles; the host passes its key event in, and Escape closes through
    ''' the same path as the Close button.
    ''' </summary>
    Public Sub PoiManagerControl_PreviewKeyUp(e As KeyEventArgs)
        If e.Key = Key.Escape Then DelayedClose()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        DelayedClose()
    End Sub
End Class
