' Program-wide state of the kiosk: the command line, the destination lists and small helpers.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions

Module GlobalVars
    Public CommandLineArgs As String() = {}
    Public Destinations As New ObservableCollection(Of DestinationInfo)
    Public Destinations_Full As New List(Of DestinationInfo)

    Public Sub DoEvents()
        ' Invoking an empty action at Background priority blocks until queued work of higher
        ' priority, such as rendering and input, has run.
        Application.Current.Dispatcher.Invoke(New Action(Sub()
                                                         End Sub), Windows.Threading.DispatcherPriority.Background)
    End Sub

    Public Function IsBase64String(ByVal s As String) As Boolean
        s = s.Trim()
        ' Length must be a multiple of four, with only Base64 characters and at most three
        ' trailing '='; "QUJD" passes, "QUJ" fails on length.
        Return (s.Length Mod 4 = 0) AndAlso Regex.IsMatch(s, "^[a-zA-Z0-9\+/]*={0,3}$", RegexOptions.None)
    End Function
End Module
