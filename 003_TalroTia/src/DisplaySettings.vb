' Holds the display options as one bindable object: each notifying setter raises PropertyChanged
' with its property's name so bound views refresh. Properties marked JsonIgnore are runtime-only,
' and the rest are serialized by Json.NET. Several setters cascade into others: PathWidth drags
' RouteWidth along, and NodeSize and NodeBorderVisible recompute NodeBorderThickness unless
' IsNodeBorderThicknessFrozen is set. NodeBorderColor rebuilds NodeBorderColorBrush, and the two
' ForceHide flags save and restore the visibility they override. Because NodeBorderThickness reads
' NodeBorderVisible, the order in which these properties are assigned, including during
' deserialization, changes the stored thickness.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json

Public Class DisplaySettings
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Runtime-only, like every JsonIgnore property here: its value is neither written to nor read
    ''' from the saved settings.
    ''' </summary>
    <JsonIgnore>
    Public Property NodeVisibility As Visibility
        Get
            Return _NodeVisibility
        End Get
        Set(value As Visibility)
            _NodeVisibility = value
            OnPropertyChanged("NodeVisibility")

        End Set
    End Property
    <JsonIgnore>
    Public Property ArcVisibility As Visibility
        Get
            Return _ArcVisibility
        End Get
        Set(value As Visibility)
            _ArcVisibility = value
            OnPropertyChanged("ArcVisibility")
        End Set
    End Property
    <JsonIgnore>
    Public Property Mode As Action
        Get
            Return _Mode
        End Get
        Set(ByVal value As Action)
            ' Notifies only when the new value differs, so reassigning the current mode raises
            ' nothing.
            If _Mode <> value Then
                _Mode = value
                Me.OnPropertyChanged("Mode")
            End If
        End Set
    End Property
    Dim _IsNodeBorderThicknessFrozen As Boolean
    ''' <summary>
    ''' This one is serialized but raises no PropertyChanged, so bound controls won't see a change
    ''' made in code. While True, NodeSize and NodeBorderVisible leave NodeBorderThickness alone. It
    ''' does not stop NodeBorderThickness's own setter from storing 0 while the border is hidden.
    ''' </summary>
    Public Property IsNodeBorderThicknessFrozen As Boolean
        Get
            Return _IsNodeBorderThicknessFrozen
        End Get
        Set(value As Boolean)
            _IsNodeBorderThicknessFrozen = value
        End Set
    End Property
    ''' <summary>
    ''' Besides storing the value, walks FlagSizes and sets Selected only on entries that are the
    ''' same instance (reference comparison with IsNot), clearing all the others. A value that is
    ''' not one of the collection's instances, or Nothing, leaves every entry unselected.
    ''' </summary>
    Public Property FlagSize As FlagSize
        Get
            Return _FlagSize
        End Get
        Set(ByVal value As FlagSize)
            _FlagSize = value
            ' set the correct flag to selected
            For Each f In FlagSizes
                If f IsNot value Then
                    f.Selected = False
                Else
                    f.Selected = True
                End If
            Next
            Me.OnPropertyChanged("FlagSize")
        End Set
    End Property

    Dim _FlagSizes As New ObservableCollection(Of FlagSize)
    Public Property FlagSizes As ObservableCollection(Of FlagSize)
        Get
            Return _FlagSizes
        End Get
        Set(ByVal value As ObservableCollection(Of FlagSize))
            ' Replacing the collection does not re-run the selection pass from FlagSize, so the
            ' Selected flags on the new entries stay as they came in.
            _FlagSizes = value
            Me.OnPropertyChanged("FlagSizes")
        End Set
    End Property
    Dim _IsNodePopupOpen As Boolean
    <JsonIgnore>
    Public Property IsNodePopupOpen As Boolean
        Get
            Return _IsNodePopupOpen
        End Get
        Set(ByVal value As Boolean)
            _IsNodePopupOpen = value
            Me.OnPropertyChanged("IsNodePopupOpen")
        End Set
    End Property
    Dim _pathColorBrush As Brush
    Public Property PathColorBrush As Brush
        Get
            Return _pathColorBrush
        End Get
        Set(ByVal value As Brush)
            ' Reference check: only a different Brush object triggers a notification, and changing
            ' the current brush in place goes through no setter at all.
            If _pathColorBrush IsNot value Then
                _pathColorBrush = value
                Me.OnPropertyChanged("PathColorBrush")
            End If
        End Set
    End Property
    Dim _PathBorderColorBrush As Brush
    Public Property PathBorderColorBrush As Brush
        Get
            Return _PathBorderColorBrush
        End Get
        Set(ByVal value As Brush)
            If _PathBorderColorBrush IsNot value Then
                _PathBorderColorBrush = value
                Me.OnPropertyChanged("PathBorderColorBrush")
            End If
        End Set
    End Property


    Dim _RouteColor As SolidColorBrush
    ''' <summary>
    ''' The backing field is a SolidColorBrush while the property accepts any Brush, so the assigned
    ''' value is converted on store. Only a SolidColorBrush or Nothing can be held, and any other
    ''' Brush type fails that conversion.
    ''' </summary>
    Public Property RouteColor As Brush
        Get
            Return _RouteColor
        End Get
        Set(ByVal value As Brush)
            ' Equals here is the shared Object.Equals, which accepts Nothing on either side, so
            ' clearing the brush or setting it from Nothing is handled.
            If Equals(_RouteColor, value) = False Then
                _RouteColor = value
                Me.OnPropertyChanged("RouteColor")
            End If
        End Set
    End Property
    Dim _RouteBorderColor As Color
    Public Property RouteBorderColor As Color
        Get
            Return _RouteBorderColor
        End Get
        Set(ByVal value As Color)
            ' Color is a value type compared by its channel values, so assigning an equal color
            ' raises nothing.
            If _RouteBorderColor <> value Then
                _RouteBorderColor = value
                Me.OnPropertyChanged("RouteBorderColor")
            End If
        End Set
    End Property


    Dim _NodeFillColorBrush As Brush
    Public Property NodeFillColorBrush As Brush
        Get
            Return _NodeFillColorBrush
        End Get
        Set(ByVal value As Brush)
            If Equals(_NodeFillColorBrush, value) = False Then
                _NodeFillColorBrush = value
                Me.OnPropertyChanged("NodeFillColorBrush")
            End If
        End Set
    End Property
    Dim _NodeHighlightFillColorBrush As Brush
    Public Property NodeHighlightFillColorBrush As Brush
        Get
            Return _NodeHighlightFillColorBrush
        End Get
        Set(ByVal value As Brush)
            If Equals(_NodeHighlightFillColorBrush, value) = False Then
                _NodeHighlightFillColorBrush = value
                Me.OnPropertyChanged("NodeHighlightFillColorBrush")
            End If
        End Set
    End Property
    Dim _PathWidth As Double
    Public Property PathWidth As Double
        Get
            Return _PathWidth
        End Get
        Set(ByVal value As Double)
            ' The old width is captured before the store so RouteWidth is kept at twice the path
            ' width only while it still follows that ratio. Example: with PathWidth 3 and
            ' RouteWidth 6, setting PathWidth to 4 makes RouteWidth 8; had RouteWidth been 7, it
            ' would stay 7. The test is an exact Double comparison.
            Dim dblTMP As Double = _PathWidth
            _PathWidth = value
            Me.OnPropertyChanged("PathWidth")
            If Me.RouteWidth = dblTMP * 2 Then
                Me.RouteWidth = value * 2
            End If
        End Set
    End Property
    Dim _PathArrowHeadSize As Size
    Public Property PathArrowHeadSize As size
        Get
            Return _PathArrowHeadSize
        End Get
        Set(ByVal value As Size)
            _PathArrowHeadSize = value
            Me.OnPropertyChanged("PathArrowHeadSize")
        End Set
    End Property
    Dim _PathEndCapPosition As LineEndCapPosition
    Public Property PathEndCapPosition As LineEndCapPosition
        Get
            Return _PathEndCapPosition
        End Get
        Set(ByVal value As LineEndCapPosition)
            _PathEndCapPosition = value
            Me.OnPropertyChanged("PathEndCapPosition")
        End Set
    End Property
    Dim _RouteWidth As Double
    ''' <summary>
    ''' A plain setter, but PathWidth rewrites this value whenever it equals twice the old path
    ''' width. A width set here therefore survives later PathWidth changes only if it breaks that
    ''' ratio.
    ''' </summary>
    Public Property RouteWidth As Double
        Get
            Return _RouteWidth
        End Get
        Set(ByVal value As Double)
            _RouteWidth = value
            Me.OnPropertyChanged("RouteWidth")
        End Set
    End Property
    Dim _PathShowStreetNames As Boolean
    Public Property PathShowStreetNames As Boolean
        Get
            Return _PathShowStreetNames
        End Get
        Set(ByVal value As Boolean)
            _PathShowStreetNames = value
            Me.OnPropertyChanged("PathShowStreetNames")
        End Set
    End Property
    Dim _PathShowEndCap As Boolean
    Public Property PathShowEndCap As Boolean
        Get
            Return _PathShowEndCap
        End Get
        Set(ByVal value As Boolean)
            _PathShowEndCap = value
            Me.OnPropertyChanged("PathShowEndCap")
            ' After notifying binders, also raises the end-cap event on
            ' GlobalFunctions.GlobalEventThingy for listeners that do not bind to this object.
            GlobalFunctions.GlobalEventThingy.Raise_DisplaySettings_PathShowEndCapChanged()
        End Set
    End Property
    Dim _PathAllowDiagEdge As Boolean
    Dim _PathAutoIsect As Boolean
    Dim _NodeSize As Double
    Public Property NodeSize As Double
        Get
            Return _NodeSize
        End Get
        Set(ByVal value As Double)
            _NodeSize = value
            Me.OnPropertyChanged("NodeSize")
            ' Thickness tracks 5% of the node size unless frozen, e.g. NodeSize 20 gives 1.0.
            ' NodeBorderThickness's own setter still turns that into 0 while the border is hidden.
            If Not IsNodeBorderThicknessFrozen Then
                Me.NodeBorderThickness = value * 0.05
            End If

        End Set
    End Property
    Dim _NodeBorderThickness As Double
    Public Property NodeBorderThickness As Double
        Get
            Return _NodeBorderThickness
        End Get
        Set(ByVal value As Double)
            ' While the border is visible, the requested thickness is stored and notified only on
            ' change. While hidden, every request is stored as 0: setting 2 with NodeBorderVisible
            ' False leaves 0, and showing the border later does not bring the 2 back.
            If Me.NodeBorderVisible Then
                If _NodeBorderThickness <> value Then
                    _NodeBorderThickness = value
                    Me.OnPropertyChanged("NodeBorderThickness")
                End If
            Else
                If _NodeBorderThickness = 0 Then

                Else
                    _NodeBorderThickness = 0
                    Me.OnPropertyChanged("NodeBorderThickness")
                End If

            End If
        End Set
    End Property

    Dim _NodeBorderVisible As Boolean
    Public Property NodeBorderVisible As Boolean
        Get
            Return _NodeBorderVisible
        End Get
        Set(ByVal value As Boolean)
            ' Must be stored before the thickness update below, because NodeBorderThickness's
            ' setter reads NodeBorderVisible. With the order reversed, showing the border would
            ' zero the freshly computed thickness.
            _NodeBorderVisible = value
            Me.OnPropertyChanged("NodeBorderVisible")

            ' Hiding sets thickness 0, and showing derives it from NodeSize (NodeSize 20 gives
            ' 1.0) rather than restoring an earlier thickness. When IsNodeBorderThicknessFrozen is
            ' True, the thickness is left untouched in both directions.
            If value = False Then

                If Not IsNodeBorderThicknessFrozen Then
                    Me.NodeBorderThickness = 0
                End If
            Else

                If Not IsNodeBorderThicknessFrozen Then
                    Me.NodeBorderThickness = Me.NodeSize * 0.05
                End If

            End If
        End Set
    End Property

    <JsonIgnore>
    Public Property IsAChildWindowOpen As Boolean
        Get
            Return _IsAChildWindowOpen
        End Get
        Set(ByVal value As Boolean)
            _IsAChildWindowOpen = value
            Me.OnPropertyChanged("IsAChildWindowOpen")
        End Set
    End Property
    Dim _prevNodeIconVisible As Boolean
    Dim _ForceHideNodeIcons As Boolean
    <JsonIgnore>
    Public Property ForceHideNodeIcons As Boolean
        Get
            Return _ForceHideNodeIcons
        End Get
        Set(ByVal value As Boolean)
            ' The change guard keeps a repeated True from overwriting the saved visibility with
            ' the already-forced False.
            If _ForceHideNodeIcons <> value Then
                _ForceHideNodeIcons = value
                OnPropertyChanged("ForceHideNodeIcons")
                If _ForceHideNodeIcons Then


                    ' Remembers the current choice so clearing the flag can restore it.
                    _prevNodeIconVisible = NodeIconVisible
                    NodeIconVisible = False
                Else

                    ' Restores the saved value, so any NodeIconVisible change made while icons
                    ' were forced hidden is overwritten here.
                    NodeIconVisible = _prevNodeIconVisible
                End If
            End If
        End Set
    End Property
    Dim _NodeIconVisible As Boolean
    Public Property NodeIconVisible As Boolean
        Get
            Return _NodeIconVisible
        End Get
        Set(ByVal value As Boolean)
            _NodeIconVisible = value
            Me.OnPropertyChanged("NodeIconVisible")
        End Set
    End Property
    Dim _IsAChildWindowOpen As Boolean
    Dim _NodeBorderColor As Color
    Public Property NodeBorderColor As Color
        Get
            Return _NodeBorderColor
        End Get
        Set(ByVal value As Color)
            _NodeBorderColor = value
            Me.OnPropertyChanged("NodeBorderColor")
            ' Each assignment builds a new SolidColorBrush so NodeBorderColorBrush follows the
            ' color. Setting NodeBorderColorBrush directly does not update NodeBorderColor.
            NodeBorderColorBrush = New SolidColorBrush(value)
        End Set
    End Property
    Dim _NodeBorderColorBrush As Brush
    Public Property NodeBorderColorBrush As Brush
        Get
            Return _NodeBorderColorBrush
        End Get
        Set(ByVal value As Brush)
            _NodeBorderColorBrush = value
            Me.OnPropertyChanged("NodeBorderColorBrush")
        End Set
    End Property
    Dim _Mode As Action
    Dim _NodeVisibility As Visibility
    Dim _ArcVisibility As Visibility
    Dim _FlagSize As FlagSize
    Dim _StarFillColorBrush As Brush
    Dim _StarBorderVisible As Boolean
    Dim _StarBorderColorBrush As Brush
    Dim _StarVisible As Boolean
    Public Property StarVisible As Boolean
        Get
            Return _StarVisible
        End Get
        Set(ByVal value As Boolean)
            _StarVisible = value
            Me.OnPropertyChanged("StarVisible")
        End Set
    End Property
    Dim _PrevStarVisible As Boolean
    Dim _ForceHideStars As Boolean
    <JsonIgnore>
    Public Property ForceHideStars As Boolean
        Get
            Return _ForceHideStars
        End Get
        Set(ByVal value As Boolean)
            ' Same save-and-restore scheme as ForceHideNodeIcons, applied to StarVisible, with the
            ' same guard against double-forcing.
            If _ForceHideStars <> value Then
                _ForceHideStars = value
                OnPropertyChanged("ForceHideStars")
                If _ForceHideStars Then

                    _PrevStarVisible = StarVisible
                    StarVisible = False
                Else

                    StarVisible = _PrevStarVisible
                End If
            End If
        End Set
    End Property
    Public Property StarFillColorBrush As Brush
        Get
            Return _StarFillColorBrush
        End Get
        Set(ByVal value As Brush)
            _StarFillColorBrush = value
            Me.OnPropertyChanged("StarFillColorBrush")
        End Set
    End Property
    Public Property StarBorderColorBrush As Brush
        Get
            Return _StarBorderColorBrush
        End Get
        Set(ByVal value As Brush)
            _StarBorderColorBrush = value
            Me.OnPropertyChanged("StarBorderColorBrush")
        End Set
    End Property

    Public Property StarBorderVisible As Boolean
        Get
            Return _StarBorderVisible
        End Get
        Set(ByVal value As Boolean)
            _StarBorderVisible = value
            Me.OnPropertyChanged("StarBorderVisible")
        End Set
    End Property


    ' ---------------------------------------------------------- INotify Stuff ------------------------------------------------
#Region "INOTIFY_J"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Property names are passed as literal strings, so a renamed property needs its string updated
    ''' or its bindings stop refreshing.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
