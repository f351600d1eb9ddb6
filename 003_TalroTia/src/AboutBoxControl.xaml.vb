' Shows an about box that writes the current year and the assembly version into its XML-bound
' application info once, and lets the user check for and install updates. The update button starts
' a background worker that asks a SOAP service for the latest version. Its completion handler runs
' back on the UI thread, compares that version with the running assembly's, and offers
' installation through the home window. The OK button only raises an event, leaving closing to the
' host.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Newtonsoft.Json
Imports System.ComponentModel

Partial Public Class AboutBoxControl
	Inherits UserControl

	Public Event ButtonOkClicked()
	Private WithEvents bwFindUpdate As New System.ComponentModel.BackgroundWorker
	Private NewestVersion As RENTETORWebService.PlotterVersion
	''' <summary>
	''' Any failure to launch the link is swallowed, so a bad URI never breaks the dialog.
	''' </summary>
	Private Sub hyperlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
		Try
			Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
		Catch ex As Exception
			'do nothing
		End Try
	End Sub

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
		RaiseEvent ButtonOkClicked()
	End Sub

	Sub New()

		InitializeComponent()

		Dim xmlSource = ApplicationInfo
		Dim appVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

	End Sub

	''' <summary>
	''' Makes the XML patch happen once, on the first change that has a loaded document.
	''' </summary>
	Private IsFirstTime_DataChanged As Boolean = True

	Private Sub ApplicationInfo_DataChanged(sender As Object, e As EventArgs) Handles ApplicationInfo.DataChanged
		If (IsFirstTime_DataChanged AndAlso Not IsNothing(ApplicationInfo.Document)) Then
			IsFirstTime_DataChanged = False
			Dim appVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
			ApplicationInfo.Document.SelectSingleNode("//Copyright").InnerXml = "Copyright © " & Now.Year
			ApplicationInfo.Document.SelectSingleNode("//Version").InnerXml = appVersion.ToString()
		End If
	End Sub

	Private isUpdateAvailable As Boolean = False
	Private Sub btnUpdate_Click(sender As Object, e As RoutedEventArgs) Handles btnUpdate.Click
		If Not isUpdateAvailable Then
			' RunWorkerAsync throws if the worker is already running, so repeated clicks during a
			' check are ignored.
			If Not bwFindUpdate.IsBusy Then
				bwFindUpdate.RunWorkerAsync()
			End If
		Else
			HomeWindow2.Instance.InstallUpdates(NewestVersion)
		End If
	End Sub

	Private Sub bwFindUpdate_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwFindUpdate.DoWork
		Dim s = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
		Try
			Dim version = s.GetLatestPlotterVersion()
			e.Result = version
			s.Close()
		Catch
			s.Abort()
			Throw
		End Try
	End Sub

	Private Sub bwFindUpdate_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwFindUpdate.RunWorkerCompleted
		If e.Error IsNot Nothing Then
			MessageBox.Show("Could not check for updates: " & e.Error.Message, "MapMaker Pro Update")
			Return
		End If
		NewestVersion = e.Result
		Dim appVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
		Dim nv As System.Version = Nothing
		System.Version.TryParse(NewestVersion.Version, nv)
		If Not IsNothing(nv) AndAlso nv > appVersion Then
			Dim response = MessageBox.Show("An update is available, do you want to install it now?", "MapMaker Pro Update", MessageBoxButton.YesNoCancel)
			If response = MessageBoxResult.Yes Then
				HomeWindow2.Instance.InstallUpdates(NewestVersion)
			End If

		Else
			MessageBox.Show("MapMaker Pro™ is up to date.", "MapMaker Pro Update")
		End If
	End Sub

End Class
