' Renders WPF elements to bitmaps and converts images between files, decoders, BitmapSources and
' encoded byte arrays. For screenshots, SaveScreenShot calls CreateBitmapFromVisual, which paints
' the element through a VisualBrush into a DPI-scaled RenderTargetBitmap, then PNG-encodes it to a
' timestamped file. The image-not-found methods share
' GlobalFunctions.GlobalImageNotFoundRenderSource: each resizes it, capped at 500, forces layout
' and renders it at 96 DPI, so the size set by the last caller stays on that shared element. The
' ImageToByteArray overloads and ImagePathToBitmapImage pick an encoder from the decoder's codec
' name or the path's extension, falling back to BMP, and encode a single frame.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class Imaging

    Public Sub tmp()

    End Sub

    ''' <summary>
    ''' Saves a PNG screenshot of the element to the ScreenShots folder of the application directory
    ''' </summary>
    Public Shared Sub SaveScreenShot(ByVal RenderSource As FrameworkElement, ByVal dpiX As Double, ByVal dpiY As Double)
        ' The folder sits under GlobalFunctions.AppDirectory and is created on first use, so
        ' callers need not prepare it.
        Dim FolderPath As String = GlobalFunctions.AppDirectory + "\ScreenShots\"
        If Not System.IO.Directory.Exists(FolderPath) Then
            System.IO.Directory.CreateDirectory(FolderPath)
        End If

        ' The name is Now.ToString with "/" and ":" replaced by "-" and ".", since Windows file
        ' names cannot hold those characters; FileMode.Create overwrites a file of the same name,
        ' as when two shots are taken within one second.
        Using fs As IO.FileStream = IO.File.Open(FolderPath + Now.ToString.Replace("/", "-").Replace(":", ".") + ".png", System.IO.FileMode.Create)
            Dim PngEncoder As New PngBitmapEncoder

            PngEncoder.Frames.Add(BitmapFrame.Create(Imaging.CreateBitmapFromVisual(RenderSource, dpiX, dpiY)))
            PngEncoder.Save(fs)
            fs.Close()
        End Using


    End Sub

    ''' <summary>
    ''' Returns Nothing for a null target; otherwise captures the element at its current laid-out
    ''' size.
    ''' </summary>
    Public Shared Function CreateBitmapFromVisual(ByVal target As FrameworkElement, ByVal dpiX As Double, ByVal dpiY As Double) As BitmapSource
        If (target Is Nothing) Then
            Return Nothing
        End If

        ' ActualWidth and ActualHeight come from the last layout pass, so the element must already
        ' have been measured and arranged for a non-empty capture.
        Dim bounds As New Rect(0, 0, target.ActualWidth, target.ActualHeight)

        ' Pixel size scales device-independent units by dpi/96; for example, a 200x100 element at
        ' 144 DPI gives 300x150 pixels, with CInt rounding any fractional result.
        Dim renderTarget As New RenderTargetBitmap(CInt(((bounds.Width * dpiX) / 96)), CInt(((bounds.Height * dpiY) / 96)), _
                                                dpiX, dpiY, PixelFormats.Default)

        Dim visual As New DrawingVisual()

        ' Closing the DrawingContext at End Using commits the drawing commands, which must happen
        ' before Render reads the visual.
        Using context As DrawingContext = visual.RenderOpen()
            ' Drawing through a VisualBrush into a fresh DrawingVisual puts the target at 0,0
            ' regardless of its offset inside its parent; Stretch.None keeps the content at its
            ' natural size rather than scaling it to the rectangle.
            Dim visualBrush As New VisualBrush(target)
            visualBrush.Stretch = Stretch.None
            context.DrawRectangle(visualBrush, Nothing, New Rect(0, 0, target.ActualWidth, target.ActualHeight))
        End Using

        renderTarget.Render(visual)
        Return renderTarget
    End Function

    Public Shared Sub SaveImageNotFound(ByVal width As Double, ByVal height As Double)



        ' Each requested dimension is clamped to 500, e.g. 800x300 becomes 500x300; UpdateLayout
        ' forces measure and arrange so the render uses the new size.
        With GlobalFunctions.GlobalImageNotFoundRenderSource
            .Width = If(width > 500, 500, width)
            .Height = If(height > 500, 500, height)
            .UpdateLayout()

            ' At 96 DPI one pixel equals one device-independent unit, so the bitmap matches the
            ' clamped Width and Height exactly.
            Dim renderBmp As RenderTargetBitmap = _
            New RenderTargetBitmap(CInt(.Width), CInt(.Height), 96.0, 96.0, System.Windows.Media.PixelFormats.Default)

            renderBmp.Render(GlobalFunctions.GlobalImageNotFoundRenderSource)

            Dim pngEncoder As New BmpBitmapEncoder()
            pngEncoder.Frames.Add(BitmapFrame.Create(renderBmp))

        End With

    End Sub

    ''' <summary>
    ''' Returns the first frame held by the encoder, a BitmapFrame wrapping the rendered bitmap;
    ''' Save is not called, so no encoded bytes are produced.
    ''' </summary>
    Public Shared Function GetImageNotFoundAsImageSource(ByVal width As Double, ByVal height As Double) As BitmapSource

        With GlobalFunctions.GlobalImageNotFoundRenderSource
            .Width = If(width > 500, 500, width)
            .Height = If(height > 500, 500, height)
            .UpdateLayout()

            Dim renderBmp As RenderTargetBitmap = _
            New RenderTargetBitmap(CInt(.Width), CInt(.Height), 96.0, 96.0, System.Windows.Media.PixelFormats.Default)

            renderBmp.Render(GlobalFunctions.GlobalImageNotFoundRenderSource)

            Dim pngEncoder As New BmpBitmapEncoder()
            pngEncoder.Frames.Add(BitmapFrame.Create(renderBmp))

            Return pngEncoder.Frames(0)

        End With

    End Function

    Public Shared Function GetImageNotFoundAsByteArray(ByVal width As Double, ByVal height As Double) As Byte()

        With GlobalFunctions.GlobalImageNotFoundRenderSource
            .Width = If(width > 500, 500, width)
            .Height = If(height > 500, 500, height)
            .UpdateLayout()

            Dim renderBmp As RenderTargetBitmap = _
            New RenderTargetBitmap(CInt(.Width), CInt(.Height), 96.0, 96.0, System.Windows.Media.PixelFormats.Default)

            renderBmp.Render(GlobalFunctions.GlobalImageNotFoundRenderSource)

            ' The bytes returned are BMP-encoded, as a BmpBitmapEncoder is used.
            Dim pngEncoder As New BmpBitmapEncoder()
            pngEncoder.Frames.Add(BitmapFrame.Create(renderBmp))

            Dim memStream As New IO.MemoryStream
            pngEncoder.Save(memStream)

            Return memStream.ToArray

        End With

    End Function

    ''' <summary>
    ''' Re-encodes an image file in its detected format and returns the bytes; any exception,
    ''' including a missing or undecodable file, yields Nothing.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal ImgPath As String) As Byte()
        Try
            ' Constructing a Uri from a relative path throws, which the Catch turns into Nothing.
            Dim uri As New Uri(ImgPath)

            Using ImgStream As New IO.FileStream(ImgPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                ' OnLoad caching decodes the pixels immediately, so the frame stays usable after
                ' the file stream closes.
                Dim ImgDecoder As BitmapDecoder = BitmapDecoder.Create(ImgStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)

                Dim Encoder As BitmapEncoder
                ' FriendlyName such as "PNG Decoder" becomes "png"; any name not listed falls back
                ' to BMP.
                Select Case ImgDecoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                    Case "bmp" : Encoder = New BmpBitmapEncoder
                    Case "jpeg" : Encoder = New JpegBitmapEncoder
                    Case "gif" : Encoder = New GifBitmapEncoder
                    Case "png" : Encoder = New PngBitmapEncoder
                    Case "tiff" : Encoder = New TiffBitmapEncoder
                    Case "wmp" : Encoder = New WmpBitmapEncoder
                    Case Else : Encoder = New BmpBitmapEncoder
                End Select

                ' Only the first frame is encoded, so later frames of an animated GIF or
                ' multi-page TIFF are dropped.
                Encoder.Frames.Add(ImgDecoder.Frames(0))


                Dim memStream As New IO.MemoryStream
                Encoder.Save(memStream)
                ImgStream.Close()
                ImgStream.Dispose()

                Return memStream.ToArray

            End Using


        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The encoder follows ImgPath's extension, e.g. "photo.JPG" gives "jpg" and JPEG, while a path
    ''' with no extension gives "" and BMP.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Img As Windows.Media.Imaging.BitmapImage, ByVal ImgPath As String) As Byte()
        Try
            Dim Encoder As BitmapEncoder
            Select Case IO.Path.GetExtension(ImgPath).Replace(".", "").ToLower
                Case "bmp" : Encoder = New BmpBitmapEncoder
                Case "jpeg" : Encoder = New JpegBitmapEncoder
                Case "jpg" : Encoder = New JpegBitmapEncoder
                Case "gif" : Encoder = New GifBitmapEncoder
                Case "png" : Encoder = New PngBitmapEncoder
                Case "tiff" : Encoder = New TiffBitmapEncoder
                Case "wmp" : Encoder = New WmpBitmapEncoder
                Case Else : Encoder = New BmpBitmapEncoder
            End Select

            Try
                ' If Img cannot be wrapped as a frame, the file at ImgPath is loaded instead when
                ' both its folder and the file exist; otherwise the encoder has no frame to save.
                Encoder.Frames.Add(BitmapFrame.Create(Img))
            Catch ex As Exception
                If IO.Directory.Exists(IO.Path.GetDirectoryName(ImgPath)) Then
                    If IO.File.Exists(ImgPath) Then
                        Encoder.Frames.Add(BitmapFrame.Create(New Uri(ImgPath)))
                    End If
                End If
            End Try

            Dim memStream As New IO.MemoryStream
            Encoder.Save(memStream)

            Return memStream.ToArray

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function is primarily used for copy-pasting image data
    ''' </summary>
    ''' <param name="Img">RGB/A bitmap of the image in memory</param>
    ''' <param name="ImgPath">This parameter must determine the file extension type of the file saved to disk</param>
    Public Shared Function ImageToByteArray(ByVal Img As Windows.Media.Imaging.BitmapSource, ByVal ImgPath As String) As Byte()
        Try


            ' Same extension rule and file fallback as the BitmapImage overload; a BitmapImage
            ' argument binds to that more specific overload instead of this one.
            Dim Encoder As BitmapEncoder
            Select Case IO.Path.GetExtension(ImgPath).Replace(".", "").ToLower
                Case "bmp" : Encoder = New BmpBitmapEncoder
                Case "jpeg" : Encoder = New JpegBitmapEncoder
                Case "jpg" : Encoder = New JpegBitmapEncoder
                Case "gif" : Encoder = New GifBitmapEncoder
                Case "png" : Encoder = New PngBitmapEncoder
                Case "tiff" : Encoder = New TiffBitmapEncoder
                Case "wmp" : Encoder = New WmpBitmapEncoder
                Case Else : Encoder = New BmpBitmapEncoder
            End Select

            Try
                Encoder.Frames.Add(BitmapFrame.Create(Img))
            Catch ex As Exception
                If IO.Directory.Exists(IO.Path.GetDirectoryName(ImgPath)) Then
                    If IO.File.Exists(ImgPath) Then
                        Encoder.Frames.Add(BitmapFrame.Create(New Uri(ImgPath)))
                    End If
                End If
            End Try

            Dim memStream As New IO.MemoryStream
            Encoder.Save(memStream)

            Return memStream.ToArray

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Re-encodes the decoder's first frame with the encoder matching its codec; a decoder with no
    ''' frames makes Frames(0) throw, which returns Nothing.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Decoder As Media.Imaging.BitmapDecoder) As Byte()
        Try

            Dim Encoder As BitmapEncoder
            Select Case Decoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                Case "bmp" : Encoder = New BmpBitmapEncoder
                Case "jpeg" : Encoder = New JpegBitmapEncoder
                Case "gif" : Encoder = New GifBitmapEncoder
                Case "png" : Encoder = New PngBitmapEncoder
                Case "tiff" : Encoder = New TiffBitmapEncoder
                Case "wmp" : Encoder = New WmpBitmapEncoder
                Case Else : Encoder = New BmpBitmapEncoder
            End Select

            Encoder.Frames.Add(Decoder.Frames(0))


            Dim memStream As New IO.MemoryStream
            Encoder.Save(memStream)

            Return memStream.ToArray

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' DebuggerStepThrough stops the debugger from stepping into this method; unlike
    ''' ImageToByteArray, exceptions from opening or decoding the file reach the caller.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function ImagePathToBitmapImage(ByVal ImgPath As String) As Windows.Media.Imaging.BitmapImage
        Using ImgStream As New IO.FileStream(ImgPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim ImgDecoder As BitmapDecoder = BitmapDecoder.Create(ImgStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)

            Dim Encoder As BitmapEncoder
            ' Uses the same codec-name mapping as ImageToByteArray, with BMP as the fallback.
            Select Case ImgDecoder.CodecInfo.FriendlyName.Replace(" Decoder", "").ToLower
                Case "bmp" : Encoder = New BmpBitmapEncoder
                Case "jpeg" : Encoder = New JpegBitmapEncoder
                Case "gif" : Encoder = New GifBitmapEncoder
                Case "png" : Encoder = New PngBitmapEncoder
                Case "tiff" : Encoder = New TiffBitmapEncoder
                Case "wmp" : Encoder = New WmpBitmapEncoder
                Case Else : Encoder = New BmpBitmapEncoder
            End Select

            Encoder.Frames.Add(ImgDecoder.Frames(0))


            Dim memStream As New IO.MemoryStream
            Encoder.Save(memStream)
            ImgStream.Close()

            Dim bmp As New Windows.Media.Imaging.BitmapImage
            Try
                ' Save leaves the stream positioned at its end, and BitmapImage reads from the
                ' current position, so it is rewound to 0 first.
                memStream.Position = 0
                bmp.BeginInit()
                bmp.StreamSource = memStream
                bmp.EndInit()
            Catch ex As Exception 'Fix for GIF Error
                ' Loads the image straight from ImgPath by URI, bypassing the re-encoded stream.
                bmp = New BitmapImage(New Uri(ImgPath))
            End Try

            Return bmp

        End Using
    End Function


End Class
