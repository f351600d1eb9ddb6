' Code-behind for a WPF tool panel that passes its button clicks, test-path toggle state, tree
' selection changes and tree hover changes on to a host as events. The tree lists the elevator
' groups of the currently selected building and is rebound whenever a global building-changed
' event fires. The constructor adds that subscription; hiding the panel removes it, and showing it
' again adds it back. Hover tracking uses prevTreeViewItem so that nested tree items do not raise
' conflicting mouse-in and mouse-out events.
Imports Odyssey
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation

Public Class Elevator_ToolBox
  ''' <summary>
  ''' Holds the item last reported through TreeViewItem_MouseIn. While it is set, entering an item
  ''' whose data is not an Elevator raises nothing. Every MouseLeave clears it.
  ''' </summary>
  Private prevTreeViewItem As TreeViewItem = Nothing

  Event ZoomChanged(ZoomAction As String)
  Private Sub btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomIn.Click
    RaiseEvent ZoomChanged("ZoomIn")
  End Sub

  Private Sub btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomOut.Click
    RaiseEvent ZoomChanged("ZoomOut")
  End Sub

  Private Sub btnZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomReset.Click
    RaiseEvent ZoomChanged("ZoomReset")
  End Sub

  Event TestPathCheckedChanged(IsChecked As Boolean?)
  Private Sub btnTestPath_Checked(sender As Object, e As RoutedEventArgs) Handles btnTestPath.Checked
    RaiseEvent TestPathCheckedChanged(btnTestPath.IsChecked)
  End Sub

  Private Sub btnTestPath_Unchecked(sender As Object, e As RoutedEventArgs) Handles btnTestPath.Unchecked
    RaiseEvent TestPathCheckedChanged(btnTestPath.IsChecked)
  End Sub

  Event ClearSelection()
  Private Sub btnClearSelection_Click(sender As Object, e As RoutedEventArgs) Handles btnClearSelection.Click
    RaiseEvent ClearSelection()
  End Sub

  Event DeleteGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx)
  Private Sub btnDeleteGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteGroup.Click
    ' If an Elevator is selected, its Parent is sent instead, so the handler receives the group in
    ' both cases. When nothing is selected, or the selection is of another type, no event is
    ' raised.
    If TypeOf treeView1.SelectedItem Is VerticalLiftEx Then
      RaiseEvent DeleteGroupRequested(treeView1.SelectedItem)

    ElseIf TypeOf treeView1.SelectedItem Is Elevator Then
      RaiseEvent DeleteGroupRequested(treeView1.SelectedItem.Parent)

    End If
  End Sub

  Event CreateGroupRequested()
  Private Sub btnAddGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnAddGroup.Click
    RaiseEvent CreateGroupRequested()
  End Sub

  Event UpdateGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx,
                             PrevDirection As VerticalLiftDirections)

  Public Sub New()
    InitializeComponent()
    ' Bindings declared in the XAML that have no explicit source resolve against the Application
    ' object.
    DataContext = Application.Current
    AddHandler GlobalFunctions.GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
  End Sub

  Private Sub treeView1_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles treeView1.SelectedItemChanged
    RaiseEvent TreeViewSelectedItemChanged(sender, e)
  End Sub

  Private Sub Elevator_ToolBox_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    If Me.IsVisible = False Then
      ' Unchecking here fires btnTestPath_Unchecked, so the host receives
      ' TestPathCheckedChanged(False) whenever the panel hides.
      btnTestPath.IsChecked = False
      RemoveHandler GlobalFunctions.GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
    Else
      ' Removing the handler before adding it keeps exactly one subscription across repeated show
      ' and hide cycles, including the first show after the constructor has already subscribed.
      RemoveHandler GlobalFunctions.GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
      AddHandler GlobalFunctions.GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
    End If
  End Sub

  Event TreeViewItem_MouseIn(sender As Object)
  Event TreeViewItem_MouseOut(sender As Object)

  Private Sub TreeViewItem_MouseEnter(sender As Object, e As MouseEventArgs)
    ' The DataContext check is late-bound on sender. For example, if a group item is entered first
    ' and the pointer then moves into one of its elevator items, the elevator still raises
    ' MouseIn.
    If IsNothing(prevTreeViewItem) OrElse TypeOf sender.DataContext Is Elevator Then
      prevTreeViewItem = sender
      RaiseEvent TreeViewItem_MouseIn(sender)
    End If
  End Sub

  Private Sub TreeViewItem_MouseLeave(sender As Object, e As MouseEventArgs)
    Dim CurrentTreeViewItem As TreeViewItem = Nothing
    Dim DoOut As Boolean
    prevTreeViewItem = Nothing

    ' If the pointer left a child item but is still over the enclosing tree item, MouseIn is
    ' raised again for that enclosing item instead of MouseOut.
    CurrentTreeViewItem = VisualTreeHelperExtensions.FindAncestor(Of TreeViewItem)(CType(sender, DependencyObject))
    DoOut = True
    If Not IsNothing(CurrentTreeViewItem) Then
      If CurrentTreeViewItem.IsMouseOver Then
        DoOut = False
        prevTreeViewItem = CurrentTreeViewItem
        RaiseEvent TreeViewItem_MouseIn(CurrentTreeViewItem)
      End If
    End If

    If DoOut Then
      RaiseEvent TreeViewItem_MouseOut(sender)
    End If

  End Sub

  Private Sub GlobalEventThingy_CurrentlySelectedBuildingChanged()
    If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
      Dim binding As New Binding("ElevatorGroups")
      binding.Source = GlobalFunctions.CurrentlySelectedBuilding

      ' A binding is used rather than a direct assignment, so the tree follows later changes to
      ' the building's ElevatorGroups.
      treeView1.SetBinding(ItemsControl.ItemsSourceProperty, binding)

    Else
      treeView1.ItemsSource = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Raised from treeView1_SelectedItemChanged with the tree's original sender and arguments
  ''' unchanged.
  ''' </summary>
  Event TreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))

End Class
