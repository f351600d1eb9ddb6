' Stand-in for the Extended WPF Toolkit's Zoombox: shows its content scaled by Scale and panned by dragging (with DragModifiers held); FitToBounds fits and centres it and keeps it fitted while CurrentView is Fit.
Namespace Xceed.Wpf.Toolkit.Zoombox

    Public Enum ZoomboxView
        Empty
        Fit
    End Enum

    Public Class Zoombox
        Inherits ContentControl

        Private _scale As Double = 1
        Private _offset As Vector
        Private _dragStart As Vector

        Public Sub New()
            ClipToBounds = True
            Background = Brushes.Transparent
        End Sub

        ''' <summary>
        ''' Nothing in this stub reads ZoomPercentage and it has no mouse-wheel zoom, whereas the
        ''' toolkit's Zoombox zooms on the wheel in steps of this percentage.
        ''' </summary>
        Public Property ZoomPercentage As Double = 10
        Public Property CurrentView As ZoomboxView = ZoomboxView.Empty
        Public ReadOnly Property DragModifiers As New List(Of ModifierKeys) From {ModifierKeys.Shift}

        Public Property Scale As Double
            Get
                Return _scale
            End Get
            Set(value As Double)
                If value <= 0 Then Return
                Dim center As New Vector(ActualWidth / 2, ActualHeight / 2)
                _offset = center - (center - _offset) * (value / _scale)
                _scale = value
                CurrentView = ZoomboxView.Empty
                InvalidateArrange()
            End Set
        End Property

        Public Sub FitToBounds()
            CurrentView = ZoomboxView.Fit
            InvalidateArrange()
        End Sub

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            Dim desired = MyBase.MeasureOverride(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Return New Size(If(Double.IsInfinity(constraint.Width), desired.Width, constraint.Width), If(Double.IsInfinity(constraint.Height), desired.Height, constraint.Height))
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            If VisualChildrenCount = 0 Then Return arrangeBounds
            Dim child As UIElement = GetVisualChild(0)
            Dim size = child.DesiredSize
            child.Arrange(New Rect(size))
            If CurrentView = ZoomboxView.Fit AndAlso size.Width > 0 AndAlso size.Height > 0 Then
                _scale = Math.Min(arrangeBounds.Width / size.Width, arrangeBounds.Height / size.Height)
                _offset = New Vector((arrangeBounds.Width - size.Width * _scale) / 2, (arrangeBounds.Height - size.Height * _scale) / 2)
            End If
            child.RenderTransform = New MatrixTransform(_scale, 0, 0, _scale, _offset.X, _offset.Y)
            Return arrangeBounds
        End Function

        Protected Overrides Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnMouseLeftButtonDown(e)
            If Not DragModifiers.All(Function(m) (Keyboard.Modifiers And m) = m) Then Return
            _dragStart = e.GetPosition(Me) - CType(_offset, Point)
            CaptureMouse()
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not IsMouseCaptured Then Return
            _offset = e.GetPosition(Me) - CType(_dragStart, Point)
            CurrentView = ZoomboxView.Empty
            InvalidateArrange()
        End Sub

        Protected Overrides Sub OnMouseLeftButtonUp(e As MouseButtonEventArgs)
            MyBase.OnMouseLeftButtonUp(e)
            ReleaseMouseCapture()
        End Sub

    End Class

End Namespace
