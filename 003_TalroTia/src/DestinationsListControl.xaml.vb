' Shows a list of EllipseControl items in DataGrid1, grouping them by ParentFloor when they span
' more than one building or floor, and passes edit, show and selection actions on to the host
' through events. The data context supplies the full list. Searching filters that list by display
' name or department name and rebuilds the grid through SetItemsSource, which also resets the
' toggle pairs and the expander registry. Each row's details toggle is paired with its
' EllipseControl so department changes enable or disable it, and a click anywhere in a row flips
' that toggle.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input

Public Class DestinationsListControl
    Public Event btnEdit_Clicked(ec As EllipseControl)
    Public Event BtnShow_Clicked(ec As EllipseControl)
    Public Event SelectionChanged(ec As EllipseControl)

    ''' <summary>
    ''' Set by SetItemsSource; while true, a selection made with every group collapsed is cancelled.
    ''' </summary>
    Dim IsGrouped As Boolean = False
    ''' <summary>
    ''' Filled by GroupExpander_Loaded and emptied on every items source rebuild.
    ''' </summary>
    Dim GroupExpanders As New List(Of Expander)
    Dim ToggleEllipseControlPairs As New List(Of ToggleEllipseControlPair)
    ''' <summary>
    ''' Keeps a toggle's enabled state in step with its EllipseControl's Departments; WithEvents
    ''' lets the Handles clause subscribe as soon as ec is assigned.
    ''' </summary>
    Private Class ToggleEllipseControlPair
        Public tglBtn As ToggleButton
        Public WithEvents ec As EllipseControl

        Public Sub New()

        End Sub
        Public Sub New(ByVal tgl As ToggleButton, ByVal e As EllipseControl)
            tglBtn = tgl
            ec = e
        End Sub

        ''' <summary>
        ''' Detaches from DepartmentsChanged so a discarded pair stops changing a toggle that may
        ''' have been reused for another row.
        ''' </summary>
        Public Sub Dispose()
            tglBtn = Nothing
            RemoveHandler ec.DepartmentsChanged, AddressOf ec_DepartmentsChanged
            ec = Nothing
        End Sub

        ''' <summary>
        ''' With no departments the toggle is unchecked before being disabled, so it cannot be left
        ''' open and unusable.
        ''' </summary>
        Private Sub ec_DepartmentsChanged() Handles ec.DepartmentsChanged
            If ec.Departments.Count > 0 Then
                tglBtn.IsEnabled = True
            Else
                tglBtn.IsChecked = False
                tglBtn.IsEnabled = False
            End If
        End Sub
    End Class

    ''' <summary>
    ''' For text cells, binds the cell tooltip to the same property path on the row item, converted
    ''' by ToolTipValToStringOrNull, then hooks the parent row so clicks can flip its details
    ''' toggle.
    ''' </summary>
    Private Sub DataGridCell_Loaded(sender As Object, e As RoutedEventArgs)
        Dim dgc As DataGridCell = CType(sender, DataGridCell)
        If Not IsNothing(dgc.Content) Then
            If TypeOf dgc.Content Is TextBlock Then
                Dim tb As TextBlock = CType(dgc.Content, TextBlock)
                Dim be As BindingExpression = tb.GetBindingExpression(TextBlock.TextProperty)

                Dim binding As New Binding(be.ParentBinding.Path.Path)
                binding.Source = dgc.DataContext
                binding.FallbackValue = Nothing
                binding.Converter = New ToolTipValToStringOrNull

                dgc.SetBinding(ToolTipProperty, binding)
            End If
        End If

        Dim parentRow As DataGridRow = VisualTreeHelperExtensions.FindAncestor(Of DataGridRow)(sender)
        If Not IsNothing(parentRow) Then
            ' Removing before adding keeps one subscription per row, because every cell of the row
            ' raises Loaded and rows can load again.
            RemoveHandler parentRow.PreviewMouseLeftButtonDown, AddressOf expRow_ParentCell_PreviewMouseLeftButtonDown
            AddHandler parentRow.PreviewMouseLeftButtonDown, AddressOf expRow_ParentCell_PreviewMouseLeftButtonDown
        End If
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)
        ' The button's DataContext is the row's EllipseControl.
        Dim ecRecieved As EllipseControl = CType(CType(sender, FrameworkElement).DataContext, EllipseControl)
        RaiseEvent btnEdit_Clicked(ecRecieved)
    End Sub
    Private Sub btnShow_Click(sender As Object, e As RoutedEventArgs)
        Dim ecRecieved As EllipseControl = CType(CType(sender, FrameworkElement).DataContext, EllipseControl)
        RaiseEvent BtnShow_Clicked(ecRecieved)
    End Sub
    Private Sub btnRename_Click(sender As Object, e As RoutedEventArgs)
        Dim ecRecieved As EllipseControl = CType(CType(sender, FrameworkElement).DataContext, EllipseControl)
        ' The rename target is stored in txtNewName.DataContext until OK or Cancel reads or clears
        ' it.
        txtNewName.DataContext = ecRecieved
        txtNewName.Text = ecRecieved.DisplayName
        ChildWindow_Rename.Show()
    End Sub
    ''' <summary>
    ''' Writes the new name, clears the stored target, and setting DialogResult to True closes the
    ''' child window.
    ''' </summary>
    Private Sub btnNewNameOK_Click(sender As Object, e As RoutedEventArgs) Handles btnNewNameOK.Click
        Dim ecRecieved As EllipseControl = CType(txtNewName.DataContext, EllipseControl)
        ecRecieved.DisplayName = txtNewName.Text
        txtNewName.DataContext = Nothing
        ChildWindow_Rename.DialogResult = True
    End Sub
    Private Sub btnNewNameCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnNewNameCancel.Click
        txtNewName.DataContext = Nothing
        ChildWindow_Rename.DialogResult = False
    End Sub

    ''' <summary>
    ''' Only the first added item is reported. Resetting SelectedIndex raises this handler again
    ''' with no added items, so it does not loop.
    ''' </summary>
    Private Sub DataGrid1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid1.SelectionChanged
        If e.AddedItems.Count > 0 Then
            Dim expandedCount As Integer = GroupExpanders.Where(Function(exp) exp.IsExpanded = True).Count
            If IsGrouped AndAlso expandedCount = 0 Then
                DataGrid1.SelectedIndex = -1
            Else
                RaiseEvent SelectionChanged(CType(e.AddedItems(0), EllipseControl))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Looks for the toggle above the click source first, which covers clicks on the toggle itself,
    ''' and then below it, which covers clicks on its container. Marking the event handled stops the
    ''' toggle's own click from flipping it a second time. Disabled toggles leave the click alone.
    ''' </summary>
    Private Sub expRow_ParentCell_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim tglButton As ToggleButton = VisualTreeHelperExtensions.FindAncestor(Of ToggleButton)(e.OriginalSource)
        If IsNothing(tglButton) Then
            tglButton = VisualTreeHelperExtensions.FindDescendant(Of ToggleButton)(e.OriginalSource)
        End If

        If Not IsNothing(tglButton) AndAlso tglButton.IsEnabled = True Then
            e.Handled = True
            tglButton.IsChecked = Not (tglButton.IsChecked)
        End If
    End Sub

    ''' <summary>
    ''' Expects a List(Of EllipseControl); any other type makes the cast throw. The search delay is
    ''' set to zero here.
    ''' </summary>
    Private Sub DestinationsListControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        If Not IsNothing(e.NewValue) Then
            txtSearchBox.SearchEventTimeDelay = New Duration(TimeSpan.Zero)
            Dim orig As List(Of EllipseControl) = CType(e.NewValue, List(Of EllipseControl))
            SetItemsSource(orig, orig)

        End If
    End Sub

    ''' <summary>
    ''' Counts come from origList, not finalList, so grouping stays the same while a search narrows
    ''' the results. For example, items on floors 1 and 2 of one building give floorCount 2, so the
    ''' list stays grouped even if the search leaves only floor-1 items.
    ''' </summary>
    Private Sub SetItemsSource(origList As List(Of EllipseControl), finalList As List(Of EllipseControl))
        Dim bldgCount = origList.Select(Function(ec) ec.ParentGraphPanel.ParentFloor.ParentBuilding).Distinct.Count
        Dim floorCount = origList.Select(Function(ec) ec.FloorNumber).Distinct.Count

        ClearToggleEllipseControlPairs()
        ' Expanders of the previous grouping are discarded; the new groups register when loaded.
        GroupExpanders.Clear()

        ' Items can be cleared only while no ItemsSource is set, and assigning ItemsSource throws
        ' while Items holds entries.
        If IsNothing(DataGrid1.ItemsSource) AndAlso DataGrid1.Items.Count > 0 Then
            DataGrid1.Items.Clear()
        End If

        If bldgCount < 2 AndAlso floorCount < 2 Then
            IsGrouped = False
            DataGrid1.ItemsSource = finalList
        Else
            IsGrouped = True
            Dim lcv As New ListCollectionView(finalList)
            lcv.GroupDescriptions.Add(New PropertyGroupDescription("ParentFloor"))
            DataGrid1.ItemsSource = lcv
        End If
    End Sub

    ''' <summary>
    ''' Works like an accordion: opening one group closes the others. Adding and at once removing an
    ''' empty column leaves the columns unchanged but makes the grid lay them out again.
    ''' </summary>
    Private Sub GroupExpander_Expanded(sender As Object, e As RoutedEventArgs)
        GroupExpanders.Where(Function(exp) exp IsNot sender).ToList.ForEach(Sub(exp) exp.IsExpanded = False)
        DataGrid1.Columns.Add(New DataGridTextColumn With {.Header = ""})
        DataGrid1.Columns.RemoveAt(DataGrid1.Columns.Count - 1)
    End Sub
    Private Sub GroupExpander_Collapsed(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub GroupExpander_Loaded(sender As Object, e As RoutedEventArgs)
        ' Expanders can load more than once, so the Contains check prevents duplicate
        ' registration.
        If GroupExpanders.Contains(CType(sender, Expander)) = False Then
            GroupExpanders.Add(CType(sender, Expander))
        End If
    End Sub
    Private Sub Expander_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

    End Sub

    Private Sub txtSearchBox_Search(sender As Object, e As RoutedEventArgs) Handles txtSearchBox.Search
        ' Always filters the full data context list, not the current view, so widening a search
        ' brings items back.
        Dim origList As List(Of EllipseControl) = CType(Me.DataContext, List(Of EllipseControl))
        Dim searchedList As List(Of EllipseControl) = origList.Where(Function(ec) MatchesSearch(ec)).ToList

        SetItemsSource(origList, searchedList)
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on the name, then on any department name; an empty search
    ''' matches every item because Contains("") is True. For example, "lab" matches "Chem Lab".
    ''' </summary>
    Private Function MatchesSearch(ec As EllipseControl) As Boolean
        Dim searchString As String = txtSearchBox.Text.ToLower

        If ec.DisplayName.ToLower.Contains(searchString) Then
            Return True
        Else
            If ec.Departments.Where(Function(d) d.Name.ToLower.Contains(searchString)).Count > 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sets the toggle's starting state from the department count, then registers a pair so later
    ''' department changes update it.
    ''' </summary>
    Private Sub tglShowDetails_Loaded(sender As Object, e As RoutedEventArgs)
        Dim ec As EllipseControl = CType(CType(sender, FrameworkElement).DataContext, EllipseControl)
        Dim markerText As String = ""

        If ec.Departments.Count = 0 Then
            CType(sender, ToggleButton).IsChecked = False
            CType(sender, ToggleButton).IsEnabled = False
        Else
            CType(sender, ToggleButton).IsEnabled = True
        End If

        ' Each Loaded replaces any earlier pair of this toggle; all pairs are dropped by ClearToggleEllipseControlPairs.
        For Each stale In ToggleEllipseControlPairs.Where(Function(p) p.tglBtn Is sender).ToList
            stale.Dispose()
            ToggleEllipseControlPairs.Remove(stale)
        Next
        ToggleEllipseControlPairs.Add(New ToggleEllipseControlPair(CType(sender, ToggleButton), ec))
    End Sub

    ''' <summary>
    ''' Public so the host can release the pairs as well; SetItemsSource calls it before every
    ''' rebuild.
    ''' </summary>
    Public Sub ClearToggleEllipseControlPairs()
        ToggleEllipseControlPairs.ForEach(Sub(tecp) tecp.Dispose())
        ToggleEllipseControlPairs.Clear()
    End Sub
End Class
