' A user control that hides a set of zoom buttons behind a single show button and reports presses
' to its host through the ZoomIn, ZoomOut and ResetZoom events. Pressing the show button
' cross-fades it out and the button group in, then starts a five-second timer. Each zoom press
' restarts that timer, and when it fires the fades run in reverse. Completion handlers swap
' IsHitTestVisible between the two elements so that only the element just shown takes clicks.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports Transitionals
Imports Transitionals.Controls
Imports System.Windows.Media.Animation
Public Class ZoomButtonsControl

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        ZoomButtons.Opacity = 0
        ' The storyboards name their targets through Storyboard.SetTargetName, so these names must
        ' be registered for Begin to resolve them.
        RegisterName("ZoomButtons", ZoomButtons)
        RegisterName("btnShowZoomBtns", btnShowZoomBtns)
    End Sub

    Public Event ZoomIn()
    Public Event ZoomOut()
    Public Event ResetZoom()


    ''' <summary>
    ''' Used as a one-shot: Tick stops it first, and each zoom handler stops and restarts it, so the
    ''' group hides five seconds after the last press.
    ''' </summary>
    Public WithEvents autoHideTimer As New Windows.Threading.DispatcherTimer
    Private Sub StartTimer()
        autoHideTimer.Interval = TimeSpan.FromSeconds(5)
        autoHideTimer.Start()
    End Sub
    Private Sub btnShowZoomBtns_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnShowZoomBtns.MouseDown
        ' sender is typed Object, so Opacity is read through late binding. Animated opacity holds
        ' its end value after the storyboard ends, so this reads 1 only once the return fade has
        ' finished, and clicks during that fade are ignored.
        If sender.Opacity >= 1 Then
            Dim sb As Storyboard = New Storyboard

            Dim animationOut As New Animation.DoubleAnimation
            With animationOut
                .From = 1
                .To = 0
                .Duration = New Duration(TimeSpan.FromSeconds(0.5))
                Storyboard.SetTargetName(animationOut, "btnShowZoomBtns")
                Storyboard.SetTargetProperty(animationOut, New PropertyPath(OpacityProperty))
            End With
            sb.Children.Add(animationOut)

            Dim sb2 As Storyboard = New Storyboard

            Dim animation As New Animation.DoubleAnimation
            With animation
                .From = 0
                .To = 1
                .Duration = New Duration(TimeSpan.FromSeconds(1))

                ' Hit testing changes only when this one-second fade finishes, so until then both
                ' elements keep their previous clickability.
                AddHandler .Completed, AddressOf ShowBtnGroup_Completed
                Storyboard.SetTargetName(animation, "ZoomButtons")
                Storyboard.SetTargetProperty(animation, New PropertyPath(OpacityProperty))
            End With
            sb2.Children.Add(animation)

            ' Both storyboards start together, so for half a second the show button fades out
            ' while the group rises from 0 toward 1.
            sb.Begin(btnShowZoomBtns)
            sb2.Begin(ZoomButtons)

            StartTimer()

        End If


    End Sub
    Private Sub autoHideTimer_Tick(sender As Object, e As EventArgs) Handles autoHideTimer.Tick
        ' Stopping first keeps the timer from ticking again every five seconds while the group is
        ' already hidden.
        autoHideTimer.Stop()

        Dim sb As Storyboard = New Storyboard

        Dim animationOut As New Animation.DoubleAnimation
        With animationOut
            .From = 1
            .To = 0
            .Duration = New Duration(TimeSpan.FromSeconds(0.5))
            Storyboard.SetTargetName(animationOut, "ZoomButtons")
            Storyboard.SetTargetProperty(animationOut, New PropertyPath(OpacityProperty))
        End With
        sb.Children.Add(animationOut)

        Dim sb2 As Storyboard = New Storyboard

        Dim animation As New Animation.DoubleAnimation
        With animation
            ' From is fixed at 0, so the show button jumps to transparent and then fades in, even
            ' if it was partly visible.
            .From = 0
            .To = 1
            .Duration = New Duration(TimeSpan.FromSeconds(1))

            AddHandler .Completed, AddressOf ShowSingleBtn_Completed
            Storyboard.SetTargetName(animation, "btnShowZoomBtns")
            Storyboard.SetTargetProperty(animation, New PropertyPath(OpacityProperty))
        End With
        sb2.Children.Add(animation)

        sb.Begin(ZoomButtons)
        sb2.Begin(btnShowZoomBtns)
    End Sub

    Private Sub btnResetZoom_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnResetZoom.MouseUp
        ' Unlike the zoom buttons, reset fires on mouse up and only when the reset button itself
        ' is at full opacity.
        If sender.Opacity >= 1 Then
            autoHideTimer.Stop()

            RaiseEvent ResetZoom()

            StartTimer()
        End If
    End Sub

    Private Sub btnZoomIn_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnZoomIn.MouseDown
        ' Stopping before the event and restarting after it makes the five-second countdown begin
        ' again on every press.
        autoHideTimer.Stop()

        RaiseEvent ZoomIn()

        StartTimer()
    End Sub

    Private Sub btnZoomOut_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnZoomOut.MouseDown
        autoHideTimer.Stop()

        RaiseEvent ZoomOut()

        StartTimer()
    End Sub
    Private Sub ShowBtnGroup_Completed(sender As Object, e As EventArgs)

        ZoomButtons.IsHitTestVisible = True
        btnShowZoomBtns.IsHitTestVisible = False
    End Sub
    ''' <summary>
    ''' Runs when the show button has finished fading back in, reversing the hit-test swap made by
    ''' ShowBtnGroup_Completed.
    ''' </summary>
    Private Sub ShowSingleBtn_Completed(sender As Object, e As EventArgs)

        ZoomButtons.IsHitTestVisible = False
        btnShowZoomBtns.IsHitTestVisible = True
    End Sub
    Private Sub ZoomButtons_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles ZoomButtons.IsVisibleChanged

    End Sub

    Private Sub DoubleAnimation_Completed(sender As Object, e As EventArgs)

    End Sub


End Class
