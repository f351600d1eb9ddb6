' Stand-in for WPFExtensions.Controls.ZoomControl: a content control that scales and pans its content (fill, original, zoom box, pan, Ctrl+wheel).
Namespace WPFExtensions.Controls

    Public Enum ZoomControlModes
        Fill
        Original
        Custom
    End Enum

    ''' <summary>Arrow leaves the inherited cursor; Magnifier shows a cross.</summary>
    Public Enum ZoomCursorType
        Arrow
        Magnifier
    End Enum

    ''' <summary>Lays the content out at its own size (ContentSize); its desired size is that size cut to the room given.</summary>
    Public Class ZoomContentPresenter
        Inherits ContentPresenter

        Public Property ContentSize As Size

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            ContentSize = MyBase.MeasureOverride(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Return New Size(Math.Min(constraint.Width, ContentSize.Width), Math.Min(constraint.Height, ContentSize.Height))
        End Function

        Protected Overrides Function ArrangeOverride(arrangeSize As Size) As Size
            MyBase.ArrangeOverride(ContentSize)
            Return arrangeSize
        End Function
    End Class

    Public Class ZoomControl
        Inherits ContentControl

        Public Shared ReadOnly ZoomProperty As DependencyProperty = DependencyProperty.Register("Zoom", GetType(Double), GetType(ZoomControl), New PropertyMetadata(1.0, AddressOf OnViewChanged))
        Public Shared ReadOnly TranslateXProperty As DependencyProperty = DependencyProperty.Register("TranslateX", GetType(Double), GetType(ZoomControl), New PropertyMetadata(0.0, AddressOf OnViewChanged))
        Public Shared ReadOnly TranslateYProperty As DependencyProperty = DependencyProperty.Register("TranslateY", GetType(Double), GetType(ZoomControl), New PropertyMetadata(0.0, AddressOf OnViewChanged))

        ''' <summary>Raised when a zoom asked for (fill, original, in, out, zoom box, wheel) has reached its end.</summary>
        Public Event ZoomAnimationFinished()
        ''' <summary>Raised on every change of Zoom, TranslateX or TranslateY.</summary>
        Public Event myevent()

        Public ReadOnly Property ZContentPresenter As New ZoomContentPresenter With {.HorizontalAlignment = HorizontalAlignment.Left, .VerticalAlignment = VerticalAlignment.Top}
        Public Property Mode As ZoomControlModes = ZoomControlModes.Fill
        Public Property IsAnimated As Boolean
        Public Property AreEventsForwarded As Boolean
        Public Property MinScale As Double = 0.01
        Private ReadOnly _root As New Grid With {.Background = Brushes.Transparent}
        Private ReadOnly _box As New Border With {.BorderBrush = Brushes.DodgerBlue, .BorderThickness = New Thickness(1), .Background = New SolidColorBrush(Color.FromArgb(40, 30, 144, 255)),
            .HorizontalAlignment = HorizontalAlignment.Left, .VerticalAlignment = VerticalAlignment.Top, .Visibility = Visibility.Collapsed, .IsHitTestVisible = False}
        Private _pan, _zoomBox, _dragging As Boolean
        Private _dragStart, _dragLast As Point
        Private _fitFor As Tuple(Of Size, Size)
        Private _view As Size

        Public Sub New()
            Template = Nothing
            ClipToBounds = True
            ZContentPresenter.SetBinding(ContentPresenter.ContentProperty, New Binding("Content") With {.Source = Me})
            _root.Children.Add(ZContentPresenter)
            _root.Children.Add(_box)
            AddVisualChild(_root)
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _root
        End Function

        Public Property Zoom As Double
            Get
                Return GetValue(ZoomProperty)
            End Get
            Set(value As Double)
                SetValue(ZoomProperty, value)
            End Set
        End Property

        Public Property TranslateX As Double
            Get
                Return GetValue(TranslateXProperty)
            End Get
            Set(value As Double)
                SetValue(TranslateXProperty, value)
            End Set
        End Property

        Public Property TranslateY As Double
            Get
                Return GetValue(TranslateYProperty)
            End Get
            Set(value As Double)
                SetValue(TranslateYProperty, value)
            End Set
        End Property

        ''' <summary>While set, a left drag pans the content.</summary>
        Public Property ForceZoomViewModifierModePan As Boolean
            Get
                Return _pan
            End Get
            Set(value As Boolean)
                _pan = value
                UpdateCursor()
            End Set
        End Property

        ''' <summary>While set, a left drag draws a box that is zoomed to on release; a click zooms in at the point.</summary>
        Public Property ForceZoomViewModifierModeZoomBox As Boolean
            Get
                Return _zoomBox
            End Get
            Set(value As Boolean)
                _zoomBox = value
                UpdateCursor()
            End Set
        End Property

        Public Property DefaultCursorType As ZoomCursorType
        Public Property ZoomBoxCursorType As ZoomCursorType = ZoomCursorType.Magnifier

        Protected Overrides Sub OnInitialized(e As EventArgs)
            MyBase.OnInitialized(e)
            UpdateCursor()
        End Sub

        Public Sub ZoomIn()
            ZoomAt(New Point(_view.Width / 2, _view.Height / 2), 1.25, True)
        End Sub

        Public Sub ZoomOut()
            ZoomAt(New Point(_view.Width / 2, _view.Height / 2), 0.8, True)
        End Sub

        Public Sub ZoomToFill()
            Mode = ZoomControlModes.Fill
            Fill(True)
        End Sub

        Public Sub ZoomToOriginal()
            Mode = ZoomControlModes.Original
            Dim c = ZContentPresenter.ContentSize
            SetView(1.0, (_view.Width - c.Width) / 2, (_view.Height - c.Height) / 2, True)
        End Sub

        ''' <summary>Zooms so that the rectangle, in this control's coordinates, fills the view and sits at its centre.</summary>
        Public Sub ZoomTo(rect As Rect)
            If rect.IsEmpty OrElse rect.Width <= 0 OrElse rect.Height <= 0 OrElse _view.Width <= 0 Then Return
            Mode = ZoomControlModes.Custom
            Dim z = Math.Max(MinScale, Zoom * Math.Min(_view.Width / rect.Width, _view.Height / rect.Height))
            Dim f = z / Zoom
            SetView(z, _view.Width / 2 - (rect.X + rect.Width / 2 - TranslateX) * f, _view.Height / 2 - (rect.Y + rect.Height / 2 - TranslateY) * f, True)
        End Sub

        Private Sub ZoomAt(p As Point, factor As Double, animate As Boolean)
            Mode = ZoomControlModes.Custom
            Dim f = Math.Max(MinScale, Zoom * factor) / Zoom
            SetView(Zoom * f, p.X - (p.X - TranslateX) * f, p.Y - (p.Y - TranslateY) * f, animate)
        End Sub

        Private Sub Fill(animate As Boolean)
            Dim c = ZContentPresenter.ContentSize
            If c.Width <= 0 OrElse c.Height <= 0 OrElse _view.Width <= 0 OrElse _view.Height <= 0 Then Return
            Dim z = Math.Max(MinScale, Math.Min(_view.Width / c.Width, _view.Height / c.Height))
            SetView(z, (_view.Width - c.Width * z) / 2, (_view.Height - c.Height * z) / 2, animate)
        End Sub

        ''' <summary>Moves to the new view, animated when IsAnimated and asked for, and raises ZoomAnimationFinished at the end unless raise is False.</summary>
        Private Sub SetView(z As Double, x As Double, y As Double, animate As Boolean, Optional raise As Boolean = True)
            Dim anims As New List(Of Tuple(Of DependencyProperty, DoubleAnimation))
            For Each t In {Tuple.Create(ZoomProperty, z), Tuple.Create(TranslateXProperty, x), Tuple.Create(TranslateYProperty, y)}
                Dim from As Double = GetValue(t.Item1)
                BeginAnimation(t.Item1, Nothing)
                SetValue(t.Item1, t.Item2)
                If animate AndAlso IsAnimated AndAlso from <> t.Item2 Then
                    anims.Add(Tuple.Create(t.Item1, New DoubleAnimation(from, t.Item2, New Duration(TimeSpan.FromMilliseconds(300))) With {.FillBehavior = FillBehavior.Stop}))
                End If
            Next
            If raise AndAlso anims.Count = 0 Then RaiseEvent ZoomAnimationFinished()
            If raise AndAlso anims.Count > 0 Then AddHandler anims.Last.Item2.Completed, Sub() RaiseEvent ZoomAnimationFinished()
            anims.ForEach(Sub(a) BeginAnimation(a.Item1, a.Item2))
        End Sub

        Private Shared Sub OnViewChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, ZoomControl).ViewChanged()
        End Sub

        Private Sub ViewChanged()
            ZContentPresenter.RenderTransform = New MatrixTransform(Zoom, 0, 0, Zoom, TranslateX, TranslateY)
            RaiseEvent myevent()
        End Sub

        ''' <summary>In Fill mode the content is fitted again whenever the view or the content changes size.</summary>
        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            Dim result = MyBase.ArrangeOverride(arrangeBounds)
            _view = arrangeBounds
            Dim fitFor = Tuple.Create(arrangeBounds, ZContentPresenter.ContentSize)
            If Mode = ZoomControlModes.Fill AndAlso Not fitFor.Equals(_fitFor) Then
                _fitFor = fitFor
                Fill(False)
            End If
            Return result
        End Function

        Private Sub UpdateCursor()
            Dim c = If(_pan, Cursors.Hand, If(If(_zoomBox, ZoomBoxCursorType, DefaultCursorType) = ZoomCursorType.Magnifier, Cursors.Cross, Nothing))
            If c Is Nothing Then ClearValue(CursorProperty) Else Cursor = c
        End Sub

        Protected Overrides Sub OnPreviewMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            If Not (_pan OrElse _zoomBox) Then Return
            _dragStart = e.GetPosition(Me)
            _dragLast = _dragStart
            _dragging = CaptureMouse()
            e.Handled = Not AreEventsForwarded
        End Sub

        Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
            MyBase.OnPreviewMouseMove(e)
            If Not _dragging Then Return
            Dim p = e.GetPosition(Me)
            If _zoomBox Then
                Dim r As New Rect(_dragStart, p)
                _box.Margin = New Thickness(r.X, r.Y, 0, 0)
                _box.Width = r.Width
                _box.Height = r.Height
                _box.Visibility = Visibility.Visible
            Else
                Mode = ZoomControlModes.Custom
                SetView(Zoom, TranslateX + p.X - _dragLast.X, TranslateY + p.Y - _dragLast.Y, False, False)
            End If
            _dragLast = p
            e.Handled = Not AreEventsForwarded
        End Sub

        Protected Overrides Sub OnPreviewMouseLeftButtonUp(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonUp(e)
            If Not _dragging Then Return
            _dragging = False
            ReleaseMouseCapture()
            If _zoomBox Then
                _box.Visibility = Visibility.Collapsed
                Dim r As New Rect(_dragStart, e.GetPosition(Me))
                If r.Width > 4 AndAlso r.Height > 4 Then ZoomTo(r) Else ZoomAt(r.TopLeft, 1.25, True)
            End If
            e.Handled = Not AreEventsForwarded
        End Sub

        Protected Overrides Sub OnLostMouseCapture(e As MouseEventArgs)
            MyBase.OnLostMouseCapture(e)
            _dragging = False
            _box.Visibility = Visibility.Collapsed
        End Sub

        ''' <summary>Ctrl+wheel zooms at the mouse; the plain wheel is left to the parts (they scroll with it).</summary>
        Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
            MyBase.OnMouseWheel(e)
            If Keyboard.Modifiers <> ModifierKeys.Control Then Return
            ZoomAt(e.GetPosition(Me), If(e.Delta > 0, 1.25, 0.8), False)
            e.Handled = True
        End Sub
    End Class

End Namespace
