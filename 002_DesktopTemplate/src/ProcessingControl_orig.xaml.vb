' A WPF control that plays a looping twelve-frame animation with an optional caption and a
' settable background colour. Frames are loaded once into imgList. Setting _IsSpinning starts a
' System.Timers timer. Its Elapsed handler advances imgNum off the UI thread and passes the
' drawing to the UI thread through the Dispatcher. Each tick stops the timer, and loadImage
' restarts it only after drawing, so ticks never overlap.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Timers

Public Class ProcessingControl
    Private WithEvents timer1 As Timer
    Private imgList As New List(Of BitmapImage)
    Private imgNum As Integer = 0
    Private _Spinning As Boolean = False
    Private _enabled As Boolean = True

    Private Sub ProcessingControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        LoadImages()
    End Sub

    Public Property _Text() As String
        Get
            Return txtBlock.Text
        End Get
        Set(ByVal value As String)
            ' The literal token "crlf" in the incoming text becomes a real line break, so callers
            ' can pass multi-line captions as one string.
            value = value.Replace("crlf", Environment.NewLine)
            txtBlock.Text = value
            If String.IsNullOrEmpty(value) Then
                txtBlock.Visibility = Visibility.Collapsed
            Else
                txtBlock.Visibility = Visibility.Visible
            End If
        End Set
    End Property

    Public Property _IsSpinning() As Boolean
        Get
            Return _Spinning
        End Get
        Set(ByVal value As Boolean)
            _Spinning = value
            ' Each tick increments before drawing, so a fresh start first shows frame 1, then 2,
            ' and so on.
            imgNum = 0

            If _enabled Then
                If value Then
                    LoadImages()
                    timer1.Start()
                Else
                    timer1.Stop()
                    ' Stopping leaves the last frame (index 11) showing.
                    If imgList.Count > 0 Then
                        Image1.Source = imgList(imgList.Count - 1)
                    End If
                End If
            End If
        End Set
    End Property

    Public Property _BackGroundColor As System.Windows.Media.Color
        Get
            Return BackColor.Color
        End Get
        Set(value As System.Windows.Media.Color)
            BackColor.Color = value
        End Set
    End Property

    Private Sub LoadImages()
        ' Both Loaded and _IsSpinning call this, so the count check keeps the twelve frames from
        ' being added twice.
        If imgList.Count = 0 Then
            For n As Integer = 0 To 11
                Dim p As String = "pack://application:,,,/DesktopTemplate;component/AnimationImages/Heal" & n & ".png"
                Me.AddImage(p)
                Image1.Source = imgList(0)
            Next
        End If
    End Sub

    Private Sub AddImage(ByVal imgPath As String)
        Dim bmp As New BitmapImage
        bmp.BeginInit()
        bmp.UriSource = New Uri(imgPath)
        bmp.EndInit()
        imgList.Add(bmp)
    End Sub

    Private Sub timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer1.Elapsed
        timer1.Stop()
        imgNum += 1

        ' The index wraps around, so 11 becomes 12, which is greater than 11, and resets to 0.
        If imgNum > imgList.Count - 1 Then
            imgNum = 0
        End If

        Dim d As New SubsDelegate(AddressOf loadImage)
        ' Invoke is synchronous, so the timer thread waits until the frame is drawn.
        Me.Dispatcher.Invoke(d)
    End Sub

    Private Sub loadImage()
        ' Draws and restarts only while spinning, so clearing _IsSpinning ends the cycle and a late
        ' tick leaves the final frame in place.
        If _Spinning Then
            Image1.Source = imgList(imgNum)
            timer1.Start()
        End If
    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        timer1 = New System.Timers.Timer()
        ' 66 ms per tick is about 15 frames per second, so a full cycle takes about 0.8 s.
        timer1.Interval = 66
    End Sub

    Private Delegate Sub SubsDelegate()
End Class
