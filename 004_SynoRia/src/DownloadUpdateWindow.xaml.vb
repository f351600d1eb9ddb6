Imports System.Net
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Public Class DownloadUpdateWindow

    Private totalBytes As Int64 = 0
    Private totalBytesTransferred As Int64 = 0
    Private sw As New Stopwatch
    Private _downloadURL As String = ""
    Private _tempPath As String = ""


    Private WithEvents webClient As New WebClient

    Private WithEvents bw As New BackgroundWorker

    Private Sub DownloadUpdateWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'show empty status label and time to complete
        txtStatus.Text = ""
        txtTimeLeft.Text = ""

        'start backgroundworker
        bw.RunWorkerAsync()

    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(DownloadURL As String)
        InitializeComponent()
        _downloadURL = DownloadURL
    End Sub
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles btnStop.Click
        'check first if download is happening or have to restart/retry download
        ' function will also handle switching between Stop/Retry and Restart button
        If btnStop.Content = "Stop" Then
            'cancel current download
            webClient.CancelAsync()

            'change btnStop to Restart btn
            btnStop.Content = "Restart"
            Return
        Else
            'reset timer
            sw.Stop()
            sw.Reset()

            'reset btnStop to its original "Stop" btn
            btnStop.Content = "Stop"

            txtBanner.Text = "Downloading Update..."
            pBar.Foreground = New SolidColorBrush(Color.FromRgb(1, 211, 40))

            '' start downloading again
            Dim URL As New Uri(_downloadURL)

            ' Set temp path with any extension used in the update package
            _tempPath = $"{System.IO.Path.GetTempPath()}{System.IO.Path.GetFileName(_downloadURL)}"

            'start timer again
            sw.Start()

            'resume downloading
            webClient.DownloadFileAsync(URL, _tempPath)

        End If

    End Sub

    Private Sub bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        'used to show banner message with effects once the window loaded
        'effect timer can be modified below (unit is millisecond)

        System.Threading.Thread.Sleep(500)
    End Sub

    Private Sub bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        'start downloading


        Dim URL As New Uri(_downloadURL)
        ' Set temp path with any extension used in the update package
        _tempPath = $"{System.IO.Path.GetTempPath()}{System.IO.Path.GetFileName(_downloadURL)}"

        sw.Start()
        webClient.DownloadFileAsync(URL, _tempPath)

    End Sub

    Private Function ConvertSecsToString(ByVal totalSeconds As Double, ByVal showDays As Boolean, ByVal showHours As Boolean) As String

        'convert time remaining in total seconds to time format
        ' show time format for days, hours or minutes

        'default value when return nothing
        Dim formatString As String = ""

        'check if totalSeconds value is within range
        If (totalSeconds >= 0 And totalSeconds <= Double.MaxValue) Then
            'convert secs to TimeSpan object
            Dim ts As TimeSpan = TimeSpan.FromSeconds(totalSeconds)

            'check if its days/hours/minutes/ and seconds
            'convert time to dd:hh:mm:ss, hh:mm:ss or mm:ss


            Dim days As String = ""
            Dim hrs As String = ""
            Dim mins As String = ""
            Dim secs As String = ""

            'convert time to dd:hh:mm:ss
            If (showDays) Then
                days = ts.Days.ToString("f0")
                hrs = ts.Hours.ToString("00")
                mins = ts.Minutes.ToString("00")
                secs = ts.Seconds.ToString("00")

                formatString = days & ":" & hrs & ":" & mins & ":" & secs

                'convert time to hh:mm:ss
            ElseIf (showHours) Then
                'total hours will be days*24 + hours
                hrs = ((ts.Days * 24) + ts.Hours).ToString("f0")
                mins = ts.Minutes.ToString("00")
                secs = ts.Seconds.ToString("00")

                formatString = hrs & ":" & mins & ":" & secs

                'convert time to mm:ss
            Else
                'total minutes will be hours*60 + mins
                Dim hrsAsMins As Integer = ((ts.Days * 24) + ts.Hours) * 60
                mins = (ts.Minutes + hrsAsMins).ToString("00")

                secs = ts.Seconds.ToString("00")

                formatString = mins & ":" & secs
            End If

        Else
            'seconds is invalid
            formatString = "N/A"

        End If

        'time span string
        Return formatString

    End Function

    Private Function ShowTotalFileSize(ByVal bytes As Int64) As String
        'display total filesize in bytes, kB, MB or GB

        Dim fileSizeStr As String = ""

        If bytes < 1024 Then
            fileSizeStr = bytes.ToString("n1") & " bytes"
        ElseIf bytes < (1024 * 1024) Then
            fileSizeStr = (bytes / 1024).ToString("n0") & " kB"
        ElseIf bytes >= (1024 * 1024) And bytes < (1024 * 1024 * 1024) Then
            fileSizeStr = (bytes / (1024 * 1024)).ToString("n1") & " MB"
        ElseIf bytes >= (1024 * 1024 * 1024) Then
            fileSizeStr = (bytes / (1024 * 1024 * 1024)).ToString("n2") & " GB"
        End If

        Return fileSizeStr

    End Function
    Private Sub webClient_DownloadProgressChanged(ByVal sender As System.Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles webClient.DownloadProgressChanged

        'Prepare values needed for the status message
        Dim remainingBytes As Double
        Dim estRemaining As Double
        Dim strEstRemaining As String
        Dim strCurrentSpeed As String
        Dim strStatus As String
        Dim strRemaining As String
        Dim progressPercent As Double

        totalBytes = e.TotalBytesToReceive
        totalBytesTransferred = e.BytesReceived

        'calculate estimated time remaining
        remainingBytes = totalBytes - totalBytesTransferred
        estRemaining = remainingBytes * sw.Elapsed.TotalSeconds / totalBytesTransferred
        strEstRemaining = ConvertSecsToString(estRemaining, False, True)

        'Build status message
        strStatus = ShowTotalFileSize(totalBytesTransferred) & " of " & ShowTotalFileSize(totalBytes)

        Dim bytesPerSecond As Double = totalBytesTransferred / sw.Elapsed.TotalSeconds
        strCurrentSpeed = ShowTotalFileSize(bytesPerSecond) & "/sec."
        txtStatus.Text = strStatus & " @ " & strCurrentSpeed

        'Build time remaining message
        strRemaining = "Approximate Time Remaining: " & strEstRemaining
        txtTimeLeft.Text = strRemaining

        'report progress on progress bar and taskbar
        progressPercent = (totalBytesTransferred / totalBytes) * 100

        With pBar
            If (progressPercent > 0) Then
                .IsIndeterminate = False
                .Value = progressPercent
            Else
                .IsIndeterminate = True
            End If

        End With

        With MyTaskbarItemInfo
            If (progressPercent > 0) Then
                .ProgressState = Shell.TaskbarItemProgressState.Normal
                .ProgressValue = progressPercent / 100
            Else
                .ProgressState = Shell.TaskbarItemProgressState.Indeterminate
            End If
        End With

    End Sub

    Private Sub webClient_DownloadFileCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles webClient.DownloadFileCompleted

        'stop the stopwatch
        sw.Stop()

        'reset totalbytes value
        totalBytesTransferred = 0

        'check if download is cancelled or completed
        If (e.Cancelled = False AndAlso IsNothing(e.Error)) Then
            'set banner text
            txtBanner.Text = "Download Complete. Installing Update..."

            ' Run the downloaded package
            Process.Start(New ProcessStartInfo(_tempPath, "/SP- /silent /noicons /CLOSEAPPLICATIONS /NORESTARTAPPLICATIONS") With {.UseShellExecute = True})

            'not usually executed since application have been closed already
            'after running package installer
            Return

        ElseIf (e.Cancelled = True) Then
            'show or change banner message and btnStop/Retry button toggle
            txtBanner.Text = "Download Canceled."

            'set progress bar to flat and yellow to notify user that the download is cancelled
            pBar.IsIndeterminate = False
            pBar.Foreground = New SolidColorBrush(Colors.Yellow)
            MyTaskbarItemInfo.ProgressState = Shell.TaskbarItemProgressState.Paused

            Return
        Else
            'there was an error
            txtBanner.Text = "Download Error."
            btnStop.Content = "Retry"
            pBar.IsIndeterminate = False
            pBar.Foreground = New SolidColorBrush(Color.FromRgb(211, 1, 40))
            MyTaskbarItemInfo.ProgressValue = 0.75
            MyTaskbarItemInfo.ProgressState = Shell.TaskbarItemProgressState.Error
            Return
        End If

    End Sub

End Class
