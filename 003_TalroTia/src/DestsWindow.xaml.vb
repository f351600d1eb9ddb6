''' <summary>
''' Shows the destinations list in its own window and links it to the main window. While it is open,
''' the main window's toolbox-covering rectangle is visible. An edit request opens a node info popup
''' bound to the chosen node, and a selection zooms the main view to that node. Closing reverses
''' these steps and releases the shared Instance.
''' </summary>
Public Class DestsWindow

    Public Shared Instance As DestsWindow
    Public Sub New()
        InitializeComponent()
        Me.Instance = Me
        HomeWindow2.Instance.rectDisableToolBox.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub DestinationsListControl1_btnEdit_Clicked(ec As EllipseControl) Handles DestinationsListControl1.btnEdit_Clicked
        NodeInfoPopUpControl1.DataContext = ec
        NodeInfoPopUpControl1.Show()
    End Sub

    Private Sub DestinationsListControl1_BtnShow_Clicked(ec As EllipseControl) Handles DestinationsListControl1.BtnShow_Clicked

    End Sub

    Private Sub DestinationsListControl1_SelectionChanged(ec As EllipseControl) Handles DestinationsListControl1.SelectionChanged
        HomeWindow2.Instance.ZoomToNode(ec)
    End Sub


    Private Sub DestsWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        DestinationsListControl1.ClearToggleEllipseControlPairs()
        NodeInfoPopUpControl1.Close()
        Me.Instance = Nothing
        HomeWindow2.Instance.rectDisableToolBox.Visibility = Windows.Visibility.Collapsed
        HomeWindow2.Instance.mnuPoiManager.IsEnabled = True
        If Not IsNothing(DestinationsListControl1.DataGrid1.SelectedItem) Then
            Dim SelectedEc As EllipseControl = DestinationsListControl1.DataGrid1.SelectedItem
            SelectedEc.Selected = False
            ' Restores the fill binding to the display-settings brush so the deselected node's
            ' colour follows those settings again; the node's panel then zooms back out to fill.
            SelectedEc.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            SelectedEc.ParentGraphPanel.ZoomControl1.ZoomToFill()
        End If
    End Sub
End Class
