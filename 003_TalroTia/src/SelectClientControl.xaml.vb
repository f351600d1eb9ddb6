' The admin's client picker: lists the service's users and makes the chosen one the current client.
Imports Newtonsoft.Json

Public Class SelectClientControl
    Public Event ClientSelected()
    Public Event ClientListLoaded()

    Public Sub New()
        InitializeComponent()
        Dim soapClient As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        ' Element 1 of the reply holds the URL-encoded JSON user list; the call blocks the UI
        ' thread while the control is being built.
        Dim result As String = soapClient.GetAllUsers()(1)
        soapClient.Close()
        Dim clients = JsonConvert.DeserializeObject(Of List(Of ClientData))(System.Web.HttpUtility.UrlDecode(result))
        listBoxClients.ItemsSource = clients
        ' The list is already filled here, so ClientListLoaded, raised on Loaded, always comes
        ' after it.
        txtClientCount.Text = clients.Count & " clients"
    End Sub

    Private Sub SelectClientControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        RaiseEvent ClientListLoaded()
    End Sub

    Private Sub listBoxClients_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listBoxClients.SelectionChanged
        Dim client As ClientData = listBoxClients.SelectedItem
        If IsNothing(client) Then Exit Sub
        ' Choosing a different client clears the current PID, so a project of the previous client
        ' is not kept; choosing the same client keeps it.
        If UserID <> client.UserID Then PID = 0
        UserID = client.UserID
        cboClient.IsOpen = False
        RaiseEvent ClientSelected()
    End Sub

    Private Class ClientData
        Public Property UserID As String
        Public Property Name As String

        Public Overrides Function ToString() As String
            ' Used as the list text when no item template is given.
            Return "UserID: " & UserID & " <<>> Name: " & Name
        End Function
    End Class
End Class
