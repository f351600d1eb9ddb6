Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media.Animation
Imports UIControls

Public Class DestinationsListControl

    Public Event btnEdit_Clicked(ec As EllipseControl)
    Public Event BtnShow_Clicked(ec As EllipseControl)
    Public Event SelectionChanged(ec As EllipseControl)

    Dim IsGrouped As Boolean = False
    Dim GroupExpanders As New List(Of Expander)
    Dim ToggleEllipseControlPairs As New List(Of ToggleEllipseControlPair)

    Private Sub DataGridCell_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        'This assure that the cells, in Name column, are refreshed everytime that they are reloaded otherwise
        'scrolling looses binding. This mimics in a way the initialization in MainWindow.InitialSetup()
        Dim cell As DataGridCell = DirectCast(sender, DataGridCell)

        If Not IsNothing(cell.Content) AndAlso TypeOf cell.Content Is TextBlock Then
            ' Retrieve the binding that has already been set up for the cell:

            Dim b As BindingExpression = DirectCast(cell.Content, TextBlock).GetBindingExpression(TextBlock.TextProperty)
            ' Clone the binding and add a converter to it:
            Dim tempBinding As New Binding(b.ParentBinding.Path.Path)
            ' Binding straight to the row item gives the tooltip the same path as the cell text.
            ' It is null when the path cannot resolve.
            tempBinding.Source = cell.DataContext
            tempBinding.FallbackValue = Nothing

            tempBinding.Converter = New ToolTipValToStringOrNull()
            cell.SetBinding(FrameworkElement.ToolTipProperty, tempBinding)
        End If

        Dim expRow = VisualTreeHelperExtensions.FindAncestor(Of DataGridRow)(sender)

        If Not IsNothing(expRow) Then
            'On some computers, when an Expander (group) was collapsed and expanded again, 
            'the control was losing its binding, causing missing items and the wrong item to be displayed. The handler was
            'placed here because the Loaded event did not fire with each group expanded.
            RemoveHandler expRow.PreviewMouseLeftButtonDown, AddressOf Me.expRow_ParentCell_PreviewMouseLeftButtonDown
            AddHandler expRow.PreviewMouseLeftButtonDown, AddressOf Me.expRow_ParentCell_PreviewMouseLeftButtonDown
        End If

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent btnEdit_Clicked(DirectCast(DirectCast(sender, FrameworkElement).DataContext, EllipseControl))
    End Sub

    Private Sub btnShow_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent BtnShow_Clicked(DirectCast(DirectCast(sender, FrameworkElement).DataContext, EllipseControl))
    End Sub

    Private Sub btnRename_Click(sender As Object, e As RoutedEventArgs)
        Dim clickedItem = DirectCast(DirectCast(sender, FrameworkElement).DataContext, EllipseControl)
        ' The item is carried in txtNewName.DataContext until OK or Cancel.
        txtNewName.DataContext = clickedItem
        txtNewName.Text = clickedItem.DisplayName
        ChildWindow_Rename.Show()
    End Sub

    Private Sub btnNewNameOK_Click(sender As Object, e As RoutedEventArgs) Handles btnNewNameOK.Click
        Dim clickedItem = DirectCast(txtNewName.DataContext, EllipseControl)
        clickedItem.DisplayName = txtNewName.Text
        ' Cleared so the dialog holds no reference to the item after it closes.
        txtNewName.DataContext = Nothing
        ChildWindow_Rename.DialogResult = True
    End Sub

    Private Sub btnNewNameCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnNewNameCancel.Click
        txtNewName.DataContext = Nothing
        ChildWindow_Rename.DialogResult = False
    End Sub

    Private Sub DataGrid1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid1.SelectionChanged
        'Potential Bug:  a selection made on Collapsed Group
        ' 1. Select 1st item in control
        ' 2. Select SECOND group and Collapse it
        ' 3. Select FIRST group and Collapse it
        ' 4.  Click anywhere on Collapsed SECOND group to expand
        If e.AddedItems.Count > 0 Then
            Dim IsExpandedGroupCount = GroupExpanders.Where(Function(exp As Expander) exp.IsExpanded).Count
            ' When grouped with every group collapsed, the selection is dropped and no event is
            ' raised. Resetting SelectedIndex raises SelectionChanged again with no added items,
            ' which the Count guard above ignores.
            If IsGrouped AndAlso IsExpandedGroupCount = 0 Then
                DataGrid1.SelectedIndex = -1
            Else
                RaiseEvent SelectionChanged(DirectCast(e.AddedItems.Item(0), EllipseControl))
            End If
        End If
    End Sub

    Private Sub expRow_ParentCell_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim clickedTGL = VisualTreeHelperExtensions.FindAncestor(Of Primitives.ToggleButton)(e.OriginalSource)
        If IsNothing(clickedTGL) Then
            clickedTGL = VisualTreeHelperExtensions.FindDescendant(Of Primitives.ToggleButton)(e.OriginalSource)
        End If
        If Not IsNothing(clickedTGL) Then
            If clickedTGL.IsEnabled Then
                ' Marking the event handled stops the toggle from also handling the press itself,
                ' so it flips exactly once. Disabled toggles (no departments) are left alone.
                e.Handled = True
                clickedTGL.IsChecked = Not clickedTGL.IsChecked
            End If
        End If
    End Sub

    Private Sub DestinationsListControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        If Not IsNothing(e.NewValue) Then
            txtSearchBox.SearchEventTimeDelay = New Duration(TimeSpan.Zero)
            ' DataContext must be a List(Of EllipseControl), or the cast throws. A Nothing value
            ' leaves the grid unchanged.
            Dim ecList = DirectCast(e.NewValue, List(Of EllipseControl))

            SetItemsSource(ecList, ecList)
        End If
    End Sub

    Private Sub SetItemsSource(origList As List(Of EllipseControl), finalList As List(Of EllipseControl))
        ' Grouping is decided from origList, not the filtered list, so a search that narrows the
        ' results to one floor keeps the floor grouping. Only items with no ParentCampus are
        ' counted.
        Dim NumUniqueBuildings = (From ec In origList
                                  Where IsNothing(ec.ParentGraphPanel.ParentCampus)
                                  Select ec.ParentGraphPanel.ParentFloor.ParentBuilding).Distinct.Count
        Dim NumUniqueFloors = (From ec In origList
                               Where IsNothing(ec.ParentGraphPanel.ParentCampus)
                               Select ec.FloorNumber).Distinct.Count
        ' Pairs for the old rows are released before the source changes; tglShowDetails_Loaded
        ' adds new pairs as rows are regenerated.
        ClearToggleEllipseControlPairs()
        'When the searchbox is cleared AND datagrid1.itemssource was set to Nothing during the init call,
        'the control, will display an extra empty item.
        If IsNothing(DataGrid1.ItemsSource) AndAlso DataGrid1.Items.Count > 0 Then
            DataGrid1.Items.Clear()
        End If
        ' A flat list is used only below 2 buildings and below 2 floors. One building with floors
        ' 1 and 2 gives NumUniqueFloors = 2, so items are grouped by ParentFloor. An empty list
        ' gives 0 and 0, so it stays flat.
        GroupExpanders.Clear()
        If NumUniqueBuildings < 2 AndAlso NumUniqueFloors < 2 Then
            IsGrouped = False
            DataGrid1.ItemsSource = finalList
        Else
            IsGrouped = True
            Dim TempView As New ListCollectionView(finalList)
            TempView.GroupDescriptions.Add(New PropertyGroupDescription("ParentFloor"))
            DataGrid1.ItemsSource = TempView
        End If
    End Sub

    Private Sub GroupExpander_Expanded(sender As Object, e As RoutedEventArgs)
        ' ToList materialises the filter so ForEach can collapse every other group, leaving one
        ' group open at a time.
        GroupExpanders _
            .Where(Function(exp) exp IsNot sender) _
            .ToList() _
            .ForEach(Sub(ep)
                         ep.IsExpanded = False
                     End Sub)
        'Added this for keyboard issues when a Group Header is Expanded using the Keyboard SpaceBar
        DataGrid1.Columns.Add(New DataGridTextColumn() With {.Header = ""})
        DataGrid1.Columns.RemoveAt(DataGrid1.Columns.Count - 1)
    End Sub
    Private Sub GroupExpander_Collapsed(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub GroupExpander_Loaded(sender As Object, e As RoutedEventArgs)
        ' Loaded can fire again for the same expander, so duplicates are skipped.
        If Not GroupExpanders.Contains(sender) Then
            GroupExpanders.Add(DirectCast(sender, Expander))
        End If
    End Sub

    Private Sub Expander_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        'This is no longer needed except when Expander is initially Collapsed which is not default.
        'Both : expRow_ParentCell_PreviewMouseLeftButtonDown and DataGridCell_Loaded event handlers replace
        'this method.
    End Sub

    Private Sub txtSearchBox_Search(sender As Object, e As RoutedEventArgs) Handles txtSearchBox.Search
        ' Filtering always starts from the full DataContext list, never from the previous result.
        Dim origList = DirectCast(Me.DataContext, List(Of EllipseControl))
        Dim newList = origList.Where(AddressOf MatchesSearch).ToList
        SetItemsSource(origList, newList)
    End Sub

    Private Function MatchesSearch(ec As EllipseControl) As Boolean
        ' Both sides are lowered for a case-insensitive match. An empty box matches every item,
        ' since any string contains "".
        Dim BoxInput = DirectCast(Me.txtSearchBox, TextBox).Text.ToLower
        If ec.DisplayName.ToLower.Contains(BoxInput) Then
            Return True
        ElseIf (From d In ec.Departments
                Where d.Name.ToLower.Contains(BoxInput)).Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub tglShowDetails_Loaded(sender As Object, e As RoutedEventArgs)
        Dim ec = DirectCast(DirectCast(sender, FrameworkElement).DataContext, EllipseControl)

        If ec.Departments.Count = 0 Then
            DirectCast(sender, Primitives.ToggleButton).IsChecked = False
            DirectCast(sender, Primitives.ToggleButton).IsEnabled = False
        Else
            DirectCast(sender, Primitives.ToggleButton).IsEnabled = True
        End If

        ' Each Loaded replaces any earlier pair of this toggle; all pairs are dropped by ClearToggleEllipseControlPairs.
        For Each stale In ToggleEllipseControlPairs.Where(Function(p) p.tglBtn Is sender).ToList
            stale.Dispose()
            ToggleEllipseControlPairs.Remove(stale)
        Next
        ToggleEllipseControlPairs.Add(New ToggleEllipseControlPair(DirectCast(sender, Primitives.ToggleButton), ec))
    End Sub

    Sub ClearToggleEllipseControlPairs()
        ToggleEllipseControlPairs.ForEach(Sub(tecp)
                                              tecp.Dispose()
                                          End Sub)

        ToggleEllipseControlPairs.Clear()
    End Sub

    ''' <summary>
    ''' Links a row's toggle to its item so department changes keep the toggle's enabled and checked
    ''' state current.
    ''' </summary>
    Private Class ToggleEllipseControlPair
        Public tglBtn As Primitives.ToggleButton
        Public WithEvents ec As EllipseControl
        Public Sub New()
            'Empty constructor
        End Sub
        Public Sub New(tgl As Primitives.ToggleButton, e As EllipseControl)
            Me.tglBtn = tgl
            Me.ec = e
        End Sub

        Sub Dispose()
            Me.tglBtn = Nothing
            RemoveHandler Me.ec.DepartmentsChanged, AddressOf Me.ec_DepartmentsChanged
            Me.ec = Nothing
        End Sub

        Private Sub ec_DepartmentsChanged() Handles ec.DepartmentsChanged
            If Me.ec.Departments.Count > 0 Then
                Me.tglBtn.IsEnabled = True
            Else
                Me.tglBtn.IsChecked = False
                Me.tglBtn.IsEnabled = False
            End If
        End Sub
    End Class

End Class
