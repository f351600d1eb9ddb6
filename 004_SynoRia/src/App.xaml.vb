' The application: App.xaml opens HomeWindow2 and holds the shared resources; XAML binds to the display settings through Application.Current.
Class App

    Protected Overrides Sub OnStartup(ByVal e As StartupEventArgs)
        GlobalFunctions.CommandLineArgs = e.Args
        MyBase.OnStartup(e)
    End Sub

    Public ReadOnly Property BindableDisplaySettings() As DisplaySettings
        Get
            Return GlobalFunctions.GlobalDisplaySettings
        End Get
    End Property

    Public ReadOnly Property BindableBrowsers() As ObjectModel.ObservableCollection(Of Browser)
        Get
            Return GlobalFunctions.browsers
        End Get
    End Property

End Class
