' A WPF user control for editing a graph of nodes and arcs drawn over a floor map image, with a
' Graph instance and an AStar built on it behind the node and arc panels. The constructor creates
' Plotter, builds AE over it, subscribes to four shared global events and binds the cursor to the
' toolbox cursor helper. DisposalCleanUp undoes those subscriptions and releases the graph, so it
' must run before the control is dropped. Dependency properties carry the mode, selection, flag
' positions, selection and eraser rectangles and the map image, and mode or selection-tool changes
' remove selection highlighting by restoring the default brush bindings. UploadMapImage sends a
' local map image file to a web service.
Imports TalroTia.My.Resources
Imports System.ComponentModel
Imports System.Windows.Threading
Imports Xceed.Wpf.Toolkit
Imports WPFExtensions.Controls
Imports System.Runtime.Serialization.Formatters.Binary
Imports HoneyBear
Imports Petzold.Media2D
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.IO
Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''' VARS, EVENTS, PROPS'''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''

    'Undo Redo
    Private WithEvents UndoRedoManager As New UndoRedo
    Public Event EnableDisableUndoRedoFeature(ByVal CanUndo As Boolean, ByVal CanRedo As Boolean)
    ''' <summary>
    ''' Raised only through RaiseMapImageChangedEvent, from the MapImage and MapImagePath change
    ''' callbacks, and only while DoMonitorBuildingFloorChanges is true.
    ''' </summary>
    Public Event MapImageChanged()
    Public Event IsSavedChanged(ByVal IsSaved As Boolean)

    'for splitting arcs with nodes
    Private tempN1 As Node = Nothing
    Private tempN2 As Node = Nothing
    ''' <summary>
    ''' Declared WithEvents so Handles clauses can attach to the first temporary spot's events; the
    ''' second spot is a plain field.
    ''' </summary>
    Private WithEvents tempSpot1 As EllipseControl = Nothing
    Private tempSpot2 As EllipseControl = Nothing
    ''' <summary>
    ''' Created eagerly, and set to Nothing by DisposalCleanUp along with the other temporary and
    ''' drag references.
    ''' </summary>
    Private dashLine As New System.Windows.Shapes.Polyline
    Private doCreateNewTempN1 As Boolean = False
    Private doCreateNewTempN2 As Boolean = False

    'for dragging
    Private DoDragAll As Boolean = False
    Private dragPoint As New Point
    Private DraggingEllipseEx As EllipseControl = Nothing
    Private downEllipse As EllipseControl = Nothing 'stores the node that we mouse downed on, used in AddNodeMode and NodeSelection
    Private upellipse As EllipseControl = Nothing 'stores the node that we mouse downed on, used in NodeSelection

    Public Plotter As Graph
    ''' <summary>
    ''' AE is constructed over Plotter in the constructor, so pathfinding runs on the same Graph
    ''' instance the panel edits.
    ''' </summary>
    Public AE As AStar

    Public NDepart As Node
    Public NArrivee As Node


    Private doIgnoreMouseMove As Boolean = False
    Private doIgnoreMouseUp As Boolean = False

    Private _mouseDownPos As Point
    Private _OrigMouseDownPos As Point


    Private DragThreshold As Double = 5.0
    Private isDragging As Boolean = False
    ''' <summary>
    ''' Multi-selection lists; every place in this file that empties them first sets Selected to
    ''' False and rebinds the fill or colour brush to the display settings, so highlighting never
    ''' outlives the list entry.
    ''' </summary>
    Private selectedNodes As New List(Of EllipseControl)
    Private selectedArcs As New List(Of ArcControl)
    Private WithEvents SplitArcsBW As BackgroundWorker

    Public Event ZoomChanged(ByVal NewValue As Double)

    ''' <summary>
    ''' MapImageSet turns True on the first assignment through the MapImage setter, and any later
    ''' assignment sets MapImageUpdated. For example, the initial load leaves MapImageUpdated False,
    ''' and a second assignment turns it True. Values that reach the property through bindings or
    ''' SetValue bypass the CLR setter and change neither flag.
    ''' </summary>
    Private MapImageSet As Boolean = False
    Public MapImageUpdated As Boolean = False

    Dim _FloorNumber As Integer = -100
    ''' <summary>
    ''' A plain backing-field property, not a dependency property, so it raises no change
    ''' notification and cannot be a binding target.
    ''' </summary>
    Public Property FloorNumber As Integer
        Get
            Return _FloorNumber
        End Get
        Set(value As Integer)
            _FloorNumber = value
        End Set
    End Property

    Private WithEvents bw_uploadmapimage As BackgroundWorker

    'end place nodes with two way free arcs
    Private PathStartEllipse As EllipseControl = Nothing
    Private PathEndEllipse As EllipseControl = Nothing

    Public Property IsNewFloor As Boolean = True

    Private EllipseControlReported_ClickedEllipseControl As EllipseControl = Nothing
    Private ArcControlReported_ClickedArcControl As ArcControl = Nothing

    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''DEPENDENCY PROPERTIES'''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''

    Public Shared GraphModeProperty As DependencyProperty = DependencyProperty.Register("GraphMode", GetType(GraphPanelMode), GetType(GraphPanel), New PropertyMetadata(GraphPanelMode.Normal, New PropertyChangedCallback(AddressOf GraphMode_Changed)))
    ''' <summary>
    ''' No change callback is registered, so code that clears this value resets the node's Selected
    ''' flag and fill binding itself, as in ClearSelectedNode and GraphMode_Changed.
    ''' </summary>
    Public Shared SelectedNodeProperty As DependencyProperty = DependencyProperty.Register("SelectedNode", GetType(EllipseControl), GetType(GraphPanel), New PropertyMetadata(Nothing))
    Public Shared EndFlagPositionProperty As DependencyProperty = DependencyProperty.Register("EndFlagPosition", GetType(Point), GetType(GraphPanel), New PropertyMetadata(New Point))
    Public Shared StartFlagPositionProperty As DependencyProperty = DependencyProperty.Register("StartFlagPosition", GetType(Point), GetType(GraphPanel), New PropertyMetadata(New Point))
    ''' <summary>
    ''' Both rectangles default to a zero-sized rectangle at the origin, not Rect.Empty.
    ''' </summary>
    Public Shared SelectBoxProperty As DependencyProperty = DependencyProperty.Register("SelectBox", GetType(Rect), GetType(GraphPanel), New PropertyMetadata(New Rect))
    Public Shared EraserBoxProperty As DependencyProperty = DependencyProperty.Register("EraserBox", GetType(Rect), GetType(GraphPanel), New PropertyMetadata(New Rect))
    ''' <summary>
    ''' This PropertyMetadata overload takes only a callback, so the default value of the image and
    ''' path is Nothing.
    ''' </summary>
    Public Shared MapImageProperty As DependencyProperty = DependencyProperty.Register("MapImage", GetType(BitmapSource), GetType(GraphPanel), New PropertyMetadata(AddressOf MapImage_Changed))
    Public Shared MapImagePathProperty As DependencyProperty = DependencyProperty.Register("MapImagePath", GetType(String), GetType(GraphPanel), New PropertyMetadata(AddressOf MapImagePath_Changed))

    Public Sub New()
        InitializeComponent()
        ' Takes the shared counter's current value and then increments it, so panels get distinct
        ' ids in construction order.
        MyId = GlobalFunctions.TmpCount
        GlobalFunctions.TmpCount += 1
        MyBusyIndicator.IsBusy = True
        ' Bindings given a bare path, such as the BindableDisplaySettings brushes restored on
        ' deselection, resolve against the application object when children inherit this context.
        Me.DataContext = System.Windows.Application.Current
        Plotter = New Graph()
        AE = New AStar(Plotter)
        ' These handlers keep the panel referenced from the shared global objects until
        ' DisposalCleanUp removes the same four.
        AddHandler GlobalFunctions.GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        AddHandler GlobalFunctions.GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped
        AddHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        AddHandler GlobalFunctions.GlobalToolSettings.SelectionToolModeChanged, AddressOf GlobalToolSettings_SelectionToolModeChanged
        ' OneWay binding, so the panel's cursor follows the current tool without this class ever
        ' setting Cursor.
        Dim cursorBinding As New System.Windows.Data.Binding("ToolCursor")
        cursorBinding.Source = GlobalFunctions.ToolBoxCursorHelper
        cursorBinding.Mode = System.Windows.Data.BindingMode.OneWay
        Me.SetBinding(FrameworkElement.CursorProperty, cursorBinding)
    End Sub

    Public Property GraphMode As GraphPanelMode
        Get
            Return Me.GetValue(GraphModeProperty)
        End Get
        Set(ByVal newValue As GraphPanelMode)
            Me.SetValue(GraphModeProperty, newValue)
        End Set
    End Property
    ''' <summary>
    ''' Always clears the single and multi node selection first. In NodeSelector mode it hides the
    ''' arc, temp, path and flag layers and marks every node except building entrances Hidden,
    ''' leaving only entrances to pick. Normal mode restores all of these, and any other mode leaves
    ''' visibility as it is. The null checks cover the callback running before the named panels
    ''' exist, for example if GraphMode is set from markup during InitializeComponent.
    ''' </summary>
    Private Shared Sub GraphMode_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim GP As GraphPanel = o

        If Not IsNothing(GP.SelectedNode) Then
            GP.SelectedNode.Selected = False
            GP.SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            GP.SelectedNode = Nothing
        End If
        For Each n As EllipseControl In GP.selectedNodes
            n.Selected = False
            n.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
        Next
        GP.selectedNodes.Clear()

        If e.NewValue = GraphPanelMode.Normal Then
            If Not IsNothing(GP.ArcsPanel) Then GP.ArcsPanel.Visibility = Visibility.Visible
            If Not IsNothing(GP.TempPanel) Then GP.TempPanel.Visibility = Visibility.Visible
            If Not IsNothing(GP.PathPanel) Then GP.PathPanel.Visibility = Visibility.Visible
            If Not IsNothing(GP.FlagsPanel) Then GP.FlagsPanel.Visibility = Visibility.Visible
            If Not IsNothing(GP.NodesPanel) Then
                ' Every child of NodesPanel must be an EllipseControl, or the loop's cast throws.
                For Each n As EllipseControl In GP.NodesPanel.Children
                    n.Hidden = False
                Next
            End If
        ElseIf e.NewValue = GraphPanelMode.NodeSelector Then
            If Not IsNothing(GP.ArcsPanel) Then GP.ArcsPanel.Visibility = Visibility.Hidden
            If Not IsNothing(GP.TempPanel) Then GP.TempPanel.Visibility = Visibility.Hidden
            If Not IsNothing(GP.PathPanel) Then GP.PathPanel.Visibility = Visibility.Hidden
            If Not IsNothing(GP.FlagsPanel) Then GP.FlagsPanel.Visibility = Visibility.Hidden
            If Not IsNothing(GP.NodesPanel) Then
                For Each n As EllipseControl In GP.NodesPanel.Children
                    If n.IsBuildingEntrance Then Continue For
                    n.Hidden = True
                Next
            End If
        End If
    End Sub

    Public Property SelectedNode As EllipseControl
        Get
            Return Me.GetValue(SelectedNodeProperty)
        End Get
        Set(ByVal newValue As EllipseControl)
            Me.SetValue(SelectedNodeProperty, newValue)
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when no node is selected; otherwise SetBinding replaces any highlight fill with
    ''' the bound default brush.
    ''' </summary>
    Public Sub ClearSelectedNode()
        If Not IsNothing(SelectedNode) Then
            SelectedNode.Selected = False
            SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            SelectedNode = Nothing
        End If
    End Sub

    Public Property EndFlagPosition As Point
        Get
            Return Me.GetValue(EndFlagPositionProperty)
        End Get
        Set(ByVal newValue As Point)
            Me.SetValue(EndFlagPositionProperty, newValue)
        End Set
    End Property

    Public Property StartFlagPosition As Point
        Get
            Return Me.GetValue(StartFlagPositionProperty)
        End Get
        Set(ByVal newValue As Point)
            Me.SetValue(StartFlagPositionProperty, newValue)
        End Set
    End Property

    Public Property SelectBox As Rect
        Get
            Return Me.GetValue(SelectBoxProperty)
        End Get
        Set(ByVal newValue As Rect)
            Me.SetValue(SelectBoxProperty, newValue)
        End Set
    End Property

    Public Property EraserBox As Rect
        Get
            Return Me.GetValue(EraserBoxProperty)
        End Get
        Set(ByVal newValue As Rect)
            Me.SetValue(EraserBoxProperty, newValue)
        End Set
    End Property

    ''' <summary>
    ''' Needed because the Shared change callbacks cannot use RaiseEvent for an instance event
    ''' directly.
    ''' </summary>
    Private Sub RaiseMapImageChangedEvent()
        RaiseEvent MapImageChanged()
    End Sub

    Public Property MapImage As BitmapSource
        Get
            Return Me.GetValue(MapImageProperty)
        End Get
        Set(ByVal newValue As BitmapSource)

            Dim DoZoomToFill As Boolean = False


            ' Compared before SetValue because afterwards MapImage already returns the new value.
            ' DependencyObject.Equals is reference equality, so the first image (old value
            ' Nothing) does not zoom, replacing image A with image B zooms to fill, and
            ' reassigning the same object does not.
            If Not IsNothing(newValue) AndAlso _
                Not IsNothing(MapImage) AndAlso _
                Not MapImage.Equals(newValue) Then
                DoZoomToFill = True
            End If

            Me.SetValue(MapImageProperty, newValue)

            If MapImageSet Then MapImageUpdated = True
            MapImageSet = True

            If DoZoomToFill Then
                ZoomControl1.ZoomToFill()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Runs for every change of the value, including changes made through bindings, but reports it
    ''' only while DoMonitorBuildingFloorChanges is true.
    ''' </summary>
    Private Shared Sub MapImage_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If DoMonitorBuildingFloorChanges Then
            Dim GP As GraphPanel = o
            GP.RaiseMapImageChangedEvent()
        End If

    End Sub

    Public Property MapImagePath As String
        Get
            Return Me.GetValue(MapImagePathProperty)
        End Get
        Set(ByVal newValue As String)
            Me.SetValue(MapImagePathProperty, newValue)

        End Set
    End Property
    Private Shared Sub MapImagePath_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If DoMonitorBuildingFloorChanges Then
            Dim GP As GraphPanel = o
            GP.RaiseMapImageChangedEvent()
        End If
    End Sub

    ''' <summary>
    ''' Returns True without uploading when the path is empty, starts with "http:" in any letter
    ''' case, or names no existing file, so callers treat there being nothing to upload as success.
    ''' Otherwise it returns the service's SaveMapImage result, or False after showing the exception
    ''' message.
    ''' </summary>
    Public Function UploadMapImage() As Boolean
        Dim rtn As Boolean = False

        If Not String.IsNullOrEmpty(MapImagePath) AndAlso _
          Not MapImagePath.ToLower.StartsWith("http:") AndAlso _
          File.Exists(MapImagePath) Then
            Dim ImageByteArr() As Byte
            Dim filename As String
            Dim fullfilepath As String = MapImagePath
            filename = Path.GetFileName(fullfilepath)
            ' The file is read before the Try, so a read failure reaches the caller instead of the
            ' message box.
            ImageByteArr = Imaging.ImageToByteArray(fullfilepath)
            Dim srvcli As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
            Try
                ' For example, "floor#2+a.png" is sent as "floor_2_a.png".
                filename = filename.Replace("+", "_").Replace("#", "_")
                rtn = srvcli.SaveMapImage(UserID, _
                                                         GlobalFunctions.PID, ImageByteArr, _
                                                         filename)
            Catch ex As Exception
                rtn = False
                Xceed.Wpf.Toolkit.MessageBox.Show(ex.Message)
            Finally
                ' Close can throw on a faulted channel; Abort then tears the client down without
                ' throwing, so the Finally block itself never raises.
                Try
                    srvcli.Close()
                Catch
                    srvcli.Abort()
                End Try
            End Try
        Else
            rtn = True
        End If
        Return rtn

    End Function

    ''' <summary>
    ''' Order matters: handlers are removed first so global events stop reaching a half-released
    ''' panel, then the references are dropped, the graph is disposed and both panels are emptied.
    ''' It should be called at most once, because a second call reaches Plotter.Dispose with Plotter
    ''' already Nothing.
    ''' </summary>
    Public Sub DisposalCleanUp()
        RemoveHandler GlobalFunctions.GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        RemoveHandler GlobalFunctions.GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped
        RemoveHandler GlobalFunctions.GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        RemoveHandler GlobalFunctions.GlobalToolSettings.SelectionToolModeChanged, AddressOf GlobalToolSettings_SelectionToolModeChanged
        tempN1 = Nothing
        tempN2 = Nothing
        tempSpot1 = Nothing
        tempSpot2 = Nothing
        dashLine = Nothing
        DraggingEllipseEx = Nothing
        downEllipse = Nothing
        upellipse = Nothing
        Plotter.Dispose()
        Plotter = Nothing
        NodesPanel.Children.Clear()
        ArcsPanel.Children.Clear()
    End Sub


    Private SplitEllipseExList As New List(Of EllipseControl)
    Private PrevZoom As Double = Double.NaN, prevVertScrollGridHeight As Double = 0.0

    Private ScrollViewer1_ScrollChanged_Ignore As Boolean = False, prevVertScrollPerc As Double = -1
    Private prevHorScrollGridWidth As Double = 0, ScrollViewer2_ScrollChanged_Ignore As Boolean = False, prevHorScrollPerc As Double = -1
    Dim sw1 As Stopwatch = Nothing
    Private isSplittingArcs As Boolean = False
    Private IsMouseClipped As Boolean = False
    Private PrevClipCursorRect As RectStruct

    Public HasZoomAnimated As Boolean = False
    Private ZoomDir As String = ""
    Public Property ParentFloor As FloorToolBoxItem = Nothing
    Public Property ParentCampus As CampusMapToolBoxItem = Nothing
    Private MyId As Integer = 0
    Private prevClosestEC As EllipseControl = Nothing
    Private HasLoaded As Boolean = False
    Private DidMouseDownOccur As Boolean = False
    Private MouseDownArcControl As ArcControl = Nothing
    Private MouseUpChangedButton As System.Windows.Input.MouseButton


    ''' <summary>
    ''' Keeps both selections when the new mode is NodesAndArcs. Leaving ArsOnly clears the arcs,
    ''' and leaving NodesOnly clears the nodes. Leaving NodesAndArcs clears only the kind the new
    ''' mode excludes: for example, NodesAndArcs to ArsOnly empties selectedNodes and keeps
    ''' selectedArcs.
    ''' </summary>
    Private Sub GlobalToolSettings_SelectionToolModeChanged(OldValue As SelectionToolMode, NewValue As SelectionToolMode)
        If Not NewValue = SelectionToolMode.NodesAndArcs Then

            If OldValue = SelectionToolMode.ArsOnly Then
                For Each ac As ArcControl In selectedArcs
                    ac.Selected = False
                    ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                Next
                selectedArcs.Clear()
            ElseIf OldValue = SelectionToolMode.NodesOnly Then
                For Each ec As EllipseControl In selectedNodes
                    ec.Selected = False
                    ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                Next
                selectedNodes.Clear()
            ElseIf OldValue = SelectionToolMode.NodesAndArcs Then
                If NewValue = SelectionToolMode.ArsOnly Then
                    'clear all nodes
                    For Each ec As EllipseControl In selectedNodes
                        ec.Selected = False
                        ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                    Next
                    selectedNodes.Clear()
                ElseIf NewValue = SelectionToolMode.NodesOnly Then
                    'clear all paths
                    For Each ac As ArcControl In selectedArcs
                        ac.Selected = False
                        ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                    Next
                    selectedArcs.Clear()
                End If
            End If
        End If
    End Sub

End Class
