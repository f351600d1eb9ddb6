Imports SynoRia.RENTETORWebService
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Diagnostics

Public Class AboutBoxControl

#Region "Properties"

    ''' <summary>
    ''' Raised only by the OK button; closing or hiding the box is left to whoever handles it.
    ''' </summary>
    Public Event ButtonOkClicked()
    Private WithEvents bwFindUpdate As New System.ComponentModel.BackgroundWorker
    Dim NewestVersion As PlotterVersion
    ''' <summary>
    ''' Makes the DataChanged handler fill the XML nodes just once, on the first load that has a
    ''' document.
    ''' </summary>
    Dim IsFirstTime_DataChanged As Boolean = True
    Dim isUpdateAvailable As Boolean = False
    Private WithEvents ApplicationInfo As XmlDataProvider

#End Region

#Region "Navigate from text in the app info box"

    Private Sub hyperlink_RequestNavigate(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            ' Opens the link's URI with the shell's default handler; any failure is swallowed so
            ' the about box stays usable.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Ok button clicked"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        RaiseEvent ButtonOkClicked()
    End Sub

#End Region

#Region "Load and wire the about box"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Assigning to the WithEvents field is what hooks ApplicationInfo_DataChanged to this
        ' provider.
        ApplicationInfo = CType(Resources("ApplicationInfo"), XmlDataProvider)

        ' Add any initialization after the InitializeComponent() call.
        Dim appinfo = Me.ApplicationInfo

        Dim ver As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Sub


    ' When the data provider for the ApplicationInfo is ready to use
    ' Get the version number of the assembly and set it in the ApplicationInfo dataprovider
    ' This sets this information in the about box form.
    Private Sub ApplicationInfo_DataChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationInfo.DataChanged
        If IsFirstTime_DataChanged AndAlso Not (IsNothing(Me.ApplicationInfo.Document)) Then
            IsFirstTime_DataChanged = False
            Dim ver As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version

            Me.ApplicationInfo.Document.SelectSingleNode("//Copyright").InnerXml = "Copyright © " & Now.Year
            Me.ApplicationInfo.Document.SelectSingleNode("//Version").InnerXml = ver.ToString
        End If

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnUpdate.Click
        If isUpdateAvailable = False Then
            'Find Update
            If bwFindUpdate.IsBusy Then Return
            bwFindUpdate.RunWorkerAsync()
        Else
            'Update is available
            HomeWindow2.Instance.InstallUpdates(NewestVersion)
        End If


    End Sub

    ' Do this to find an update while showing the about box
    Private Sub bwFindUpdate_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwFindUpdate.DoWork
        Dim ws As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")
        Try
            Dim latest As PlotterVersion = ws.GetLatestPlotterVersion()
            e.Result = latest
        Finally
            ' A faulted channel cannot be closed cleanly, so it is aborted instead; any exception
            ' from the call still reaches the completion handler as e.Error.
            If ws.State = System.ServiceModel.CommunicationState.Faulted Then
                ws.Abort()
            Else
                ws.Close()
            End If
        End Try
    End Sub

    ' Compare the version of the updated line with the version on the server
    Private Sub bwFindUpdate_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwFindUpdate.RunWorkerCompleted

        If e.Error IsNot Nothing Then
            MessageBox.Show("Unable to check for updates: " & e.Error.Message, "SynoRia™ Update")
            Return
        End If
        NewestVersion = CType(e.Result, PlotterVersion)
        Dim v As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Dim tryVersion As Version = Nothing
        System.Version.TryParse(NewestVersion.Version, tryVersion)
        If Not IsNothing(tryVersion) AndAlso tryVersion > v Then
            ' Only Yes installs; No and Cancel both leave things unchanged.
            Select Case MessageBox.Show("An update is available, do you want to install it now?", "SynoRia™ Update", MessageBoxButton.YesNoCancel)
                Case MessageBoxResult.Yes
                    HomeWindow2.Instance.InstallUpdates(NewestVersion)
            End Select
        Else
            MessageBox.Show("SynoRia™ is up to date.", "SynoRia™ Update")
        End If


    End Sub


#End Region

End Class
