' Client-side proxy for a SOAP service whose operations return building, campus, floor, project
' and user data, mostly as strings or string arrays, plus one Integer count. Most operations are
' reachable three ways: a blocking call, a Begin/End pair, and an event-based Async method, and
' each of these ends up on ClientBase's Channel. In the event-based form, the Async method packs
' its arguments into an Object array and passes three cached delegates to InvokeAsync. The OnBegin
' delegate reads that array back by position and calls Begin. The OnEnd delegate calls End and
' wraps the return value in a one-element array, and the OnCompleted delegate turns the base
' class's completion arguments into the operation's own event. The order of values written by each
' Async method must match the order its OnBegin method reads them.
Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' Starts the frozen-id-list request without blocking. The three delegate fields are
        ''' created on the first call and reused by later calls on this client instance, so only the
        ''' first call creates them. The array order UID, PID, ItemType is the order the begin
        ''' handler must read back. The ItemType enum value is boxed as it goes into the Object
        ''' array.
        ''' </summary>
        Public Overloads Sub RequestFrozenIdListAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal userState As Object)
            If (Me.onBeginRequestFrozenIdListDelegate Is Nothing) Then
                Me.onBeginRequestFrozenIdListDelegate = AddressOf Me.OnBeginRequestFrozenIdList
            End If
            If (Me.onEndRequestFrozenIdListDelegate Is Nothing) Then
                Me.onEndRequestFrozenIdListDelegate = AddressOf Me.OnEndRequestFrozenIdList
            End If
            If (Me.onRequestFrozenIdListCompletedDelegate Is Nothing) Then
                Me.onRequestFrozenIdListCompletedDelegate = AddressOf Me.OnRequestFrozenIdListCompleted
            End If
            ' InvokeAsync returns at once. ClientBase runs the begin delegate, waits for the
            ' callback, and runs the end delegate. It then posts the completion delegate to the
            ' synchronization context captured during this call, so a call made on a UI thread
            ' completes on that thread. Exceptions from begin or end are handed over in the
            ' completion arguments' Error and are not thrown from this method.
            MyBase.InvokeAsync(Me.onBeginRequestFrozenIdListDelegate, New Object() {UID, PID, ItemType}, Me.onEndRequestFrozenIdListDelegate, Me.onRequestFrozenIdListCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking form: the calling thread waits for the service reply, and the string comes back
        ''' unchanged, with no XML parsing in this class.
        ''' </summary>
        Public Function GetBuildingsXmlData(ByVal pid As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetBuildingsXmlData
            Return MyBase.Channel.GetBuildingsXmlData(pid)
        End Function
        
        ''' <summary>
        ''' EditorBrowsable Advanced keeps these public asynchronous-pattern members out of default
        ''' IntelliSense lists. Each Begin must be paired with one End on the IAsyncResult it
        ''' returns to get the string, or to observe the service's exception.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetBuildingsXmlData(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetBuildingsXmlData
            Return MyBase.Channel.BeginGetBuildingsXmlData(pid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End blocks if the reply has not arrived yet, and any fault raised by the call surfaces
        ''' here as an exception.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetBuildingsXmlData
            Return MyBase.Channel.EndGetBuildingsXmlData(result)
        End Function
        
        ''' <summary>
        ''' Adapter with the shape InvokeAsync expects for its begin step. inValues is the array
        ''' built in GetBuildingsXmlDataAsync, so index 0 holds pid. CType unboxes it and would
        ''' throw InvalidCastException if that slot held anything other than an Integer.
        ''' </summary>
        Private Function OnBeginGetBuildingsXmlData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetBuildingsXmlData(pid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the single string reply so ClientBase can carry it as the completion Results.
        ''' Index 0 of this array is the reply.
        ''' </summary>
        Private Function OnEndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetBuildingsXmlData(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs as the completion callback. It tests VB's hidden backing field for the event, so
        ''' when no handler is attached, no event arguments are built and the reply is dropped.
        ''' </summary>
        Private Sub OnGetBuildingsXmlDataCompleted(ByVal state As Object)
            If (Not (Me.GetBuildingsXmlDataCompletedEvent) Is Nothing) Then
                ' The state object that ClientBase hands over is its
                ' InvokeAsyncCompletedEventArgs. Its Results, Error, Cancelled and UserState are
                ' copied into the operation-specific arguments. When the call failed, Error is set
                ' and Results carries no usable reply.
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetBuildingsXmlDataCompleted(Me, New GetBuildingsXmlDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload with no caller state: it passes Nothing, so handlers see UserState as Nothing
        ''' and cannot use it to tell overlapping calls apart.
        ''' </summary>
        Public Sub GetBuildingsXmlDataAsync(ByVal pid As Integer)
            Me.GetBuildingsXmlDataAsync(pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState travels unchanged to the completed event's UserState, which lets a handler
        ''' match each completion to its request when several calls overlap on the same client.
        ''' </summary>
        Public Sub GetBuildingsXmlDataAsync(ByVal pid As Integer, ByVal userState As Object)
            If (Me.onBeginGetBuildingsXmlDataDelegate Is Nothing) Then
                Me.onBeginGetBuildingsXmlDataDelegate = AddressOf Me.OnBeginGetBuildingsXmlData
            End If
            If (Me.onEndGetBuildingsXmlDataDelegate Is Nothing) Then
                Me.onEndGetBuildingsXmlDataDelegate = AddressOf Me.OnEndGetBuildingsXmlData
            End If
            If (Me.onGetBuildingsXmlDataCompletedDelegate Is Nothing) Then
                Me.onGetBuildingsXmlDataCompletedDelegate = AddressOf Me.OnGetBuildingsXmlDataCompleted
            End If
            ' Example: GetBuildingsXmlDataAsync(7, token) builds {7}. OnBeginGetBuildingsXmlData
            ' reads 7 back as pid, and GetBuildingsXmlDataCompleted later reports token as
            ' UserState.
            MyBase.InvokeAsync(Me.onBeginGetBuildingsXmlDataDelegate, New Object() {pid}, Me.onEndGetBuildingsXmlDataDelegate, Me.onGetBuildingsXmlDataCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Both identifiers are sent as strings here, unlike the Integer pid taken by
        ''' GetBuildingsXmlData and GetCampus.
        ''' </summary>
        Public Function GetProjectXml(ByVal UID As String, ByVal pid As String) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetProjectXml
            Return MyBase.Channel.GetProjectXml(UID, pid)
        End Function
        
        ''' <summary>
        ''' Starts GetProjectXml on the channel and returns at once. The callback fires when the
        ''' reply is ready, and asyncState is exposed on the returned IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetProjectXml(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetProjectXml
            Return MyBase.Channel.BeginGetProjectXml(UID, pid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult from BeginGetProjectXml, and waits for the reply if it is
        ''' not in yet.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetProjectXml(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetProjectXml
            Return MyBase.Channel.EndGetProjectXml(result)
        End Function
        
        ''' <summary>
        ''' Both values are strings, so swapped positions would not raise a cast error; they would
        ''' silently send pid as UID. The reads at indexes 0 and 1 must stay in step with the array
        ''' order in GetProjectXmlAsync.
        ''' </summary>
        Private Function OnBeginGetProjectXml(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim pid As String = CType(inValues(1),String)
            Return Me.BeginGetProjectXml(UID, pid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The string reply becomes element 0 of the results that GetProjectXmlCompletedEventArgs
        ''' is built from.
        ''' </summary>
        Private Function OnEndGetProjectXml(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetProjectXml(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetProjectXmlCompleted only when at least one handler is attached, so the event
        ''' arguments are never built for an empty invocation list.
        ''' </summary>
        Private Sub OnGetProjectXmlCompleted(ByVal state As Object)
            If (Not (Me.GetProjectXmlCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectXmlCompleted(Me, New GetProjectXmlCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload that forwards with a Nothing user state.
        ''' </summary>
        Public Sub GetProjectXmlAsync(ByVal UID As String, ByVal pid As String)
            Me.GetProjectXmlAsync(UID, pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates each of the three delegates once per client instance and reuses them for every
        ''' later GetProjectXmlAsync call.
        ''' </summary>
        Public Sub GetProjectXmlAsync(ByVal UID As String, ByVal pid As String, ByVal userState As Object)
            If (Me.onBeginGetProjectXmlDelegate Is Nothing) Then
                Me.onBeginGetProjectXmlDelegate = AddressOf Me.OnBeginGetProjectXml
            End If
            If (Me.onEndGetProjectXmlDelegate Is Nothing) Then
                Me.onEndGetProjectXmlDelegate = AddressOf Me.OnEndGetProjectXml
            End If
            If (Me.onGetProjectXmlCompletedDelegate Is Nothing) Then
                Me.onGetProjectXmlCompletedDelegate = AddressOf Me.OnGetProjectXmlCompleted
            End If
            ' Example: GetProjectXmlAsync("u1", "p9") builds {"u1", "p9"}. OnBeginGetProjectXml
            ' then takes "u1" as UID from index 0 and "p9" as pid from index 1.
            MyBase.InvokeAsync(Me.onBeginGetProjectXmlDelegate, New Object() {UID, pid}, Me.onEndGetProjectXmlDelegate, Me.onGetProjectXmlCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same shape as GetProjectXml: two string arguments sent through the channel and one
        ''' string reply, with the calling thread blocked until it arrives.
        ''' </summary>
        Public Function GetXmlById(ByVal UID As String, ByVal pid As String) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetXmlById
            Return MyBase.Channel.GetXmlById(UID, pid)
        End Function
        
        ''' <summary>
        ''' Asynchronous-pattern start for GetXmlById. The caller owns the returned IAsyncResult and
        ''' must pass it to EndGetXmlById.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetXmlById(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetXmlById
            Return MyBase.Channel.BeginGetXmlById(UID, pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetXmlById(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetXmlById
            Return MyBase.Channel.EndGetXmlById(result)
        End Function
        
        ''' <summary>
        ''' The reads must follow the {UID, pid} order written in GetXmlByIdAsync. Because both are
        ''' strings, a mismatch would go unnoticed at run time.
        ''' </summary>
        Private Function OnBeginGetXmlById(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim pid As String = CType(inValues(1),String)
            Return Me.BeginGetXmlById(UID, pid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the reply for ClientBase. A service fault thrown by EndGetXmlById is caught by the
        ''' base class and reported through Error instead.
        ''' </summary>
        Private Function OnEndGetXmlById(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetXmlById(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Copies the base completion data into GetXmlByIdCompletedEventArgs and raises the event
        ''' only if a handler exists.
        ''' </summary>
        Private Sub OnGetXmlByIdCompleted(ByVal state As Object)
            If (Not (Me.GetXmlByIdCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetXmlByIdCompleted(Me, New GetXmlByIdCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetXmlByIdAsync(ByVal UID As String, ByVal pid As String)
            Me.GetXmlByIdAsync(UID, pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate fields act as a per-instance cache. Each is assigned only while it is
        ''' Nothing, so repeated calls reuse the same delegate objects.
        ''' </summary>
        Public Sub GetXmlByIdAsync(ByVal UID As String, ByVal pid As String, ByVal userState As Object)
            If (Me.onBeginGetXmlByIdDelegate Is Nothing) Then
                Me.onBeginGetXmlByIdDelegate = AddressOf Me.OnBeginGetXmlById
            End If
            If (Me.onEndGetXmlByIdDelegate Is Nothing) Then
                Me.onEndGetXmlByIdDelegate = AddressOf Me.OnEndGetXmlById
            End If
            If (Me.onGetXmlByIdCompletedDelegate Is Nothing) Then
                Me.onGetXmlByIdCompletedDelegate = AddressOf Me.OnGetXmlByIdCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetXmlByIdDelegate, New Object() {UID, pid}, Me.onEndGetXmlByIdDelegate, Me.onGetXmlByIdCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Both identifiers are Integers here: pid first, then bid.
        ''' </summary>
        Public Function GetBuilding(ByVal pid As Integer, ByVal bid As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetBuilding
            Return MyBase.Channel.GetBuilding(pid, bid)
        End Function
        
        ''' <summary>
        ''' Begin form for GetBuilding. Both ids go to the channel unchanged, along with the
        ''' caller's callback and state.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetBuilding(ByVal pid As Integer, ByVal bid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetBuilding
            Return MyBase.Channel.BeginGetBuilding(pid, bid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetBuilding(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetBuilding
            Return MyBase.Channel.EndGetBuilding(result)
        End Function
        
        ''' <summary>
        ''' Example: GetBuildingAsync(5, 12) stores {5, 12}, so pid = 5 and bid = 12 here.
        ''' Reordering only one side would still compile and run, but it would pass the ids swapped.
        ''' </summary>
        Private Function OnBeginGetBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Dim bid As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetBuilding(pid, bid, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The building string reply becomes the single element of the results array.
        ''' </summary>
        Private Function OnEndGetBuilding(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetBuilding(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Same guard as the other completion handlers: the GetBuildingCompleted event is raised
        ''' only when it has subscribers.
        ''' </summary>
        Private Sub OnGetBuildingCompleted(ByVal state As Object)
            If (Not (Me.GetBuildingCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetBuildingCompleted(Me, New GetBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetBuildingAsync(ByVal pid As Integer, ByVal bid As Integer)
            Me.GetBuildingAsync(pid, bid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Supplying userState lets a caller that issues several GetBuildingAsync calls at once
        ''' tell the completions apart in the handler.
        ''' </summary>
        Public Sub GetBuildingAsync(ByVal pid As Integer, ByVal bid As Integer, ByVal userState As Object)
            If (Me.onBeginGetBuildingDelegate Is Nothing) Then
                Me.onBeginGetBuildingDelegate = AddressOf Me.OnBeginGetBuilding
            End If
            If (Me.onEndGetBuildingDelegate Is Nothing) Then
                Me.onEndGetBuildingDelegate = AddressOf Me.OnEndGetBuilding
            End If
            If (Me.onGetBuildingCompletedDelegate Is Nothing) Then
                Me.onGetBuildingCompletedDelegate = AddressOf Me.OnGetBuildingCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetBuildingDelegate, New Object() {pid, bid}, Me.onEndGetBuildingDelegate, Me.onGetBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes only the Integer pid and returns the campus reply as a string.
        ''' </summary>
        Public Function GetCampus(ByVal pid As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetCampus
            Return MyBase.Channel.GetCampus(pid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetCampus(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetCampus
            Return MyBase.Channel.BeginGetCampus(pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetCampus(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetCampus
            Return MyBase.Channel.EndGetCampus(result)
        End Function
        
        ''' <summary>
        ''' inValues holds one element, the pid boxed by GetCampusAsync. Index 0 is the only valid
        ''' index.
        ''' </summary>
        Private Function OnBeginGetCampus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetCampus(pid, callback, asyncState)
        End Function
        
        Private Function OnEndGetCampus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetCampus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Converts the base completion arguments to GetCampusCompletedEventArgs, carrying Error
        ''' and Cancelled so handlers can check them before using the result.
        ''' </summary>
        Private Sub OnGetCampusCompleted(ByVal state As Object)
            If (Not (Me.GetCampusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetCampusCompleted(Me, New GetCampusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetCampusAsync(ByVal pid As Integer)
            Me.GetCampusAsync(pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Builds the one-element array {pid} for InvokeAsync, after making sure the three
        ''' GetCampus delegates exist.
        ''' </summary>
        Public Sub GetCampusAsync(ByVal pid As Integer, ByVal userState As Object)
            If (Me.onBeginGetCampusDelegate Is Nothing) Then
                Me.onBeginGetCampusDelegate = AddressOf Me.OnBeginGetCampus
            End If
            If (Me.onEndGetCampusDelegate Is Nothing) Then
                Me.onEndGetCampusDelegate = AddressOf Me.OnEndGetCampus
            End If
            If (Me.onGetCampusCompletedDelegate Is Nothing) Then
                Me.onGetCampusCompletedDelegate = AddressOf Me.OnGetCampusCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetCampusDelegate, New Object() {pid}, Me.onEndGetCampusDelegate, Me.onGetCampusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' MapID is the second Integer argument after pid, and the reply is a string.
        ''' </summary>
        Public Function GetFloor(ByVal pid As Integer, ByVal MapID As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetFloor
            Return MyBase.Channel.GetFloor(pid, MapID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetFloor(ByVal pid As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetFloor
            Return MyBase.Channel.BeginGetFloor(pid, MapID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetFloor(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetFloor
            Return MyBase.Channel.EndGetFloor(result)
        End Function
        
        ''' <summary>
        ''' Example: GetFloorAsync(4, 2) builds {4, 2}. Here pid = 4 and MapID = 2, and the order
        ''' must match GetFloorAsync.
        ''' </summary>
        Private Function OnBeginGetFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Dim MapID As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetFloor(pid, MapID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the floor string reply for the base class's results.
        ''' </summary>
        Private Function OnEndGetFloor(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetFloor(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetFloorCompleted(ByVal state As Object)
            If (Not (Me.GetFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFloorCompleted(Me, New GetFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetFloorAsync(ByVal pid As Integer, ByVal MapID As Integer)
            Me.GetFloorAsync(pid, MapID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy delegate setup as the other Async methods, keyed to the GetFloor handlers.
        ''' </summary>
        Public Sub GetFloorAsync(ByVal pid As Integer, ByVal MapID As Integer, ByVal userState As Object)
            If (Me.onBeginGetFloorDelegate Is Nothing) Then
                Me.onBeginGetFloorDelegate = AddressOf Me.OnBeginGetFloor
            End If
            If (Me.onEndGetFloorDelegate Is Nothing) Then
                Me.onEndGetFloorDelegate = AddressOf Me.OnEndGetFloor
            End If
            If (Me.onGetFloorCompletedDelegate Is Nothing) Then
                Me.onGetFloorCompletedDelegate = AddressOf Me.OnGetFloorCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetFloorDelegate, New Object() {pid, MapID}, Me.onEndGetFloorDelegate, Me.onGetFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' The only operation here whose reply is an Integer rather than a string or string array.
        ''' </summary>
        Public Function GetMaxMapsEx(ByVal PID As Integer) As Integer Implements TalroTia.RENTETORWebService.RENTETORSoap.GetMaxMapsEx
            Return MyBase.Channel.GetMaxMapsEx(PID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMaxMapsEx(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetMaxMapsEx
            Return MyBase.Channel.BeginGetMaxMapsEx(PID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Integer Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetMaxMapsEx
            Return MyBase.Channel.EndGetMaxMapsEx(result)
        End Function
        
        Private Function OnBeginGetMaxMapsEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetMaxMapsEx(PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The Integer reply is boxed into the Object array. For example, a reply of 3 becomes {3},
        ''' and whatever reads Results(0) receives a boxed Integer.
        ''' </summary>
        Private Function OnEndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Integer = Me.EndGetMaxMapsEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetMaxMapsExCompleted with the boxed count in Results, only when handlers are
        ''' attached.
        ''' </summary>
        Private Sub OnGetMaxMapsExCompleted(ByVal state As Object)
            If (Not (Me.GetMaxMapsExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMaxMapsExCompleted(Me, New GetMaxMapsExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetMaxMapsExAsync(ByVal PID As Integer)
            Me.GetMaxMapsExAsync(PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs the Integer PID into {PID}. The begin adapter unboxes it with CType at index 0.
        ''' </summary>
        Public Sub GetMaxMapsExAsync(ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginGetMaxMapsExDelegate Is Nothing) Then
                Me.onBeginGetMaxMapsExDelegate = AddressOf Me.OnBeginGetMaxMapsEx
            End If
            If (Me.onEndGetMaxMapsExDelegate Is Nothing) Then
                Me.onEndGetMaxMapsExDelegate = AddressOf Me.OnEndGetMaxMapsEx
            End If
            If (Me.onGetMaxMapsExCompletedDelegate Is Nothing) Then
                Me.onGetMaxMapsExCompletedDelegate = AddressOf Me.OnGetMaxMapsExCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetMaxMapsExDelegate, New Object() {PID}, Me.onEndGetMaxMapsExDelegate, Me.onGetMaxMapsExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' GetUserName takes an Integer UID, whereas GetProjectsEx and GetProjectXml take UID as a
        ''' String.
        ''' </summary>
        Public Function GetUserName(ByVal UID As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetUserName
            Return MyBase.Channel.GetUserName(UID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetUserName(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetUserName
            Return MyBase.Channel.BeginGetUserName(UID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetUserName(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetUserName
            Return MyBase.Channel.EndGetUserName(result)
        End Function
        
        ''' <summary>
        ''' Reads the boxed Integer UID from index 0, the only slot that GetUserNameAsync fills.
        ''' </summary>
        Private Function OnBeginGetUserName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetUserName(UID, callback, asyncState)
        End Function
        
        Private Function OnEndGetUserName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetUserName(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Builds GetUserNameCompletedEventArgs from the base completion data when at least one
        ''' handler is subscribed.
        ''' </summary>
        Private Sub OnGetUserNameCompleted(ByVal state As Object)
            If (Not (Me.GetUserNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetUserNameCompleted(Me, New GetUserNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetUserNameAsync(ByVal UID As Integer)
            Me.GetUserNameAsync(UID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState supplied here comes back as UserState in GetUserNameCompleted.
        ''' </summary>
        Public Sub GetUserNameAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginGetUserNameDelegate Is Nothing) Then
                Me.onBeginGetUserNameDelegate = AddressOf Me.OnBeginGetUserName
            End If
            If (Me.onEndGetUserNameDelegate Is Nothing) Then
                Me.onEndGetUserNameDelegate = AddressOf Me.OnEndGetUserName
            End If
            If (Me.onGetUserNameCompletedDelegate Is Nothing) Then
                Me.onGetUserNameCompletedDelegate = AddressOf Me.OnGetUserNameCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetUserNameDelegate, New Object() {UID}, Me.onEndGetUserNameDelegate, Me.onGetUserNameCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns a String array taken directly from the channel reply, without copying or
        ''' filtering.
        ''' </summary>
        Public Function GetProjectsEx(ByVal UID As String) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetProjectsEx
            Return MyBase.Channel.GetProjectsEx(UID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetProjectsEx(ByVal UID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetProjectsEx
            Return MyBase.Channel.BeginGetProjectsEx(UID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetProjectsEx(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetProjectsEx
            Return MyBase.Channel.EndGetProjectsEx(result)
        End Function
        
        Private Function OnBeginGetProjectsEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Return Me.BeginGetProjectsEx(UID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The whole String array becomes the single element of the Object array and is not spread
        ''' across it. A reply of three strings gives Results of length 1 whose element is the
        ''' three-element array, and a Nothing reply gives {Nothing}.
        ''' </summary>
        Private Function OnEndGetProjectsEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndGetProjectsEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Copies the array-carrying Results, along with Error, Cancelled and UserState, into
        ''' GetProjectsExCompletedEventArgs before raising the event.
        ''' </summary>
        Private Sub OnGetProjectsExCompleted(ByVal state As Object)
            If (Not (Me.GetProjectsExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectsExCompleted(Me, New GetProjectsExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetProjectsExAsync(ByVal UID As String)
            Me.GetProjectsExAsync(UID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs the single String UID as {UID} for InvokeAsync after the three delegates are
        ''' ensured.
        ''' </summary>
        Public Sub GetProjectsExAsync(ByVal UID As String, ByVal userState As Object)
            If (Me.onBeginGetProjectsExDelegate Is Nothing) Then
                Me.onBeginGetProjectsExDelegate = AddressOf Me.OnBeginGetProjectsEx
            End If
            If (Me.onEndGetProjectsExDelegate Is Nothing) Then
                Me.onEndGetProjectsExDelegate = AddressOf Me.OnEndGetProjectsEx
            End If
            If (Me.onGetProjectsExCompletedDelegate Is Nothing) Then
                Me.onGetProjectsExCompletedDelegate = AddressOf Me.OnGetProjectsExCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetProjectsExDelegate, New Object() {UID}, Me.onEndGetProjectsExDelegate, Me.onGetProjectsExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends UserID and uPIDList as two strings and returns a String array. This operation
        ''' exposes the blocking and Begin/End forms, plus the two adapters below.
        ''' </summary>
        Public Function GetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetProjectsByUser
            Return MyBase.Channel.GetProjectsByUser(UserID, uPIDList)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetProjectsByUser
            Return MyBase.Channel.BeginGetProjectsByUser(UserID, uPIDList, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetProjectsByUser
            Return MyBase.Channel.EndGetProjectsByUser(result)
        End Function
        
        ''' <summary>
        ''' The adapter reads UserID at index 0 and uPIDList at index 1 from whatever array
        ''' InvokeAsync is handed. Because both are strings, the positions must be kept consistent
        ''' by hand.
        ''' </summary>
        Private Function OnBeginGetProjectsByUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UserID As String = CType(inValues(0),String)
            Dim uPIDList As String = CType(inValues(1),String)
            Return Me.BeginGetProjectsByUser(UserID, uPIDList, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' As with GetProjectsEx, the returned String array is stored whole as element 0 rather
        ''' than spread out, so readers of the results find an array inside an array.
        ''' </summary>
        Private Function OnEndGetProjectsByUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndGetProjectsByUser(result)
            Return New Object() {retVal}
        End Function
        
    End Class
    
End Namespace
