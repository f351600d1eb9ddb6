Imports System
Imports System.Net
Imports System.ComponentModel
Imports System.IO
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shell

''' <summary>
''' Downloads one file from the given URL into the temp folder, shows size, speed, time left and
''' percent in the window and the taskbar, then launches the downloaded file; the Stop button
''' doubles as Restart and Retry.
''' </summary>
Public Class DownloadUpdateWindow

    Dim totalBytes As Int64 = 0
    Dim totalBytesTransferred As Int64 = 0
    ''' <summary>
    ''' Times the current attempt; its elapsed seconds feed both the speed and the time-left
    ''' estimates, and it is reset only when a download is restarted.
    ''' </summary>
    Dim sw As New System.Diagnostics.Stopwatch
    Dim _downloadURL As String = ""
    Dim _tempPath As String = ""

    Private WithEvents webClient As New WebClient
    Private WithEvents bw As New BackgroundWorker


    Private Sub DownloadUpdateWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtStatus.Text = ""
        txtTimeLeft.Text = ""

        ' The worker only sleeps 500 ms off the UI thread; its completion handler is raised back
        ' on the UI thread and starts the actual download.
        bw.RunWorkerAsync()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal DownloadURL As String)
        InitializeComponent()
        _downloadURL = DownloadURL
    End Sub

    Private Sub btnStop_Click(sender As Object, e As RoutedEventArgs) Handles btnStop.Click
        ' The button caption is the only download state: "Stop" means a transfer is running.
        ' "Restart" (after a cancel) or "Retry" (after an error) falls to the Else branch and
        ' starts over from the first byte.
        If btnStop.Content = "Stop" Then
            webClient.CancelAsync()
            btnStop.Content = "Restart"
        Else
            sw.Stop()
            ' Reset so that the speed and time estimates for the new attempt ignore time spent on
            ' earlier ones.
            sw.Reset()

            btnStop.Content = "Stop"
            txtBanner.Text = "Downloading Update..."
            pBar.Foreground = New SolidColorBrush(Color.FromRgb(01, 211, 40))

            Dim URL As New Uri(_downloadURL)
            ' GetTempPath ends with a separator, so for a URL ending in /setup.exe this gives the
            ' temp folder followed by setup.exe.
            _tempPath = String.Format("{0}{1}", System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(_downloadURL))

            sw.Start()
            webClient.DownloadFileAsync(URL, _tempPath)
        End If
    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs) Handles bw.DoWork
        System.Threading.Thread.Sleep(500)
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        Dim URL As New Uri(_downloadURL)
        _tempPath = String.Format("{0}{1}", System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(_downloadURL))

        sw.Start()
        webClient.DownloadFileAsync(URL, _tempPath)
    End Sub

    ''' <summary>
    ''' Formats seconds as D:HH:MM:SS, H:MM:SS or M:SS, with the leading field absorbing the larger
    ''' units; for 93784 s (1 day 2 h 3 min 4 s) the three modes give 1:02:03:04, 26:03:04 and
    ''' 1563:04.
    ''' </summary>
    Private Function ConvertSecsToString(ByVal totalSeconds As Double, ByVal showDays As Boolean, ByVal showHours As Boolean) As String
        Dim result As String = ""
        ' Negative values, NaN and infinity all fail this test and yield N/A, which covers the
        ' division by zero bytes received in the progress handler.
        If totalSeconds >= 0 And totalSeconds <= Double.MaxValue Then
            Dim tSpan As TimeSpan = TimeSpan.FromSeconds(totalSeconds)
            Dim t1 As String = "" 'days string
            Dim t2 As String = "" 'hours string
            Dim t3 As String = "" 'minutes string
            Dim t4 As String = "" 'seconds string

            If showDays Then
                t1 = tSpan.Days.ToString("f0")
                t2 = tSpan.Hours.ToString("00")
                t3 = tSpan.Minutes.ToString("00")
                t4 = tSpan.Seconds.ToString("00")
                result = t1 & ":" & t2 & ":" & t3 & ":" & t4
            ElseIf showHours Then
                t2 = ((tSpan.Days * 24) + tSpan.Hours).ToString("f0")
                t3 = tSpan.Minutes.ToString("00")
                t4 = tSpan.Seconds.ToString("00")
                result = t2 & ":" & t3 & ":" & t4
            Else 'show minutes
                Dim totalHours As Integer = (tSpan.Days * 24) + tSpan.Hours
                Dim totalMinutes As Integer = (totalHours * 60) + tSpan.Minutes
                t3 = (totalMinutes).ToString("00")
                t4 = tSpan.Seconds.ToString("00")
                result = t3 & ":" & t4
            End If

        Else
            result = "N/A"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Scales by powers of 1024, and VB's / divides in floating point: 1572864 bytes gives 1.5 MB,
    ''' 2048 gives 2 kB, and anything under 1024, including negatives, is shown as bytes.
    ''' </summary>
    Private Function ShowTotalFileSize(ByVal bytes As Long) As String
        Dim result As String = ""
        If bytes < 1024 Then
            result = bytes.ToString("n1") & " bytes"
        ElseIf bytes < 1048576 Then
            result = (bytes / 1024).ToString("n0") & " kB"
        ElseIf bytes >= 1048576 And bytes < 1073741824 Then
            result = (bytes / (1024 * 1024)).ToString("n1") & " MB"
        ElseIf bytes >= 1073741824 Then
            result = (bytes / (1024 * 1024 * 1024)).ToString("n2") & " GB"
        End If
        Return result
    End Function

    Private Sub webClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs) Handles webClient.DownloadProgressChanged
        totalBytes = e.TotalBytesToReceive
        totalBytesTransferred = e.BytesReceived

        Dim remainingBytes As Int64 = (totalBytes - totalBytesTransferred)
        ' Assumes the average rate so far continues (remaining × elapsed ÷ received); for example,
        ' 30 MB of 100 MB after 10 s gives 70×10/30 ≈ 23.3 s, shown as 0:00:23.
        Dim SecondsLeft As Double = ((remainingBytes * sw.Elapsed.TotalSeconds) / totalBytesTransferred)

        Dim TimeLeftStr As String = ConvertSecsToString(SecondsLeft, False, True)
        Dim transferStatusStr As String = ""

        Dim totalBytesTransferredStr As String = ShowTotalFileSize(totalBytesTransferred)
        Dim totalBytesStr As String = ShowTotalFileSize(totalBytes)
        transferStatusStr = totalBytesTransferredStr & " of " & totalBytesStr

        Dim TransferSpeedStr As String = ""
        Dim TransferSpeed As Double = 0
        TransferSpeed = totalBytesTransferred / sw.Elapsed.TotalSeconds
        TransferSpeedStr = ShowTotalFileSize(CLng(TransferSpeed)) & "/sec."
        txtStatus.Text = transferStatusStr & " @ " & TransferSpeedStr

        Dim timeLeftStatus As String = "Approximate Time Remaining: " & TimeLeftStr
        txtTimeLeft.Text = timeLeftStatus

        ' A percentage of zero or less, as when nothing has arrived or the total is reported as
        ' unknown, switches both bars to indeterminate; the taskbar takes a 0–1 fraction, hence
        ' the division by 100.
        Dim percentComplete As Double = CDbl(totalBytesTransferred) / CDbl(totalBytes) * 100
        Dim p As ProgressBar = Me.pBar
        With p
            If percentComplete > 0 Then
                .IsIndeterminate = False
                .Value = percentComplete
            Else
                .IsIndeterminate = True
            End If
        End With

        Dim t As TaskbarItemInfo = Me.MyTaskbarItemInfo
        If percentComplete > 0 Then
            t.ProgressState = TaskbarItemProgressState.Normal
            t.ProgressValue = percentComplete / 100
        Else
            t.ProgressState = TaskbarItemProgressState.Indeterminate
        End If
    End Sub

    Private Sub webClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs) Handles webClient.DownloadFileCompleted
        sw.Stop()
        totalBytesTransferred = 0

        ' Success needs neither cancellation nor an error; the downloaded file is then started
        ' through the shell with the fixed argument string, and this window stays open.
        If Not e.Cancelled AndAlso IsNothing(e.Error) Then
            txtBanner.Text = "Download Complete. Installing Update..."

            Dim pi As New ProcessStartInfo(_tempPath, "/SP- /silent /noicons /CLOSEAPPLICATIONS /NORESTARTAPPLICATIONS")
            pi.UseShellExecute = True
            Process.Start(pi)
        ElseIf e.Cancelled Then
            txtBanner.Text = "Download Canceled."
            pBar.IsIndeterminate = False
            pBar.Foreground = New SolidColorBrush(Colors.Yellow)
            ' The button already reads Restart from the cancel click, so the next click starts a
            ' fresh download.
            MyTaskbarItemInfo.ProgressState = TaskbarItemProgressState.Paused
        Else

            txtBanner.Text = "Download Error."
            btnStop.Content = "Retry"
            pBar.IsIndeterminate = False
            pBar.Foreground = New SolidColorBrush(Color.FromRgb(211, 01, 40))
            MyTaskbarItemInfo.ProgressValue = 0.75
            MyTaskbarItemInfo.ProgressState = TaskbarItemProgressState.Error
        End If
    End Sub

End Class
