' Holds the map display options as bindable state: each setter stores its value and raises
' PropertyChanged so bound views refresh, and several setters cascade into others. PathWidth drags
' RouteWidth along, and NodeSize and NodeBorderVisible recompute NodeBorderThickness unless
' IsNodeBorderThicknessFrozen is on. NodeBorderColor rebuilds NodeBorderColorBrush. The ForceHide
' properties save the current visibility flag and restore it when released. Members marked
' JsonIgnore are session state left out of Newtonsoft.Json serialization, while the rest are
' written out.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports SynoRia.GlobalFunctions
Imports Newtonsoft.Json


Public Class DisplaySettings
  Implements INotifyPropertyChanged

  Private _pathColorBrush As Brush = Brushes.Yellow
  Private _PathBorderColorBrush As Brush = Brushes.Black
  Private _PathWidth As Double = 5
  Private _PathArrowHeadSize As Size = New Size(10, 10)
  Private _PathEndCapPosition As LineEndCapPosition = LineEndCapPosition.MiddleOfLine
  Private _PathShowEndCap As Boolean = False
  Private _PathShowStreetNames As Boolean = False
  Private _PathAllowDiagEdge As Boolean = True
  Private _PathAutoIsect As Boolean = True

  Private _RouteColor As SolidColorBrush = New SolidColorBrush(Color.FromArgb(207, 0, 218, 235))
  Private _RouteBorderColor As Color = Colors.Black
  ''' <summary>
  ''' Field initializers run in declaration order, so _PathWidth is already 5 here and the route
  ''' starts at 10, the 2:1 ratio that the PathWidth setter later checks for.
  ''' </summary>
  Private _RouteWidth As Double = _PathWidth * 2

  Private _NodeFillColorBrush As Brush = New SolidColorBrush(Color.FromArgb(167, 192, 192, 192))
  Private _NodeHighlightFillColorBrush As Brush = Brushes.Lime
  Private _NodeSize As Double = 15
  Private _NodeBorderThickness As Double = 1
  Private _NodeBorderVisible As Boolean = True
  Private _NodeBorderColor As Color = Colors.Black
  ''' <summary>
  ''' Built from _NodeBorderColor declared just above, so the starting brush matches the starting
  ''' color; after that only the NodeBorderColor setter keeps the two in step.
  ''' </summary>
  Private _NodeBorderColorBrush As Brush = New SolidColorBrush(_NodeBorderColor)
  Private _NodeIconVisible As Boolean = True
  Private _IsNodePopupOpen As Boolean = False

  Private _FlagSizes As ObservableCollection(Of FlagSize)
  ''' <summary>
  ''' Placeholder only; the constructor replaces it with the entry marked Selected in FlagSizes.
  ''' </summary>
  Private _FlagSize As FlagSize = New FlagSize("XX-Small", 16)
  Private _Mode As Action = Action.Pan

  Private _NodeVisibility As Visibility = Visibility.Visible
  Private _ArcVisibility As Visibility = Visibility.Visible

  <JsonIgnoreAttribute>
  Property NodeVisibility As Visibility
    Get
      Return _NodeVisibility
    End Get
    Set(value As Visibility)
      _NodeVisibility = value
      OnPropertyChanged("NodeVisibility")
    End Set
  End Property

  <JsonIgnoreAttribute>
  Property ArcVisibility As Visibility
    Get
      Return _ArcVisibility
    End Get
    Set(value As Visibility)
      _ArcVisibility = value
      OnPropertyChanged("ArcVisibility")
    End Set
  End Property

  <JsonIgnoreAttribute>
  Property Mode As Action
    Get
      Return _Mode
    End Get
    Set(value As Action)
      If _Mode <> value Then
        _Mode = value
        OnPropertyChanged("Mode")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Plain auto-property with no change notification; while True, NodeSize and NodeBorderVisible
  ''' leave NodeBorderThickness untouched.
  ''' </summary>
  Property IsNodeBorderThicknessFrozen As Boolean = False

  REM Constructor
  Sub New()
    ' FlagSizes must be filled before FlagSize is assigned, because the FlagSize setter walks this
    ' collection to set each Selected flag.
    Me.FlagSizes = New ObservableCollection(Of FlagSize)()
    Me.FlagSizes.Add(New FlagSize("XX-Small", 16))
    Me.FlagSizes.Add(New FlagSize("X-Small", 24))
    Me.FlagSizes.Add(New FlagSize("Small", 32))
    Me.FlagSizes.Add(New FlagSize("Medium", 48))
    ' Last is the Medium entry just added, so Medium (48) becomes the default, and the query below
    ' finds it as the only marked entry.
    Me.FlagSizes.Last.Selected = True
    Me.FlagSizes.Add(New FlagSize("Large", 64))
    Me.FlagSizes.Add(New FlagSize("X-Large", 128))
    Me.FlagSizes.Add(New FlagSize("XX-Large", 256))
    Me.FlagSize = Me.FlagSizes.Where(Function(f) f.Selected).ElementAtOrDefault(0)
  End Sub

  Property FlagSize As FlagSize
    Get
      Return Me._FlagSize
    End Get
    Set(value As FlagSize)
      Me._FlagSize = value
      ' Every item is visited, matched by reference: value is marked Selected and others are
      ' cleared, so a FlagSize not taken from FlagSizes clears
      ' every selection.
      For Each f In Me.FlagSizes
        If _FlagSize IsNot f Then
          f.Selected = False
        Else
          f.Selected = True
        End If
      Next
      OnPropertyChanged("FlagSize")
    End Set
  End Property
  <JsonIgnoreAttribute>
  Property FlagSizes As ObservableCollection(Of FlagSize)
    Get
      Return _FlagSizes
    End Get
    Set(value As ObservableCollection(Of FlagSize))
      Me._FlagSizes = value
      OnPropertyChanged("FlagSizes")
    End Set
  End Property


  <JsonIgnoreAttribute>
  Property IsNodePopupOpen As Boolean
    Get
      Return _IsNodePopupOpen
    End Get
    Set(value As Boolean)
      _IsNodePopupOpen = value
      OnPropertyChanged("IsNodePopupOpen")
    End Set
  End Property

  Property PathColorBrush As Brush
    Get
      Return _pathColorBrush
    End Get
    Set(value As Brush)
      ' IsNot compares references, so a different brush instance with the same color still counts
      ' as a change and raises the event.
      If _pathColorBrush IsNot value Then
        _pathColorBrush = value
        OnPropertyChanged("PathColorBrush")
      End If
    End Set
  End Property

  Property PathBorderColorBrush As Brush
    Get
      Return _PathBorderColorBrush
    End Get
    Set(value As Brush)
      If _PathBorderColorBrush IsNot value Then
        _PathBorderColorBrush = value
        OnPropertyChanged("PathBorderColorBrush")
      End If
    End Set
  End Property

  Property RouteColor As Brush
    Get
      Return _RouteColor
    End Get
    Set(value As Brush)
      If Not _RouteColor.Equals(value) Then
        _RouteColor = value
        OnPropertyChanged("RouteColor")
      End If
    End Set
  End Property

  Property RouteBorderColor As Color
    Get
      Return _RouteBorderColor
    End Get
    Set(value As Color)
      If _RouteBorderColor <> value Then
        _RouteBorderColor = value
        OnPropertyChanged("RouteBorderColor")
      End If
    End Set
  End Property

  Property NodeFillColorBrush As Brush
    Get
      Return _NodeFillColorBrush
    End Get
    Set(value As Brush)
      If Not _NodeFillColorBrush.Equals(value) Then
        _NodeFillColorBrush = value
        OnPropertyChanged("NodeFillColorBrush")
      End If
    End Set
  End Property

  Property NodeHighlightFillColorBrush As Brush
    Get
      Return _NodeHighlightFillColorBrush
    End Get
    Set(value As Brush)
      If Not _NodeHighlightFillColorBrush.Equals(value) Then
        _NodeHighlightFillColorBrush = value
        OnPropertyChanged("NodeHighlightFillColorBrush")
      End If
    End Set
  End Property

  Property PathWidth As Double
    Get
      Return _PathWidth
    End Get
    Set(value As Double)
      ' The old width is captured before assigning so RouteWidth can follow only while it is still
      ' exactly twice that value: from 5 and 10, setting 6 moves the route to 12, but a route set
      ' by hand to 15 stays at 15.
      Dim old As Double = _PathWidth
      _PathWidth = value
      OnPropertyChanged("PathWidth")
      If Me.RouteWidth = old * 2 Then
        Me.RouteWidth = value * 2
      End If
    End Set
  End Property

  Property PathArrowHeadSize As Size
    Get
      Return _PathArrowHeadSize
    End Get

    Set(value As Size)
      _PathArrowHeadSize = value
      OnPropertyChanged("PathArrowHeadSize")
    End Set
  End Property
  Property PathEndCapPosition As LineEndCapPosition
    Get
      Return _PathEndCapPosition
    End Get

    Set(value As LineEndCapPosition)
      _PathEndCapPosition = value
      OnPropertyChanged("PathEndCapPosition")
    End Set
  End Property

  Property RouteWidth As Double
    Get
      Return _RouteWidth
    End Get
    Set(value As Double)
      _RouteWidth = value
      OnPropertyChanged("RouteWidth")
    End Set
  End Property

  Property PathShowStreetNames As Boolean
    Get
      Return _PathShowStreetNames
    End Get
    Set(value As Boolean)
      _PathShowStreetNames = value
      OnPropertyChanged("PathShowStreetNames")
    End Set
  End Property

  Property PathShowEndCap As Boolean
    Get
      Return _PathShowEndCap
    End Get
    Set(value As Boolean)
      _PathShowEndCap = value
      OnPropertyChanged("PathShowEndCap")
      ' After the binding notification, the change is also raised through GlobalEventThingy so its
      ' subscribers hear of it.
      GlobalEventThingy.Raise_DisplaySettings_PathShowEndCapChanged()
    End Set
  End Property

  Property NodeSize As Double
    Get
      Return _NodeSize
    End Get
    Set(value As Double)
      _NodeSize = value
      OnPropertyChanged("NodeSize")
      If Not Me.IsNodeBorderThicknessFrozen Then
        ' The border scales at 5% of node size, e.g. size 15 gives 0.75 and size 40 gives 2; the
        ' thickness setter still stores 0 if the border is hidden.
        NodeBorderThickness = value * 0.05
      End If
    End Set
  End Property

  Property NodeBorderThickness As Double
    Get
      Return _NodeBorderThickness
    End Get
    Set(value As Double)
      ' While the border is hidden any requested thickness is discarded and the stored value is
      ' held at 0, so a nonzero thickness only returns once NodeBorderVisible is set True and
      ' recomputes it. Both branches raise the event only on an actual change.
      If NodeBorderVisible Then
        If _NodeBorderThickness <> value Then
          _NodeBorderThickness = value
          OnPropertyChanged("NodeBorderThickness")
        End If
      Else
        If _NodeBorderThickness <> 0.0 Then
          _NodeBorderThickness = 0.0
          OnPropertyChanged("NodeBorderThickness")
        End If
      End If
    End Set
  End Property

  Property NodeBorderVisible As Boolean
    Get
      Return _NodeBorderVisible
    End Get
    Set(value As Boolean)
      ' The flag is stored before the thickness is touched because the NodeBorderThickness setter
      ' reads NodeBorderVisible; in the other order, turning the border on would leave the
      ' thickness at 0.
      _NodeBorderVisible = value
      OnPropertyChanged("NodeBorderVisible")
      If value = False Then
        ' When frozen, hiding the border keeps the current thickness and showing it does not
        ' recompute from NodeSize.
        If Not Me.IsNodeBorderThicknessFrozen Then
          Me.NodeBorderThickness = 0
        End If
      Else
        If Not Me.IsNodeBorderThicknessFrozen Then
          Me.NodeBorderThickness = Me.NodeSize * 0.05
        End If
      End If
    End Set
  End Property
  <JsonIgnoreAttribute>
  Public Property IsAChildWindowOpen As Boolean
    Get
      Return _IsAChildWindowOpen
    End Get

    Set(value As Boolean)
      _IsAChildWindowOpen = value
      OnPropertyChanged("IsAChildWindowOpen")
    End Set
  End Property

  Private _IsAChildWindowOpen As Boolean = False

  ''' <summary>
  ''' Starts True because _NodeIconVisible above is already initialized; holds the icon state to
  ''' bring back when ForceHideNodeIcons is released.
  ''' </summary>
  Private _prevNodeIconVisible As Boolean = _NodeIconVisible

  <JsonIgnoreAttribute>
  Property ForceHideNodeIcons As Boolean
    Get
      Return _ForceHideNodeIcons
    End Get
    Set(value As Boolean)
      If _ForceHideNodeIcons <> value Then
        _ForceHideNodeIcons = value
        OnPropertyChanged("ForceHideNodeIcons")
        ' Only a real change acts, so forcing twice cannot overwrite the saved state with False.
        ' Any NodeIconVisible change made while forced is lost on release, since the saved value
        ' is written back.
        If _ForceHideNodeIcons Then
          _prevNodeIconVisible = Me.NodeIconVisible
          Me.NodeIconVisible = False
        Else
          Me.NodeIconVisible = _prevNodeIconVisible
        End If
      End If

    End Set
  End Property

  Dim _ForceHideNodeIcons As Boolean = False

  Property NodeIconVisible As Boolean
    Get
      Return _NodeIconVisible
    End Get
    Set(value As Boolean)
      _NodeIconVisible = value
      OnPropertyChanged("NodeIconVisible")
    End Set
  End Property

  Property NodeBorderColor As Color
    Get
      Return _NodeBorderColor
    End Get
    Set(value As Color)
      _NodeBorderColor = value
      OnPropertyChanged("NodeBorderColor")
      ' A new SolidColorBrush is made on each color change so the brush follows; setting
      ' NodeBorderColorBrush directly does not update NodeBorderColor.
      Me.NodeBorderColorBrush = New SolidColorBrush(value)
    End Set
  End Property

  Property NodeBorderColorBrush As Brush
    Get
      Return _NodeBorderColorBrush
    End Get
    Set(value As Brush)
      _NodeBorderColorBrush = value
      OnPropertyChanged("NodeBorderColorBrush")
    End Set
  End Property

  Property StarVisible As Boolean
    Get
      Return _StarVisible
    End Get

    Set(value As Boolean)
      _StarVisible = value
      OnPropertyChanged("StarVisible")
    End Set
  End Property

  <JsonIgnoreAttribute>
  Property ForceHideStars As Boolean
    Get
      Return _ForceHideStars
    End Get
    Set(value As Boolean)
      ' Same save-and-restore scheme as ForceHideNodeIcons, applied to StarVisible;
      ' _PrevStarVisible starts True to match the default of StarVisible.
      If _ForceHideStars <> value Then
        _ForceHideStars = value
        OnPropertyChanged("ForceHideStars")
        If _ForceHideStars Then
          _PrevStarVisible = Me.StarVisible
          Me.StarVisible = False
        Else
          Me.StarVisible = _PrevStarVisible
        End If
      End If

    End Set
  End Property
  Private _ForceHideStars As Boolean = False
  Private _PrevStarVisible As Boolean = True

  Property StarFillColorBrush As Brush
    Get
      Return _StarFillColorBrush
    End Get

    Set(value As Brush)
      _StarFillColorBrush = value
      OnPropertyChanged("StarFillColorBrush")
    End Set
  End Property

  Property StarBorderColorBrush As Brush
    Get
      Return _StarBorderColorBrush
    End Get

    Set(value As Brush)
      _StarBorderColorBrush = value
      OnPropertyChanged("StarBorderColorBrush")
    End Set
  End Property

  Property StarBorderVisible As Boolean
    Get
      Return _StarBorderVisible
    End Get

    Set(value As Boolean)
      _StarBorderVisible = value
      OnPropertyChanged("StarBorderVisible")
    End Set
  End Property

  Private _StarFillColorBrush As Brush = Brushes.DodgerBlue
  Private _StarBorderVisible As Boolean = True
  Private _StarBorderColorBrush As Brush = Brushes.Black
  Private _StarVisible As Boolean = True


  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' Names passed here must match the property names exactly, or bound views will not refresh.
  ''' </summary>
  Private Sub OnPropertyChanged(propertyName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
  End Sub

End Class
