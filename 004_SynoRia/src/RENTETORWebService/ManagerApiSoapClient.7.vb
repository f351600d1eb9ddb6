' Exposes the service's manager operations to client code in three forms, all of which end at the
' same channel call: a blocking call, a Begin/End pair over the IAsyncResult pattern, and an
' event-based XxxAsync call. The event-based form packs its arguments into an Object array and
' hands ClientBase.InvokeAsync three per-operation delegates held in instance fields. The base
' class then calls OnBeginXxx to unpack the array and start the request, OnEndXxx to wrap the
' reply, and OnXxxCompleted to raise the XxxCompleted event. The array order written in each
' XxxAsync must match the indexes read back in its OnBeginXxx, because that array is the only link
' between them.
Imports System.ComponentModel
Imports System.Xml.Serialization


Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        ''' <summary>
        ''' Event-based start of the image list names request. userState is returned unchanged on
        ''' the completion args, so a handler can tell overlapping calls apart. The three delegates
        ''' are bound on the first call and reused from their fields afterwards, so a repeat call
        ''' only allocates the one-element argument array.
        ''' </summary>
        Public Overloads Sub GetAllPoiImageListNamesAsync(ByVal UID As Integer, ByVal userState As Object)
            ' Each null check makes delegate creation lazy for this client instance. If two
            ' threads race here, each assigns an equivalent delegate, and the last write wins with
            ' the same effect.
            If (Me.onBeginGetAllPoiImageListNamesDelegate Is Nothing) Then
                Me.onBeginGetAllPoiImageListNamesDelegate = AddressOf Me.OnBeginGetAllPoiImageListNames
            End If
            If (Me.onEndGetAllPoiImageListNamesDelegate Is Nothing) Then
                Me.onEndGetAllPoiImageListNamesDelegate = AddressOf Me.OnEndGetAllPoiImageListNames
            End If
            If (Me.onGetAllPoiImageListNamesCompletedDelegate Is Nothing) Then
                Me.onGetAllPoiImageListNamesCompletedDelegate = AddressOf Me.OnGetAllPoiImageListNamesCompleted
            End If
            ' InvokeAsync returns at once, and UID travels boxed at index 0 of the array. The
            ' completion callback is posted through the synchronization context captured when this
            ' call starts, so a call made from a UI thread raises its completed event back on that
            ' thread.
            MyBase.InvokeAsync(Me.onBeginGetAllPoiImageListNamesDelegate, New Object() {UID}, Me.onEndGetAllPoiImageListNamesDelegate, Me.onGetAllPoiImageListNamesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking call that goes straight through the base Channel property, which creates and
        ''' opens the channel on first use. Faults and communication failures reach the caller as
        ''' exceptions, not as a Nothing result.
        ''' </summary>
        Public Function GetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String) As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetUserPoiListByName
            Return MyBase.Channel.GetUserPoiListByName(UID, PoiListName)
        End Function
        
        ''' <summary>
        ''' Begin half of the IAsyncResult pattern. The attribute only hides the method from
        ''' IntelliSense by default, and the method stays callable. callback and asyncState pass to
        ''' the channel untouched, and the channel invokes callback when the reply is in.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetUserPoiListByName
            Return MyBase.Channel.BeginGetUserPoiListByName(UID, PoiListName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must be given the IAsyncResult that BeginGetUserPoiListByName returned on this client.
        ''' It blocks if the reply has not arrived, and any failure of the request is thrown here
        ''' rather than from Begin.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetUserPoiListByName(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetUserPoiListByName
            Return MyBase.Channel.EndGetUserPoiListByName(result)
        End Function
        
        ''' <summary>
        ''' InvokeAsync calls this with the array built in GetUserPoiListByNameAsync, which holds
        ''' the user id at index 0 and the list name at index 1. CType converts loosely from Object,
        ''' so a value placed at the wrong index can reach the service as a wrong argument instead
        ''' of failing. Keep both sides in the same order.
        ''' </summary>
        Private Function OnBeginGetUserPoiListByName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iuID As Integer = CType(inValues(0),Integer)
            Dim strPoiListName As String = CType(inValues(1),String)
            Return Me.BeginGetUserPoiListByName(iuID, strPoiListName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the typed reply in a one-element array because InvokeAsync carries results only as
        ''' Object(). This array is what the completion handler later sees as e.Results.
        ''' </summary>
        Private Function OnEndGetUserPoiListByName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.PoiImageListData = Me.EndGetUserPoiListByName(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs with the InvokeAsyncCompletedEventArgs that InvokeAsync posts. The event's backing
        ''' field is Nothing while no handler is attached. In that case no args are built, and the
        ''' outcome of the call is dropped, including any error held in e.Error.
        ''' </summary>
        Private Sub OnGetUserPoiListByNameCompleted(ByVal state As Object)
            If (Not (Me.GetUserPoiListByNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Copies all four parts into the typed args. When the request failed, e.Error
                ' holds the exception that the End call raised, because InvokeAsync catches it
                ' rather than letting it escape on a worker thread.
                RaiseEvent GetUserPoiListByNameCompleted(Me, New SynoRia.RENTETORWebService.GetUserPoiListByNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Handlers of concurrent calls
        ''' started this way cannot tell the calls apart by state.
        ''' </summary>
        Public Sub GetUserPoiListByNameAsync(ByVal UID As Integer, ByVal PoiListName As String)
            Me.GetUserPoiListByNameAsync(UID, PoiListName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy delegate binding as the other Async methods. Calls can overlap because each
        ''' one carries its own argument array and userState.
        ''' </summary>
        Public Sub GetUserPoiListByNameAsync(ByVal UID As Integer, ByVal PoiListName As String, ByVal userState As Object)
            If (Me.onBeginGetUserPoiListByNameDelegate Is Nothing) Then
                Me.onBeginGetUserPoiListByNameDelegate = AddressOf Me.OnBeginGetUserPoiListByName
            End If
            If (Me.onEndGetUserPoiListByNameDelegate Is Nothing) Then
                Me.onEndGetUserPoiListByNameDelegate = AddressOf Me.OnEndGetUserPoiListByName
            End If
            If (Me.onGetUserPoiListByNameCompletedDelegate Is Nothing) Then
                Me.onGetUserPoiListByNameCompletedDelegate = AddressOf Me.OnGetUserPoiListByNameCompleted
            End If
            ' Packs {UID, PoiListName} in the order OnBeginGetUserPoiListByName reads it. For
            ' example, 7 and "Lobby" become inValues(0) = 7 and inValues(1) = "Lobby".
            MyBase.InvokeAsync(Me.onBeginGetUserPoiListByNameDelegate, New Object() {UID, PoiListName}, Me.onEndGetUserPoiListByNameDelegate, Me.onGetUserPoiListByNameCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends the single string unchanged. No encoding, escaping or validation happens in this
        ''' client, and the returned String array comes back as the service sent it.
        ''' </summary>
        Public Function SaveData(ByVal UrlEncodedXml As String) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.SaveData
            Return MyBase.Channel.SaveData(UrlEncodedXml)
        End Function
        
        ''' <summary>
        ''' Begin half for SaveData. asyncState is handed back on the IAsyncResult for the caller's
        ''' callback.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginSaveData(ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginSaveData
            Return MyBase.Channel.BeginSaveData(UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndSaveData(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndSaveData
            Return MyBase.Channel.EndSaveData(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is the only argument. It pairs with the one-element array built in
        ''' SaveDataAsync.
        ''' </summary>
        Private Function OnBeginSaveData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUrlEncodedXml As String = CType(inValues(0),String)
            Return Me.BeginSaveData(iUrlEncodedXml, callback, asyncState)
        End Function
        
        Private Function OnEndSaveData(ByVal result As System.IAsyncResult) As Object()
            ' retVal is a String(), so the result array is one element that holds the whole array.
            ' For example, a reply of three strings gives e.Results of length 1, whose element is
            ' a String() of length 3. The array is not flattened to three elements.
            Dim retVal() As String = Me.EndSaveData(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnSaveDataCompleted(ByVal state As Object)
            ' Skips building args when no handler is subscribed, so an unobserved SaveDataAsync
            ' call leaves no trace of success or failure.
            If (Not (Me.SaveDataCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent SaveDataCompleted(Me, New SynoRia.RENTETORWebService.SaveDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without state. It forwards Nothing as userState.
        ''' </summary>
        Public Sub SaveDataAsync(ByVal UrlEncodedXml As String)
            Me.SaveDataAsync(UrlEncodedXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Binds the three SaveData delegates once, then starts the call. The completed event fires
        ''' on the captured synchronization context.
        ''' </summary>
        Public Sub SaveDataAsync(ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginSaveDataDelegate Is Nothing) Then
                Me.onBeginSaveDataDelegate = AddressOf Me.OnBeginSaveData
            End If
            If (Me.onEndSaveDataDelegate Is Nothing) Then
                Me.onEndSaveDataDelegate = AddressOf Me.OnEndSaveData
            End If
            If (Me.onSaveDataCompletedDelegate Is Nothing) Then
                Me.onSaveDataCompletedDelegate = AddressOf Me.OnSaveDataCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginSaveDataDelegate, New Object() {UrlEncodedXml}, Me.onEndSaveDataDelegate, Me.onSaveDataCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking building update that passes five arguments in declared order. The Boolean comes
        ''' back from the service as is, and this client does not interpret it.
        ''' </summary>
        Public Function UpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateBuilding
            Return MyBase.Channel.UpdateBuilding(UID, PID, BuildingID, BuildingName, UrlEncodedXml)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateBuilding
            Return MyBase.Channel.BeginUpdateBuilding(UID, PID, BuildingID, BuildingName, UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateBuilding(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateBuilding
            Return MyBase.Channel.EndUpdateBuilding(result)
        End Function
        
        ''' <summary>
        ''' Five positions: 0 UID, 1 PID, 2 BuildingID, 3 BuildingName, 4 UrlEncodedXml. The first
        ''' three are all Integers, so a swap among them in UpdateBuildingAsync would compile and
        ''' run but send ids to the wrong parameters.
        ''' </summary>
        Private Function OnBeginUpdateBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUID As Integer = CType(inValues(0),Integer)
            Dim iPID As Integer = CType(inValues(1),Integer)
            Dim iBuildingID As Integer = CType(inValues(2),Integer)
            Dim iBuildingName As String = CType(inValues(3),String)
            Dim iUrlEncodedXml As String = CType(inValues(4),String)
            Return Me.BeginUpdateBuilding(iUID, iPID, iBuildingID, iBuildingName, iUrlEncodedXml, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateBuilding(ByVal result As System.IAsyncResult) As Object()
            ' The Boolean is boxed into a one-element array. A False reply still arrives as a real
            ' element, not as an empty result.
            Dim retVal As Boolean = Me.EndUpdateBuilding(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateBuildingCompleted(ByVal state As Object)
            ' When no handler is attached, the Boolean result and any error are discarded.
            If (Not (Me.UpdateBuildingCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateBuildingCompleted(Me, New SynoRia.RENTETORWebService.UpdateBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Stateless overload. It forwards Nothing as userState.
        ''' </summary>
        Public Sub UpdateBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String)
            Me.UpdateBuildingAsync(UID, PID, BuildingID, BuildingName, UrlEncodedXml, Nothing)
        End Sub
        
        Public Sub UpdateBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateBuildingDelegate Is Nothing) Then
                Me.onBeginUpdateBuildingDelegate = AddressOf Me.OnBeginUpdateBuilding
            End If
            If (Me.onEndUpdateBuildingDelegate Is Nothing) Then
                Me.onEndUpdateBuildingDelegate = AddressOf Me.OnEndUpdateBuilding
            End If
            If (Me.onUpdateBuildingCompletedDelegate Is Nothing) Then
                Me.onUpdateBuildingCompletedDelegate = AddressOf Me.OnUpdateBuildingCompleted
            End If
            ' The array order here must stay index-for-index with OnBeginUpdateBuilding.
            MyBase.InvokeAsync(Me.onBeginUpdateBuildingDelegate, New Object() {UID, PID, BuildingID, BuildingName, UrlEncodedXml}, Me.onEndUpdateBuildingDelegate, Me.onUpdateBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking floor update with eight arguments, passed through in declared order.
        ''' </summary>
        Public Function UpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateFloor
            Return MyBase.Channel.UpdateFloor(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateFloor
            Return MyBase.Channel.BeginUpdateFloor(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateFloor(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateFloor
            Return MyBase.Channel.EndUpdateFloor(result)
        End Function
        
        ''' <summary>
        ''' Index map for the eight values: 0 UID, 1 PID, 2 BuildingID, 3 MapID, 4 MapName, 5
        ''' FloorNumber, 6 IsCampusMap, 7 UrlEncodedXml. For example, UpdateFloorAsync(1, 2, 3, 4,
        ''' "Ground", 0, False, xml) gives inValues(5) = 0 and inValues(6) = False, which are read
        ''' back as FloorNumber 0 and IsCampusMap False.
        ''' </summary>
        Private Function OnBeginUpdateFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUID As Integer = CType(inValues(0),Integer)
            Dim iPID As Integer = CType(inValues(1),Integer)
            Dim iBuildingID As Integer = CType(inValues(2),Integer)
            Dim iMapID As Integer = CType(inValues(3),Integer)
            Dim iMapName As String = CType(inValues(4),String)
            Dim iFloorNumber As Integer = CType(inValues(5),Integer)
            ' CType to Boolean converts numbers rather than rejecting them. If an Integer ended up
            ' at index 6, any nonzero value would become True, so misalignment here is silent.
            Dim iIsCampusMap As Boolean = CType(inValues(6),Boolean)
            Dim iUrlEncodedXml As String = CType(inValues(7),String)
            Return Me.BeginUpdateFloor(iUID, iPID, iBuildingID, iMapID, iMapName, iFloorNumber, iIsCampusMap, iUrlEncodedXml, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateFloor(ByVal result As System.IAsyncResult) As Object()
            ' Boxes the Boolean reply into the one-element array that becomes e.Results.
            Dim retVal As Boolean = Me.EndUpdateFloor(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateFloorCompleted(ByVal state As Object)
            ' Builds typed args only if a handler is attached.
            If (Not (Me.UpdateFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateFloorCompleted(Me, New SynoRia.RENTETORWebService.UpdateFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UpdateFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String)
            ' Stateless overload. It passes Nothing as the ninth argument.
            Me.UpdateFloorAsync(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml, Nothing)
        End Sub
        
        Public Sub UpdateFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateFloorDelegate Is Nothing) Then
                Me.onBeginUpdateFloorDelegate = AddressOf Me.OnBeginUpdateFloor
            End If
            If (Me.onEndUpdateFloorDelegate Is Nothing) Then
                Me.onEndUpdateFloorDelegate = AddressOf Me.OnEndUpdateFloor
            End If
            If (Me.onUpdateFloorCompletedDelegate Is Nothing) Then
                Me.onUpdateFloorCompletedDelegate = AddressOf Me.OnUpdateFloorCompleted
            End If
            ' Packs the eight values in the order that OnBeginUpdateFloor unpacks them.
            MyBase.InvokeAsync(Me.onBeginUpdateFloorDelegate, New Object() {UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml}, Me.onEndUpdateFloorDelegate, Me.onUpdateFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking project update that forwards UID, PID and the XML string unchanged.
        ''' </summary>
        Public Function UpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateProject
            Return MyBase.Channel.UpdateProject(UID, PID, UrlEncodedXml)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateProject
            Return MyBase.Channel.BeginUpdateProject(UID, PID, UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateProject(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateProject
            Return MyBase.Channel.EndUpdateProject(result)
        End Function
        
        ''' <summary>
        ''' Indexes 0 UID, 1 PID, 2 UrlEncodedXml. Two adjacent Integers mean a swap would pass
        ''' silently.
        ''' </summary>
        Private Function OnBeginUpdateProject(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUID As Integer = CType(inValues(0),Integer)
            Dim iPID As Integer = CType(inValues(1),Integer)
            Dim iUrlEncodedXml As String = CType(inValues(2),String)
            Return Me.BeginUpdateProject(iUID, iPID, iUrlEncodedXml, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateProject(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateProject(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateProjectCompleted(ByVal state As Object)
            ' No subscribers means no typed args, and the result is dropped.
            If (Not (Me.UpdateProjectCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateProjectCompleted(Me, New SynoRia.RENTETORWebService.UpdateProjectCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UpdateProjectAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String)
            Me.UpdateProjectAsync(UID, PID, UrlEncodedXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily binds the UpdateProject delegates and starts the call.
        ''' </summary>
        Public Sub UpdateProjectAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateProjectDelegate Is Nothing) Then
                Me.onBeginUpdateProjectDelegate = AddressOf Me.OnBeginUpdateProject
            End If
            If (Me.onEndUpdateProjectDelegate Is Nothing) Then
                Me.onEndUpdateProjectDelegate = AddressOf Me.OnEndUpdateProject
            End If
            If (Me.onUpdateProjectCompletedDelegate Is Nothing) Then
                Me.onUpdateProjectCompletedDelegate = AddressOf Me.OnUpdateProjectCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginUpdateProjectDelegate, New Object() {UID, PID, UrlEncodedXml}, Me.onEndUpdateProjectDelegate, Me.onUpdateProjectCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the other update calls, this one takes no UID and leads with PID. It adds a
        ''' yOffsets string that this client passes through without parsing.
        ''' </summary>
        Public Function UpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateProjectXML
            Return MyBase.Channel.UpdateProjectXML(PID, BID, UrlEncodedXml, yOffsets)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateProjectXML
            Return MyBase.Channel.BeginUpdateProjectXML(PID, BID, UrlEncodedXml, yOffsets, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateProjectXML(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateProjectXML
            Return MyBase.Channel.EndUpdateProjectXML(result)
        End Function
        
        ''' <summary>
        ''' Index 0 here is PID, not UID: 0 PID, 1 BID, 2 UrlEncodedXml, 3 yOffsets. Copying the
        ''' index map from another operation would shift every value.
        ''' </summary>
        Private Function OnBeginUpdateProjectXML(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iPID As Integer = CType(inValues(0),Integer)
            Dim iBID As Integer = CType(inValues(1),Integer)
            Dim iUrlEncodedXml As String = CType(inValues(2),String)
            Dim iYoffsets As String = CType(inValues(3),String)
            Return Me.BeginUpdateProjectXML(iPID, iBID, iUrlEncodedXml, iYoffsets, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateProjectXML(ByVal result As System.IAsyncResult) As Object()
            ' Boxes the Boolean reply for InvokeAsync.
            Dim retVal As Boolean = Me.EndUpdateProjectXML(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateProjectXMLCompleted(ByVal state As Object)
            ' Raises UpdateProjectXMLCompleted only when a handler exists.
            If (Not (Me.UpdateProjectXMLCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateProjectXMLCompleted(Me, New SynoRia.RENTETORWebService.UpdateProjectXMLCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UpdateProjectXMLAsync(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String)
            Me.UpdateProjectXMLAsync(PID, BID, UrlEncodedXml, yOffsets, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs {PID, BID, UrlEncodedXml, yOffsets} in the order OnBeginUpdateProjectXML reads it.
        ''' </summary>
        Public Sub UpdateProjectXMLAsync(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal userState As Object)
            If (Me.onBeginUpdateProjectXMLDelegate Is Nothing) Then
                Me.onBeginUpdateProjectXMLDelegate = AddressOf Me.OnBeginUpdateProjectXML
            End If
            If (Me.onEndUpdateProjectXMLDelegate Is Nothing) Then
                Me.onEndUpdateProjectXMLDelegate = AddressOf Me.OnEndUpdateProjectXML
            End If
            If (Me.onUpdateProjectXMLCompletedDelegate Is Nothing) Then
                Me.onUpdateProjectXMLCompletedDelegate = AddressOf Me.OnUpdateProjectXMLCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginUpdateProjectXMLDelegate, New Object() {PID, BID, UrlEncodedXml, yOffsets}, Me.onEndUpdateProjectXMLDelegate, Me.onUpdateProjectXMLCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking building lock toggle. DoLock selects between locking (True) and unlocking
        ''' (False), and the service's Boolean result is returned unchanged.
        ''' </summary>
        Public Function UpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateBuildingLock
            Return MyBase.Channel.UpdateBuildingLock(UID, PID, BuildingID, DoLock)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateBuildingLock
            Return MyBase.Channel.BeginUpdateBuildingLock(UID, PID, BuildingID, DoLock, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateBuildingLock
            Return MyBase.Channel.EndUpdateBuildingLock(result)
        End Function
        
        ''' <summary>
        ''' Indexes 0 UID, 1 PID, 2 BuildingID, 3 DoLock. Because CType to Boolean converts loosely,
        ''' an id misplaced at index 3 would become True instead of failing.
        ''' </summary>
        Private Function OnBeginUpdateBuildingLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUID As Integer = CType(inValues(0),Integer)
            Dim iPID As Integer = CType(inValues(1),Integer)
            Dim iBuildingID As Integer = CType(inValues(2),Integer)
            Dim iDoLock As Boolean = CType(inValues(3),Boolean)
            Return Me.BeginUpdateBuildingLock(iUID, iPID, iBuildingID, iDoLock, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateBuildingLock(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateBuildingLockCompleted(ByVal state As Object)
            ' Skips the event when nothing is subscribed.
            If (Not (Me.UpdateBuildingLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateBuildingLockCompleted(Me, New SynoRia.RENTETORWebService.UpdateBuildingLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UpdateBuildingLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean)
            Me.UpdateBuildingLockAsync(UID, PID, BuildingID, DoLock, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy binding, then InvokeAsync with the four values in OnBeginUpdateBuildingLock's
        ''' order.
        ''' </summary>
        Public Sub UpdateBuildingLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateBuildingLockDelegate Is Nothing) Then
                Me.onBeginUpdateBuildingLockDelegate = AddressOf Me.OnBeginUpdateBuildingLock
            End If
            If (Me.onEndUpdateBuildingLockDelegate Is Nothing) Then
                Me.onEndUpdateBuildingLockDelegate = AddressOf Me.OnEndUpdateBuildingLock
            End If
            If (Me.onUpdateBuildingLockCompletedDelegate Is Nothing) Then
                Me.onUpdateBuildingLockCompletedDelegate = AddressOf Me.OnUpdateBuildingLockCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginUpdateBuildingLockDelegate, New Object() {UID, PID, BuildingID, DoLock}, Me.onEndUpdateBuildingLockDelegate, Me.onUpdateBuildingLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking floor lock toggle, addressed by building and map id.
        ''' </summary>
        Public Function UpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateFloorLock
            Return MyBase.Channel.UpdateFloorLock(UID, PID, BuildingID, MapID, DoLock)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateFloorLock
            Return MyBase.Channel.BeginUpdateFloorLock(UID, PID, BuildingID, MapID, DoLock, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateFloorLock(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateFloorLock
            Return MyBase.Channel.EndUpdateFloorLock(result)
        End Function
        
        ''' <summary>
        ''' Indexes 0 UID, 1 PID, 2 BuildingID, 3 MapID, 4 DoLock. MapID follows BuildingID exactly
        ''' as in the array built by UpdateFloorLockAsync.
        ''' </summary>
        Private Function OnBeginUpdateFloorLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim iUID As Integer = CType(inValues(0),Integer)
            Dim iPID As Integer = CType(inValues(1),Integer)
            Dim iBuildingID As Integer = CType(inValues(2),Integer)
            Dim iMapID As Integer = CType(inValues(3),Integer)
            Dim iDoLock As Boolean = CType(inValues(4),Boolean)
            Return Me.BeginUpdateFloorLock(iUID, iPID, iBuildingID, iMapID, iDoLock, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateFloorLock(ByVal result As System.IAsyncResult) As Object()
            ' Boxes the Boolean lock result for the completion args.
            Dim retVal As Boolean = Me.EndUpdateFloorLock(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUpdateFloorLockCompleted(ByVal state As Object)
            ' Drops the result when no handler is attached.
            If (Not (Me.UpdateFloorLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateFloorLockCompleted(Me, New SynoRia.RENTETORWebService.UpdateFloorLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UpdateFloorLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean)
            Me.UpdateFloorLockAsync(UID, PID, BuildingID, MapID, DoLock, Nothing)
        End Sub
        
        ''' <summary>
        ''' Binds the three UpdateFloorLock delegates once and starts the call.
        ''' </summary>
        Public Sub UpdateFloorLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateFloorLockDelegate Is Nothing) Then
                Me.onBeginUpdateFloorLockDelegate = AddressOf Me.OnBeginUpdateFloorLock
            End If
            If (Me.onEndUpdateFloorLockDelegate Is Nothing) Then
                Me.onEndUpdateFloorLockDelegate = AddressOf Me.OnEndUpdateFloorLock
            End If
            If (Me.onUpdateFloorLockCompletedDelegate Is Nothing) Then
                Me.onUpdateFloorLockCompletedDelegate = AddressOf Me.OnUpdateFloorLockCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginUpdateFloorLockDelegate, New Object() {UID, PID, BuildingID, MapID, DoLock}, Me.onEndUpdateFloorLockDelegate, Me.onUpdateFloorLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking lock toggle at campus scope. It takes no building or map id, only UID, PID and
        ''' DoLock, and returns the service's Boolean unchanged.
        ''' </summary>
        Public Function UpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateCampusLock
            Return MyBase.Channel.UpdateCampusLock(UID, PID, DoLock)
        End Function
        
    End Class
    
End Namespace
