' Wraps a SOAP service contract in a WCF ClientBase client and exposes each remote operation in up
' to three forms: a blocking call, a Begin/End pair, and an event-based XxxAsync method. The
' blocking and Begin/End forms pass their arguments straight to MyBase.Channel, which sends the
' request and returns the reply. The event-based form packs its arguments into an Object array and
' hands ClientBase.InvokeAsync three delegates. An OnBegin handler unpacks the array by index and
' calls Begin, an OnEnd handler calls End and boxes the reply into an Object array, and an
' OnCompleted handler raises the matching Completed event. Each operation's delegates are created
' on first use and cached in their own fields, and the packing order must match the indices read
' when unpacking.
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Xml.Serialization

Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        ''' <summary>
        ''' Starts the floor-number push without blocking, and userState is handed back unchanged in
        ''' the completion arguments so callers can tell overlapping requests apart. The array order
        ''' PID, ParentID, FloorNumber, IsFrozen is what the begin handler reads back by index.
        ''' Reordering it without changing that handler would send values to the wrong parameters.
        ''' </summary>
        Public Overloads Sub PushFloorNumberUsedAsync(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal userState As Object)
            ' Each delegate field is filled only on the first call and then reused for the life of
            ' the client, so repeated calls allocate no new delegates. The check takes no lock, so
            ' two threads racing here may each assign one, but both point at the same method.
            If (Me.onBeginPushFloorNumberUsedDelegate Is Nothing) Then
                Me.onBeginPushFloorNumberUsedDelegate = AddressOf Me.OnBeginPushFloorNumberUsed
            End If
            If (Me.onEndPushFloorNumberUsedDelegate Is Nothing) Then
                Me.onEndPushFloorNumberUsedDelegate = AddressOf Me.OnEndPushFloorNumberUsed
            End If
            ' Of the three delegates, only the completed one reaches caller code; it turns the
            ' finished call into an event.
            If (Me.onPushFloorNumberUsedCompletedDelegate Is Nothing) Then
                Me.onPushFloorNumberUsedCompletedDelegate = AddressOf Me.OnPushFloorNumberUsedCompleted
            End If
            ' InvokeAsync calls the begin delegate with the argument array and calls the end
            ' delegate when the channel finishes. It then posts the completed delegate through an
            ' AsyncOperation created for userState, so handlers attached on a UI thread run on
            ' that thread's synchronization context. An exception from the begin or end step is
            ' not thrown here; it arrives later as the Error of the completion arguments.
            Me.InvokeAsync(Me.onBeginPushFloorNumberUsedDelegate, New Object() {PID, ParentID, FloorNumber, IsFrozen}, Me.onEndPushFloorNumberUsedDelegate, Me.onPushFloorNumberUsedCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocks until the service replies. There is no return value, so success shows only as
        ''' returning without an exception. Like every blocking member here, it goes through
        ''' MyBase.Channel, which opens the channel on first use. If an earlier failure left the
        ''' client Faulted, the call throws and a new client instance is needed.
        ''' </summary>
        Public Sub RequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType) Implements SynoRia.RENTETORWebService.ManagerApiSoap.RequestFrozenIdList
            MyBase.Channel.RequestFrozenIdList(UID, PID, ItemType)
        End Sub
        
        ''' <summary>
        ''' EditorBrowsableState.Advanced hides the Begin/End forms from ordinary IntelliSense
        ''' listings but leaves them public. The channel starts the request and returns at once.
        ''' asyncState comes back as the AsyncState of the returned IAsyncResult, and callback runs
        ''' when the reply arrives.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginRequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginRequestFrozenIdList
            Return MyBase.Channel.BeginRequestFrozenIdList(UID, PID, ItemType, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must be called once with the IAsyncResult returned by BeginRequestFrozenIdList. It
        ''' blocks if the reply has not yet arrived and rethrows any fault or communication error
        ''' from the call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndRequestFrozenIdList(ByVal result As System.IAsyncResult) Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndRequestFrozenIdList
            MyBase.Channel.EndRequestFrozenIdList(result)
        End Sub
        
        ''' <summary>
        ''' Reverses the packing done in RequestFrozenIdListAsync: index 0 is UID, 1 is PID and 2 is
        ''' ItemType. CType unboxes each element, so an element of the wrong type raises
        ''' InvalidCastException, which InvokeAsync reports as the completion error.
        ''' </summary>
        Private Function OnBeginRequestFrozenIdList(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim ItemType As LockedItemType = CType(inValues(2),LockedItemType)
            Return Me.BeginRequestFrozenIdList(UID, PID, ItemType, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The operation has no reply value, so there is nothing to box and Nothing is returned.
        ''' The completed handler therefore builds plain AsyncCompletedEventArgs with no Results.
        ''' Calling EndRequestFrozenIdList is still required to finish the call and to surface any
        ''' fault.
        ''' </summary>
        Private Function OnEndRequestFrozenIdList(ByVal result As System.IAsyncResult) As Object()
            Me.EndRequestFrozenIdList(result)
            Return Nothing
        End Function
        
        Private Sub OnRequestFrozenIdListCompleted(ByVal state As Object)
            ' RequestFrozenIdListCompletedEvent is the backing delegate Visual Basic generates for
            ' the RequestFrozenIdListCompleted event. Testing it skips the cast and the argument
            ' allocation when nobody has subscribed.
            If (Not (Me.RequestFrozenIdListCompletedEvent) Is Nothing) Then
                ' state is the completion record ClientBase builds after the end step; it carries
                ' Results, Error, Cancelled and the caller's userState.
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Error is Nothing on success and holds the exception when the begin or end step
                ' failed, so handlers should check it before assuming the request reached the
                ' service.
                RaiseEvent RequestFrozenIdListCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as userState. The call still runs, but handlers receive a null UserState
        ''' and cannot tell overlapping calls apart.
        ''' </summary>
        Public Sub RequestFrozenIdListAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType)
            Me.RequestFrozenIdListAsync(UID, PID, ItemType, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same pattern as PushFloorNumberUsedAsync. UID, PID and ItemType are packed
        ''' in the order OnBeginRequestFrozenIdList reads them; the enum value ItemType is boxed
        ''' here and unboxed there with CType.
        ''' </summary>
        Public Sub RequestFrozenIdListAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType, ByVal userState As Object)
            If (Me.onBeginRequestFrozenIdListDelegate Is Nothing) Then
                Me.onBeginRequestFrozenIdListDelegate = AddressOf Me.OnBeginRequestFrozenIdList
            End If
            If (Me.onEndRequestFrozenIdListDelegate Is Nothing) Then
                Me.onEndRequestFrozenIdListDelegate = AddressOf Me.OnEndRequestFrozenIdList
            End If
            If (Me.onRequestFrozenIdListCompletedDelegate Is Nothing) Then
                Me.onRequestFrozenIdListCompletedDelegate = AddressOf Me.OnRequestFrozenIdListCompleted
            End If
            Me.InvokeAsync(Me.onBeginRequestFrozenIdListDelegate, New Object() {UID, PID, ItemType}, Me.onEndRequestFrozenIdListDelegate, Me.onRequestFrozenIdListCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns the string the service replies with, unchanged. This client does no parsing or
        ''' checking of its content.
        ''' </summary>
        Public Function GetBuildingsXmlData(ByVal pid As Integer) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetBuildingsXmlData
            Return MyBase.Channel.GetBuildingsXmlData(pid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetBuildingsXmlData(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetBuildingsXmlData
            ' Only starts the request. The string reply is obtained later from
            ' EndGetBuildingsXmlData with the IAsyncResult returned here.
            Return MyBase.Channel.BeginGetBuildingsXmlData(pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetBuildingsXmlData
            Return MyBase.Channel.EndGetBuildingsXmlData(result)
        End Function
        
        ''' <summary>
        ''' A one-parameter operation, so the argument array has a single element and pid is read
        ''' from index 0.
        ''' </summary>
        Private Function OnBeginGetBuildingsXmlData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetBuildingsXmlData(pid, callback, asyncState)
        End Function
        
        Private Function OnEndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As Object()
            ' The reply is wrapped as the only element of the Results array.
            ' GetBuildingsXmlDataCompletedEventArgs receives that array in the completed handler,
            ' so the reply sits at index 0.
            Dim retVal As String = Me.EndGetBuildingsXmlData(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetBuildingsXmlDataCompleted(ByVal state As Object)
            If (Not (Me.GetBuildingsXmlDataCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Results is passed through together with Error, Cancelled and UserState. When the
                ' call failed, there is no reply string, so handlers should read Error first.
                RaiseEvent GetBuildingsXmlDataCompleted(Me, New GetBuildingsXmlDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetBuildingsXmlDataAsync(ByVal pid As Integer)
            Me.GetBuildingsXmlDataAsync(pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' For example, GetBuildingsXmlDataAsync(7, tag) packs {7}, and OnBeginGetBuildingsXmlData
        ''' reads 7 back from index 0. OnEndGetBuildingsXmlData then returns {reply}, and the
        ''' GetBuildingsXmlDataCompleted event carries that array with UserState equal to tag.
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
            Me.InvokeAsync(Me.onBeginGetBuildingsXmlDataDelegate, New Object() {pid}, Me.onEndGetBuildingsXmlDataDelegate, Me.onGetBuildingsXmlDataCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the integer-keyed operations, UID and pid are strings here. They are sent as
        ''' given, with no conversion or validation on the client.
        ''' </summary>
        Public Function GetProjectXml(ByVal UID As String, ByVal pid As String) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetProjectXml
            Return MyBase.Channel.GetProjectXml(UID, pid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectXml(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetProjectXml
            Return MyBase.Channel.BeginGetProjectXml(UID, pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectXml(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetProjectXml
            Return MyBase.Channel.EndGetProjectXml(result)
        End Function
        
        Private Function OnBeginGetProjectXml(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' CType of a Nothing element yields Nothing, so a null UID or pid passes through to
            ' the request instead of failing here.
            Dim UID As String = CType(inValues(0),String)
            Dim pid As String = CType(inValues(1),String)
            Return Me.BeginGetProjectXml(UID, pid, callback, asyncState)
        End Function
        
        Private Function OnEndGetProjectXml(ByVal result As System.IAsyncResult) As Object()
            ' Same boxing as the other string replies: Results is a one-element array holding the
            ' reply string.
            Dim retVal As String = Me.EndGetProjectXml(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetProjectXmlCompleted(ByVal state As Object)
            ' Returns without raising anything when there are no subscribers, so an unobserved
            ' call's error is silently dropped.
            If (Not (Me.GetProjectXmlCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectXmlCompleted(Me, New GetProjectXmlCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Delegates to the three-argument overload with a null userState.
        ''' </summary>
        Public Sub GetProjectXmlAsync(ByVal UID As String, ByVal pid As String)
            Me.GetProjectXmlAsync(UID, pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both strings are packed as UID then pid, matching indices 0 and 1 in
        ''' OnBeginGetProjectXml.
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
            Me.InvokeAsync(Me.onBeginGetProjectXmlDelegate, New Object() {UID, pid}, Me.onEndGetProjectXmlDelegate, Me.onGetProjectXmlCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same shape as GetProjectXml: two string arguments are forwarded unchanged and the string
        ''' reply is returned unchanged.
        ''' </summary>
        Public Function GetXmlById(ByVal UID As String, ByVal pid As String) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetXmlById
            Return MyBase.Channel.GetXmlById(UID, pid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetXmlById(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetXmlById
            Return MyBase.Channel.BeginGetXmlById(UID, pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetXmlById(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetXmlById
            Return MyBase.Channel.EndGetXmlById(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is UID and index 1 is pid, the order GetXmlByIdAsync packs them in.
        ''' </summary>
        Private Function OnBeginGetXmlById(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim pid As String = CType(inValues(1),String)
            Return Me.BeginGetXmlById(UID, pid, callback, asyncState)
        End Function
        
        Private Function OnEndGetXmlById(ByVal result As System.IAsyncResult) As Object()
            ' The reply string becomes element 0 of Results for GetXmlByIdCompletedEventArgs.
            Dim retVal As String = Me.EndGetXmlById(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetXmlByIdCompleted(ByVal state As Object)
            If (Not (Me.GetXmlByIdCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetXmlByIdCompleted(Me, New GetXmlByIdCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetXmlByIdAsync(ByVal UID As String, ByVal pid As String)
            Me.GetXmlByIdAsync(UID, pid, Nothing)
        End Sub
        
        ''' <summary>
        ''' All three delegate fields for GetXmlById are independent of those for other operations,
        ''' so each operation's first async call initialises only its own set.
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
            Me.InvokeAsync(Me.onBeginGetXmlByIdDelegate, New Object() {UID, pid}, Me.onEndGetXmlByIdDelegate, Me.onGetXmlByIdCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards both integer keys in declared order, pid then bid. Swapping them at a call site
        ''' would still compile because both are Integer.
        ''' </summary>
        Public Function GetBuilding(ByVal pid As Integer, ByVal bid As Integer) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetBuilding
            Return MyBase.Channel.GetBuilding(pid, bid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetBuilding(ByVal pid As Integer, ByVal bid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetBuilding
            Return MyBase.Channel.BeginGetBuilding(pid, bid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetBuilding(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetBuilding
            Return MyBase.Channel.EndGetBuilding(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is pid and index 1 is bid, the order GetBuildingAsync packs them in.
        ''' </summary>
        Private Function OnBeginGetBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Dim bid As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetBuilding(pid, bid, callback, asyncState)
        End Function
        
        Private Function OnEndGetBuilding(ByVal result As System.IAsyncResult) As Object()
            ' A reply of "x" becomes Results = {"x"} for GetBuildingCompletedEventArgs.
            Dim retVal As String = Me.EndGetBuilding(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetBuildingCompleted(ByVal state As Object)
            If (Not (Me.GetBuildingCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetBuildingCompleted(Me, New GetBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetBuildingAsync(ByVal pid As Integer, ByVal bid As Integer)
            Me.GetBuildingAsync(pid, bid, Nothing)
        End Sub
        
        ''' <summary>
        ''' For example, GetBuildingAsync(3, 12) packs {3, 12}, and OnBeginGetBuilding calls
        ''' BeginGetBuilding(3, 12, ...). The reply then reaches GetBuildingCompleted handlers with
        ''' UserState Nothing when the two-argument overload was used.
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
            Me.InvokeAsync(Me.onBeginGetBuildingDelegate, New Object() {pid, bid}, Me.onEndGetBuildingDelegate, Me.onGetBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Single integer key forwarded to the service, with the string reply returned unchanged.
        ''' </summary>
        Public Function GetCampus(ByVal pid As Integer) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetCampus
            Return MyBase.Channel.GetCampus(pid)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetCampus(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetCampus
            Return MyBase.Channel.BeginGetCampus(pid, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetCampus(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetCampus
            Return MyBase.Channel.EndGetCampus(result)
        End Function
        
        Private Function OnBeginGetCampus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' pid is read from index 0 of the one-element array packed by GetCampusAsync.
            Dim pid As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetCampus(pid, callback, asyncState)
        End Function
        
        Private Function OnEndGetCampus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetCampus(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetCampusCompleted(ByVal state As Object)
            If (Not (Me.GetCampusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Raised only when at least one handler is attached; the reply, if any, is at
                ' index 0 of Results.
                RaiseEvent GetCampusCompleted(Me, New GetCampusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetCampusAsync(ByVal pid As Integer)
            Me.GetCampusAsync(pid, Nothing)
        End Sub
        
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
            Me.InvokeAsync(Me.onBeginGetCampusDelegate, New Object() {pid}, Me.onEndGetCampusDelegate, Me.onGetCampusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards pid and MapID in that order; both are Integer, so their order is kept only by
        ''' position.
        ''' </summary>
        Public Function GetFloor(ByVal pid As Integer, ByVal MapID As Integer) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetFloor
            Return MyBase.Channel.GetFloor(pid, MapID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetFloor(ByVal pid As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetFloor
            Return MyBase.Channel.BeginGetFloor(pid, MapID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetFloor(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetFloor
            Return MyBase.Channel.EndGetFloor(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is pid and index 1 is MapID, matching the array built in GetFloorAsync.
        ''' </summary>
        Private Function OnBeginGetFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim pid As Integer = CType(inValues(0),Integer)
            Dim MapID As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetFloor(pid, MapID, callback, asyncState)
        End Function
        
        Private Function OnEndGetFloor(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetFloor(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetFloorCompleted(ByVal state As Object)
            If (Not (Me.GetFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Passes the Results array from OnEndGetFloor unchanged to
                ' GetFloorCompletedEventArgs.
                RaiseEvent GetFloorCompleted(Me, New GetFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetFloorAsync(ByVal pid As Integer, ByVal MapID As Integer)
            Me.GetFloorAsync(pid, MapID, Nothing)
        End Sub
        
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
            Me.InvokeAsync(Me.onBeginGetFloorDelegate, New Object() {pid, MapID}, Me.onEndGetFloorDelegate, Me.onGetFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' The reply is an Integer, so a failed call cannot show up as a null result. Failure
        ''' appears only as an exception here, or as Error in the async form.
        ''' </summary>
        Public Function GetMaxMapsEx(ByVal PID As Integer) As Integer Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetMaxMapsEx
            Return MyBase.Channel.GetMaxMapsEx(PID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMaxMapsEx(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetMaxMapsEx
            Return MyBase.Channel.BeginGetMaxMapsEx(PID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Integer Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetMaxMapsEx
            Return MyBase.Channel.EndGetMaxMapsEx(result)
        End Function
        
        Private Function OnBeginGetMaxMapsEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetMaxMapsEx(PID, callback, asyncState)
        End Function
        
        Private Function OnEndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Object()
            ' The Integer is boxed into the array, so a reply of 5 becomes Results = {5} for
            ' GetMaxMapsExCompletedEventArgs.
            Dim retVal As Integer = Me.EndGetMaxMapsEx(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetMaxMapsExCompleted(ByVal state As Object)
            If (Not (Me.GetMaxMapsExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMaxMapsExCompleted(Me, New GetMaxMapsExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetMaxMapsExAsync(ByVal PID As Integer)
            Me.GetMaxMapsExAsync(PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' PID is the only argument, so the packed array is {PID} and OnBeginGetMaxMapsEx reads it
        ''' from index 0.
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
            Me.InvokeAsync(Me.onBeginGetMaxMapsExDelegate, New Object() {PID}, Me.onEndGetMaxMapsExDelegate, Me.onGetMaxMapsExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes an integer UID and returns the service's string reply as is.
        ''' </summary>
        Public Function GetUserName(ByVal UID As Integer) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetUserName
            Return MyBase.Channel.GetUserName(UID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetUserName(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetUserName
            Return MyBase.Channel.BeginGetUserName(UID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetUserName(ByVal result As System.IAsyncResult) As String Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetUserName
            Return MyBase.Channel.EndGetUserName(result)
        End Function
        
        Private Function OnBeginGetUserName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetUserName(UID, callback, asyncState)
        End Function
        
        Private Function OnEndGetUserName(ByVal result As System.IAsyncResult) As Object()
            ' The reply string is placed at index 0 of Results for GetUserNameCompletedEventArgs.
            Dim retVal As String = Me.EndGetUserName(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetUserNameCompleted(ByVal state As Object)
            If (Not (Me.GetUserNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetUserNameCompleted(Me, New GetUserNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetUserNameAsync(ByVal UID As Integer)
            Me.GetUserNameAsync(UID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Delegates are cached on first call like the other operations; userState reaches
        ''' GetUserNameCompleted handlers unchanged.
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
            Me.InvokeAsync(Me.onBeginGetUserNameDelegate, New Object() {UID}, Me.onEndGetUserNameDelegate, Me.onGetUserNameCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns a String array; its length and contents are whatever the service sends back.
        ''' </summary>
        Public Function GetProjectsEx(ByVal UID As String) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetProjectsEx
            Return MyBase.Channel.GetProjectsEx(UID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectsEx(ByVal UID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetProjectsEx
            Return MyBase.Channel.BeginGetProjectsEx(UID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectsEx(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetProjectsEx
            Return MyBase.Channel.EndGetProjectsEx(result)
        End Function
        
        Private Function OnBeginGetProjectsEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Return Me.BeginGetProjectsEx(UID, callback, asyncState)
        End Function
        
        Private Function OnEndGetProjectsEx(ByVal result As System.IAsyncResult) As Object()
            ' The whole array becomes one element, not one element per string. A reply of three
            ' strings gives Results of length 1, whose element 0 is the String() of length 3.
            Dim retVal() As String = Me.EndGetProjectsEx(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetProjectsExCompleted(ByVal state As Object)
            If (Not (Me.GetProjectsExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' GetProjectsExCompletedEventArgs receives the one-element Results array and must
                ' read index 0 to get the String().
                RaiseEvent GetProjectsExCompleted(Me, New GetProjectsExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub GetProjectsExAsync(ByVal UID As String)
            Me.GetProjectsExAsync(UID, Nothing)
        End Sub
        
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
            ' MyBase.InvokeAsync calls the ClientBase implementation directly, while the other
            ' operations use Me.InvokeAsync. Both reach the same method unless this class declares
            ' its own InvokeAsync.
            MyBase.InvokeAsync(Me.onBeginGetProjectsExDelegate, New Object() {UID}, Me.onEndGetProjectsExDelegate, Me.onGetProjectsExCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Both arguments are sent as strings as given. uPIDList travels as a single string, so any
        ''' list format inside it is agreed between the caller and the service, not checked here.
        ''' </summary>
        Public Function GetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetProjectsByUser
            Return MyBase.Channel.GetProjectsByUser(UserID, uPIDList)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetProjectsByUser
            ' Only starts the request; EndGetProjectsByUser must be called with the returned
            ' IAsyncResult to obtain the String array.
            Return MyBase.Channel.BeginGetProjectsByUser(UserID, uPIDList, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetProjectsByUser
            Return MyBase.Channel.EndGetProjectsByUser(result)
        End Function

        ''' <summary>
        ''' Offered as a blocking call and a Begin/End pair; the String array reply is returned as
        ''' received.
        ''' </summary>
        Public Function GetAllProjectsByUser(ByVal UserID As String) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetAllProjectsByUser
            Return MyBase.Channel.GetAllProjectsByUser(UserID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetAllProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetAllProjectsByUser
            Return MyBase.Channel.BeginGetAllProjectsByUser(UserID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetAllProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetAllProjectsByUser
            Return MyBase.Channel.EndGetAllProjectsByUser(result)
        End Function

        ''' <summary>
        ''' Same shape as GetAllProjectsByUser: one string argument forwarded and the String array
        ''' reply returned unchanged.
        ''' </summary>
        Public Function GetSharedProjectsByUser(ByVal UserID As String) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetSharedProjectsByUser
            Return MyBase.Channel.GetSharedProjectsByUser(UserID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetSharedProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetSharedProjectsByUser
            Return MyBase.Channel.BeginGetSharedProjectsByUser(UserID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the reply is in and rethrows any fault raised while the request was
        ''' outstanding.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetSharedProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetSharedProjectsByUser
            Return MyBase.Channel.EndGetSharedProjectsByUser(result)
        End Function

        ''' <summary>
        ''' Sends PID, LockedBy and DoLock in one request and returns the service's Boolean. The
        ''' client does not inspect the result, so callers must test it themselves.
        ''' </summary>
        Public Function UpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.UpdateProjectLockedStatus
            Return MyBase.Channel.UpdateProjectLockedStatus(PID, LockedBy, DoLock)
        End Function
        
        ''' <summary>
        ''' Starts the lock update only; the Boolean outcome is available from
        ''' EndUpdateProjectLockedStatus.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateProjectLockedStatus
            Return MyBase.Channel.BeginUpdateProjectLockedStatus(PID, LockedBy, DoLock, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateProjectLockedStatus(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateProjectLockedStatus
            Return MyBase.Channel.EndUpdateProjectLockedStatus(result)
        End Function

        ''' <summary>
        ''' Takes no arguments; the channel sends an empty request and returns the String array
        ''' reply.
        ''' </summary>
        Public Function GetAllUsers() As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetAllUsers
            Return MyBase.Channel.GetAllUsers()
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetAllUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetAllUsers
            Return MyBase.Channel.BeginGetAllUsers(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call started by BeginGetAllUsers and returns its String array, or throws
        ''' if the call failed.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetAllUsers(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetAllUsers
            Return MyBase.Channel.EndGetAllUsers(result)
        End Function
        
    End Class
    
End Namespace
