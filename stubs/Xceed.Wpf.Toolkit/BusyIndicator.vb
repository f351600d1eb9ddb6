' Stand-in for the Extended WPF Toolkit's BusyIndicator: shows its content and, while IsBusy, a shaded layer over it that shows BusyContent.
Namespace Xceed.Wpf.Toolkit

    Public Class BusyIndicator
        Inherits ContentControl

        ''' <summary>
        ''' IsBusy shows the layer at once in this stub. The toolkit's BusyIndicator first waits for
        ''' DisplayAfter (100 ms by default), and it also shows a progress bar beside the busy
        ''' content.
        ''' </summary>
        Public Shared ReadOnly IsBusyProperty As DependencyProperty = DependencyProperty.Register("IsBusy", GetType(Boolean), GetType(BusyIndicator),
            New PropertyMetadata(False, Sub(d, e) CType(d, BusyIndicator)._busyLayer.Visibility = If(e.NewValue, Visibility.Visible, Visibility.Collapsed)))
        Public Shared ReadOnly BusyContentProperty As DependencyProperty = DependencyProperty.Register("BusyContent", GetType(Object), GetType(BusyIndicator), New PropertyMetadata("Please wait..."))

        Private ReadOnly _root As New Grid
        Private ReadOnly _busyLayer As New Grid With {.Visibility = Visibility.Collapsed, .Background = New SolidColorBrush(Color.FromArgb(&H88, &HFF, &HFF, &HFF))}

        Public Sub New()
            Template = Nothing
            Dim main As New ContentPresenter, busy As New ContentPresenter
            main.SetBinding(ContentPresenter.ContentProperty, New Binding("Content") With {.Source = Me})
            busy.SetBinding(ContentPresenter.ContentProperty, New Binding("BusyContent") With {.Source = Me})
            _busyLayer.Children.Add(New Border With {.Child = busy, .Background = Brushes.White, .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1),
                                    .Padding = New Thickness(12), .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center})
            _root.Children.Add(main)
            _root.Children.Add(_busyLayer)
            AddVisualChild(_root)
        End Sub

        Public Property IsBusy As Boolean
            Get
                Return GetValue(IsBusyProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsBusyProperty, value)
            End Set
        End Property

        Public Property BusyContent As Object
            Get
                Return GetValue(BusyContentProperty)
            End Get
            Set(value As Object)
                SetValue(BusyContentProperty, value)
            End Set
        End Property

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _root
        End Function

    End Class

End Namespace
