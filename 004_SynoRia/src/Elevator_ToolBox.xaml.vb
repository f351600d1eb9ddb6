' Turns the toolbox's buttons, tree selection and tree-item hover into events for a hosting view,
' and keeps its tree showing the elevator groups of the currently selected building. The zoom,
' test-path, clear, add and delete buttons only raise events, so the host does the work. Whenever
' the shared building-changed event fires, the tree's items source is bound again. That
' subscription is dropped while the control is hidden and restored when it is shown. Hover
' tracking keeps one remembered item, so moving between nested group and elevator rows is reported
' as a single enter or leave.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Automation
Imports System.Windows.Input
Imports GlobalFunctions

Public Class Elevator_ToolBox

    ''' <summary>
    ''' Handlers receive one of the literals "ZoomIn", "ZoomOut" or "ZoomReset" and must compare
    ''' against those exact strings.
    ''' </summary>
    Public Event ZoomChanged(ZoomAction As String)
    Public Event TestPathCheckedChanged(IsChecked As Boolean?)
    Public Event TreeViewSelectedItemChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object))
    Public Event ClearSelection()
    Public Event CreateGroupRequested()
    Public Event DeleteGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx)
    Public Event UpdateGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx, PrevDirection As VerticalLiftDirections)
    Public Event TreeViewItem_MouseIn(sender As Object)
    Public Event TreeViewItem_MouseOut(sender As Object)

    Private Sub btnZoomIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomIn.Click
        RaiseEvent ZoomChanged("ZoomIn")
    End Sub
    Private Sub btnZoomOut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomOut.Click
        RaiseEvent ZoomChanged("ZoomOut")
    End Sub
    Private Sub btnZoomReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomReset.Click
        RaiseEvent ZoomChanged("ZoomReset")
    End Sub

    ''' <summary>
    ''' The Checked and Unchecked handlers both forward the button's current state, so handlers get
    ''' True or False rather than a toggle signal.
    ''' </summary>
    Private Sub btnTestPath_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnTestPath.Checked
        RaiseEvent TestPathCheckedChanged(btnTestPath.IsChecked)
    End Sub
    Private Sub btnTestPath_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnTestPath.Unchecked
        RaiseEvent TestPathCheckedChanged(btnTestPath.IsChecked)
    End Sub
    Private Sub btnClearSelection_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnClearSelection.Click
        RaiseEvent ClearSelection()
    End Sub
    Private Sub btnDeleteGroup_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnDeleteGroup.Click
        ' A selected group is passed directly, and a selected elevator is replaced by its Parent
        ' group; any other selection, including none, raises nothing.
        If TypeOf treeView1.SelectedItem Is VerticalLiftEx Then
            RaiseEvent DeleteGroupRequested(treeView1.SelectedItem)
        ElseIf TypeOf treeView1.SelectedItem Is Elevator Then
            RaiseEvent DeleteGroupRequested(treeView1.SelectedItem.Parent)
        End If
    End Sub
    Private Sub btnAddGroup_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnAddGroup.Click
        RaiseEvent CreateGroupRequested()
    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Application.Current

        ' The visibility handler later removes and re-adds this same handler.
        AddHandler GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
    End Sub

    Private Sub treeView1_SelectedItemChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles treeView1.SelectedItemChanged
        RaiseEvent TreeViewSelectedItemChanged(sender, e)
    End Sub

    Private Sub Elevator_ToolBox_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Me.IsVisible Then

            ' Removing before adding keeps exactly one subscription when the control is shown,
            ' including the first time after the constructor has already subscribed.
            RemoveHandler GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
            AddHandler GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
        Else

            ' Hiding the toolbox clears the test-path toggle, which raises TestPathCheckedChanged
            ' with False through the Unchecked handler.
            btnTestPath.IsChecked = False
            RemoveHandler GlobalEventThingy.CurrentlySelectedBuildingChanged, AddressOf GlobalEventThingy_CurrentlySelectedBuildingChanged
        End If
    End Sub

    ''' <summary>
    ''' Holds the item currently reported as hovered; Nothing means no item is active.
    ''' </summary>
    Dim prevTreeViewItem As TreeViewItem = Nothing
    Private Sub TreeViewItem_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' An enter is reported only when no item is active or the hovered item holds an Elevator.
        ' An elevator row nested in a group therefore takes over from the group, while a group
        ' entered during another hover is ignored.
        If IsNothing(prevTreeViewItem) OrElse TypeOf (sender.DataContext) Is Elevator Then
            prevTreeViewItem = CType(sender, TreeViewItem)
            RaiseEvent TreeViewItem_MouseIn(sender)
        End If
    End Sub
    Private Sub TreeViewItem_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        prevTreeViewItem = Nothing
        ' If the enclosing tree item still has the mouse over it, that parent is reported as
        ' entered instead of raising a leave. For example, moving from an elevator row back onto
        ' its group re-raises MouseIn for the group.
        Dim fatherTreeViewItem As TreeViewItem = CType(sender, DependencyObject).FindAncestor(Of TreeViewItem)()

        Dim raiseLeave As Boolean = True
        If Not IsNothing(fatherTreeViewItem) Then
            If CType(fatherTreeViewItem, TreeViewItem).IsMouseOver Then
                raiseLeave = False
                prevTreeViewItem = fatherTreeViewItem
                RaiseEvent TreeViewItem_MouseIn(fatherTreeViewItem)

            End If
        End If
        If raiseLeave Then
            RaiseEvent TreeViewItem_MouseOut(sender)
        End If
    End Sub

    Private Sub GlobalEventThingy_CurrentlySelectedBuildingChanged()

        ' A binding rather than a one-time assignment lets later changes to the building's
        ' ElevatorGroups refresh the tree. With no building, assigning Nothing replaces the
        ' binding and empties the tree.
        If Not IsNothing(CurrentlySelectedBuilding) Then
            Dim BindingReference As New Binding("ElevatorGroups")
            BindingReference.Source = CurrentlySelectedBuilding

            treeView1.SetBinding(ItemsControl.ItemsSourceProperty, BindingReference)
        Else
            treeView1.ItemsSource = Nothing
        End If

    End Sub

End Class
