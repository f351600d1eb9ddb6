Imports System.Windows

Partial Public Class BuildingsAndFloors_ToolBox
    Inherits System.Windows.Controls.UserControl
    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event BuildingSelected(sender As BuildingToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)
    Private WithEvents BuildingToolBoxItem As BuildingToolBoxItem
    ''' <summary>
    ''' BuildingCount counts building items only, not the add grid, so it stays one less than
    ''' BuildingsStackPanel.Children.Count.
    ''' </summary>
    Public BuildingCount As Integer = 0
    Public IsForElevatorEditor As Boolean = False
    Public AllowedBuildingIds As New List(Of IdInfo)
    ''' <summary>
    ''' MaxBuildings is compared with Children.Count, which includes the add grid.
    ''' </summary>
    Private MaxBuildings As Integer = 1

    Private Sub GridAddBuilding_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles GridAddBuilding.MouseUp
        Dim btbi As BuildingToolBoxItem
        If IsForElevatorEditor = False Then
            btbi = New BuildingToolBoxItem(True)
        Else
            btbi = New BuildingToolBoxItem
        End If
        btbi.IsForElevatorEditor = IsForElevatorEditor
        ' The elevator editor path claims no building id and registers nothing.
        If IsForElevatorEditor = False Then
            ' Claims the first id that is neither frozen nor used. If every id is taken,
            ' BuildingId keeps its initial value.
            For i As Integer = 0 To AllowedBuildingIds.Count - 1
                If AllowedBuildingIds(i).frozen = False AndAlso AllowedBuildingIds(i).used = False Then
                    AllowedBuildingIds(i).frozen = True
                    btbi.BuildingId = AllowedBuildingIds(i).id
                    Exit For
                End If
            Next
            ' Registers the claimed id in the project data. Deletion passes False to the same call
            ' to release it.
            If btbi.IsNew Then CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, btbi.BuildingId, True)
        End If

        AddHandler btbi.OnSelected, AddressOf BuildingToolBoxItem_OnSelected
        AddHandler btbi.DeleteRequested, AddressOf BuildingToolBoxItem_DeleteRequested
        AddHandler btbi.FloorSelected, AddressOf BuildingToolBoxItem_FloorSelected
        AddHandler btbi.AddNewFloorRequested, AddressOf BuildingToolBoxItem_AddNewFloorRequested
        ' The add grid is taken out and put back so it always stays the last child. The navigation
        ' code relies on that when it treats Count - 2 as the last building.
        BuildingsStackPanel.Children.Remove(GridAddBuilding)
        BuildingsStackPanel.Children.Add(btbi)
        BuildingsStackPanel.Children.Add(GridAddBuilding)
        btbi.Selected = True
        BuildingCount += 1
        ' Children counts the add grid too, so with MaxBuildings = 1 a single building gives Count
        ' 2 and the add grid is hidden.
        If BuildingsStackPanel.Children.Count > MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub BuildingToolBoxItem_OnSelected(sender As BuildingToolBoxItem)
        For Each child In BuildingsStackPanel.Children
            If child Is sender = False AndAlso TypeOf child Is BuildingToolBoxItem Then
                DirectCast(child, BuildingToolBoxItem).Selected = False
            End If
        Next
        RaiseEvent BuildingSelected(sender)
        ' Pulling focus back to the toolbox keeps KeyDown receiving the arrow keys after a click
        ' on an item.
        Me.Focus()
    End Sub

    Private Sub BuildingToolBoxItem_FloorSelected(sender As FloorToolBoxItem)
        RaiseEvent FloorSelected(sender)
        Me.Focus()
    End Sub

    Private Sub BuildingToolBoxItem_DeleteRequested(sender As BuildingToolBoxItem)
        BuildingsStackPanel.Children.Remove(sender)
        If sender.IsNew Then
            'remove buildingid from used list
            CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, sender.BuildingId, False)
        Else
            'mark this item for deletion on the server.
            CurrentProjectData.DeletedBuildings.Add(sender)
            'remove any children deleted items that might still exist 
            'in deleted items because they were actually created and
            'deleted before a save occured.
            For i As Integer = CurrentProjectData.DeletedFloors.Count - 1 To 0 Step -1
                If CurrentProjectData.DeletedFloors(i).ParentBuilding Is sender Then
                    CurrentProjectData.DeletedFloors.RemoveAt(i)
                End If
            Next
        End If

        ' Releases the id so a later add can claim it. The id must be present in
        ' AllowedBuildingIds, which New seeds with 0 to 500.
        AllowedBuildingIds.Where(Function(ii) ii.id = sender.BuildingId).ElementAtOrDefault(0).frozen = False
        AllowedBuildingIds.Where(Function(ii) ii.id = sender.BuildingId).ElementAtOrDefault(0).used = False

        ' Only a selected building clears the selection, so listeners get Nothing rather than the
        ' removed item.
        If sender.Selected = True Then
            RaiseEvent BuildingSelected(Nothing)
        End If
        ' Entrances are walked backwards below so RemoveAt does not shift entries still to be
        ' checked.
        BuildingCount -= 1

        'We assume here that the BuildingEntrances are already cleared of the buildings entrances at the form level.
        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(i).Building Is CType(sender, BuildingToolBoxItem) Then BuildingEntrances.RemoveAt(i)
        Next
        ' Once the last building is removed, only the add grid is left. Count 1 equals
        ' MaxBuildings, and the add grid shows again.
        If BuildingsStackPanel.Children.Count = MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub BuildingToolBoxItem_AddNewFloorRequested(sender As BuildingToolBoxItem)
        RaiseEvent AddNewFloorRequested(sender)
    End Sub


    ''' <summary>
    ''' Adds a building without claiming an id from AllowedBuildingIds and without selecting it.
    ''' DoQuietly only chooses the constructor.
    ''' </summary>
    Public Function AddBuilding(Optional ByVal DoQuietly As Boolean = False) As BuildingToolBoxItem
        Dim btbi As BuildingToolBoxItem
        If DoQuietly Then
            btbi = New BuildingToolBoxItem(True)
        Else
            btbi = New BuildingToolBoxItem
        End If
        btbi.IsForElevatorEditor = IsForElevatorEditor
        AddHandler btbi.OnSelected, AddressOf BuildingToolBoxItem_OnSelected
        AddHandler btbi.DeleteRequested, AddressOf BuildingToolBoxItem_DeleteRequested
        AddHandler btbi.FloorSelected, AddressOf BuildingToolBoxItem_FloorSelected
        AddHandler btbi.AddNewFloorRequested, AddressOf BuildingToolBoxItem_AddNewFloorRequested
        BuildingsStackPanel.Children.Remove(GridAddBuilding)
        BuildingsStackPanel.Children.Add(btbi)
        BuildingsStackPanel.Children.Add(GridAddBuilding)
        BuildingCount += 1
        If BuildingsStackPanel.Children.Count > MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Hidden
        End If
        Return btbi
    End Function

    ''' <summary>
    ''' Unlike the user path, a building that is not new is not added to DeletedBuildings here, and
    ''' DeletedFloors is left alone.
    ''' </summary>
    Public Sub DeleteBuilding(ByVal btbi As BuildingToolBoxItem)
        BuildingsStackPanel.Children.Remove(btbi)
        If btbi.IsNew Then
            'remove buildingid from used list
            CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, btbi.BuildingId, False)
        End If

        AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAtOrDefault(0).frozen = False
        AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAtOrDefault(0).used = False

        If btbi.Selected = True Then
            RaiseEvent BuildingSelected(Nothing)
        End If
        BuildingCount -= 1
        'We assume here that the BuildingEntrances are already cleared of the buildings entrances at the form level.
        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(i).Building Is CType(btbi, BuildingToolBoxItem) Then BuildingEntrances.RemoveAt(i)
        Next
        If BuildingsStackPanel.Children.Count = MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub BuildingsAndFloors_ToolBox_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.Key = System.Windows.Input.Key.Down Then
                ' Marking the key handled stops the arrow key routing further up the tree.
                e.Handled = True
                MoveDown()
            ElseIf e.Key = System.Windows.Input.Key.Up Then
                e.Handled = True
                MoveUp()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next floor the user may edit. Floor panels end with an add item, so Count - 2
    ''' is the last floor; for example, 3 floors give Count 4 and last index 2. Past the last floor
    ''' it goes to the next building, wrapping from the last building to the first.
    ''' </summary>
    Private Sub MoveDown()
        If IsNothing(CurrentlySelectedBuilding) = False Then
            ' IndexOf returns -1 when the selected floor is not in this building, so the search
            ' starts at floor 0.
            Dim FloorsIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.IndexOf(CurrentlySelectedFloor)
            While True
                ' Uneditable floors are skipped. With 4 floors (Count 5), starting at index 0 with
                ' floors 1 and 2 not editable, the index goes to 1, then to 2, and floor 3 is
                ' checked. If floor 3 is not editable either, the index goes to 3. That equals Count -
                ' 2 and hands off to the next building.
                If FloorsIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2 Then
                    If BuildingCount > 1 Then
                        ' Child 0 is always a building when BuildingCount > 1, since the add grid
                        ' is the last child.
                        Dim BuildingsIndex = BuildingsStackPanel.Children.IndexOf(CurrentlySelectedBuilding)
                        If BuildingsIndex = BuildingsStackPanel.Children.Count - 2 Then
                            'We are on the last building, just go to the first one instead and return.
                            Dim FirstCTBI As BuildingToolBoxItem = BuildingsStackPanel.Children(0)
                            If FirstCTBI.FloorCount > 0 Then
                                ' The first floor of the next building is selected without
                                ' checking CanCurrentUserEdit.
                                CType(FirstCTBI.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                            End If
                            FirstCTBI.Selected = True
                            Return
                        Else
                            'Move on to the next building down and return.
                            Dim NextCTBI As BuildingToolBoxItem = BuildingsStackPanel.Children(BuildingsIndex + 1)
                            If NextCTBI.FloorCount > 0 Then
                                CType(NextCTBI.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                            End If
                            NextCTBI.Selected = True
                            Return
                        End If
                    Else
                        'We have only one building so just select its first floor and bail out.
                        CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                        Return
                    End If
                Else
                    'Loop through one item at a time until we get to a valid one but not past the last floor.

                    'Check next item index is still within bounds of floors count.
                    If DirectCast(CurrentlySelectedBuilding.FloorsStackPanel.Children(FloorsIndex + 1), FloorToolBoxItem).CanCurrentUserEdit Then
                        'we found one we can move to, jump to it and break out
                        DirectCast(CurrentlySelectedBuilding.FloorsStackPanel.Children(FloorsIndex + 1), FloorToolBoxItem).IsSelected = True
                        Return
                    Else
                        'loop again checking against the next one down until we hit the last one (non Add button)
                        If FloorsIndex + 1 < CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2 Then
                            'OK still within our bounds, keep looping, incrementing the index
                            FloorsIndex += 1
                        Else
                            'past the end so set the selected index back to the last floor and break.
                            FloorsIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2
                        End If
                    End If
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Mirror of MoveDown: steps to the previous editable floor. At or before floor 0 it goes to
    ''' the last floor of the previous building, wrapping from the first building to the last.
    ''' </summary>
    Private Sub MoveUp()
        If IsNothing(CurrentlySelectedBuilding) = False Then
            Dim FloorsIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.IndexOf(CurrentlySelectedFloor)
            While True
                ' Starting at index 3 of 4 floors with floors 2 and 1 not editable, the index goes
                ' to 2, then to 1, and floor 0 is checked. If floor 0 is not editable either, the
                ' index drops below 0. That ends the search and hands off to the previous
                ' building.
                If FloorsIndex <= 0 Then
                    If BuildingCount > 1 Then
                        Dim BuildingsIndex = BuildingsStackPanel.Children.IndexOf(CurrentlySelectedBuilding)
                        ' Count - 2 is the last building because the add grid is always the final
                        ' child. Likewise Count - 2 in a floor panel skips its add item.
                        If BuildingsIndex = 0 Then
                            'We are on the first building, so go to the last one in the list and select it.
                            Dim LastCTBI As BuildingToolBoxItem = BuildingsStackPanel.Children(BuildingsStackPanel.Children.Count - 2)
                            If LastCTBI.FloorCount > 0 Then
                                CType(LastCTBI.FloorsStackPanel.Children(LastCTBI.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                            End If
                            LastCTBI.Selected = True
                            Return
                        Else
                            'Move on to the next building up and return.
                            Dim PrevCTBI As BuildingToolBoxItem = BuildingsStackPanel.Children(BuildingsIndex - 1)
                            If PrevCTBI.FloorCount > 0 Then
                                CType(PrevCTBI.FloorsStackPanel.Children(PrevCTBI.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                            End If
                            PrevCTBI.Selected = True
                            Return
                        End If
                    Else
                        'We have only one building so just select its last floor and bail out.
                        CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                        Return
                    End If
                Else
                    'Loop through one item at a time until we get to a valid one but not before the 0th item.

                    'Check next item index is still within bounds of floors count.
                    If DirectCast(CurrentlySelectedBuilding.FloorsStackPanel.Children(FloorsIndex - 1), FloorToolBoxItem).CanCurrentUserEdit Then
                        'we found one we can move to, jump to it and break out
                        DirectCast(CurrentlySelectedBuilding.FloorsStackPanel.Children(FloorsIndex - 1), FloorToolBoxItem).IsSelected = True
                        Return
                    Else
                        'loop again checking against the next one up until we hit the first one
                        If FloorsIndex - 1 > 0 Then
                            'OK still within our bounds, keep looping, decrementing the index
                            FloorsIndex -= 1
                        Else
                            'past the start so move the index before the first floor and break.
                            FloorsIndex -= 2
                        End If
                    End If
                End If
            End While
        End If
    End Sub

    Private Sub BuildingsAndFloors_ToolBox_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Seeds 501 ids, 0 through 500 inclusive, for GridAddBuilding_MouseUp to hand out.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        For i As Integer = 0 To 500
            AllowedBuildingIds.Add(New IdInfo(i))
        Next
    End Sub

End Class
