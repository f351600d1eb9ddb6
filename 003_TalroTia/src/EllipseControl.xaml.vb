' A WPF control for one node on a floor plan. It holds the node's top-left X/Y and its centre
' Point, its routing flags (waypoint, passable, accessible, kiosk, entrance,
' elevator/stairs/escalator), its POI category, its departments and groups, and the ArcControls
' attached to it. Most edits raise IsSavedChanged(False) through a global gate, and several are
' copied onto the attached Node. The X and Y setters rebuild Point as top-left plus half the
' global NodeSize, and Width/Height changes move X/Y so the centre stays put. The constructor
' subscribes to the global active-POI-list event; IsDeleted and DisposeOfEllipseControl undo that.
Imports PolygonImageLib
Imports System.Windows

Imports System.ComponentModel

Partial Public Class EllipseControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Stores a reference to another EllipseControl (default Nothing); this file only reads and
    ''' writes it through the TrueEllipseControl wrapper.
    ''' </summary>
    Public Shared TrueEllipseControlProperty As DependencyProperty = DependencyProperty.Register("TrueEllipseControl", GetType(EllipseControl), GetType(EllipseControl), New UIPropertyMetadata(Nothing))

    ''' <summary>
    ''' Raised by the OnDelete command with this control as sender; the control does not remove
    ''' itself, so listeners must do the removal.
    ''' </summary>
    Public Event DeleteRequested(ByVal sender As EllipseControl)

#Region "Commands"
    Private _OnDelete As RelayCommand
    ''' <summary>
    ''' Builds the RelayCommand on first access and caches it, so every binding shares one command
    ''' instance whose CanExecute is always True.
    ''' </summary>
    Public ReadOnly Property OnDelete As System.Windows.Input.ICommand
        Get
            If _OnDelete Is Nothing Then
                _OnDelete = New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)
            End If

            Return _OnDelete
        End Get
    End Property
#End Region

    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function
    Private Sub OnDeleteExecute()
        RaiseEvent DeleteRequested(Me)
    End Sub


    Public Property TrueEllipseControl() As EllipseControl
        Get
            Return DirectCast(GetValue(TrueEllipseControlProperty), EllipseControl)
        End Get
        Set(ByVal value As EllipseControl)
            SetValue(TrueEllipseControlProperty, value)
        End Set
    End Property

    Public Event PointXChanged(ByVal NewVal As Double)
    Public Event PointYChanged(ByVal NewVal As Double)
    Public Event PointChanged(ByVal NewVal As Point)

    ''' <summary>
    ''' Lists and combo boxes show the display name when one is set, otherwise the centre Point's
    ''' text form, e.g. "110,60".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not String.IsNullOrEmpty(DisplayName) Then
            Return DisplayName
        Else
            Return Point.ToString()
        End If
    End Function

    Private _IsDeleted As Boolean = False
    ''' <summary>
    ''' The handler on the global active-POI-list event is only touched when the value actually
    ''' flips. True detaches it and False re-attaches it. Because the constructor already subscribed
    ''' and the field starts False, this check keeps the handler from being attached twice.
    ''' </summary>
    Public Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted <> value Then
                If value Then
                    RemoveHandler GlobalFunctions.GlobalEventThingy.ActivePoiListChanged, AddressOf GlobalEvents_Instance_ActivePoiListChanged
                Else
                    AddHandler GlobalFunctions.GlobalEventThingy.ActivePoiListChanged, AddressOf GlobalEvents_Instance_ActivePoiListChanged
                End If
            End If
            _IsDeleted = value
        End Set
    End Property

    ''' <summary>
    ''' Lets XAML bind to the shared global display settings through this control.
    ''' </summary>
    Public ReadOnly Property RoutedDisplaySettings As DisplaySettings
        Get
            Return GlobalFunctions.GlobalDisplaySettings
        End Get
    End Property

    Public AssocArcControlPoints As New System.Collections.Generic.List(Of Point)

    Public Node As Node

    Public Plotter As Graph

    ''' <summary>
    ''' _x/_y hold the centre of the node, not its top-left corner: the X and Y setters store
    ''' left/top plus NodeSize/2, and OnPropertyChanged reads them to re-centre after a size change.
    ''' </summary>
    Private _x As Double = 0
    Private _y As Double = 0

    Public TrueID As String = ""

    ''' <summary>
    ''' Starts at -100, like FloorNumber's default, so an unassigned control reports ID "-100.-100".
    ''' </summary>
    Private _ChildID As Integer = -100


    Public MyNodeIconControl As NodeIconControl = Nothing

    ''' <summary>
    ''' Declared WithEvents so any add or remove re-runs UpdateIsIntersectionStatus through the
    ''' CollectionChanged handler below.
    ''' </summary>
    Public WithEvents ArcControls As New ObjectModel.ObservableCollection(Of ArcControl)

    Private Sub ArcControls_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles ArcControls.CollectionChanged

        UpdateIsIntersectionStatus()
    End Sub

    ''' <summary>
    ''' Counts only arcs whose IsDeleted is False and marks an intersection when more than one is
    ''' live. Example: three arcs with two deleted gives 1, so IsIntersection is False. It runs
    ''' automatically only on collection changes; flipping an arc's IsDeleted later needs an
    ''' explicit call.
    ''' </summary>
    Public Sub UpdateIsIntersectionStatus()
        If ArcControls.Count > 1 Then
            Dim activeCount = 0
            For Each ac In ArcControls
                If Not ac.IsDeleted Then
                    activeCount += 1
                End If
            Next
            IsIntersection = activeCount > 1
        Else
            IsIntersection = False
        End If
    End Sub

    ''' <summary>
    ''' The setter pushes the recomputed "floor.child" ID into Node when one is attached; changing
    ''' FloorNumber alone does not update Node.ID.
    ''' </summary>
    Public Property ChildID As Integer
        Get
            Return _ChildID
        End Get
        Set(value As Integer)
            _ChildID = value
            If Not IsNothing(Node) Then
                Node.ID = ID
            End If
        End Set
    End Property

    ''' <summary>
    ''' Combines floor and child numbers, e.g. FloorNumber 2 and ChildID 15 give "2.15".
    ''' </summary>
    Public ReadOnly Property ID As String
        Get
            Return FloorNumber & "." & ChildID
        End Get
    End Property

    Public _Description As String = ""
    ''' <summary>
    ''' Marks the node unsaved only when the text actually differs, so rewriting the same
    ''' description stays silent.
    ''' </summary>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            If Not _Description = value Then
                _Description = value

                RaiseEventIsSavedChanged(False)
            End If
        End Set
    End Property

    Private _IsElevator As Boolean? = False
    Public Property IsElevator As Boolean?
        Get
            Return _IsElevator
        End Get
        Set(value As Boolean?)
            If _IsElevator <> value Then
                _IsElevator = value
                RaiseEventIsSavedChanged(False)
            End If
        End Set
    End Property

    Private _IsStaircase As Boolean? = False
    Public Property IsStaircase As Boolean?
        Get
            Return _IsStaircase
        End Get
        Set(value As Boolean?)
            If _IsStaircase <> value Then
                _IsStaircase = value
                RaiseEventIsSavedChanged(False)
            End If
        End Set
    End Property

    Private _IsEscalator As Boolean? = False
    Public Property IsEscalator As Boolean?
        Get
            Return _IsEscalator
        End Get
        Set(value As Boolean?)
            If _IsEscalator <> value Then
                _IsEscalator = value
                RaiseEventIsSavedChanged(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when any of the three nullable flags is True; Nothing counts as not set. Assigning
    ''' False clears all three, while assigning True does nothing because no specific kind can be
    ''' chosen from it.
    ''' </summary>
    Public Property IsVerticalLift As Boolean
        Get
            If IsElevator = True OrElse IsStaircase = True OrElse IsEscalator = True Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not value Then
                IsElevator = False
                IsStaircase = False
                IsEscalator = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' The constructor attaches CollectionChanged handlers to the instances created here, so only
    ''' edits to these instances mark the node unsaved and raise DepartmentsChanged/GroupsChanged.
    ''' </summary>
    Public Property Departments As ObjectModel.ObservableCollection(Of DepartmentGroup) = New ObjectModel.ObservableCollection(Of DepartmentGroup)
    Public Property Groups As ObjectModel.ObservableCollection(Of DepartmentGroup) = New ObjectModel.ObservableCollection(Of DepartmentGroup)

    Public Event IsKioskChanged()
    Public Event IsWayPointChanged()
    Public Event IsPassableChange()
    Public Event IsAccessibleChanged()
    Public Event PoiChanged()
    Public Event DepartmentsChanged()
    Public Event GroupsChanged()
    Public Event IsSavedChanged(ByVal IsSaved As Boolean)

    Private Enum EventNames
        IsKioskChanged
        IsWayPointChanged
        IsPassableChange
        IsAccessibleChanged
        PoiChanged
        DepartmentsChanged
        GroupsChanged
    End Enum

    Private Sub RaiseEventByName(ByVal EventName As EventNames)

    End Sub

    ''' <summary>
    ''' Wraps every group name followed by ", " in braces, e.g. groups A and B give "{A, B, }" and
    ''' no groups give "{}".
    ''' </summary>
    Public ReadOnly Property GroupsString As String
        Get
            Dim grps As String = ""

            For Each g In Groups
                grps &= g.Name & ", "
            Next

            Return "{" & grps & "}"
        End Get
    End Property

    Public ReadOnly Property DepartmentsString As String
        Get
            Dim depts As String = ""

            For Each d In Departments
                depts &= d.Name & ", "
            Next

            Return "{" & depts & "}"
        End Get
    End Property

    ''' <summary>
    ''' Single gate for every unsaved notification: while
    ''' GlobalFunctions.DoMonitorBuildingFloorChanges is False, edits change state but listeners
    ''' hear nothing.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(ByVal Saved As Boolean)
        If GlobalFunctions.DoMonitorBuildingFloorChanges Then
            RaiseEvent IsSavedChanged(Saved)
        End If
    End Sub

    Public Property IsSaved() As Boolean
        Get
            Return CBool(Me.GetValue(IsSavedProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsSavedProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default False. The callback forwards only transitions to False; setting IsSaved to True
    ''' raises no event.
    ''' </summary>
    Public Shared IsSavedProperty As DependencyProperty = DependencyProperty.Register("IsSaved", GetType(Boolean), GetType(EllipseControl), New PropertyMetadata(CBool(False), AddressOf IsSaved_Changed))
    Private Shared Sub IsSaved_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If e.NewValue = False Then
            ec.RaiseEventIsSavedChanged(False)
        End If
    End Sub

    Public Property Hidden() As Boolean
        Get
            Return CBool(Me.GetValue(HiddenProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(HiddenProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default False, with Hidden_Changed switching the control's visibility.
    ''' </summary>
    Public Shared HiddenProperty As DependencyProperty = DependencyProperty.Register("Hidden", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(False), AddressOf Hidden_Changed))
    ''' <summary>
    ''' True writes a local Hidden over any Visibility binding. False does not restore an earlier
    ''' value; it rebinds Visibility to NodeVisibility on the global display settings, so the global
    ''' setting decides again.
    ''' </summary>
    Private Shared Sub Hidden_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If e.NewValue Then
            ec.Visibility = Visibility.Hidden
        Else
            Dim binding As New Data.Binding("NodeVisibility")
            binding.Source = GlobalFunctions.GlobalDisplaySettings
            ec.SetBinding(EllipseControl.VisibilityProperty, binding)
        End If

    End Sub

    Public Property IsBuildingEntrance() As Boolean
        Get
            Return CBool(Me.GetValue(IsBuildingEntranceProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsBuildingEntranceProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Any change to the entrance flag marks the node unsaved and has no other side effect here.
    ''' </summary>
    Public Shared IsBuildingEntranceProperty As DependencyProperty = DependencyProperty.Register("IsBuildingEntrance", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(False), AddressOf IsBuildingEntrance_Changed))
    Private Shared Sub IsBuildingEntrance_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        ec.RaiseEventIsSavedChanged(False)
    End Sub

    Public Property IsKiosk() As Boolean?
        Get
            Return CType(Me.GetValue(IsKioskProperty), Boolean?)
        End Get
        Set(ByVal value As Boolean?)
            Me.SetValue(IsKioskProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Typed Boolean? to suit three-state check boxes, with a boxed False default; the callback
    ''' only marks the node unsaved.
    ''' </summary>
    Public Shared IsKioskProperty As DependencyProperty = DependencyProperty.Register("IsKiosk", GetType(Boolean?), GetType(EllipseControl), New UIPropertyMetadata(CBool(False), AddressOf IsKiosk_Changed))
    Private Shared Sub IsKiosk_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        ec.RaiseEventByName(EventNames.IsKioskChanged)
        ec.RaiseEventIsSavedChanged(False)

    End Sub

    Public Property IsWayPoint() As Boolean
        Get
            Return CBool(Me.GetValue(IsWayPointProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsWayPointProperty, value)
        End Set
    End Property
    Public Shared IsWayPointProperty As DependencyProperty = DependencyProperty.Register("IsWayPoint", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(False), AddressOf IsWayPoint_Changed))
    ''' <summary>
    ''' Keeps destination counters on the selected building and floor in step with the flag, but
    ''' only when a building is selected. With MaxDests above 0 and a project loaded, going over the
    ''' limit resets the flag. Example: MaxDests 10 and building DestCount 10 become 11, which is
    ''' over 10, so a warning shows and IsWayPoint is set False. That re-enters this callback with
    ''' False and brings the counts back to 10.
    ''' </summary>
    Private Shared Sub IsWayPoint_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
            If e.NewValue = True Then
                GlobalFunctions.CurrentlySelectedBuilding.DestCount += 1
                If Not IsNothing(GlobalFunctions.CurrentlySelectedFloor) Then
                    GlobalFunctions.CurrentlySelectedFloor.DestCount += 1
                End If
                ' A MaxDests of 0 or less means the building has no destination limit.
                If GlobalFunctions.CurrentProjectData.MaxDests > 0 Then
                    If GlobalFunctions.CurrentProjectData.IsProjectLoaded AndAlso GlobalFunctions.CurrentlySelectedBuilding.DestCount > GlobalFunctions.CurrentProjectData.MaxDests Then
                        MessageBox.Show("You have used all of your allowed destinations for this building.", "Unable To Set As Destination!", MessageBoxButton.OK, MessageBoxImage.Warning)
                        ec.IsWayPoint = False
                    End If
                End If
            Else
                GlobalFunctions.CurrentlySelectedBuilding.DestCount -= 1
                If Not IsNothing(GlobalFunctions.CurrentlySelectedFloor) Then
                    GlobalFunctions.CurrentlySelectedFloor.DestCount -= 1
                End If
            End If
        End If

        ec.RaiseEventByName(EventNames.IsWayPointChanged)
        ec.RaiseEventIsSavedChanged(False)

    End Sub

    Public Property ToolTipText() As String
        Get
            Return CStr(Me.GetValue(ToolTipTextProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(ToolTipTextProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The callback turns the tooltip on only for non-empty text, so clearing the text hides the
    ''' tooltip entirely.
    ''' </summary>
    Public Shared ToolTipTextProperty As DependencyProperty = DependencyProperty.Register("ToolTipText", GetType(String), GetType(EllipseControl), New UIPropertyMetadata(CStr(String.Empty), AddressOf ToolTipText_Changed))
    Private Shared Sub ToolTipText_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If String.IsNullOrEmpty(CStr(e.NewValue)) Then
            ToolTipService.SetIsEnabled(ec, False)
        Else
            ToolTipService.SetIsEnabled(ec, True)
        End If
    End Sub

    Public Property IsPassable() As Boolean
        Get
            Return CBool(Me.GetValue(IsPassableProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsPassableProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default True. The callback copies the value to Node.Passable and rebuilds the tooltip with
    ''' the new value.
    ''' </summary>
    Public Shared IsPassableProperty As DependencyProperty = DependencyProperty.Register("IsPassable", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(True), AddressOf IsPassable_Changed))
    Private Shared Sub IsPassable_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If Not IsNothing(ec.Node) Then
            ec.Node.Passable = e.NewValue
        End If

        ec.RaiseEventByName(EventNames.IsPassableChange)
        ec.RaiseEventIsSavedChanged(False)

        ' The tooltip is the display name on its own line, if any, then the passable state, e.g.
        ' "Lobby" CRLF "IsPassable = False".
        ec.ToolTipText = IIf(String.IsNullOrEmpty(ec.DisplayName), "", ec.DisplayName & vbCrLf) & "IsPassable = " & e.NewValue.ToString()

    End Sub

    Public Property IsAccessible() As Boolean
        Get
            Return CBool(Me.GetValue(IsAccessibleProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsAccessibleProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default True; the change is also mirrored to Node.isAccessible in OnPropertyChanged.
    ''' </summary>
    Public Shared IsAccessibleProperty As DependencyProperty = DependencyProperty.Register("IsAccessible", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(True), AddressOf IsAccessible_Changed))
    Private Shared Sub IsAccessible_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        ec.RaiseEventByName(EventNames.IsAccessibleChanged)
        ec.RaiseEventIsSavedChanged(False)

    End Sub

    Public Property DisplayName() As String
        Get
            Return CStr(Me.GetValue(DisplayNameProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(DisplayNameProperty, value)
        End Set
    End Property
    Public Shared DisplayNameProperty As DependencyProperty = DependencyProperty.Register("DisplayName", GetType(String), GetType(EllipseControl), New UIPropertyMetadata(CStr(String.Empty), AddressOf DisplayName_Changed))
    ''' <summary>
    ''' Copies the new name into Node.roomNumber and rebuilds the tooltip with the current
    ''' IsPassable. With an empty name the tooltip is just "IsPassable = True".
    ''' </summary>
    Private Shared Sub DisplayName_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If Not IsNothing(ec.Node) Then
            ec.Node.roomNumber = e.NewValue
        End If

        ec.RaiseEventIsSavedChanged(False)

        ec.ToolTipText = IIf(String.IsNullOrEmpty(CStr(e.NewValue)), "", e.NewValue & vbCrLf) & "IsPassable = " & ec.IsPassable.ToString()

    End Sub

    Public Property FloorNumber() As Integer
        Get
            Return CInt(Me.GetValue(FloorNumberProperty))
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(FloorNumberProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default -100 with no callback, so the ID and ParentFloor text change with it but the Node is
    ''' not told.
    ''' </summary>
    Public Shared FloorNumberProperty As DependencyProperty = DependencyProperty.Register("FloorNumber", GetType(Integer), GetType(EllipseControl), New PropertyMetadata(-100))

    ''' <summary>
    ''' Scale factor the XAML presumably reads. A NaN value is stored as 0, and only the Selected
    ''' setter writes it.
    ''' </summary>
    Private Property ellipseCtlSizePerc() As Double
        Get
            Return CDbl(Me.GetValue(ellipseCtlSizePercProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(ellipseCtlSizePercProperty, If(Double.IsNaN(value), 0, value))
        End Set
    End Property
    Public Shared ellipseCtlSizePercProperty As DependencyProperty = DependencyProperty.Register("ellipseCtlSizePerc", GetType(Double), GetType(EllipseControl), New UIPropertyMetadata(CDbl(1)))


    ''' <summary>
    ''' Ignores Nothing and arcs already present, so each arc appears at most once; every real add
    ''' re-runs the intersection count.
    ''' </summary>
    Public Sub AddArcControl(ByVal ac As ArcControl)
        If Not IsNothing(ac) AndAlso Not ArcControls.Contains(ac) Then
            ArcControls.Add(ac)
        End If
    End Sub

    ''' <summary>
    ''' Removes only an arc that is present; each real removal re-runs the intersection count.
    ''' </summary>
    Public Sub RemoveArcControl(ByVal ac As ArcControl)
        If Not IsNothing(ac) AndAlso ArcControls.Contains(ac) Then
            ArcControls.Remove(ac)
        End If
    End Sub

    ''' <summary>
    ''' Copies the centre Point, not the top-left X/Y, into the Node and keeps the Node's own Z. It
    ''' returns False only when no Node is attached.
    ''' </summary>
    Public Function UpdateNodePos() As Boolean
        If IsNothing(Node) Then Return False
        Node.ChangeXYZ(Point.X, Point.Y, Node.Z)
        Return True
    End Function

    ''' <summary>
    ''' Holds the left coordinate. The setter stores NaN as 0, sets the centre to left plus
    ''' NodeSize/2 and rebuilds Point with the last known centre Y. Example: X = 100 with NodeSize
    ''' 20 gives _x = 110. Set both X and Y before relying on Point, because _y starts at 0.
    ''' </summary>
    Public Property X() As Double
        Get
            Return CDbl(Me.GetValue(XProperty))
        End Get
        Set(ByVal value As Double)

            SetValue(XProperty, If(Double.IsNaN(value), 0, value))

            _x = X + GlobalFunctions.GlobalDisplaySettings.NodeSize / 2

            Point = New Point(_x, _y)

        End Set
    End Property
    ''' <summary>
    ''' X_Changed raises PointXChanged with the stored left value, not the centre.
    ''' </summary>
    Public Shared XProperty As DependencyProperty = DependencyProperty.Register("X", GetType(Double), GetType(EllipseControl), New UIPropertyMetadata(CDbl(0), AddressOf X_Changed))
    Private Shared Sub X_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)
        ec.RaiseEvent_PointXChanged(e.NewValue)

    End Sub
    Private Sub RaiseEvent_PointXChanged(ByVal v As Double)
        RaiseEvent PointXChanged(v)
    End Sub

    ''' <summary>
    ''' Mirrors X for the vertical axis: Y = 50 with NodeSize 20 gives _y = 60 and a Point of (_x,
    ''' 60).
    ''' </summary>
    Public Property Y() As Double
        Get
            Return CDbl(Me.GetValue(YProperty))
        End Get
        Set(ByVal value As Double)

            SetValue(YProperty, If(Double.IsNaN(value), 0, value))

            _y = Y + GlobalFunctions.GlobalDisplaySettings.NodeSize / 2

            Point = New Point(_x, _y)

        End Set
    End Property
    Public Shared YProperty As DependencyProperty = DependencyProperty.Register("Y", GetType(Double), GetType(EllipseControl), New UIPropertyMetadata(CDbl(0), AddressOf Y_Changed))
    Private Shared Sub Y_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)
        ec.RaiseEvent_PointYChanged(e.NewValue)

    End Sub
    Private Sub RaiseEvent_PointYChanged(ByVal v As Double)
        RaiseEvent PointYChanged(v)
    End Sub

    ''' <summary>
    ''' Points with a NaN coordinate are dropped, so Point keeps its previous value.
    ''' </summary>
    Public Property Point() As Point
        Get
            Return CType(Me.GetValue(PointProperty), Point)
        End Get
        Set(ByVal value As Point)
            If Double.IsNaN(value.X) OrElse Double.IsNaN(value.Y) Then
                Dim stop1 = ""
            Else
                SetValue(PointProperty, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No default is given, so Point starts at (0,0). Each change raises PointChanged and marks the
    ''' node unsaved.
    ''' </summary>
    Public Shared PointProperty As DependencyProperty = DependencyProperty.Register("Point", GetType(Point), GetType(EllipseControl), New UIPropertyMetadata(AddressOf Point_Changed))
    Private Shared Sub Point_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        ec.RaiseEvent_PointChanged(e.NewValue)
        ec.RaiseEventIsSavedChanged(False)

    End Sub
    Private Sub RaiseEvent_PointChanged(ByVal v As Point)
        RaiseEvent PointChanged(v)
    End Sub

    ''' <summary>
    ''' Shrinking to half size and centering CircleStar happen only through this CLR setter; a
    ''' binding or a direct SetValue on SelectedProperty changes the flag without that visual
    ''' change.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return CBool(Me.GetValue(SelectedProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(SelectedProperty, value)

            If value Then
                ellipseCtlSizePerc = 0.5
                CircleStar.VerticalAlignment = System.Windows.VerticalAlignment.Center
            Else
                ellipseCtlSizePerc = 1
                CircleStar.VerticalAlignment = System.Windows.VerticalAlignment.Top
            End If
        End Set
    End Property
    Public Shared SelectedProperty As DependencyProperty = DependencyProperty.Register("Selected", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(False)))

    Public Property PoiCategoryName() As String
        Get
            Return CStr(Me.GetValue(PoiCategoryNameProperty))
        End Get
        Set(ByVal value As String)
            Me.SetValue(PoiCategoryNameProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default "". The callback looks the category up in the first active POI list and assigns the
    ''' matching POI.
    ''' </summary>
    Public Shared PoiCategoryNameProperty As DependencyProperty = DependencyProperty.Register("PoiCategoryName", GetType(String), GetType(EllipseControl), New UIPropertyMetadata(CStr(""), AddressOf PoiCategoryName_Changed))
    Private Shared Sub PoiCategoryName_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        If Not IsNothing(PoiLists) AndAlso PoiLists.Count > 0 Then
            ' The (0) index yields the first match or Nothing. When no POI in the active list has
            ' the category, Poi becomes Nothing. If Poi was set before, Poi_Changed then clears
            ' the category again. This lookup compares case-sensitively.
            Dim activeList = PoiLists.Where(Function(pl) pl.IsActive = True)(0)
            If Not IsNothing(activeList) Then
                ec.Poi = activeList.Where(Function(p) p.CategoryName = e.NewValue)(0)
            End If
        End If

        ec.RaiseEventIsSavedChanged(False)

    End Sub

    Public Property Poi() As POI
        Get
            Return CType(Me.GetValue(PoiProperty), POI)
        End Get
        Set(ByVal value As POI)
            Me.SetValue(PoiProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' No default, so Poi starts as Nothing; the callback keeps PoiCategoryName in step with it.
    ''' </summary>
    Public Shared PoiProperty As DependencyProperty = DependencyProperty.Register("Poi", GetType(POI), GetType(EllipseControl), New UIPropertyMetadata(AddressOf Poi_Changed))
    Private Shared Sub Poi_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ec = DirectCast(o, EllipseControl)

        ec.RaiseEventByName(EventNames.PoiChanged)

        ' A POI flagged IsNull is turned into Nothing with an empty category; a real POI pushes
        ' its CategoryName back. The two callbacks feed each other but settle, because WPF raises
        ' a callback only when a value actually changes.
        If Not IsNothing(e.NewValue) Then
            If e.NewValue.IsNull Then
                ec.Poi = Nothing
                ec.PoiCategoryName = ""
            Else
                ec.PoiCategoryName = e.NewValue.CategoryName
            End If
        Else
            ec.PoiCategoryName = ""
        End If

    End Sub

    Public Property IsIntersection() As Boolean
        Get
            Return CBool(Me.GetValue(IsIntersectionProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsIntersectionProperty, value)
        End Set
    End Property
    Public Shared IsIntersectionProperty As DependencyProperty = DependencyProperty.Register("IsIntersection", GetType(Boolean), GetType(EllipseControl), New UIPropertyMetadata(CBool(False), AddressOf IsIntersection_Changed))
    Private Shared Sub IsIntersection_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Property ShowBorder() As Boolean
        Get
            Return CBool(Me.GetValue(ShowBorderProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowBorderProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Default True; turning it off or on is handled in OnPropertyChanged by editing the border
    ''' shapes' StrokeThickness.
    ''' </summary>
    Public Shared ShowBorderProperty As DependencyProperty = DependencyProperty.Register("ShowBorder", GetType(Boolean), GetType(EllipseControl), New PropertyMetadata(CBool(True)))

    Public Property Fill() As Media.Brush
        Get
            Return CType(Me.GetValue(FillProperty), Media.Brush)
        End Get
        Set(ByVal value As Media.Brush)
            Me.SetValue(FillProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The yellow default applies only until the constructor binds Fill to the application's node
    ''' fill colour brush.
    ''' </summary>
    Public Shared FillProperty As DependencyProperty = DependencyProperty.Register("Fill", GetType(Media.Brush), GetType(EllipseControl), New PropertyMetadata(Media.Brushes.Yellow))

    Public Property ShowStartFlag() As Boolean
        Get
            Return CBool(Me.GetValue(ShowStartFlagProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowStartFlagProperty, value)
        End Set
    End Property
    Public Shared ShowStartFlagProperty As DependencyProperty = DependencyProperty.Register("ShowStartFlag", GetType(Boolean), GetType(EllipseControl), New PropertyMetadata(CBool(False)))

    Public Property ShowEndFlag() As Boolean
        Get
            Return CBool(Me.GetValue(ShowEndFlagProperty))
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowEndFlagProperty, value)
        End Set
    End Property
    Public Shared ShowEndFlagProperty As DependencyProperty = DependencyProperty.Register("ShowEndFlag", GetType(Boolean), GetType(EllipseControl), New PropertyMetadata(CBool(False)))

    Public Property ParentGraphPanel() As GraphPanel = Nothing

    ''' <summary>
    ''' Without a parent panel this gives e.g. "Floor 3"; with one it gives the building name and
    ''' floor name separated by a comma.
    ''' </summary>
    Public ReadOnly Property ParentFloor() As String
        Get
            If IsNothing(ParentGraphPanel) Then
                Return "Floor " & FloorNumber
            Else
                Return ParentGraphPanel.ParentFloor.ParentBuilding.BuildingName & ", " & ParentGraphPanel.ParentFloor.FloorName
            End If
        End Get
    End Property

    ''' <summary>
    ''' Re-resolves Poi against the first active list, comparing categories case-insensitively. If
    ''' nothing matches but a POI was set, a new POI carrying only the category name takes its
    ''' place, so the category survives. If no list is active, or nothing matches and Poi is
    ''' Nothing, nothing changes.
    ''' </summary>
    Private Sub GlobalEvents_Instance_ActivePoiListChanged()
        Dim activeLists = GlobalFunctions.PoiLists.Where(Function(pl) pl.IsActive)

        If Not IsNothing(activeLists(0)) Then
            Dim matchingPoi = activeLists(0).Where(Function(p) p.CategoryName.ToLower = PoiCategoryName.ToLower)(0)

            If Not IsNothing(matchingPoi) Then
                Poi = matchingPoi
            ElseIf Not IsNothing(Poi) Then
                Dim placeholderPoi As New POI
                placeholderPoi.CategoryName = PoiCategoryName
                Poi = placeholderPoi
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detaches from the global event so the global source no longer references this control, then
    ''' clears its bindings (Fill, Cursor, Visibility). Call it when discarding the control.
    ''' </summary>
    Public Sub DisposeOfEllipseControl()
        RemoveHandler GlobalFunctions.GlobalEventThingy.ActivePoiListChanged, AddressOf GlobalEvents_Instance_ActivePoiListChanged
        BindingOperations.ClearAllBindings(Me)
    End Sub

#Region "Constructor"
    ''' <summary>
    ''' Wires the control to global state: tooltip text, fill colour, cursor, the POI-list event and
    ''' the department/group collections.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ToolTipService.SetIsEnabled(Me, False)
        ' The text always contains "IsPassable = ...", so ToolTipText_Changed turns the tooltip
        ' back on right after the line above switches it off.
        Me.ToolTipText = IIf(String.IsNullOrEmpty(DisplayName), "", DisplayName & vbCrLf) & "IsPassable = " & IsPassable.ToString()

        ' The fill binding path that follows is resolved against the Application object set here
        ' as DataContext.
        Me.DataContext = Application.Current
        Me.SetBinding(FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

        ' This subscription is undone by setting IsDeleted to True or by DisposeOfEllipseControl.
        AddHandler GlobalFunctions.GlobalEventThingy.ActivePoiListChanged, AddressOf GlobalEvents_Instance_ActivePoiListChanged

        ' One-way, so the node's cursor follows the current tool chosen in the toolbox helper.
        Dim cursorBinding As New Data.Binding("NodeCursor")
        cursorBinding.Source = GlobalFunctions.ToolBoxCursorHelper
        cursorBinding.Mode = Data.BindingMode.OneWay
        Me.SetBinding(EllipseControl.CursorProperty, cursorBinding)

        AddHandler Departments.CollectionChanged, AddressOf Departments_CollectionChanged
        AddHandler Groups.CollectionChanged, AddressOf Groups_CollectionChanged
    End Sub

    ''' <summary>
    ''' Also handles ShowBorder and copies routing properties to Node for every dependency property
    ''' change on this control.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        ' Moves the left edge so the stored centre stays fixed. Example: _x = 110 and a new Width
        ' of 30 give X = 95. A NaN old value (the unsized start) is skipped.
        If e.Property.Name = "Width" AndAlso Not Double.IsNaN(e.OldValue) Then
            X = Me._x - (e.NewValue / 2)
        ElseIf e.Property.Name = "Height" AndAlso Not Double.IsNaN(e.OldValue) Then
            Y = Me._y - (e.NewValue / 2)

        ElseIf e.Property.Name = "Point" Then

        ElseIf e.Property.Name = "ShowBorder" Then

            ' Looks for the shapes tagged "ellipseCtl" and "rectangleCtl" among the root Grid's
            ' children, stopping once both have been found.
            Dim cp As Controls.Grid

            Dim borderEllipse As System.Windows.Shapes.Ellipse = Nothing
            Dim borderRectangle As Shapes.Rectangle = Nothing

            cp = TryCast(Me.Content, Controls.Grid)

            If Not IsNothing(cp) Then

                For Each child In cp.Children
                    If Not IsNothing(child.Tag) AndAlso TypeOf child.Tag Is String AndAlso child.Tag = "ellipseCtl" Then
                        borderEllipse = child

                        If Not IsNothing(borderRectangle) Then
                            Exit For
                        End If
                    ElseIf Not IsNothing(child.Tag) AndAlso TypeOf child.Tag Is String AndAlso child.Tag = "rectangleCtl" Then
                        borderRectangle = child

                        If Not IsNothing(borderEllipse) Then
                            Exit For
                        End If
                    End If
                Next

            End If

            ' False zeroes the stroke on whichever border shapes were found; True replaces that
            ' local zero with a binding on each shape's data context.
            If Not e.NewValue Then

                If Not IsNothing(borderEllipse) Then
                    borderEllipse.StrokeThickness = 0
                End If

                If Not IsNothing(borderRectangle) Then
                    borderRectangle.StrokeThickness = 0
                End If

            Else
                If Not IsNothing(borderEllipse) Then
                    borderEllipse.SetBinding(Shapes.Shape.StrokeThicknessProperty, "")
                End If

                If Not IsNothing(borderRectangle) Then
                    borderRectangle.SetBinding(Shapes.Shape.StrokeThicknessProperty, "")
                End If

            End If

        ElseIf Not IsNothing(Node) AndAlso Not e.Property.Name.ToLower.Contains("mouse") Then
            If e.Property.Name = "IsWayPoint" Then
                Node.isWayPoint = e.NewValue
            ElseIf e.Property.Name = "IsPassable" Then
                Node.Passable = e.NewValue
            ElseIf e.Property.Name = "DisplayName" Then
                Node.roomNumber = e.NewValue
            ElseIf e.Property.Name = "IsAccessible" Then
                Node.isAccessible = e.NewValue
            End If

        End If

        ' The base call must stay last so WPF's own change handling still runs for every property.
        MyBase.OnPropertyChanged(e)

    End Sub

#End Region

    ''' <summary>
    ''' Any add, remove or replace in Departments marks the node unsaved before raising
    ''' DepartmentsChanged.
    ''' </summary>
    Private Sub Departments_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        RaiseEventIsSavedChanged(False)

        RaiseEvent DepartmentsChanged()
    End Sub

    ''' <summary>
    ''' Same as for departments: the node is marked unsaved before GroupsChanged is raised.
    ''' </summary>
    Private Sub Groups_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        RaiseEventIsSavedChanged(False)

        RaiseEvent GroupsChanged()
    End Sub

End Class
