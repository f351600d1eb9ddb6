' Manages a WPF panel of building items, each with its own floor list, followed by an add-building
' grid kept as the panel's last child. Buildings come from a click on the add grid or from
' AddBuilding. Both wire each item's selection, delete, floor-selection and add-floor events to
' handlers here, which pass them on as this control's own events. Deleting a building, whether the
' item asks for it or DeleteBuilding is called, frees its id, removes its entries from
' BuildingEntrances and shows the add grid again. The up and down arrow keys step through floors,
' cross into neighbouring buildings and wrap at both ends.
Imports System.Windows

Public Class BuildingsAndFloors_ToolBox

#Region "Events"
    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event BuildingSelected(sender As BuildingToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)
#End Region

#Region "Global Variables"
    Private WithEvents BuildingToolBoxItem As BuildingToolBoxItem
    ''' <summary>
    ''' Goes up on each add and down on each delete. MoveDown and MoveUp cross to another building
    ''' only when it is above 1.
    ''' </summary>
    Public BuildingCount As Integer = 0

    ''' <summary>
    ''' When True, the add grid builds items with the parameterless constructor and assigns no id
    ''' from AllowedBuildingIds. The flag is also copied onto each new item.
    ''' </summary>
    Public IsForElevatorEditor As Boolean = False

#End Region

#Region "Building Ids"
    ''' <summary>
    ''' The constructor fills this with ids 0 to 500, which is 501 entries. An entry is free only
    ''' while frozen and used are both False. Deletion clears both flags on the first entry whose id
    ''' matches the building.
    ''' </summary>
    Public AllowedBuildingIds As New List(Of IdInfo)
    ''' <summary>
    ''' Compared with BuildingsStackPanel.Children.Count, which includes the add grid. With a value
    ''' of 1, one building gives Count 2 &gt; 1 and hides the grid, and removing that building gives
    ''' Count 1 = 1 and shows it again.
    ''' </summary>
    Private MaxBuildings As Integer = 1
#End Region

    Public Sub New()
        InitializeComponent()

        For i As Integer = 0 To 500
            AllowedBuildingIds.Add(New IdInfo(i))
        Next
    End Sub

#Region "Building Toolbox"

    ''' <summary>
    ''' Creates a building from a click on the add grid and selects it. Outside the elevator editor
    ''' the item is built with True and takes the first id that is neither frozen nor used. For
    ''' example, with ids 0 and 1 frozen, id 2 is taken and frozen. If the item is new, that id is
    ''' then pushed to the project data as used.
    ''' </summary>
    Private Sub GridAddBuilding_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles GridAddBuilding.MouseUp
        Dim NewBuilding As BuildingToolBoxItem

        If IsForElevatorEditor = False Then
            NewBuilding = New BuildingToolBoxItem(True)
        Else
            NewBuilding = New BuildingToolBoxItem()
        End If

        NewBuilding.IsForElevatorEditor = IsForElevatorEditor

        If IsForElevatorEditor = False Then
            'Set new building ID to the next available ID
            For i As Integer = 0 To AllowedBuildingIds.Count - 1
                If AllowedBuildingIds(i).frozen = False AndAlso AllowedBuildingIds(i).used = False Then
                    AllowedBuildingIds(i).frozen = True
                    NewBuilding.BuildingId = AllowedBuildingIds(i).id
                    Exit For
                End If
            Next

            If NewBuilding.IsNew = True Then
                CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, NewBuilding.BuildingId, True)
            End If
        End If

        AddHandler NewBuilding.OnSelected, AddressOf BuildingToolBoxItem_OnSelected

        AddHandler NewBuilding.DeleteRequested, AddressOf BuildingToolBoxItem_DeleteRequested

        AddHandler NewBuilding.FloorSelected, AddressOf BuildingToolBoxItem_FloorSelected

        AddHandler NewBuilding.AddNewFloorRequested, AddressOf BuildingToolBoxItem_AddNewFloorRequested

        'Do stack panel stuff

        BuildingsStackPanel.Children.Remove(GridAddBuilding)
        ' Removing and re-adding the add grid keeps it as the last child, so MoveDown and MoveUp
        ' can treat Count - 2 as the index of the last building.
        BuildingsStackPanel.Children.Add(NewBuilding)
        BuildingsStackPanel.Children.Add(GridAddBuilding)

        ' The new building is selected at once. AddBuilding does not do this.
        NewBuilding.Selected = True

        BuildingCount += 1

        If BuildingsStackPanel.Children.Count > MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Keeps only one building selected by deselecting every other BuildingToolBoxItem in the
    ''' panel. The type test skips the add grid. Taking focus afterwards lets the arrow keys reach
    ''' KeyDown.
    ''' </summary>
    Private Sub BuildingToolBoxItem_OnSelected(sender As BuildingToolBoxItem)
        For Each btbi In BuildingsStackPanel.Children
            If btbi Is sender Then Continue For

            If TypeOf (btbi) Is BuildingToolBoxItem Then
                CType(btbi, BuildingToolBoxItem).Selected = False
            End If
        Next

        RaiseEvent BuildingSelected(sender)

        Me.Focus()
    End Sub

    Private Sub BuildingToolBoxItem_FloorSelected(sender As FloorToolBoxItem)
        RaiseEvent FloorSelected(sender)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Handles a delete that the item asks for. A new building only returns its id to the project
    ''' data. An existing building is added to DeletedBuildings, and any of its floors already in
    ''' DeletedFloors are taken out of that list.
    ''' </summary>
    Private Sub BuildingToolBoxItem_DeleteRequested(sender As BuildingToolBoxItem)
        BuildingsStackPanel.Children.Remove(sender)

        If sender.IsNew = True Then
            Call CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, sender.BuildingId, False)
        Else
            CurrentProjectData.DeletedBuildings.Add(sender)

            ' Walking from the end means RemoveAt never shifts an entry that has not been checked
            ' yet. The BuildingEntrances loop below works the same way.
            For i As Integer = CurrentProjectData.DeletedFloors.Count - 1 To 0 Step -1
                Dim fl As FloorToolBoxItem
                fl = CurrentProjectData.DeletedFloors(i)
                If fl.ParentBuilding Is sender Then
                    CurrentProjectData.DeletedFloors.RemoveAt(i)
                End If
            Next
        End If


        ' Both flags are cleared so the add grid can pick this id again.
        AllowedBuildingIds.Where(Function(ii) ii.id = sender.BuildingId).ElementAt(0).frozen = False
        AllowedBuildingIds.Where(Function(ii) ii.id = sender.BuildingId).ElementAt(0).used = False

        If sender.Selected = True Then
            ' Nothing is raised so that listeners see that no building is selected any more.
            RaiseEvent BuildingSelected(Nothing)
        End If

        BuildingCount -= 1


        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(i).Building Is sender Then
                BuildingEntrances.RemoveAt(i)
            End If
        Next


        If BuildingsStackPanel.Children.Count = MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub BuildingToolBoxItem_AddNewFloorRequested(sender As BuildingToolBoxItem)
        RaiseEvent AddNewFloorRequested(sender)
    End Sub

    ''' <summary>
    ''' Adds a building without picking an id, selecting it or pushing anything to the project data,
    ''' and returns the item. DoQuietly selects the constructor that takes True, which is the one
    ''' the add-grid click uses outside the elevator editor.
    ''' </summary>
    Public Function AddBuilding(Optional ByVal DoQuietly As Boolean = False) As BuildingToolBoxItem
        Dim NewBuilding As BuildingToolBoxItem

        If DoQuietly Then
            NewBuilding = New BuildingToolBoxItem(True)
        Else
            NewBuilding = New BuildingToolBoxItem()
        End If

        NewBuilding.IsForElevatorEditor = IsForElevatorEditor

        AddHandler NewBuilding.OnSelected, AddressOf BuildingToolBoxItem_OnSelected

        AddHandler NewBuilding.DeleteRequested, AddressOf BuildingToolBoxItem_DeleteRequested

        AddHandler NewBuilding.FloorSelected, AddressOf BuildingToolBoxItem_FloorSelected

        AddHandler NewBuilding.AddNewFloorRequested, AddressOf BuildingToolBoxItem_AddNewFloorRequested

        'Do stack panel stuff
        BuildingsStackPanel.Children.Remove(GridAddBuilding)
        BuildingsStackPanel.Children.Add(NewBuilding)
        BuildingsStackPanel.Children.Add(GridAddBuilding)

        BuildingCount += 1

        If BuildingsStackPanel.Children.Count > MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Collapsed
        End If

        Return NewBuilding
    End Function

    ''' <summary>
    ''' Removes a building much as the delete handler does. The difference is that an existing
    ''' building is not added to DeletedBuildings and DeletedFloors is not touched. Only a new
    ''' building's id is reported back to the project data.
    ''' </summary>
    Public Sub DeleteBuilding(ByVal btbi As BuildingToolBoxItem)
        BuildingsStackPanel.Children.Remove(btbi)

        If btbi.IsNew = True Then
            Call CurrentProjectData.PushItemIdUsed(LockedItemType.Building, -1, btbi.BuildingId, False)
        End If

        AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAt(0).frozen = False
        AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAt(0).used = False

        If btbi.Selected = True Then
            RaiseEvent BuildingSelected(Nothing)
        End If

        BuildingCount -= 1

        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(i).Building Is btbi Then
                BuildingEntrances.RemoveAt(i)
            End If
        Next

        If BuildingsStackPanel.Children.Count = MaxBuildings Then
            GridAddBuilding.Visibility = Windows.Visibility.Visible
        End If
    End Sub

#End Region

#Region "Key Handling"
    'Key up/down is for moving through the toolbar
    'Arrow up/down keys is for moving to other buildings

    Private Sub BuildingsAndFloors_ToolBox_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The arrow keys are marked handled so nothing else processes them. Any exception thrown
        ' while moving is caught and the handler returns.
        Try
            If e.Key = Input.Key.Down Then
                e.Handled = True
                MoveDown()
            ElseIf e.Key = Input.Key.Up Then
                e.Handled = True
                MoveUp()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Selects the next editable floor of the current building. From the last floor it moves to the
    ''' first floor of the next building, wrapping from the last building to the first. With only
    ''' one building it goes back to that building's own first floor, which is selected without the
    ''' edit check. Each skip moves the index forward and the last-floor branch always exits, so the
    ''' loop ends.
    ''' </summary>
    Private Sub MoveDown()
        If IsNothing(CurrentlySelectedBuilding) Then Exit Sub

        ' IndexOf returns -1 when the selected floor is not in this building, and the first pass
        ' then tries child 0.
        Dim floorIndex As Integer = CurrentlySelectedBuilding.FloorsStackPanel.Children.IndexOf(CurrentlySelectedFloor)

        Do

            ' Count - 2 is taken as the last floor's index. If the panel has only one child, that
            ' value is -1, so an index of -1 moves straight to the next building.
            If floorIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2 Then
                If BuildingCount > 1 Then
                    Dim CurrentBuildingIndex As Integer = BuildingsStackPanel.Children.IndexOf(CurrentlySelectedBuilding)
                    ' Because the add grid is last, Count - 2 is the last building. With three
                    ' buildings, Count is 4, so index 2 wraps to child 0.
                    If CurrentBuildingIndex = BuildingsStackPanel.Children.Count - 2 Then
                        Dim newBuilding As BuildingToolBoxItem
                        newBuilding = BuildingsStackPanel.Children(0)
                        ' A building with no floors is only selected.
                        If newBuilding.FloorCount > 0 Then
                            CType(newBuilding.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                        End If
                        newBuilding.Selected = True
                        Exit Do
                    Else
                        Dim newBuilding As BuildingToolBoxItem
                        newBuilding = BuildingsStackPanel.Children(CurrentBuildingIndex + 1)
                        If newBuilding.FloorCount > 0 Then
                            CType(newBuilding.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                        End If
                        newBuilding.Selected = True
                        Exit Do
                    End If
                Else
                    CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(0), FloorToolBoxItem).IsSelected = True
                    Exit Do
                End If
            End If

            If CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(floorIndex + 1), FloorToolBoxItem).CanCurrentUserEdit = True Then
                CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(floorIndex + 1), FloorToolBoxItem).IsSelected = True
                Exit Do
            Else
                ' A non-editable next floor is skipped and the next pass tries the one after it.
                ' When the skipped floor is the last one, the next pass wraps. Example: Count 6,
                ' index 2, floor 3 locked: the index becomes 3 and floor 4 is tried.
                If floorIndex + 1 >= CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2 Then
                    floorIndex = CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2
                Else
                    floorIndex += 1
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Works as the mirror of MoveDown and selects the previous editable floor. From the first
    ''' floor, or when the floor is not found (-1), it moves to the last floor of the previous
    ''' building. It wraps from the first building to the last, or, with only one building, to that
    ''' building's own last floor. The index only falls, and the branch exits once it reaches 0, so
    ''' the loop ends.
    ''' </summary>
    Private Sub MoveUp()
        If IsNothing(CurrentlySelectedBuilding) Then Exit Sub

        Dim floorIndex As Integer = CurrentlySelectedBuilding.FloorsStackPanel.Children.IndexOf(CurrentlySelectedFloor)

        Do

            If floorIndex <= 0 Then
                If BuildingCount > 1 Then
                    Dim CurrentBuildingIndex As Integer = BuildingsStackPanel.Children.IndexOf(CurrentlySelectedBuilding)
                    If CurrentBuildingIndex = 0 Then
                        Dim newBuilding As BuildingToolBoxItem
                        ' Count - 2 skips the add grid. With three buildings, Count is 4 and the
                        ' wrap lands on child 2.
                        newBuilding = BuildingsStackPanel.Children(BuildingsStackPanel.Children.Count - 2)
                        If newBuilding.FloorCount > 0 Then
                            CType(newBuilding.FloorsStackPanel.Children(newBuilding.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                        End If

                        newBuilding.Selected = True
                        Exit Do
                    Else
                        Dim newBuilding As BuildingToolBoxItem
                        newBuilding = BuildingsStackPanel.Children(CurrentBuildingIndex - 1)
                        If newBuilding.FloorCount > 0 Then
                            CType(newBuilding.FloorsStackPanel.Children(newBuilding.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                        End If

                        newBuilding.Selected = True
                        Exit Do
                    End If
                Else
                    CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(CurrentlySelectedBuilding.FloorsStackPanel.Children.Count - 2), FloorToolBoxItem).IsSelected = True
                    Exit Do
                End If
            End If

            If CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(floorIndex - 1), FloorToolBoxItem).CanCurrentUserEdit = True Then
                CType(CurrentlySelectedBuilding.FloorsStackPanel.Children(floorIndex - 1), FloorToolBoxItem).IsSelected = True
                Exit Do
            Else
                ' Example: index 2 with floor 1 locked gives an index of 1, so the next pass tries
                ' floor 0. When floor 0 is the locked one, the index drops to 0 and the next pass
                ' moves to the previous building.
                If floorIndex - 1 > 0 Then
                    floorIndex -= 1
                Else
                    floorIndex = 0
                End If
            End If
        Loop
    End Sub
#End Region

    ''' <summary>
    ''' A click anywhere on the control gives it keyboard focus, so the arrow-key handler receives
    ''' the keys.
    ''' </summary>
    Private Sub BuildingsAndFloors_ToolBox_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        Me.Focus()
    End Sub
End Class
