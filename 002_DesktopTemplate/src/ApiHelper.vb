' The kiosk's link to the wayfinding service: the shared client, its header, and the handlers that read its answers into the view.
Imports Newtonsoft.Json

Public Module ApiHelper
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever client is assigned
    ''' here; Application_Startup assigns it, and each handler runs when its asynchronous call
    ''' completes.
    ''' </summary>
    Public WithEvents Api As WayfindingApi.WebsiteApiSoapClient
    ''' <summary>
    ''' One shared header whose isKiosk is the string "True"; request contracts such as
    ''' GetPathRequest carry an AuthHeader in the SOAP header.
    ''' </summary>
    Public AuthHeader As New WayfindingApi.AuthHeader With {.isKiosk = "True"}

    Public Function ReadGroups(ByVal answer As String) As List(Of DestinationGroup)
        Return JsonConvert.DeserializeObject(Of List(Of DestinationGroup))(answer)
    End Function

    ''' <summary>
    ''' Items that are not FloorPathInfo are taken as direction text in answer order; FloorPathInfo
    ''' items add their nodes only when FloorNumber equals floor, so other floors are dropped.
    ''' </summary>
    Public Function ReadPath(ByVal answer As Object(), ByVal floor As Integer) As PathInfo
        Dim path As New PathInfo
        For Each item As Object In answer
            Dim fpi As WayfindingApi.FloorPathInfo = TryCast(item, WayfindingApi.FloorPathInfo)
            If fpi Is Nothing Then
                path.Directions.Add(CStr(item))
            ElseIf fpi.FloorNumber = floor Then
                path.pathPoints.AddRange(fpi.PathNodes)
            End If
        Next
        Return path
    End Function

    Public Sub FixBitMap(ByVal mi As MapImage)
        mi.bitImg = Imaging.FixBitMap(mi.bitImg)
        ' Redraws the stored floor so an image that has just become usable is shown.
        MainWindow.Instance.GraphPanel1.ShowFloor(MainWindow.Instance.GraphPanel1.Floor)
    End Sub

    ''' <summary>
    ''' Must run before e.Result is read, because Result rethrows the error; on True the busy
    ''' indicator is hidden, the message is shown, and the caller exits.
    ''' </summary>
    Private Function Failed(ByVal e As System.ComponentModel.AsyncCompletedEventArgs) As Boolean
        If e.Error Is Nothing Then Return False
        MainWindow.Instance.HideBusy()
        MessageBox.Show(e.Error.Message, "Wayfinding Service", MessageBoxButton.OK, MessageBoxImage.Error)
        Return True
    End Function

    Private Sub Api_GetGroupedDestinationsAndPoiCompleted(sender As Object, e As WayfindingApi.GetGroupedDestinationsAndPoiCompletedEventArgs) Handles Api.GetGroupedDestinationsAndPoiCompleted
        If Failed(e) Then Exit Sub
        ApiVars.Groups = ReadGroups(e.Result)
        ' Both lists are emptied and refilled with every group's destinations in group order;
        ' Destinations is observable, so bound views see each change.
        GlobalVars.Destinations_Full.Clear()
        GlobalVars.Destinations.Clear()
        For Each di As DestinationInfo In ApiVars.Groups.SelectMany(Function(g) g.Dests)
            GlobalVars.Destinations_Full.Add(di)
            GlobalVars.Destinations.Add(di)
        Next
        MainWindow.Instance.icDestGroups.ItemsSource = ApiVars.Groups
        MainWindow.Instance.InitDestListPaging()
        MainWindow.Instance.HideBusy()
    End Sub

    Private Sub Api_GetMapImageUrlsCompleted(sender As Object, e As WayfindingApi.GetMapImageUrlsCompletedEventArgs) Handles Api.GetMapImageUrlsCompleted
        If Failed(e) Then Exit Sub
        MainWindow.Instance.GraphPanel1.MapImages = JsonConvert.DeserializeObject(Of List(Of MapImage))(e.Result)
        For Each mi As MapImage In MainWindow.Instance.GraphPanel1.MapImages
            mi.bitImg = New BitmapImage(New Uri(mi.Url))
            ' Images still downloading are not fixed here, and ShowFloor also skips them until
            ' they are ready.
            If Not mi.bitImg.IsDownloading Then FixBitMap(mi)
        Next
    End Sub

    Private Sub Api_GetPathCompleted(sender As Object, e As WayfindingApi.GetPathCompletedEventArgs) Handles Api.GetPathCompleted
        If Failed(e) Then Exit Sub
        ' The start floor decides which path nodes are drawn, while all direction lines are kept.
        Dim floor As Integer = CInt(ApiVars.StartingDest.FloorNumber)
        ApiVars.EndingDest.Path = ReadPath(e.Result, floor)
        MainWindow.Instance.ListBox_Directions.ItemsSource = ApiVars.EndingDest.Path.Directions
        MainWindow.Instance.GraphPanel1.ShowPath(ApiVars.EndingDest.Path, floor)
        MainWindow.Instance.HideBusy()
    End Sub
End Module
