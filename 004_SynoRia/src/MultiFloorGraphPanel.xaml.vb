' Shows the graph of several floors of the current building on one zoomable canvas, lets the user
' pick nodes and group them into elevator groups, and tests routes between two chosen nodes. Node
' and arc controls in NodesPanel and ArcsPanel mirror Node and Arc objects in the shared Graph
' (Plotter), which AStar (AE) searches, and each arc control keeps its graph arcs so edits reach
' both. Group events find a group's lift arc controls by matching the TrueIDs of their end nodes,
' then restart the route search through a 100 ms timer, so a burst of changes leads to one search.
' FindPath collects alternative routes by blocking each lift a found route used and searching
' again, then draws the cheapest. The two scroll viewers and the zoom control stay in step through
' the translate values and the ZoomDir flag.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports WPFExtensions.Controls

Public Class MultiFloorGraphPanel
    ''' <summary>
    ''' Graph holding every node and arc drawn here. It is created once in the constructor, given to
    ''' each node control and to AE, so editing and searching work on the same object.
    ''' </summary>
    Public Plotter As Graph
    ''' <summary>
    ''' A* search built on Plotter. After each search FindPath reads its ResultInformation, taking
    ''' element 2 as the path cost, and its PathByArcs to find the lifts the path used.
    ''' </summary>
    Public AE As AStar

    ''' <summary>
    ''' Start and end of the route test, set by left and right clicks on nodes while the test-path
    ''' button is checked. FindPath returns at once until both are set.
    ''' </summary>
    Public NDepart As Node
    Public NArrivee As Node

    ''' <summary>
    ''' Nodes picked for group creation. Node_MouseDown keeps at most one per floor by dropping an
    ''' earlier pick on the same floor, and CreateGroupRequested consumes the list.
    ''' </summary>
    Private selectedNodes As New List(Of EllipseControl)
    ''' <summary>
    ''' Nodes lit while the pointer is over a group or elevator in the toolbox tree. The list is
    ''' kept apart from selectedNodes so that ending the hover does not undo a selection.
    ''' </summary>
    Private highlightedNodes As New List(Of EllipseControl)


#Region "Zoom Event"
    ' declaring event
    Public Event ZoomChanged(NewValue As Double)
#End Region
    ''' <summary>
    ''' Flags for the MapImage setter: the first assignment only sets MapImageSet, each later one
    ''' also sets MapImageUpdated, so MapImageUpdated tells whether the image was replaced after its
    ''' first load.
    ''' </summary>
    Private MapImageSet As Boolean = False
    Public MapImageUpdated As Boolean = False
#Region "Dependency Properties"
    ''' <summary>
    ''' Selection rectangle stored as a dependency property; it defaults to an empty Rect.
    ''' </summary>
    Public Shared SelectBoxProperty As DependencyProperty = DependencyProperty.Register("SelectBox", GetType(Rect), GetType(MultiFloorGraphPanel), New PropertyMetadata(New Rect()))
    Public Shared MapImageProperty As DependencyProperty = DependencyProperty.Register("MapImage", GetType(BitmapImage), GetType(MultiFloorGraphPanel))

    Public Shared MapImagesProperty As DependencyProperty = DependencyProperty.Register("MapImages", GetType(BitmapSource()), GetType(MultiFloorGraphPanel))
    Public Shared MapImagePathProperty As DependencyProperty = DependencyProperty.Register("MapImagePath", GetType(String), GetType(MultiFloorGraphPanel))
#End Region
#Region "Properties"
    Public Property SelectBox As Rect
        Set(value As Rect)
            SetValue(SelectBoxProperty, value)
        End Set
        Get
            Return GetValue(SelectBoxProperty)
        End Get
    End Property

    ''' <summary>
    ''' Bounds and offset of each floor on the shared canvas. A click inside a floor's bounds clears
    ''' that floor's selected node, and each new elevator copies the offset of its owner floor.
    ''' </summary>
    Public FloorOffsets As New List(Of FloorOffset)

    Public Property MapImage As BitmapImage
        Set(value As BitmapImage)
            SetValue(MapImageProperty, value)
            If MapImageSet Then MapImageUpdated = True
            MapImageSet = True
        End Set
        Get
            Return GetValue(MapImageProperty)
        End Get
    End Property
    ''' <summary>
    ''' Besides storing the array, rebuilds the strip of floor images: one left-aligned Image per
    ''' bitmap, in array order, inside ImageMapVisualBrushContent. An empty array leaves the strip
    ''' empty.
    ''' </summary>
    Public Property MapImages As BitmapSource()
        Set(value As BitmapSource())
            SetValue(MapImagesProperty, value)

            ' Clearing first keeps images of an earlier array from staying beside the new ones.
            ImageMapVisualBrushContent.Children.Clear()

            If value.Length > 0 Then
                Dim myImg As Image
                For i As Integer = 0 To value.Length - 1
                    myImg = New Image With {.Source = value(i), .HorizontalAlignment = Windows.HorizontalAlignment.Left}
                    ImageMapVisualBrushContent.Children.Add(myImg)
                Next

            End If

        End Set
        Get
            Return GetValue(MapImagesProperty)
        End Get
    End Property
    Public Property MapImagePath As String
        Set(value As String)
            SetValue(MapImagePathProperty, value)
        End Set
        Get
            Return DirectCast(GetValue(MapImagePathProperty), String)
        End Get
    End Property

    ''' <summary>
    ''' Empty except while a zoom is in progress. ZoomIn, ZoomOut and Ctrl+wheel set it to In or
    ''' Out, and both ScrollChanged handlers ignore scroll moves while it is non-empty, so a zoom
    ''' does not feed back into the translate values.
    ''' </summary>
    Dim ZoomDir As String = ""
#End Region

    ''' <summary>
    ''' Debounce timer for FindPath. Each group handler stops it on entry and DelayedFindPath starts
    ''' it again, so only the last change in a 100 ms burst runs a search.
    ''' </summary>
    Private WithEvents tmrFindPath As New System.Windows.Threading.DispatcherTimer
    Private _Elevator_ToolBox_ByRef As Elevator_ToolBox
    Private prevClosestEC As EllipseControl = Nothing
    ''' <summary>
    ''' The setter wires the panel to the toolbox's events. The toolbox must be assigned before any
    ''' node is clicked or the panel is hidden, because Node_MouseDown, PreviewMouseDown and the
    ''' hide branch of IsVisibleChanged read _Elevator_ToolBox_ByRef directly.
    ''' </summary>
    Public Property Elevator_ToolBox_ByRef As Elevator_ToolBox
        Get
            Return _Elevator_ToolBox_ByRef
        End Get
        Set(value As Elevator_ToolBox)
            _Elevator_ToolBox_ByRef = value

            AddHandler _Elevator_ToolBox_ByRef.CreateGroupRequested, AddressOf Elevator_ToolBox_ByRef_CreateGroupRequested
            AddHandler _Elevator_ToolBox_ByRef.ClearSelection, AddressOf Elevator_ToolBox_ByRef_ClearSelection
            AddHandler _Elevator_ToolBox_ByRef.DeleteGroupRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
            AddHandler _Elevator_ToolBox_ByRef.TestPathCheckedChanged, AddressOf Elevator_ToolBox_ByRef_TestPathCheckedChanged
            AddHandler _Elevator_ToolBox_ByRef.TreeViewSelectedItemChanged, AddressOf Elevator_ToolBox_ByRef_TreeViewSelectedItemChanged
            AddHandler _Elevator_ToolBox_ByRef.ZoomChanged, AddressOf Elevator_ToolBox_ByRef_ZoomChanged
            AddHandler _Elevator_ToolBox_ByRef.UpdateGroupRequested, AddressOf Elevator_ToolBox_ByRef_UpdateGroupRequested
            AddHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseIn, AddressOf TreeViewItem_MouseIn
            AddHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseOut, AddressOf TreeViewItem_MouseOut
        End Set
    End Property


    ''' <summary>
    ''' Sets the application as DataContext so the BindableDisplaySettings paths used by node, arc
    ''' and route bindings resolve, builds the graph and its search, and wires every group of the
    ''' current building. GlobalFunctions.CurrentlySelectedBuilding must be set before the panel is
    ''' constructed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Application.Current

        ' AE is built on this same Plotter, so nodes and arcs added later are seen by the search
        ' without any further step.
        Plotter = New Graph()
        AE = New AStar(Plotter)



        ' Groups added to the building later are wired by ElevatorGroups_CollectionChanged; the
        ' loop below covers the groups present now.
        AddHandler GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.CollectionChanged, AddressOf ElevatorGroups_CollectionChanged

        If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups) Then
            ' Each RemoveHandler before its AddHandler leaves a single subscription even when the
            ' group was already wired.
            For Each vle As VerticalLiftEx In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
                RemoveHandler vle.DeleteRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
                AddHandler vle.DeleteRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested

                RemoveHandler vle.ElevatorDeleted, AddressOf Elevator_ToolBox_ByRef_ElevatorDeleted
                AddHandler vle.ElevatorDeleted, AddressOf Elevator_ToolBox_ByRef_ElevatorDeleted

                RemoveHandler vle.DirectionChanged, AddressOf Elevator_Toolbox_ByRef_DirectionChanged
                AddHandler vle.DirectionChanged, AddressOf Elevator_Toolbox_ByRef_DirectionChanged

                RemoveHandler vle.IsDisabledChanged, AddressOf Elevator_Toolbox_ByRef_IsDisabledChanged
                AddHandler vle.IsDisabledChanged, AddressOf Elevator_Toolbox_ByRef_IsDisabledChanged

                RemoveHandler vle.TypeChanged, AddressOf Elevator_Toolbox_ByRef_TypeChanged
                AddHandler vle.TypeChanged, AddressOf Elevator_Toolbox_ByRef_TypeChanged

                RemoveHandler vle.WeightChanged, AddressOf Elevator_Toolbox_ByRef_WeightChanged
                AddHandler vle.WeightChanged, AddressOf Elevator_Toolbox_ByRef_WeightChanged
            Next
        End If


        '       Binding 
        Dim myBinding As New Binding("ToolCursor")
        ' The cursor follows ToolBoxCursorHelper's ToolCursor one way; the test-path toggle
        ' changes that helper to switch between the route cursor and the normal one.
        myBinding.Source = GlobalFunctions.ToolBoxCursorHelper
        myBinding.Mode = BindingMode.OneWay
        Me.SetBinding(CursorProperty, myBinding)
    End Sub

    ''' <summary>
    ''' When hidden, the panel detaches its toolbox and group handlers so it ignores changes. When
    ''' shown again, it attaches them again and resets each lift arc's passability from its group's
    ''' IsDisabled state, which catches changes made while it was hidden.
    ''' </summary>
    Private Sub MultiFloorGraphPanel_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Not Me.IsVisible Then
            RemoveHandler _Elevator_ToolBox_ByRef.CreateGroupRequested, AddressOf Elevator_ToolBox_ByRef_CreateGroupRequested
            RemoveHandler _Elevator_ToolBox_ByRef.ClearSelection, AddressOf Elevator_ToolBox_ByRef_ClearSelection
            RemoveHandler _Elevator_ToolBox_ByRef.DeleteGroupRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
            RemoveHandler _Elevator_ToolBox_ByRef.TestPathCheckedChanged, AddressOf Elevator_ToolBox_ByRef_TestPathCheckedChanged
            RemoveHandler _Elevator_ToolBox_ByRef.TreeViewSelectedItemChanged, AddressOf Elevator_ToolBox_ByRef_TreeViewSelectedItemChanged
            RemoveHandler _Elevator_ToolBox_ByRef.ZoomChanged, AddressOf Elevator_ToolBox_ByRef_ZoomChanged
            RemoveHandler _Elevator_ToolBox_ByRef.UpdateGroupRequested, AddressOf Elevator_ToolBox_ByRef_UpdateGroupRequested
            RemoveHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseIn, AddressOf TreeViewItem_MouseIn
            RemoveHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseOut, AddressOf TreeViewItem_MouseOut

            If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups) Then
                For Each vle As VerticalLiftEx In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
                    RemoveHandler vle.DeleteRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
                    RemoveHandler vle.ElevatorDeleted, AddressOf Elevator_ToolBox_ByRef_ElevatorDeleted
                    RemoveHandler vle.DirectionChanged, AddressOf Elevator_Toolbox_ByRef_DirectionChanged
                    RemoveHandler vle.IsDisabledChanged, AddressOf Elevator_Toolbox_ByRef_IsDisabledChanged
                    RemoveHandler vle.TypeChanged, AddressOf Elevator_Toolbox_ByRef_TypeChanged
                    RemoveHandler vle.WeightChanged, AddressOf Elevator_Toolbox_ByRef_WeightChanged
                Next
            End If
        Else
            ' The handlers detached when the panel was hidden are attached again, once each.
            If Not IsNothing(_Elevator_ToolBox_ByRef) Then
                RemoveHandler _Elevator_ToolBox_ByRef.CreateGroupRequested, AddressOf Elevator_ToolBox_ByRef_CreateGroupRequested
                AddHandler _Elevator_ToolBox_ByRef.CreateGroupRequested, AddressOf Elevator_ToolBox_ByRef_CreateGroupRequested
                RemoveHandler _Elevator_ToolBox_ByRef.ClearSelection, AddressOf Elevator_ToolBox_ByRef_ClearSelection
                AddHandler _Elevator_ToolBox_ByRef.ClearSelection, AddressOf Elevator_ToolBox_ByRef_ClearSelection
                RemoveHandler _Elevator_ToolBox_ByRef.DeleteGroupRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
                AddHandler _Elevator_ToolBox_ByRef.DeleteGroupRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
                RemoveHandler _Elevator_ToolBox_ByRef.TestPathCheckedChanged, AddressOf Elevator_ToolBox_ByRef_TestPathCheckedChanged
                AddHandler _Elevator_ToolBox_ByRef.TestPathCheckedChanged, AddressOf Elevator_ToolBox_ByRef_TestPathCheckedChanged
                RemoveHandler _Elevator_ToolBox_ByRef.TreeViewSelectedItemChanged, AddressOf Elevator_ToolBox_ByRef_TreeViewSelectedItemChanged
                AddHandler _Elevator_ToolBox_ByRef.TreeViewSelectedItemChanged, AddressOf Elevator_ToolBox_ByRef_TreeViewSelectedItemChanged
                RemoveHandler _Elevator_ToolBox_ByRef.ZoomChanged, AddressOf Elevator_ToolBox_ByRef_ZoomChanged
                AddHandler _Elevator_ToolBox_ByRef.ZoomChanged, AddressOf Elevator_ToolBox_ByRef_ZoomChanged
                RemoveHandler _Elevator_ToolBox_ByRef.UpdateGroupRequested, AddressOf Elevator_ToolBox_ByRef_UpdateGroupRequested
                AddHandler _Elevator_ToolBox_ByRef.UpdateGroupRequested, AddressOf Elevator_ToolBox_ByRef_UpdateGroupRequested
                RemoveHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseIn, AddressOf TreeViewItem_MouseIn
                AddHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseIn, AddressOf TreeViewItem_MouseIn
                RemoveHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseOut, AddressOf TreeViewItem_MouseOut
                AddHandler _Elevator_ToolBox_ByRef.TreeViewItem_MouseOut, AddressOf TreeViewItem_MouseOut
            End If
            ' The groups are wired again by the handler that wires groups added to the building.
            ElevatorGroups_CollectionChanged(GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups, New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Add, GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups))
            ' Both IsPassable and IsPassable_TrueValue are set because FindPath resets IsPassable
            ' from IsPassable_TrueValue before each search; setting only the first would be undone
            ' by the next search.
            For Each vle As VerticalLiftEx In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups
                For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                    Dim ac As ArcControl = ArcsPanel.Children(i)
                    If ac.IsElevator Then
                        Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                        For Each el As Elevator In vle.Elevators
                            If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                            If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                            If IstartEC_Found AndAlso IEndEC_Found Then
                                ac.IsPassable = Not vle.IsDisabled
                                ac.IsPassable_TrueValue = ac.IsPassable

                                Exit For
                            End If
                        Next
                    End If
                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' Linear scan of node controls on FloorNum, measuring from (x, y) to each control's
    ''' TrueEllipseControl point rather than to its own point. NaN marks that nothing is found yet,
    ''' so the first control on the floor is always taken, and later ones only when strictly closer;
    ''' ties keep the earlier control. Returns Nothing when no node is on that floor.
    ''' </summary>
    Private Function getClosestEC(x, y, FloorNum) As EllipseControl
        Dim closestDistance As Double = Double.NaN
        Dim closestEC As EllipseControl = Nothing
        For Each ec As EllipseControl In NodesPanel.Children
            If ec.FloorNumber = FloorNum Then
                Dim distance As Double = GlobalFunctions.DistanceBetween(ec.TrueEllipseControl.Point, New Point(x, y))
                If Double.IsNaN(closestDistance) Then
                    closestDistance = distance
                    closestEC = ec
                ElseIf distance < closestDistance Then
                    closestDistance = distance
                    closestEC = ec
                End If
            End If
        Next
        Return closestEC
    End Function

    ''' <summary>
    ''' Flips a node between red and its normal fill. Setting Fill directly replaces the fill
    ''' binding, so deselecting sets the binding again to get the display-settings color back.
    ''' </summary>
    Private Sub toggleNodeHighlight(ec As EllipseControl)
        If Not IsNothing(ec) Then
            If ec.Selected Then
                ec.Selected = False
                ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            Else
                ec.Fill = Brushes.Red
                ec.Selected = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Resets the route test before a scripted run: hides both flags, clears start and end, removes
    ''' the drawn path, then asks whether to limit the search to accessible routes. Any answer but
    ''' Yes turns the limit off.
    ''' </summary>
    Private Sub PreProccessKeyUp()
        Me.sFlag.Visibility = Visibility.Hidden ' hide flag when moving it
        Me.eFlag.Visibility = Visibility.Hidden ' hide flag when moving it
        'scenario loading when 2 nodes are selected, findpath ->

        Me.NDepart = Nothing
        Me.NArrivee = Nothing

        ' HidePath
        Me.HidePath()

        Select Case Xceed.Wpf.Toolkit.MessageBox.Show("Limit To Accessible Routes?", "Pre Get-Route", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo)
            Case MessageBoxResult.Yes
                GlobalFunctions.DoLimitToAccessibleRoutes = True
            Case Else
                GlobalFunctions.DoLimitToAccessibleRoutes = False
        End Select
    End Sub
    ''' <summary>
    ''' Public so the host can forward key releases. Acts only when Control is the sole modifier
    ''' held; Ctrl with Shift or Alt does nothing.
    ''' </summary>
    Public Sub ProccessKeyUp(sender As Object, e As KeyEventArgs)

        If Keyboard.Modifiers = ModifierKeys.Control Then

            Select Case e.Key
                ' Each of the NumPad1 to NumPad5 cases picks a start node as the control nearest a
                ' fixed point on a fixed floor and an end node the same way, then passes them to
                ' Node_MouseDown as a left and a right click. The clicks set NDepart and NArrivee
                ' only while the test-path button is checked; otherwise they toggle node
                ' selection.
                Case Key.NumPad1
                    PreProccessKeyUp()


                    Dim clickedObj As EllipseControl
                    clickedObj = getClosestEC(874.02266462502, 524.916606648811, 2)          ' FloorNum = 2
                    ' The left button makes this node the start. Node_MouseDown calls FindPath
                    ' after it, which returns at once because the end is still unset.
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Left))

                    clickedObj = getClosestEC(1238.33483886719, 313.686553955078, 1)         ' FloorNum = 1
                    ' The right button sets the end node, and the FindPath call made by this click
                    ' runs the actual search.
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Right))

                Case Key.NumPad2
                    PreProccessKeyUp()

                    Dim clickedObj As EllipseControl
                    clickedObj = getClosestEC(942.146484375, 336.100463867188, 3)          ' FloorNum = 3
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Left))

                    clickedObj = getClosestEC(383.495941162109, 302.055389404297, 5)         ' FloorNum = 5
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Right))

                Case Key.NumPad3
                    PreProccessKeyUp()

                    Dim clickedObj As EllipseControl
                    clickedObj = getClosestEC(942.146484375, 336.100463867188, 3)          ' FloorNum = 3
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Left))

                    clickedObj = getClosestEC(1099.76220703125, 575.511291503906, 2)         ' FloorNum = 2
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Right))

                Case Key.NumPad4
                    PreProccessKeyUp()

                    Dim clickedObj As EllipseControl
                    clickedObj = getClosestEC(738.862121582031, 478.813903808594, 3)          ' FloorNum = 3
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Left))

                    clickedObj = getClosestEC(697.303344726563, 396.171844482422, 0)         ' FloorNum = 0
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Right))

                Case Key.NumPad5
                    PreProccessKeyUp()

                    Dim clickedObj As EllipseControl
                    clickedObj = getClosestEC(600.987731933594, 357.478851318359, 2)          ' FloorNum = 2
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Left))

                    clickedObj = getClosestEC(707.844848632813, 410.961029052734, 2)         ' FloorNum = 2
                    Node_MouseDown(clickedObj, New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, Windows.Input.MouseButton.Right))

                ' NumPad6 and NumPad7 only reset the route test and ask the accessibility
                ' question, picking no nodes.
                Case Key.NumPad6
                    PreProccessKeyUp()


                Case Key.NumPad7
                    PreProccessKeyUp()


                Case Key.NumPad8

                    ' Marks as an intersection each node with more than one incoming or more than
                    ' one outgoing arc. Marks are only set here, so a node that stops qualifying
                    ' keeps its mark.
                    For Each ec As EllipseControl In NodesPanel.Children
                        If ec.Node.IncomingArcs.Count > 1 OrElse ec.Node.OutgoingArcs.Count > 1 Then
                            ec.IsIntersection = True
                        End If
                    Next


                Case Key.NumPad9

                    ' Sets IsDisabled to False on each disabled group of the current building,
                    ' then reports completion in a message box.
                    For Each vle As VerticalLiftEx In GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups

                        If vle.IsDisabled Then
                            Dim cachedTrueValue As Boolean = vle.IsDisabled
                            vle.IsDisabled = False
                        End If
                    Next

                    MsgBox("vle.IsDisabled's Done")

            End Select
        End If


    End Sub

    Private Sub MultiFloorGraphPanel_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        ' Delete removes each selected node with all its arc controls: each arc control is taken
        ' out of every node control that lists it, its graph arcs are removed from Plotter, and it
        ' leaves ArcsPanel; then the node leaves Plotter and NodesPanel.
        If e.Key = Key.Delete Then
            If Me.selectedNodes.Count > 0 Then
                For i As Integer = Me.selectedNodes.Count - 1 To 0 Step -1
                    Dim tmpEC As EllipseControl = Me.selectedNodes(i)
                    ' Walking from the end matters here: the scan of all node controls below also
                    ' removes tmpAC from tmpEC's own ArcControls, which shortens the list being
                    ' walked.
                    For iC As Integer = tmpEC.ArcControls.Count - 1 To 0 Step -1
                        Dim tmpAC As ArcControl = tmpEC.ArcControls(iC)
                        For [iN] As Integer = Me.NodesPanel.Children.Count - 1 To 0 Step -1
                            Dim ecx As EllipseControl = Me.NodesPanel.Children([iN])
                            If ecx.ArcControls.Count > 0 AndAlso ecx.ArcControls.Contains(tmpAC) Then ecx.ArcControls.Remove(tmpAC)
                        Next
                        For Each EA As Arc In tmpAC.Arcs
                            Me.Plotter.RemoveArc(EA, True)
                        Next

                        Me.ArcsPanel.Children.Remove(tmpAC)
                    Next
                    Me.Plotter.RemoveNode(tmpEC.Node)
                    Me.NodesPanel.Children.Remove(tmpEC)
                Next
                ' The selection is emptied because its controls have been removed.
                Me.selectedNodes.Clear()

            End If
        End If
    End Sub

    Private Sub ZoomControlContentBase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    ''' <summary>
    ''' Creates a node control for N on a floor and registers N in Plotter. When Plotter.AddNode
    ''' returns False the prepared control is dropped and Nothing is returned, so callers must check
    ''' the result. The control's canvas position is bound to its own X and Y, and
    ''' TrueEllipseControl is linked to the node control of the same ID on that floor's own graph
    ''' panel.
    ''' </summary>
    Public Function AddNodeControl(Parent As IInputElement, N As Node, FloorNumber As Integer?, _TrueID As String) As EllipseControl
        Dim spot As New EllipseControl()

        If IsNothing(spot) Then
            MsgBox("WTF! 'spot' Is NULL!")
        End If

        Dim spotHeight As Double = spot.Height, spotWidth As Double = spot.Width
        ' The name uses the child count of ZoomControlContentBase, not of NodesPanel.
        spot.Name = "Node_" & ZoomControlContentBase.Children.Count


        Dim X_Binding As New Binding("X")
        X_Binding.IsAsync = True
        Dim Y_Binding As New Binding("Y")
        Y_Binding.IsAsync = True

        X_Binding.Source = spot
        Y_Binding.Source = spot

        spot.SetBinding(Canvas.LeftProperty, X_Binding)
        spot.SetBinding(Canvas.TopProperty, Y_Binding)

        ' The control's corner is offset by half NodeSize so the ellipse is centred on the node.
        ' Example: NodeSize 10 and N at (100, 50) give X 95 and Y 45.
        spot.X = N.X - GlobalFunctions.GlobalDisplaySettings.NodeSize / 2
        spot.Y = N.Y - GlobalFunctions.GlobalDisplaySettings.NodeSize / 2

        Dim spotX As Double = spot.X, spotY As Double = spot.Y
        Dim spotPoint As Point = spot.Point()
        spot.Plotter = Me.Plotter
        spot.FloorNumber = FloorNumber

        If Not Plotter.AddNode(N) Then
            Return Nothing
        Else
            ' The node is looked up again by its coordinates so the control holds the instance
            ' stored in Plotter, and the floor number is set on that stored instance.
            spot.Node = Plotter.getNode(N.X, N.Y)
            Plotter.getNode(N.X, N.Y).FloorNumber = FloorNumber
            AddHandler spot.MouseDown, AddressOf Node_MouseDown
            NodesPanel.Children.Add(spot)
            spot.TrueID = _TrueID

            ' Only the first floor item with this floor number is searched, and only for a node
            ' control whose ID equals _TrueID. With no match TrueEllipseControl stays unset, and
            ' getClosestEC reads that property for every control on the floor.
            If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
                For Each o In GlobalFunctions.CurrentlySelectedBuilding.FloorsStackPanel.Children
                    If TypeOf o Is FloorToolBoxItem Then
                        If CType(o, FloorToolBoxItem).FloorNumber = FloorNumber Then
                            Dim tmpCanvas As CanvasEx = CType(o, FloorToolBoxItem).MyGraphPanel.NodesPanel
                            For Each tmpEC As EllipseControl In tmpCanvas.Children
                                If tmpEC.ID = _TrueID Then
                                    spot.TrueEllipseControl = tmpEC
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    End If
                Next
            End If


            Return spot
        End If
    End Function

    ''' <summary>
    ''' Lets node controls created elsewhere take part in selection and route picking; removing
    ''' before adding keeps one subscription per control.
    ''' </summary>
    Public Sub AddEllipseControlHandler(ec As EllipseControl)
        RemoveHandler ec.MouseDown, AddressOf Node_MouseDown
        AddHandler ec.MouseDown, AddressOf Node_MouseDown
    End Sub

    ''' <summary>
    ''' Builds an arc control between two node controls together with its graph arcs. Points 0 and 1
    ''' must be the coordinates of nodes already in Plotter, or Nothing is returned before any graph
    ''' arc is made. A two-way control gets two graph arcs and a one-way control one, all with
    ''' weight 3.
    ''' </summary>
    Public Function AddArcControl(points As PointCollection, fillColor As Color, OutlineColor As Color, IsTwoWay As Boolean, EllipseEx_Start As EllipseControl, EllipseEx_End As EllipseControl, Optional DoAddToParent As Boolean = True) As ArcControl


        Dim ac As New ArcControl
        ' Color, border color and width follow the display settings through the DataContext path,
        ' like the node fills.
        ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        ac.SetBinding(ArcControl.ShadowColorBrushProperty, "BindableDisplaySettings.PathBorderColorBrush")
        ac.SetBinding(ArcControl.StrokeThicknessProperty, "BindableDisplaySettings.PathWidth")

        ac.IsTwoWay = IsTwoWay
        ac.EllipseEx_Start = EllipseEx_Start
        ac.EllipseEx_End = EllipseEx_End

        Dim myBinding0 As New Binding("Point")
        myBinding0.Source = EllipseEx_Start
        Dim myBinding1 As New Binding("Point")
        myBinding1.Source = EllipseEx_End

        ' The ends are bound to the node controls' Point, so the drawn arc follows its nodes when
        ' they move.
        ac.SetBinding(ArcControl.Point1Property, myBinding0)
        ac.SetBinding(ArcControl.Point2Property, myBinding1)

        Dim ECX_Start As Double = EllipseEx_Start.X
        Dim ECY_Start As Double = EllipseEx_Start.Y
        Dim ECP_Start As Point = EllipseEx_Start.Point

        Dim Node_1 As Node = Plotter.getNode(points(0).X, points(0).Y)
        Dim Node_2 As Node = Plotter.getNode(points(1).X, points(1).Y)

        ' A missing end node makes the method return Nothing; only the node lookup matters here,
        ' and no arc or control is added.
        If IsNothing(Node_1) Then
            Node_1 = New Node(points(0).X, points(0).Y, 0)
            Return Nothing
        ElseIf IsNothing(Node_2) Then
            Node_2 = New Node(points(1).X, points(1).Y, 0)
            Return Nothing
        End If

        If IsTwoWay Then

            ' Add2Arcs appends the forward and reverse arcs, so they are read back as the last two
            ' entries of Plotter.Arcs. Each graph arc is linked back to this control, which lets
            ' code starting from a graph arc reach its control.
            Plotter.Add2Arcs(Node_1, Node_2, 3, "", False, True, True)

            ac.Arcs.Add(CType(Plotter.Arcs(Plotter.Arcs.Count - 2), Arc))
            ac.Arcs.Add(CType(Plotter.Arcs(Plotter.Arcs.Count - 1), Arc))


            Plotter.Arcs(Plotter.Arcs.Count - 2).ArcControl = ac

            Plotter.Arcs(Plotter.Arcs.Count - 1).ArcControl = ac

        Else

            ' A single forward arc from Node_1 to Node_2, read back as the last entry of
            ' Plotter.Arcs and linked to this control the same way.
            Plotter.AddArc(Node_1, Node_2, 3, "", False, True, True, True)
            ac.Arcs.Add(CType(Plotter.Arcs(Plotter.Arcs.Count - 1), Arc))

            Plotter.Arcs(Plotter.Arcs.Count - 1).ArcControl = ac
        End If
        ' With DoAddToParent False the control and its graph arcs exist but are neither shown nor
        ' clickable until the caller adds the control.
        If DoAddToParent Then
            AddHandler ac.MouseDown, AddressOf Arc_MouseDown
            Me.ArcsPanel.Children.Add(ac)


        End If

        Return ac
    End Function

    Private Sub Arc_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim A As ArcControl = CType(sender, ArcControl)
    End Sub

    ''' <summary>
    ''' Alt clicks are ignored. In route-test mode a left click moves the start flag and sets
    ''' NDepart, any other button moves the end flag and sets NArrivee, and a search follows.
    ''' Otherwise the click toggles the node in selectedNodes, replacing an earlier pick on the same
    ''' floor.
    ''' </summary>
    Private Sub Node_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If Keyboard.Modifiers = ModifierKeys.Alt Then
            Exit Sub
        End If

        Dim EC As EllipseControl = CType(sender, EllipseControl)

        If _Elevator_ToolBox_ByRef.btnTestPath.IsChecked Then
            Dim flg As Image = If(e.ChangedButton = MouseButton.Left, Me.sFlag, Me.eFlag)
            ' The flag is centred on the node's centre. Example: a 10 by 10 node at (95, 45) has
            ' centre (100, 50); a 20 by 30 flag then gets margin (90, 35).
            Dim sfX As Double = EC.X + EC.Width / 2, sfY As Double = EC.Y + EC.Height / 2
            sfX -= flg.ActualWidth / 2
            sfY -= flg.ActualHeight / 2
            flg.Margin = New Thickness(sfX, sfY, 0, 0)
            flg.Visibility = Visibility.Visible

            If e.ChangedButton = MouseButton.Left Then
                Me.NDepart = EC.Node
            Else
                Me.NArrivee = EC.Node
            End If ' flag to node
            FindPath()
            Exit Sub
        End If


        ' handle binding, color, & adding/removing from List(Of EllipseControl)
        Dim markSelected As Boolean = True
        ' markSelected ends False only when EC is already selected, which turns the click into a
        ' deselect.
        For Each selEC As EllipseControl In selectedNodes
            If selEC Is EC Then
                markSelected = False
                Exit For
            End If
        Next
        If markSelected Then

            ' Only one earlier pick on the same floor is dropped; Exit For stops after the first,
            ' which is enough while the one-per-floor rule holds.
            For i As Integer = selectedNodes.Count - 1 To 0 Step -1
                Dim oldEC As EllipseControl = selectedNodes(i)
                If oldEC.Node.FloorNumber = EC.Node.FloorNumber Then
                    oldEC.Selected = False
                    oldEC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                    selectedNodes.Remove(oldEC)
                    Exit For
                End If
            Next

            ' Red is set directly, which replaces the fill binding until SetBinding restores it on
            ' deselect.
            EC.Fill = Brushes.Red
            EC.Selected = True
            selectedNodes.Add(EC)
        Else
            EC.Selected = False
            EC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            selectedNodes.Remove(EC)
        End If

    End Sub

    ''' <summary>
    ''' Collects alternative routes by repeated A* runs. After each found route, the first lift arc
    ''' on it is blocked and the search restarts, so every run must avoid all lifts used so far; it
    ''' stops when no route is found or a route uses no lift. Example: a route of cost 40 via lift
    ''' A, then 55 via lift B, then none: 40 is drawn. Blocked lifts get their lasting passability
    ''' back at the end.
    ''' </summary>
    Private Sub FindPath()
        If IsNothing(Me.NDepart) OrElse IsNothing(Me.NArrivee) Then Exit Sub

        Dim tmpNodeList = Plotter.Nodes
        Dim tmpArcList = Plotter.Arcs

        FoundPaths.Clear()

        ' Every arc control starts from its lasting passability, dropping blocks left over from a
        ' previous search.
        For Each _AC As ArcControl In ArcsPanel.Children
            If _AC.IsPassable_TrueValue Then
                _AC.IsPassable = True
            Else
                _AC.IsPassable = False
            End If
        Next

        UsedBrushes = New List(Of SolidColorBrush)

        Dim arcNamesAndCosts As New List(Of String())
        Dim loopCount As Integer = 0

        Dim CostCheckedVertLiftACs As New List(Of ArcControl)

' Target of the GoTo after a lift arc is blocked; loopCount counts the runs.
RestartSearch:
        loopCount += 1

        Dim Chemin() As Node = GlobalFunctions.GetPath(AE, Me.NDepart, Me.NArrivee)

        ' When a run finds no route, the routes collected so far are used. Only when not a single
        ' route was found is the user told and nothing drawn.
        If IsNothing(Chemin) Then
            Me.PathPanel.Children.Clear()
            Trace.WriteLine("@~@~@  Path Still Not Found!")


            If FoundPaths.Count = 0 Then
                Xceed.Wpf.Toolkit.MessageBox.Show("No Possible Route Was Found!", "Route Not Found", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Exclamation)
                Exit Sub

            End If
        Else
            ' The cost is kept with the route so the cheapest can be picked after all runs.
            Dim results() As Object = AE.ResultInformation
            Dim pathCost As Double = results(2)

            FoundPaths.Add(New ValidPath(Chemin, pathCost))


            ' A route with no lift arc falls out of this loop without a restart, which ends the
            ' collection. A route with a lift blocks only its first lift arc, because the GoTo
            ' leaves the loop at once.
            For Each A As Arc In AE.PathByArcs

                Dim foundAC As Boolean = False

                ' mark the elevator used by this path as impassable and search again
                If A.LiftType <> VerticalLiftTypes.None Then
                    arcNamesAndCosts.Add({A.ToString, results(2)})
                    For Each AC As ArcControl In Me.ArcsPanel.Children
                        If AC.Arcs.Contains(A) Then
                            ' The tag holds the route that used this lift; PreviewMouseDown treats
                            ' a click on a tagged arc control as a click on that route.
                            AC.Tag = FoundPaths(FoundPaths.Count - 1)
                            AC.IsPassable = False
                            CostCheckedVertLiftACs.Add(AC)
                            foundAC = True
                            GoTo RestartSearch
                        End If
                    Next

                End If

                If foundAC Then Exit For
            Next

        End If

        Me.PathPanel.Children.Clear()

        Dim minCostChemin() As Node
        Dim minCost As Double

        minCost = Double.MaxValue

        ' minCost starts at Double.MaxValue, so the first route always passes the check and later
        ' ones only when strictly cheaper; ties keep the earlier route. At least one route exists
        ' here, so minCostChemin is always set.
        For Each vPath As ValidPath In FoundPaths
            If minCost = Double.MaxValue OrElse vPath.Cost < minCost Then
                minCost = vPath.Cost
                minCostChemin = vPath.Chemin
            End If
        Next
        ShowPath(minCostChemin)


        For path As Integer = 0 To FoundPaths.Count - 1
            Dim TempPath As ValidPath = FoundPaths(path)
            Dim rnd As New System.Random
            Dim brushProperties As Reflection.PropertyInfo() = GetType(Brushes).GetProperties()
            Dim _max As Integer = brushProperties.Count
            Dim allColors = brushProperties.Select(Function(i) New With {.[Property] = i, .Index = rnd.Next(_max)}).OrderBy(Function(ii) ii.Index).First
        Next

        ' Lift controls blocked during this search lose their tag and get their lasting
        ' passability back, so the next search starts from the user's settings.
        For Each ac As ArcControl In CostCheckedVertLiftACs
            ac.Tag = Nothing
            ac.IsPassable = ac.IsPassable_TrueValue
        Next

    End Sub

    Private Sub HidePath()
        Me.PathPanel.Children.Clear()
    End Sub

    ''' <summary>
    ''' Draws the route as one polyline through each node's point, with color and width bound to the
    ''' display settings, then fills the directions popup with numbered lines from
    ''' Directions.TextDirections. Example: two lines become "1.  Go north" and "2.  Turn left"
    ''' separated by a line feed, each line trimmed first. Chemin must hold at least one node.
    ''' </summary>
    Private Sub ShowPath(Chemin As Node())

        Me.PathPanel.Children.Clear()

        Dim pointCol As New PointCollection
        For i = 0 To Chemin.Length - 1
            pointCol.Add(Chemin(i).ToPoint)
        Next

        Dim myBinding As Binding

        Dim myPolyline As New Polyline
        myPolyline.DataContext = Application.Current
        myPolyline.Points = pointCol

        myPolyline.SetBinding(Shape.StrokeProperty, "BindableDisplaySettings.RouteColor")

        myPolyline.SetBinding(Shape.StrokeThicknessProperty, "BindableDisplaySettings.RouteWidth")
        ' Round joins keep the corners of a wide route line from spiking at sharp turns.
        myPolyline.StrokeLineJoin = PenLineJoin.Round
        myPolyline.StrokeMiterLimit = 1

        Me.PathPanel.Children.Add(myPolyline)

        Dim myD As New Directions
        Dim tmpLines() As String = myD.TextDirections(Chemin).Split(vbCrLf)
        Dim txt As String = ""
        For i As Integer = 0 To tmpLines.Length - 1
            txt &= (i + 1) & ".  " & tmpLines(i).Trim
            If i < tmpLines.Length - 1 Then txt &= vbLf
        Next
        txtDirections.Text = txt
        btnTxtDirections.IsOpen = True

    End Sub
    Private Sub ShowPath_v2(Chemin As Node(), lineColor As SolidColorBrush, PathCost As Double)


        Dim pointCol As New PointCollection
        For i = 0 To Chemin.Length - 1
            pointCol.Add(Chemin(i).ToPoint)
        Next

        Dim myBinding As Binding

        Dim myPolyline As New Polyline
        myPolyline.DataContext = Application.Current
        myPolyline.Points = pointCol
        myPolyline.Stroke = lineColor

        myPolyline.SetBinding(Shape.StrokeThicknessProperty, "BindableDisplaySettings.RouteWidth")
        myPolyline.StrokeLineJoin = PenLineJoin.Round
        myPolyline.StrokeMiterLimit = 1
        myPolyline.Tag = PathCost


        Me.PathPanel.Children.Add(myPolyline)

    End Sub

    ''' <summary>
    ''' The content base takes the map image's size and is centred, so nodes and arcs drawn on it
    ''' share the image's coordinates at any zoom.
    ''' </summary>
    Private Sub ImageMap_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ImageMap.SizeChanged
        ZoomControlContentBase.Width = e.NewSize.Width : ZoomControlContentBase.Height = e.NewSize.Height
        ZoomControlContentBase.HorizontalAlignment = HorizontalAlignment.Center
        ZoomControlContentBase.VerticalAlignment = VerticalAlignment.Center
    End Sub

    ''' <summary>
    ''' Ctrl+wheel only records the zoom direction and leaves zooming to the zoom control. Without
    ''' modifiers the wheel scrolls vertically through ScrollViewer1 and with Shift horizontally
    ''' through ScrollViewer2; wheel events that come from those viewers themselves are not
    ''' forwarded again.
    ''' </summary>
    Private Sub ZoomControl1_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        If Keyboard.Modifiers = ModifierKeys.Control Then
            ZoomDir = If(e.Delta < 0, "Out", "In")
        ElseIf Not e.Source Is ScrollViewer1 AndAlso Not e.Source Is ScrollViewer2 Then
            If Keyboard.Modifiers = ModifierKeys.Shift Then
                ScrollViewer2.SendMouseWheel(e)
            ElseIf Keyboard.Modifiers = ModifierKeys.None Then
                ScrollViewer1.SendMouseWheel(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on each zoom change: sizes the scroll grids to the zoomed content, raises ZoomChanged,
    ''' then moves both scroll bars to match the current translation. A translation equal to the
    ''' start value maps to the end of the scroll range and the end value to its start. Example:
    ''' range -200 to 100 and TranslateY -50 give fraction 0.5, so the bar goes to half its
    ''' scrollable height.
    ''' </summary>
    Private Sub ZoomControl1_myevent() Handles ZoomControl1.myevent
        HorScrollGrid.Width = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom
        VertScrollGrid.Height = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom
        RaiseEvent ZoomChanged(ZoomControl1.Zoom)

        ' Exceptions from this calculation are caught and the vertical bar keeps its position.
        Try
            Dim vertScrollValues As Double() = getVertScrollVals()
            Dim y_diff As Double = vertScrollValues(1) - vertScrollValues(0)
            Dim y_percDiff As Double = (ZoomControl1.TranslateY - vertScrollValues(0)) / y_diff
            Dim offset As Double = (1 - y_percDiff) * (ScrollViewer1.ExtentHeight - ScrollViewer1.ViewportHeight)

            ' NaN or infinity arise when the translate range or the scroll range has zero size;
            ' then the bar is left where it is.
            If Not Double.IsNaN(offset) AndAlso Not Double.IsInfinity(offset) Then
                ScrollViewer1.IsEnabled = False
                ScrollViewer1.ScrollToVerticalOffset(offset)
                ScrollViewer1.IsEnabled = True
            End If

        Catch ex As Exception

        End Try

        ' Same mapping for the horizontal bar, using TranslateX and ScrollViewer2.
        Try
            Dim horScrollValues As Double() = getHorScrollVals()
            Dim x_diff As Double = horScrollValues(1) - horScrollValues(0)
            Dim x_percDiff As Double = (ZoomControl1.TranslateX - horScrollValues(0)) / x_diff
            Dim offset As Double = (1 - x_percDiff) * (ScrollViewer2.ExtentWidth - ScrollViewer2.ViewportWidth)

            If Not Double.IsNaN(offset) AndAlso Not Double.IsInfinity(offset) Then
                ScrollViewer2.IsEnabled = False
                ScrollViewer2.ScrollToHorizontalOffset(offset)
                ScrollViewer2.IsEnabled = True
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' State for ScrollViewer1_ScrollChanged. The previous grid height tells a scroll caused by the
    ''' grid resizing apart from one made by the user.
    ''' </summary>
    Dim prevVertScrollGridHeight As Double = 0
    Dim ScrollViewer1_ScrollChanged_Ignore As Boolean = False
    Dim prevVertScrollPerc As Double = -1

    ''' <summary>
    ''' Turns a user move of the vertical bar into TranslateY, the reverse of the mapping in
    ''' ZoomControl1_myevent. The bar is hidden by width 0 while content fits within the viewport
    ''' plus the bottom margin, and auto-sized otherwise.
    ''' </summary>
    Private Sub ScrollViewer1_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer1.ScrollChanged
        If ScrollViewer1_ScrollChanged_Ignore Then
            ScrollViewer1_ScrollChanged_Ignore = False
            Exit Sub
        End If

        If e.ExtentHeight > e.ViewportHeight + ScrollViewer1.Margin.Bottom Then
            ScrollViewer1.Width = Double.NaN
        Else
            ScrollViewer1.Width = 0
        End If

        ' Only real vertical moves outside a zoom count, and only when the grid kept its height.
        ' Example: offset 150 of a 300 range gives fraction 0.5, flipped to 0.5, so TranslateY
        ' becomes start plus half the translate range.
        If String.IsNullOrEmpty(ZoomDir) AndAlso e.VerticalChange <> 0 Then
            If prevVertScrollGridHeight = VertScrollGrid.Height Then

                Dim vertScrollValues As Double() = getVertScrollVals()
                Dim y_diff As Double = vertScrollValues(1) - vertScrollValues(0)
                Dim y_percDiff As Double = e.VerticalOffset / (e.ExtentHeight - e.ViewportHeight)
                Me.prevVertScrollPerc = y_percDiff
                y_percDiff = 1 - y_percDiff
                Dim offset As Double = vertScrollValues(0) + (y_diff * y_percDiff)
                ZoomControl1.TranslateY = offset
            End If

        End If

        ' Recorded on every event so the next one can compare against it.
        prevVertScrollGridHeight = VertScrollGrid.Height

    End Sub

    Dim prevHorScrollGridWidth As Double = 0
    Dim ScrollViewer2_ScrollChanged_Ignore As Boolean = False
    Dim prevHorScrollPerc As Double = -1
    ''' <summary>
    ''' Horizontal counterpart of ScrollViewer1_ScrollChanged: the bar is hidden by height 0 while
    ''' content fits, and user moves become TranslateX through the same flipped fraction.
    ''' </summary>
    Private Sub ScrollViewer2_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer2.ScrollChanged
        If ScrollViewer2_ScrollChanged_Ignore Then
            ScrollViewer2_ScrollChanged_Ignore = False
            Exit Sub
        End If

        If e.ExtentWidth > e.ViewportWidth Then
            ScrollViewer2.Height = Double.NaN
        Else
            ScrollViewer2.Height = 0
        End If

        If String.IsNullOrEmpty(ZoomDir) AndAlso e.HorizontalChange <> 0 Then

            If prevHorScrollGridWidth = HorScrollGrid.Width Then

                Dim horScrollValues As Double() = getHorScrollVals()
                Dim x_diff As Double = horScrollValues(1) - horScrollValues(0)
                Dim x_percDiff As Double = e.HorizontalOffset / (e.ExtentWidth - e.ViewportWidth)
                Me.prevHorScrollPerc = x_percDiff
                x_percDiff = 1 - x_percDiff
                Dim offset As Double = horScrollValues(0) + (x_diff * x_percDiff)
                ZoomControl1.TranslateX = offset
            End If
        End If
        prevHorScrollGridWidth = HorScrollGrid.Width
    End Sub

    ''' <summary>
    ''' Returns the translate values at the two ends of the horizontal scroll range as {start, end},
    ''' from content sizes times Zoom and the control's width. Example: width 800, content and
    ''' desired width 1000, zoom 1: the content is off screen, so the sign flips, both extremes are
    ''' 100, and the range is -100 to 100, which spans the 200 pixels that overflow.
    ''' </summary>
    Private Function getHorScrollVals() As Double()
        Dim visibleX As Double = ZoomControl1.ZContentPresenter.DesiredSize.Width * ZoomControl1.Zoom
        Dim diffX As Double = (ZoomControl1.ZContentPresenter.ContentSize.Width - ZoomControl1.ZContentPresenter.DesiredSize.Width) * ZoomControl1.Zoom
        Dim outOfScreen As Boolean = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom > ZoomControl1.ActualWidth
        Dim X_Sign As Integer = If(outOfScreen, -1, 1)
        Dim minScrollX As Double = X_Sign * (ZoomControl1.ActualWidth - visibleX) / 2
        Dim maxScrollX As Double = X_Sign * ((ZoomControl1.ActualWidth - visibleX) / 2 - diffX)
        Dim scrollStartX As Double = -If(outOfScreen, maxScrollX, minScrollX)
        Dim scrollEndX As Double = If(outOfScreen, minScrollX, maxScrollX)
        Return {scrollStartX, scrollEndX}
    End Function

    ''' <summary>
    ''' Vertical counterpart of getHorScrollVals, using heights.
    ''' </summary>
    Private Function getVertScrollVals() As Double()
        Dim visibleY As Double = ZoomControl1.ZContentPresenter.DesiredSize.Height * ZoomControl1.Zoom
        Dim diffY As Double = (ZoomControl1.ZContentPresenter.ContentSize.Height - ZoomControl1.ZContentPresenter.DesiredSize.Height) * ZoomControl1.Zoom
        Dim outOfScreen As Boolean = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom > ZoomControl1.ActualHeight
        Dim Y_Sign As Integer = If(outOfScreen, -1, 1)
        Dim minScrollY As Double = Y_Sign * (ZoomControl1.ActualHeight - visibleY) / 2
        Dim maxScrollY As Double = Y_Sign * ((ZoomControl1.ActualHeight - visibleY) / 2 - diffY)
        Dim scrollStartY As Double = -If(outOfScreen, maxScrollY, minScrollY)
        Dim scrollEndY As Double = If(outOfScreen, minScrollY, maxScrollY)
        Return {scrollStartY, scrollEndY}
    End Function

    ''' <summary>
    ''' Reports the number of arc controls through the ByRef argument.
    ''' </summary>
    Private Sub GetArcControlCount(ByRef cnt As Integer)
        cnt = Me.ArcsPanel.Children.Count
    End Sub

    Private Sub ImageMap_SourceUpdated(sender As Object, e As DataTransferEventArgs) Handles ImageMap.SourceUpdated


    End Sub


    ''' <summary>
    ''' Runs before node and arc handlers. Alt clicks and Ctrl clicks in route-test mode pass
    ''' through. A click on a tagged arc control shows its route's cost. Clicks on node ellipses,
    ''' text, button or scroll chrome, or inside a scroll viewer, are left to those elements. Any
    ''' other click in route-test mode hides that button's flag and clears that end and the drawn
    ''' route; outside it, the selected node of the floor under the pointer is cleared.
    ''' </summary>
    Private Sub MultiFloorGraphPanel_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
        If Keyboard.Modifiers = ModifierKeys.Alt Then
            Exit Sub

        End If

        If Keyboard.Modifiers = ModifierKeys.Control AndAlso _Elevator_ToolBox_ByRef.btnTestPath.IsChecked Then Exit Sub

        Dim sv As ScrollViewer = VisualTreeHelperExtensions.FindAncestor(Of ScrollViewer)(CType(e.OriginalSource, DependencyObject))
        Dim AC As ArcControl = VisualTreeHelperExtensions.FindAncestor(Of ArcControl)(CType(e.OriginalSource, DependencyObject))
        ' Full type names of elements whose clicks belong to nodes, labels or scroll parts; the
        ' original source's type name is compared against them.
        Dim zoomPanelClickedObj As String() = {GetType(Ellipse).FullName, GetType(TextBlock).FullName, GetType(Microsoft.Windows.Themes.ButtonChrome).FullName, GetType(Microsoft.Windows.Themes.ScrollChrome).FullName, GetType(ScrollViewerEx).FullName}
        If IsNothing(AC) Then

        ElseIf Not IsNothing(AC.Tag) Then
            myPolyline_PreviewMouseDown(AC, e)
            Exit Sub
        End If
        If zoomPanelClickedObj.Contains(e.OriginalSource.GetType.FullName) OrElse Not IsNothing(sv) Then Exit Sub

        If _Elevator_ToolBox_ByRef.btnTestPath.IsChecked Then
            Dim flg As Image = If(e.ChangedButton = MouseButton.Left, Me.sFlag, Me.eFlag)
            flg.Visibility = Visibility.Hidden ' hide flag when moving it

            If e.ChangedButton = MouseButton.Left Then
                Me.NDepart = Nothing
            Else
                Me.NArrivee = Nothing
            End If

            ' HidePath
            Me.HidePath()
            Exit Sub
        End If


        ' Position in content coordinates, so it can be tested against each floor's bounds
        ' whatever the zoom.
        Dim curPos As Point = e.GetPosition(ZoomControlContentBase)
        For Each FO As FloorOffset In FloorOffsets
            If FO.Bounds.Contains(curPos) Then
                For i As Integer = selectedNodes.Count - 1 To 0 Step -1
                    Dim oldEC As EllipseControl = selectedNodes(i)
                    If oldEC.Node.FloorNumber = FO.FloorNumber Then
                        oldEC.Selected = False
                        oldEC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                        selectedNodes.Remove(oldEC)
                        Exit For
                    End If
                Next

            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns the selected nodes into a new elevator group. The nodes are ordered by floor, one
    ''' Elevator is made per node with links to its neighbours, a two-way lift arc control joins
    ''' each pair of consecutive floors, and each elevator gets the others as associates. The group
    ''' goes in at the first free ID and the selection is cleared.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_CreateGroupRequested()
        If selectedNodes.Count < 2 Then
            MsgBox("You MUST select at LEAST two(2) nodes, one(1) per floor, to perform this action.")
            Exit Sub
        End If

        Dim txt1 As New List(Of String), usedFloors As New List(Of Integer)

        For Each EC As EllipseControl In selectedNodes
            usedFloors.Add(EC.FloorNumber)
        Next

        Dim selectedECs As New List(Of EllipseControl)


        ' Orders the selection by floor: each pass over selectedNodes takes nodes whose floor
        ' equals the lowest floor still in usedFloors. Example: picks on floors 3, 1, 2 sort to 1,
        ' 2, 3, and selectedECs ends with the floor 1, 2 and 3 nodes in that order.
        usedFloors.Sort()
        Do
            For Each EC As EllipseControl In selectedNodes
                If usedFloors(0) = EC.FloorNumber Then
                    txt1.Add(EC.TrueID)
                    selectedECs.Add(EC)
                    usedFloors.RemoveAt(0)
                    If usedFloors.Count = 0 Then Exit Do ' we've added the last TrueID, now get out
                End If

            Next

        Loop Until usedFloors.Count = 0    ' do the above stuff "until usedFloors is cleared"

        ' find the first free group ID and where to insert the new group
        Dim highestID As Integer = 0, insertAtIndex As Integer = -1
        ' Finds the first gap in the IDs, walking groups in list order. Example: IDs 0, 1, 3 give
        ' highestID 2 at index 2, so the new group gets ID 2 and goes before ID 3; IDs 0, 1, 2
        ' give ID 3 and an append. Inserting at the gap keeps the list ordered by ID, which this
        ' walk needs.
        For i As Integer = 0 To GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count - 1
            Dim localID As Integer = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(i).ID
            If localID - highestID > 0 Then
                insertAtIndex = i
                Exit For
            Else
                highestID = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(i).ID + 1
            End If
        Next

        Dim newVerticleLiftExGroup As New VerticalLiftEx
        newVerticleLiftExGroup.ID = highestID
        Dim newElevators As New List(Of Elevator)
        For i As Integer = 0 To selectedECs.Count - 1
            Dim sEC As EllipseControl = selectedECs(i)
            Dim tmpE As New Elevator
            tmpE.EllipseControlTrueId = sEC.TrueID
            ' The owner floor comes from the part of TrueID before the first dot, not from the
            ' control's FloorNumber, so a TrueID must start with a floor number.
            tmpE.OwnersFloorNumber = CInt(sEC.TrueID.Split("."c)(0))
            tmpE.OwnersNode = sEC.Node


            ' Each elevator records the floor of its neighbours in the sorted list and a new node
            ' copied from each: both for a middle stop, only the one above for the lowest, only
            ' the one below for the highest. Example: floors 1, 2, 3 give floor 2 the neighbours 1
            ' and 3.
            If i > 0 AndAlso i < selectedECs.Count - 1 Then         'not first, not last
                tmpE.AssocFloorNumbers.Add(selectedECs(i - 1).FloorNumber)
                tmpE.AssocFloorNumbers.Add(selectedECs(i + 1).FloorNumber)

                tmpE.AssocNodes.Add(New Node(selectedECs(i - 1).Node.X, selectedECs(i - 1).Node.Y, selectedECs(i - 1).FloorNumber))
                tmpE.AssocNodes(tmpE.AssocNodes.Count - 1).FloorNumber = selectedECs(i - 1).FloorNumber
                tmpE.AssocNodes.Add(New Node(selectedECs(i + 1).Node.X, selectedECs(i + 1).Node.Y, selectedECs(i + 1).FloorNumber))
                tmpE.AssocNodes(tmpE.AssocNodes.Count - 1).FloorNumber = selectedECs(i + 1).FloorNumber
            ElseIf i > 0 Then                                       'not first, is last
                tmpE.AssocFloorNumbers.Add(selectedECs(i - 1).FloorNumber)

                tmpE.AssocNodes.Add(New Node(selectedECs(i - 1).Node.X, selectedECs(i - 1).Node.Y, selectedECs(i - 1).FloorNumber))
                tmpE.AssocNodes(tmpE.AssocNodes.Count - 1).FloorNumber = selectedECs(i - 1).FloorNumber
            ElseIf i < selectedECs.Count - 1 Then                   'first, not last
                tmpE.AssocFloorNumbers.Add(selectedECs(i + 1).FloorNumber)

                tmpE.AssocNodes.Add(New Node(selectedECs(i + 1).Node.X, selectedECs(i + 1).Node.Y, selectedECs(i + 1).FloorNumber))
                tmpE.AssocNodes(tmpE.AssocNodes.Count - 1).FloorNumber = selectedECs(i + 1).FloorNumber
            End If

            ' The elevator takes the offset of its owner floor; with no matching FloorOffset its
            ' offset is left as the Elevator constructor set it.
            For Each offset As FloorOffset In FloorOffsets
                If offset.FloorNumber = tmpE.OwnersFloorNumber Then
                    tmpE.Offset = offset.offset
                    Exit For
                End If
            Next

            tmpE.TrueEllipseControl = sEC.TrueEllipseControl

            tmpE.Parent = newVerticleLiftExGroup
            newVerticleLiftExGroup.Elevators.Add(tmpE)

            ' One lift arc control per consecutive pair, always created two-way.
            If i < selectedECs.Count - 1 Then
                Dim tmpPoints As New PointCollection
                tmpPoints.Add(selectedECs(i).Point)
                tmpPoints.Add(selectedECs(i + 1).Point)
                Dim AC As ArcControl = AddArcControl(tmpPoints, Colors.Red, Colors.Red, True, selectedECs(i), selectedECs(i + 1))
                AC.IsElevator = True
            End If

            newElevators.Add(tmpE)

        Next
        ' Each elevator gets every other elevator of the group, not itself: n elevators give n - 1
        ' associates each.
        For Each L As Elevator In newElevators
            For Each T As Elevator In newElevators
                If L IsNot T Then L.AssocElevators.Add(T)
            Next
        Next

        ' Adding to ElevatorGroups raises CollectionChanged, which wires the new group's events.
        If insertAtIndex >= 0 Then
            GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Insert(insertAtIndex, newVerticleLiftExGroup)
        Else
            GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Add(newVerticleLiftExGroup)
        End If

        Elevator_ToolBox_ByRef_ClearSelection()
    End Sub

    ''' <summary>
    ''' Deselects each selected node, restoring the bound fill, and empties selectedNodes from the
    ''' end.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_ClearSelection()
        For i As Integer = selectedNodes.Count - 1 To 0 Step -1
            Dim dEC As EllipseControl = selectedNodes(i)
            dEC.Selected = False
            dEC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            selectedNodes.RemoveAt(i)
        Next
    End Sub

    Private Sub Elevator_Toolbox_ByRef_TypeChanged(sender As VerticalLiftEx)
    End Sub

    ''' <summary>
    ''' Copies the group's weight onto each of its lift arc controls, then schedules a new search so
    ''' a shown route reflects the weight.
    ''' </summary>
    Private Sub Elevator_Toolbox_ByRef_WeightChanged(sender As VerticalLiftEx)
        tmrFindPath.Stop()
        Dim cnt As Integer = 0
        For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
            Dim ac As ArcControl = ArcsPanel.Children(i)
            If ac.IsElevator Then
                ' An arc control belongs to the group when both its start and end TrueIDs match
                ' elevators of the group. The flags carry over between elevators, so start and end
                ' may match different ones. The handlers below use the same test, except
                ' ElevatorDeleted, which takes either end.
                Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                For Each el As Elevator In sender.Elevators
                    If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                    If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                    If IstartEC_Found AndAlso IEndEC_Found Then
                        cnt += 1
                        ac.Weight = sender.Weight

                        Exit For
                    End If
                Next

            End If
        Next

        Call DelayedFindPath()
    End Sub

    ''' <summary>
    ''' Handles removal of one elevator from a group. The deleted elevator is no longer in the
    ''' group, so every lift arc with either end on a remaining elevator is removed, unless both
    ''' ends are stops of another group. With one or no elevators left the group itself goes,
    ''' because a lift needs at least two floors. Otherwise the group is rebuilt from its remaining
    ''' elevators.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_ElevatorDeleted(sender As VerticalLiftEx)
        tmrFindPath.Stop()
        If sender.Elevators.Count <= 1 Then

            ' find/clear arc, which has BOTH EC.IDs (start & end)
            For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                Dim ac As ArcControl = ArcsPanel.Children(i)
                If ac.IsElevator Then
                    Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                    For Each el As Elevator In sender.Elevators
                        If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                        If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True

                        If (IstartEC_Found OrElse IEndEC_Found) AndAlso Not GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Any(Function(g) g IsNot sender AndAlso g.Elevators.Any(Function(x) x.EllipseControlTrueId = ac.EllipseEx_Start.TrueID) AndAlso g.Elevators.Any(Function(x) x.EllipseControlTrueId = ac.EllipseEx_End.TrueID)) Then
                            For Each a As Arc In ac.Arcs
                                Plotter.RemoveArc(a, True)
                            Next
                            ArcsPanel.Children.Remove(ac)
                            ' The control is gone, so the elevator loop stops; the outer loop runs
                            ' backwards so this removal does not skip a control.
                            Exit For
                        End If
                    Next
                End If
            Next

            ' find/clear elevator from buildings list
            GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Remove(sender)
            ClearHighlightedGroups()
        Else
            ' find/clear arc, which has BOTH EC.IDs (start & end)
            For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                Dim ac As ArcControl = ArcsPanel.Children(i)
                If ac.IsElevator Then
                    Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                    For Each el As Elevator In sender.Elevators
                        If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                        If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True

                        If (IstartEC_Found OrElse IEndEC_Found) AndAlso Not GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Any(Function(g) g IsNot sender AndAlso g.Elevators.Any(Function(x) x.EllipseControlTrueId = ac.EllipseEx_Start.TrueID) AndAlso g.Elevators.Any(Function(x) x.EllipseControlTrueId = ac.EllipseEx_End.TrueID)) Then
                            For Each a As Arc In ac.Arcs
                                Plotter.RemoveArc(a, True)
                            Next
                            ArcsPanel.Children.Remove(ac)
                            Exit For
                        End If
                    Next
                End If
            Next
            ' The group is removed before rebuilding, so the rebuilt group can take a freed ID as
            ' the first gap.
            GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Remove(sender)

            ' delete&readd
            selectedNodes.Clear()

            ' The node controls of the remaining elevators are selected by TrueID, and
            ' CreateGroupRequested then builds a new group object with fresh arcs and adds it,
            ' which wires it through CollectionChanged.
            For Each el As Elevator In sender.Elevators
                For Each ctrl_spot As EllipseControl In NodesPanel.Children
                    If ctrl_spot.TrueID = el.EllipseControlTrueId Then selectedNodes.Add(ctrl_spot) : Exit For
                Next
            Next
            Elevator_ToolBox_ByRef_CreateGroupRequested()

        End If

        DelayedFindPath()
    End Sub

    ''' <summary>
    ''' Removes each lift arc control whose two ends are stops of the group, with its graph arcs,
    ''' then the group itself. Highlights from a tree hover are cleared, and a search is scheduled
    ''' so a shown route stops using the lift.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_DeleteGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx)
        tmrFindPath.Stop()

        ' find/clear arc, which has BOTH EC.IDs (start & end)
        For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
            Dim ac As ArcControl = ArcsPanel.Children(i)
            If ac.IsElevator Then
                Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                For Each el As Elevator In SelectedVerticalLiftEx.Elevators
                    If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                    If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                    If IstartEC_Found AndAlso IEndEC_Found Then
                        For Each a As Arc In ac.Arcs
                            Plotter.RemoveArc(a, True)
                        Next
                        ArcsPanel.Children.Remove(ac)
                        Exit For
                    End If
                Next
            End If
        Next
        GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Remove(SelectedVerticalLiftEx)
        ClearHighlightedGroups()

        Call DelayedFindPath()
    End Sub

    ''' <summary>
    ''' Adjusts the group's lift arc controls to the new direction. Between Up and Down, each
    ''' control is reversed. To Both, a one-way control gets a reverse graph arc that copies its
    ''' weight, name, passability, accessibility and lift type. From Both to Up or Down, the control
    ''' becomes one-way: its reverse graph arc is removed and the direction is set.
    ''' </summary>
    Private Sub Elevator_Toolbox_ByRef_DirectionChanged(sender As VerticalLiftEx, oldValue As VerticalLiftDirections)
        tmrFindPath.Stop()

        If sender.Direction <> VerticalLiftDirections.Both AndAlso oldValue <> VerticalLiftDirections.Both Then

            ' find/clear arc, which has BOTH EC.IDs (start & end)
            For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                Dim ac As ArcControl = ArcsPanel.Children(i)
                If ac.IsElevator Then
                    Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                    For Each el As Elevator In sender.Elevators
                        If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                        If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True

                        If IstartEC_Found AndAlso IEndEC_Found Then
                            ac.ReverseDirection()
                            Exit For
                        End If
                    Next
                End If
            Next
        ElseIf sender.Direction = VerticalLiftDirections.Both Then
            Dim arcList As List(Of ArcControl) = ArcsPanel.Children.OfType(Of ArcControl)().Where(Function(ac) ac.IsElevator).ToList

            For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                Dim ac As ArcControl = ArcsPanel.Children(i)
                If ac.IsElevator Then
                    Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                    For Each el As Elevator In sender.Elevators
                        If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                        If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                        If IstartEC_Found AndAlso IEndEC_Found Then
                            If ac.Arcs.Count = 1 Then
                                ' The reverse arc swaps the start and end of the existing one; a
                                ' control that already has two arcs keeps them.
                                Dim X As Arc = Plotter.AddArc(ac.Arcs(0).EndNode, ac.Arcs(0).StartNode, ac.Weight, ac.DisplayName, True, False, ac.IsPassable, ac.IsAccessible)
                                X.LiftType = ac.Arcs(0).LiftType
                                ac.Arcs.Add(X)
                                X.ArcControl = ac
                            End If

                            ac.IsTwoWay = True
                            Exit For
                        End If
                    Next
                End If
            Next

        Else

            For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                Dim ac As ArcControl = ArcsPanel.Children(i)
                If ac.IsElevator Then
                    Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                    For Each el As Elevator In sender.Elevators
                        If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                        If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                        If IstartEC_Found AndAlso IEndEC_Found Then
                            ac.IsTwoWay = False
                            If Not ac.Arcs.Count = 1 Then
                                ' Remove bad arc so we'll be left with a good arc to create new/proper arc from
                                For iCnt As Integer = ac.Arcs.Count - 1 To 0 Step -1
                                    Dim ARx As Arc = ac.Arcs(iCnt)
                                    ' Removes the arc that neither starts at Point1 nor ends at
                                    ' Point2, which is the one running against the control's drawn
                                    ' direction; the forward arc stays.
                                    If ARx.StartNode.ToPoint <> ac.Point1 AndAlso ARx.EndNode.ToPoint <> ac.Point2 Then
                                        Plotter.RemoveArc(ARx, True)
                                        ac.Arcs.RemoveAt(iCnt)
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Each Exit For in this Select leaves the elevators loop, as the one
                            ' after End Select does for other values.
                            Select Case sender.Direction
                                Case VerticalLiftDirections.Down
                                    ac.SetDirectionDown()
                                    Exit For
                                Case VerticalLiftDirections.Up
                                    ac.SetDirectionUp()
                                    Exit For
                                Case Else
                            End Select

                            Exit For
                        End If
                    Next
                End If
            Next

        End If

        Call Me.DelayedFindPath()

    End Sub
    ''' <summary>
    ''' Handlers stop the timer before calling this, so each call starts a full 100 ms wait.
    ''' </summary>
    Private Sub DelayedFindPath()
        tmrFindPath.Interval = TimeSpan.FromMilliseconds(100)
        tmrFindPath.Start()
    End Sub
    ''' <summary>
    ''' Stopping first makes one start of the timer lead to one search.
    ''' </summary>
    Private Sub tmrFindPath_Tick(sender As Object, e As EventArgs) Handles tmrFindPath.Tick
        tmrFindPath.Stop()
        FindPath()
    End Sub

    ''' <summary>
    ''' Sets passability and its lasting value on each lift arc control of the group from newValue,
    ''' then schedules a search. The lasting value matters because FindPath resets IsPassable from
    ''' it before every search.
    ''' </summary>
    Private Sub Elevator_Toolbox_ByRef_IsDisabledChanged(sender As VerticalLiftEx, newValue As Boolean)
        ' Get each arc control belonging to this elevator group
        tmrFindPath.Stop()


        Dim cnt As Integer = 0
        For i As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1

            Dim ac As ArcControl = ArcsPanel.Children(i)
            If ac.IsElevator Then
                Dim IstartEC_Found As Boolean = False, IEndEC_Found As Boolean = False
                For Each el As Elevator In sender.Elevators
                    If ac.EllipseEx_Start.TrueID = el.EllipseControlTrueId Then IstartEC_Found = True
                    If ac.EllipseEx_End.TrueID = el.EllipseControlTrueId Then IEndEC_Found = True
                    If IstartEC_Found AndAlso IEndEC_Found Then
                        cnt += 1
                        ac.IsPassable = Not newValue
                        ac.IsPassable_TrueValue = ac.IsPassable
                        Exit For
                    End If
                Next

            End If

        Next

        DelayedFindPath()
    End Sub

    ''' <summary>
    ''' Replaces the group's lift arcs after its stops or direction changed. It first rebuilds the
    ''' old chain of stops ordered by floor, reversed if the old direction was Down, and removes the
    ''' control running from each stop to the next. Then it orders the stops again for the new
    ''' direction and adds a control for each consecutive pair: two-way for Both, one-way upward for
    ''' Up, downward for Down.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_UpdateGroupRequested(SelectedVerticalLiftEx As VerticalLiftEx, PrevDirection As VerticalLiftDirections)

        ' Go node by node & delete all arcs between elevator group of Prev nodes only

        ' create local copy of objects/nodes in prev order first!
        Dim usedFloors As New List(Of Integer)

        For Each el As Elevator In SelectedVerticalLiftEx.Elevators
            usedFloors.Add(el.OwnersFloorNumber)

        Next

        Dim selectedEx_List As New List(Of Elevator)


        usedFloors.Sort()
        Do
            For Each el As Elevator In SelectedVerticalLiftEx.Elevators
                If usedFloors(0) = el.OwnersFloorNumber Then
                    selectedEx_List.Add(el)
                    usedFloors.RemoveAt(0)
                    If usedFloors.Count = 0 Then Exit Do
                End If

            Next

        Loop Until usedFloors.Count = 0    ' do the above stuff "until usedFloors is cleared"

        ' A Down group's controls run from the higher floor to the lower, so the chain is reversed
        ' to match each control's start and end.
        If PrevDirection = VerticalLiftDirections.Down Then
            selectedEx_List.Reverse()
        End If

        Dim ACC As Integer = ArcsPanel.Children.Count
        For i As Integer = 0 To selectedEx_List.Count - 1
            ' Only the control running from stop i to stop i + 1 in exactly that direction is
            ' removed, one per pair.
            If i < SelectedVerticalLiftEx.Elevators.Count - 1 Then
                For idx As Integer = ArcsPanel.Children.Count - 1 To 0 Step -1
                    Dim ac As ArcControl = ArcsPanel.Children(idx)
                    If ac.IsElevator AndAlso ac.EllipseEx_Start.TrueID = selectedEx_List(i).EllipseControlTrueId AndAlso ac.EllipseEx_End.TrueID = selectedEx_List(i + 1).EllipseControlTrueId Then
                        For Each a As Arc In ac.Arcs
                            Plotter.RemoveArc(a, True)
                        Next

                        ArcsPanel.Children.Remove(ac)

                        Exit For
                    End If
                Next
            End If
        Next
        ACC = ArcsPanel.Children.Count

        usedFloors.Clear()
        For Each el As Elevator In SelectedVerticalLiftEx.Elevators
            usedFloors.Add(el.OwnersFloorNumber)

        Next

        selectedEx_List.Clear()

        usedFloors.Sort()

        For Each el As Elevator In SelectedVerticalLiftEx.Elevators
            If usedFloors(0) = el.OwnersFloorNumber Then
                selectedEx_List.Add(el)
                usedFloors.RemoveAt(0)
            End If

        Next

        ' get current direction of updated group

        Dim newDirectionBoolean As Boolean = True
        ' newDirectionBoolean is passed as AddArcControl's IsTwoWay, so it is True only for Both.
        If SelectedVerticalLiftEx.Direction = VerticalLiftDirections.Both Then
            newDirectionBoolean = True

        ElseIf SelectedVerticalLiftEx.Direction = VerticalLiftDirections.Down Then
            newDirectionBoolean = False
            selectedEx_List.Reverse()

        ElseIf SelectedVerticalLiftEx.Direction = VerticalLiftDirections.Up Then
            newDirectionBoolean = False ' defaults to next floor up

        End If

        For i As Integer = 0 To selectedEx_List.Count - 1
            If i < selectedEx_List.Count - 1 Then
                Dim EC_start As EllipseControl = ElevatorToEllipseControl(selectedEx_List(i))
                Dim EC_end As EllipseControl = ElevatorToEllipseControl(selectedEx_List(i + 1))


                ' A pair with a stop whose node control cannot be found gets no arc.
                If IsNothing(EC_start) OrElse IsNothing(EC_end) Then Continue For

                Dim p As New PointCollection
                p.Add(EC_start.Point)
                p.Add(EC_end.Point)

                Dim ac As ArcControl = AddArcControl(p, Colors.Red, Colors.Red, newDirectionBoolean, EC_start, EC_end)
                If IsNothing(ac) Then Continue For
                ' New controls take their passability, and its lasting value, from the group's
                ' disabled state.
                ac.IsPassable = Not SelectedVerticalLiftEx.IsDisabled
                ac.IsPassable_TrueValue = ac.IsPassable

                ac.IsElevator = True

            End If

        Next
    End Sub


    ''' <summary>
    ''' Finds the node control of an elevator by TrueID, then by the graph node at the owner node's
    ''' coordinates; returns Nothing if neither matches.
    ''' </summary>
    Private Function ElevatorToEllipseControl(e As Elevator) As EllipseControl
        For Each ec As EllipseControl In NodesPanel.Children
            If ec.TrueID = e.EllipseControlTrueId Then Return ec
        Next

        Dim sibling As Node = Plotter.getNode(e.OwnersNode.X.ToString, e.OwnersNode.Y.ToString)
        For Each ec As EllipseControl In NodesPanel.Children
            If ec.Node.Equals(sibling) Then Return ec
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Turning route testing off clears both ends, hides the flags, the route and the directions
    ''' button, and restores the normal cursor; turning it on sets the route cursor and shows the
    ''' directions button. A Nothing value takes the second branch, since Not Nothing is Nothing and
    ''' If treats that as False.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_TestPathCheckedChanged(IsChecked As Boolean?)
        If Not IsChecked Then
            sFlag.Visibility = Visibility.Hidden
            eFlag.Visibility = Visibility.Hidden
            NDepart = Nothing
            NArrivee = Nothing
            HidePath()
            GlobalFunctions.ToolBoxCursorHelper(False) = "Revert"
            btnTxtDirections.Visibility = Visibility.Collapsed
        Else
            GlobalFunctions.ToolBoxCursorHelper(False) = "RouteTestTool"
            btnTxtDirections.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Highlights the node controls of the hovered tree item: every stop for a group, one node for
    ''' a single elevator. Each stop's node is found in Plotter by coordinates, or as the closest
    ''' node when none sits exactly there. Any earlier highlight is cleared first.
    ''' </summary>
    Private Sub TreeViewItem_MouseIn(sender As Object)
        ClearHighlightedGroups()

        If TypeOf sender.DataContext Is VerticalLiftEx Then
            Dim selectedGroup As VerticalLiftEx = sender.DataContext


            For Each Ex As Elevator In selectedGroup.Elevators
                Dim tmpNode As Node = Plotter.getNode(Ex.OwnersNode.X.ToString, Ex.OwnersNode.Y.ToString)
                If IsNothing(tmpNode) Then
                    Dim dist As Double = -1
                    tmpNode = Plotter.ClosestNode(Ex.OwnersNode.X, Ex.OwnersNode.Y, 0, dist, True)
                    If IsNothing(tmpNode) Then
                    End If
                End If
                For Each EC As EllipseControl In NodesPanel.Children
                    ' The Contains check stops two stops that resolve to the same node from adding
                    ' it twice.
                    If EC.Node.Equals(tmpNode) AndAlso Not highlightedNodes.Contains(EC) Then
                        EC.Fill = Brushes.Red
                        EC.Selected = True
                        highlightedNodes.Add(EC)
                        Exit For
                    End If
                Next
            Next

        Else
            Dim selectedGroup As Elevator = sender.DataContext
            Dim tmpNode As Node = Plotter.getNode(selectedGroup.OwnersNode.X.ToString, selectedGroup.OwnersNode.Y.ToString)
            If IsNothing(tmpNode) Then
                Dim dist As Double = -1
                tmpNode = Plotter.ClosestNode(selectedGroup.OwnersNode.X, selectedGroup.OwnersNode.Y, 0, dist, True)
                If Not IsNothing(tmpNode) Then
                    Dim closestId = tmpNode.ID
                    Dim trueId = selectedGroup.EllipseControlTrueId
                End If
            End If
            For Each EC As EllipseControl In NodesPanel.Children
                If EC.Node.Equals(tmpNode) Then
                    EC.Fill = Brushes.Red
                    EC.Selected = True
                    highlightedNodes.Add(EC)
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub TreeViewItem_MouseOut(sender As Object)
        ClearHighlightedGroups()
    End Sub

    ''' <summary>
    ''' Empties highlightedNodes, restoring the bound fill only for nodes that are not also
    ''' selected, so a selected node stays red after the hover ends.
    ''' </summary>
    Private Sub ClearHighlightedGroups()
        For i As Integer = highlightedNodes.Count - 1 To 0 Step -1
            Dim EC As EllipseControl = highlightedNodes(i)
            If Not selectedNodes.Contains(EC) Then
                EC.Selected = False
                EC.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            End If
            highlightedNodes.RemoveAt(i)
        Next
    End Sub

    Private Sub Elevator_ToolBox_ByRef_TreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
    End Sub

    ''' <summary>
    ''' ZoomReset toggles: from Fill mode it goes to original size, from any other mode to fill.
    ''' Other action strings do nothing.
    ''' </summary>
    Private Sub Elevator_ToolBox_ByRef_ZoomChanged(ZoomAction As String)
        Select Case ZoomAction
            Case "ZoomIn"
                ZoomIn()
            Case "ZoomOut"
                ZoomOut()
            Case "ZoomReset"
                If ZoomControl1.Mode = ZoomControlModes.Fill Then
                    ZoomControl1.ZoomToOriginal()
                Else
                    ZoomControl1.ZoomToFill()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Wires the events of each added group. Removing before adding leaves one subscription, so
    ''' calls that pass groups already wired, such as the one from IsVisibleChanged with the whole
    ''' list, add nothing twice.
    ''' </summary>
    Private Sub ElevatorGroups_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        If Not IsNothing(e.NewItems) AndAlso e.NewItems.Count > 0 Then
            For Each vle As VerticalLiftEx In e.NewItems

                RemoveHandler vle.DeleteRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested
                AddHandler vle.DeleteRequested, AddressOf Elevator_ToolBox_ByRef_DeleteGroupRequested

                RemoveHandler vle.ElevatorDeleted, AddressOf Elevator_ToolBox_ByRef_ElevatorDeleted
                AddHandler vle.ElevatorDeleted, AddressOf Elevator_ToolBox_ByRef_ElevatorDeleted

                RemoveHandler vle.DirectionChanged, AddressOf Elevator_Toolbox_ByRef_DirectionChanged
                AddHandler vle.DirectionChanged, AddressOf Elevator_Toolbox_ByRef_DirectionChanged

                RemoveHandler vle.IsDisabledChanged, AddressOf Elevator_Toolbox_ByRef_IsDisabledChanged
                AddHandler vle.IsDisabledChanged, AddressOf Elevator_Toolbox_ByRef_IsDisabledChanged

                RemoveHandler vle.TypeChanged, AddressOf Elevator_Toolbox_ByRef_TypeChanged
                AddHandler vle.TypeChanged, AddressOf Elevator_Toolbox_ByRef_TypeChanged

                RemoveHandler vle.WeightChanged, AddressOf Elevator_Toolbox_ByRef_WeightChanged
                AddHandler vle.WeightChanged, AddressOf Elevator_Toolbox_ByRef_WeightChanged
            Next
        End If
    End Sub
    ''' <summary>
    ''' ZoomDir stays set while GlobalFunctions.DoEvents runs, so scroll events handled during the
    ''' zoom are not turned back into translation; it is cleared afterwards.
    ''' </summary>
    Public Sub ZoomIn()
        ZoomDir = "In"
        ZoomControl1.ZoomIn()
        GlobalFunctions.DoEvents()
        ZoomDir = ""
    End Sub
    Public Sub ZoomOut()
        ZoomDir = "Out"
        ZoomControl1.ZoomOut()
        GlobalFunctions.DoEvents()
        ZoomDir = ""
    End Sub


    ''' <summary>
    ''' Clears ZoomDir when an animated zoom ends, including zooms started by Ctrl+wheel, which set
    ''' it without clearing it.
    ''' </summary>
    Private Sub ZoomControl1_ZoomAnimationFinished() Handles ZoomControl1.ZoomAnimationFinished
        ZoomDir = ""
    End Sub


    ''' <summary>
    ''' Routes collected by the latest FindPath, each with its cost; the list is cleared at the
    ''' start of every search.
    ''' </summary>
    Private FoundPaths As New List(Of ValidPath)
    Private UsedBrushes As New List(Of SolidColorBrush)

    ''' <summary>
    ''' Shows the cost of the route stored in the clicked arc control's Tag. Marking the event
    ''' handled keeps the click from reaching the nodes and handlers below.
    ''' </summary>
    Private Sub myPolyline_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True

        Dim currentPath As ValidPath = CType(sender.Tag, ValidPath)

        For Each NA As Node In currentPath.Chemin
        Next

        Xceed.Wpf.Toolkit.MessageBox.Show("This Path Cost = " & currentPath.Cost, "Clicked Path's Cost")


    End Sub

End Class
