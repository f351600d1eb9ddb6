' Turns WPF visuals and image files into bitmaps, encoded byte arrays and PNG screenshots.
' CreateBitmapFromVisual is the shared rendering step, and SaveScreenShot passes its output to a
' PNG encoder that writes into a ScreenShots folder under AppDirectory. The three image-not-found
' members all resize and render the one shared GlobalImageNotFoundRenderSource grid, so each call
' leaves that grid at the last requested size. The ImageToByteArray overloads and
' ImagePathToBitmapImage choose an encoder by decoder name or file extension and use BMP for
' anything unmatched. Each of them encodes a single frame.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.Windows.Controls

Public Class Imaging

    Public Sub tmp()

    End Sub
    ''' <summary>
    ''' Renders RenderSource at the given DPI and writes it as a PNG named after the current time.
    ''' The folder is created on first use, and FileMode.Create overwrites a file that already has
    ''' the same name.
    ''' </summary>
    Public Shared Sub SaveScreenShot(ByVal RenderSource As FrameworkElement, ByVal dpiX As Double, ByVal dpiY As Double)
        Dim SSPath As String = AppDirectory & "\ScreenShots\"
        If Not Directory.Exists(SSPath) Then
            Directory.CreateDirectory(SSPath)
        End If
        ' Slashes and colons in the time text are replaced because Windows file names cannot hold
        ' them. A slash would also be read as a folder separator.
        Using fs As FileStream = File.Open(SSPath & Now.ToString.Replace("/", "-").Replace(":", ".") & ".png", FileMode.Create)
            Dim encoder As New PngBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(CreateBitmapFromVisual(RenderSource, dpiX, dpiY)))
            encoder.Save(fs)
            fs.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null target. Otherwise the pixel size scales with DPI. For example,
    ''' 200 by 100 units at dpiX = dpiY = 144 gives 200*144/96 = 300 by 150 pixels. CInt rounds any
    ''' fractional result to the nearest whole number.
    ''' </summary>
    Public Shared Function CreateBitmapFromVisual(ByVal target As FrameworkElement, ByVal dpiX As Double, ByVal dpiY As Double) As BitmapSource
        If target Is Nothing Then
            Return Nothing
        End If

        Dim bounds As Rect = New Rect(0, 0, target.ActualWidth, target.ActualHeight)

        'Render target bitmap
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(bounds.Width * dpiX / 96.0), CInt(bounds.Height * dpiY / 96.0), dpiX, dpiY, PixelFormats.[Default])

        ' The target is drawn through a VisualBrush onto a separate DrawingVisual rather than
        ' rendered directly. This places its content at 0,0 of the bitmap, whatever offset the
        ' target has inside its parent.
        Dim dv As DrawingVisual = New DrawingVisual()

        Using dc As DrawingContext = dv.RenderOpen()
            Dim vb As VisualBrush = New VisualBrush(target)
            ' Stretch None keeps the brush at the element's own size, so the content is not scaled
            ' to fit the rectangle.
            vb.Stretch = Media.Stretch.None
            dc.DrawRectangle(vb, Nothing, New Rect(0, 0, target.ActualWidth, target.ActualHeight))
        End Using

        rtb.Render(dv)
        Return rtb
    End Function

    ''' <summary>
    ''' Builds a BMP frame of the shared placeholder grid, but nothing in this method writes or
    ''' returns it. Width and height are each capped at 500, so a request of 800 by 300 gives 500 by
    ''' 300.
    ''' </summary>
    Public Shared Sub SaveImageNotFound(ByVal width As Double, ByVal height As Double)
        Dim RenderSource As Grid = GlobalImageNotFoundRenderSource
        RenderSource.Width = If(width > 500, 500, width)
        RenderSource.Height = If(height > 500, 500, height)
        ' UpdateLayout runs measure and arrange so the new size takes effect before rendering.
        ' Without it, the bitmap could show the previous layout.
        RenderSource.UpdateLayout()

        ' At 96 DPI one layout unit is one pixel, so the bitmap size equals the clamped Width and
        ' Height.
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(RenderSource.Width), CInt(RenderSource.Height), 96, 96, PixelFormats.[Default])
        rtb.Render(RenderSource)

        Dim encoder As New BmpBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(rtb))

    End Sub
    ''' <summary>
    ''' Same clamp-and-render steps as SaveImageNotFound. It returns the BitmapFrame that wraps the
    ''' render, without encoding it to bytes.
    ''' </summary>
    Public Shared Function GetImageNotFoundAsImageSource(ByVal width As Double, ByVal height As Double) As BitmapSource
        Dim RenderSource As Grid = GlobalImageNotFoundRenderSource
        RenderSource.Width = If(width > 500, 500, width)
        RenderSource.Height = If(height > 500, 500, height)
        RenderSource.UpdateLayout()

        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(RenderSource.Width), CInt(RenderSource.Height), 96, 96, PixelFormats.[Default])
        rtb.Render(RenderSource)

        Dim encoder As New BmpBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(rtb))

        Return encoder.Frames(0)
    End Function
    ''' <summary>
    ''' Same clamp-and-render steps, but the frame is saved as BMP into memory and the encoded bytes
    ''' are returned.
    ''' </summary>
    Public Shared Function GetImageNotFoundAsByteArray(ByVal width As Double, ByVal height As Double) As Byte()
        Dim RenderSource As Grid = GlobalImageNotFoundRenderSource
        RenderSource.Width = If(width > 500, 500, width)
        RenderSource.Height = If(height > 500, 500, height)
        RenderSource.UpdateLayout()

        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(RenderSource.Width), CInt(RenderSource.Height), 96, 96, PixelFormats.[Default])
        rtb.Render(RenderSource)

        Dim enc As New BmpBitmapEncoder()
        enc.Frames.Add(BitmapFrame.Create(rtb))

        Dim ms = New MemoryStream()
        enc.Save(ms)
        Return ms.ToArray()
    End Function


    ''' <summary>
    ''' Reads a file and re-encodes its first frame in the format its decoder reports. Any failure,
    ''' such as a missing file or an undecodable image, returns Nothing.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal ImgPath As String) As Byte()
        Try
            Dim uriSource As New Uri(ImgPath)
            ' FileShare.ReadWrite lets the file be opened while another process is writing it.
            ' BitmapCacheOption.OnLoad decodes every pixel before the stream closes, so the frame
            ' is still usable afterwards.
            Using imageStream As New FileStream(ImgPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim imgDecoder As BitmapDecoder = BitmapDecoder.Create(imageStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
                Dim encoder As BitmapEncoder
                ' The decoder's friendly name has its " Decoder" suffix removed and is lowercased
                ' before matching. Names that match no case fall through to BMP.
                Select Case imgDecoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                    Case "bmp"
                        encoder = New BmpBitmapEncoder
                    Case "jpeg"
                        encoder = New JpegBitmapEncoder
                    Case "gif"
                        encoder = New GifBitmapEncoder
                    Case "png"
                        encoder = New PngBitmapEncoder
                    Case "tiff"
                        encoder = New TiffBitmapEncoder
                    Case "wmp"
                        encoder = New WmpBitmapEncoder
                    Case Else
                        encoder = New BmpBitmapEncoder
                End Select
                ' Only the first frame is copied, so later frames of an animated GIF or multipage
                ' TIFF are dropped.
                encoder.Frames.Add(imgDecoder.Frames(0))

                Dim ms = New MemoryStream()
                encoder.Save(ms)
                imageStream.Close()
                imageStream.Dispose()
                Return ms.ToArray()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Picks the encoder from ImgPath's extension rather than from Img. Both "jpg" and "jpeg" map
    ''' to JPEG.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Img As BitmapImage, ByVal ImgPath As String) As Byte()
        Try
            Dim encoder As BitmapEncoder
            Select Case Path.GetExtension(ImgPath).Replace(".", "")
                Case "bmp"
                    encoder = New BmpBitmapEncoder
                Case "jpeg"
                    encoder = New JpegBitmapEncoder
                Case "jpg"
                    encoder = New JpegBitmapEncoder
                Case "gif"
                    encoder = New GifBitmapEncoder
                Case "png"
                    encoder = New PngBitmapEncoder
                Case "tiff"
                    encoder = New TiffBitmapEncoder
                Case "wmp"
                    encoder = New WmpBitmapEncoder
                Case Else
                    encoder = New BmpBitmapEncoder
            End Select
            Try
                ' If a frame cannot be built from Img, the image is reloaded from ImgPath when
                ' that file exists. If the file does not exist, the encoder stays empty, Save
                ' throws, and the outer Catch returns Nothing.
                encoder.Frames.Add(BitmapFrame.Create(Img))
            Catch ex As Exception
                If (Directory.Exists(Path.GetDirectoryName(ImgPath)) AndAlso File.Exists(ImgPath)) Then
                    encoder.Frames.Add(BitmapFrame.Create(New Uri(ImgPath)))
                End If
            End Try

            Dim ms = New MemoryStream()
            encoder.Save(ms)
            Return ms.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the BitmapImage overload. Calls that pass a BitmapImage bind to that more
    ''' specific overload, so this one serves other BitmapSource types.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Img As BitmapSource, ByVal ImgPath As String) As Byte()
        Try
            Dim encoder As BitmapEncoder
            Select Case Path.GetExtension(ImgPath).Replace(".", "")
                Case "bmp"
                    encoder = New BmpBitmapEncoder
                Case "jpeg"
                    encoder = New JpegBitmapEncoder
                Case "jpg"
                    encoder = New JpegBitmapEncoder
                Case "gif"
                    encoder = New GifBitmapEncoder
                Case "png"
                    encoder = New PngBitmapEncoder
                Case "tiff"
                    encoder = New TiffBitmapEncoder
                Case "wmp"
                    encoder = New WmpBitmapEncoder
                Case Else
                    encoder = New BmpBitmapEncoder
            End Select
            Try
                encoder.Frames.Add(BitmapFrame.Create(Img))
            Catch ex As Exception
                If (Directory.Exists(Path.GetDirectoryName(ImgPath)) AndAlso File.Exists(ImgPath)) Then
                    encoder.Frames.Add(BitmapFrame.Create(New Uri(ImgPath)))
                End If
            End Try

            Dim ms = New MemoryStream()
            encoder.Save(ms)
            Return ms.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Re-encodes the first frame of an already opened decoder, choosing the encoder from the
    ''' decoder's name. Any exception returns Nothing.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Decoder As BitmapDecoder) As Byte()
        Try
            Dim encoder As BitmapEncoder
            Select Case Decoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                Case "bmp"
                    encoder = New BmpBitmapEncoder
                Case "jpeg"
                    encoder = New JpegBitmapEncoder
                Case "gif"
                    encoder = New GifBitmapEncoder
                Case "png"
                    encoder = New PngBitmapEncoder
                Case "tiff"
                    encoder = New TiffBitmapEncoder
                Case "wmp"
                    encoder = New WmpBitmapEncoder
                Case Else
                    encoder = New BmpBitmapEncoder
            End Select
            encoder.Frames.Add(Decoder.Frames(0))

            Dim ms = New MemoryStream()
            encoder.Save(ms)
            Return ms.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike ImageToByteArray, errors from opening or decoding the file are not caught here and
    ''' reach the caller. DebuggerStepThrough makes the debugger step over this method.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Shared Function ImagePathToBitmapImage(ByVal ImgPath As String) As BitmapImage
        Using imageStream As New FileStream(ImgPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim imgDecoder As BitmapDecoder = BitmapDecoder.Create(imageStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
            Dim encoder As BitmapEncoder
            Select Case imgDecoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                Case "bmp"
                    encoder = New BmpBitmapEncoder
                Case "jpeg"
                    encoder = New JpegBitmapEncoder
                Case "gif"
                    encoder = New GifBitmapEncoder
                Case "png"
                    encoder = New PngBitmapEncoder
                Case "tiff"
                    encoder = New TiffBitmapEncoder
                Case "wmp"
                    encoder = New WmpBitmapEncoder
                Case Else
                    encoder = New BmpBitmapEncoder
            End Select
            encoder.Frames.Add(imgDecoder.Frames(0))
            Dim ms = New MemoryStream()
            encoder.Save(ms)
            imageStream.Close()
            ' The stream is rewound to the start so that BitmapImage reads the encoded data from
            ' its first byte.
            ms.Position = 0

            Dim img As New BitmapImage()
            Try
                img.BeginInit()
                img.StreamSource = ms
                img.EndInit()
            Catch ex As Exception
                ' If building from the in-memory stream fails, the image is loaded straight from
                ' the path as a URI instead.
                img = New BitmapImage(New Uri(ImgPath))
            End Try
            Return img
        End Using
    End Function
End Class
