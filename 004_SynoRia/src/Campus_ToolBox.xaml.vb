' Keeps a campus map item at the top of a stack panel above a buildings-and-floors toolbox, and
' forwards that toolbox's selection and add-floor events to its own listeners. It keeps campus-map
' selection and building selection mutually exclusive by clearing one whenever the other is
' chosen. The "add campus map" grid collapses when a map is added and becomes visible again when
' the map is deleted. Deleting the map also empties the shared building entrance list. A separate
' ContentControl subclass exposes image, text and coerced drop-shadow dependency properties for
' templating.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Campus_ToolBox
    Public Event FloorSelected(ByVal sender As FloorToolBoxItem)
    Public Event BuildingSelected(ByVal sender As BuildingToolBoxItem)
    Public Event AddNewFloorRequested(ByVal sender As BuildingToolBoxItem)
    Public Event CampusMapSelected(ByVal sender As CampusMapToolBoxItem)
    Public Event AddNewCampusMapRequested(ByVal sender As Campus_ToolBox)
    ''' <summary>
    ''' Declared WithEvents, so the DeleteRequested and Selected handlers below follow whichever
    ''' item is assigned here, and reassigning it moves them to the new item.
    ''' </summary>
    Public WithEvents CampusMap As CampusMapToolBoxItem
    Public Sub AddCampusMapToolBoxItem(ByVal cmtbi As CampusMapToolBoxItem)
        Me.CampusMap = cmtbi
        Me.CampusStackPanel.Children.Insert(0, cmtbi)
        Me.GridAddCampusMap.Visibility = Windows.Visibility.Collapsed
        ' If a building was selected, it is deselected, listeners are told no building is active,
        ' and the new map becomes the selection.
        If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) = False Then
            GlobalFunctions.CurrentlySelectedBuilding.Selected = False
            RaiseEvent BuildingSelected(Nothing)
            cmtbi.IsSelected = True
        End If
    End Sub
    Public Function AddCampusMap() As CampusMapToolBoxItem
        ' Loops backwards so that RemoveAt does not shift the indices still to be checked. Every
        ' existing campus map item is removed before the fresh one is inserted at index 0.
        For i As Integer = Me.CampusStackPanel.Children.Count - 1 To 0 Step -1
            If TypeOf (Me.CampusStackPanel.Children.Item(i)) Is CampusMapToolBoxItem Then Me.CampusStackPanel.Children.RemoveAt(i)
        Next
        Me.CampusMap = New CampusMapToolBoxItem()
        Me.CampusStackPanel.Children.Insert(0, Me.CampusMap)
        Me.GridAddCampusMap.Visibility = Windows.Visibility.Collapsed
        Return Me.CampusMap
    End Function
    Private Sub GridAddCampusMap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GridAddCampusMap.MouseUp
        RaiseEvent AddNewCampusMapRequested(Me)
    End Sub
    Private Sub Campus_ToolBox_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub
    ''' <summary>
    ''' In a campus project, the building toolbox is indented 20 units beside the add grid.
    ''' Otherwise the map item leaves the panel, but the CampusMap field still holds its reference.
    ''' </summary>
    Public Sub SetIsCampusProject(ByVal IsCampusProject As Boolean)
        If IsCampusProject = True Then
            Me.GridAddCampusMap.Visibility = Windows.Visibility.Visible
            Me.BuildingsAndFloors_ToolBox1.Margin = New Thickness(20, 0, 0, 0)
        Else
            Me.GridAddCampusMap.Visibility = Windows.Visibility.Collapsed
            Me.BuildingsAndFloors_ToolBox1.Margin = New Thickness(0, 0, 0, 0)
            Me.CampusStackPanel.Children.Remove(Me.CampusMap)
        End If
    End Sub
    Private Sub BuildingsAndFloors_ToolBox1_AddNewFloorRequested(ByVal sender As BuildingToolBoxItem) Handles BuildingsAndFloors_ToolBox1.AddNewFloorRequested
        RaiseEvent AddNewFloorRequested(sender)
    End Sub

    ''' <summary>
    ''' Picking a building or floor deselects the map first, so the two kinds of selection never
    ''' stay active together.
    ''' </summary>
    Private Sub BuildingsAndFloors_ToolBox1_BuildingSelected(ByVal sender As BuildingToolBoxItem) Handles BuildingsAndFloors_ToolBox1.BuildingSelected
        If IsNothing(Me.CampusMap) = False Then Me.CampusMap.IsSelected = False
        RaiseEvent BuildingSelected(sender)
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_FloorSelected(ByVal sender As FloorToolBoxItem) Handles BuildingsAndFloors_ToolBox1.FloorSelected
        If IsNothing(Me.CampusMap) = False Then Me.CampusMap.IsSelected = False
        RaiseEvent FloorSelected(sender)
    End Sub
    ''' <summary>
    ''' IsSelected and IsNew are read while CampusMap is still set, so these steps must run before
    ''' it is cleared. Only a map that was not new is recorded as DeletedCampus.
    ''' </summary>
    Private Sub cmtbi_DeleteRequested(ByVal sender As CampusMapToolBoxItem) Handles CampusMap.DeleteRequested
        GlobalFunctions.CurrentProjectData.DeleteCampusMap()
        Me.GridAddCampusMap.Visibility = Windows.Visibility.Visible
        Me.CampusStackPanel.Children.Remove(Me.CampusMap)
        If Me.CampusMap.IsSelected = True Then RaiseEvent CampusMapSelected(Nothing)
        If Me.CampusMap.IsNew = False Then GlobalFunctions.CurrentProjectData.DeletedCampus = Me.CampusMap
        Me.CampusMap = Nothing
        ' Entrances are removed from the end one at a time until the shared list is empty.
        For i As Integer = GlobalFunctions.BuildingEntrances.Count - 1 To 0 Step -1
            GlobalFunctions.BuildingEntrances.RemoveAt(i)
        Next
    End Sub
    ''' <summary>
    ''' BuildingSelected(Nothing) is raised even when no building was selected, so listeners always
    ''' reset before the map selection arrives.
    ''' </summary>
    Private Sub cmtbi_Selected(ByVal sender As CampusMapToolBoxItem) Handles CampusMap.Selected
        If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) = False Then GlobalFunctions.CurrentlySelectedBuilding.Selected = False
        RaiseEvent BuildingSelected(Nothing)
        RaiseEvent CampusMapSelected(sender)
    End Sub
    ''' <summary>
    ''' Performs the same panel and entrance cleanup as the DeleteRequested handler, but without
    ''' touching project data or DeletedCampus. It reads CampusMap.IsSelected, so a map must be
    ''' present.
    ''' </summary>
    Public Sub DeleteCampusMap()
        Me.GridAddCampusMap.Visibility = Windows.Visibility.Visible
        Me.CampusStackPanel.Children.Remove(Me.CampusMap)
        If Me.CampusMap.IsSelected = True Then RaiseEvent CampusMapSelected(Nothing)
        Me.CampusMap = Nothing
        For i As Integer = GlobalFunctions.BuildingEntrances.Count - 1 To 0 Step -1
            GlobalFunctions.BuildingEntrances.RemoveAt(i)
        Next
    End Sub
End Class
Public Class ContentControlDerivedControl
    Inherits ContentControl

    ''' <summary>
    ''' Reuses ToolTipService's drop-shadow property through AddOwner and adds coercion for this
    ''' control.
    ''' </summary>
    Public Shared ReadOnly HasDropShadowProperty As DependencyProperty =
        ToolTipService.HasDropShadowProperty.AddOwner(
          GetType(ContentControlDerivedControl), New FrameworkPropertyMetadata(Nothing, New CoerceValueCallback(AddressOf CoerceHasDropShadow)))
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty =
      DependencyProperty.Register("ImageSource",
            GetType(ImageSource), GetType(ContentControlDerivedControl), New UIPropertyMetadata(Nothing))

    ''' <summary>
    ''' Text defaults to an empty string, while ImageSource defaults to Nothing.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty =
        DependencyProperty.Register("Text", GetType(String), GetType(ContentControlDerivedControl), New UIPropertyMetadata(String.Empty))


    ''' <summary>
    ''' Returns the requested value only while the system drop-shadow setting is on; for example,
    ''' setting True with shadows disabled reads back False.
    ''' </summary>
    Private Shared Function CoerceHasDropShadow(ByVal d As DependencyObject, ByVal value As Object) As Object
        Dim current As ContentControlDerivedControl = CType(d, ContentControlDerivedControl)
        Return If(SystemParameters.DropShadow, value, False)
    End Function

    ''' <summary>
    ''' This and the next two properties are CLR wrappers, so styles and bindings still go through
    ''' the dependency property system and its coercion.
    ''' </summary>
    Public Property HasDropShadow() As Boolean
        Get
            Return CType(GetValue(HasDropShadowProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(HasDropShadowProperty, value)
        End Set
    End Property

    Public Property ImageSource() As ImageSource
        Get
            Return CType(GetValue(ImageSourceProperty), ImageSource)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property
    Public Property Text() As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property
End Class
