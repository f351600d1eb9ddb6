' Stand-in for Transitionals.Controls.TransitionElement: a content control that cross-fades from the old content to the new one.
Namespace Transitionals.Controls

    Public Class TransitionEventArgs
        Inherits EventArgs

        Public Sub New(oldContent As Object, newContent As Object)
            Me.OldContent = oldContent
            Me.NewContent = newContent
        End Sub

        Public ReadOnly Property OldContent As Object
        Public ReadOnly Property NewContent As Object
    End Class

    ''' <summary>
    ''' On a change of Content, a snapshot of the old content fades out over the new one. TransitionBeginning is raised at the change,
    ''' TransitionEnded when the fade is over, by which time the old content has left this control.
    ''' </summary>
    Public Class TransitionElement
        Inherits ContentControl

        Public Event TransitionBeginning As EventHandler(Of TransitionEventArgs)
        Public Event TransitionEnded As EventHandler(Of TransitionEventArgs)
        Private ReadOnly _presenter As New ContentPresenter
        Private ReadOnly _old As New Image With {.Stretch = Stretch.None, .IsHitTestVisible = False, .HorizontalAlignment = HorizontalAlignment.Left, .VerticalAlignment = VerticalAlignment.Top}
        Private ReadOnly _root As New Grid

        Public Sub New()
            Template = Nothing
            _presenter.SetBinding(ContentPresenter.ContentProperty, New Binding("Content") With {.Source = Me})
            _root.Children.Add(_presenter)
            _root.Children.Add(_old)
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

        Protected Overrides Sub OnContentChanged(oldContent As Object, newContent As Object)
            Dim args As New TransitionEventArgs(oldContent, newContent)
            Dim w = _presenter.ActualWidth, h = _presenter.ActualHeight
            If w >= 1 AndAlso h >= 1 Then
                Dim snapshot As New DrawingVisual
                Using dc = snapshot.RenderOpen()
                    dc.DrawRectangle(New VisualBrush(_presenter) With {.ViewboxUnits = BrushMappingMode.Absolute, .Viewbox = New Rect(0, 0, w, h)}, Nothing, New Rect(0, 0, w, h))
                End Using
                Dim bitmap As New RenderTargetBitmap(CInt(w), CInt(h), 96, 96, PixelFormats.Pbgra32)
                bitmap.Render(snapshot)
                _old.Source = bitmap
            End If
            MyBase.OnContentChanged(oldContent, newContent)
            RaiseEvent TransitionBeginning(Me, args)
            ' Each change of content runs this fixed 600 ms fade here, or no fade when the old
            ' content had no size. The library's TransitionElement instead runs the Transition
            ' object set on its Transition property.
            Dim fade As New DoubleAnimation(1, 0, New Duration(TimeSpan.FromMilliseconds(If(_old.Source Is Nothing, 0, 600))))
            AddHandler fade.Completed, Sub()
                                           _old.Source = Nothing
                                           UpdateLayout()
                                           RaiseEvent TransitionEnded(Me, args)
                                       End Sub
            _old.BeginAnimation(OpacityProperty, fade)
        End Sub
    End Class

End Namespace
