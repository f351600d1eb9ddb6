' A preview pane attached to a custom file-open dialog. Once loaded, it subscribes to the dialog's
' change events, and on each file selection it reads the file's size, decodes the file as a bitmap
' and fills the format, dimension and preview controls, leaving the dialog's OK button enabled
' only when decoding succeeds. A quick click on a zoom button zooms one step, while holding the
' button starts a 100 ms timer that keeps zooming. The DidZoom flag, shared by the timer ticks and
' the Click handlers, stops the release click from adding one more step after a held zoom.
Imports System.Windows
Imports System.Windows.Input
Imports WpfCustomFileDialog
Imports System.Windows.Media.Imaging
Imports Xceed.Wpf.Toolkit.Zoombox

Public Class OpenImageWindow
 Inherits WindowAddOnBase

 Private WithEvents timerZoomIn As New System.Windows.Threading.DispatcherTimer
 Private WithEvents timerZoomOut As New System.Windows.Threading.DispatcherTimer
 Private _filePath As String
 Private DidZoom As Boolean = False
 Private _DoIgnoreAreNumbersCorrect As Boolean = False
 Private lastStr As String = ""
 Private WithEvents timerHandleLocationChanged As System.Windows.Threading.DispatcherTimer

 Private Sub WindowAddOnBase_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
  AddHandler ParentDialog.EventFileNameChanged, AddressOf Me.ParentDialog_EventFileNameChanged
  AddHandler ParentDialog.EventFolderNameChanged, AddressOf Me.ParentDialog_EventFolderNameChanged
  AddHandler ParentDialog.EventFilterChanged, AddressOf Me.ParentDialog_EventFilterChanged

  ' With no required modifiers left, dragging the preview needs no modifier key.
  ZoomBoxPreview.DragModifiers.Clear()

  ' M11 is the horizontal device scale, so at 150% scaling (1.5) a Left of 300 becomes 200.
  Dim dpiScalingFactor As Double = PresentationSource.FromVisual(Me).CompositionTarget.TransformToDevice.M11
  Me.Left = Me.Left / dpiScalingFactor
 End Sub

 Private Sub ParentDialog_EventFileNameChanged(ByVal sender As IFileDlgExt, ByVal filePath As String)
  ' A path with no file-name part, such as a folder ending in a separator, leaves the preview as
  ' it was.
  If String.IsNullOrEmpty(IO.Path.GetFileName(filePath)) = False Then
   Try
   Using fs As IO.FileStream = IO.File.OpenRead(filePath)
    ' Shown before the length check, e.g. 2560 bytes gives "2.5 KB".
    _fsize.Content = String.Format("{0:#,#.#} KB", fs.Length / 1024.0)
    If fs.Length > 0 Then
     _filePath = filePath
    Else
     ' An empty file goes to the Catch, which disables OK and clears the preview, while _filePath
     ' keeps the previous file.
     Throw New IO.InvalidDataException()
    End If
   End Using
    ZoomBoxPreview.FitToBounds()
    GlobalFunctions.DoEvents()
    ' OK is enabled before decoding, and the Catch turns it back off if decoding fails.
    sender.FileDlgEnableOkBtn = True
    _format.Content = System.IO.Path.GetExtension(_filePath).Replace(".", "").ToUpper
    Dim source As New System.Windows.Media.Imaging.BitmapImage()
    source.BeginInit()
    ' OnLoad decodes the whole image during EndInit, so the pixel size is ready right away and
    ' decode failures land in this Try.
    source.CacheOption = BitmapCacheOption.OnLoad
    source.UriSource = New Uri(_filePath)
    source.EndInit()
    _size.Content = String.Format("{0} X {1}", source.PixelWidth, source.PixelHeight)
    _Media.Source = source
   Catch ex As Exception
    sender.FileDlgEnableOkBtn = False
    _format.Content = "Unknown"
    _size.Content = "Unknown"
    _Media.Source = Nothing
   End Try
  End If
 End Sub
 Private Sub ParentDialog_EventFilterChanged(ByVal sender As IFileDlgExt, ByVal index As Integer)
 End Sub
 Private Sub ParentDialog_EventFolderNameChanged(ByVal sender As IFileDlgExt, ByVal filePath As String)
 End Sub

 Public Sub New()
  InitializeComponent()
  _Media.Source = Nothing
 End Sub
 Private Sub btnZoomReset_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomReset.Click
  ' Toggles between actual size (scale 1) and fit-to-bounds.
  If ZoomBoxPreview.CurrentView = ZoomboxView.Fit Then
   ZoomBoxPreview.Scale = 1
  Else
   ZoomBoxPreview.FitToBounds()
  End If
 End Sub
 Private Sub btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomIn.Click
  If DidZoom = False Then
   ' Each step multiplies the scale by 1 plus ZoomPercentage/100, e.g. scale 1 at 20% becomes 1.2,
   ' and zooming out from 1.2 gives 0.96, so the two directions are not exact inverses.
   ZoomBoxPreview.Scale += ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
  End If
 End Sub
 Private Sub btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomOut.Click
  If DidZoom = False Then
   ZoomBoxPreview.Scale -= ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
  End If
 End Sub
 Private Sub btnZoomIn_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnZoomIn.PreviewMouseDown
  DidZoom = False
  timerZoomIn.Interval = TimeSpan.FromMilliseconds(100)
  timerZoomIn.Start()
 End Sub
 Private Sub btnZoomIn_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnZoomIn.PreviewMouseUp
  timerZoomIn.Stop()
 End Sub
 Private Sub btnZoomOut_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnZoomOut.PreviewMouseDown
  DidZoom = False
  timerZoomOut.Interval = TimeSpan.FromMilliseconds(100)
  timerZoomOut.Start()
 End Sub
 Private Sub btnZoomOut_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnZoomOut.PreviewMouseUp
  timerZoomOut.Stop()
 End Sub
 Private Sub timerZoomIn_Tick(sender As Object, e As EventArgs) Handles timerZoomIn.Tick
  ' Marks the press as a held zoom so the Click that follows release does not zoom again.
  DidZoom = True
  ZoomBoxPreview.Scale += ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
 End Sub
 Private Sub timerZoomOut_Tick(sender As Object, e As EventArgs) Handles timerZoomOut.Tick
  DidZoom = True
  ZoomBoxPreview.Scale -= ZoomBoxPreview.Scale * (ZoomBoxPreview.ZoomPercentage / 100)
 End Sub

 Private Property DoIgnoreAreNumbersCorrect() As Boolean
  Get
   Return (_DoIgnoreAreNumbersCorrect)
  End Get
  Set(ByVal value As Boolean)
   ' Only a real change pumps the dispatcher.
   If _DoIgnoreAreNumbersCorrect <> value Then
    _DoIgnoreAreNumbersCorrect = value
    GlobalFunctions.DoEvents()
   End If
  End Set
 End Property

 Private Sub OpenImageWindow_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged

 End Sub

 Private Sub OpenImageWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

 End Sub

 Private Sub GrpBxPreview_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles GrpBxPreview.MouseUp

 End Sub

End Class
