' Hosts a WPF side panel of four expanders (ExpanderBuildings, ExpanderToolbox, ExpanderElevator,
' ExpanderEntrances) and re-raises events from its ToolBox1 and Campus_ToolBox1 children as its
' own. Tool changes from ToolBox1 are checked here first: choosing ElevatorTool or EntranceTool
' tests the buildings, floors, campus map and their edit rights. If a check fails, the panel shows
' an error and calls SelectLastTool instead of forwarding the change. Expanding one expander
' collapses the loaded others and records it in ExpandedExpander, which ScrollViewer_SizeChanged
' later re-expands. Both Test Path buttons switch GlobalDisplaySettings.Mode to Route and back,
' and a PropertyChanged subscription keeps their checked state in step with that mode.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports MessageBox = Xceed.Wpf.Toolkit.MessageBox

Public Class XPanderPanel
#Region "property definitions"
#End Region

#Region "property implementations"
#End Region

#Region "general"

    ''' <summary>
    ''' Takes the NewTool name reported by ToolBox1, set before validation, so it also holds tool
    ''' names that are then rejected and reverted.
    ''' </summary>
    Dim SelectedToolName As String = ""
#End Region


#Region "events"


    ''' <summary>
    ''' The handlers below forward the child toolboxes' events, and the zoom buttons' clicks,
    ''' through these events, so a host can subscribe to the panel instead of to each child.
    ''' </summary>
    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()
    Public Event ShowPoiManagerRequested()
    Public Event BuildingSelected(sender As BuildingToolBoxItem)
    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)
    Public Event SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
    Public Event AddNewCampusMapRequested(ByVal sender As Campus_ToolBox)
    Public Event CampusMapSelected(ByVal sender As CampusMapToolBoxItem)

    ''' <summary>
    ''' handles the selected tool changed event of the toolbox
    ''' </summary>
    ''' <param name="NewTool"></param>
    ''' <remarks></remarks>
    Private Sub ToolBox1_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String) Handles ToolBox1.SelectedToolChanged
        ' Recorded before any check runs, so an early Exit Sub below leaves it holding the
        ' rejected tool.
        SelectedToolName = NewTool
        Dim selbuilding As BuildingToolBoxItem

        ' Leaving the elevator tool only collapses its expander. Because of the ElseIf, the
        ' ElevatorTool checks run only when OldTool is something else.
        If OldTool = "ElevatorTool" Then
            ExpanderElevator.IsExpanded = False
            'special handling for Elevator tool action
        ElseIf NewTool = "ElevatorTool" Then
            'require at least 2 floors in current building
            If Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
                MessageBox.Show("This feature requires a building, with at least two(2) floors, to be selected.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count > 1 Then
                selbuilding = GlobalFunctions.CurrentlySelectedBuilding
                If Not IsNothing(selbuilding) Then
                    ' The floors panel must hold at least three children. For example, a panel
                    ' with 2 children is rejected and one with 3 passes.
                    If selbuilding.FloorsStackPanel.Children.Count < 3 Then
                        MessageBox.Show("This feature requires at least two(2) floors in the selected building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                        ToolBox1.SelectLastTool()
                        Exit Sub
                    End If

                    'if the bldg has any locked floors then catch that early and not wait until later
                    ' require all floors to be unlocked
                    Dim hasLockedFloor As Boolean = False
                    ' A single FloorToolBoxItem that the user cannot edit blocks the tool. Other
                    ' child types are skipped, and a building with no floor items passes this
                    ' test.
                    For Each item In selbuilding.FloorsStackPanel.Children
                        If TypeOf (item) Is FloorToolBoxItem Then
                            Dim tbi As FloorToolBoxItem = item
                            If Not tbi.CanCurrentUserEdit Then
                                hasLockedFloor = True
                                Exit For
                            End If
                        End If
                    Next
                    If hasLockedFloor Then
                        MessageBox.Show("This feature requires that ALL floors be unlocked in the selected building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                        ToolBox1.SelectLastTool()
                        Exit Sub
                    End If
                ElseIf IsNothing(selbuilding) Then
                    MessageBox.Show("This feature requires that either a building or a floor within a building first be selected from the Maps List.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                    ToolBox1.SelectLastTool()
                    Exit Sub
                End If
            End If

            ' Expanding here raises ExpanderElevator_Expanded, which repeats these checks and
            ' activates the tool if the mode is not yet Elevator.
            ExpanderElevator.IsExpanded = True

        End If

        'Entrance Tool
        If OldTool = "EntranceTool" Then
            ExpanderEntrances.IsExpanded = False
            'special handling for Entrance tool action
        ElseIf NewTool = "EntranceTool" Then
            'must be campus map
            If IsNothing(Campus_ToolBox1.CampusMap) Then
                MessageBox.Show("This feature requires that the current project has a ""Campus Map"".", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
                MessageBox.Show("This feature requires at least one building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            ElseIf Not Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
                MessageBox.Show("This feature requires that the ""Campus Map"" is Unlocked.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                ToolBox1.SelectLastTool()
                Exit Sub
            Else
                'but we only need at least one building to be unlocked
                Dim hasUnLockedBuilding As Boolean = False
                ' Unlike the elevator rule, one editable BuildingToolBoxItem is enough here; the
                ' loop stops at the first one found.
                For Each item In Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                    If TypeOf (item) Is BuildingToolBoxItem Then
                        Dim tbi As BuildingToolBoxItem = item
                        If tbi.CanCurrentUserEdit Then
                            hasUnLockedBuilding = True
                            Exit For
                        End If
                    End If
                Next
                If Not hasUnLockedBuilding Then
                    MessageBox.Show("This feature requires at least one Unlocked building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                    ToolBox1.SelectLastTool()
                    Exit Sub
                End If
            End If

            ExpanderEntrances.IsExpanded = True

        End If

        ' Raised only after the checks above pass, for any tool pair that reaches this point.
        RaiseEvent SelectedToolChanged(OldTool, NewTool)

        ' On leaving the entrance tool, the last campus map or floor selection is raised again so
        ' listeners switch back to it. A building selection clears PreviouslySelectedMap, so
        ' nothing is re-raised in that case.
        If OldTool = "EntranceTool" Then
            If Not IsNothing(PreviouslySelectedMap) Then
                If TypeOf (PreviouslySelectedMap) Is CampusMapToolBoxItem Then
                    Dim tbi As CampusMapToolBoxItem = PreviouslySelectedMap
                    RaiseEvent CampusMapSelected(tbi)
                ElseIf TypeOf (PreviouslySelectedMap) Is FloorToolBoxItem Then
                    Dim tbi As FloorToolBoxItem = PreviouslySelectedMap
                    RaiseEvent FloorSelected(tbi)
                End If
            End If
        End If
    End Sub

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

    Private Sub BuildingsAndFloors_ToolBox1_BuildingSelected(ByVal sender As BuildingToolBoxItem) Handles Campus_ToolBox1.BuildingSelected
        RaiseEvent BuildingSelected(sender)
        ' Cleared after forwarding, so a later exit from EntranceTool does not re-raise an older
        ' map or floor selection.
        PreviouslySelectedMap = Nothing
    End Sub

    ''' <summary>
    ''' Untyped (Object) field holding the most recent CampusMapToolBoxItem or FloorToolBoxItem. The
    ''' TypeOf checks in ToolBox1_SelectedToolChanged pick which event to re-raise from it.
    ''' </summary>
    Dim PreviouslySelectedMap = Nothing
    Private Sub Campus_ToolBox1_CampusMapSelected(ByVal sender As CampusMapToolBoxItem) Handles Campus_ToolBox1.CampusMapSelected
        RaiseEvent CampusMapSelected(sender)
        PreviouslySelectedMap = sender
    End Sub

    Private Sub BuildingsAndFloors_ToolBox1_FloorSelected(ByVal sender As FloorToolBoxItem) Handles Campus_ToolBox1.FloorSelected
        RaiseEvent FloorSelected(sender)
        PreviouslySelectedMap = sender
    End Sub


#End Region

#Region "private methods"
    ''' <summary>
    ''' Returns False when the entrances expander is missing or has any Visibility other than
    ''' Visible (Hidden or Collapsed), so the other expanders leave it alone in those cases.
    ''' </summary>
    Private Function IsExpanderEntrancesEnabled() As Boolean
        If IsNothing(ExpanderEntrances) Then Return False
        If ExpanderEntrances.Visibility <> Windows.Visibility.Visible Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Holds the expander the panel keeps open. ScrollViewer_SizeChanged re-expands it whenever a
    ''' different expander's content viewer resizes.
    ''' </summary>
    Dim ExpandedExpander As Expander = ExpanderBuildings
    Private Sub ExpanderBuildings_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderBuildings.Expanded
        ' Accordion rule shared by all four Expanded handlers: record this expander, then collapse
        ' each other one that is loaded and expanded. The IsLoaded test keeps this from touching
        ' expanders that are not yet in the visual tree.
        ExpandedExpander = ExpanderBuildings
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then
            ExpanderToolbox.IsExpanded = False
        End If
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then
            ExpanderElevator.IsExpanded = False
        End If
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then
            ExpanderEntrances.IsExpanded = False
        End If

    End Sub


    Private Sub ExpanderToolbox_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderToolbox.Expanded
        ' Same accordion rule as ExpanderBuildings_Expanded, with the toolbox as the open
        ' expander.
        ExpandedExpander = ExpanderToolbox
        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then
            ExpanderBuildings.IsExpanded = False
        End If
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then
            ExpanderElevator.IsExpanded = False
        End If
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then
            ExpanderEntrances.IsExpanded = False
        End If

    End Sub

    Private Sub ExpanderElevator_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderElevator.Expanded
        ' Recorded before validation, so if a check fails, the reset at the end of this method
        ' overrides it.
        ExpandedExpander = ExpanderElevator

        ' Repeats the ElevatorTool checks from ToolBox1_SelectedToolChanged, but does not exit
        ' early. A failure only clears activateTool, so the other expanders are still collapsed
        ' below.
        Dim activateTool As Boolean = True
        'require at least 2 floors in current building
        If Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
            activateTool = False
            MessageBox.Show("This feature requires a building, with at least two(2) floors, to be selected.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)

        ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count > 1 Then
            Dim selbuilding = GlobalFunctions.CurrentlySelectedBuilding
            If Not IsNothing(selbuilding) Then
                If selbuilding.FloorsStackPanel.Children.Count < 3 Then
                    activateTool = False
                    MessageBox.Show("This feature requires at least two(2) floors in the selected building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)

                Else
                    'if the bldg has any locked floors then catch that early and not wait until later
                    ' require all floors to be unlocked
                    Dim hasLockedFloor As Boolean = False
                    For Each item In selbuilding.FloorsStackPanel.Children
                        If TypeOf (item) Is FloorToolBoxItem Then
                            Dim tbi As FloorToolBoxItem = item
                            If Not tbi.CanCurrentUserEdit Then
                                hasLockedFloor = True
                                Exit For
                            End If
                        End If
                    Next
                    If hasLockedFloor Then
                        activateTool = False
                        MessageBox.Show("This feature requires that ALL floors be unlocked in the selected building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If
            ElseIf IsNothing(selbuilding) Then
                activateTool = False
                MessageBox.Show("This feature requires that either a building or a floor within a building first be selected from the Maps List.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)

            End If
        End If

        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then
            ExpanderBuildings.IsExpanded = False
        End If
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then
            ExpanderToolbox.IsExpanded = False
        End If
        If IsExpanderEntrancesEnabled() AndAlso Not IsNothing(ExpanderEntrances) AndAlso ExpanderEntrances.IsLoaded AndAlso ExpanderEntrances.IsExpanded Then
            ExpanderEntrances.IsExpanded = False
        End If

        If activateTool Then
            ' Skipping SetActiveTool when the mode is already Elevator stops a loop when
            ' ToolBox1_SelectedToolChanged itself expanded this expander.
            If GlobalFunctions.GlobalDisplaySettings.Mode <> Action.Elevator Then
                'set the active tool on the toolbox(which in turn will set the global mode to Elevator
                ToolBox1.SetActiveTool(Action.Elevator, True)
                Elevator_ToolBox1.IsEnabled = True
            End If
        Else
            'open the tab that the tool/pin was currently in
            ExpandedExpander = ExpanderBuildings
        End If

    End Sub

    Private Sub ExpanderElevator_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderElevator.Collapsed
        ' Acts only when Collapsed was raised by this expander itself, not bubbled up from an
        ' element inside it.
        If e.Source Is e.OriginalSource Then
            If GlobalFunctions.GlobalDisplaySettings.Mode = Action.Elevator Then
                ' Turns off the elevator toolbox's Test Path toggle before SelectLastTool restores
                ' the earlier tool.
                Elevator_ToolBox1.btnTestPath.IsChecked = False
                'revert back to the previous
                ToolBox1.SelectLastTool()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Mirrors ExpanderElevator_Expanded for the entrance tool: the same campus map,
    ''' building-count, lock and one-editable-building checks, each failure just clearing
    ''' activateTool.
    ''' </summary>
    Private Sub ExpanderEntrances_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderEntrances.Expanded

        ExpandedExpander = ExpanderEntrances

        Dim activateTool As Boolean = True
        If IsNothing(Campus_ToolBox1.CampusMap) Then
            MessageBox.Show("This feature requires that the current project has a ""Campus Map"".", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            activateTool = False
        ElseIf Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.Count < 2 Then
            MessageBox.Show("This feature requires at least one building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            activateTool = False
        ElseIf Not Campus_ToolBox1.CampusMap.CanCurrentUserEdit Then
            MessageBox.Show("This feature requires that the ""Campus Map"" is Unlocked.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            activateTool = False
        Else
            'but we only need at least one building to be unlocked
            Dim hasUnLockedBuilding As Boolean = False
            For Each item In Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children
                If TypeOf (item) Is BuildingToolBoxItem Then
                    Dim tbi As BuildingToolBoxItem = item
                    If tbi.CanCurrentUserEdit Then
                        hasUnLockedBuilding = True
                        Exit For
                    End If
                End If
            Next
            If Not hasUnLockedBuilding Then
                MessageBox.Show("This feature requires at least one Unlocked building.", "Feature Unavailable", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                activateTool = False
            End If

        End If

        If Not IsNothing(ExpanderBuildings) AndAlso ExpanderBuildings.IsLoaded AndAlso ExpanderBuildings.IsExpanded Then
            ExpanderBuildings.IsExpanded = False
        End If
        If Not IsNothing(ExpanderToolbox) AndAlso ExpanderToolbox.IsLoaded AndAlso ExpanderToolbox.IsExpanded Then
            ExpanderToolbox.IsExpanded = False
        End If
        ' ExpanderEntrances is this expander, so no IsExpanderEntrancesEnabled test is needed.
        ' Only the three others are collapsed.
        If Not IsNothing(ExpanderElevator) AndAlso ExpanderElevator.IsLoaded AndAlso ExpanderElevator.IsExpanded Then
            ExpanderElevator.IsExpanded = False
        End If

        If activateTool Then

            ' Skipping SetActiveTool when the mode is already Entrance avoids re-entering the tool
            ' change started by ToolBox1_SelectedToolChanged.
            If GlobalFunctions.GlobalDisplaySettings.Mode <> Action.Entrance Then
                'set the active tool on the toolbox(which in turn will set the global mode to Entrance
                ToolBox1.SetActiveTool(Action.Entrance, True)
                Entrance_ToolBox1.IsEnabled = True
            End If

        Else
            'open the tab that the tool/pin was currently in
            ExpandedExpander = ExpanderBuildings
        End If


    End Sub

    Private Sub ExpanderEntrances_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpanderEntrances.Collapsed
        ' Reverts the tool only if the collapse came from this expander and the global mode is
        ' still Entrance.
        If e.Source Is e.OriginalSource Then
            If GlobalFunctions.GlobalDisplaySettings.Mode = Action.Entrance Then
                'revert back to the previous
                ToolBox1.SelectLastTool()
            End If
        End If


    End Sub

    Private Sub ElevatorScrollViewer_ScrollChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs) Handles ElevatorScrollViewer.ScrollChanged
        ' Writes the ElevatorScrollViewerHorOffset dependency property: 17 while the horizontal
        ' scrollbar is shown, 0 otherwise.
        If ElevatorScrollViewer.ComputedHorizontalScrollBarVisibility = Windows.Visibility.Visible Then
            ElevatorScrollViewerHorOffset = 17
        Else
            ElevatorScrollViewerHorOffset = 0
        End If

    End Sub

    Private Sub _btnTestPath_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Late-bound sender: the IsMouseOver test ignores IsChecked changes made in code, such as
        ' those from GlobalDisplaySettings_PropertyChanged. Without it, the mirrored check would
        ' overwrite the saved mode in Tag with Route.
        If Not sender.IsMouseOver Then Exit Sub
        ' The mode that was active before Route is kept on the Tag of both Test Path buttons, so
        ' that either button's Unchecked handler can restore it.
        sender.Tag = GlobalFunctions.GlobalDisplaySettings.Mode
        BuildingsAndFloors_btnTestPath.Tag = GlobalFunctions.GlobalDisplaySettings.Mode
        Toolbox_btnTestPath.Tag = GlobalFunctions.GlobalDisplaySettings.Mode
        ' Setting Route raises PropertyChanged, and GlobalDisplaySettings_PropertyChanged then
        ' checks both Test Path buttons. The button not under the mouse exits at its IsMouseOver
        ' test.
        GlobalFunctions.GlobalDisplaySettings.Mode = Action.Route
        GlobalFunctions.ToolBoxCursorHelper(False) = "RouteTestTool"

    End Sub
    ''' <summary>
    ''' Restores the mode saved in this button's Tag. That mode change leads
    ''' GlobalDisplaySettings_PropertyChanged to uncheck both buttons.
    ''' </summary>
    Private Sub _btnTestPath_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Not sender.IsMouseOver Then Exit Sub
        GlobalFunctions.GlobalDisplaySettings.Mode = sender.Tag
        GlobalFunctions.ToolBoxCursorHelper(False) = "Revert"

    End Sub


#Region "zoom buttons"
    ''' <summary>
    ''' Raise the same events that the toolbox's zoom commands forward.
    ''' </summary>
    Private Sub _btnZoomIn_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent ZoomIn()
    End Sub
    Private Sub _btnZoomOut_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent ZoomOut()
    End Sub
    Private Sub _btnZoomReset_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        RaiseEvent ZoomReset()
    End Sub
#End Region
#End Region


#Region "public methods"
#End Region


#Region "dependency properties"
    ''' <summary>
    ''' Registered under the name "ElevatorScrollViewerHorOffset" (not the field's name) with a
    ''' default of 0.0. Being a dependency property, it can be the target of bindings and change
    ''' notification.
    ''' </summary>
    Public Shared ReadOnly ElevatorScrollViewerHorOffsetPercProperty As DependencyProperty = DependencyProperty.Register("ElevatorScrollViewerHorOffset", GetType(Double), GetType(XPanderPanel), New UIPropertyMetadata(0.0))
    Private Property ElevatorScrollViewerHorOffset As Double
        Get
            Return GetValue(ElevatorScrollViewerHorOffsetPercProperty)
        End Get
        Set(ByVal value As Double)
            ' A NaN value is stored as 0, so bound consumers always receive a number.
            SetValue(ElevatorScrollViewerHorOffsetPercProperty, If(Double.IsNaN(value), 0, value))
        End Set
    End Property

#End Region

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Subscribes to the shared settings object so both Test Path buttons follow Mode changes
        ' made anywhere, not only from this panel.
        AddHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf Me.GlobalDisplaySettings_PropertyChanged

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub GlobalDisplaySettings_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        ' Ignores every property except Mode. Both buttons are checked exactly when Mode is Route,
        ' so the two toggles never disagree.
        If e.PropertyName = "Mode" Then
            If GlobalFunctions.GlobalDisplaySettings.Mode = Action.Route Then
                BuildingsAndFloors_btnTestPath.IsChecked = True
                Toolbox_btnTestPath.IsChecked = True
            Else
                BuildingsAndFloors_btnTestPath.IsChecked = False
                Toolbox_btnTestPath.IsChecked = False
            End If
        End If

    End Sub
    Private Sub XPanderPanel_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' For each Expander placed directly in baseGrid, finds the ScrollViewer that
        ' FindDescendant returns. A size handler is attached only if that viewer is named
        ' ExpanderContentScrollView.
        For Each row In baseGrid.Children
            If TypeOf (row) Is Expander Then
                Dim myscrollviewer = VisualTreeHelperExtensions.FindDescendant(Of ScrollViewer)(row)
                If Not IsNothing(myscrollviewer) AndAlso myscrollviewer.Name = "ExpanderContentScrollView" Then
                    ' Removing before adding keeps one handler per viewer even though Loaded can
                    ' fire more than once, for example when the panel is re-parented.
                    RemoveHandler myscrollviewer.SizeChanged, AddressOf ScrollViewer_SizeChanged
                    AddHandler myscrollviewer.SizeChanged, AddressOf ScrollViewer_SizeChanged
                End If
            End If
        Next

    End Sub

    Private Sub ScrollViewer_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs)
        ' Walks up from the resized viewer to its Expander. If that is not the recorded
        ' ExpandedExpander, compared by Name, the recorded one is expanded again, and its Expanded
        ' handler collapses the rest. Nothing happens while ExpandedExpander is Nothing.
        Dim myexpander As Expander = VisualTreeHelperExtensions.FindAncestor(Of Expander)(sender)
        If Not IsNothing(myexpander) AndAlso Not IsNothing(ExpandedExpander) AndAlso myexpander.Name <> ExpandedExpander.Name Then
            Dim name = myexpander.Name
            ExpandedExpander.IsExpanded = True
        End If
    End Sub


End Class
