' A WPF panel for choosing a building and one of its floors while showing the campus map beside
' the chosen floor's map, both in node-selector mode. On load it resets both combo boxes to a
' "Select One..." placeholder, moves the campus map's GraphPanel from the main window's toolbox
' into GridCampusContainer, and fills the building list. Picking a building rebuilds the floor
' list, and picking a floor moves that floor's GraphPanel into GridFloorContainer. On unload the
' graph modes go back to Normal and both containers are emptied, which frees the borrowed panels
' so they can be parented elsewhere. The zoom buttons act on whichever GraphPanel sits first in
' each container.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Public Class CampusToBuildingEntrancePanel


    ''' <summary>
    ''' Lists only buildings where the current user can edit both the building and at least one of
    ''' its floors; each entry's Tag holds its BuildingToolBoxItem so that FillFloorsDropDown can
    ''' read it back.
    ''' </summary>
    Public Sub FillBuildingsDropDown()
        'first delete any existing items except the first 'Select One...' line
        For i = cboBuildings.Items.Count - 1 To 0 Step -1
            If i <= 0 Then Exit For
            cboBuildings.Items.RemoveAt(i)
        Next

        'now fill dropdown with buildings and floors list
        Dim stkPanel = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel
        ' Children that are not BuildingToolBoxItem are skipped.
        For Each child In stkPanel.Children
            If TypeOf child Is BuildingToolBoxItem Then
                Dim btoolbar As BuildingToolBoxItem = child


                If btoolbar.CanCurrentUserEdit = False Then Continue For

                '///perform check that current user has editing rights for at least one floor - if no editing rights to any floor don't show this building
                Dim allowshow As Boolean = False
                ' Stops at the first editable floor, since one is enough to show the building.
                For Each childFloor In btoolbar.FloorsStackPanel.Children
                    If TypeOf childFloor Is FloorToolBoxItem Then
                        Dim floortoolbar As FloorToolBoxItem = childFloor
                        If floortoolbar.CanCurrentUserEdit = True Then
                            allowshow = True
                            Exit For
                        End If
                    End If
                Next

                If allowshow = False Then Continue For

                Dim cboItem As New ComboBoxItem
                cboItem.Content = btoolbar.BuildingName
                cboItem.Tag = btoolbar
                cboBuildings.Items.Add(cboItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Precondition: cboBuildings.SelectedItem is a building ComboBoxItem, not the string
    ''' placeholder, because its Tag is read late-bound. The only caller checks this before calling.
    ''' </summary>
    Private Sub FillFloorsDropDown()
        'clear combo list and fill with new values
        cboFloors.Items.Clear()
        cboFloors.Items.Add("Select One...")
        ' Selecting the placeholder raises cboFloors_SelectionChanged, which clears the floor
        ' container and shows the no-floor label.
        cboFloors.SelectedIndex = 0

        Dim btoolbar As BuildingToolBoxItem = cboBuildings.SelectedItem.Tag

        Dim floortoolbar As FloorToolBoxItem
        ' Floors are not filtered by CanCurrentUserEdit here, unlike the building list.
        For Each child In btoolbar.FloorsStackPanel.Children
            If TypeOf child Is FloorToolBoxItem Then
                floortoolbar = child
                Dim cboItem As New ComboBoxItem
                cboItem.Content = floortoolbar.FloorName
                cboItem.Tag = floortoolbar
                cboFloors.Items.Add(cboItem)
            End If
        Next

    End Sub


    ''' <summary>
    ''' SelectionChanged can fire while the XAML is still initialising, before the later named
    ''' controls are assigned, hence the Nothing and IsLoaded guards.
    ''' </summary>
    Private Sub cboBuildings_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboBuildings.SelectionChanged
        'if nothing selected then say that
        If Not IsNothing(lblNoFloorSelected) AndAlso lblNoFloorSelected.IsLoaded = True Then
            ' Any building change invalidates the floor choice, so the label is shown first. It is
            ' hidden again only when a real floor is picked.
            lblNoFloorSelected.Visibility = Visibility.Visible
        End If


        If Not IsNothing(cboFloors) Then
            If cboFloors.IsLoaded = False Then Exit Sub
            ' The placeholder was added as a plain String, so its ToString matches; building
            ' entries are ComboBoxItem objects.
            If IsNothing(cboBuildings.SelectedItem) OrElse cboBuildings.SelectedItem.ToString = "Select One..." Then
                If Not IsNothing(cboFloors) Then
                    If cboFloors.IsLoaded = False Then Exit Sub
                    'clear combo list and fill with new values
                    cboFloors.Items.Clear()
                    cboFloors.Items.Add("Select One...")
                    cboFloors.SelectedIndex = 0
                End If
            Else
                '/// fill floor dropdown based on selected building from the buildings dropdown
                FillFloorsDropDown()
            End If


        End If

    End Sub

    Private Sub cboFloors_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboFloors.SelectionChanged

        ' The floor container's current panel is always detached before a new one is attached.
        ' Attaching a panel that still has a parent is not allowed in WPF.
        If Not IsNothing(GridFloorContainer) Then
            If GridFloorContainer.IsLoaded = False Then Exit Sub
            If GridFloorContainer.Children.Count > 0 Then
                Dim gppanel As GraphPanel = GridFloorContainer.Children(0)  'get current gpanel so we can set its graphmode to normal - this will also kill the tooltips that are showing 
                gppanel.GraphMode = GraphPanelMode.Normal

            End If
            GridFloorContainer.Children.Clear()

            ' Same placeholder test as for buildings; a cleared list gives a null SelectedItem.
            If IsNothing(cboFloors.SelectedItem) OrElse cboFloors.SelectedItem.ToString = "Select One..." Then
                If Not IsNothing(lblNoFloorSelected) AndAlso lblNoFloorSelected.IsLoaded Then
                    lblNoFloorSelected.Visibility = Windows.Visibility.Visible
                End If
            Else
                ' The floor's GraphPanel is the toolbox's own instance, moved here rather than
                ' copied, and switched to NodeSelector until unload resets it.
                Dim floortoolbar As FloorToolBoxItem = cboFloors.SelectedItem.Tag
                floortoolbar.MyGraphPanel.GraphMode = GraphPanelMode.NodeSelector
                GridFloorContainer.Children.Add(floortoolbar.MyGraphPanel)
                floortoolbar.MyGraphPanel.ZoomControl1.ZoomToOriginal()
                floortoolbar.MyGraphPanel.ZoomControl1.ZoomToFill()

                If Not IsNothing(lblNoFloorSelected) AndAlso lblNoFloorSelected.IsLoaded Then
                    lblNoFloorSelected.Visibility = Windows.Visibility.Hidden
                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs on every load, so reopening the panel rebuilds both lists. Setting
    ''' cboBuildings.SelectedIndex raises its handler, which resets the floor list.
    ''' </summary>
    Private Sub CampusToBuildingEntrancePanel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'see if dropdowns are loaded - if not fill them
        cboFloors.Items.Clear()
        cboFloors.Items.Add("Select One...")
        cboFloors.SelectedIndex = 0

        cboBuildings.Items.Clear()
        cboBuildings.Items.Add("Select One...")
        cboBuildings.SelectedIndex = 0

        ' In the designer the wiring to the main window is skipped, leaving only the placeholders.
        If DesignerProperties.GetIsInDesignMode(Me) = True Then Exit Sub

        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.GraphMode = GraphPanelMode.NodeSelector
        ' Borrows the campus map panel from the main window toolbox; the Unloaded handler must
        ' clear this container to give it back.
        GridCampusContainer.Children.Add(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel)
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToOriginal()
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToFill()
        FillBuildingsDropDown()
    End Sub

    ''' <summary>
    ''' Undoes Loaded: restores Normal mode on the campus map and on every floor panel, not just the
    ''' one shown, then detaches both borrowed panels.
    ''' </summary>
    Private Sub CampusToBuildingEntrancePanel_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.GraphMode = GraphPanelMode.Normal
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToOriginal()
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToFill()

        Dim stkPanel = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel
        For Each child In stkPanel.Children
            If TypeOf child Is BuildingToolBoxItem Then
                Dim btoolbar As BuildingToolBoxItem = child
                For Each child2 In btoolbar.FloorsStackPanel.Children
                    If TypeOf child2 Is FloorToolBoxItem Then
                        Dim floortoolbar As FloorToolBoxItem = child2
                        floortoolbar.MyGraphPanel.GraphMode = GraphPanelMode.Normal
                    End If
                Next
            End If
        Next


        'clean up containers
        GridCampusContainer.Children.Clear()
        GridFloorContainer.Children.Clear()


    End Sub

#Region "Zooming Functions"

    ''' <summary>
    ''' Every zoom handler does nothing when its container is empty or its first child is not a
    ''' GraphPanel.
    ''' </summary>
    Private Sub Campus_btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles Campus_btnZoomIn.Click
        If GridCampusContainer.Children.Count > 0 Then
            If TypeOf GridCampusContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridCampusContainer.Children(0)
                gpanel.ZoomIn()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles between the two zoom states: from Fill it goes to original size, and from any other
    ''' mode it goes to Fill.
    ''' </summary>
    Private Sub Campus_btnZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles Campus_btnZoomReset.Click
        If GridCampusContainer.Children.Count > 0 Then
            If TypeOf GridCampusContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridCampusContainer.Children(0)
                If gpanel.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                    gpanel.ZoomControl1.ZoomToOriginal()
                Else
                    gpanel.ZoomControl1.ZoomToFill()
                End If
            End If
        End If
    End Sub

    Private Sub Campus_btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles Campus_btnZoomOut.Click
        If GridCampusContainer.Children.Count > 0 Then
            If TypeOf GridCampusContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridCampusContainer.Children(0)
                gpanel.ZoomOut()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the campus handlers, but for the floor container.
    ''' </summary>
    Private Sub Floor_btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles Floor_btnZoomIn.Click
        If GridFloorContainer.Children.Count > 0 Then
            If TypeOf GridFloorContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridFloorContainer.Children(0)
                gpanel.ZoomIn()

            End If
        End If
    End Sub

    Private Sub Floor_btnZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles Floor_btnZoomReset.Click
        If GridFloorContainer.Children.Count > 0 Then
            If TypeOf GridFloorContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridFloorContainer.Children(0)
                If gpanel.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
                    gpanel.ZoomControl1.ZoomToOriginal()
                Else
                    gpanel.ZoomControl1.ZoomToFill()
                End If
            End If
        End If
    End Sub

    Private Sub Floor_btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles Floor_btnZoomOut.Click
        If GridFloorContainer.Children.Count > 0 Then
            If TypeOf GridFloorContainer.Children(0) Is GraphPanel Then
                Dim gpanel As GraphPanel = GridFloorContainer.Children(0)
                gpanel.ZoomOut()

            End If
        End If
    End Sub
#End Region

End Class
