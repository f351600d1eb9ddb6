' Hosts a single campus-map item above a nested buildings-and-floors toolbox and keeps the
' selection exclusive between them. Selection events from the nested toolbox clear the campus
' map's selection and are then raised again from this control. Selecting the campus map deselects
' the current building, then raises BuildingSelected(Nothing) before CampusMapSelected. The "add
' campus map" grid is shown only in a campus project with no map present, and both delete paths
' also empty BuildingEntrances.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Campus_ToolBox
    Inherits UserControl

    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event BuildingSelected(sender As BuildingToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)
    Public Event CampusMapSelected(sender As CampusMapToolBoxItem)
    Public Event AddNewCampusMapRequested(sender As Campus_ToolBox)

    ''' <summary>
    ''' Declared WithEvents so that assigning a new item rewires the DeleteRequested and Selected
    ''' handlers to it, and setting it to Nothing detaches them.
    ''' </summary>
    Public WithEvents CampusMap As CampusMapToolBoxItem
    Public Sub AddCampusMapToolBoxItem(cmtbi As CampusMapToolBoxItem)
        Me.CampusMap = cmtbi
        Me.CampusStackPanel.Children.Insert(0, cmtbi)
        GridAddCampusMap.Visibility = Windows.Visibility.Collapsed

        ' When a building was selected, the new map takes over the selection: the building is
        ' deselected, listeners hear that no building is selected, and only then is the map marked
        ' selected.
        If Not IsNothing(CurrentlySelectedBuilding) Then
            CurrentlySelectedBuilding.Selected = False
            RaiseEvent BuildingSelected(Nothing)
            cmtbi.IsSelected = True
        End If

    End Sub

    

    Public Function AddCampusMap() As CampusMapToolBoxItem
        ' Walks backward so that RemoveAt does not shift indices not yet visited; removing every
        ' existing map item leaves at most one after the insert.
        For i = CampusStackPanel.Children.Count - 1 To 0 Step -1
            If TypeOf (CampusStackPanel.Children(i)) Is CampusMapToolBoxItem Then
                CampusStackPanel.Children.RemoveAt(i)
            End If
        Next

        CampusMap = New CampusMapToolBoxItem
        CampusStackPanel.Children.Insert(0, CampusMap)
        GridAddCampusMap.Visibility = Windows.Visibility.Collapsed
        Return CampusMap
    End Function

    Private Sub GridAddCampusMap_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles GridAddCampusMap.MouseUp
        RaiseEvent AddNewCampusMapRequested(Me)
    End Sub

    Private Sub Campus_ToolBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub


    Public Sub SetIsCampusProject(IsCampusProject As Boolean)
        If IsCampusProject Then
            GridAddCampusMap.Visibility = Windows.Visibility.Visible
            BuildingsAndFloors_ToolBox1.Margin = New Thickness(20, 0, 0, 0)
        Else
            GridAddCampusMap.Visibility = Windows.Visibility.Collapsed
            BuildingsAndFloors_ToolBox1.Margin = New Thickness()
            ' Non-campus projects drop the item from the panel, but CampusMap still holds its
            ' reference.
            CampusStackPanel.Children.Remove(CampusMap)
        End If
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_AddNewFloorRequested(sender As BuildingToolBoxItem) Handles BuildingsAndFloors_ToolBox1.AddNewFloorRequested
        RaiseEvent AddNewFloorRequested(sender)
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_BuildingSelected(sender As BuildingToolBoxItem) Handles BuildingsAndFloors_ToolBox1.BuildingSelected
        If Not IsNothing(CampusMap) Then
            CampusMap.IsSelected = False
        End If
        RaiseEvent BuildingSelected(sender)
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_FloorSelected(sender As FloorToolBoxItem) Handles BuildingsAndFloors_ToolBox1.FloorSelected
        If Not IsNothing(CampusMap) Then
            CampusMap.IsSelected = False
        End If
        RaiseEvent FloorSelected(sender)
    End Sub

    Private Sub cmtbi_DeleteRequested(sender As CampusMapToolBoxItem) Handles CampusMap.DeleteRequested

        CurrentProjectData.DeleteCampusMap()

        GridAddCampusMap.Visibility = Windows.Visibility.Visible
        CampusStackPanel.Children.Remove(CampusMap)

        ' Read after removal from the panel; listeners are told of an empty selection only when
        ' the removed map was the selected one.
        If CampusMap.IsSelected Then
            RaiseEvent CampusMapSelected(Nothing)
        End If

        ' Only maps that were not new are kept in DeletedCampus.
        If Not CampusMap.IsNew Then
            CurrentProjectData.DeletedCampus = CampusMap
        End If

        CampusMap = Nothing
        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            BuildingEntrances.RemoveAt(i)
        Next


    End Sub

    Private Sub cmtbi_Selected(sender As CampusMapToolBoxItem) Handles CampusMap.Selected
        If Not IsNothing(CurrentlySelectedBuilding) Then
            CurrentlySelectedBuilding.Selected = False
        End If
        RaiseEvent BuildingSelected(Nothing)
        RaiseEvent CampusMapSelected(sender)
    End Sub

    ''' <summary>
    ''' Repeats the UI side of cmtbi_DeleteRequested without touching project data or DeletedCampus;
    ''' CampusMap must be set, since IsSelected is read without a null check.
    ''' </summary>
    Public Sub DeleteCampusMap()
        GridAddCampusMap.Visibility = Windows.Visibility.Visible
        CampusStackPanel.Children.Remove(CampusMap)

        If CampusMap.IsSelected Then
            RaiseEvent CampusMapSelected(Nothing)
        End If
        CampusMap = Nothing
        For i As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            BuildingEntrances.RemoveAt(i)
        Next


    End Sub
End Class
