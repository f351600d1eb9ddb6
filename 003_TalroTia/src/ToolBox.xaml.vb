' Tool palette control that keeps one tool button (a Grid) selected, highlights it, moves a shared
' SelectedBorder into it and shows the option panels that belong to it. A user click goes through
' Tool_Click into the SelectedTool setter with event raising on. The setter calls
' HandleSelectionChanged, which calls TriggerSelectedToolChangedEvent to update SelectedToolName,
' PreviousToolName and the global cursor helper before raising SelectedToolChanged. Mode changes
' made elsewhere arrive through GlobalDisplaySettings.PropertyChanged and select the matching
' button without raising the event. Zoom popup buttons and the category list edit button are
' passed outward as events of their own.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Collections.Generic

Public Class ToolBox
    Inherits UserControl

    ''' <summary>
    ''' Tool name of the current selection as last reported. It starts at "PanTool" to match
    ''' tlp_DragPan chosen in the constructor. Only TriggerSelectedToolChangedEvent updates it, so a
    ''' selection made without raising the event leaves it unchanged.
    ''' </summary>
    Public SelectedToolName As String = "PanTool"
    ''' <summary>
    ''' Old tool name from the latest raised change, used by SelectLastTool; e.g. after Pan then
    ''' Path it holds "PanTool".
    ''' </summary>
    Private PreviousToolName As String = "PanTool"
    Public Event SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
    Public Event ActiveCategoryList_Changed(ByVal ActiveCategoryList As String)

    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()
    Public Event ShowPoiManagerRequested()
    Public ActiveCategoryList As String = ""

    ''' <summary>
    ''' Parameterized property: the argument only matters on set, where True makes
    ''' HandleSelectionChanged raise SelectedToolChanged; the getter ignores it. Assigning the grid
    ''' that is already selected does nothing, so there is no event and no panel update.
    ''' </summary>
    Private Property SelectedTool(Optional ByVal doRaiseEvent As Boolean = False) As Grid
        Get
            Return _SelectedTool
        End Get
        Set(value As Grid)
            If value IsNot _SelectedTool Then
                If Not IsNothing(_SelectedTool) Then
                    ' Clear the old button's highlight; HandleSelectionChanged paints the new one.
                    _SelectedTool.Background = Nothing
                End If
                _SelectedTool = value
                HandleSelectionChanged(value, doRaiseEvent)
            End If
            If value IsNot _SelectedTool Then
                Dim s As String
                s = _SelectedTool.Name
            End If
            If Not IsNothing(value) Then
                Dim zTry As String
                zTry = value.Name
            End If
        End Set
    End Property

    Private _SelectedTool As Grid = Nothing

    ''' <summary>
    ''' Text of the first TextBlock inside the selected button, or empty when nothing is selected or
    ''' the button has no TextBlock.
    ''' </summary>
    Public ReadOnly Property SelectedToolDisplayName As String
        Get
            If IsNothing(SelectedTool) Then
                Return ""
            End If
            For Each itm As Object In SelectedTool.Children
                If TypeOf (itm) Is TextBlock Then
                    Return CType(itm, TextBlock).Text
                End If
            Next
            Return ""
        End Get
    End Property

    Public Sub New()

        InitializeComponent()
        Me.DataContext = Application.Current
        ' Picks the pan button without raising SelectedToolChanged, matching the "PanTool"
        ' defaults of the name fields.
        Me.SelectedTool = Me.tlp_DragPan

        ' Only direct children of ToolsParent are wired. A Grid is itself a button, while for a
        ' StackPanel only its first child gets the click handler. Tool_Click later casts the
        ' sender to Grid.
        For Each ctl As UIElement In ToolsParent.Children
            If TypeOf (ctl) Is Grid Then
                AddHandler CType(ctl, Grid).MouseDown, AddressOf Tool_Click
            ElseIf TypeOf (ctl) Is StackPanel Then
                AddHandler CType(ctl, StackPanel).Children(0).MouseDown, AddressOf Tool_Click
            End If
        Next

        ' The constructor subscribes once; the Loaded handler removes this before adding again, so
        ' the count stays at one.
        AddHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged

    End Sub

    Private Sub OnToolBoxLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Subscribe again when the toolbox is shown; removing first keeps a single subscription.
        RemoveHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        AddHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
    End Sub

    Private Sub OnToolBoxUnloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Unsubscribing here means mode changes made while the toolbox is unloaded do not reach
        ' it.
        RemoveHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
    End Sub

    Private Sub GlobalDisplaySettings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "Mode" Then 'The mode was changed somewhere else...
            ' False keeps this from raising SelectedToolChanged, so a mode set elsewhere is shown
            ' here without being sent back out as a user choice.
            SetActiveTool(GlobalFunctions.GlobalDisplaySettings.Mode, False)
        End If
    End Sub

    Private Sub Tool_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim ParentPopup As Primitives.Popup = Nothing
        Try
            ' Any failure in the ancestor lookup is swallowed and leaves ParentPopup Nothing, so
            ' the click is then handled as a normal tool click.
            ParentPopup = CType(e.OriginalSource, DependencyObject).FindAncestor(Of Primitives.Popup)()
        Catch ex As Exception
        End Try

        'is this a popup control? If so ignore (e.g. poi menus)
        If Not IsNothing(ParentPopup) Then
            Exit Sub
        End If

        'SelectedBorder belongs to whichever control it's a part of. Remove it from the current selection.
        Dim bdr As Border = SelectedBorder
        ' SelectedBorder's parent must be a Grid here. After this move, HandleSelectionChanged
        ' repeats the same remove and add, which leaves the border in the clicked grid.
        Dim ParentGrid As Grid = CType(SelectedBorder.Parent, Grid)
        ParentGrid.Children.Remove(bdr)
        Dim gr As Grid = CType(sender, Grid)
        gr.Children.Add(bdr)
        ' Raising is on here because this is a user click; the setter skips everything if the
        ' clicked grid is already selected.
        SelectedTool(True) = gr 'trigger Event = True

    End Sub

    ''' <summary>
    ''' Order matters: the name fields and cursor helper are updated before the event, so handlers
    ''' reading SelectedToolName see the new tool.
    ''' </summary>
    Private Sub TriggerSelectedToolChangedEvent(ByVal OldTool As String, ByVal NewTool As String)
        PreviousToolName = OldTool
        SelectedToolName = NewTool
        GlobalFunctions.ToolBoxCursorHelper(True) = NewTool
        RaiseEvent SelectedToolChanged(OldTool, NewTool)
    End Sub

    Private Sub HandleSelectionChanged(ByVal ctl As Grid, ByVal doRaiseEvent As Boolean)

        ' The border move is wrapped so a missing or non-Grid parent does not stop the panel and
        ' highlight updates below.
        Try
            Dim bdr As Border = Me.SelectedBorder
            Dim ParentGrid As Grid = CType(Me.SelectedBorder.Parent, Grid)
            ParentGrid.Children.Remove(bdr)
            ctl.Children.Add(bdr)
        Catch ex As Exception

        End Try

        ' Only the path, POI and select tools have option panels; every other button hides all
        ' six. Hidden rather than Collapsed keeps their layout space reserved.
        Select Case ctl.Name
            Case "tlp_Path"
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Hidden
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Hidden
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Visible
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Visible
            Case "tlp_POI"
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Hidden
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Hidden
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Visible
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Visible
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Visible
            Case "tlp_Select"
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Hidden
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Hidden
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Visible
            Case Else
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Hidden
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Hidden
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Hidden
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Hidden
        End Select

        ctl.Background = New SolidColorBrush(Color.FromArgb(255, 255, 239, 187))

        If doRaiseEvent Then 'do not raise the event if the change was planned. Only raise event if the User clicked on a different menu button
            ' Maps the grid to its tool name, passing the still-unchanged SelectedToolName as the
            ' old tool; e.g. clicking tlp_Path while panning sends ("PanTool", "PathTool"). A grid
            ' not listed raises nothing.
            Select Case ctl.Name
                Case Me.tlp_DragPan.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "PanTool")
                Case Me.tlp_Path.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "PathTool")
                Case Me.tlp_POI.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "PoiTool")
                Case Me.tlp_Move.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "MoveTool")
                Case Me.tlp_Select.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "SelectionTool")
                Case Me.tlp_Erase.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "EraserTool")
                Case Me.tlp_Dest.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "DestinationTool")
                Case Me.tlp_RouteTest.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "RouteTestTool")
                Case Me.tlp_NodeArcInfo.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "NodeArcInfoTool")
                Case Me.tlp_Zoom.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "ZoomTool")
                Case Me.tlp_Elevators.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "ElevatorTool")
                Case Me.tlp_Entrances.Name
                    TriggerSelectedToolChangedEvent(SelectedToolName, "EntranceTool")
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Only hides the button and keeps its layout slot; the current selection is not changed, even
    ''' if it is the elevator tool.
    ''' </summary>
    Public Sub HideElevatorTool()
        Me.tlp_Elevators.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub ShowElevatorTool()
        Me.tlp_Elevators.Visibility = Windows.Visibility.Visible
    End Sub

    Public Sub SelectPathTool()
        Me.SelectedTool(True) = Me.tlp_Path
    End Sub

    ''' <summary>
    ''' Switches back to the tool in PreviousToolName and raises the change, which stores the tool
    ''' being left as the new previous one. Two calls therefore toggle between two tools: after Pan
    ''' then Path, SelectLastTool selects Pan and leaves "PathTool" as previous.
    ''' </summary>
    Public Sub SelectLastTool()
        Dim ctl As Grid = Nothing

        ' PreviousToolName must be one of these twelve names, or ctl stays Nothing and the Add
        ' below throws. If it names the current tool, the setter finds no change and raises
        ' nothing.
        Select Case Me.PreviousToolName
            Case "PanTool"
                ctl = Me.tlp_DragPan
            Case "PathTool"
                ctl = Me.tlp_Path
            Case "PoiTool"
                ctl = Me.tlp_POI
            Case "MoveTool"
                ctl = Me.tlp_Move
            Case "SelectionTool"
                ctl = Me.tlp_Select
            Case "EraserTool"
                ctl = Me.tlp_Erase
            Case "DestinationTool"
                ctl = Me.tlp_Dest
            Case "RouteTestTool"
                ctl = Me.tlp_RouteTest
            Case "NodeArcInfoTool"
                ctl = Me.tlp_NodeArcInfo
            Case "ZoomTool"
                ctl = Me.tlp_Zoom
            Case "ElevatorTool"
                ctl = Me.tlp_Elevators
            Case "EntranceTool"
                ctl = Me.tlp_Entrances
        End Select

        Dim bdr As Border = Me.SelectedBorder
        Dim ParentGrid As Grid = CType(Me.SelectedBorder.Parent, Grid)
        ParentGrid.Children.Remove(bdr)

        ctl.Children.Add(bdr)

        Dim existing As String = Me.SelectedTool(False).Name
        Dim newname = ctl.Name
        Me.SelectedTool(True) = ctl

    End Sub

    ''' <summary>
    ''' Maps an Action mode to its button; a mode without a case leaves the selection as it is.
    ''' Several names differ: Route selects the route test button, ToggleNodeWayPoint the
    ''' destination button and Design the path button.
    ''' </summary>
    Public Sub SetActiveTool(ByVal mode As Action, Optional ByVal doRaiseEvent As Boolean = False)
        Select Case mode
            Case Action.Route
                Me.SelectedTool(doRaiseEvent) = Me.tlp_RouteTest
            Case Action.ToggleNodeWayPoint
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Dest
            Case Action.Move
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Move
            Case Action.Design
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Path
            Case Action.Eraser
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Erase
            Case Action.SelectCursor
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Select
            Case Action.Elevator
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Elevators
            Case Action.Zoom
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Zoom
            Case Action.NodeArcInfoEdit
                Me.SelectedTool(doRaiseEvent) = Me.tlp_NodeArcInfo
            Case Action.POI
                Me.SelectedTool(doRaiseEvent) = Me.tlp_POI
            Case Action.Pan
                Me.SelectedTool(doRaiseEvent) = Me.tlp_DragPan
            Case Action.Entrance
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Entrances
        End Select

    End Sub

    Private Sub LineOptionsMenuControl1_BtnHideClicked() Handles LineOptionsMenuControl1.BtnHideClicked
        Me.LineOptionsMenuControlPopup.IsOpen = False
    End Sub

    Private Sub ZoomOptionsControl1_BtnHideClicked() Handles ZoomOptionsControl1.BtnHideClicked
        Me.ZoomOptionsControlPopup.IsOpen = False
    End Sub

    ''' <summary>
    ''' Each zoom command closes its popup first and is then raised again for the control's host.
    ''' </summary>
    Private Sub ZoomOptionsControl1_ZoomIn() Handles ZoomOptionsControl1.ZoomIn
        Me.ZoomOptionsControlPopup.IsOpen = False
        RaiseEvent ZoomIn()
    End Sub

    Private Sub ZoomOptionsControl1_ZoomOut() Handles ZoomOptionsControl1.ZoomOut
        Me.ZoomOptionsControlPopup.IsOpen = False
        RaiseEvent ZoomOut()
    End Sub

    Private Sub ZoomOptionsControl1_ZoomReset() Handles ZoomOptionsControl1.ZoomReset
        Me.ZoomOptionsControlPopup.IsOpen = False
        RaiseEvent ZoomReset()
    End Sub

    ''' <summary>
    ''' Forwards to the global event helper so listeners for the active POI list are told it
    ''' changed.
    ''' </summary>
    Private Sub PoiListLoaded()
        GlobalFunctions.GlobalEventThingy.Raise_ActivePoiListChanged_Event()

    End Sub

    ''' <summary>
    ''' Opening the category list popup also drops down its combo box, so the choices show without a
    ''' second click.
    ''' </summary>
    Private Sub btnShowCatListsPopup_Opened(sender As Object, e As EventArgs) Handles btnShowCatListsPopup.Opened
        Me.cboCatLists.IsDropDownOpen = True
    End Sub


    Private Sub btnEditCatLists_Click(sender As Object, e As RoutedEventArgs) Handles btnEditCatLists.Click
        ' The toolbox does not open the POI manager itself; it asks its host through this event.
        RaiseEvent ShowPoiManagerRequested()
    End Sub
End Class
