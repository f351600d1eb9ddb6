' A WPF user control that shows a palette of tool tiles, tracks which tile is selected and reports
' tool changes to its host. Every selection goes through the SelectedTool property. Clicks,
' SetActiveTool, SelectPathTool and SelectLastTool assign it, and its setter calls
' HandleSelectionChanged. That method moves the shared SelectedBorder, shows the option panels for
' the tool, highlights the tile and, when asked, calls TriggerSelectedToolChangedEvent to record
' names and raise SelectedToolChanged. Changes to GlobalDisplaySettings.Mode come back in through
' SetActiveTool without raising the event, while the zoom popup and the category-list combo
' forward requests to host events and GlobalFunctions.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Xml.Xsl
Imports System.ComponentModel


Public Class ToolBox

#Region "Events"
    Public Event SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
    Public Event ActiveCategoryList_Changed(byval ActiveCategoryList As String)
    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ZoomReset()
    Public Event ShowPoiManagerRequested()

#End Region

#Region "Variables"
    ''' <summary>
    ''' Returns the text of the first TextBlock directly inside the selected tile, or an empty
    ''' string when no tile is selected or the tile has no TextBlock child.
    ''' </summary>
    Public ReadOnly Property SelectedToolDisplayName As String
        Get
            If IsNothing(Me.SelectedTool()) Then Return ""
            For Each c As Object In Me.SelectedTool.Children
                If TypeOf c Is TextBlock Then
                    Return DirectCast(c, TextBlock).Text
                End If
            Next
            Return ""
        End Get
    End Property

#End Region

#Region "SelectedTool Property"
    ''' <summary>
    ''' Tool name last sent with SelectedToolChanged. This class writes it only in
    ''' TriggerSelectedToolChangedEvent, so a selection made without the event leaves it naming the
    ''' earlier tool.
    ''' </summary>
    Public SelectedToolName As String = "PanTool"
    ''' <summary>
    ''' Tool that was current before the last announced change; SelectLastTool maps it back to a
    ''' tile.
    ''' </summary>
    Private PreviousToolName As String = "PanTool"
    Public ActiveCategoryList As String = ""
    Private _SelectedTool As System.Windows.Controls.Grid = Nothing
    ''' <summary>
    ''' Only the setter reads the argument, which decides whether the change is announced; the
    ''' getter ignores it. Assigning the tile that is already selected does nothing, so no event is
    ''' raised even with True.
    ''' </summary>
    Private Property SelectedTool(Optional ByVal doRaiseEvent As Boolean = False) As System.Windows.Controls.Grid
        Get
            Return Me._SelectedTool
        End Get
        Set(value As System.Windows.Controls.Grid)
            ' The old tile's highlight is cleared here because HandleSelectionChanged only paints
            ' the new one.
            If Not value Is Me._SelectedTool Then
                If Not IsNothing(Me._SelectedTool) Then
                    Me._SelectedTool.Background = Nothing
                End If

                Me._SelectedTool = value
                HandleSelectionChanged(value, doRaiseEvent)
            End If
            If Not value Is Me._SelectedTool Then Dim bp As String = Me._SelectedTool.Name
            If Not IsNothing(value) Then Dim bp As String = value.Name
        End Set
    End Property
#End Region

    Public Sub New()
        Me.InitializeComponent()
        Me.DataContext = System.Windows.Application.Current
        Me.cboCatLists.ItemsSource = PoiLists
        ' IsChecked binds two way by default, so ticking these boxes writes PathAllowDiagEdge and
        ' PathAutoIsect back to GlobalToolSettings.
        Me.cbxDiagEdge.SetBinding(CheckBox.IsCheckedProperty, New Data.Binding("PathAllowDiagEdge") With {.Source = GlobalToolSettings})
        Me.cbxAutoIsect.SetBinding(CheckBox.IsCheckedProperty, New Data.Binding("PathAutoIsect") With {.Source = GlobalToolSettings})
        ' Selecting with False raises no SelectedToolChanged during construction and leaves
        ' SelectedToolName at its initial PanTool, which matches this tile.
        Me.SelectedTool(False) = Me.tlp_DragPan

        ' Direct Grid children are tiles. A StackPanel gets the handler only on its first child,
        ' and Tool_Click casts the sender to Grid, so that first child must be a Grid.
        For Each panel As UIElement In ToolsParent.Children
            If TypeOf panel Is Grid Then
                AddHandler panel.MouseDown, AddressOf Tool_Click
            ElseIf TypeOf panel Is StackPanel Then
                AddHandler CType(panel, StackPanel).Children(0).MouseDown, AddressOf Tool_Click
            End If
        Next

        AddHandler GlobalDisplaySettings.PropertyChanged, New PropertyChangedEventHandler(AddressOf GlobalDisplaySettings_PropertyChanged)
    End Sub

    Private Sub OnToolBoxLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Subscribe again when the toolbox is shown; removing first keeps a single subscription.
        RemoveHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        AddHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
    End Sub

    Private Sub OnToolBoxUnloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
    End Sub

    Private Sub GlobalDisplaySettings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "Mode" Then
            ' doRaiseEvent stays False, so a mode change from the settings moves the highlight and
            ' option panels without raising SelectedToolChanged or touching SelectedToolName.
            SetActiveTool(GlobalDisplaySettings.Mode)
        End If
    End Sub

    ''' <summary>
    ''' Presses that start inside a Popup hosted in the tile are ignored, so working in the popup
    ''' does not reselect the tile.
    ''' </summary>
    Private Sub Tool_Click(sender As Object, e As MouseButtonEventArgs)
        Dim p As Primitives.Popup = Nothing
        Try
            p = CType(e.OriginalSource, DependencyObject).FindAncestor(Of Primitives.Popup)()
        Catch ex As Exception
            'throws exception if .Parent is Nothing, which is not uncommon. Just ignore.
        End Try

        If IsNothing(p) Then
            DirectCast(Me.SelectedBorder.Parent, Grid).Children.Remove(Me.SelectedBorder)
            DirectCast(sender, Grid).Children.Add(Me.SelectedBorder)
            ' True announces the change; clicking the tile that is already selected raises
            ' nothing.
            Me.SelectedTool(True) = DirectCast(sender, Grid)
        End If
    End Sub

    ''' <summary>
    ''' The names are stored before raising, so SelectedToolChanged handlers already see the new
    ''' SelectedToolName. GlobalFunctions.ToolBoxCursorHelper also receives the new name.
    ''' </summary>
    Private Sub TriggerSelectedToolChangedEvent(ByVal OldTool As String, ByVal NewTool As String)
        Me.PreviousToolName = OldTool
        Me.SelectedToolName = NewTool
        GlobalFunctions.ToolBoxCursorHelper(True) = NewTool
        RaiseEvent SelectedToolChanged(OldTool, NewTool)
    End Sub

    Private Sub HandleSelectionChanged(ByVal ctl As Grid, ByVal doRaiseEvent As Boolean)
        Try
            ' The one SelectedBorder lives in a single tile at a time. It has to leave its current
            ' parent first, because WPF throws when adding an element that still has a logical
            ' parent.
            DirectCast(Me.SelectedBorder.Parent, Grid).Children.Remove(Me.SelectedBorder)
            ctl.Children.Add(Me.SelectedBorder)
        Catch ex As Exception
            'could throw an exception if SelectedBorder hasn't been added to another control yet.
        End Try
        ' The Path tile shows its two path options, the POI tile its three POI options and the
        ' Select tile the selection options. Any other tile hides all six panels.
        Select Case ctl.Name
            Case "tlp_Path"
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Visible
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Visible
            Case "tlp_POI"
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Collapsed

                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Visible
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Visible
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Visible
            Case "tlp_Select"
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Collapsed

                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Visible
            Case Else
                Me.tlp_Path_Opt1.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Path_Opt2.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt1_ActiveCategoryList.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt2_ManageCategoryLists.Visibility = Windows.Visibility.Collapsed
                Me.tlp_POI_Opt3.Visibility = Windows.Visibility.Collapsed
                Me.tlp_Select_Opts.Visibility = Windows.Visibility.Collapsed
        End Select
        ' Fixed highlight brush for the selected tile; the SelectedTool setter clears it when
        ' another tile takes over.
        ctl.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 255, 239, 187))
        If doRaiseEvent Then
            ' Maps the tile to the tool name sent with the event; these twelve names are the ones
            ' SelectLastTool maps back. A tile not listed is highlighted but raises nothing.
            Select Case ctl.Name
                Case Me.tlp_DragPan.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "PanTool")
                Case Me.tlp_Path.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "PathTool")
                Case Me.tlp_POI.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "PoiTool")
                Case Me.tlp_Move.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "MoveTool")
                Case Me.tlp_Select.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "SelectionTool")
                Case Me.tlp_Erase.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "EraserTool")
                Case Me.tlp_Dest.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "DestinationTool")
                Case Me.tlp_RouteTest.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "RouteTestTool")
                Case Me.tlp_NodeArcInfo.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "NodeArcInfoTool")
                Case Me.tlp_Zoom.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "ZoomTool")
                Case Me.tlp_Elevators.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "ElevatorTool")
                Case Me.tlp_Entrances.Name
                    TriggerSelectedToolChangedEvent(Me.SelectedToolName, "EntranceTool")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only hides or shows the tile; the current selection is not changed, even when it is the
    ''' elevator tile.
    ''' </summary>
    Public Sub HideElevatorTool()
        tlp_Elevators.Visibility = Windows.Visibility.Collapsed
    End Sub

    Public Sub ShowElevatorTool()
        tlp_Elevators.Visibility = Windows.Visibility.Visible
    End Sub


    ''' <summary>
    ''' Raises SelectedToolChanged unless the path tile is already selected.
    ''' </summary>
    Public Sub SelectPathTool()
        Me.SelectedTool(True) = Me.tlp_Path
    End Sub
    ''' <summary>
    ''' Example: with PathTool current and PanTool previous, this selects tlp_DragPan and raises
    ''' (PathTool, PanTool). That makes PathTool the previous tool, so a second call switches back.
    ''' </summary>
    Public Sub SelectLastTool()
        Dim destBox As System.Windows.Controls.Grid = Nothing
        ' destBox is set only for these twelve names. PreviousToolName is filled only from
        ' SelectedToolName, which this class sets only to the same names, so the lookup holds
        ' unless SelectedToolName is changed from outside.
        Select Case Me.PreviousToolName
            Case "PanTool"
                destBox = Me.tlp_DragPan
            Case "PathTool"
                destBox = Me.tlp_Path
            Case "PoiTool"
                destBox = Me.tlp_POI
            Case "MoveTool"
                destBox = Me.tlp_Move
            Case "SelectionTool"
                destBox = Me.tlp_Select
            Case "EraserTool"
                destBox = Me.tlp_Erase
            Case "DestinationTool"
                destBox = Me.tlp_Dest
            Case "RouteTestTool"
                destBox = Me.tlp_RouteTest
            Case "NodeArcInfoTool"
                destBox = Me.tlp_NodeArcInfo
            Case "ZoomTool"
                destBox = Me.tlp_Zoom
            Case "ElevatorTool"
                destBox = Me.tlp_Elevators
            Case "EntranceTool"
                destBox = Me.tlp_Entrances
        End Select
        DirectCast(Me.SelectedBorder.Parent, Grid).Children.Remove(Me.SelectedBorder)
        destBox.Children.Add(Me.SelectedBorder)
        Dim bp As String = Me.SelectedTool(False).Name
        Dim bp2 As String = destBox.Name
        Me.SelectedTool(True) = destBox
    End Sub
    ''' <summary>
    ''' ChangerEtat, SetNames and any value not listed leave the selection unchanged. With the
    ''' default False the display updates without an event.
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
            Case Action.ChangerEtat, Action.SetNames
            Case Action.Entrance
                Me.SelectedTool(doRaiseEvent) = Me.tlp_Entrances
        End Select
    End Sub

    ''' <summary>
    ''' The Hide buttons on the option controls only close their popups.
    ''' </summary>
    Private Sub LineOptionsMenuControl1_BtnHideClicked() Handles LineOptionsMenuControl1.BtnHideClicked
        Me.LineOptionsMenuControlPopup.IsOpen = False
    End Sub

    Private Sub ZoomOptionsControl1_BtnHideClicked() Handles ZoomOptionsControl1.BtnHideClicked
        Me.ZoomOptionsControlPopup.IsOpen = False
    End Sub

    ''' <summary>
    ''' Each zoom command closes the popup before raising the matching event for the host.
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
    ''' Acts only when one list replaces another while btnShowCatLists is checked. The preset in
    ''' btnShowCatListsPopup_Opened starts from no item, so its RemovedItems is empty and nothing is
    ''' loaded.
    ''' </summary>
    Private Sub cboCatLists_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboCatLists.SelectionChanged
        If e.RemovedItems.Count > 0 AndAlso e.AddedItems.Count > 0 Then
            If Me.btnShowCatLists.IsChecked Then GlobalFunctions.ActivePoiListChanged = True
        End If


        If e.RemovedItems.Count > 0 AndAlso e.AddedItems.Count > 0 Then
            If Me.btnShowCatLists.IsChecked Then
                ' Unchecking the toggle first means later selection changes are ignored until it
                ' is checked again. The added list is then marked active, and the first list in
                ' PoiLists with IsActive set is loaded.
                Me.btnShowCatLists.IsChecked = False
                CType(e.AddedItems(0), PoiList).IsActive = True
                GlobalFunctions.LoadPoiList(PoiLists.Where(Function (p) p.IsActive).ElementAtOrDefault(0), Sub() PoiListLoaded())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Completion callback passed to LoadPoiList; it announces the newly active list through the
    ''' global event object.
    ''' </summary>
    Private Sub PoiListLoaded()
        GlobalFunctions.GlobalEventThingy.Raise_ActivePoiListChanged_Event()
    End Sub


    ''' <summary>
    ''' When the popup opens with nothing chosen, the combo is preset to the first active list, or
    ''' stays empty if there is none, and its dropdown is opened.
    ''' </summary>
    Private Sub btnShowCatListsPopup_Opened(sender As Object, e As EventArgs) Handles btnShowCatListsPopup.Opened
        If IsNothing(Me.cboCatLists.SelectedItem) Then Me.cboCatLists.SelectedItem = PoiLists.FirstOrDefault(Function(p) p.IsActive)
        Me.cboCatLists.IsDropDownOpen = True
    End Sub

    ''' <summary>
    ''' The list manager is shown by whatever handles ShowPoiManagerRequested.
    ''' </summary>
    Private Sub btnEditCatLists_Click(sender As Object, e As RoutedEventArgs) Handles btnEditCatLists.Click
        RaiseEvent ShowPoiManagerRequested()
    End Sub
End Class
