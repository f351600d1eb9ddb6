' A WPF options panel of colour pickers, width inputs and a flag-size combo box, bound to the
' running Application object, with a hide button whose visibility is set by a dependency property.
' Open pickers are closed indirectly: clicks inside the control move focus to pathWidth, and its
' GotFocus handler closes every open picker in ColorPickerList. BrushColorConverter lets the
' pickers edit SolidColorBrush settings through their Color values.
Imports System
Imports System.Xml.Schema
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Xceed.Wpf.Toolkit


Public Class LineOptionsMenuControl

  ''' <summary>
  ''' Defaults to True, so the hide button starts visible. Each change runs ShowHideButton_Changed.
  ''' </summary>
  Public Shared ShowHideButtonProperty As DependencyProperty = DependencyProperty.Register("ShowHideButton", GetType(Boolean), GetType(LineOptionsMenuControl), New UIPropertyMetadata(True, AddressOf ShowHideButton_Changed))
  Public Event BtnHideClicked()

  Public Property ShowHideButton As Boolean
    Get
      ' GetValue returns Object; it is converted to Boolean implicitly.
      Return GetValue(ShowHideButtonProperty)
    End Get
    Set(value As Boolean)
      SetValue(ShowHideButtonProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' True makes the button Visible, False makes it Hidden (it keeps its layout space), and any
  ''' other value falls back to Visible.
  ''' </summary>
  Private Shared Sub ShowHideButton_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
    ' The callback is registered only for this type, so o is always a LineOptionsMenuControl.
    Dim ctl As LineOptionsMenuControl = o
    Select Case e.NewValue
      Case True
        ctl.btnHide.Visibility = Windows.Visibility.Visible
      Case False
        ctl.btnHide.Visibility = Windows.Visibility.Hidden
      Case Else
        ctl.btnHide.Visibility = Windows.Visibility.Visible
    End Select
  End Sub

  Private Sub btnHide_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnHide.MouseUp
    RaiseEvent BtnHideClicked()
  End Sub

  ''' <summary>
  ''' Holds all eight pickers, including both star pickers, so the focus handler can close whichever
  ''' are open.
  ''' </summary>
  Private ColorPickerList As New List(Of ColorPicker)
  Public Sub New()
    ' Added before InitializeComponent, so the "BrushColor" key is already in the control's
    ' resources while the markup loads.
    Resources.Add("BrushColor", New BrushColorConverter())
    InitializeComponent()
    ' Bindings without an explicit source resolve against the current Application instance.
    Me.DataContext = System.Windows.Application.Current
    AddHandler pathColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    AddHandler pathBorderColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    AddHandler RouteColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    AddHandler RouteBorderColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    AddHandler NodeFillColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    AddHandler NodeBorderColor.PreviewMouseUp, AddressOf Me.ColorPicker_PreviewMouseUp
    ColorPickerList.Add(pathColor)
    ColorPickerList.Add(pathBorderColor)
    ColorPickerList.Add(RouteColor)
    ColorPickerList.Add(RouteBorderColor)
    ColorPickerList.Add(NodeFillColor)
    ColorPickerList.Add(NodeBorderColor)
    ColorPickerList.Add(StarColor)
    ColorPickerList.Add(StarBorderColor)
  End Sub

  Private Sub LineOptionsMenuControl_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    ' Opening and at once shutting the drop-down while the combo box is not yet loaded makes it
    ' build its drop-down content at load time.
    If cbxFlagSize.IsLoaded = False Then
      cbxFlagSize.IsDropDownOpen = True
      cbxFlagSize.IsDropDownOpen = False
    End If
  End Sub

  Private Sub LineOptionsMenuControl_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
    Dim lineOpt As LineOptionsMenuControl = Nothing
    Try
      ' Any exception from the ancestor walk leaves lineOpt as Nothing, and the click is then
      ' ignored.
      lineOpt = VisualTreeHelperExtensions.FindAncestor(Of LineOptionsMenuControl)(e.OriginalSource)
    Catch ex As Exception

    End Try
    If IsNothing(lineOpt) = False Then
      ' If any picker is open, moving focus to pathWidth makes NodeSize_GotFocus close it.
      If Me.StarColor.IsOpen = True OrElse StarBorderColor.IsOpen = True _
        OrElse pathColor.IsOpen = True OrElse pathBorderColor.IsOpen = True _
        OrElse RouteColor.IsOpen = True OrElse RouteBorderColor.IsOpen = True _
        OrElse NodeFillColor.IsOpen = True OrElse NodeBorderColor.IsOpen = True Then
        pathWidth.Focus()
      End If
    End If
  End Sub

  Private Sub ColorPicker_PreviewMouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
  End Sub

  ''' <summary>
  ''' The sender is always one of the three inputs, never a picker in the list, so every open picker
  ''' gets closed.
  ''' </summary>
  Private Sub NodeSize_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles pathWidth.GotFocus, RouteWidth.GotFocus, NodeSize.GotFocus
    For Each picker As ColorPicker In ColorPickerList
      If picker IsNot sender = True Then
        If picker.IsOpen = True Then
          picker.IsOpen = False
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Runs when a click lands outside an open picker's captured element. If either the original or
  ''' the routed source lies inside a LineOptionsMenuControl, focus moves to pathWidth, which closes
  ''' the pickers.
  ''' </summary>
  Private Sub ColorPicker_MouseDownOutsideCapturedElement(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles StarBorderColor.MouseDownOutsideCapturedElement, StarColor.MouseDownOutsideCapturedElement, pathColor.MouseDownOutsideCapturedElement, pathBorderColor.MouseDownOutsideCapturedElement, RouteColor.MouseDownOutsideCapturedElement, RouteBorderColor.MouseDownOutsideCapturedElement, NodeFillColor.MouseDownOutsideCapturedElement, NodeBorderColor.MouseDownOutsideCapturedElement
    Dim lineOpt As LineOptionsMenuControl = Nothing
    Dim offOpt As LineOptionsMenuControl = Nothing

    Try
      lineOpt = VisualTreeHelperExtensions.FindAncestor(Of LineOptionsMenuControl)(e.OriginalSource)
      offOpt = VisualTreeHelperExtensions.FindAncestor(Of LineOptionsMenuControl)(e.Source)
    Catch ex As Exception

    End Try
    If IsNothing(lineOpt) = False OrElse IsNothing(offOpt) = False Then
      pathWidth.Focus()
    End If
  End Sub

End Class

''' <summary>
''' Shows a SolidColorBrush setting as the picker's colour and gives a new brush back.
''' </summary>
Public Class BrushColorConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
    ' Null values and brushes that are not solid are shown as Transparent.
    Return If(TypeOf value Is SolidColorBrush, CType(value, SolidColorBrush).Color, Colors.Transparent)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' The picker's Color is passed to the constructor through an implicit conversion from Object.
    Return New SolidColorBrush(value)
  End Function
End Class
