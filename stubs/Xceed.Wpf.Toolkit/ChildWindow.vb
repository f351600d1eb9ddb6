' Stand-in for the Extended WPF Toolkit's ChildWindow: a framed panel with caption bar and close button, shown over its owner's content by Show() (a modal one shades and blocks the area around it) and hidden by Close() or DialogResult (the close button answers False).
Imports System.Windows.Threading

Namespace Xceed.Wpf.Toolkit

    Public Class ChildWindow
        Inherits ContentControl

        Public Enum StartupPosition
            Center
            Manual
        End Enum

        Public Enum OpenState
            Closed
            Open
        End Enum

        Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(ChildWindow))
        Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.Register("Icon", GetType(ImageSource), GetType(ChildWindow))

        Public Event Opened As EventHandler
        Public Event Closing As EventHandler(Of CancelEventArgs)
        Public Event Closed As EventHandler

        Private ReadOnly _root As New Grid
        Private ReadOnly _overlay As New Rectangle With {.Visibility = Visibility.Collapsed, .Margin = New Thickness(-10000)}
        Private ReadOnly _frame As New Border
        Private ReadOnly _titleBar As New DockPanel With {.Background = Brushes.SteelBlue}
        Private ReadOnly _closeButton As New Button With {.Content = "X", .Padding = New Thickness(5, 0, 5, 0)}
        Private ReadOnly _offset As New TranslateTransform
        Private _state As OpenState = OpenState.Closed
        Private _dialogResult As Boolean?
        Private _windowStyle As WindowStyle = WindowStyle.SingleBorderWindow
        Private _dragStart As Vector

        Shared Sub New()
            BackgroundProperty.OverrideMetadata(GetType(ChildWindow), New FrameworkPropertyMetadata(Brushes.White))
            BorderBrushProperty.OverrideMetadata(GetType(ChildWindow), New FrameworkPropertyMetadata(Brushes.Gray))
            BorderThicknessProperty.OverrideMetadata(GetType(ChildWindow), New FrameworkPropertyMetadata(New Thickness(1)))
        End Sub

        Public Sub New()
            ' The stub builds its frame, caption bar and overlay in code and drops any control
            ' template, whereas the toolkit's ChildWindow draws itself from a themed template, so
            ' restyling its template has no effect here.
            Template = Nothing
            Visibility = Visibility.Collapsed
            Dim shade As New Style(GetType(Rectangle))
            shade.Setters.Add(New Setter(Shape.FillProperty, New SolidColorBrush(Color.FromArgb(&H66, &H80, &H80, &H80))))
            _overlay.Style = shade
            Dim icon As New Image With {.Width = 16, .Height = 16, .Margin = New Thickness(2)}
            Bind(icon, Image.SourceProperty, "Icon")
            Dim caption As New TextBlock With {.Foreground = Brushes.White, .Margin = New Thickness(4, 2, 4, 2), .VerticalAlignment = VerticalAlignment.Center}
            Bind(caption, TextBlock.TextProperty, "Caption")
            DockPanel.SetDock(_closeButton, Dock.Right)
            AddHandler _closeButton.Click, Sub() DialogResult = False
            _titleBar.Children.Add(_closeButton)
            _titleBar.Children.Add(icon)
            _titleBar.Children.Add(caption)
            AddHandler _titleBar.MouseLeftButtonDown, AddressOf TitleBar_MouseLeftButtonDown
            AddHandler _titleBar.MouseMove, AddressOf TitleBar_MouseMove
            AddHandler _titleBar.MouseLeftButtonUp, Sub() _titleBar.ReleaseMouseCapture()
            Dim presenter As New ContentPresenter
            Bind(presenter, ContentPresenter.ContentProperty, "Content")
            Bind(presenter, ContentPresenter.ContentTemplateProperty, "ContentTemplate")
            Bind(presenter, MarginProperty, "Padding")
            Bind(presenter, HorizontalAlignmentProperty, "HorizontalContentAlignment")
            Bind(presenter, VerticalAlignmentProperty, "VerticalContentAlignment")
            Dim body As New DockPanel
            DockPanel.SetDock(_titleBar, Dock.Top)
            body.Children.Add(_titleBar)
            body.Children.Add(presenter)
            _frame.Child = body
            _frame.RenderTransform = _offset
            Bind(_frame, Border.BackgroundProperty, "Background")
            Bind(_frame, Border.BorderBrushProperty, "BorderBrush")
            Bind(_frame, Border.BorderThicknessProperty, "BorderThickness")
            _root.Children.Add(_overlay)
            _root.Children.Add(_frame)
            AddVisualChild(_root)
        End Sub

        Public Property Caption As String
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(value As String)
                SetValue(CaptionProperty, value)
            End Set
        End Property

        Public Property Icon As ImageSource
            Get
                Return GetValue(IconProperty)
            End Get
            Set(value As ImageSource)
                SetValue(IconProperty, value)
            End Set
        End Property

        Public Property ShowCloseButton As Boolean
            Get
                Return _closeButton.Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                _closeButton.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property ShowTitleBar As Boolean
            Get
                Return _titleBar.Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                _titleBar.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property WindowStyle As WindowStyle
            Get
                Return _windowStyle
            End Get
            Set(value As WindowStyle)
                _windowStyle = value
                ShowTitleBar = value <> WindowStyle.None
            End Set
        End Property

        Public Property IsModal As Boolean
            Get
                Return _overlay.Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                _overlay.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property OverlayStyle As Style
            Get
                Return _overlay.Style
            End Get
            Set(value As Style)
                _overlay.Style = value
            End Set
        End Property

        Public Property AllowMove As Boolean = True
        Public Property ShowInTaskbar As Boolean
        Public Property AllowsTransparency As Boolean
        Public Property WindowStartupLocation As StartupPosition = StartupPosition.Center
        Public Property FocusedElement As FrameworkElement

        Public Property WindowState As OpenState
            Get
                Return _state
            End Get
            Set(value As OpenState)
                If value = OpenState.Open Then Show() Else Close()
            End Set
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _state = OpenState.Open
            End Get
        End Property

        Public Property DialogResult As Boolean?
            Get
                Return _dialogResult
            End Get
            Set(value As Boolean?)
                _dialogResult = value
                Close()
            End Set
        End Property

        Public Sub Show()
            If IsOpen Then Return
            _dialogResult = Nothing
            _state = OpenState.Open
            Visibility = Visibility.Visible
            Panel.SetZIndex(Me, 1000)
            ' With Manual startup the stub only pins the frame to the top left, plus any drag
            ' offset; the toolkit's ChildWindow places it from its Left and Top properties, which
            ' this stub lacks.
            If WindowStartupLocation = StartupPosition.Center Then CenterChildWindow() Else Align(HorizontalAlignment.Left, VerticalAlignment.Top)
            If FocusedElement IsNot Nothing Then Dispatcher.BeginInvoke(DispatcherPriority.Input, New Action(Sub() FocusedElement.Focus()))
            RaiseEvent Opened(Me, EventArgs.Empty)
        End Sub

        Public Sub Close()
            If Not IsOpen Then Return
            Dim e As New CancelEventArgs
            RaiseEvent Closing(Me, e)
            If e.Cancel Then Return
            _state = OpenState.Closed
            Visibility = Visibility.Collapsed
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub

        Public Sub CenterChildWindow()
            _offset.X = 0
            _offset.Y = 0
            Align(HorizontalAlignment.Center, VerticalAlignment.Center)
        End Sub

        Private Sub Align(h As HorizontalAlignment, v As VerticalAlignment)
            _frame.HorizontalAlignment = If(Double.IsNaN(Width), h, HorizontalAlignment.Stretch)
            _frame.VerticalAlignment = If(Double.IsNaN(Height), v, VerticalAlignment.Stretch)
        End Sub

        Private Sub Bind(target As DependencyObject, dp As DependencyProperty, path As String)
            BindingOperations.SetBinding(target, dp, New Binding(path) With {.Source = Me})
        End Sub

        Private Sub TitleBar_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
            If Not AllowMove Then Return
            _dragStart = e.GetPosition(_root) - New Point(_offset.X, _offset.Y)
            _titleBar.CaptureMouse()
        End Sub

        Private Sub TitleBar_MouseMove(sender As Object, e As MouseEventArgs)
            If Not _titleBar.IsMouseCaptured Then Return
            Dim p = e.GetPosition(_root) - _dragStart
            _offset.X = p.X
            _offset.Y = p.Y
        End Sub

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
