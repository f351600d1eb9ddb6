' Manages building entrances, each a link between a node in a campus graph and a node in a floor
' graph. The Add button builds a BuildingEntrance from the node selected in each panel and appends
' it to GlobalFunctions.BuildingEntrances, which the list view shows once loaded. Hovering a list
' item paints that entrance's two nodes red and records them in highlightedNodes so
' ClearHighlightedGroups can restore them later. Every handler reads the first child of
' HomeWindow2.Instance.GraphGrid as a CampusToBuildingEntrancePanel and the first child of each of
' its containers as a GraphPanel. A list item's selection and its Expander's expansion are kept in
' step in both directions.
Imports Odyssey
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class Entrance_ToolBox

#Region "Variables"

    ''' <summary>
    ''' Nodes painted red by a hover; ClearHighlightedGroups drops them again and resets their fill.
    ''' </summary>
    Dim highlightedNodes As New List(Of EllipseControl)
    Dim selectedNodes As New List(Of EllipseControl)
    ''' <summary>
    ''' Item last passed to ListViewItem_MouseIn; set to Nothing on every mouse leave.
    ''' </summary>
    Dim prevListViewItem As ListViewItem = Nothing

#End Region

#Region "Manage BuildingEntrance"

    ''' <summary>
    ''' Does nothing unless both containers hold a panel and each panel has a selected node. The
    ''' building is marked unsaved and its locked-update timer is started before the entrance is
    ''' added.
    ''' </summary>
    Private Sub btnAddGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnAddGroup.Click
        Dim CampusEntrancePanel As CampusToBuildingEntrancePanel = HomeWindow2.Instance.GraphGrid.Children(0)
        If CampusEntrancePanel.GridCampusContainer.Children.Count > 0 AndAlso CampusEntrancePanel.GridFloorContainer.Children.Count > 0 Then
            Dim bldg As BuildingToolBoxItem = CampusEntrancePanel.cboBuildings.SelectedItem.Tag
            Dim floor As FloorToolBoxItem = CampusEntrancePanel.cboFloors.SelectedItem.Tag

            Dim campusPanel As GraphPanel = CampusEntrancePanel.GridCampusContainer.Children(0)
            Dim floorPanel As GraphPanel = CampusEntrancePanel.GridFloorContainer.Children(0)

            Dim ec As EllipseControl = campusPanel.SelectedNode
            Dim ef As EllipseControl = floorPanel.SelectedNode

            If Not IsNothing(ec) AndAlso Not IsNothing(ef) Then
                bldg.IsBuildingSaved = False
                bldg.Start_LockedUpdateTimer()
                ' The first argument is the current count, so with 3 entrances already listed the
                ' new one gets 3.
                GlobalFunctions.BuildingEntrances.Add(New BuildingEntrance(GlobalFunctions.BuildingEntrances.Count, ec, bldg, floor, ef))
                ' Both selections are cleared so the next pair must be picked again.
                campusPanel.ClearSelectedNode()
                floorPanel.ClearSelectedNode()
            End If
        End If
    End Sub

    Private Sub btnClearSelection_Click(sender As Object, e As RoutedEventArgs) Handles btnClearSelection.Click
        Dim CampusEntrancePanel As CampusToBuildingEntrancePanel = HomeWindow2.Instance.GraphGrid.Children(0)
        ' Clears the selection on every GraphPanel in either container; empty containers add
        ' nothing to the loop.
        For Each gp In CampusEntrancePanel.GridCampusContainer.Children.OfType(Of GraphPanel).Concat(CampusEntrancePanel.GridFloorContainer.Children.OfType(Of GraphPanel))
            gp.ClearSelectedNode()
        Next
    End Sub

    ''' <summary>
    ''' Only a BuildingEntrance flags its building unsaved, but any selected item is removed from
    ''' the collection.
    ''' </summary>
    Private Sub btnDeleteGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteGroup.Click
        If Not IsNothing(ListView1.SelectedItem) Then
            If TypeOf ListView1.SelectedItem Is BuildingEntrance Then
                Dim be As BuildingEntrance = ListView1.SelectedItem
                be.Building.IsBuildingSaved = False
                be.Building.Start_LockedUpdateTimer()
            End If
            GlobalFunctions.BuildingEntrances.Remove(ListView1.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Clears earlier highlights first, so only one entrance's pair is red at a time. The sender's
    ''' DataContext is read as a BuildingEntrance, and its waypoints are matched by Equals against
    ''' the nodes each panel shows; a waypoint with no match is skipped.
    ''' </summary>
    Private Sub ListViewItem_MouseIn(sender As Object)
        ClearHighlightedGroups()
        Dim CampusEntrancePanel As CampusToBuildingEntrancePanel = HomeWindow2.Instance.GraphGrid.Children(0)
        If CampusEntrancePanel.GridCampusContainer.Children.Count > 0 Then
            Dim campusPanel As GraphPanel = CampusEntrancePanel.GridCampusContainer.Children(0)
            Dim be As BuildingEntrance = sender.DataContext
            Dim r = From ec In campusPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                    Where ec.Equals(be.CampusWaypoint)
            Dim selectedEllipseControl As EllipseControl = r.FirstOrDefault()
            If Not IsNothing(selectedEllipseControl) Then
                selectedEllipseControl.Fill = Brushes.Red
                selectedEllipseControl.Selected = True
                highlightedNodes.Add(selectedEllipseControl)
            End If
        End If
        If CampusEntrancePanel.GridFloorContainer.Children.Count > 0 Then
            Dim floorPanel As GraphPanel = CampusEntrancePanel.GridFloorContainer.Children(0)
            Dim be As BuildingEntrance = sender.DataContext
            Dim r = From ec In floorPanel.NodesPanel.Children.OfType(Of EllipseControl)()
                    Where ec.Equals(be.FloorWaypoint)
            Dim selectedEllipseControl As EllipseControl = r.FirstOrDefault()
            If Not IsNothing(selectedEllipseControl) Then
                selectedEllipseControl.Fill = Brushes.Red
                selectedEllipseControl.Selected = True
                highlightedNodes.Add(selectedEllipseControl)
            End If
        End If
    End Sub

    Private Sub ListViewItem_MouseOut(sender As Object)
        ClearHighlightedGroups()
    End Sub

    Private Sub ClearHighlightedGroups()
        Dim CampusEntrancePanel As CampusToBuildingEntrancePanel = HomeWindow2.Instance.GraphGrid.Children(0)
        If CampusEntrancePanel.GridCampusContainer.Children.Count > 0 Then
            Dim campusPanel As GraphPanel = CampusEntrancePanel.GridCampusContainer.Children(0)
            ' Walks backwards so RemoveAt does not shift entries not yet visited. This pass
            ' handles only nodes shown in the campus panel and leaves the rest for the floor pass.
            For i As Integer = highlightedNodes.Count - 1 To 0 Step -1
                Dim ellipseNode As EllipseControl = highlightedNodes.Item(i)
                If campusPanel.NodesPanel.Children.Contains(ellipseNode) Then
                    ' A node that is the panel's own selected node keeps its selected state and
                    ' fill, but is still dropped from the list.
                    If IsNothing(campusPanel.SelectedNode) OrElse Not campusPanel.SelectedNode.Equals(ellipseNode) Then
                        ellipseNode.Selected = False
                        ' Replacing the red local Fill with this binding returns the node to the
                        ' display-settings brush.
                        ellipseNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                    End If
                    highlightedNodes.RemoveAt(i)
                End If
            Next
        End If
        If CampusEntrancePanel.GridFloorContainer.Children.Count > 0 Then
            Dim floorPanel As GraphPanel = CampusEntrancePanel.GridFloorContainer.Children(0)
            ' Unlike the campus pass, this one checks no membership, so every remaining entry is
            ' removed whenever a floor panel exists.
            For i As Integer = highlightedNodes.Count - 1 To 0 Step -1
                Dim ellipseNode As EllipseControl = highlightedNodes.Item(i)
                If IsNothing(floorPanel.SelectedNode) OrElse Not floorPanel.SelectedNode.Equals(ellipseNode) Then
                    ellipseNode.Selected = False
                    ellipseNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                End If
                highlightedNodes.RemoveAt(i)
            Next
        End If
    End Sub

    Private Sub ListViewItem_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        ' Highlights when no item is tracked or when the sender carries a BuildingEntrance.
        If IsNothing(prevListViewItem) OrElse TypeOf sender.DataContext Is BuildingEntrance Then
            prevListViewItem = sender
            ListViewItem_MouseIn(sender)
        End If
    End Sub

    Private Sub ListViewItem_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
        prevListViewItem = Nothing
        ' Leaving an inner element while its enclosing ListViewItem is still under the mouse
        ' re-highlights that item instead of clearing.
        Dim lvi As ListViewItem = VisualTreeHelperExtensions.FindAncestor(Of ListViewItem)(sender)
        Dim isMouseOut As Boolean = True
        If Not IsNothing(lvi) AndAlso lvi.IsMouseOver Then
            isMouseOut = False
            prevListViewItem = lvi
            ListViewItem_MouseIn(lvi)
        End If
        If isMouseOut Then
            ListViewItem_MouseOut(sender)
        End If
    End Sub

    Private Sub Entrance_ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The list shows the shared collection itself, so the Add and Delete buttons change what
        ' it displays.
        ListView1.ItemsSource = GlobalFunctions.BuildingEntrances
    End Sub

    Private Sub ListViewItem_Selected(sender As Object, e As RoutedEventArgs)
        ' Selecting an item expands the first Expander inside it; Unselected collapses it again.
        Dim exp As Expander = VisualTreeHelperExtensions.FindDescendant(Of Expander)(sender)
        If Not IsNothing(exp) Then
            exp.IsExpanded = True
        End If
    End Sub

    Private Sub ListViewItem_Unselected(sender As Object, e As RoutedEventArgs)
        Dim exp As Expander = VisualTreeHelperExtensions.FindDescendant(Of Expander)(sender)
        If Not IsNothing(exp) Then
            exp.IsExpanded = False
        End If
    End Sub

    Private Sub Expander_Collapsed(sender As Object, e As RoutedEventArgs)
        ' Collapsing an Expander deselects its item, the reverse of the Unselected handler.
        Dim lvi As ListViewItem = VisualTreeHelperExtensions.FindAncestor(Of ListViewItem)(sender)
        If Not IsNothing(lvi) Then
            lvi.IsSelected = False
        End If
    End Sub

    Private Sub Expander_Expanded(sender As Object, e As RoutedEventArgs)
        Dim lvi As ListViewItem = VisualTreeHelperExtensions.FindAncestor(Of ListViewItem)(sender)
        If Not IsNothing(lvi) Then
            If Not lvi.IsSelected Then
                ' Clearing the selection first unselects every other item, whose Unselected
                ' handler collapses its Expander, so only this item stays expanded.
                ListView1.SelectedIndex = -1
                lvi.IsSelected = True
            End If
        End If
    End Sub

#End Region

End Class
