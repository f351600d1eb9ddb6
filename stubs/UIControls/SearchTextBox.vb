' Stand-in for UIControls.SearchTextBox: a text box with a watermark and a button that raises Search once typing has paused for SearchEventTimeDelay.
Namespace UIControls

    Public Class SearchTextBox
        Inherits TextBox

        Public Shared ReadOnly SearchEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Search", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SearchTextBox))

        Public Property WaterMarkText As String
        Public Property SearchButtonToolTipText As String
        ''' <summary>When set, the button clears the text (which searches again); otherwise it searches at once.</summary>
        Public Property ClearOnSearch As Boolean
        Public Property SearchEventTimeDelay As New Duration(TimeSpan.FromMilliseconds(500))
        Private WithEvents _timer As New Threading.DispatcherTimer

        Public Custom Event Search As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](SearchEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](SearchEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Public Sub New()
            Dim watermark As New FrameworkElementFactory(GetType(TextBlock), "PART_Watermark")
            watermark.SetValue(TextBlock.ForegroundProperty, Brushes.Gray)
            watermark.SetValue(TextBlock.MarginProperty, New Thickness(4, 1, 0, 0))
            watermark.SetValue(TextBlock.IsHitTestVisibleProperty, False)
            Dim btn As New FrameworkElementFactory(GetType(Button), "PART_Button")
            btn.SetValue(DockPanel.DockProperty, Dock.Right)
            btn.SetValue(Button.ContentProperty, "x")
            btn.SetValue(Button.PaddingProperty, New Thickness(4, 0, 4, 0))
            btn.AddHandler(Button.ClickEvent, New RoutedEventHandler(AddressOf Button_Click))
            Dim host As New FrameworkElementFactory(GetType(Grid))
            host.AppendChild(watermark)
            host.AppendChild(New FrameworkElementFactory(GetType(ScrollViewer), "PART_ContentHost"))
            Dim dp As New FrameworkElementFactory(GetType(DockPanel))
            dp.AppendChild(btn)
            dp.AppendChild(host)
            Dim bd As New FrameworkElementFactory(GetType(Border))
            bd.SetValue(Border.BorderBrushProperty, Brushes.Gray)
            bd.SetValue(Border.BorderThicknessProperty, New Thickness(1))
            bd.SetValue(Border.BackgroundProperty, New TemplateBindingExtension(BackgroundProperty))
            bd.AppendChild(dp)
            Template = New ControlTemplate(GetType(SearchTextBox)) With {.VisualTree = bd}
        End Sub

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            CType(GetTemplateChild("PART_Button"), Button).ToolTip = SearchButtonToolTipText
            ShowWatermark()
        End Sub

        Private Sub ShowWatermark()
            Dim watermark = TryCast(GetTemplateChild("PART_Watermark"), TextBlock)
            If watermark Is Nothing Then Return
            watermark.Text = WaterMarkText
            watermark.Visibility = If(Text = "", Visibility.Visible, Visibility.Hidden)
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            ShowWatermark()
            _timer.Stop()
            If SearchEventTimeDelay.HasTimeSpan AndAlso SearchEventTimeDelay.TimeSpan > TimeSpan.Zero Then
                _timer.Interval = SearchEventTimeDelay.TimeSpan
                _timer.Start()
            Else
                RaiseSearch()
            End If
        End Sub

        Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
            _timer.Stop()
            RaiseSearch()
        End Sub

        Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
            If ClearOnSearch Then Clear() Else RaiseSearch()
        End Sub

        Private Sub RaiseSearch()
            [RaiseEvent](New RoutedEventArgs(SearchEvent, Me))
        End Sub
    End Class

End Namespace
