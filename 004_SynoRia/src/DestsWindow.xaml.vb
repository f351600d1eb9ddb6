''' <summary>
''' Lists destination nodes and links the list's events to the main window. Edit shows a pop-up
''' bound to the chosen node, and selecting a node zooms the main view to it. Constructing the
''' window stores it in the shared Instance and shows a rectangle over the main window's toolbox.
''' Closing undoes this: it clears the list's pairs, empties Instance, hides the rectangle,
''' re-enables the POI manager menu, and resets any selected node's state and fill before zooming
''' its panel to fill.
''' </summary>
Public Class DestsWindow

    ''' <summary>
    ''' Set by the constructor and set back to Nothing on Closing, so it refers to the most recently
    ''' built window while that window is open.
    ''' </summary>
    Public Shared Instance As DestsWindow

    Private Sub DestinationsListControl1_btnEdit_Clicked(ec As EllipseControl) Handles DestinationsListControl1.btnEdit_Clicked
        Dim sGroup = ec.Groups
        Dim Dept = ec.Departments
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
        Instance = Nothing
        HomeWindow2.Instance.rectDisableToolBox.Visibility = Visibility.Hidden
        HomeWindow2.Instance.mnuPoiManager.IsEnabled = True
        ' SelectedItem is Nothing when no row is selected, so the reset below is skipped.
        If Not IsNothing(DestinationsListControl1.DataGrid1.SelectedItem) Then
            Dim SelectedEC = DirectCast(DestinationsListControl1.DataGrid1.SelectedItem, EllipseControl)
            SelectedEC.Selected = False
            ' Binds Fill back to the display-settings brush so the node's colour follows those
            ' settings again.
            SelectedEC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            SelectedEC.ParentGraphPanel.ZoomControl1.ZoomToFill()
        End If
    End Sub

    ''' <summary>
    '''    Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Instance = Me

        HomeWindow2.Instance.rectDisableToolBox.Visibility = Visibility.Visible

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub DestsWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded


    End Sub
End Class
