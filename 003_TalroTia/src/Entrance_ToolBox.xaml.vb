Imports TalroTia.WpfUtils
''' <summary>
''' Tool panel that links a selected campus node to a selected floor node as a building entrance,
''' and lists, expands and deletes those entrances.
''' </summary>
Public Class Entrance_ToolBox
    ''' <summary>
    ''' Requires the CampusToBuildingEntrancePanel to be child 0 of GraphGrid; any other child there
    ''' makes the CType throw.
    ''' </summary>
    Private Sub btnAddGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnAddGroup.Click
        Dim campusToBuildingEntrancePanel As CampusToBuildingEntrancePanel
        Dim buildingEntranceTBI As BuildingToolBoxItem
        Dim buildingFloorEntranceTBI As FloorToolBoxItem
        Dim campusNode, buildingNode As EllipseControl

        ' Get campusToBuildingEntrancePanel (should be the first item in the GraphGrid.
        campusToBuildingEntrancePanel = CType(HomeWindow2.Instance.GraphGrid.Children(0), CampusToBuildingEntrancePanel)

        ' Is both the building and floor GridContainers do not have any children, no graphpaneles are loaded yet
        ' in order to keep track of anything.
        If campusToBuildingEntrancePanel.GridCampusContainer.Children.Count > 0 AndAlso campusToBuildingEntrancePanel.GridFloorContainer.Children.Count > 0 Then
            ' Get the BuildingTBI and the FloorTBI tagged to the items selected in the comboboxes.
            buildingEntranceTBI = CType(campusToBuildingEntrancePanel.cboBuildings.SelectedItem.Tag, BuildingToolBoxItem)
            buildingFloorEntranceTBI = CType(campusToBuildingEntrancePanel.cboFloors.SelectedItem.Tag, FloorToolBoxItem)

            ' In order to keep track of the actual nodeObjects that are updated, they need to be setup and named.
            ' campusNode will be storing an ellipseControl associated with its own campus.
            campusNode = CType(campusToBuildingEntrancePanel.GridCampusContainer.Children(0), GraphPanel).SelectedNode
            ' buildingNode will be storing an ellipseControl associated with its own floor from its parent
            ' building.
            buildingNode = CType(campusToBuildingEntrancePanel.GridFloorContainer.Children(0), GraphPanel).SelectedNode

            ' Only if both campusNode and buildingNode contain a viable ellipseControl will this proceed
            If Not IsNothing(campusNode) AndAlso Not IsNothing(buildingNode) Then
                ' The building that receives the entrance is flagged unsaved and its update timer
                ' started.
                buildingEntranceTBI.IsBuildingSaved = False
                buildingEntranceTBI.Start_LockedUpdateTimer()
                ' Add this new building entrance to the central repository. The creation of a new building
                ' entrance does not depend upon the physical existance of a building entrance in a GraphPanel.
                BuildingEntrances.Add(New BuildingEntrance(BuildingEntrances.Count, campusNode, buildingEntranceTBI, buildingFloorEntranceTBI, buildingNode))
                ' Clear the selectedNodes.
                CType(campusToBuildingEntrancePanel.GridCampusContainer.Children(0), GraphPanel).ClearSelectedNode()
                CType(campusToBuildingEntrancePanel.GridFloorContainer.Children(0), GraphPanel).ClearSelectedNode()
            End If
        End If
    End Sub

    Private Sub btnDeleteGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteGroup.Click
        If Not IsNothing(ListView1.SelectedItem) Then
            ' Only a BuildingEntrance has a Building to flag unsaved before it is removed.
            If TypeOf (ListView1.SelectedItem) Is BuildingEntrance Then
                Dim setToFalseTemp = CType(ListView1.SelectedItem, BuildingEntrance)
                setToFalseTemp.Building.IsBuildingSaved = False
                setToFalseTemp.Building.Start_LockedUpdateTimer()
            End If
            ' Remove the currently selected ListView item.
            BuildingEntrances.Remove(CType(ListView1.SelectedItem, BuildingEntrance))
        End If
    End Sub

    Private Sub Entrance_ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Assigned once the control loads, this replaces the XAML ItemsSource binding with the
        ' shared BuildingEntrances collection that the add and delete buttons change.
        ListView1.ItemsSource = BuildingEntrances
    End Sub

    Private Sub ListViewItem_Selected(sender As Object, e As RoutedEventArgs)
        ' When a ListView item is selected by the end user, highlight the ListView as well as 
        ' opening the expander.
        Dim childExpander = DirectCast(sender, DependencyObject).FindDescendant(Of Expander)()
        ' Nothing is done when the item holds no Expander.
        If Not IsNothing(childExpander) Then
            childExpander.IsExpanded = True
        End If
    End Sub

    Private Sub ListViewItem_Unselected(sender As Object, e As RoutedEventArgs)
        ' When the ListView item loses focus, collapse the expander.
        Dim childExpander = DirectCast(sender, DependencyObject).FindDescendant(Of Expander)()
        If Not IsNothing(childExpander) Then
            childExpander.IsExpanded = False
        End If
    End Sub

    Private Sub Expander_Expanded(sender As Object, e As RoutedEventArgs)
        ' When the expander within the ListView Item description is expanded, finally select the
        ' associted ListView item.
        Dim parentListViewItem = DirectCast(sender, DependencyObject).FindAncestor(Of ListViewItem)()
        If Not IsNothing(parentListViewItem) Then
            ' Clearing the selection first unselects any previously selected item, whose
            ' Unselected handler then collapses its expander, before this item is selected.
            If Not parentListViewItem.IsSelected Then
                ListView1.SelectedIndex = -1
                parentListViewItem.IsSelected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selected/Expanded and Unselected/Collapsed trigger each other; the cycle ends because
    ''' setting IsExpanded or IsSelected to its current value raises no event.
    ''' </summary>
    Private Sub Expander_Collapsed(sender As Object, e As RoutedEventArgs)
        Dim parentListViewItem = DirectCast(sender, DependencyObject).FindAncestor(Of ListViewItem)()
        If Not IsNothing(parentListViewItem) Then
            parentListViewItem.IsSelected = False
        End If
    End Sub
End Class
