' Loads the map image for a floor or campus toolbox item. It tries the web service first, then a
' file cached under GlobalFunctions.DefaultMapImagesDir, and finally a generated blank placeholder
' sized from the campus node coordinates in xmlDataStr. Placeholders carry a JPEG comment marker,
' so a later call can recognise and delete them, while a real cached file used because the server
' returned nothing is uploaded again. The image is written to the cache and then assigned to the
' item's graph panel and text box. A BackgroundWorker pair runs a shorter, download-only version
' of this for floor items, and the upload worker's handlers have empty bodies.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports System.IO
Imports ToolboxLibrary
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ServiceModel
Imports Ionic.Zip
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Remoting.Messaging
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Newtonsoft.Json
Imports SynoRia.Norlavia
Imports System.Web

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The cache path is built by plain string concatenation, so DefaultMapImagesDir must end with
    ''' a path separator. The path must also be absolute, because it is passed to New Uri when a
    ''' cached file is loaded.
    ''' </summary>
    Private Sub DownloadMap(ByRef ftbi As FloorToolBoxItem, ByVal ImageName As String)
        Dim TmpImg As New BitmapImage
        Dim convertedBitsBm As BitmapSource = Nothing
        Dim ImageByte() As Byte = Nothing
        Try
            ' Any service failure is swallowed and leaves ImageByte as Nothing. That is handled
            ' the same as an empty reply, which falls back to the local cache.
            ImageByte = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, ImageName)
        Catch ex As Exception

        End Try
        ' Set only when the server gave nothing and a cached file without the placeholder marker
        ' is kept. It drives the re-upload at the end of the method.
        Dim IsUpdated As Boolean = False
        If Not IsNothing(ImageByte) AndAlso ImageByte.Length > 0 Then
            Dim CurPicStream As New MemoryStream(ImageByte)
            TmpImg.BeginInit()
            TmpImg.StreamSource = CurPicStream
            TmpImg.EndInit()
        Else
            If File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                Dim IsBlank As Boolean = False
                Using originalFileStream As FileStream = New FileStream(GlobalFunctions.DefaultMapImagesDir + ImageName, FileMode.Open, FileAccess.Read)
                    ' DelayCreation reads just enough of the file to expose its metadata. The
                    ' Using block closes the stream before the File.Delete below, which could not
                    ' remove a file that is still open.
                    Dim bmpdata = BitmapFrame.Create(originalFileStream, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None)
                    Dim meta = TryCast(bmpdata.Metadata, BitmapMetadata)
                    If meta IsNot Nothing AndAlso meta.ContainsQuery("System.Comment") Then
                        ' This compares against the same marker text that the placeholder branch
                        ' writes, so only placeholders made by this method are treated as blank.
                        If meta.GetQuery("System.Comment") = "This is a blank image by WFP!" Then
                            IsBlank = True
                        Else
                            IsUpdated = True
                        End If
                    Else
                        IsUpdated = True
                    End If
                End Using
                ' Once the stale placeholder is deleted, the next File.Exists check fails, so a
                ' new one is generated from the current campus data instead of reusing old
                ' dimensions.
                If IsBlank Then
                    File.Delete(GlobalFunctions.DefaultMapImagesDir + ImageName)
                End If
            End If
            If File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                TmpImg.BeginInit()
                ' On this path ImageByte is still Nothing or empty. The 96-DPI rebuild below is
                ' therefore skipped and the file's image is used as loaded.
                TmpImg.UriSource = New Uri(GlobalFunctions.DefaultMapImagesDir + ImageName)
                TmpImg.EndInit()
            Else
                ' Parse sits outside the Try, so malformed xmlDataStr raises an exception out of
                ' this method. Errors after this point are swallowed and leave TmpImg
                ' uninitialised.
                Dim doc As XDocument = XDocument.Parse(xmlDataStr)
                Try
                    Dim c As IEnumerable(Of XElement) = doc.Root.Elements("Campus").First.Descendants("node")
                    Dim CamMaxX As Integer = c.Max(Function(xn) CInt(xn.Attribute("x").Value))
                    Dim CamMaxY As Integer = c.Max(Function(xn) CInt(xn.Attribute("y").Value))
                    Dim CamMinX As Integer = c.Min(Function(xn) CInt(xn.Attribute("x").Value))
                    Dim CamMinY As Integer = c.Min(Function(xn) CInt(xn.Attribute("y").Value))
                    ' Adding max and min gives the far edge plus a margin equal to the near one.
                    ' For example, x values from 50 to 950 give a width of 1000.
                    Dim campusWidth As Integer = CamMaxX + CamMinX
                    Dim campusHeight As Integer = CamMaxY + CamMinY
                    Dim bitsPerPixel As Integer = PixelFormats.Indexed1.BitsPerPixel
                    Dim width = campusWidth
                    Dim height = campusHeight
                    ' The division here is floating-point and CInt rounds to the nearest integer,
                    ' which is never below the needed byte count. For example, a width of 20 gives
                    ' 27/8 = 3.375, which rounds to 3 bytes per row.
                    Dim stride = CInt((width * bitsPerPixel + 7) / 8)
                    ' The array is all zeros, so every pixel takes palette entry 0, and all the
                    ' palette entries are transparent.
                    Dim pixels(stride * height - 1) As Byte
                    Dim paletteColors As New List(Of Color)
                    paletteColors.Add(Colors.Transparent)
                    paletteColors.Add(Colors.Transparent)
                    paletteColors.Add(Colors.Transparent)
                    Dim myPalette As New BitmapPalette(paletteColors)
                    Dim bitmap = BitmapSource.Create(width, height, 96, 96, PixelFormats.Indexed1, myPalette, pixels, stride)
                    Dim encoder As BitmapEncoder = New JpegBitmapEncoder
                    Dim outStream As New MemoryStream
                    TmpImg = New BitmapImage
                    Dim bmpSourceMetadata As New BitmapMetadata("jpg")
                    ' The blank-image check above reads this marker back, so a cached placeholder
                    ' is replaced on the next call rather than being treated as a real map.
                    bmpSourceMetadata.SetQuery("System.Comment", "This is a blank image by WFP!")
                    encoder.Frames.Add(BitmapFrame.Create(bitmap, Nothing, bmpSourceMetadata, Nothing))
                    encoder.Save(outStream)
                    TmpImg.BeginInit()
                    TmpImg.StreamSource = New MemoryStream(outStream.ToArray())
                    TmpImg.EndInit()
                    ' Keeping the encoded bytes lets the cache write below save the placeholder.
                    ' IsUpdated stays False, so a placeholder is never uploaded.
                    ImageByte = outStream.ToArray()
                    outStream.Close()
                Catch ex As Exception

                End Try

            End If
        End If
        If Not IsNothing(TmpImg) AndAlso Not IsNothing(ImageByte) AndAlso ImageByte.Length > 0 Then
            ' Height and Width are in 1/96-inch units, so they match the pixel counts only at
            ' about 96 DPI. For example, 1000 pixels at 72 DPI give 1333.3, a gap over 2, so the
            ' bitmap is rebuilt. Images above 96 DPI are caught by the less-than tests.
            If TmpImg.Height < TmpImg.PixelHeight OrElse TmpImg.Height - TmpImg.PixelHeight > 2 OrElse TmpImg.Width < TmpImg.PixelWidth OrElse TmpImg.Width - TmpImg.PixelWidth > 2 Then

                Try
                    If Not IsNothing(TmpImg) Then
                        Dim dpi As Double = 96
                        Dim width = TmpImg.PixelWidth
                        Dim height = TmpImg.PixelHeight
                        ' Integer division gives whole bytes per row. For example, 1000 pixels at
                        ' 32 bits per pixel give (32000 + 7) \ 8 = 4000.
                        Dim stride = (width * TmpImg.Format.BitsPerPixel + 7) \ 8
                        Dim pixels(stride * height - 1) As Byte
                        TmpImg.CopyPixels(pixels, stride, 0)
                        ' The pixels are copied unchanged into a new source at 96 DPI, so its
                        ' logical size equals its pixel size when drawn on the panel.
                        convertedBitsBm = BitmapSource.Create(width, height, dpi, dpi, TmpImg.Format, TmpImg.Palette, pixels, stride)
                    End If
                Catch ex As Exception

                End Try
            Else
                convertedBitsBm = TmpImg
            End If
        ElseIf Not IsNothing(TmpImg) Then
            convertedBitsBm = TmpImg
        End If
        Try
            If Not IsNothing(TmpImg) AndAlso Not IsNothing(ImageByte) Then
                ' FileMode.Create truncates any existing file. The downloaded bytes or the
                ' placeholder therefore replace the cached copy under the same name.
                Using outstream As New FileStream(GlobalFunctions.DefaultMapImagesDir + ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    outstream.Write(ImageByte, 0, ImageByte.Length)
                    outstream.Close()
                End Using
                Dim fiInfo As New FileInfo(GlobalFunctions.DefaultMapImagesDir + ImageName)

            End If
        Catch ex As Exception

        End Try

        Try
            ' The panel is updated only if the cache file exists, so MapImagePath always names a
            ' file that was there when it was checked.
            If Not IsNothing(convertedBitsBm) AndAlso File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                ftbi.TextBox1.Text = ImageName
                ftbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir + ImageName
                ftbi.MyGraphPanel.MapImage = convertedBitsBm
                ' Reached only when a non-blank cached file stood in for an empty server reply.
                ' Setting MapImageUpdated before UploadFloorMapImage marks the panel's image as
                ' changed before the upload runs.
                If IsUpdated Then
                    Try
                        ftbi.MyGraphPanel.MapImageUpdated = True
                        UploadFloorMapImage(ftbi)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the floor overload.
    ''' </summary>
    Private Sub DownloadMap(ByRef cmtbi As CampusMapToolBoxItem, ByVal ImageName As String)
        Dim TmpImg As New BitmapImage
        Dim convertedBitsBm As BitmapSource = Nothing
        Dim ImageByte() As Byte = Nothing
        Try
            ImageByte = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, ImageName)
        Catch ex As Exception

        End Try
        Dim IsUpdated As Boolean = False
        If Not IsNothing(ImageByte) AndAlso ImageByte.Length > 0 Then
            Dim CurPicStream As New MemoryStream(ImageByte)
            TmpImg.BeginInit()
            TmpImg.StreamSource = CurPicStream
            TmpImg.EndInit()
        Else
            ' The blank check, placeholder generation and 96-DPI rebuild that follow match the
            ' floor overload step for step.
            If File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                Dim IsBlank As Boolean = False
                Using originalFileStream As FileStream = New FileStream(GlobalFunctions.DefaultMapImagesDir + ImageName, FileMode.Open, FileAccess.Read)
                    Dim bmpdata = BitmapFrame.Create(originalFileStream, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None)
                    Dim meta = TryCast(bmpdata.Metadata, BitmapMetadata)
                    If meta IsNot Nothing AndAlso meta.ContainsQuery("System.Comment") Then
                        If meta.GetQuery("System.Comment") = "This is a blank image by WFP!" Then
                            IsBlank = True
                        Else
                            IsUpdated = True
                        End If
                    Else
                        IsUpdated = True
                    End If
                End Using
                If IsBlank Then
                    File.Delete(GlobalFunctions.DefaultMapImagesDir + ImageName)
                End If
            End If
            If File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                TmpImg.BeginInit()
                TmpImg.UriSource = New Uri(GlobalFunctions.DefaultMapImagesDir + ImageName)
                TmpImg.EndInit()
            Else
                Dim doc As XDocument = XDocument.Parse(xmlDataStr)
                Try
                ' Max and Min throw InvalidOperationException when there are no nodes. The Catch
                ' then leaves TmpImg as an uninitialised BitmapImage, as in the floor overload.
                Dim c As IEnumerable(Of XElement) = doc.Root.Elements("Campus").First.Descendants("node")
                Dim CamMaxX As Integer = c.Max(Function(xn) CInt(xn.Attribute("x").Value))
                Dim CamMaxY As Integer = c.Max(Function(xn) CInt(xn.Attribute("y").Value))
                Dim CamMinX As Integer = c.Min(Function(xn) CInt(xn.Attribute("x").Value))
                Dim CamMinY As Integer = c.Min(Function(xn) CInt(xn.Attribute("y").Value))
                Dim campusWidth As Integer = CamMaxX + CamMinX
                Dim campusHeight As Integer = CamMaxY + CamMinY
                Dim bitsPerPixel As Integer = PixelFormats.Indexed1.BitsPerPixel
                Dim width = campusWidth
                Dim height = campusHeight
                Dim stride = CInt((width * bitsPerPixel + 7) / 8)
                Dim pixels(stride * height - 1) As Byte
                Dim paletteColors As New List(Of Color)
                paletteColors.Add(Colors.Transparent)
                paletteColors.Add(Colors.Transparent)
                paletteColors.Add(Colors.Transparent)
                Dim myPalette As New BitmapPalette(paletteColors)
                Dim bitmap = BitmapSource.Create(width, height, 96, 96, PixelFormats.Indexed1, myPalette, pixels, stride)
                Dim encoder As BitmapEncoder = New JpegBitmapEncoder
                Dim outStream As New MemoryStream
                TmpImg = New BitmapImage
                Dim bmpSourceMetadata As New BitmapMetadata("jpg")
                bmpSourceMetadata.SetQuery("System.Comment", "This is a blank image by WFP!")
                encoder.Frames.Add(BitmapFrame.Create(bitmap, Nothing, bmpSourceMetadata, Nothing))
                encoder.Save(outStream)
                TmpImg.BeginInit()
                TmpImg.StreamSource = New MemoryStream(outStream.ToArray())
                TmpImg.EndInit()
                ImageByte = outStream.ToArray()
                outStream.Close()
                Catch ex As Exception

                End Try

            End If
        End If
        If Not IsNothing(TmpImg) AndAlso Not IsNothing(ImageByte) AndAlso ImageByte.Length > 0 Then
            If TmpImg.Height < TmpImg.PixelHeight OrElse TmpImg.Height - TmpImg.PixelHeight > 2 OrElse TmpImg.Width < TmpImg.PixelWidth OrElse TmpImg.Width - TmpImg.PixelWidth > 2 Then
                Try
                    If Not IsNothing(TmpImg) Then
                        Dim dpi As Double = 96

                        Dim width = TmpImg.PixelWidth
                        Dim height = TmpImg.PixelHeight
                        Dim stride = (width * TmpImg.Format.BitsPerPixel + 7) \ 8
                        Dim pixels(stride * height - 1) As Byte
                        TmpImg.CopyPixels(pixels, stride, 0)
                        convertedBitsBm = BitmapSource.Create(width, height, dpi, dpi, TmpImg.Format, TmpImg.Palette, pixels, stride)
                    End If
                Catch ex As Exception

                End Try
            Else
                convertedBitsBm = TmpImg
            End If
        ElseIf Not IsNothing(TmpImg) Then
            convertedBitsBm = TmpImg
        End If
        Try
            If Not IsNothing(TmpImg) AndAlso Not IsNothing(ImageByte) Then
                Using outstream As New FileStream(GlobalFunctions.DefaultMapImagesDir + ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    outstream.Write(ImageByte, 0, ImageByte.Length)
                    outstream.Close()
                End Using
                Dim fiInfo As New FileInfo(GlobalFunctions.DefaultMapImagesDir + ImageName)

            End If
        Catch ex As Exception

        End Try

        Try
            ' The result goes to the campus item's panel. A kept non-blank cached file is re-sent
            ' with UploadCampusMapImage instead of the floor upload.
            If Not IsNothing(convertedBitsBm) AndAlso File.Exists(GlobalFunctions.DefaultMapImagesDir + ImageName) Then
                cmtbi.TextBox1.Text = ImageName
                cmtbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir + ImageName
                cmtbi.MyGraphPanel.MapImage = convertedBitsBm
                If IsUpdated Then
                    Try
                        cmtbi.MyGraphPanel.MapImageUpdated = True
                        UploadCampusMapImage(cmtbi)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. e.Argument must be an array holding the target item at index 0
    ''' and the image name at index 1.
    ''' </summary>
    Private Sub bw_DownloadMap_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim ImageByte() As Byte = Nothing
        Try
            ' A separate client is built here from the endpoint configuration named ManagerApiSoap
            ' instead of using _RENTETORWebService.
            Dim SClient As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
            ImageByte = SClient.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, e.Argument(1))
        Catch ex As Exception


        End Try
        ' The item and name are passed through with the bytes, which may be Nothing after a
        ' failure. The completed handler needs all three to finish on the UI side.
        e.Result = New Object() {e.Argument(0), e.Argument(1), ImageByte}
    End Sub
    ''' <summary>
    ''' This handler only covers the download path. It has no local-cache fallback, no placeholder
    ''' and no DPI rebuild, so nothing changes when no bytes arrive.
    ''' </summary>
    Private Sub bw_DownloadMap_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Try
            Dim ftbi As FloorToolBoxItem
            ' The cast accepts only FloorToolBoxItem. Any other item type throws here, the outer
            ' Catch swallows it, and nothing happens.
            ftbi = DirectCast(e.Result(0), FloorToolBoxItem)
            Dim ImageName As String = CType(e.Result(1), String)
            Dim ImageByte() As Byte = CType(e.Result(2), Byte())
            If Not IsNothing(ImageByte) AndAlso ImageByte.Length > 0 Then
                Dim CurPicStream As New MemoryStream(ImageByte)
                Dim TmpImg As New BitmapImage

                TmpImg.BeginInit()
                TmpImg.StreamSource = CurPicStream
                TmpImg.EndInit()
                If Not IsNothing(TmpImg) Then
                    ' The bytes are cached before the panel is updated, so MapImagePath points at
                    ' a file that already holds this image.
                    Using outstream As New FileStream(GlobalFunctions.DefaultMapImagesDir + ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        outstream.Write(ImageByte, 0, ImageByte.Length)
                        outstream.Close()
                    End Using
                    ftbi.TextBox1.Text = ImageName
                    ftbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir + ImageName
                    ftbi.MyGraphPanel.MapImage = TmpImg
                End If

            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The bw_Upload worker handlers have empty bodies, so running that worker has no effect.
    ''' </summary>
    Private Sub bw_Upload_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw_Upload.DoWork

    End Sub

    Private Sub bw_Upload_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw_Upload.RunWorkerCompleted

    End Sub

End Class
