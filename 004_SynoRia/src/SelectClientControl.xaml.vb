' Fetches the whole client list from the web service, URL-decodes it and deserializes it from
' JSON. It then lets the user move through clients with First, Back, Next and Last buttons or pick
' one from a popup list. All movement goes through the Index property, which wraps around and
' keeps the position box, the detail view and the list selection in step. Clicking the detail grid
' stores the chosen client's UserID and raises ClientSelected.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Newtonsoft.Json

Public Class SelectClientControl


#Region "Properties and declarations"

    Public Event ClientSelected()
    Public Event ClientListLoaded()

    Private ClientList As ObservableCollection(Of ClientData)

    Private _Index As Integer = 0
    ''' <summary>
    ''' Out-of-range values wrap around. With 5 clients, -1 becomes 4 and 5 becomes 0, so Back on
    ''' the first client and Next on the last loop round. An empty list forces 0 and clears the
    ''' detail view.
    ''' </summary>
    Private Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value

            If ClientList.Count = 0 Then
                _Index = 0
                LV1.DataContext = Nothing
                Exit Property
            End If

            If _Index >= ClientList.Count Then
                _Index = 0
            ElseIf _Index < 0 Then
                _Index = ClientList.Count - 1
            End If

            ' Shows a one-based position, so index 0 displays as 1.
            txtIndex.Text = _Index + 1
            LV1.DataContext = ClientList(_Index)
            ' This raises SelectionChanged, but that handler only acts while the popup is open, so
            ' paging does not feed back into Index.
            listBoxClients.SelectedIndex = Index
        End Set
    End Property

#End Region


#Region "Methods"

    Public Sub New()
        'called before other events
        InitializeComponent()
        ' Runs after InitializeComponent because loading sets Index, which writes to named
        ' controls.
        ReloadClientList()
    End Sub

#End Region


#Region "Events and Delegates"

    Private Sub SelectClientControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        RaiseEvent ClientListLoaded()
    End Sub

#End Region


#Region "Class"

    Public Sub ReloadClientList()

        Dim soapClient As New RENTETORWebService.ManagerApiSoapClient("ManagerApiSoap")

        'readn in client list
        Dim result As String = soapClient.GetAllUsers()(1)
        soapClient.Close()

        'decode from URI encoding first....
        'apparently the webservice can't handle JSON....
        result = System.Web.HttpUtility.UrlDecode(result)

        'load var with data
        ClientList = JsonConvert.DeserializeObject(Of ObservableCollection(Of ClientData))(result)

        txtClientCount.Text = ClientList.Count
        ' The list box is filled before Index is set, so SelectedIndex points at an existing item.
        ResetDropDown()
        Index = 0

    End Sub

    Private Sub ResetDropDown()

        'remove all items from listbox
        listBoxClients.Items.Clear()

        'Load dropdown box with clients
        For i As Integer = 0 To (ClientList.Count - 1)
            Dim ClientString As String = "UserID: " & ClientList(i).UserID & " <<>> Name: " & ClientList(i).Name
            listBoxClients.Items.Add(ClientString)
        Next

    End Sub

    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs) Handles btnBack.Click
        Index -= 1
    End Sub

    Private Sub btnFirst_Click(sender As Object, e As RoutedEventArgs) Handles btnFirst.Click
        Index = 0
    End Sub

    Private Sub btnLast_Click(sender As Object, e As RoutedEventArgs) Handles btnLast.Click
        Index = ClientList.Count - 1
    End Sub

    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs) Handles btnNext.Click
        Index += 1
    End Sub

    Private Sub listBoxClients_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listBoxClients.SelectionChanged

        If cboClient.IsOpen Then 'trying to keep this popup from setting selected item on popup open

            ' IndexOf maps the picked string back to its position, which matches ClientList
            ' because ResetDropDown adds entries in the same order. Identical strings resolve to
            ' the first match.
            Index = listBoxClients.Items.IndexOf(e.AddedItems(0))
            cboClient.IsOpen = False

        End If

    End Sub

    Private Sub cboClient_Opened(sender As Object, e As RoutedEventArgs) Handles cboClient.Opened
        If ClientList.Count = 0 Then Exit Sub
        ' Scrolls the current client into view when the popup opens.
        listBoxClients.ScrollIntoView(listBoxClients.Items.GetItemAt(Index))
    End Sub

    Private Sub Grid1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Grid1.MouseUp
        If ClientList.Count = 0 Then Exit Sub

        'reset project if we're opening a new one
        If UserID <> ClientList(Index).UserID Then PID = 0

        ' UserID is stored before the event is raised, so its handlers see the new client.
        UserID = ClientList(Index).UserID

        'to setup other aspects in the main window
        RaiseEvent ClientSelected()

    End Sub

    ''' <summary>
    ''' Every property is a string, and JsonConvert fills each one by matching JSON keys to property
    ''' names.
    ''' </summary>
    Private Class ClientData

        Public Property UserID As String
        Public Property Name As String
        Public Property Street As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
        Public Property Email As String
        Public Property Enabled As String

    End Class

#End Region

End Class
