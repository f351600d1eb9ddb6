' Acts as a client-side proxy for a SOAP service, forwarding each operation to the channel that
' the System.ServiceModel ClientBase base class manages. Each operation is offered in up to three
' styles: a blocking call, a Begin/End pair following the IAsyncResult pattern, and an Async
' method that raises a Completed event. The Async style is built from three private helpers per
' operation (begin, end and completed). Their delegates are created on first use, kept in fields
' and handed to the base class's InvokeAsync, which runs begin, then end, then completed in that
' order. Overloads that take no request object build an empty request, call through the interface
' implementation and unwrap the result field of the response.
Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        ''' <summary>
        ''' Completion events for the event-based calls. VB exposes each event's handler list
        ''' through a hidden field named after the event with an Event suffix, and the completed
        ''' helpers test that field before raising the event.
        ''' </summary>
        Public Event GetProjectXmlCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetProjectXmlCompletedEventArgs)
        
        Public Event GetXmlByIdCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetXmlByIdCompletedEventArgs)
        
        Public Event GetBuildingCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetBuildingCompletedEventArgs)
        
        Public Event GetCampusCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetCampusCompletedEventArgs)
        
        Public Event GetFloorCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetFloorCompletedEventArgs)
        
        Public Event GetMaxMapsExCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetMaxMapsExCompletedEventArgs)
        
        Public Event GetUserNameCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetUserNameCompletedEventArgs)
        
        Public Event GetProjectsExCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetProjectsExCompletedEventArgs)
        
        Public Event GetProjectsByUserCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetProjectsByUserCompletedEventArgs)
        
        Public Event GetAllProjectsByUserCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetAllProjectsByUserCompletedEventArgs)
        
        Public Event GetSharedProjectsByUserCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetSharedProjectsByUserCompletedEventArgs)
        
        Public Event UpdateProjectLockedStatusCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.UpdateProjectLockedStatusCompletedEventArgs)
        
        Public Event GetAllUsersCompleted As System.EventHandler(Of SynoRia.RENTETORWebService.GetAllUsersCompletedEventArgs)
        
        ''' <summary>
        ''' Implements the interface member by handing the message-contract request straight to the
        ''' channel. The EditorBrowsable setting keeps it out of default IntelliSense lists, so
        ''' callers see the simpler overload first.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function IsUserIpAllowed_Test(ByVal request As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest) As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.IsUserIpAllowed_Test
            Return MyBase.Channel.IsUserIpAllowed_Test(request)
        End Function
        
        ''' <summary>
        ''' Convenience overload for an operation that takes no arguments: it sends an empty request
        ''' and gives the caller the response's jagged string array directly.
        ''' </summary>
        Public Function IsUserIpAllowed_Test() As String()()
            Dim inValue As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest = New SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest()
            ' Calls through the interface so the request reaches the implementing member, which is
            ' the one that talks to the channel.
            Dim retVal As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).IsUserIpAllowed_Test(inValue)
            Return retVal.IsUserIpAllowed_TestResult
        End Function
        
        ''' <summary>
        ''' Starts the call without blocking. The callback runs when the reply arrives, and
        ''' asyncState comes back on the returned IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginIsUserIpAllowed_Test(ByVal request As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginIsUserIpAllowed_Test
            Return MyBase.Channel.BeginIsUserIpAllowed_Test(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Begin overload without a request object, pairing with the parameterless synchronous
        ''' form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginIsUserIpAllowed_Test(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest = New SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest()
            Return CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).BeginIsUserIpAllowed_Test(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Named differently from the public End method below because VB cannot overload two
        ''' methods that differ only in return type. The Implements clause still binds it to the
        ''' interface's End member, which returns the raw response wrapper.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_ManagerApiSoap_EndIsUserIpAllowed_Test(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndIsUserIpAllowed_Test
            Return MyBase.Channel.EndIsUserIpAllowed_Test(result)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult returned by a Begin call on this client. It waits for the
        ''' reply, rethrows any failure raised during the call, then unwraps the result array.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndIsUserIpAllowed_Test(ByVal result As System.IAsyncResult) As String()()
            Dim retVal As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).EndIsUserIpAllowed_Test(result)
            Return retVal.IsUserIpAllowed_TestResult
        End Function
        
        ''' <summary>
        ''' Adapter matching the begin-delegate shape that InvokeAsync expects. inValues is ignored
        ''' because this operation has no inputs, which is why the Async method passes Nothing for
        ''' it.
        ''' </summary>
        Private Function OnBeginIsUserIpAllowed_Test(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginIsUserIpAllowed_Test(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the result into a one-element array. InvokeAsync hands that array to the completed
        ''' helper as e.Results, so the result sits at index 0.
        ''' </summary>
        Private Function OnEndIsUserIpAllowed_Test(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String()() = Me.EndIsUserIpAllowed_Test(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs with the InvokeAsync completion args as state and builds no event args when no
        ''' handler is attached. Results, Error, Cancelled and UserState are passed on unchanged, so
        ''' a failed call raises the event with Error set instead of throwing.
        ''' </summary>
        Private Sub OnIsUserIpAllowed_TestCompleted(ByVal state As Object)
            If (Not (Me.IsUserIpAllowed_TestCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent IsUserIpAllowed_TestCompleted(Me, New SynoRia.RENTETORWebService.IsUserIpAllowed_TestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with no user state, so handlers see Nothing for UserState.
        ''' </summary>
        Public Overloads Sub IsUserIpAllowed_TestAsync()
            Me.IsUserIpAllowed_TestAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Delegates are created once per client and reused on later calls. InvokeAsync runs begin,
        ''' then end when the reply arrives, then completed through the AsyncOperation it created at
        ''' the start, so handlers run on the synchronization context that was current when the call
        ''' began. userState lets a caller tell apart several calls that are in flight at once.
        ''' </summary>
        Public Overloads Sub IsUserIpAllowed_TestAsync(ByVal userState As Object)
            If (Me.onBeginIsUserIpAllowed_TestDelegate Is Nothing) Then
                Me.onBeginIsUserIpAllowed_TestDelegate = AddressOf Me.OnBeginIsUserIpAllowed_Test
            End If
            If (Me.onEndIsUserIpAllowed_TestDelegate Is Nothing) Then
                Me.onEndIsUserIpAllowed_TestDelegate = AddressOf Me.OnEndIsUserIpAllowed_Test
            End If
            If (Me.onIsUserIpAllowed_TestCompletedDelegate Is Nothing) Then
                Me.onIsUserIpAllowed_TestCompletedDelegate = AddressOf Me.OnIsUserIpAllowed_TestCompleted
            End If
            Me.InvokeAsync(Me.onBeginIsUserIpAllowed_TestDelegate, Nothing, Me.onEndIsUserIpAllowed_TestDelegate, Me.onIsUserIpAllowed_TestCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking call that returns once the channel call finishes. The operation returns no
        ''' value, so only an exception signals failure.
        ''' </summary>
        Public Sub PushMessage(ByVal message As String) Implements SynoRia.RENTETORWebService.ManagerApiSoap.PushMessage
            MyBase.Channel.PushMessage(message)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushMessage(ByVal message As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginPushMessage
            Return MyBase.Channel.BeginPushMessage(message, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushMessage(ByVal result As System.IAsyncResult) Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndPushMessage
            MyBase.Channel.EndPushMessage(result)
        End Sub
        
        ''' <summary>
        ''' Reads the message back from inValues(0), so the Async method must pack it at the same
        ''' index. For example, PushMessageAsync("hi") sends {"hi"} and this line gets "hi".
        ''' </summary>
        Private Function OnBeginPushMessage(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim message As String = CType(inValues(0),String)
            Return Me.BeginPushMessage(message, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing because the operation has no result, so e.Results is Nothing for this
        ''' call.
        ''' </summary>
        Private Function OnEndPushMessage(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushMessage(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Void operations use the plain AsyncCompletedEventArgs, which carries only the error, the
        ''' cancellation flag and the user state.
        ''' </summary>
        Private Sub OnPushMessageCompleted(ByVal state As Object)
            If (Not (Me.PushMessageCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent PushMessageCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub PushMessageAsync(ByVal message As String)
            Me.PushMessageAsync(message, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same delegate caching and InvokeAsync sequence as the other Async methods,
        ''' with the message wrapped in a one-element array as inValues.
        ''' </summary>
        Public Overloads Sub PushMessageAsync(ByVal message As String, ByVal userState As Object)
            If (Me.onBeginPushMessageDelegate Is Nothing) Then
                Me.onBeginPushMessageDelegate = AddressOf Me.OnBeginPushMessage
            End If
            If (Me.onEndPushMessageDelegate Is Nothing) Then
                Me.onEndPushMessageDelegate = AddressOf Me.OnEndPushMessage
            End If
            If (Me.onPushMessageCompletedDelegate Is Nothing) Then
                Me.onPushMessageCompletedDelegate = AddressOf Me.OnPushMessageCompleted
            End If
            Me.InvokeAsync(Me.onBeginPushMessageDelegate, New Object() {message}, Me.onEndPushMessageDelegate, Me.onPushMessageCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes no arguments and returns nothing, so only an exception signals failure.
        ''' </summary>
        Public Sub RequestLoggedInUsers() Implements SynoRia.RENTETORWebService.ManagerApiSoap.RequestLoggedInUsers
            MyBase.Channel.RequestLoggedInUsers()
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginRequestLoggedInUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginRequestLoggedInUsers
            Return MyBase.Channel.BeginRequestLoggedInUsers(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndRequestLoggedInUsers(ByVal result As System.IAsyncResult) Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndRequestLoggedInUsers
            MyBase.Channel.EndRequestLoggedInUsers(result)
        End Sub
        
        ''' <summary>
        ''' Ignores inValues since the operation has no inputs; the Async method passes Nothing for
        ''' them.
        ''' </summary>
        Private Function OnBeginRequestLoggedInUsers(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginRequestLoggedInUsers(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call on the channel, so any failure is raised here and captured by
        ''' InvokeAsync into the completed args' Error.
        ''' </summary>
        Private Function OnEndRequestLoggedInUsers(ByVal result As System.IAsyncResult) As Object()
            Me.EndRequestLoggedInUsers(result)
            Return Nothing
        End Function
        
        Private Sub OnRequestLoggedInUsersCompleted(ByVal state As Object)
            If (Not (Me.RequestLoggedInUsersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent RequestLoggedInUsersCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub RequestLoggedInUsersAsync()
            Me.RequestLoggedInUsersAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same three-delegate pattern. The delegate fields belong to one operation
        ''' each, so each operation caches its own helpers.
        ''' </summary>
        Public Overloads Sub RequestLoggedInUsersAsync(ByVal userState As Object)
            If (Me.onBeginRequestLoggedInUsersDelegate Is Nothing) Then
                Me.onBeginRequestLoggedInUsersDelegate = AddressOf Me.OnBeginRequestLoggedInUsers
            End If
            If (Me.onEndRequestLoggedInUsersDelegate Is Nothing) Then
                Me.onEndRequestLoggedInUsersDelegate = AddressOf Me.OnEndRequestLoggedInUsers
            End If
            If (Me.onRequestLoggedInUsersCompletedDelegate Is Nothing) Then
                Me.onRequestLoggedInUsersCompletedDelegate = AddressOf Me.OnRequestLoggedInUsersCompleted
            End If
            Me.InvokeAsync(Me.onBeginRequestLoggedInUsersDelegate, Nothing, Me.onEndRequestLoggedInUsersDelegate, Me.onRequestLoggedInUsersCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends both values as separate operation parameters rather than in a request wrapper,
        ''' unlike the IsUserIpAllowed_Test members.
        ''' </summary>
        Public Sub PushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean) Implements SynoRia.RENTETORWebService.ManagerApiSoap.PushLoggedInUser
            MyBase.Channel.PushLoggedInUser(UserID, IsLoggedIn)
        End Sub
        
        ''' <summary>
        ''' Asynchronous counterpart of PushLoggedInUser. The returned IAsyncResult must be passed
        ''' to an End call for the call to complete and for failures to be observed.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginPushLoggedInUser
            Return MyBase.Channel.BeginPushLoggedInUser(UserID, IsLoggedIn, callback, asyncState)
        End Function
        
    End Class
    
End Namespace
