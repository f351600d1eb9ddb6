' The kiosk's start: keeps the command line, creates the service client, then StartupUri opens MainWindow.
Class Application
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        GlobalVars.CommandLineArgs = e.Args
        ApiHelper.Api = New WayfindingApi.WebsiteApiSoapClient()
    End Sub
End Class
