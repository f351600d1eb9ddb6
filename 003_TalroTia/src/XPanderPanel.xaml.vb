' Hosts the side panel of expanders for maps, tools, elevators and entrances, and passes events
' from the inner ToolBox1 and Campus_ToolBox1 controls up to the host. Selecting the Elevator or
' Entrance tool, or opening its expander, is checked against the current buildings, floors and
' campus map; if a check fails, a message is shown and the previous tool is restored. The
' expanders act as an accordion: opening one collapses the others, and ExpandedExpander records
' which one should stay open. Both route-test toggles are kept in step with the shared
' GlobalDisplaySettings.Mode through its PropertyChanged event.
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel

Partial Public Class XPanderPanel
    ''' <summary>
    ''' Set to the latest tool name reported by ToolBox1 before the checks run, so it holds even a
    ''' tool that is then rejected and reverted.
    ''' </summary>
    Private SelectedToolName As String = ""
    ''' <summary>
    ''' Most of these events forward the matching child event unchanged; SelectedToolChanged is
    ''' raised only once the new tool has passed the checks in ToolBox1_SelectedToolChanged.
    ''' </summary>
    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()
    Public Event ShowPoiManagerRequested()
    Public Event BuildingSelected(sender As BuildingToolBoxItem)
    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)
    Public Event SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
    Public Event AddNewCampusMapRequested(sender As Campus_ToolBox)
    Public Event CampusMapSelected(sender As CampusMapToolBoxItem)
    ''' <summary>
    ''' The last campus map or floor item that was selected, or Nothing after a building is
    ''' selected; it is used to show that map again when the Entrance tool is left.
    ''' </summary>
    Private PreviouslySelectedMap As Object = Nothing
    ''' <summary>
    ''' The expander the panel treats as open; ScrollViewer_SizeChanged expands it again whenever
    ''' another expander's content changes size.
    ''' </summary>
    Private ExpandedExpander As Expander = ExpanderBuildings
    ''' <summary>
    ''' A Double property with a default of 0.0; ElevatorScrollViewer_ScrollChanged sets it to 17 or
    ''' 0 depending on whether the horizontal scroll bar is shown.
    ''' </summary>
    Public Shared ReadOnly ElevatorScrollViewerHorOffsetPercProperty As DependencyProperty = DependencyProperty.Register("ElevatorScrollViewerHorOffset", GetType(Double), GetType(XPanderPanel), New UIPropertyMetadata(0.0))
    Private Property ElevatorScrollViewerHorOffset As Double
        Get
            Return CDbl(GetValue(ElevatorScrollViewerHorOffsetPercProperty))
        End Get
        Set(value As Double)
            ' NaN is stored as 0 so the property always holds a usable number.
            SetValue(ElevatorScrollViewerHorOffsetPercProperty, If(Double.IsNaN(value), 0, value))
        End Set
    End Property

    ''' <summary>
    ''' Checks the tool that ToolBox1 switched to before telling the host. A rejected Elevator or
    ''' Entrance tool shows a message, calls SelectLastTool and returns early, so
    ''' SelectedToolChanged is not raised for it.
    ''' </summary>
    Private Sub ToolBox1_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String) Handles ToolBox1.SelectedToolChanged
        SelectedToolName = NewTool
        ' Leaving the Elevator tool only collapses its expander. Because of the ElseIf, the entry
        ' checks run only when the old tool is something else.
        If OldTool = "ElevatorTool" Then
            ExpanderElevator.IsExpanded = False
        ElseIf NewTool = "ElevatorTool" Then
            ' Needs at least 2 children in the buildings panel; the Entrance check below calls
            ' this count "at least one building".
            If Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires a building, with at least two(2) floors, to be selected.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count > 1 Then
                Dim CurrentlySelectedBuilding As BuildingToolBoxItem = GlobalFunctions.CurrentlySelectedBuilding
                If Not IsNothing(CurrentlySelectedBuilding) Then
                    ' A floors panel with 2 children is refused and one with 3 passes; the message
                    ' calls 3 children "two floors".
                    If CurrentlySelectedBuilding.FloorsStackPanel.Children.Count < 3 Then
                        Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least two(2) floors in the selected building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                        ToolBox1.SelectLastTool()
                        Exit Sub
                    Else
                        Dim LockedFloor As Boolean = False
                        ' One floor the current user cannot edit is enough to refuse the tool, so
                        ' the loop stops at the first one. Children that are not FloorToolBoxItem
                        ' are skipped.
                        For Each child As Object In CurrentlySelectedBuilding.FloorsStackPanel.Children
                            If TypeOf child Is FloorToolBoxItem Then
                                Dim tbb As FloorToolBoxItem = child
                                If Not tbb.CanCurrentUserEdit Then
                                    LockedFloor = True
                                    Exit For
                                End If
                            End If
                        Next
                        If LockedFloor Then
                            Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that ALL floors be unlocked in the selected building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                            ToolBox1.SelectLastTool()
                            Exit Sub
                        End If
                    End If
                ElseIf IsNothing(CurrentlySelectedBuilding) Then
                    Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that either a building or a floor within a building first be selected from the Maps List.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                    ToolBox1.SelectLastTool()
                    Exit Sub
                End If
            End If
            ' Reached only when every elevator check passed.
            ExpanderElevator.IsExpanded = True
        End If
        ' Handled separately from the elevator block, so a change from Elevator to Entrance
        ' collapses one expander and validates the other.
        If OldTool = "EntranceTool" Then
            ExpanderEntrances.IsExpanded = False
        ElseIf NewTool = "EntranceTool" Then
            ' The campus map is tested first, which keeps the later CanCurrentUserEdit call from
            ' running on Nothing.
            If IsNothing(Campus_ToolBox1.CampusMap) Then
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that the current project has a ""Campus Map"".", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least one building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Not Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that the ""Campus Map"" is Unlocked.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            Else
                ' Unlike the elevator rule, which requires every floor to be editable, here one
                ' editable building is enough.
                Dim AtLeastOneUnlockedBuilding As Boolean = False
                For Each child As Object In Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                    If TypeOf child Is BuildingToolBoxItem Then
                        Dim tbb As BuildingToolBoxItem = child
                        If tbb.CanCurrentUserEdit Then
                            AtLeastOneUnlockedBuilding = True
                            Exit For
                        End If
                    End If
                Next
                If Not AtLeastOneUnlockedBuilding Then
                    Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least one Unlocked building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                    ToolBox1.SelectLastTool()
                    Exit Sub
                End If
            End If
            ExpanderEntrances.IsExpanded = True
        End If
        ' Raised only after both tool blocks passed, so the host sees only accepted tools.
        RaiseEvent SelectedToolChanged(OldTool, NewTool)
        ' After leaving the Entrance tool, the last selected campus map or floor is raised again
        ' so the host can show that map. Nothing happens if a building was selected last.
        If OldTool = "EntranceTool" Then
            If Not IsNothing(PreviouslySelectedMap) Then
                If TypeOf PreviouslySelectedMap Is CampusMapToolBoxItem Then
                    Dim cmtbi As CampusMapToolBoxItem = PreviouslySelectedMap
                    RaiseEvent CampusMapSelected(cmtbi)
                ElseIf TypeOf PreviouslySelectedMap Is FloorToolBoxItem Then
                    Dim ftbi As FloorToolBoxItem = PreviouslySelectedMap
                    RaiseEvent FloorSelected(ftbi)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' These handlers pass toolbox requests on to the host without changing them.
    ''' </summary>
    Private Sub ToolBox1_ShowPoiManagerRequested() Handles ToolBox1.ShowPoiManagerRequested
        RaiseEvent ShowPoiManagerRequested()
    End Sub

    Private Sub ToolBox1_ZoomIn() Handles ToolBox1.ZoomIn
        RaiseEvent ZoomIn()
    End Sub

    Private Sub ToolBox1_ZoomOut() Handles ToolBox1.ZoomOut
        RaiseEvent ZoomOut()
    End Sub

    Private Sub ToolBox1_ZoomReset() Handles ToolBox1.ZoomReset
        RaiseEvent ZoomReset()
    End Sub

    Private Sub Campus_ToolBox1_AddNewCampusMapRequested(sender As Campus_ToolBox) Handles Campus_ToolBox1.AddNewCampusMapRequested
        RaiseEvent AddNewCampusMapRequested(sender)
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_AddNewFloorRequested(sender As BuildingToolBoxItem) Handles Campus_ToolBox1.AddNewFloorRequested
        RaiseEvent AddNewFloorRequested(sender)
    End Sub

    ''' <summary>
    ''' Selecting a building clears PreviouslySelectedMap, so leaving the Entrance tool will not
    ''' bring back an older map.
    ''' </summary>
    Private Sub BuildingsAndFloors_ToolBox1_BuildingSelected(sender As BuildingToolBoxItem) Handles Campus_ToolBox1.BuildingSelected
        RaiseEvent BuildingSelected(sender)
        PreviouslySelectedMap = Nothing
    End Sub

    Private Sub Campus_ToolBox1_CampusMapSelected(sender As CampusMapToolBoxItem) Handles Campus_ToolBox1.CampusMapSelected
        RaiseEvent CampusMapSelected(sender)
        ' Campus map and floor selections are both stored for the re-raise in
        ' ToolBox1_SelectedToolChanged.
        PreviouslySelectedMap = sender
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_FloorSelected(sender As FloorToolBoxItem) Handles Campus_ToolBox1.FloorSelected
        RaiseEvent FloorSelected(sender)
        PreviouslySelectedMap = sender
    End Sub

    ''' <summary>
    ''' Treats the entrances expander as enabled only when it exists and its Visibility is Visible.
    ''' Collapsed or Hidden counts as disabled.
    ''' </summary>
    Private Function IsExpanderEntrancesEnabled() As Boolean
        If IsNothing(ExpanderEntrances) OrElse Not ExpanderEntrances.Visibility = Windows.Visibility.Visible Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Each Expanded handler records itself in ExpandedExpander and collapses the other expanders.
    ''' The IsLoaded and IsExpanded guards skip controls that are not yet loaded or already closed.
    ''' </summary>
    Private Sub ExpanderBuildings_Expanded(sender As Object, e As RoutedEventArgs) Handles ExpanderBuildings.Expanded
        ExpandedExpander = ExpanderBuildings
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then ExpanderToolbox.IsExpanded = False
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then ExpanderElevator.IsExpanded = False
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then ExpanderEntrances.IsExpanded = False
    End Sub

    Private Sub ExpanderToolbox_Expanded(sender As Object, e As RoutedEventArgs) Handles ExpanderToolbox.Expanded
        ExpandedExpander = ExpanderToolbox
        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then ExpanderBuildings.IsExpanded = False
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then ExpanderElevator.IsExpanded = False
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then ExpanderEntrances.IsExpanded = False
    End Sub

    ''' <summary>
    ''' Repeats the elevator checks from ToolBox1_SelectedToolChanged, because the expander can be
    ''' opened directly without choosing the tool. Failures only clear CanExpand, so the other
    ''' expanders are still collapsed below.
    ''' </summary>
    Private Sub ExpanderElevator_Expanded(sender As Object, e As RoutedEventArgs) Handles ExpanderElevator.Expanded
        ExpandedExpander = ExpanderElevator
        Dim CanExpand As Boolean = True
        ' Uses the same thresholds as the tool handler: at least 2 children in the buildings panel
        ' and 3 in the selected building's floors panel.
        If Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
            CanExpand = False
            Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires a building, with at least two(2) floors, to be selected.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
        ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count > 1 Then
            Dim CurrentlySelectedBuilding As BuildingToolBoxItem = GlobalFunctions.CurrentlySelectedBuilding
            If Not IsNothing(CurrentlySelectedBuilding) Then
                If CurrentlySelectedBuilding.FloorsStackPanel.Children.Count < 3 Then
                    CanExpand = False
                    Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least two(2) floors in the selected building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                Else
                    Dim LockedFloor As Boolean = False
                    For Each child As Object In CurrentlySelectedBuilding.FloorsStackPanel.Children
                        If TypeOf child Is FloorToolBoxItem Then
                            Dim tbb As FloorToolBoxItem = child
                            If Not tbb.CanCurrentUserEdit Then
                                LockedFloor = True
                                Exit For
                            End If
                        End If
                    Next
                    If LockedFloor Then
                        CanExpand = False
                        Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that ALL floors be unlocked in the selected building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If
            ElseIf IsNothing(CurrentlySelectedBuilding) Then
                CanExpand = False
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that either a building or a floor within a building first be selected from the Maps List.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
        ' The other expanders are collapsed whether or not the checks passed.
        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then ExpanderBuildings.IsExpanded = False
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then ExpanderToolbox.IsExpanded = False
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then ExpanderEntrances.IsExpanded = False
        ' On success, the Elevator tool is activated unless Mode is already Elevator; otherwise
        ' SetActiveTool would run again when the tool handler has just expanded this expander.
        If CanExpand AndAlso Not GlobalDisplaySettings.Mode = Action.Elevator Then
            ToolBox1.SetActiveTool(Action.Elevator, True)
            Elevator_ToolBox1.IsEnabled = True
        ElseIf Not CanExpand Then
            ' On failure, the Buildings expander becomes the one to keep open, and
            ' ScrollViewer_SizeChanged expands it again on the next content size change, which
            ' collapses this one.
            ExpandedExpander = ExpanderBuildings
        End If
    End Sub

    ''' <summary>
    ''' Closing the elevator expander while still in Elevator mode clears the route-test toggle and
    ''' goes back to the previous tool.
    ''' </summary>
    Private Sub ExpanderElevator_Collapsed(sender As Object, e As RoutedEventArgs) Handles ExpanderElevator.Collapsed
        ' Collapsed is a routed event, so a collapse from an inner element also reaches this
        ' handler; only a collapse from this expander itself is handled.
        If Not e.Source Is e.OriginalSource Then Exit Sub
        If GlobalFunctions.GlobalDisplaySettings.Mode = Action.Elevator Then
            Elevator_ToolBox1.btnTestPath.IsChecked = False
            ToolBox1.SelectLastTool()
        End If
    End Sub

    ''' <summary>
    ''' Repeats the entrance checks from ToolBox1_SelectedToolChanged for the case where the
    ''' expander is opened directly, then collapses the other expanders whatever the result.
    ''' </summary>
    Private Sub ExpanderEntrances_Expanded(sender As Object, e As RoutedEventArgs) Handles ExpanderEntrances.Expanded
        ExpandedExpander = ExpanderEntrances
        Dim CanExpand As Boolean = True
        If IsNothing(Campus_ToolBox1.CampusMap) Then
            Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that the current project has a ""Campus Map"".", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
            CanExpand = False
        ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
            Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least one building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
            CanExpand = False
        ElseIf Not Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
            Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires that the ""Campus Map"" is Unlocked.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
            CanExpand = False
        Else
            Dim AtLeastOneUnlockedBuilding As Boolean = False
            For Each child As Object In Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim tbb As BuildingToolBoxItem = child
                    If tbb.CanCurrentUserEdit Then
                        AtLeastOneUnlockedBuilding = True
                        Exit For
                    End If
                End If
            Next
            If Not AtLeastOneUnlockedBuilding Then
                Xceed.Wpf.Toolkit.MessageBox.Show("This feature requires at least one Unlocked building.", "Feature Unavailable", MessageBoxButton.OK, MessageBoxImage.Error)
                CanExpand = False
            End If
        End If
        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then ExpanderBuildings.IsExpanded = False
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then ExpanderToolbox.IsExpanded = False
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then ExpanderElevator.IsExpanded = False
        Dim IsDisabled = ExpanderEntrances.Tag
        ' On success, Entrance mode is entered unless it is already active; on failure,
        ' ExpandedExpander falls back to ExpanderBuildings, as in the elevator handler.
        If CanExpand AndAlso Not GlobalDisplaySettings.Mode = Action.Entrance Then
            ToolBox1.SetActiveTool(Action.Entrance, True)
            Entrance_ToolBox1.IsEnabled = True
        ElseIf Not CanExpand Then
            ExpandedExpander = ExpanderBuildings
        End If
    End Sub

    ''' <summary>
    ''' Works like ExpanderElevator_Collapsed, including the Source check, but there is no
    ''' route-test toggle to clear.
    ''' </summary>
    Private Sub ExpanderEntrances_Collapsed(sender As Object, e As RoutedEventArgs) Handles ExpanderEntrances.Collapsed
        If Not e.Source Is e.OriginalSource Then Exit Sub
        If GlobalFunctions.GlobalDisplaySettings.Mode = Action.Entrance Then
            ToolBox1.SelectLastTool()
        End If
    End Sub

    ''' <summary>
    ''' Sets ElevatorScrollViewerHorOffset to 17 while the horizontal scroll bar is shown and to 0
    ''' otherwise, each time the elevator scroll viewer scrolls or changes extent.
    ''' </summary>
    Private Sub ElevatorScrollViewer_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ElevatorScrollViewer.ScrollChanged
        If ElevatorScrollViewer.ComputedHorizontalScrollBarVisibility = Windows.Visibility.Visible Then
            ElevatorScrollViewerHorOffset = 17
        Else
            ElevatorScrollViewerHorOffset = 0
        End If
    End Sub

    ''' <summary>
    ''' Shared Checked handler for both route-test toggles.
    ''' </summary>
    Private Sub _btnTestPath_Checked(sender As Object, e As RoutedEventArgs)
        ' Acts only on a toggle under the mouse. Setting Mode to Route makes
        ' GlobalDisplaySettings_PropertyChanged check the other toggle, and this guard stops that
        ' second Checked from overwriting the saved Tag with Route.
        If sender.IsMouseOver Then
            ' The toggles' Tag keeps the mode from before Route, which the uncheck handler
            ' restores. Both toggles get the same Tag.
            BuildingsAndFloors_btnTestPath.Tag = GlobalFunctions.GlobalDisplaySettings.Mode
            Toolbox_btnTestPath.Tag = GlobalFunctions.GlobalDisplaySettings.Mode
            GlobalFunctions.GlobalDisplaySettings.Mode = Action.Route
            ToolBoxCursorHelper(False) = "RouteTestTool"
        End If
    End Sub

    ''' <summary>
    ''' The IsMouseOver guard again stops the toggle being unchecked in code from restoring the mode
    ''' a second time.
    ''' </summary>
    Private Sub _btnTestPath_Unchecked(sender As Object, e As RoutedEventArgs)
        If sender.IsMouseOver Then
            ' Restores the mode saved in Tag when the toggle was checked. Unchecking it starts
            ' another round of sync through PropertyChanged.
            GlobalFunctions.GlobalDisplaySettings.Mode = sender.Tag
            ToolBoxCursorHelper(False) = "Revert"
        End If
    End Sub

    ''' <summary>
    ''' The panel's own zoom buttons raise the same events as the forwarded ToolBox1 zoom requests.
    ''' </summary>
    Private Sub _btnZoomIn_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent ZoomIn()
    End Sub

    Private Sub _btnZoomOut_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent ZoomOut()
    End Sub

    Private Sub _btnZoomReset_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent ZoomReset()
    End Sub

    ''' <summary>
    ''' The handler is added only after InitializeComponent, so both toggles exist when the first
    ''' Mode change arrives.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
    End Sub

    ''' <summary>
    ''' Keeps both route-test toggles checked only while Mode is Route, so a mode change made
    ''' anywhere is shown in both. Changes to other properties are ignored.
    ''' </summary>
    Private Sub GlobalDisplaySettings_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If e.PropertyName = "Mode" Then
            If GlobalDisplaySettings.Mode = Action.Route Then
                BuildingsAndFloors_btnTestPath.IsChecked = True
                Toolbox_btnTestPath.IsChecked = True
            Else
                BuildingsAndFloors_btnTestPath.IsChecked = False
                Toolbox_btnTestPath.IsChecked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hooks SizeChanged on the content ScrollViewer named ExpanderContentScrollView inside each
    ''' direct Expander child of baseGrid. Other children and other ScrollViewers are skipped.
    ''' </summary>
    Private Sub XPanderPanel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        For Each child As Object In baseGrid.Children
            If TypeOf child Is Expander Then
                Dim contentScrollViewer As ScrollViewer = VisualTreeHelperExtensions.FindDescendant(Of ScrollViewer)(child)
                If Not IsNothing(contentScrollViewer) Then
                    If contentScrollViewer.Name = "ExpanderContentScrollView" Then
                        ' Removing the handler before adding it keeps one subscription per
                        ' ScrollViewer when Loaded fires more than once.
                        RemoveHandler contentScrollViewer.SizeChanged, AddressOf ScrollViewer_SizeChanged
                        AddHandler contentScrollViewer.SizeChanged, AddressOf ScrollViewer_SizeChanged
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the content of an expander other than ExpandedExpander changes size, ExpandedExpander
    ''' is expanded again; its Expanded handler then collapses the rest. This completes the fallback
    ''' to ExpanderBuildings after a failed elevator or entrance check.
    ''' </summary>
    Private Sub ScrollViewer_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        Dim parentExpander As Expander = VisualTreeHelperExtensions.FindAncestor(Of Expander)(sender)
        If Not IsNothing(parentExpander) Then
            ' Expanders are compared by Name, not by reference.
            If parentExpander.Name <> ExpandedExpander.Name Then

                Dim t = parentExpander.Name
                ExpandedExpander.IsExpanded = True
            End If
        End If

    End Sub

End Class
