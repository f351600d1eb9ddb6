' Test window that sets fixed global user and project IDs on load, then uploads a local map image
' through the SOAP manager client. The upload call is asynchronous, so its outcome is handled in
' SaveMapImageCompleted, which shows the result or error message and then closes the window.
Partial Public Class TestWindow1

    Private WithEvents _RENTETORWebService As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")

    Private MapImagePath As String = "C:\Users\Sample\Pictures\Copied From Profile 5\My Pictures\Large Images\Aerial_Photo.jpg"

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalFunctions.UserID = 47 ' My UserID doesn't have access
        GlobalFunctions.PID = 240
        UploadMapImage()
    End Sub

    Public Function UploadMapImage() As Boolean
        ' Only local paths are read from disk; an http path or a missing file skips the upload,
        ' and True is returned either way.
        If Not MapImagePath.ToLower.StartsWith("http:") Then
            If IO.File.Exists(MapImagePath) Then
                Dim TheImagePath As String = MapImagePath
                Dim ImageName As String = IO.Path.GetFileName(TheImagePath)

                Dim ImageBytes As Byte() = Imaging.ImageToByteArray(TheImagePath)

                Try
                    ' For example, "a+b#c.jpg" becomes "a_b_c.jpg".
                    ImageName = ImageName.Replace("+", "_").Replace("#", "_")
                    ' Returns at once; the Catch covers only failures in starting the call, and
                    ' later errors come back through e.Error.
                    _RENTETORWebService.SaveMapImageAsync(GlobalFunctions.UserID, GlobalFunctions.PID, ImageBytes, ImageName)
                Catch SoapEx As Exception
                    MessageBox.Show(SoapEx.Message)
                End Try
            End If
        End If
        Return True
    End Function

    Private Sub _RENTETORWebService_SaveMapImageCompleted(sender As Object, e As RENTETORWebService.SaveMapImageCompletedEventArgs) Handles _RENTETORWebService.SaveMapImageCompleted

        If IsNothing(e.Error) Then
            MsgBox("SaveMapImage.Result = " & e.Result)
        Else
            MsgBox(e.Error.Message)
        End If
        Me.Close()
    End Sub
End Class
