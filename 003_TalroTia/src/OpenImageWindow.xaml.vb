' Previews the image picked in a custom file-open dialog and shows its size in KB, its format and
' its pixel dimensions. Once the window loads, it subscribes to the parent dialog's change events.
' Each file name change reads the file, turns the dialog's OK button on or off, and loads the
' image into a zoom box. The zoom buttons step the scale on a click, and holding a button repeats
' the step through timers. A location handler rescales and repositions the window on displays
' above 96 DPI.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports WpfCustomFileDialog

Public Class OpenImageWindow
    Inherits WindowAddOnBase

    ''' <summary>
    ''' The zoom timers repeat a zoom step while a button is held. The press handlers set their
    ''' interval each time.
    ''' </summary>
    Private WithEvents timerZoomIn As DispatcherTimer = New DispatcherTimer
    Private WithEvents timerZoomOut As DispatcherTimer = New DispatcherTimer
    Private WithEvents timerHandleLocationChanged As DispatcherTimer
    Private _filePath As String

    ''' <summary>
    ''' Set to False on every press and to True on every timer tick. The Click handlers read it so
    ''' that a hold that has already zoomed does not add one more step on release.
    ''' </summary>
    Private DidZoom As Boolean = False

    Private _DoIgnoreAreNumbersCorrect As Boolean = False

    Private lastStr As String = ""

    Private Sub WindowAddOnBase_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        AddHandler ParentDialog.EventFileNameChanged, AddressOf ParentDialog_EventFileNameChanged
        AddHandler ParentDialog.EventFolderNameChanged, AddressOf ParentDialog_EventFolderNameChanged
        AddHandler ParentDialog.EventFilterChanged, AddressOf ParentDialog_EventFilterChanged

        ' With the modifier collection empty, dragging pans the preview without holding any key.
        ZoomBoxPreview.DragModifiers.Clear()
    End Sub

    Private Sub ParentDialog_EventFileNameChanged(sender As IFileDlgExt, filePath As String)
        ' A path with no file name part, such as a folder path ending in a separator, is ignored
        ' and the previous preview stays.
        If Not String.IsNullOrEmpty(System.IO.Path.GetFileName(filePath)) Then
            Try
                Using fsOpen As System.IO.FileStream = System.IO.File.OpenRead(filePath)
                    ' For example, 2560 bytes gives 2.5 KB.
                    _fsize.Content = String.Format("{0:#,#.#} KB", fsOpen.Length / 1024)
                    If fsOpen.Length > 0 Then
                        _filePath = filePath
                    Else
                        ' An empty file leaves _filePath as Nothing. GetExtension then returns
                        ' Nothing and the Replace call throws, so the Catch block shows Unknown
                        ' and the OK button is turned off again.
                        _filePath = Nothing
                    End If
                End Using

                ZoomBoxPreview.FitToBounds()

                DoEvents()

                sender.FileDlgEnableOkBtn = True
                _format.Content = System.IO.Path.GetExtension(_filePath).Replace(".", "").ToUpper()
                Dim bi As New BitmapImage()
                bi.BeginInit()
                ' OnLoad reads and decodes the whole image during EndInit. Decode errors for
                ' non-image files are raised there and handled by the Catch block.
                bi.CacheOption = BitmapCacheOption.OnLoad
                bi.UriSource = New Uri(_filePath)
                bi.EndInit()
                _size.Content = String.Format("{0} X {1}", bi.PixelWidth, bi.PixelHeight)
                _Media.Source = bi
            Catch ex As Exception
                sender.FileDlgEnableOkBtn = False
                _format.Content = "Unknown"
                _size.Content = "Unknown"
                _Media.Source = DirectCast(Nothing, ImageSource)
            End Try
        End If

    End Sub

    Private Sub ParentDialog_EventFilterChanged(sender As IFileDlgExt, index As Integer)
    End Sub

    Private Sub ParentDialog_EventFolderNameChanged(sender As IFileDlgExt, filePath As String)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Media.Source = Nothing

    End Sub

    Private Sub btnZoomReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomReset.Click
        ' Works as a toggle: from the fitted view it goes to 100% scale, and from any other view
        ' it fits the image again.
        If ZoomBoxPreview.CurrentView = Xceed.Wpf.Toolkit.Zoombox.ZoomboxView.Fit Then
            ZoomBoxPreview.Scale = 1.0
        Else
            ZoomBoxPreview.FitToBounds()
        End If
    End Sub

    Private Sub btnZoomIn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomIn.Click
        If Not DidZoom Then
            ' The step is relative to the current scale. With ZoomPercentage 10, a scale of 2.0
            ' becomes 2.2 here, and zooming out from 2.0 gives 1.8.
            ZoomBoxPreview.Scale += ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
        End If
    End Sub

    Private Sub btnZoomOut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnZoomOut.Click
        If Not DidZoom Then
            ZoomBoxPreview.Scale -= ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
        End If
    End Sub

    Private Sub btnZoomIn_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnZoomIn.PreviewMouseDown
        DidZoom = False
        ' PreviewMouseDown runs before Click, so DidZoom is cleared before the Click handler
        ' checks it. Each 100 ms tick adds one step.
        timerZoomIn.Interval = TimeSpan.FromMilliseconds(100)
        timerZoomIn.Start()
    End Sub

    Private Sub btnZoomIn_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnZoomIn.PreviewMouseUp
        timerZoomIn.Stop()
    End Sub

    Private Sub btnZoomOut_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnZoomOut.PreviewMouseDown
        DidZoom = False
        timerZoomOut.Interval = TimeSpan.FromMilliseconds(100)
        timerZoomOut.Start()
    End Sub

    Private Sub btnZoomOut_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btnZoomOut.PreviewMouseUp
        timerZoomOut.Stop()
    End Sub

    Private Sub timerZoomIn_Tick(sender As System.Object, e As System.EventArgs) Handles timerZoomIn.Tick

        DidZoom = True
        ZoomBoxPreview.Scale += ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
    End Sub

    Private Sub timerZoomOut_Tick(sender As System.Object, e As System.EventArgs) Handles timerZoomOut.Tick

        DidZoom = True
        ZoomBoxPreview.Scale -= ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
    End Sub


    Private Property DoIgnoreAreNumbersCorrect() As Boolean
        Get
            Return _DoIgnoreAreNumbersCorrect
        End Get
        Set(value As Boolean)
            If Not _DoIgnoreAreNumbersCorrect = value Then
                _DoIgnoreAreNumbersCorrect = value
                DoEvents()
            End If
        End Set
    End Property

    Private Sub OpenImageWindow_LocationChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.LocationChanged

        ' These starting values are kept only for the diagnostic text built at the end.
        Dim prevLeft As Double = Me.Left
        Dim prevTop As Double = Me.Top

        Dim dpiX As Double
        Dim dpiY As Double

        Dim presSource As PresentationSource = PresentationSource.FromVisual(Me)
        If Not presSource Is Nothing Then

            ' M11 and M22 are the device scale factors, so a factor of 1.5 gives 144 DPI. With no
            ' presentation source both values stay 0 and none of the branches below apply.
            dpiX = 96.0 * presSource.CompositionTarget.TransformToDevice.M11
            dpiY = 96.0 * presSource.CompositionTarget.TransformToDevice.M22

        End If

        ' At 144 DPI, a Left of 845 becomes 845 × 96 / 144 ≈ 563.3, and the height is scaled by
        ' the same ratio. Between 100 and 125 DPI only the narrower 750–752 band is corrected.
        If dpiX > 125 Then
            If Me.Left > 840 AndAlso Me.Left < 850 Then
                Me.Left = MyBase.Left * (96 / dpiX)
                Me.Height = Me.Height * (96 / dpiX)
            End If
        Else
            If dpiX > 100 Then
                If Me.Left > 750 AndAlso Me.Left < 752 Then
                    Me.Left = MyBase.Left * (96 / dpiX)
                    Me.Height = Me.Height * (96 / dpiX)
                End If
            End If
        End If

        If dpiY > 125 Then
            If (Me.Top > -17 AndAlso Me.Top < -14) Then '*top is accurately 0 but the blank window has it stuck at -16*
                Me.Top = 0
                ' The width is scaled by the horizontal DPI ratio, and only when it is above 275.
                If Me.Width > 275 Then Me.Width = Me.Width * (96 / dpiX)
            End If
        Else
            ' Covers the band above 96 and up to 125 DPI.
            If dpiY > 96 Then
                If (Me.Top > -5 AndAlso Me.Top < 0) Then '*top is accurately 0 but the blank window has it stuck at -2*
                    Me.Top = 0
                    If Me.Width > 275 Then Me.Width = Me.Width * (96 / dpiX)
                End If
            End If
        End If

        ' Records the position and size before and after the corrections as multi-line text.
        lastStr = "prevLeft: " & CStr(prevLeft) & vbCrLf & "Me.Left: " & CStr(Me.Left) & vbCrLf & "prevTop: " & CStr(prevTop) & vbCrLf & "Me.Top: " & CStr(Me.Top) & vbCrLf & "Me.ActualHeight: " & CStr(Me.ActualHeight) & vbCrLf & "Me.ActualWidth: " & CStr(Me.ActualWidth)

    End Sub

    Private Sub OpenImageWindow_SizeChanged(sender As System.Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Private Sub GrpBxPreview_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles GrpBxPreview.MouseUp

    End Sub
End Class
