' Hosts a searchable, filterable list of POIs whose items come from a FilteredPoiList bound to the
' list box, seeded with the first active entry of PoiLists and refreshed whenever the active list
' changes. The search box and the sub-category combo set the filter strings, and ApplyFilter
' triggers FilterApplied, which restores the remembered selection. The SelectedItem dependency
' property is two-way bound to the list box selection. SelectedItemChanged is raised only after a
' mouse-up on an item, not on every selection change.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class PoiBrowseControl

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(POI), GetType(PoiBrowseControl), New UIPropertyMetadata(AddressOf SelectedItem_Changed))

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive FilterApplied and PropertyChanged from
    ''' this list.
    ''' </summary>
    Public WithEvents MyFilteredPoiList As New FilteredPoiList

    ''' <summary>
    ''' Raised only from bw_RunWorkerCompleted, so keyboard or programmatic selection changes do not
    ''' fire it.
    ''' </summary>
    Public Event SelectedItemChanged()

    Property SelectedItem As POI
        Get
            Return CType(GetValue(SelectedItemProperty), POI)
        End Get
        Set(value As POI)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Private Shared Sub SelectedItem_Changed(o As DependencyObject, e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim selfPoiBrowseControl = CType(o, PoiBrowseControl)
    End Sub

    Private Sub RaiseSelectedItemChanged()
        RaiseEvent SelectedItemChanged()
    End Sub

    ''' <summary>
    ''' Loads each item's image lazily when its container loads, and stores it on the POI so later
    ''' loads reuse it.
    ''' </summary>
    Private Sub PoiListBoxItem_Loaded(sender As Object, e As RoutedEventArgs)
        Dim p As POI = sender.DataContext
        If IsNothing(p.Image) Then
            p.Image = New BitmapImage(New Uri(p.ImageFilePath))
        End If
    End Sub

    ''' <summary>
    ''' Swaps in the first active list, or Nothing if none is active, and refilters so the list box
    ''' and combo follow the new list.
    ''' </summary>
    Public Sub GlobalEvents_Instance_ActivePoiListChanged()
        DoEvents()
        MyFilteredPoiList.OrigList = (From pl In PoiLists Where pl.IsActive).ElementAtOrDefault(0)
        MyFilteredPoiList.ApplyFilter()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Returning early in the designer keeps the designer from reaching PoiLists and the global
        ' event.
        If DesignerProperties.GetIsInDesignMode(Me) Then
            Exit Sub
        End If

        btnListBox.ItemsSource = Nothing
        ' Binds ItemsSource to the filtered List so each filter run updates the list box without
        ' assigning items directly.
        Dim c As New Binding("List")
        c.Source = MyFilteredPoiList
        btnListBox.SetBinding(ListBox.ItemsSourceProperty, c)

        MyFilteredPoiList.OrigList = (From p In PoiLists Where p.IsActive).ElementAtOrDefault(0)
        MyFilteredPoiList.ApplyFilter()
        ' The two-way binding keeps SelectedItem and the list box selection in step in both
        ' directions.
        Dim newItemSourceBase As New Binding("SelectedItem")

        newItemSourceBase.Source = btnListBox
        newItemSourceBase.Mode = BindingMode.TwoWay
        Me.SetBinding(SelectedItemProperty, newItemSourceBase)

        AddHandler GlobalFunctions.GlobalEventThingy.ActivePoiListChanged, AddressOf GlobalEvents_Instance_ActivePoiListChanged
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSearch.Click
        Dim sub_category As String = ""
        ' The sentinel entry becomes an empty sub-category filter string.
        If Not (cboSubCategories.SelectedItem = "All Sub Categories") Then sub_category = cboSubCategories.SelectedItem
        MyFilteredPoiList.SubCategoryFilter = sub_category
        MyFilteredPoiList.Filter = txtSearchFilter.Text
        MyFilteredPoiList.ApplyFilter()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As RoutedEventArgs) Handles btnReset.Click
        ResetFilter()
    End Sub

    Public Sub ResetFilter()
        cboSubCategories.SelectedIndex = 0
        MyFilteredPoiList.SubCategoryFilter = ""
        txtSearchFilter.Clear()
        MyFilteredPoiList.Filter = txtSearchFilter.Text
        MyFilteredPoiList.ApplyFilter()
    End Sub

    ''' <summary>
    ''' Rebuilds the combo with the sentinel first, then each distinct non-empty sub-category in
    ''' first-seen order. A previous filter is kept only if the new list still has it. For example,
    ''' with filter "Parks" and no "Parks" items, the index stays 0 and the filter becomes "".
    ''' </summary>
    Private Sub UpdateSubCategoryComboBox()
        cboSubCategories.Items.Clear()
        cboSubCategories.Items.Add("All Sub Categories")
        cboSubCategories.SelectedIndex = 0
        If Not IsNothing(MyFilteredPoiList.OrigList) Then
            For Each p As POI In MyFilteredPoiList.OrigList
                If Not String.IsNullOrEmpty(p.SubCategoryName) Then
                    If Not cboSubCategories.Items.Contains(p.SubCategoryName) Then
                        cboSubCategories.Items.Add(p.SubCategoryName)
                    End If
                End If
            Next
            If Not String.IsNullOrEmpty(MyFilteredPoiList.SubCategoryFilter) Then

                If cboSubCategories.Items.Contains(MyFilteredPoiList.SubCategoryFilter) Then
                    cboSubCategories.SelectedIndex = cboSubCategories.Items.IndexOf(MyFilteredPoiList.SubCategoryFilter)
                End If
                Dim sub_category As String = ""
                If Not (cboSubCategories.SelectedItem = "All Sub Categories") Then sub_category = cboSubCategories.SelectedItem
                MyFilteredPoiList.SubCategoryFilter = sub_category
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a filter run, the remembered item is reselected and scrolled to if it survived the
    ''' filter. Otherwise the view scrolls to the top. An empty result leaves everything unchanged.
    ''' </summary>
    Private Sub MyFilteredPoiList_FilterApplied() Handles MyFilteredPoiList.FilterApplied
        If btnListBox.Items.Count = 0 Then Exit Sub

        If Not IsNothing(SelectedItem) Then
            If btnListBox.Items.Contains(SelectedItem) Then
                btnListBox.SelectedIndex = btnListBox.Items.IndexOf(SelectedItem)
                btnListBox.ScrollIntoView(SelectedItem)
            Else
                btnListBox.ScrollIntoView(btnListBox.Items.Item(0))
            End If
        Else
            btnListBox.SelectedIndex = -1
            If btnListBox.Items.Count > 0 Then btnListBox.ScrollIntoView(btnListBox.Items.Item(0))
        End If
    End Sub

    Private Sub MyFilteredPoiList_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles MyFilteredPoiList.PropertyChanged
        If e.PropertyName = "OrigList" Then
            If Not IsNothing(MyFilteredPoiList.OrigList) Then
                ' An empty new list skips the rebuild, so the combo keeps its earlier entries.
                If MyFilteredPoiList.OrigList.Count > 0 Then
                    UpdateSubCategoryComboBox()
                End If
            End If
        End If
    End Sub

    Private Sub txtSearchFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearchFilter.KeyDown
        ' Enter runs the same search as the Search button.
        If e.Key = Windows.Input.Key.Enter Then
            btnSearch_Click(sender, Nothing)
        End If
    End Sub


    Private Sub btnListBox_Loaded(sender As Object, e As RoutedEventArgs) Handles btnListBox.Loaded
        If Not IsNothing(SelectedItem) Then
            ' IndexOf gives -1 if the item is absent, which clears the selection.
            btnListBox.SelectedIndex = btnListBox.Items.IndexOf(SelectedItem)
            btnListBox.ScrollIntoView(SelectedItem)
        End If
    End Sub
    Private Sub btnListBox_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnListBox.PreviewMouseDown
        Dim s = e.Source
        Dim o = e.OriginalSource
        Dim i = ""
    End Sub

    Private Sub btnListBox_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnListBox.PreviewMouseUp
        Dim s = e.Source
        Dim o = e.OriginalSource
        Dim i = ""
    End Sub

    Private Sub btnListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles btnListBox.SelectionChanged
        ' A cleared selection, such as when filtering removes the item, leaves SelectedItem
        ' unchanged, so FilterApplied can reselect it later.
        If e.AddedItems.Count = 0 Then Exit Sub
        If Not e.AddedItems(0).Equals(SelectedItem) Then
            SelectedItem = CType(e.AddedItems(0), POI)
        End If
    End Sub

    Private Sub cboSubCategories_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboSubCategories.SelectionChanged
        ' Searches only while the drop-down is open, so index changes made in code by ResetFilter
        ' or the rebuild do not start a search. A search is skipped only when the sentinel is both
        ' removed and added.
        If cboSubCategories.IsDropDownOpen Then
            If Not e.RemovedItems.Contains("All Sub Categories") OrElse Not e.AddedItems.Contains("All Sub Categories") Then
                btnSearch_Click(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub PoiListBoxItem_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' A worker pauses 100 ms in DoWork. Its completion handler then raises SelectedItemChanged
        ' on the thread that started it, which here is the UI thread.
        Dim bw As New BackgroundWorker
        AddHandler bw.DoWork, AddressOf bw_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        bw.RunWorkerAsync()
    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)
        Thread.Sleep(100)
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        RaiseSelectedItemChanged()
    End Sub

End Class
