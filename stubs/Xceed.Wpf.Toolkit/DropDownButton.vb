' Stand-in for the Extended WPF Toolkit's DropDownButton: a toggle button that opens its DropDownContent in a popup below it and raises Opened.
Namespace Xceed.Wpf.Toolkit

    Public Class DropDownButton
        Inherits ToggleButton

        Public Event Opened As RoutedEventHandler

        Private ReadOnly _border As New Border With {.Background = Brushes.White, .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1)}

        Public Sub New()
            Dim popup As New Popup With {.Child = _border, .StaysOpen = False, .Placement = PlacementMode.Bottom, .PlacementTarget = Me}
            popup.SetBinding(Popup.IsOpenProperty, New Binding("IsChecked") With {.Source = Me})
            AddHandler popup.MouseLeftButtonDown, Sub(s, e) e.Handled = True
            AddLogicalChild(popup)
        End Sub

        Public Property IsOpen As Boolean
            Get
                Return IsChecked = True
            End Get
            Set(value As Boolean)
                IsChecked = value
            End Set
        End Property

        Public Property DropDownContent As Object
            Get
                Return _border.Child
            End Get
            Set(value As Object)
                _border.Child = value
            End Set
        End Property

        ''' <summary>
        ''' Only Opened is raised here; the toolkit's DropDownButton also raises a Closed event when
        ''' its popup shuts.
        ''' </summary>
        Protected Overrides Sub OnChecked(e As RoutedEventArgs)
            MyBase.OnChecked(e)
            RaiseEvent Opened(Me, New RoutedEventArgs)
        End Sub

    End Class

End Namespace
