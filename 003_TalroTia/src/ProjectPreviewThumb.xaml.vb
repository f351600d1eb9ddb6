' A project tile in the project picker: fetches the project's thumbnail from the service and tells whether the project may be opened.
Imports System.ComponentModel

Public Class ProjectPreviewThumb
    Public UserID As Integer = 0
    Public PID As Integer = 0
    Public UniqueId As String = ""
    Public ProjectName As String = ""
    Public MaxMaps As Integer = 0
    Public MaxDests As Integer = -1
    Public IsDisabled As Boolean = False
    Public IsDemo As Boolean = False
    Public LockedBy As String = ""
    Public LockedDate As String = ""
    Public isImageLoaded As Boolean = False
    Public Event ImageLoaded()
    Private WithEvents bw As New BackgroundWorker

    Public Property IsLocked As Boolean
        Get
            ' The lock state is not stored anywhere else; it is read from and written to the lock
            ' icon's visibility.
            Return imgLocked.Visibility = Visibility.Visible
        End Get
        Set(value As Boolean)
            ' Hidden rather than Collapsed, so the tile's layout stays the same whether or not it
            ' is locked.
            imgLocked.Visibility = If(value, Visibility.Visible, Visibility.Hidden)
        End Set
    End Property

    Private Sub ProjectPreviewThumb_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the tile is put back into the visual tree; the checks stop a
        ' second fetch, and the size is read here because DoWork runs off the UI thread.
        If Not bw.IsBusy AndAlso Not isImageLoaded Then bw.RunWorkerAsync(New Size(imgThumb.Width, imgThumb.Height))
    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs) Handles bw.DoWork
        Try
            ' Any service error is swallowed and leaves e.Result as Nothing, which the completion
            ' handler turns into the missing-image picture.
            e.Result = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap").GetProjectThumbnail(UserID, PID, e.Argument.Width, e.Argument.Height)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        Dim img As New BitmapImage
        Try
            img.BeginInit()
            ' A Nothing result or bytes that are not an image throw here, so every failure ends on
            ' the fallback image.
            img.StreamSource = New IO.MemoryStream(CType(e.Result, Byte()))
            img.EndInit()
        Catch ex As Exception
            img = New BitmapImage(New Uri("pack://application:,,,/TalroTia;component/Images/image-missing-3.png"))
        End Try
        imgThumb.Source = img
        ' Set even when the fallback is shown, so the thumbnail is not fetched again.
        isImageLoaded = True
        RaiseEvent ImageLoaded()
    End Sub

    Public Function CanLoadProject() As Boolean
        If IsDisabled Then
            ' Being disabled is the only case that blocks opening; the user is told why before
            ' False is returned.
            Xceed.Wpf.Toolkit.MessageBox.Show("This project is disabled." & vbCrLf & vbCrLf & "Please contact support for further information.", "Open Project Error", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
            Return False
        End If
        Return True
    End Function
End Class
