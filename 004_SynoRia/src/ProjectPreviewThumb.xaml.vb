' A WPF control that shows one project's preview thumbnail and holds that project's status for its
' caller. When the control loads, it asks the web service for an image sized to the image element
' and fetches it on a background thread. It then shows either that image or a packaged
' missing-image placeholder. The creator passes the service client to the constructor and must set
' UserID and PID before the control loads, because the Loaded handler starts the fetch with them.
' Finishing the fetch sets isImageLoaded and raises ImageLoaded.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Imaging

Public Class ProjectPreviewThumb
#Region "Declarations"
    Public UserID As Integer = 0 'Set this when creating this control
    Public PID As Integer = 0 'Set this when creating this control
    Public UniqueId As String = ""
    Private WithEvents bw As BackgroundWorker
    Public isImageLoaded As Boolean = False
    Public Event ImageLoaded()
    Public LockedBy As String = ""
    Public LockedDate As String = ""
    Dim _RENTETORWebService As RENTETORWebService.ManagerApiSoapClient
    Public IsDisabled As Boolean = False
    Public IsDemo As Boolean = False
    Public IsExpired As Boolean = False
    Public DemoDaysRemaining As Integer = 0
    Public ProjectName As String = ""
    Public MaxMaps As Integer = 0
    Public MaxDests As Integer = -1
    Dim _ExpireDate As Date
    Dim _IsLocked As Boolean = False
    Dim _imgStream As System.IO.MemoryStream
#End Region
#Region "Constructor"
    Public Sub New(ByVal hws As RENTETORWebService.ManagerApiSoapClient)
        InitializeComponent()
        _RENTETORWebService = hws
    End Sub
#End Region
#Region "Properties"
    Public Property ExpireDate As Date
        Get
            Return _ExpireDate
        End Get
        Set(ByVal value As Date)
            _ExpireDate = value
            ' Comparing with Nothing tests against the default Date, so assigning it leaves
            ' IsExpired and DemoDaysRemaining unchanged.
            If _ExpireDate <> Nothing Then
                ' The count includes today: expiry tomorrow gives daycount 1 and 2 days remaining,
                ' expiry today gives 1, and expiry yesterday marks the project expired with 0.
                Dim daycount As Integer = DateDiff(DateInterval.Day, Now.Date, ExpireDate)
                If daycount < 0 Then
                    IsExpired = True
                    DemoDaysRemaining = 0
                ElseIf daycount = 0 Then
                    IsExpired = False
                    DemoDaysRemaining = 1
                Else
                    IsExpired = False
                    DemoDaysRemaining = daycount + 1
                End If
            End If
        End Set
    End Property
    Public Property IsLocked As Boolean
        Get
            Return _IsLocked
        End Get
        Set(ByVal value As Boolean)
            _IsLocked = value
            If _IsLocked Then
                ImgLockVisibility = Windows.Visibility.Visible
            Else
                ImgLockVisibility = Windows.Visibility.Hidden
            End If
        End Set
    End Property
    ''' <summary>
    ''' The registered default of Hidden matches IsLocked starting False, so the lock image stays
    ''' hidden until IsLocked is set True.
    ''' </summary>
    Public Shared ImgLockVisibilityProperty As DependencyProperty = DependencyProperty.Register("ImgLockVisibility", GetType(Windows.Visibility), GetType(ProjectPreviewThumb), New PropertyMetadata(Visibility.Hidden))

    Public Property ImgLockVisibility() As Visibility
        Get
            Return GetValue(ImgLockVisibilityProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(ImgLockVisibilityProperty, value)
        End Set
    End Property
    Private Property imgStream As System.IO.MemoryStream
        Get
            Return _imgStream
        End Get
        Set(ByVal value As System.IO.MemoryStream)
            _imgStream = value
        End Set
    End Property
#End Region
#Region "Methods"
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        Dim callcount As Integer = 0
        Dim imgS As System.IO.MemoryStream = Nothing
        ' The service is called at most twice: success exits at once, a first exception retries,
        ' and a second gives up with imgS still Nothing.
        Do
            Try
                callcount += 1
                ' e.Argument carries the image element's width and height, passed as a Double
                ' array from the Loaded handler.
                Dim imgByte As Byte() = _RENTETORWebService.GetProjectThumbnail(UserID, PID, e.Argument(0), e.Argument(1))
                ' A null or empty byte array also leaves imgS Nothing, which the completion
                ' handler treats as "no image".
                If Not IsNothing(imgByte) Then
                    If imgByte.Length > 0 Then
                        imgS = New System.IO.MemoryStream(imgByte)
                    End If
                End If
                Exit Do
            Catch ex As Exception
                If callcount >= 2 Then
                    Exit Do
                End If
            End Try
        Loop
        e.Result = imgS
    End Sub
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        Dim img As New BitmapImage()
        _imgStream = e.Result
        Try
            ' A missing stream and any decode exception both fall back to the same packaged
            ' placeholder, so the thumbnail is never left without a source.
            If IsNothing(_imgStream) OrElse _imgStream.Length = 0 Then
                img = New BitmapImage()
                img.BeginInit()
                img.UriSource = New Uri("pack://application:,,,/SynoRia;component/Images/image-missing-3.png")
                img.EndInit()
            Else
                img.BeginInit()
                img.StreamSource = _imgStream
                img.EndInit()
            End If
        Catch ex As Exception
            img = New BitmapImage()
            img.BeginInit()
            img.UriSource = New Uri("pack://application:,,,/SynoRia;component/Images/image-missing-3.png")
            img.EndInit()
        End Try
        imgThumb.Source = img
        ' These run even when the placeholder is shown, so listeners learn that loading finished,
        ' not that a real thumbnail arrived.
        isImageLoaded = True
        RaiseEvent ImageLoaded()
    End Sub
    Private Sub ProjectPreviewThumb_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A new worker is created on each Loaded event, so a control that loads again fetches
        ' again, using the element's size at that moment.
        bw = New BackgroundWorker()
        bw.RunWorkerAsync(New Double() {imgThumb.ActualWidth, imgThumb.ActualHeight})
    End Sub
    Public Function CanLoadProject() As Boolean
        ' Only IsDisabled blocks opening here; lock and expiry state are not checked by this
        ' method.
        If IsDisabled Then
            Xceed.Wpf.Toolkit.MessageBox.Show("This project is disabled." & vbCrLf & vbCrLf & "Please contact support for further information.", "Open Project Error", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
            Return False
        Else
            Return True
        End If
    End Function
#End Region
End Class
