' Draws one graph edge as a WPF line between Point1 and Point2 and keeps the Arc objects it holds
' in Arcs in step with its dependency properties. Changes to IsPassable, IsAccessible,
' DisplayName, Weight and IsTwoWay are copied to each Arc in Arcs and then reported through
' IsSavedChanged, but only while GlobalFunctions.DoMonitorBuildingFloorChanges is on. Switching
' IsTwoWay asks the Plotter graph to add a reverse arc or remove the first one, so Plotter and at
' least one Arc must be in place before that property changes. Direction arrows are painted as a
' DrawingBrush stroke on MyDashLine by DrawArrowDashes; their visibility is bound to the global
' PathShowEndCap option or to ShowDirectionArrowTemp, and they are hidden while nodes are being
' moved. DisposeOfArcControl detaches the global event handlers and this control's own bindings.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class ArcControl

    ''' <summary>The Graph that the Arcs of this control belong to</summary>
    Public Plotter As Graph

    ''' <summary>
    ''' Starts as the default value registered for Polyline.PointsProperty; the Point1 and Point2
    ''' change handlers write to the Points dependency property, not to this field.
    ''' </summary>
    Private Shadows _Points As PointCollection = CType(Polyline.PointsProperty.DefaultMetadata.DefaultValue, PointCollection)

    ''' <summary>The children (Arcs) of this control </summary>
    Public Arcs As New List(Of Arc)


    ''' <summary>The Ellipse representing the Start of this Arc</summary>
        Public EllipseEx_Start As EllipseControl = Nothing

    ''' <summary>The Ellipse representing the End Point of this arc</summary>
        Public EllipseEx_End As EllipseControl = Nothing

    ''' <summary>
    ''' Gates the OnDelete command: once this is True, OnDeleteCanExecute returns False and the
    ''' command is disabled.
    ''' </summary>
    Public Property IsDeleted As Boolean = False
    Public Property IsExtraArc As Boolean? = False

    Public Property ID As String = ""

#Region " ------------ DeleteRequested Event ------------ "

    ''' <summary>Occurs when the Control needs to be deleted from the parent canvas.</summary>
    Public Event DeleteRequested(ByVal sender As ArcControl)

#End Region

#Region " ------------ IsSavedChanged Event ------------ "

    ''' <summary>Occurs when the Control is changed or done some action 
    ''' that sets the Unsaved bit in the Main Window Title and Status
    ''' Bar</summary>
    Public Event IsSavedChanged(ByVal IsSaved As Boolean)

#End Region

#Region "----- OnReverse Command -----"
    ''' <summary>
    ''' Backing field for the lazily created reverse command; it stays Nothing until OnReverse is
    ''' first read.
    ''' </summary>
    Private _OnReverse As RelayCommand
    Public ReadOnly Property OnReverse As ICommand
        Get
            ' Created on first access, so every binding that reads OnReverse gets the same
            ' RelayCommand instance.
            If _OnReverse Is Nothing Then
                _OnReverse = New RelayCommand(AddressOf OnReverseExecute, AddressOf OnReverseCanExecute)
            End If

            Return _OnReverse
        End Get

    End Property

    ''' <summary>
    ''' If this returns true, the command can execute. otherwise it cannot.
    ''' </summary>
    Private Function OnReverseCanExecute() As Boolean
        ' Reversing is offered only while IsTwoWay is False; a two-way line already has arcs in
        ' both directions.
        Return Not (IsTwoWay)
    End Function

    ''' <summary>
    ''' property changed, execute.
    ''' </summary>
    Private Sub OnReverseExecute()
        ' Both endpoints are copied before either is assigned, because assigning Point1 fires
        ' Point1_Changed, which rebuilds Points from the new Point1 and the still-current Point2.
        ' Example: (0,0) to (10,5) becomes (10,5) to (0,0) once both assignments have run.
        Dim pt1 As Point = New Point(Me.Point2.X, Me.Point2.Y)
        Dim pt2 As Point = New Point(Me.Point1.X, Me.Point1.Y)

        Me.Point1 = pt1
        Me.Point2 = pt2

        ' Swaps StartNode and EndNode on each Arc so the graph's direction matches the line that
        ' was just reversed on screen.
        For Each arc As Arc In Me.Arcs
            Dim tempNode As Node = arc.StartNode
            Dim tempNode2 As Node = arc.EndNode

            arc.StartNode = tempNode2
            arc.EndNode = tempNode

        Next
        ' Redraws the arrows only when one of the two switches would show them; the Point setters
        ' have already drawn once, but this call runs after the arcs themselves are swapped.
        If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse ShowDirectionArrowTemp Then
            Me.DrawArrowDashes()
        End If
        ' Point1_Changed and Point2_Changed have already raised this; the extra call marks the
        ' reversal as a single unsaved edit.
        RaiseEventIsSavedChanged(False)
    End Sub
#End Region

#Region "----- OnDelete Command -----"

    Private _OnDelete As RelayCommand
    Public ReadOnly Property OnDelete As ICommand
        Get
            If _OnDelete Is Nothing Then
                _OnDelete = New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)
            End If

            Return _OnDelete
        End Get

    End Property

    ''' <summary>
    ''' If this returns true, the command can execute. otherwise it cannot.
    ''' </summary>
    Private Function OnDeleteCanExecute() As Boolean
        ' The delete command stays available until the owner sets IsDeleted.
        Return Not (IsDeleted)
    End Function

    ''' <summary>
    ''' property changed, execute.
    ''' </summary>
    Private Sub OnDeleteExecute()
        ' Removal is left entirely to the DeleteRequested handler; this control takes nothing off
        ' the canvas or out of the graph.
        RaiseEvent DeleteRequested(Me)
    End Sub
#End Region

#Region " ReverseDirection "

    ''' <summary>
    ''' Performs the same swap as OnReverseExecute for callers outside the command, without its
    ''' closing RaiseEventIsSavedChanged; the Point change handlers still raise it.
    ''' </summary>
    Public Sub ReverseDirection()
        Dim pt1 As Point = New Point(Me.Point2.X, Me.Point2.Y)
        Dim pt2 As Point = New Point(Me.Point1.X, Me.Point1.Y)

        Me.Point1 = pt1
        Me.Point2 = pt2

        For Each arc As Arc In Me.Arcs
            Dim tempNode As Node = arc.StartNode
            Dim tempNode2 As Node = arc.EndNode

            arc.StartNode = tempNode2
            arc.EndNode = tempNode

        Next
        If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse ShowDirectionArrowTemp Then
            Me.DrawArrowDashes()
        End If
    End Sub

    ''' <summary>
    ''' Orients the line so Point1 has the smaller or equal Y, i.e. it runs downward on screen where
    ''' WPF Y grows downward. Example: Point1 (0,50) and Point2 (0,10) are swapped to (0,10) and
    ''' (0,50); equal Y values leave the line as it is.
    ''' </summary>
    Public Sub SetDirectionDown()
        If Point1.Y > Point2.Y Then
            ReverseDirection()
        End If
    End Sub

    ''' <summary>
    ''' Opposite of SetDirectionDown: after this, Point1.Y is greater than or equal to Point2.Y, so
    ''' the line runs upward on screen.
    ''' </summary>
    Public Sub SetDirectionUp()
        If Point1.Y < Point2.Y Then
            ReverseDirection()
        End If
    End Sub

#End Region


#Region " Functions "

    ''' <summary>
    ''' Returns the line to a single arc by dropping the first entry; it does nothing without a
    ''' Plotter or with fewer than two arcs.
    ''' </summary>
    Private Sub SetToOneWay()
        If IsNothing(Plotter) Then
            Exit Sub
        ElseIf Arcs.Count = 0 Then
            Exit Sub
        ElseIf Arcs.Count < 2 Then
            Exit Sub
        End If

        ' The graph entry is removed before the list entry. The result is kept in Success but not
        ' checked, so Arcs(0) leaves the list either way. The arc that remains is the former
        ' second entry, which after SetToTwoWay is the reverse arc built from the original end
        ' node to the original start node.
        Dim Success As Boolean = Plotter.RemoveArc(Arcs(0), False)

        Arcs.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Adds the opposite-direction arc by asking Plotter for an arc from Arcs(0)'s end node to its
    ''' start node with the same weight, then appends it as a later entry of Arcs.
    ''' </summary>
    Private Sub SetToTwoWay()
        If IsNothing(Plotter) Then
            Exit Sub
        ElseIf Arcs.Count = 0 Then
            Exit Sub
        End If

        ' Weight is held as Double on the Arc and narrowed to Single for AddArc; the empty string
        ' and the Boolean literals are passed to Graph.AddArc as they stand.
        Dim Arc2 As Arc = Plotter.AddArc(Arcs(0).EndNode,
                                         Arcs(0).StartNode,
                                         CType(Arcs(0).Weight, Single),
                                         "",
                                         False,
                                         True,
                                         True,
                                         True)
        Arcs.Add(Arc2)

    End Sub

    ''' <summary>
    ''' The property change handlers and commands that mark edits all funnel through here, so one
    ''' global flag can silence their unsaved notifications together.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(ByVal Saved As Boolean)
        'If the Control Monitoring for Building Edits is ON,
        ' then Raise the IsSavedChanged Event. else, dont do anything.
        If GlobalFunctions.DoMonitorBuildingFloorChanges Then
            RaiseEvent IsSavedChanged(Saved)
        End If


    End Sub

#End Region


#Region "----- IsSaved Property -----"

    'IsSaved
    Public Property IsSaved() As Boolean
        Get
            Return CType(GetValue(IsSavedProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsSavedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' IsSaved defaults to False and its change handler reacts only to False, so setting it to True
    ''' raises nothing.
    ''' </summary>
    Public Shared IsSavedProperty As DependencyProperty = DependencyProperty.Register("IsSaved",
                                                                                       GetType(Boolean),
                                                                                       GetType(ArcControl),
                                                                                       New PropertyMetadata(False,
                                                                                                            AddressOf IsSaved_Changed))

    Private Shared Sub IsSaved_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)

        ' A change to True is silent; only a change to False is forwarded as
        ' IsSavedChanged(False).
        If e.NewValue = False Then
            PathObj.RaiseEventIsSavedChanged(False)

        End If

    End Sub
#End Region

#Region "----- ToolTipText Property -----"

    'ToolTipText
    Public Property ToolTipText() As String
        Get
            Return CType(GetValue(ToolTipTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ToolTipTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to an empty string; the change handler ties the tooltip's enabled state to whether
    ''' this text is empty.
    ''' </summary>
    Public Shared ToolTipTextProperty As DependencyProperty = DependencyProperty.Register("ToolTipText",
                                                                                                   GetType(String),
                                                                                                   GetType(ArcControl),
                                                                                                   New UIPropertyMetadata(String.Empty,
                                                                                                                          AddressOf ToolTipText_Changed))

    ''' <summary>
    ''' An empty or Nothing text disables the tooltip so no blank popup appears. The constructor
    ''' disables it first and then assigns a non-empty text, which re-enables it here.
    ''' </summary>
    Private Shared Sub ToolTipText_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)
        If String.IsNullOrEmpty(CType(e.NewValue, String)) Then
            ToolTipService.SetIsEnabled(PathObj, False)
        Else
            ToolTipService.SetIsEnabled(PathObj, True)
        End If
    End Sub
#End Region

#Region "----- Define IsPassable Property -----"

    Public Property IsPassable_TrueValue As Boolean = True
    Public Property IsPassable As Boolean
        Get
            Return CType(GetValue(IsPassableProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsPassableProperty, value)
        End Set
    End Property

    ''' <summary>Is Passable.</summary>
    Public Shared IsPassableProperty As DependencyProperty = DependencyProperty.Register("IsPassable",
                                                                                   GetType(Boolean),
                                                                                   GetType(ArcControl),
                                                                                   New UIPropertyMetadata(True,
                                                                                                          AddressOf IsPassable_Changed))


    ''' <summary>
    ''' Copies the new passability to each Arc, marks the document unsaved and rebuilds the tooltip
    ''' so it shows the new value.
    ''' </summary>
    Private Shared Sub IsPassable_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)

        For Each arc As Arc In PathObj.Arcs
            arc.Passable = CType(e.NewValue, Boolean)
        Next

        PathObj.RaiseEventIsSavedChanged(False)

        ' The tooltip is the display name on its own line when there is one, followed by the
        ' passability. Example: DisplayName "Corridor" and False give "Corridor", a newline, then
        ' "IsPassable = False". IIf evaluates both branches, which does no harm here since neither
        ' has side effects.
        Dim TT As String = IIf(String.IsNullOrEmpty(PathObj.DisplayName), "", PathObj.DisplayName & vbNewLine) & "IsPassable = " & e.NewValue.ToString
        PathObj.ToolTipText = TT

    End Sub

#End Region

#Region "----- Define IsAccessible Property -----"


    Public Property IsAccessible As Boolean
        Get
            Return CType(GetValue(IsAccessibleProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsAccessibleProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Defaults to True; unlike IsPassable, a change here updates the arcs but not the tooltip.
    ''' </summary>
    Public Shared IsAccessibleProperty As DependencyProperty = DependencyProperty.Register("IsAccessible",
                                                                               GetType(Boolean),
                                                                               GetType(ArcControl),
                                                                               New UIPropertyMetadata(True,
                                                                                                      AddressOf IsAccessible_Changed))


    ''' <summary>
    ''' Copies the new value to each Arc's isAccessible flag and marks the document unsaved.
    ''' </summary>
    Private Shared Sub IsAccessible_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)

        For Each arc As Arc In PathObj.Arcs
            arc.isAccessible = CType(e.NewValue, Boolean)
        Next
        PathObj.RaiseEventIsSavedChanged(False)
    End Sub


#Region "----- Define DisplayName Property -----"
    Public Property DisplayName() As String
        Get
            Return CType(GetValue(DisplayNameProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(DisplayNameProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to an empty string, which leaves the name line out of the tooltip.
    ''' </summary>
    Public Shared DisplayNameProperty As DependencyProperty = DependencyProperty.Register("DisplayName",
                                                                                                   GetType(String),
                                                                                                   GetType(ArcControl),
                                                                                                   New UIPropertyMetadata(String.Empty,
                                                                                                                          AddressOf DisplayName_Changed))

    ''' <summary>
    ''' Copies the name to each Arc's StreetName and rebuilds the tooltip in the same format as
    ''' IsPassable_Changed, reading IsPassable's current value.
    ''' </summary>
    Private Shared Sub DisplayName_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim LineObj As ArcControl = DirectCast(o, ArcControl)

        For Each arc As Arc In LineObj.Arcs
            arc.StreetName = CType(e.NewValue, String)
        Next
        LineObj.RaiseEventIsSavedChanged(False)

        ' Uses e.NewValue rather than DisplayName, which is the same value since the handler runs
        ' after the property has changed.
        Dim TT As String = IIf(String.IsNullOrEmpty(CType(e.NewValue, String)), "", e.NewValue & vbNewLine) & "IsPassable = " & LineObj.IsPassable.ToString
        LineObj.ToolTipText = TT

    End Sub
#End Region


#Region " Define Assigned Weight Property "
    ' Weight
    Public Property Weight() As Integer
        Get
            Return CType(GetValue(WeightProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(WeightProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default weight of 3 applies until a caller sets another value; the change handler pushes
    ''' it to the arcs.
    ''' </summary>
    Public Shared WeightProperty As DependencyProperty = DependencyProperty.Register("Weight",
                                                                                              GetType(Integer),
                                                                                              GetType(ArcControl),
                                                                                              New PropertyMetadata(3,
                                                                                                                   AddressOf Weight_Changed))

    Private Shared Sub Weight_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)

        For Each arc As Arc In PathObj.Arcs
            ' The Integer weight is widened to Double for each Arc.
            arc.Weight = CType(e.NewValue, Double)
        Next
        PathObj.RaiseEventIsSavedChanged(False)
    End Sub

#End Region


#Region "----- Define IsTwoWay Property -----"

    'IsTwoWay
    Public Property IsTwoWay() As Boolean
        Get
            Return CType(GetValue(IsTwoWayProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ' SetValue fires IsTwoWay_Changed first, which already adds or removes arcs and sets
            ' up the arrow binding; the block below only adds visual work.
            SetValue(IsTwoWayProperty, value)

            ' The extra work runs only before the control is loaded; after that, IsTwoWay_Changed
            ' alone handles it. It also runs only when code assigns through this wrapper, because
            ' bindings and styles call SetValue directly.
            If Not IsLoaded Then

                ' Two-way lines show no direction, so the dash line is collapsed and its stroke
                ' cleared.
                If value = True Then
                    'Set ArrowDashes Invisible when two way
                    Me.MyDashLine.Visibility = Visibility.Collapsed
                    RemoveArrowDashes()

                Else
                    ' One-way: the visibility binding is rebuilt because collapsing MyDashLine
                    ' earlier set a local value that replaced any previous binding.
                    Dim MLB As New MultiBinding

                    'BINDING
                    Dim b1 As New System.Windows.Data.Binding("BindableDisplaySettings.PathShowEndCap")
                    ' Application.Current is the binding source, so the path resolves against the
                    ' BindableDisplaySettings property of the application object.
                    b1.Source = Application.Current
                    MLB.Bindings.Add(b1)
                    Dim b2 As New System.Windows.Data.Binding("ShowDirectionArrowTemp")
                    b2.Source = Me
                    MLB.Bindings.Add(b2)

                    MLB.Converter = New AnyTrueBooleanToVisibilityVisibleConverter
                    ' visibility bind the ArrowDashes to the display settings options, ANY TRUE
                    Me.MyDashLine.SetBinding(TextBlock.VisibilityProperty, MLB)

                    ' The global option wins when it is on; when it is off, only the temporary
                    ' switch can keep the arrows visible.
                    If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap = False Then
                        '= If the End cap show option is off, check if the temp binding
                        ' that diplays the arrow dashes is on or off

                        If ShowDirectionArrowTemp = False Then
                            ' Neither switch asks for arrows, so any existing arrows are cleared.
                            RemoveArrowDashes()

                        Else
                            '= If the temp binding is on, then dont remove any
                            ' end cap arrows on the line
                            DrawArrowDashes()
                        End If

                    Else
                        '= If the End Cap Show option is on, make sure that the temp
                        ' force hide arrow drawing is off (it keeps the temp lines from
                        ' drawing their own arrow dashes if there are other lines of the same
                        ' vertical lift stead above it.
                        If ForceHideArrowDashes = False Then
                            ' Drawn only while nodes are not being moved; DrawArrowDashes would
                            ' exit early anyway while ForceHideArrowDashes is set.
                            DrawArrowDashes()
                        End If

                    End If 'path showendcap


                End If 'isTwoWay value


            End If ' Not IsLoaded


        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so with the default value the constructor skips its one-way arrow setup.
    ''' </summary>
    Public Shared IsTwoWayProperty As DependencyProperty = DependencyProperty.Register("IsTwoWay",
                                                                               GetType(Boolean),
                                                                               GetType(ArcControl),
                                                                               New UIPropertyMetadata(True,
                                                                                                      AddressOf IsTwoWay_Changed))


    ''' <summary>
    ''' Runs on every change of IsTwoWay, whether it comes through the wrapper, a binding or a
    ''' style.
    ''' </summary>
    Private Shared Sub IsTwoWay_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)


        ' The flags are set before the arc list changes, so an arc added by SetToTwoWay below is
        ' not covered by this loop.
        For Each arc As Arc In PathObj.Arcs
            arc.isTwoWay = CType(e.NewValue, Boolean)
        Next


        ' Two-way: the reverse arc is added and the arrows are hidden, since no single direction
        ' applies.
        If e.NewValue = True Then
            PathObj.SetToTwoWay()
            PathObj.MyDashLine.Visibility = Visibility.Collapsed
            PathObj.RemoveArrowDashes()

        Else
            ' One-way: the extra arc is dropped first, then the visibility binding is rebuilt and
            ' the arrows are drawn or cleared by the same rules as the IsTwoWay setter.
            PathObj.SetToOneWay()
            Dim MLB As New MultiBinding

            'BINDING
            Dim b1 As New System.Windows.Data.Binding("BindableDisplaySettings.PathShowEndCap")
            b1.Source = Application.Current
            MLB.Bindings.Add(b1)
            Dim b2 As New System.Windows.Data.Binding("ShowDirectionArrowTemp")
            b2.Source = PathObj
            MLB.Bindings.Add(b2)

            MLB.Converter = New AnyTrueBooleanToVisibilityVisibleConverter
            ' visibility bind the ArrowDashes to the display settings options, ANY TRUE
            PathObj.MyDashLine.SetBinding(TextBlock.VisibilityProperty, MLB)

            If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap = False) Then
                '= If the End cap show option is off, check if the temp binding
                ' that diplays the arrow dashes is on or off

                If PathObj.ShowDirectionArrowTemp = False Then
                    PathObj.RemoveArrowDashes()

                Else
                    '= If the temp binding is on, then dont remove any
                    ' end cap arrows on the line
                    PathObj.DrawArrowDashes()
                End If

            Else
                '= If the End Cap Show option is on, make sure that the temp
                ' force hide arrow drawing is off (it keeps the temp lines from
                ' drawing their own arrow dashes if there are other lines of the same
                ' vertical lift stead above it.
                If PathObj.ForceHideArrowDashes = False Then
                    PathObj.DrawArrowDashes()
                End If

            End If 'path showendcap


        End If

        ' Marks the document unsaved for either direction of the change.
        PathObj.RaiseEventIsSavedChanged(False)
    End Sub


#End Region

#Region "----- Define Selected Property -----"

    'Selected Property
    Public Property Selected() As Boolean
        Get
            Return CType(GetValue(SelectedProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(SelectedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False; the change handler swaps the root stroke between full and reduced width.
    ''' </summary>
    Public Shared SelectedProperty As DependencyProperty = DependencyProperty.Register("Selected",
                                                                                 GetType(Boolean),
                                                                                 GetType(ArcControl),
                                                                                 New UIPropertyMetadata(False,
                                                                                                        AddressOf Selected_Changed))


    ''' <summary>
    ''' Selection thins the root stroke to 30% of StrokeThickness and keeps the root shadow at 4/3
    ''' of it. Example: StrokeThickness 10 gives root 3 and shadow 4 while selected, and root 10 and
    ''' shadow about 13.33 when deselected.
    ''' </summary>
    Private Shared Sub Selected_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim PathObj As ArcControl = DirectCast(o, ArcControl)
        If e.NewValue = True Then
            PathObj.Root_StrokeThickness = PathObj.StrokeThickness * 0.3
            PathObj.Root_ShadowStrokeThickness = PathObj.Root_StrokeThickness * 1.333333333333333
        Else

            PathObj.Root_StrokeThickness = PathObj.StrokeThickness
            PathObj.Root_ShadowStrokeThickness = PathObj.Root_StrokeThickness * 1.333333333333333
        End If
    End Sub

#End Region


#Region "----- Define One DependencyProperty for Visibility -----"

    ''' <summary>Arc Visibility</summary>
    Public Property ArcVisibility() As Visibility
        Get
            Return CType(GetValue(ArcVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(ArcVisibilityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Visible; the constructor binds it to BindableDisplaySettings.ArcVisibility on
    ''' the application, so the global setting normally controls it.
    ''' </summary>
    Public Shared ArcVisibilityProperty As DependencyProperty = DependencyProperty.Register("ArcVisibility",
                                                                                     GetType(Visibility),
                                                                                     GetType(ArcControl),
                                                                                     New PropertyMetadata(Visibility.Visible))

#End Region

#Region "----- Define ColorBrush DependencyProperty for Color -----"

    Public Property ColorBrush() As Brush
        Get
            Return CType(GetValue(ColorBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(ColorBrushProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to yellow; its change handler feeds the color into the unpassable hatch pattern.
    ''' </summary>
    Public Shared ColorBrushProperty As DependencyProperty =
        DependencyProperty.Register("ColorBrush",
                                    GetType(Brush),
                                    GetType(ArcControl),
                                    New PropertyMetadata(Brushes.Yellow,
                                                         AddressOf ColorBrush_Changed))

    ''' <summary>Foreground Color</summary>
    Private Shared Sub ColorBrush_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The brush color becomes the hatch pattern's background. A non-Nothing value must be a
        ' SolidColorBrush, or the CType below throws InvalidCastException.
        Dim obj As ArcControl = DirectCast(o, ArcControl)
        If IsNothing(e.NewValue) Then

            obj.UnPassableHatchBrush.BackGround = Nothing
        Else
            obj.UnPassableHatchBrush.BackGround = CType(e.NewValue, SolidColorBrush).Color
        End If

    End Sub
#End Region

#Region "----- Define ShadowColorBrush DependencyProperty for Color -----"

    Public Property ShadowColorBrush() As Brush
        Get
            Return CType(GetValue(ShadowColorBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(ShadowColorBrushProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to black. Besides the hatch foreground, DrawArrowDashes uses this brush to fill and
    ''' outline the direction arrows.
    ''' </summary>
    Public Shared ShadowColorBrushProperty As DependencyProperty =
        DependencyProperty.Register("ShadowColorBrush",
                                    GetType(Brush),
                                    GetType(ArcControl),
                                    New PropertyMetadata(Brushes.Black,
                                                         AddressOf ShadowColorBrush_Changed))

    ''' <summary>ShadowColor Color</summary>
    Private Shared Sub ShadowColorBrush_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The shadow color becomes the hatch pattern's foreground; as with ColorBrush, a
        ' non-Nothing value must be a SolidColorBrush.
        Dim obj As ArcControl = DirectCast(o, ArcControl)
        If IsNothing(e.NewValue) Then

            obj.UnPassableHatchBrush.ForeGround = Nothing
        Else
            obj.UnPassableHatchBrush.ForeGround = CType(e.NewValue, SolidColorBrush).Color
        End If

    End Sub
#End Region

#Region "----- Define HighlightColorBrush DependencyProperty for Color -----"

    Public Property HighlightColorBrush() As Brush
        Get
            Return CType(GetValue(HighlightColorBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(HighlightColorBrushProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to lime and has no change handler, so setting it only changes whatever binds to it.
    ''' </summary>
    Public Shared HighlightColorBrushProperty As DependencyProperty =
        DependencyProperty.Register("HighlightColorBrush",
                                    GetType(Brush),
                                    GetType(ArcControl),
                                    New PropertyMetadata(Brushes.Lime))

#End Region


#Region "----- Define UnPassableBrush Property for Color -----"
    ''' <summary>The Unpassable texture</summary>
    Public ReadOnly Property UnPassableBrush() As Brush
        Get
            ' Returns the hatch object's own Brush, so color changes made through
            ' UnPassableHatchBrush show up here without a new brush being created.
            Return UnPassableHatchBrush.Brush
        End Get
    End Property
    ''' <summary>The HatchBrush for the Unpassable Texture</summary>
    Private _UnPassableHatchBrush As New HatchBrush(HatchBrushStyle.HS_FORWARDDIAGONAL)

    ''' <summary>The HatchBrush for the Unpassable Texture</summary>
    Public ReadOnly Property UnPassableHatchBrush() As HatchBrush
        Get
            ' The same HatchBrush instance is returned on every read, and the color handlers
            ' change it in place.
            Return _UnPassableHatchBrush
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Sets up tooltips, subscriptions to the global events, and bindings for visibility, direction
    ''' arrows and cursor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        System.Windows.Controls.ToolTipService.SetIsEnabled(Me, False)
        ' Builds the first tooltip from the defaults; with an empty DisplayName and IsPassable
        ' True it reads "IsPassable = True".
        Me.ToolTipText = IIf(String.IsNullOrEmpty(Me.DisplayName), "", Me.DisplayName & vbNewLine) & "IsPassable = " & Me.IsPassable.ToString

        ' These handlers attach to shared global objects, which keep a reference to this control
        ' until DisposeOfArcControl removes them.
        AddHandler GlobalFunctions.GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        AddHandler GlobalFunctions.GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped

        AddHandler GlobalFunctions.GlobalEventThingy.DisplaySettings_PathShowEndCapChanged, AddressOf Me.GlobalEvents_DisplaySettings_PathShowEndCapChanged

        'Default binding for ArcVisibility
        Dim ArcVisibilityBinding As New Binding("BindableDisplaySettings.ArcVisibility")
        ' Binds ArcVisibility to the application-wide display setting, so every ArcControl follows
        ' it.
        ArcVisibilityBinding.Source = Application.Current
        Me.SetBinding(ArcControl.ArcVisibilityProperty,
                                     ArcVisibilityBinding)

        ' Only a one-way line needs the arrow visibility binding and the first arrow drawing;
        ' IsTwoWay's default of True skips this block.
        If (Me.IsTwoWay = False) Then
            'BINDING
            Dim MLB As New MultiBinding
            Dim b1 As New Binding("BindableDisplaySettings.PathShowEndCap")
            b1.Source = Application.Current
            MLB.Bindings.Add(b1)
            Dim b2 As New Binding("ShowDirectionArrowTemp")
            b2.Source = Me
            MLB.Bindings.Add(b2)

            MLB.Converter = New AnyTrueBooleanToVisibilityVisibleConverter
            ' visibility bind the ArrowDashes to the display settings options, ANY TRUE
            Me.MyDashLine.SetBinding(TextBlock.VisibilityProperty, MLB)

            ' Draws at once only if one of the switches already asks for arrows; otherwise later
            ' property changes draw them.
            If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse Me.ShowDirectionArrowTemp = True) Then
                DrawArrowDashes()
            End If
        End If

        ' The cursor follows the ArcCursor property of the shared ToolBoxCursorHelper, one way, so
        ' changing tools updates every line.
        Dim ACBinding As New Binding("ArcCursor")
        ACBinding.Source = GlobalFunctions.ToolBoxCursorHelper
        ACBinding.Mode = BindingMode.OneWay
        Me.SetBinding(ArcControl.CursorProperty, ACBinding)

    End Sub


    ''' <summary>
    ''' Clears the force-hide flag before drawing, because DrawArrowDashes exits early while that
    ''' flag is set.
    ''' </summary>
    Private Sub GlobalEvents_Instance_NodeMovingStopped()

        Me.ForceHideArrowDashes = False

        ' Arrows are redrawn only when the global option or the temporary switch asks for them.
        If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse Me.ShowDirectionArrowTemp = True) Then
            DrawArrowDashes()
        End If

    End Sub


    Private Sub GlobalEvents_Instance_NodeMovingStarted()

        '= FORCE ARROW DASHES TO BE REMOVED WHEN NODES ARE BEING MOVED
        ' REMOVES THE PROBLEM WHERE OTHER NON-MOVING ARROWS ARE GOING
        ' OUTDATED IF THE SELECTED LINE IS MOVING. SIMPLE FIX.
        Me.ForceHideArrowDashes = True
        ' Clears the current stroke so stale arrows do not stay in place while the line's
        ' endpoints change.
        Me.RemoveArrowDashes()

    End Sub

    ''' <summary>
    ''' Reacts to the global end-cap option: turning it off clears the arrows unless the temporary
    ''' switch keeps them, and turning it on draws them unless nodes are being moved.
    ''' </summary>
    Private Sub GlobalEvents_DisplaySettings_PathShowEndCapChanged()

        If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap = False) Then
            '= If the End cap show option is off, check if the temp binding
            ' that diplays the arrow dashes is on or off

            If Me.ShowDirectionArrowTemp = False Then
                Me.RemoveArrowDashes()
            End If

        Else '= if DisplaySettings.PathShowEndCap = True
            '= If the End Cap Show option is on, make sure that the temp
            ' force hide arrow drawing is off (it keeps the temp lines from
            ' drawing their own arrow dashes if there are other lines of the same
            ' vertical lift stead above it.

            If Me.ForceHideArrowDashes = False Then
                Me.DrawArrowDashes()
            End If

        End If 'path showendcap

    End Sub

    ''' <summary>
    ''' Maps the toolbox cursor onto this line: the default arrow becomes a hand, the path tool gets
    ''' the pencil-target cursor, and any other tool clears the local cursor so the inherited one
    ''' applies.
    ''' </summary>
    Private Sub ToolBoxCursorHelper_CursorChanged(NewCursor As Windows.Input.Cursor)

        If NewCursor Is Cursors.Arrow Then
            Me.Cursor = Cursors.Hand

        Else

            ' The helper is queried with False and its result compared against the "PathTool"
            ' name.
            If GlobalFunctions.ToolBoxCursorHelper(False) = "PathTool" Then
                ' A new Cursor is built from the embedded resource bytes each time this branch
                ' runs.
                Me.Cursor = New Cursor(New IO.MemoryStream(My.Resources.Cursors_Pencil_Target_Anim))
            Else
                Me.Cursor = Nothing
            End If

        End If

    End Sub


    Public Property Point1() As Point
        Get
            Return CType(GetValue(Point1Property), Point)
        End Get
        Set(ByVal value As Point)
            SetValue(Point1Property, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to (0,0); the change handler keeps Points and the arrows in step.
    ''' </summary>
    Public Shared ReadOnly Point1Property As DependencyProperty =
        DependencyProperty.Register("Point1",
                                    GetType(Point),
                                    GetType(ArcControl),
                                    New UIPropertyMetadata(New Point, AddressOf Point1_Changed))
    ''' <summary>
    ''' Builds a new two-point collection from the new Point1 and the current Point2; assigning a
    ''' new object as the value is what raises a change on Points for anything bound to it.
    ''' </summary>
    Private Shared Sub Point1_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        'called when Point1 is changed through either binding or assignment
        Dim Line As ArcControl = DirectCast(o, ArcControl)
        Dim col As New PointCollection
        col.Add(CType(e.NewValue, Point))
        col.Add(Line.Point2)
        Line.Points = col

        ' The arrow geometry depends on both endpoints, so it is rebuilt after each move when
        ' arrows are shown.
        If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse Line.ShowDirectionArrowTemp = True) Then
            Line.DrawArrowDashes()
        End If

        Line.RaiseEventIsSavedChanged(False)
    End Sub


    Public Property Point2() As Point
        Get
            Return CType(GetValue(Point2Property), Point)
        End Get
        Set(ByVal value As Point)
            SetValue(Point2Property, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to (0,0), like Point1.
    ''' </summary>
    Public Shared ReadOnly Point2Property As DependencyProperty =
        DependencyProperty.Register("Point2",
                                    GetType(Point),
                                    GetType(ArcControl),
                                    New UIPropertyMetadata(New Point, AddressOf Point2_Changed))
    ''' <summary>
    ''' Mirrors Point1_Changed with the new value in the second slot.
    ''' </summary>
    Private Shared Sub Point2_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        'called when Point2 is changed through either binding or assignment
        Dim Line As ArcControl = DirectCast(o, ArcControl)
        Dim col As New PointCollection
        col.Add(Line.Point1)
        col.Add(CType(e.NewValue, Point))
        Line.Points = col

        If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse Line.ShowDirectionArrowTemp = True) Then
            Line.DrawArrowDashes()
        End If

        Line.RaiseEventIsSavedChanged(False)
    End Sub

    ''' <summary>
    ''' The default PointCollection is one instance created at registration; each change handler
    ''' assigns a new collection rather than editing it.
    ''' </summary>
    Public Shared ReadOnly PointsProperty As DependencyProperty =
        DependencyProperty.Register("Points", GetType(PointCollection), GetType(ArcControl), New UIPropertyMetadata(New PointCollection))
    ''' <summary>
    ''' The setter is private, so Points changes only through the Point1 and Point2 change handlers.
    ''' </summary>
    Public Property Points() As PointCollection
        Get
            Return CType(GetValue(PointsProperty), PointCollection)
        End Get
        Private Set(ByVal value As PointCollection)
            SetValue(PointsProperty, value)
        End Set
    End Property

#Region " Define Property StrokeThickness "

    Public Property StrokeThickness() As Double
        Get
            Return CType(GetValue(StrokeThicknessProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(StrokeThicknessProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the default registered for Shape.StrokeThickness, so this line starts as wide as
    ''' a stock WPF shape.
    ''' </summary>
    Public Shared StrokeThicknessProperty As DependencyProperty =
        DependencyProperty.Register("StrokeThickness",
                                    GetType(Double),
                                    GetType(ArcControl),
                                    New PropertyMetadata(Shape.StrokeThicknessProperty.DefaultMetadata.DefaultValue,
                                                         AddressOf StrokeThickness_Changed))
    ''' <summary>
    ''' Arrow size and spacing derive from StrokeThickness, so the arrows are redrawn, and the
    ''' shadow and root widths are recomputed.
    ''' </summary>
    Private Shared Sub StrokeThickness_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Line As ArcControl = DirectCast(o, ArcControl)

        If (GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse Line.ShowDirectionArrowTemp = True) Then
            Line.DrawArrowDashes()
        End If


        ' The shadow is 4/3 of the stroke width, e.g. 6 gives 8.
        Line.ShadowStrokeThickness = e.NewValue * 1.333333333333333
        ' Keeps the root widths consistent with Selected, using the same 30% and 4/3 factors as
        ' Selected_Changed.
        If Line.Selected = True Then
            Line.Root_StrokeThickness = e.NewValue * 0.3
            Line.Root_ShadowStrokeThickness = Line.Root_StrokeThickness * 1.333333333333333
        Else
            Line.Root_StrokeThickness = CType(e.NewValue, Double)
            Line.Root_ShadowStrokeThickness = Line.Root_StrokeThickness * 1.333333333333333
        End If
    End Sub
#End Region

#Region " Define Property Root_StrokeThickness "
    Public Property Root_StrokeThickness() As Double
        Get
            Return CType(GetValue(Root_StrokeThicknessProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(Root_StrokeThicknessProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the width actually used for the root stroke: either StrokeThickness or 30% of it while
    ''' selected.
    ''' </summary>
    Public Shared Root_StrokeThicknessProperty As DependencyProperty =
                DependencyProperty.Register("Root_StrokeThickness", GetType(Double), GetType(ArcControl),
                                            New PropertyMetadata(Shape.StrokeThicknessProperty.DefaultMetadata.DefaultValue))
#End Region

    ''' <summary>
    ''' The registration field is private, so outside code reaches it only through the
    ''' ShadowStrokeThickness wrapper.
    ''' </summary>
    Private Shared ShadowStrokeThicknessProperty As DependencyProperty =
    DependencyProperty.Register("ShadowStrokeThickness",
                                GetType(Double),
                                GetType(ArcControl),
                                New PropertyMetadata(Shape.StrokeThicknessProperty.DefaultMetadata.DefaultValue))
    Public Property ShadowStrokeThickness() As Double
        Get
            Return CType(GetValue(ShadowStrokeThicknessProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ShadowStrokeThicknessProperty, value)
        End Set
    End Property

#Region " Define Property Root_Shadow_StrokeThickness "

    ''' <summary>
    ''' Like ShadowStrokeThickness but derived from Root_StrokeThickness; both change handlers keep
    ''' it at 4/3 of the root width.
    ''' </summary>
    Private Shared Root_ShadowStrokeThicknessProperty As DependencyProperty =
    DependencyProperty.Register("Root_ShadowStrokeThickness",
                                GetType(Double),
                                GetType(ArcControl),
                                New PropertyMetadata(Shape.StrokeThicknessProperty.DefaultMetadata.DefaultValue))
    Public Property Root_ShadowStrokeThickness() As Double
        Get
            Return CType(GetValue(Root_ShadowStrokeThicknessProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(Root_ShadowStrokeThicknessProperty, value)
        End Set
    End Property
#End Region

#Region " Define Property StrokeDashArray "

#Region " DoubleCollection DependencyProperty "

    '    A delimited sequence of values that specify the len
    ' gths of alternating dashes and gaps. To specify a dash
    ' gap pattern that is continually repeated, specify an ev
    ' en number of values.
    'Complex dash-gap patterns typically may be broken or ste
    'pped by using large values in the dash array.

    'For details on how values in the dash array are used to
    'produce a dash-gap stroke pattern, see DashStyle Method
    '(Pen, Single). For an illustration that shows how differ
    'ent dash arrays affect a pen's stroke pattern, see Stroke
    'DashArray.

    'This is a dependency property.

    Public Property StrokeDashArray() As DoubleCollection
        Get
            Return CType(GetValue(StrokeDashArrayProperty), DoubleCollection)
        End Get
        Set(ByVal value As DoubleCollection)
            SetValue(StrokeDashArrayProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to the default registered for Shape.StrokeDashArray; IsElevator replaces it with a
    ''' dash pattern or an empty collection.
    ''' </summary>
    Public Shared StrokeDashArrayProperty As DependencyProperty = DependencyProperty.Register("StrokeDashArray",
                                            GetType(DoubleCollection),
                                            GetType(ArcControl),
                                            New PropertyMetadata(Shape.StrokeDashArrayProperty.DefaultMetadata.DefaultValue))
#End Region
#End Region

    ''' <summary>
    ''' Defaults to False; the visual switch lives in the CLR setter below, not in a change handler.
    ''' </summary>
    Public Shared IsElevatorProperty As DependencyProperty = DependencyProperty.Register(
        name:="IsElevator",
        propertyType:=GetType(Boolean),
        ownerType:=GetType(ArcControl), typeMetadata:=New PropertyMetadata(CObj(False)))
    Public Property IsElevator() As Boolean
        Get
            Return CType(GetValue(IsElevatorProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ' The dash styling runs only when code assigns through this wrapper, since bindings
            ' call SetValue directly.
            SetValue(IsElevatorProperty, value)
            ' An elevator line is drawn dashed, at half opacity, with ShowDirectionArrowTemp
            ' forced on. A single dash value of 2 repeats as a dash and a gap each two stroke
            ' widths long.
            If value Then
                Dim d2 As New DoubleCollection
                d2.Add(2)
                StrokeDashArray = d2
                Me.Opacity = 0.5
                Me.ShowDirectionArrowTemp = True
            Else
                ' Turning the flag off clears the dashes and restores full opacity but leaves
                ' ShowDirectionArrowTemp as it was.
                StrokeDashArray = New DoubleCollection
                Me.Opacity = 1

            End If
        End Set
    End Property

#Region " Define Property LiftType "

    ''' <summary>
    ''' Defaults to VerticalLiftTypes.None; no change handler is attached.
    ''' </summary>
    Public Shared LiftTypeProperty As DependencyProperty = DependencyProperty.Register("LiftType",
        GetType(VerticalLiftTypes),
        GetType(ArcControl),
        New PropertyMetadata(VerticalLiftTypes.None))
    Public Property LiftType() As VerticalLiftTypes
        Get
            Return CType(GetValue(LiftTypeProperty), VerticalLiftTypes)
        End Get
        Set(ByVal value As VerticalLiftTypes)
            SetValue(LiftTypeProperty, value)
        End Set
    End Property
#End Region


#Region " Define Property ShowDirectionArrowTemp "
    ''' <summary>Temporary Binding ShowArrowDirection property</summary>
    Public Shared ShowDirectionArrowTempProperty As DependencyProperty = DependencyProperty.Register("ShowDirectionArrowTemp",
            GetType(Boolean),
            GetType(ArcControl),
            New UIPropertyMetadata(False))

    Public Property ShowDirectionArrowTemp As Boolean
        Get
            Return CType(GetValue(ShowDirectionArrowTempProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            ' The drawing logic in this setter runs only for assignments made through the wrapper,
            ' such as the one in IsElevator.
            SetValue(ShowDirectionArrowTempProperty, value)
            ' Turning the switch on draws arrows only on a one-way line; turning it off clears
            ' them only if the global option would not show them anyway.
            If value Then
                '= SHOW THE DIRECTION ARROWS THAT THE LIFT CAN MOVE ACROSS,
                ' IF IT IS ONE-WAY, THEN SHOW THE REAL END_CAP ARROW, OTHERWISE
                ' DRAW THE ARROW AS A FLAG TO DISPLAY THE DIRECTION OF MOTION.

                If Not Me.IsTwoWay Then
                    Me.DrawArrowDashes()
                End If

            Else
                ' disabled > check if the real Direction Arrows are supposed to
                ' be Displaying. if NOT, then hide this arrow
                If Not GlobalFunctions.GlobalDisplaySettings.PathShowEndCap Then
                    ' When the global option is on, the arrows stay because PathShowEndCap alone
                    ' still asks for them.
                    Me.RemoveArrowDashes()
                End If

            End If

        End Set
    End Property
#End Region


    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)


    End Sub

    ''' <summary>
    ''' Rebuilds the arrow pattern from scratch. It clears the old stroke, exits when force-hidden,
    ''' two-way or zero-length, rebinds MyDashLine's visibility, then places arrow shapes along the
    ''' line and paints them into a DrawingBrush used as MyDashLine's stroke.
    ''' </summary>
    Public Sub DrawArrowDashes()

        ' spacing is reset from StrokeThickness on each call so repeated calls do not compound the
        ' 0.4 factor applied below.
        spacing = StrokeThickness
        dist = 0
        ' Clearing first means any early exit below leaves no arrows rather than stale ones.
        Me.RemoveArrowDashes()

        If ForceHideArrowDashes = True Then
            Exit Sub
        End If
        If IsTwoWay = True Then
            Exit Sub
        End If

        'BINDING
        Dim MLB As New MultiBinding
        ' The visibility binding is created again because RemoveArrowDashes just set a local
        ' Visibility value, which replaces any earlier binding.
        Dim b1 As New Binding("BindableDisplaySettings.PathShowEndCap")
        b1.Source = Application.Current
        MLB.Bindings.Add(b1)
        Dim b2 As New Binding("ShowDirectionArrowTemp")
        b2.Source = Me
        MLB.Bindings.Add(b2)

        MLB.Converter = New AnyTrueBooleanToVisibilityVisibleConverter

        ' visibility bind the ArrowDashes to the display settings options, ANY TRUE
        Me.MyDashLine.SetBinding(TextBlock.VisibilityProperty, MLB)

        Dim StartX As Double = Me.Point1.X
        Dim StartY As Double = Me.Point1.Y
        Dim EndX As Double = Me.Point2.X
        Dim EndY As Double = Me.Point2.Y
        Dim pt As Point
        Dim pt2 As Point
        pt = New Point(Me.Point1.X, Me.Point1.Y)
        pt2 = New Point(Me.Point2.X, Me.Point2.Y)

        ' A zero-length line has no direction to show, so it ends up with no arrows.
        If pt.Equals(pt2) Then
            Exit Sub
        End If

        Dim LineLength As Double
        Dim Remainder As Double

        Dim dashCount As Double
        Dim Arrowpts() As Point

        Dim myDrawingBrush2 As DrawingBrush
        Dim gd2 As GeometryDrawing

        Dim geometryGroup2 As GeometryGroup = New GeometryGroup()

        ' Arrow pitch is 40% of the stroke thickness; a thickness of 10 gives a step of 4.
        spacing *= 0.4

        '= Find the remainder of the LineLength over the dash spacing
        LineLength = GlobalFunctions.DistanceBetween(pt, pt2)
        ' Example: length 50 with spacing 4 gives remainder 2, a trimmed length of 48 and 12
        ' dashes.
        Remainder = LineLength Mod spacing

        '= Subtract the remainder so that the Arrowpts() does not return a value lower
        ' than 2 (the required number of points to create a line)
        LineLength = LineLength - Remainder
        ' The division is exact after trimming, so dashCount is a whole number of spacing steps.
        dashCount = CDbl(LineLength / spacing)

        ' The points are spread over the full untrimmed segment; in the example, 12 points about
        ' 4.17 apart, the last one on Point2.
        Arrowpts = PointsAlongALine(pt, pt2, CInt(dashCount))

        Dim pc2 As PointCollection
        ' Every second point gets an arrow, so 12 points give arrows at indices 0, 2 and so on up
        ' to 10: six arrows, each built by CreateArrowAsDash from the line start, that point and
        ' the spacing.
        For i As Integer = 0 To Arrowpts.Length - 1 Step 2
            pc2 = GlobalFunctions.CreateArrowAsDash(pt, Arrowpts(i), spacing)
            geometryGroup2.Children.Add(PointCollectionToGeometry(pc2))
        Next i

        '= Draw and fill arrow (since dimensions were calculated above)
        gd2 = New GeometryDrawing(Me.ShadowColorBrush, New System.Windows.Media.Pen(Me.ShadowColorBrush, 1), geometryGroup2)

        myDrawingBrush2 = New DrawingBrush(gd2)
        ' Stretch.Fill scales the drawing to the area MyDashLine paints, so the arrows'
        ' coordinates count only relative to one another.
        myDrawingBrush2.Stretch = Stretch.Fill
        MyDashLine.Stroke = CType(myDrawingBrush2, System.Windows.Media.Brush)

    End Sub

    ''' <summary>
    ''' Turns a point list into one closed figure: the first point is the start and the rest form a
    ''' single PolyLineSegment. An empty list gives a figure with no segments, and Nothing gives
    ''' Geometry.Empty.
    ''' </summary>
    Private Function PointCollectionToGeometry(ByVal pc As PointCollection) As System.Windows.Media.Geometry
        'Called when the Arrow() was sent

        Dim myPathFigure As New PathFigure()

        If Not pc Is Nothing Then

            If pc.Count > 0 Then
                myPathFigure.StartPoint = pc(0)

                If pc.Count > 1 Then
                    ' Sized Count - 1 because pc(0) is already the start point; three points give
                    ' a two-element array.
                    Dim p(pc.Count - 2) As Point

                    For i As Integer = 1 To pc.Count - 1
                        p(i - 1) = pc(i)
                    Next i
                    myPathFigure.Segments.Add(New PolyLineSegment(p, True))
                End If

                ' Closing the figure joins the last point back to the first, so an arrow outline
                ' needs no repeated start point.
                myPathFigure.IsClosed = True

            End If

            Dim pathGeometry As New PathGeometry()
            pathGeometry.Figures.Add(myPathFigure)
            ' EvenOdd leaves overlapping inner regions unfilled rather than filling every enclosed
            ' area.
            pathGeometry.FillRule = FillRule.EvenOdd

            Return pathGeometry

        Else
            Return Geometry.Empty

        End If

    End Function

    ''' <summary>
    ''' Call this when discarding the control; until then the global events keep it referenced and
    ''' still drive its redraws. ClearAllBindings covers bindings set on this control itself, such
    ''' as ArcVisibility and Cursor.
    ''' </summary>
    Public Sub DisposeOfArcControl()
        RemoveHandler GlobalFunctions.GlobalEventThingy.NodeMovingStarted, AddressOf GlobalEvents_Instance_NodeMovingStarted
        RemoveHandler GlobalFunctions.GlobalEventThingy.NodeMovingStopped, AddressOf GlobalEvents_Instance_NodeMovingStopped
        RemoveHandler GlobalFunctions.GlobalEventThingy.DisplaySettings_PathShowEndCapChanged, AddressOf Me.GlobalEvents_DisplaySettings_PathShowEndCapChanged
        BindingOperations.ClearAllBindings(Me)
    End Sub

    ''' <summary>
    ''' Returns count points at the fractions i/count for i from 1 to count, so pt2 is included and
    ''' pt is not. A count of zero or less gives an empty array, since Max keeps the upper bound at
    ''' -1 and the loop does not run.
    ''' </summary>
    Private Shared Function PointsAlongALine(ByVal pt As Point, ByVal pt2 As Point, ByVal count As Integer) As Point()
        Dim pts(Math.Max(count, 0) - 1) As Point
        For i As Integer = 1 To count
            ' VB's / operator always divides in floating point, so i/count is a true fraction even
            ' though both are Integers.
            pts(i - 1) = pt + (pt2 - pt) * (i / count)
        Next
        Return pts
    End Function

    ''' <summary>
    ''' Collapsing sets a local value, which replaces the visibility MultiBinding on MyDashLine;
    ''' this is why each drawing path recreates that binding before it shows arrows.
    ''' </summary>
    Public Sub RemoveArrowDashes()
        Me.MyDashLine.Visibility = Visibility.Collapsed
        'hide the arrow dashes
        Me.MyDashLine.Stroke = Nothing

    End Sub


    ''' <summary>
    ''' Moves from a along a - b, the direction pointing away from b, scaled by distance.
    ''' </summary>
    Private Function CalculatePoint(a As Vector2, b As Vector2, distance As Integer) As Point
        Dim ab As Vector2 = a - b
        Return a + ab.UnitVector * distance
    End Function

    ''' <summary>
    ''' Returns the run and rise from start to end through the ByRef arguments; (1,2) to (4,6)
    ''' yields X = 3 and Y = 4.
    ''' </summary>
    Private Sub EquationOfALine(ByVal start As Point, ByVal [end] As Point, ByRef X As Double, ByRef Y As Double)

        Y = CType([end].Y - start.Y, Double)
        X = CType([end].X - start.X, Double)

    End Sub

    ''' <summary>
    ''' Running offset for AddArrowDash; DrawArrowDashes resets it to 0 on each call.
    ''' </summary>
    Dim dist As Double = 0
    ''' <summary>
    ''' The starting value is replaced at the top of every DrawArrowDashes call, which sets spacing
    ''' from StrokeThickness and then scales it by 0.4.
    ''' </summary>
    Dim spacing As Double = StrokeThickness * 1.5

    ''' <summary>If True, force-hide arrow dashes, ignore the other property visibility bindings</summary>
    Public ForceHideArrowDashes As Boolean = False

    ''' <summary>
    ''' Advances dist by one spacing step and builds an arrow polygon at that distance from Point1,
    ''' heading away from Point2. Its parameters hide the Point1 and Point2 properties inside this
    ''' method.
    ''' </summary>
    Private Sub AddArrowDash(ByVal Point1 As Point, ByVal Point2 As Point)
        dist += spacing

        Dim x0 As Double = Point1.X
        Dim y0 As Double = Point1.Y
        Dim x1 As Double = Point2.X
        Dim y1 As Double = Point2.Y

        Dim ptl As Point = CalculatePoint(New Vector2(x0, y0), New Vector2(x1, y1), CInt(dist))

        Dim pt1 As New Point(x0, y0)

        ' The arrow is built with the same CreateArrowAsDash helper that DrawArrowDashes uses,
        ' with the current spacing as its size.
        Dim geo As PointCollection = GlobalFunctions.CreateArrowAsDash(pt1, ptl, spacing)

        'create a triangle!!!!!

        Dim poly2 As New Polygon
        poly2.StrokeThickness = 0
        poly2.Points = geo

    End Sub


    ''' <summary>
    ''' Creates an outlined, unfilled square half a spacing step wide, places it at DashPnt through
    ''' the Canvas attached properties, then lets pending dispatcher work run through
    ''' GlobalFunctions.DoEvents.
    ''' </summary>
    Private Sub AddArrowDash2(ByVal LineStartPnt As Point, ByVal DashPnt As Point)
        Dim rect As New Rectangle
        rect.Width = spacing / 2
        rect.Height = spacing / 2
        rect.Stroke = System.Windows.Media.Brushes.Black
        rect.Fill = Nothing


        Canvas.SetLeft(rect, DashPnt.X)
        Canvas.SetTop(rect, DashPnt.Y)
        GlobalFunctions.DoEvents()

    End Sub


End Class
