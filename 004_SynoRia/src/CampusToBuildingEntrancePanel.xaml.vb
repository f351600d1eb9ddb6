' Provides a WPF panel for choosing a building and a floor while showing the campus map and the
' chosen floor's map, both in node-selector mode. On load it takes the campus map's GraphPanel
' from the main window's toolbox, places it in the campus grid and fills the building list.
' Choosing a building refills the floor list, and choosing a floor moves that floor's GraphPanel
' into the floor grid. On unload all the borrowed panels go back to Normal mode and both grids are
' cleared. The zoom buttons act on whatever GraphPanel is the first child of each grid.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports WPFExtensions.Controls


Public Class CampusToBuildingEntrancePanel


  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub


  Public Sub FillBuildingsDropDown()


    ' Items are removed from the end, and index 0 is never removed, so the "Select One..."
    ' placeholder stays first; with 4 items, indexes 3, 2 and 1 are removed.
    For i As Integer = cboBuildings.Items.Count - 1 To 0 Step -1
      If i <= 0 Then Exit For
      cboBuildings.Items.RemoveAt(i)
    Next

    ' Buildings are read live from the main window's toolbox through HomeWindow2.Instance; this
    ' panel keeps no list of its own.
    Dim buildingsStackPanel As StackPanel = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel


    For Each o As Object In buildingsStackPanel.Children
      If TypeOf (o) Is BuildingToolBoxItem Then
        Dim b As BuildingToolBoxItem = o
        ' A building is listed only if the user can edit it and at least one of its floors is
        ' editable; the inner loop stops at the first editable floor it finds.
        If b.CanCurrentUserEdit = True Then
          Dim bIsValid As Boolean = False
          For Each r As Object In b.FloorsStackPanel.Children
            If TypeOf (r) Is FloorToolBoxItem AndAlso CType(r, FloorToolBoxItem).CanCurrentUserEdit = True Then
              bIsValid = True : Exit For
            End If
          Next
          If bIsValid = True Then
            Dim cbi As New ComboBoxItem
            cbi.Content = b.BuildingName
            ' The Tag holds the toolbox item itself, which lets FillFloorsDropDown reach the
            ' building's floors later.
            cbi.Tag = b
            cboBuildings.Items.Add(cbi)
          End If
        End If


      End If
    Next

  End Sub


  Private Sub FillFloorsDropDown()

    ' Setting SelectedIndex to the placeholder raises cboFloors_SelectionChanged, which clears the
    ' floor grid before the new floors are added.
    cboFloors.Items.Clear()
    cboFloors.Items.Add("Select One...")
    cboFloors.SelectedIndex = 0

    ' Expects the selected building to be a ComboBoxItem from FillBuildingsDropDown whose Tag is a
    ' BuildingToolBoxItem; the caller only gets here once the placeholder case has been ruled out.
    Dim b As BuildingToolBoxItem = CType(cboBuildings.SelectedItem, Object).Tag
    ' This loop has no CanCurrentUserEdit check, so every FloorToolBoxItem of the building is
    ' added.
    For Each o As Object In b.FloorsStackPanel.Children
      If TypeOf (o) Is FloorToolBoxItem Then
        Dim f As FloorToolBoxItem = o
        Dim cbi As New ComboBoxItem
        cbi.Content = f.FloorName
        cbi.Tag = f
        cboFloors.Items.Add(cbi)

      End If
    Next

  End Sub

#Region "Floors"

  Private Sub cboBuildings_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboBuildings.SelectionChanged


    ' Any change of building resets the floor list, so the "no floor selected" label is shown
    ' again.
    If IsNothing(Me.lblNoFloorSelected) = False AndAlso Me.lblNoFloorSelected.IsLoaded = True Then
      Me.lblNoFloorSelected.Visibility = Windows.Visibility.Visible
    End If


    ' The IsLoaded checks skip the work when the event fires before the child controls are loaded,
    ' for example while the Loaded handler is setting the placeholders.
    If IsNothing(Me.cboFloors) = False AndAlso Me.cboFloors.IsLoaded = True Then

      If IsNothing(cboBuildings.SelectedItem) = True OrElse cboBuildings.SelectedItem.ToString = "Select One..." Then
        If IsNothing(Me.cboFloors) = False AndAlso Me.cboFloors.IsLoaded = True Then

          Me.cboFloors.Items.Clear()
          Me.cboFloors.Items.Add("Select One...")
          Me.cboFloors.SelectedIndex = 0

        End If
        Exit Sub
      Else

        FillFloorsDropDown()
      End If
    End If



  End Sub

  Private Sub cboFloors_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboFloors.SelectionChanged


    If IsNothing(Me.GridFloorContainer) = False AndAlso Me.GridFloorContainer.IsLoaded = True Then

      ' The panel now shown is put back to Normal mode before it is removed, so a floor that is no
      ' longer selected does not stay in selector mode.
      If Me.GridFloorContainer.Children.Count > 0 Then
        CType(Me.GridFloorContainer.Children(0), GraphPanel).GraphMode = GraphPanelMode.Normal
      End If

      ' Clearing the grid detaches the previous floor panel, which lets it be hosted elsewhere
      ' again.
      Me.GridFloorContainer.Children.Clear()


      If IsNothing(cboFloors.SelectedItem) = True OrElse cboFloors.SelectedItem.ToString = "Select One..." Then
        If IsNothing(Me.lblNoFloorSelected) = False AndAlso Me.lblNoFloorSelected.IsLoaded = True Then
          Me.lblNoFloorSelected.Visibility = Windows.Visibility.Visible

        End If
        Exit Sub
      Else

        Dim f As FloorToolBoxItem = CType(cboFloors.SelectedItem, Object).Tag
        f.MyGraphPanel.GraphMode = GraphPanelMode.NodeSelector
        ' The floor's own GraphPanel is moved into this grid rather than copied. Zooming to
        ' original and then to fill fits it to the new container.
        Me.GridFloorContainer.Children.Add(f.MyGraphPanel)
        f.MyGraphPanel.ZoomControl1.ZoomToOriginal()
        f.MyGraphPanel.ZoomControl1.ZoomToFill()
        If IsNothing(Me.lblNoFloorSelected) = False AndAlso Me.lblNoFloorSelected.IsLoaded = True Then
          Me.lblNoFloorSelected.Visibility = Windows.Visibility.Collapsed
        End If
      End If

    End If

  End Sub


#End Region


#Region "Load/Unload"

  Private Sub CampusToBuildingEntrancePanel_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    ' Floors are reset before buildings, so the building SelectionChanged that follows finds the
    ' floor placeholder already in place.
    Me.cboFloors.Items.Clear()
    Me.cboFloors.Items.Add("Select One...")
    Me.cboFloors.SelectedIndex = 0

    Me.cboBuildings.Items.Clear()
    Me.cboBuildings.Items.Add("Select One...")
    Me.cboBuildings.SelectedIndex = 0


    ' In the designer only the placeholders are set, because the runtime branch depends on
    ' HomeWindow2.Instance.
    If DesignerProperties.GetIsInDesignMode(Me) = True Then

  

    Else

      HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.GraphMode = GraphPanelMode.NodeSelector

      ' A WPF element can have only one parent, so this works only while the campus panel is not
      ' hosted anywhere else; Unloaded clears this grid to release it.
      Me.GridCampusContainer.Children.Add(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel)
      HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToOriginal()
      HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToFill()

      FillBuildingsDropDown()


    End If

  End Sub

  Private Sub CampusToBuildingEntrancePanel_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded


    ' Every building's floor panels are reset to Normal mode, not only the one on display.
    HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.GraphMode = GraphPanelMode.Normal
    HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToOriginal()
    HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.ZoomControl1.ZoomToFill()


    Dim buildingsStackPanel As StackPanel = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel


    For Each o As Object In buildingsStackPanel.Children
      If TypeOf (o) Is BuildingToolBoxItem Then
        Dim bi As BuildingToolBoxItem = CType(o, BuildingToolBoxItem)

        For Each r As Object In bi.FloorsStackPanel.Children
          If TypeOf (r) Is FloorToolBoxItem Then
            CType(r, FloorToolBoxItem).MyGraphPanel.GraphMode = GraphPanelMode.Normal
          End If
        Next
      End If
    Next


    ' Clearing both grids detaches the borrowed campus and floor panels from this control.
    Me.GridCampusContainer.Children.Clear()

    Me.GridFloorContainer.Children.Clear()

  End Sub

#End Region


#Region "Campus ZoomControl"

  Private Sub Campus_btnZoomIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Campus_btnZoomIn.Click

    ' Zoom acts only when the grid's first child is a GraphPanel, so the button does nothing when
    ' the grid is empty.
    If Me.GridCampusContainer.Children.Count > 0 AndAlso TypeOf Me.GridCampusContainer.Children(0) Is GraphPanel Then
      CType(Me.GridCampusContainer.Children(0), GraphPanel).ZoomIn()

    End If


  End Sub


  Private Sub Campus_btnZoomReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Campus_btnZoomReset.Click

    If Me.GridCampusContainer.Children.Count > 0 AndAlso TypeOf Me.GridCampusContainer.Children(0) Is GraphPanel Then
      Dim hgp As GraphPanel = CType(Me.GridCampusContainer.Children(0), GraphPanel)
      ' The reset button toggles the view: a panel in Fill mode goes to original size, and any
      ' other mode goes to fill.
      If hgp.ZoomControl1.Mode = ZoomControlModes.Fill Then
        hgp.ZoomControl1.ZoomToOriginal()
      Else

        hgp.ZoomControl1.ZoomToFill()
      End If
    End If

  End Sub

  Private Sub Campus_btnZoomOut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Campus_btnZoomOut.Click

    If Me.GridCampusContainer.Children.Count > 0 AndAlso TypeOf Me.GridCampusContainer.Children(0) Is GraphPanel Then
      CType(Me.GridCampusContainer.Children(0), GraphPanel).ZoomOut()
    End If


  End Sub

#End Region

#Region "Floor ZoomControl"

  Private Sub Floor_btnZoomIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Floor_btnZoomIn.Click
    ' The floor zoom buttons behave like the campus ones but act on the floor grid's panel.
    If Me.GridFloorContainer.Children.Count > 0 AndAlso TypeOf Me.GridFloorContainer.Children(0) Is GraphPanel Then
      CType(Me.GridFloorContainer.Children(0), GraphPanel).ZoomIn()

    End If
  End Sub

  Private Sub Floor_btnZoomReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Floor_btnZoomReset.Click


    If Me.GridFloorContainer.Children.Count > 0 AndAlso TypeOf Me.GridFloorContainer.Children(0) Is GraphPanel Then
      Dim hgp As GraphPanel = CType(Me.GridFloorContainer.Children(0), GraphPanel)
      If hgp.ZoomControl1.Mode = ZoomControlModes.Fill Then
        hgp.ZoomControl1.ZoomToOriginal()
      Else

        hgp.ZoomControl1.ZoomToFill()
      End If
    End If


  End Sub

  Private Sub Floor_btnZoomOut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Floor_btnZoomOut.Click
    If Me.GridFloorContainer.Children.Count > 0 AndAlso TypeOf Me.GridFloorContainer.Children(0) Is GraphPanel Then
      CType(Me.GridFloorContainer.Children(0), GraphPanel).ZoomOut()

    End If
  End Sub

#End Region

End Class
