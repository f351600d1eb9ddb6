' Stand-in for the Extended WPF Toolkit's ColorPicker: a swatch button whose popup palette of the named colours sets SelectedColor; a click outside the open palette closes it and raises MouseDownOutsideCapturedElement.
Namespace Xceed.Wpf.Toolkit

    Public Class ColorPicker
        Inherits ToggleButton

        Public Shared ReadOnly SelectedColorProperty As DependencyProperty = DependencyProperty.Register("SelectedColor", GetType(Color), GetType(ColorPicker),
            New FrameworkPropertyMetadata(Colors.Black, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, ColorPicker)._swatch.Fill = New SolidColorBrush(e.NewValue)))

        Public Event MouseDownOutsideCapturedElement As MouseButtonEventHandler

        Private ReadOnly _swatch As New Rectangle With {.Fill = Brushes.Black, .Height = 14, .MinWidth = 24, .Stroke = Brushes.Gray}

        Public Sub New()
            Dim palette As New UniformGrid With {.Columns = 12, .Background = Brushes.White}
            ' The palette is one cell per public Colors property and nothing more; the toolkit's
            ' ColorPicker also offers standard and recent colour lists and an advanced mode.
            For Each p In GetType(Colors).GetProperties()
                Dim c As Color = p.GetValue(Nothing)
                Dim cell As New Border With {.Width = 14, .Height = 14, .Margin = New Thickness(1), .Background = New SolidColorBrush(c), .ToolTip = p.Name}
                AddHandler cell.MouseLeftButtonDown, Sub() SelectedColor = c
                palette.Children.Add(cell)
            Next
            Dim popup As New Popup With {.Child = palette, .StaysOpen = False, .Placement = PlacementMode.Bottom, .PlacementTarget = Me}
            popup.SetBinding(Popup.IsOpenProperty, New Binding("IsChecked") With {.Source = Me})
            AddHandler popup.MouseLeftButtonDown, Sub(s, e)
                                                      IsChecked = False
                                                      e.Handled = True
                                                  End Sub
            Dim face As New Grid
            face.Children.Add(_swatch)
            face.Children.Add(popup)
            Content = face
            Mouse.AddPreviewMouseDownOutsideCapturedElementHandler(Me, Sub(s, e) RaiseEvent MouseDownOutsideCapturedElement(Me, e))
        End Sub

        Public Property SelectedColor As Color
            Get
                Return GetValue(SelectedColorProperty)
            End Get
            Set(value As Color)
                SetValue(SelectedColorProperty, value)
            End Set
        End Property

        Public Property IsOpen As Boolean
            Get
                Return IsChecked = True
            End Get
            Set(value As Boolean)
                IsChecked = value
            End Set
        End Property

    End Class

End Namespace
