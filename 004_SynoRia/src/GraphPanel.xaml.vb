' A WPF user control holds the graph editor's model: a Graph in Plotter, an AStar instance, start
' and end nodes, and dependency properties for the current mode, the selected node, the select and
' eraser rectangles, and the map image and its path. Changing GraphMode first clears every
' selection, then shows or hides the arc, temp, path and flag panels and the non-entrance nodes.
' Setting MapImage to a different image zooms the view to fill it. Changes to the image or its
' path raise MapImageChanged, but only while GlobalFunctions.DoMonitorBuildingFloorChanges is
' True. UploadMapImage sends a local image file's bytes to the SynoRia web service, and
' DisposalCleanUp releases the control's references when it is discarded.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports SynoRia.ObjectSerializer
Imports SynoRia.Imaging
Imports Odyssey

Partial Public Class GraphPanel : Inherits UserControl : Implements IComponentConnector

#Region "Undo/Redo"


    ''' <summary>
    ''' Declared WithEvents, so methods of this class can handle the manager's events with Handles
    ''' clauses instead of AddHandler.
    ''' </summary>
    Public WithEvents UndoRedoManager As New UndoRedo

    Public Event EnableDisableUndoRedoFeature As EnableDisableUndoRedoFeatureEventHandler

#End Region

#Region "Commands"

    'this part is for tracking when the graph has changed, saved.
#Region "MapImage has changed"
    ''' <summary>
    ''' Raised only through RaiseMapImageChangedEvent, which both the MapImage and MapImagePath
    ''' change callbacks call when GlobalFunctions.DoMonitorBuildingFloorChanges is True.
    ''' </summary>
    Public Event MapImageChanged As MapImageChangedEventHandler

#Region "IsSaved has changed"
    Public Event IsSavedChanged As IsSavedChangedEventHandler

#End Region

#End Region

#Region "AddArcCommand"
    ''' <summary>
    ''' DisposalCleanUp sets these working fields, and the drag and draw fields below, to Nothing so
    ''' the control drops its references to nodes and ellipses.
    ''' </summary>
    Dim tempN1 As Node
    Dim tempN2 As Node
    Private WithEvents tempSpot1 As EllipseControl
    Dim tempSpot2 As EllipseControl

#End Region
#Region "DragCommand"
    Dim dragPoint As Point
    Dim DraggingEllipseEx As EllipseControl
#End Region
#Region "DrawArcCommand"
    Dim downEllipse As EllipseControl
    Dim upellipse As EllipseControl

#End Region

#End Region

#Region "A*"
    ''' <summary>
    ''' DisposalCleanUp calls Plotter.Dispose() without a null check, so Plotter must be assigned
    ''' before cleanup runs; afterwards it is Nothing.
    ''' </summary>
    Public Plotter As Graph
    Public AE As AStar
    Public NDepart As Node
    Public NArrivee As Node
#End Region

#Region "Fields for Mouse movement, Clicks, Selection, Selectbox"
    Private _mouseDownPos As Point
    Private _OrigMouseDownPos As Point

#End Region

#Region "Fields for Zooming/Scrolling"
    Private WithEvents SplitArcsBW As BackgroundWorker
    Private ThreadLooper As New DispatcherTimer
    Public Event ZoomChanged As ZoomChangedEventHandler
    Property FloorNumber As Integer

    Private WithEvents bw_uploadmapimage As BackgroundWorker
    Dim PathStartEllipse As EllipseControl
    Dim PathEndEllipse As EllipseControl
    Public Property IsNewFloor As Boolean
    Dim EllipseControlReported_ClickedEllipseControl As EllipseControl
    Dim ArcControlReported_ClickedArcControl As ArcControl
    Public HasZoomAnimated As Boolean
    Dim ZoomDir As String
#End Region
    Public Property ParentFloor As FloorToolBoxItem
    Public Property ParentCampus As CampusMapToolBoxItem
    Dim MyId As Integer
    Dim prevClosestEC As EllipseControl
    Dim HasLoaded As Boolean
    Dim DidMouseDownOccur As Boolean
    Dim MouseDownArcControl As ArcControl
    Dim MouseUpChangedButton As MouseButton
    Dim SplitEllipseExList As List(Of EllipseControl)
    Dim PrevZoom As Double
    Dim prevVertScrollGridHeight As Double
    Dim ScrollViewer1_ScrollChanged_Ignore As Boolean
    Dim prevVertScrollPerc As Double
    Dim prevHorScrollGridWidth As Double
    Dim ScrollViewer2_ScrollChanged_Ignore As Boolean
    Dim prevHorScrollPerc As Double
    Dim sw1 As Stopwatch
    Dim isSplittingArcs As Boolean
    Dim IsMouseClipped As Boolean
    Dim PrevClipCursorRect As RectStruct


    ''' <summary>
    ''' Detaches the four handlers attached to shared objects. An event source keeps a delegate to
    ''' this instance, so without these removals the control stays reachable from those globals.
    ''' Call it once only: a second call reaches Plotter.Dispose() while Plotter is Nothing and
    ''' throws a NullReferenceException.
    ''' </summary>
    Public Sub DisposalCleanUp()
        RemoveHandler GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        RemoveHandler GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped
        RemoveHandler GlobalDisplaySettings.PropertyChanged, AddressOf GlobalDisplaySettings_PropertyChanged
        RemoveHandler GlobalToolSettings.SelectionToolModeChanged, AddressOf GlobalToolSettings_SelectionToolModeChanged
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
        ' Clearing both panels removes every node and arc visual the control was showing.
        NodesPanel.Children.Clear()
        ArcsPanel.Children.Clear()
    End Sub

#Region "GraphMode"
    ''' <summary>
    ''' Defaults to Normal. WPF calls GraphMode_Changed only when the effective value actually
    ''' changes, so setting the same mode again neither clears the selection nor touches visibility.
    ''' </summary>
    Public Shared GraphModeProperty As DependencyProperty = DependencyProperty.Register(
        "GraphMode", GetType(GraphPanelMode), GetType(GraphPanel), New PropertyMetadata(GraphPanelMode.Normal, AddressOf GraphMode_Changed)
    )

    Public Property EndFlagPosition As Point
        Get
            Return GetValue(EndFlagPositionProperty)
        End Get
        Set(value As Point)
            SetValue(EndFlagPositionProperty, value)
        End Set
    End Property
    Public Shared EndFlagPositionProperty As DependencyProperty = DependencyProperty.Register(
       "EndFlagPosition", GetType(Point), GetType(GraphPanel), New PropertyMetadata(New Point()))

    Public Property StartFlagPosition As Point
        Get
            Return GetValue(StartFlagPositionProperty)
        End Get
        Set(value As Point)
            SetValue(StartFlagPositionProperty, value)
        End Set
    End Property
    Public Shared StartFlagPositionProperty As DependencyProperty = DependencyProperty.Register(
       "StartFlagPosition", GetType(Point), GetType(GraphPanel), New PropertyMetadata(New Point()))
    ''' <summary>
    ''' The selection is cleared before visibility changes, so no node stays marked Selected or
    ''' keeps a local fill after it is hidden.
    ''' </summary>
    Private Shared Sub GraphMode_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim GraphPanel = CType(o, GraphPanel)
        If Not IsNothing(GraphPanel.SelectedNode) Then
            GraphPanel.SelectedNode.Selected = False
            ' SetBinding puts the fill back on the display-settings brush path and overrides any
            ' local fill value set on the ellipse.
            GraphPanel.SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            GraphPanel.SelectedNode = Nothing
        End If

        For Each ec In GraphPanel.selectedNodes
            ec.Selected = False
            ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
        Next
        GraphPanel.selectedNodes.Clear()

        ' Only Normal and NodeSelector are handled, and any other mode leaves visibility as it
        ' was. For example, going from Normal to NodeSelector hides the four panels and every node
        ' except building entrances. Going back makes all four panels and all nodes visible again.
        If e.NewValue = GraphPanelMode.Normal Then
            ' Named XAML panels are Nothing until the markup is connected, so these checks let the
            ' mode be set before that without failing.
            If Not IsNothing(GraphPanel.ArcsPanel) Then GraphPanel.ArcsPanel.Visibility = Windows.Visibility.Visible
            If Not IsNothing(GraphPanel.TempPanel) Then GraphPanel.TempPanel.Visibility = Windows.Visibility.Visible
            If Not IsNothing(GraphPanel.PathPanel) Then GraphPanel.PathPanel.Visibility = Windows.Visibility.Visible
            If Not IsNothing(GraphPanel.FlagsPanel) Then GraphPanel.FlagsPanel.Visibility = Windows.Visibility.Visible
            If Not IsNothing(GraphPanel.NodesPanel) Then
                For Each ec As EllipseControl In GraphPanel.NodesPanel.Children
                    ec.Hidden = False
                Next
            End If
        ElseIf e.NewValue = GraphPanelMode.NodeSelector Then
            If Not IsNothing(GraphPanel.ArcsPanel) Then GraphPanel.ArcsPanel.Visibility = Windows.Visibility.Hidden
            If Not IsNothing(GraphPanel.TempPanel) Then GraphPanel.TempPanel.Visibility = Windows.Visibility.Hidden
            If Not IsNothing(GraphPanel.PathPanel) Then GraphPanel.PathPanel.Visibility = Windows.Visibility.Hidden
            If Not IsNothing(GraphPanel.FlagsPanel) Then GraphPanel.FlagsPanel.Visibility = Windows.Visibility.Hidden
            If Not IsNothing(GraphPanel.NodesPanel) Then
                For Each ec As EllipseControl In GraphPanel.NodesPanel.Children
                    ' In NodeSelector mode, nodes with IsBuildingEntrance set are the only ones
                    ' left visible.
                    If Not ec.IsBuildingEntrance Then ec.Hidden = True
                Next
            End If
        End If
    End Sub
    Public Property GraphMode() As GraphPanelMode
        Get
            Return GetValue(GraphModeProperty)
        End Get
        Set(ByVal value As GraphPanelMode)
            SetValue(GraphModeProperty, value)
        End Set
    End Property

    Public Property SelectedNode As EllipseControl
        Get
            Return GetValue(SelectedNodeProperty)
        End Get
        Set(value As EllipseControl)
            SetValue(SelectedNodeProperty, value)
        End Set
    End Property

    Public Shared SelectedNodeProperty As DependencyProperty = DependencyProperty.Register(
       "SelectedNode", GetType(EllipseControl), GetType(GraphPanel), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Does the same as the first step of GraphMode_Changed but leaves the multi-selection list in
    ''' selectedNodes as it is.
    ''' </summary>
    Public Sub ClearSelectedNode()
        If Not IsNothing(SelectedNode) Then
            SelectedNode.Selected = False
            SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            SelectedNode = Nothing
        End If
    End Sub
#End Region
#Region "SelectBox"
    Public Property SelectBox As Rect
        Get
            Return GetValue(SelectBoxProperty)
        End Get
        Set(value As Rect)
            SetValue(SelectBoxProperty, value)
        End Set
    End Property
    Public Shared SelectBoxProperty As DependencyProperty = DependencyProperty.Register(
       "SelectBox", GetType(Rect), GetType(GraphPanel), New PropertyMetadata(New Rect()))
#End Region
#Region "EraserBox"
    Public Property EraserBox As Rect
        Get
            Return GetValue(EraserBoxProperty)
        End Get
        Set(value As Rect)
            SetValue(EraserBoxProperty, value)
        End Set
    End Property
    Public Shared EraserBoxProperty As DependencyProperty = DependencyProperty.Register(
       "EraserBox", GetType(Rect), GetType(GraphPanel), New PropertyMetadata(New Rect()))
#End Region
#Region "MapImage"
    Private Sub RaiseMapImageChangedEvent()
        RaiseEvent MapImageChanged()
    End Sub

#Region "MapImage"
    ''' <summary>
    ''' The setter has side effects, while a binding or SetValue on MapImageProperty bypasses them
    ''' and reaches only MapImage_Changed.
    ''' </summary>
    Public Property MapImage() As BitmapSource
        Get
            Return GetValue(MapImageProperty)
        End Get
        Set(ByVal value As BitmapSource)
            Dim doZoomToFill As Boolean = False
            ' Zoom-to-fill happens only when an existing image is replaced by a different non-null
            ' one. For example, the first assignment (old value Nothing) or clearing to Nothing
            ' does not zoom, while swapping image A for image B does.
            If Not IsNothing(value) AndAlso Not IsNothing(Me.MapImage) AndAlso Not MapImage.Equals(value) Then
                doZoomToFill = True
            End If
            SetValue(MapImageProperty, value)
            ' The first assignment only sets MapImageSet. Every later assignment also sets
            ' MapImageUpdated, even when the same image is assigned again.
            If MapImageSet Then MapImageUpdated = True
            MapImageSet = True
            If doZoomToFill Then
                ZoomControl1.ZoomToFill()
            End If
        End Set
    End Property

    Public Shared MapImageProperty As DependencyProperty = DependencyProperty.Register(
       "MapImage", GetType(BitmapSource), GetType(GraphPanel), New PropertyMetadata(AddressOf MapImage_Changed)
    )
    ''' <summary>
    ''' Fires only on an effective value change, so the event is raised at most once per actual
    ''' change of the image.
    ''' </summary>
    Private Shared Sub MapImage_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If GlobalFunctions.DoMonitorBuildingFloorChanges Then
            Dim GraphPanel = CType(o, GraphPanel)
            GraphPanel.RaiseMapImageChangedEvent()
        End If
    End Sub

#End Region

    Public Property MapImagePath As String
        Get
            Return GetValue(MapImagePathProperty)
        End Get
        Set(value As String)
            SetValue(MapImagePathProperty, value)
        End Set
    End Property
    Public Shared MapImagePathProperty As DependencyProperty = DependencyProperty.Register(
       "MapImagePath", GetType(String), GetType(GraphPanel), New PropertyMetadata(AddressOf MapImagePath_Changed))
    Private Shared Sub MapImagePath_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If GlobalFunctions.DoMonitorBuildingFloorChanges Then
            Dim GraphPanel = CType(o, GraphPanel)
            GraphPanel.RaiseMapImageChangedEvent()
        End If
    End Sub
    ''' <summary>
    ''' Returns True without contacting the service when MapImagePath is Nothing, starts with
    ''' "http:" in any letter case, or names a file that does not exist. Callers can therefore treat
    ''' True as "nothing left to upload", not only as a successful upload.
    ''' </summary>
    Public Function UploadMapImage() As Boolean
        Dim retBool As Boolean = False
        If Not IsNothing(MapImagePath) AndAlso Not MapImagePath.ToLower().StartsWith("http:") AndAlso File.Exists(MapImagePath) Then

            Dim FilePath As String = MapImagePath
            Dim FileName As String = Path.GetFileName(FilePath)
            Dim myFile() As Byte = ImageToByteArray(FilePath)
            Dim RENTETORClient As New SynoRia.RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
            Dim mySendTimeout As TimeSpan = RENTETORClient.InnerChannel.OperationTimeout
            ' Gives each call on this client up to five minutes, since the whole image is sent as
            ' one byte array.
            RENTETORClient.InnerChannel.OperationTimeout = New TimeSpan(0, 5, 0)
            Try
                ' Replaces '+' and '#' in the name sent to the service with '_'. For example,
                ' "floor+2#a.png" becomes "floor_2_a.png", while the local file path is left
                ' unchanged.
                FileName = FileName.Replace("+", "_").Replace("#", "_")
                retBool = RENTETORClient.SaveMapImage(Global.SynoRia.GlobalFunctions.UserID, Global.SynoRia.GlobalFunctions.PID, myFile, FileName)
            Catch ex As Exception
                ' A failed call shows the exception message to the user and reports False instead
                ' of propagating the exception.
                retBool = False
                Xceed.Wpf.Toolkit.MessageBox.Show(ex.Message)
            Finally
                ' A faulted WCF client cannot be closed cleanly and must be aborted. Close can
                ' also throw on a healthy channel, so that case falls back to Abort too, and the
                ' client is always released.
                If RENTETORClient.State = System.ServiceModel.CommunicationState.Faulted Then
                    RENTETORClient.Abort()
                Else
                    Try
                        RENTETORClient.Close()
                    Catch
                        RENTETORClient.Abort()
                    End Try
                End If
            End Try

        Else
            retBool = True
        End If
        Return retBool
    End Function

#End Region
End Class
