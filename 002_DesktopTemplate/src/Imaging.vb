' Captures WPF elements as bitmaps and reshapes bitmap data. SaveScreenShot renders an element
' through CreateBitmapFromVisual at the requested DPI and writes the result as a PNG into a fixed
' subfolder of the user's Pictures folder, named from the element's Name plus a timestamp.
' FixBitMap keeps an image whose device-independent size already matches its pixel size, otherwise
' copies its pixels into a new 96 DPI source, and in both cases re-encodes the result through
' BitmapSourceToBitmapImage. CreateBitmapFromVisual and BitMapSourceToByteArray swallow exceptions
' and return Nothing instead.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.VisualBasic

Public Class Imaging

	''' <summary>
	''' When the element yields no bitmap (zero size or a render error) no file is written;
	''' otherwise the folder is created first so File.Open can create the file inside it.
	''' </summary>
	Public Shared Sub SaveScreenShot(ByVal RenderSource As FrameworkElement, dpiX As Double, dpiY As Double)
		Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures) & "\Development\ClientApp\Screen Shots\Via_F8\"
		If Not IO.Directory.Exists(path) Then IO.Directory.CreateDirectory(path)
		Dim appendThis As String = RenderSource.Name
		' The underscore separates a non-empty element name from the timestamp, while unnamed
		' elements get only the timestamp.
		If Not String.IsNullOrEmpty(appendThis) Then appendThis += "_"
		Dim shot As BitmapSource = CreateBitmapFromVisual(RenderSource, dpiX, dpiY)
		If shot Is Nothing Then Return
		' Slashes and colons in the current culture's date text are replaced because file names
		' cannot contain them; FileMode.Create overwrites an existing file with the same
		' timestamp.
		Using k = IO.File.Open(path & appendThis & Now.ToString.Replace("/", "-").Replace(":", ".") & ".png", IO.FileMode.Create)
			Dim png As New PngBitmapEncoder
			Dim bt As BitmapFrame = BitmapFrame.Create(shot)
			png.Frames.Add(bt)
			png.Save(k)
			k.Close()
		End Using
	End Sub

	''' <summary>
	''' Pixel size scales the layout size by dpi/96, e.g. a 200x100 element at dpiX = dpiY = 144
	''' gives a 300x150 bitmap whose DPI metadata still describes 200x100 units.
	''' </summary>
	Public Shared Function CreateBitmapFromVisual(ByVal target As FrameworkElement, dpiX As Double, dpiY As Double) As BitmapSource
		Try
			If target Is Nothing Then Return Nothing
			'Create a DrawingVisual/Context to render with
			Dim bounds As New Rect(0, 0, target.ActualWidth, target.ActualHeight)
			' Elements that are collapsed or not yet laid out report ActualWidth or ActualHeight
			' below 1 and produce Nothing.
			If bounds.Width < 1 OrElse bounds.Height < 1 Then Return CType(Nothing, BitmapSource)
			Dim rtb As New RenderTargetBitmap(CType(bounds.Width * dpiX / 96, Integer), CType(bounds.Height * dpiY / 96, Integer), dpiX, dpiY, PixelFormats.[Default])
			Dim dv As New DrawingVisual()
			Using dc As DrawingContext = dv.RenderOpen()
				Dim vb As New VisualBrush(target)
				' Stretch.None keeps the brush at the element's own scale instead of fitting it to
				' the rectangle.
				vb.Stretch = Stretch.None
				'Use that control/brush to paint a rectangle the size of the RenderTargetBitmap
				bounds = VisualTreeHelper.GetDescendantBounds(target)
				bounds = New Rect(0, 0, bounds.Width, bounds.Height)
				dc.DrawRectangle(vb, Nothing, bounds)
			End Using

			'Render the DrawingVisual and return the bitmap
			rtb.Render(dv)

			dv.Children.Clear()
			dv = Nothing
			Return rtb
		Catch ex As Exception
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Example: a 100-pixel-wide image stored at 72 DPI reports Width 133.3, more than 2 units off
	''' its pixel width, so its pixels are rebuilt at 96 DPI, where Width equals 100. A Nothing
	''' input gives Nothing.
	''' </summary>
	Public Shared Function FixBitMap(ByVal img As BitmapImage) As BitmapImage
		Dim bmpSource As BitmapSource = Nothing
		If Not IsNothing(img) Then
			Dim ht As Double = img.Height, wt As Double = img.Width
			Dim perr As Double = 2
			' perr is the allowed gap in units between reported size and pixel count, and the
			' reported size must not be smaller than the pixel count in either direction.
			If ht >= img.PixelHeight AndAlso ht - img.PixelHeight <= perr AndAlso wt >= img.PixelWidth AndAlso wt - img.PixelWidth <= perr Then
				bmpSource = img
			Else
				Try
					If Not IsNothing(img) Then
						Dim dpi As Double = 96
						Dim width As Integer = img.PixelWidth
						Dim height As Integer = img.PixelHeight
						Dim stride As Integer = width * 4 'bytes per pixel * pixelswide
						Dim memblock As Byte() = New Byte(((stride * height) - 1)) {}
						img.CopyPixels(memblock, stride, 0)
						bmpSource = BitmapSource.Create(width, height, dpi, dpi, img.Format, img.Palette, memblock, stride)
					End If
				Catch ex As Exception
					' If copying fails, the original image is re-encoded unchanged.
					bmpSource = img
				End Try
			End If
		End If
		If bmpSource Is Nothing Then Return Nothing
		Return BitmapSourceToBitmapImage(bmpSource)
	End Function

	''' <summary>
	''' Round-trips through PNG bytes, so each result is a new BitmapImage over its own
	''' MemoryStream; the first stream is closed only after its bytes are copied.
	''' </summary>
	Private Shared Function BitmapSourceToBitmapImage(bs As BitmapSource) As BitmapImage
		Dim png As New PngBitmapEncoder
		Dim stream As New IO.MemoryStream
		Dim bi As New BitmapImage
		png.Frames.Add(BitmapFrame.Create(bs))
		png.Save(stream)
		bi.BeginInit()
		bi.StreamSource = New IO.MemoryStream(stream.ToArray())
		bi.EndInit()
		stream.Close()
		Return bi
	End Function


	''' <summary>
	''' Returns Nothing for a Nothing image or when CopyPixels throws.
	''' </summary>
	Public Shared Function BitMapSourceToByteArray(ByVal img As BitmapSource) As Byte()
		Dim arr As Byte() = Nothing
		Try
			If Not IsNothing(img) Then
				Dim width As Integer = img.PixelWidth
				Dim height As Integer = img.PixelHeight
				Dim stride As Integer = width * 4 'bytes per pixel * pixelswide
				arr = New Byte(((stride * height) - 1)) {}
				img.CopyPixels(arr, stride, 0)
			End If
		Catch ex As Exception
		End Try
		Return arr
	End Function


End Class
