' Displays a header with banner text, the current time and date, and a logo image, all exposed as
' dependency properties that the markup can bind to. A dispatcher timer refreshes the time and
' date strings every second while the control is loaded, and stops when the control unloads. A
' mouse-up on the logo image is swallowed and raised as a LogoClicked event that carries the click
' time in ticks.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class HeaderControl
    Public Shared ReadOnly BannerTextProperty As DependencyProperty = DependencyProperty.Register("BannerText", GetType(String), GetType(HeaderControl), New UIPropertyMetadata(String.Empty))
    <Category("Common")> _
    Public Property BannerText() As String
        Get
            Return GetValue(BannerTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(BannerTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' This default is computed once, when the shared fields initialize, so it stays fixed at that
    ''' moment; both constructors overwrite it so each instance starts with the current time.
    ''' </summary>
    Public Shared ReadOnly TimeTextProperty As DependencyProperty = DependencyProperty.Register("TimeText", GetType(String), GetType(HeaderControl), New UIPropertyMetadata(Now.ToString("h:mm tt")))
    <Category("Common")> _
    Public Property TimeText() As String
        Get
            Return GetValue(TimeTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TimeTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DateTextProperty As DependencyProperty = DependencyProperty.Register("DateText", GetType(String), GetType(HeaderControl), New UIPropertyMetadata(Now.ToString("MMMM d, yyyy")))
    <Category("Common")> _
    Public Property DateText() As String
        Get
            Return GetValue(DateTextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(DateTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Label_ForegroundProperty As DependencyProperty = DependencyProperty.Register("Label_Foreground", GetType(Brush), GetType(HeaderControl), New UIPropertyMetadata(Brushes.White))
    <Category("Brushes")> _
    Public Property Label_Foreground() As Brush
        Get
            Return GetValue(Label_ForegroundProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(Label_ForegroundProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The timer is created with the default constructor, so its ticks run on the dispatcher of the
    ''' thread that creates the control, and the Tick handler can set dependency properties
    ''' directly.
    ''' </summary>
    Private WithEvents timeDateTimer As New Windows.Threading.DispatcherTimer
    Private Sub timeDateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timeDateTimer.Tick
        ' Both strings use the current culture, and with a one-second interval the displayed
        ' minute lags the clock by at most about a second.
        TimeText = Now.ToString("h:mm tt")
        DateText = Now.ToString("MMMM d, yyyy")
    End Sub

    ''' <summary>
    ''' Loaded can fire again after the control is re-attached, so restarting the timer here pairs
    ''' with the stop in Unloaded.
    ''' </summary>
    Private Sub HeaderControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        timeDateTimer.Interval = TimeSpan.FromSeconds(1)
        timeDateTimer.Start()
    End Sub

    Private Sub HeaderControl_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        timeDateTimer.Stop()
    End Sub

    Public Sub New()
        InitializeComponent()
        TimeText = Now.ToString("h:mm tt")
        DateText = Now.ToString("MMMM d, yyyy")
    End Sub

    Public Sub New(ByVal Banner As String)
        InitializeComponent()
        TimeText = Now.ToString("h:mm tt")
        DateText = Now.ToString("MMMM d, yyyy")
        BannerText = Banner
    End Sub

    Public Event LogoClicked(ByVal timestampticks As Long)
    ''' <summary>
    ''' Marking the preview event handled keeps the bubbling mouse-up from reaching any other
    ''' handlers.
    ''' </summary>
    Private Sub Image1_PreviewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Image1.PreviewMouseUp
        e.Handled = True
        RaiseEvent LogoClicked(Now.Ticks)
    End Sub
End Class
