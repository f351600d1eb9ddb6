' Implements the client side of a SOAP service contract on top of WCF's ClientBase, exposing each
' operation as a blocking call and a Begin/End pair, and most of them also as an event-based Async
' method. The blocking and Begin/End members forward straight to the base class's Channel. The
' Async methods create three delegates per operation on first use, cache them in instance fields,
' and hand them with the boxed arguments to InvokeAsync. InvokeAsync then calls the OnBegin
' adapter to unpack the arguments and start the call, and the OnEnd adapter to wrap the reply in
' an object array. Finally it calls the OnCompleted handler, which raises the matching Completed
' event. Operations with no return value make OnEnd return Nothing and raise plain
' AsyncCompletedEventArgs.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' InvokeAsync calls this after OnEndUpdateProjectLockedStatus has finished. It posts the
        ''' call to the SynchronizationContext that was current when UpdateProjectLockedStatusAsync
        ''' started, so a handler started from a UI thread runs on that thread.
        ''' </summary>
        Private Sub OnUpdateProjectLockedStatusCompleted(ByVal state As Object)
            ' UpdateProjectLockedStatusCompletedEvent is the hidden backing field VB creates for
            ' the event. It is Nothing while no handler is attached, and then the outcome is
            ' dropped without notice, including any error the End call raised.
            If (Not (Me.UpdateProjectLockedStatusCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes its own InvokeAsyncCompletedEventArgs as state; Option Strict
                ' requires the explicit CType to reach Results, Error, Cancelled and UserState.
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' The exception from the End call arrives in e.Error rather than being thrown.
                ' Handlers should check Error and Cancelled before they use the result.
                RaiseEvent UpdateProjectLockedStatusCompleted(Me, New UpdateProjectLockedStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateProjectLockedStatusAsync(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean)
            ' Passing Nothing as userState means handlers cannot tell overlapping calls of this
            ' operation apart by UserState.
            Me.UpdateProjectLockedStatusAsync(PID, LockedBy, DoLock, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateProjectLockedStatusAsync(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean, ByVal userState As Object)
            ' Each delegate is built only once per client instance and then reused, so repeated
            ' Async calls do not allocate new delegates.
            If (Me.onBeginUpdateProjectLockedStatusDelegate Is Nothing) Then
                Me.onBeginUpdateProjectLockedStatusDelegate = AddressOf Me.OnBeginUpdateProjectLockedStatus
            End If
            ' The end delegate is what turns the typed reply into the object array that
            ' InvokeAsync stores in Results.
            If (Me.onEndUpdateProjectLockedStatusDelegate Is Nothing) Then
                Me.onEndUpdateProjectLockedStatusDelegate = AddressOf Me.OnEndUpdateProjectLockedStatus
            End If
            ' The completed delegate is the SendOrPostCallback that InvokeAsync posts when the
            ' operation finishes or fails.
            If (Me.onUpdateProjectLockedStatusCompletedDelegate Is Nothing) Then
                Me.onUpdateProjectLockedStatusCompletedDelegate = AddressOf Me.OnUpdateProjectLockedStatusCompleted
            End If
            ' InvokeAsync hands this array unchanged to the begin delegate as inValues, so the
            ' adapter it points at must read PID, LockedBy and DoLock from the same positions. For
            ' example, ("P7", "userA", True) arrives as inValues(0)="P7", inValues(1)="userA",
            ' inValues(2)=True.
            MyBase.InvokeAsync(Me.onBeginUpdateProjectLockedStatusDelegate, New Object() {PID, LockedBy, DoLock}, Me.onEndUpdateProjectLockedStatusDelegate, Me.onUpdateProjectLockedStatusCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function GetAllUsers() As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetAllUsers
            ' The calling thread is held until the reply arrives. Faults and communication
            ' failures surface here as exceptions, not through GetAllUsersCompleted.
            Return MyBase.Channel.GetAllUsers
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetAllUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetAllUsers
            ' The callback fires when the reply arrives. EndGetAllUsers must then be called with
            ' the same IAsyncResult to obtain the array or the exception.
            Return MyBase.Channel.BeginGetAllUsers(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetAllUsers(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetAllUsers
            ' Any fault from the service is rethrown here. The event-based path depends on this so
            ' that InvokeAsync can capture the exception into Error.
            Return MyBase.Channel.EndGetAllUsers(result)
        End Function
        
        ''' <summary>
        ''' inValues is not read because the operation takes no arguments, and GetAllUsersAsync
        ''' passes Nothing for it.
        ''' </summary>
        Private Function OnBeginGetAllUsers(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetAllUsers(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' InvokeAsync expects the results as an object array, so the whole string array becomes
        ''' its single element. A reply of {"a","b"} gives Results = {{"a","b"}}, with a length of 1
        ''' and not 2.
        ''' </summary>
        Private Function OnEndGetAllUsers(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndGetAllUsers(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Follows the same shape as the lock-status handler. The typed
        ''' GetAllUsersCompletedEventArgs receives the one-element Results array built by
        ''' OnEndGetAllUsers.
        ''' </summary>
        Private Sub OnGetAllUsersCompleted(ByVal state As Object)
            If (Not (Me.GetAllUsersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetAllUsersCompleted(Me, New GetAllUsersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetAllUsersAsync()
            ' Delegates to the full overload with no user state.
            Me.GetAllUsersAsync(CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetAllUsersAsync(ByVal userState As Object)
            ' The begin delegate is cached on first use, like the other operations' delegates.
            If (Me.onBeginGetAllUsersDelegate Is Nothing) Then
                Me.onBeginGetAllUsersDelegate = AddressOf Me.OnBeginGetAllUsers
            End If
            If (Me.onEndGetAllUsersDelegate Is Nothing) Then
                Me.onEndGetAllUsersDelegate = AddressOf Me.OnEndGetAllUsers
            End If
            If (Me.onGetAllUsersCompletedDelegate Is Nothing) Then
                Me.onGetAllUsersCompletedDelegate = AddressOf Me.OnGetAllUsersCompleted
            End If
            ' The argument array is Nothing because the operation has no parameters, and
            ' OnBeginGetAllUsers never reads it.
            MyBase.InvokeAsync(Me.onBeginGetAllUsersDelegate, Nothing, Me.onEndGetAllUsersDelegate, Me.onGetAllUsersCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function CreateProjectBackUp(ByVal UID As Integer, ByVal PID As Integer) As Object Implements TalroTia.RENTETORWebService.RENTETORSoap.CreateProjectBackUp
            ' The reply is typed only as Object. Its runtime type depends on what the serializer
            ' produced, so callers must cast it themselves.
            Return MyBase.Channel.CreateProjectBackUp(UID, PID)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginCreateProjectBackUp(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginCreateProjectBackUp
            ' UID and PID go through to the channel unchanged, followed by the standard callback
            ' and state pair.
            Return MyBase.Channel.BeginCreateProjectBackUp(UID, PID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndCreateProjectBackUp(ByVal result As System.IAsyncResult) As Object Implements TalroTia.RENTETORWebService.RENTETORSoap.EndCreateProjectBackUp
            ' This call blocks until the reply arrives if it is made before the operation has
            ' completed.
            Return MyBase.Channel.EndCreateProjectBackUp(result)
        End Function
        
        ''' <summary>
        ''' InvokeAsync hands back the array that CreateProjectBackUpAsync built, in the same order.
        ''' </summary>
        Private Function OnBeginCreateProjectBackUp(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' CType unboxes the Integer boxed at index 0. Under Option Strict the explicit
            ' conversion is required.
            Dim UID As Integer = CType(inValues(0),Integer)
            ' Both ids are Integer, so swapping the indexes here or in the Async method would send
            ' PID as UID with no error at all.
            Dim PID As Integer = CType(inValues(1),Integer)
            Return Me.BeginCreateProjectBackUp(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The reply is wrapped even when it is Nothing, so Results always has one element for this
        ''' operation and Results(0) may be Nothing.
        ''' </summary>
        Private Function OnEndCreateProjectBackUp(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Object = Me.EndCreateProjectBackUp(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs on the captured context once OnEndCreateProjectBackUp has finished or thrown.
        ''' </summary>
        Private Sub OnCreateProjectBackUpCompleted(ByVal state As Object)
            If (Not (Me.CreateProjectBackUpCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' A failure in EndCreateProjectBackUp reaches handlers through e.Error, and in
                ' that case Results is not filled.
                RaiseEvent CreateProjectBackUpCompleted(Me, New CreateProjectBackUpCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateProjectBackUpAsync(ByVal UID As Integer, ByVal PID As Integer)
            ' Delegates to the full overload with no user state.
            Me.CreateProjectBackUpAsync(UID, PID, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateProjectBackUpAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginCreateProjectBackUpDelegate Is Nothing) Then
                Me.onBeginCreateProjectBackUpDelegate = AddressOf Me.OnBeginCreateProjectBackUp
            End If
            If (Me.onEndCreateProjectBackUpDelegate Is Nothing) Then
                Me.onEndCreateProjectBackUpDelegate = AddressOf Me.OnEndCreateProjectBackUp
            End If
            If (Me.onCreateProjectBackUpCompletedDelegate Is Nothing) Then
                Me.onCreateProjectBackUpCompletedDelegate = AddressOf Me.OnCreateProjectBackUpCompleted
            End If
            ' For example, CreateProjectBackUpAsync(3, 9) builds {3, 9}.
            ' OnBeginCreateProjectBackUp then reads UID=3 from index 0 and PID=9 from index 1.
            MyBase.InvokeAsync(Me.onBeginCreateProjectBackUpDelegate, New Object() {UID, PID}, Me.onEndCreateProjectBackUpDelegate, Me.onCreateProjectBackUpCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub PushMessage(ByVal message As String) Implements TalroTia.RENTETORWebService.RENTETORSoap.PushMessage
            ' No value comes back, and any exception from the channel call reaches the caller
            ' directly.
            MyBase.Channel.PushMessage(message)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushMessage(ByVal message As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginPushMessage
            ' The message string is passed through as given, and Nothing is not replaced with an
            ' empty string.
            Return MyBase.Channel.BeginPushMessage(message, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushMessage(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndPushMessage
            ' Calling this is still required: it completes the call and rethrows any failure.
            MyBase.Channel.EndPushMessage(result)
        End Sub
        
        Private Function OnBeginPushMessage(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' A Nothing entry casts to a Nothing String without error and is sent as is.
            Dim message As String = CType(inValues(0),String)
            Return Me.BeginPushMessage(message, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Calling EndPushMessage lets InvokeAsync capture failures into Error even though there is
        ''' no result to return.
        ''' </summary>
        Private Function OnEndPushMessage(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushMessage(result)
            ' Nothing is returned instead of an empty array, so e.Results is Nothing for this
            ' operation, and OnPushMessageCompleted never reads it.
            Return Nothing
        End Function
        
        Private Sub OnPushMessageCompleted(ByVal state As Object)
            If (Not (Me.PushMessageCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs is enough because the operation has no result.
                ' Handlers receive only Error, Cancelled and UserState.
                RaiseEvent PushMessageCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PushMessageAsync(ByVal message As String)
            ' Delegates to the full overload with no user state.
            Me.PushMessageAsync(message, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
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
            ' The single-element array places the message at index 0, which is where
            ' OnBeginPushMessage reads it from.
            MyBase.InvokeAsync(Me.onBeginPushMessageDelegate, New Object() {message}, Me.onEndPushMessageDelegate, Me.onPushMessageCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub RequestLoggedInUsers() Implements TalroTia.RENTETORWebService.RENTETORSoap.RequestLoggedInUsers
            ' The operation takes no arguments and returns nothing. Exceptions from the channel
            ' propagate to the caller.
            MyBase.Channel.RequestLoggedInUsers
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginRequestLoggedInUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginRequestLoggedInUsers
            ' Forwards to the channel's asynchronous begin call with the caller's callback and
            ' state.
            Return MyBase.Channel.BeginRequestLoggedInUsers(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndRequestLoggedInUsers(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndRequestLoggedInUsers
            ' Completes the call started by BeginRequestLoggedInUsers and rethrows any failure
            ' from it.
            MyBase.Channel.EndRequestLoggedInUsers(result)
        End Sub
        
        ''' <summary>
        ''' inValues is ignored, and RequestLoggedInUsersAsync passes Nothing for it.
        ''' </summary>
        Private Function OnBeginRequestLoggedInUsers(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginRequestLoggedInUsers(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Only completes the call and surfaces errors. With no reply to wrap, it returns Nothing
        ''' below.
        ''' </summary>
        Private Function OnEndRequestLoggedInUsers(ByVal result As System.IAsyncResult) As Object()
            Me.EndRequestLoggedInUsers(result)
            Return Nothing
        End Function
        
        Private Sub OnRequestLoggedInUsersCompleted(ByVal state As Object)
            If (Not (Me.RequestLoggedInUsersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Only error and cancellation information reaches handlers, because no Results
                ' exist for this operation.
                RaiseEvent RequestLoggedInUsersCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RequestLoggedInUsersAsync()
            ' Delegates to the full overload with no user state.
            Me.RequestLoggedInUsersAsync(CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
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
            ' No argument array is needed because the operation has no parameters.
            MyBase.InvokeAsync(Me.onBeginRequestLoggedInUsersDelegate, Nothing, Me.onEndRequestLoggedInUsersDelegate, Me.onRequestLoggedInUsersCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub PushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean) Implements TalroTia.RENTETORWebService.RENTETORSoap.PushLoggedInUser
            ' Both values are sent as given, and nothing checks UserID first.
            MyBase.Channel.PushLoggedInUser(UserID, IsLoggedIn)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginPushLoggedInUser
            ' UserID and IsLoggedIn go through to the channel unchanged.
            Return MyBase.Channel.BeginPushLoggedInUser(UserID, IsLoggedIn, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushLoggedInUser(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndPushLoggedInUser
            ' Completes the call and rethrows any failure from it.
            MyBase.Channel.EndPushLoggedInUser(result)
        End Sub
        
        Private Function OnBeginPushLoggedInUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Unboxes the UserID that PushLoggedInUserAsync placed at index 0.
            Dim UserID As Integer = CType(inValues(0),Integer)
            ' CType on an Object converts rather than only unboxes. If the two entries were
            ' swapped, a UserID of 5 would become True here, and True at index 0 would become a
            ' UserID of -1, with no exception either way.
            Dim IsLoggedIn As Boolean = CType(inValues(1),Boolean)
            ' Starts the channel call with the unpacked values.
            Return Me.BeginPushLoggedInUser(UserID, IsLoggedIn, callback, asyncState)
        End Function
        
        Private Function OnEndPushLoggedInUser(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushLoggedInUser(result)
            ' Returns Nothing because the operation yields no reply to wrap.
            Return Nothing
        End Function
        
        Private Sub OnPushLoggedInUserCompleted(ByVal state As Object)
            If (Not (Me.PushLoggedInUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Raises plain AsyncCompletedEventArgs, since this operation has no result.
                RaiseEvent PushLoggedInUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PushLoggedInUserAsync(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean)
            ' Delegates to the full overload with no user state.
            Me.PushLoggedInUserAsync(UserID, IsLoggedIn, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PushLoggedInUserAsync(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal userState As Object)
            If (Me.onBeginPushLoggedInUserDelegate Is Nothing) Then
                Me.onBeginPushLoggedInUserDelegate = AddressOf Me.OnBeginPushLoggedInUser
            End If
            If (Me.onEndPushLoggedInUserDelegate Is Nothing) Then
                Me.onEndPushLoggedInUserDelegate = AddressOf Me.OnEndPushLoggedInUser
            End If
            If (Me.onPushLoggedInUserCompletedDelegate Is Nothing) Then
                Me.onPushLoggedInUserCompletedDelegate = AddressOf Me.OnPushLoggedInUserCompleted
            End If
            ' The order {UserID, IsLoggedIn} must match the indexes that OnBeginPushLoggedInUser
            ' reads.
            MyBase.InvokeAsync(Me.onBeginPushLoggedInUserDelegate, New Object() {UserID, IsLoggedIn}, Me.onEndPushLoggedInUserDelegate, Me.onPushLoggedInUserCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function GetLatestPlotterVersion() As TalroTia.RENTETORWebService.PlotterVersion Implements TalroTia.RENTETORWebService.RENTETORSoap.GetLatestPlotterVersion
            ' Returns the PlotterVersion object that the channel builds from the reply.
            Return MyBase.Channel.GetLatestPlotterVersion
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetLatestPlotterVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetLatestPlotterVersion
            ' Forwards to the channel's asynchronous begin call with the caller's callback and
            ' state.
            Return MyBase.Channel.BeginGetLatestPlotterVersion(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.PlotterVersion Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetLatestPlotterVersion
            ' Completes the call and returns the PlotterVersion object or rethrows the failure.
            Return MyBase.Channel.EndGetLatestPlotterVersion(result)
        End Function
        
        Private Function OnBeginGetLatestPlotterVersion(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' inValues is ignored because the operation has no parameters.
            Return Me.BeginGetLatestPlotterVersion(callback, asyncState)
        End Function
        
        Private Function OnEndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.PlotterVersion = Me.EndGetLatestPlotterVersion(result)
            ' The PlotterVersion becomes element 0 of the Results array that
            ' GetLatestPlotterVersionCompletedEventArgs receives.
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetLatestPlotterVersionCompleted(ByVal state As Object)
            If (Not (Me.GetLatestPlotterVersionCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Wraps the one-element Results together with Error, Cancelled and UserState.
                RaiseEvent GetLatestPlotterVersionCompleted(Me, New GetLatestPlotterVersionCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLatestPlotterVersionAsync()
            ' Delegates to the full overload with no user state.
            Me.GetLatestPlotterVersionAsync(CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetLatestPlotterVersionAsync(ByVal userState As Object)
            If (Me.onBeginGetLatestPlotterVersionDelegate Is Nothing) Then
                Me.onBeginGetLatestPlotterVersionDelegate = AddressOf Me.OnBeginGetLatestPlotterVersion
            End If
            If (Me.onEndGetLatestPlotterVersionDelegate Is Nothing) Then
                Me.onEndGetLatestPlotterVersionDelegate = AddressOf Me.OnEndGetLatestPlotterVersion
            End If
            If (Me.onGetLatestPlotterVersionCompletedDelegate Is Nothing) Then
                Me.onGetLatestPlotterVersionCompletedDelegate = AddressOf Me.OnGetLatestPlotterVersionCompleted
            End If
            ' Passes Nothing as the argument array, which OnBeginGetLatestPlotterVersion never
            ' reads.
            MyBase.InvokeAsync(Me.onBeginGetLatestPlotterVersionDelegate, Nothing, Me.onEndGetLatestPlotterVersionDelegate, Me.onGetLatestPlotterVersionCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function GetProjectName(ByVal UID As String, ByVal PID As String) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetProjectName
            ' UID and PID are String here, while CreateProjectBackUp takes them as Integer. Under
            ' Option Strict, callers holding numbers must convert them first, for example 9 to
            ' "9".
            Return MyBase.Channel.GetProjectName(UID, PID)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectName(ByVal UID As String, ByVal PID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetProjectName
            ' Forwards both strings to the channel along with the callback and state.
            Return MyBase.Channel.BeginGetProjectName(UID, PID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectName(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetProjectName
            ' Completes the call and returns the name or rethrows the failure.
            Return MyBase.Channel.EndGetProjectName(result)
        End Function
        
        Private Function OnBeginGetProjectName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Unboxes UID from index 0. A Nothing entry becomes a Nothing String rather than
            ' failing.
            Dim UID As String = CType(inValues(0),String)
            ' Unboxes PID from index 1. Because both parameters are String, a swapped order would
            ' go unnoticed.
            Dim PID As String = CType(inValues(1),String)
            Return Me.BeginGetProjectName(UID, PID, callback, asyncState)
        End Function
        
        Private Function OnEndGetProjectName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetProjectName(result)
            ' The name is wrapped as element 0 of Results, even when it is Nothing.
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetProjectNameCompleted(ByVal state As Object)
            If (Not (Me.GetProjectNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Passes Results, Error, Cancelled and UserState to the typed
                ' GetProjectNameCompletedEventArgs.
                RaiseEvent GetProjectNameCompleted(Me, New GetProjectNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetProjectNameAsync(ByVal UID As String, ByVal PID As String)
            ' Delegates to the full overload with no user state.
            Me.GetProjectNameAsync(UID, PID, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetProjectNameAsync(ByVal UID As String, ByVal PID As String, ByVal userState As Object)
            If (Me.onBeginGetProjectNameDelegate Is Nothing) Then
                Me.onBeginGetProjectNameDelegate = AddressOf Me.OnBeginGetProjectName
            End If
            If (Me.onEndGetProjectNameDelegate Is Nothing) Then
                Me.onEndGetProjectNameDelegate = AddressOf Me.OnEndGetProjectName
            End If
            If (Me.onGetProjectNameCompletedDelegate Is Nothing) Then
                Me.onGetProjectNameCompletedDelegate = AddressOf Me.OnGetProjectNameCompleted
            End If
            ' For example, ("12", "40") builds {"12", "40"}, and OnBeginGetProjectName reads
            ' UID="12" and PID="40" from those positions.
            MyBase.InvokeAsync(Me.onBeginGetProjectNameDelegate, New Object() {UID, PID}, Me.onEndGetProjectNameDelegate, Me.onGetProjectNameCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function ConnectionTest() As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.ConnectionTest
            ' This returns the Boolean the service reports. If the endpoint cannot be reached, the
            ' channel throws a communication exception instead of returning False, so connectivity
            ' checks need to catch exceptions.
            Return MyBase.Channel.ConnectionTest
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginConnectionTest
            ' Forwards to the channel's asynchronous begin call with the caller's callback and
            ' state.
            Return MyBase.Channel.BeginConnectionTest(callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndConnectionTest
            ' Any failure to reach the service is rethrown here rather than turned into False.
            Return MyBase.Channel.EndConnectionTest(result)
        End Function
        
        Private Function OnBeginConnectionTest(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' inValues is ignored because the operation has no parameters.
            Return Me.BeginConnectionTest(callback, asyncState)
        End Function
        
        Private Function OnEndConnectionTest(ByVal result As System.IAsyncResult) As Object()
            ' The Boolean is boxed into element 0 of Results.
            Dim retVal As Boolean = Me.EndConnectionTest(result)
            ' Handlers read the Boolean from Results(0), and a True there means the service
            ' answered True.
            Return New Object() {retVal}
        End Function
        
        Private Sub OnConnectionTestCompleted(ByVal state As Object)
            If (Not (Me.ConnectionTestCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' On the event path, an unreachable service shows up as e.Error rather than as an
                ' exception.
                RaiseEvent ConnectionTestCompleted(Me, New ConnectionTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConnectionTestAsync()
            ' Delegates to the full overload with no user state.
            Me.ConnectionTestAsync(CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConnectionTestAsync(ByVal userState As Object)
            If (Me.onBeginConnectionTestDelegate Is Nothing) Then
                Me.onBeginConnectionTestDelegate = AddressOf Me.OnBeginConnectionTest
            End If
            If (Me.onEndConnectionTestDelegate Is Nothing) Then
                Me.onEndConnectionTestDelegate = AddressOf Me.OnEndConnectionTest
            End If
            If (Me.onConnectionTestCompletedDelegate Is Nothing) Then
                Me.onConnectionTestCompletedDelegate = AddressOf Me.OnConnectionTestCompleted
            End If
            ' The argument array is Nothing because the operation has no parameters.
            MyBase.InvokeAsync(Me.onBeginConnectionTestDelegate, Nothing, Me.onEndConnectionTestDelegate, Me.onConnectionTestCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Sub UpdateUserLastLoginDate(ByVal UID As Integer) Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateUserLastLoginDate
            ' Sends the id as given and returns nothing. Failures are thrown to the caller.
            MyBase.Channel.UpdateUserLastLoginDate(UID)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateUserLastLoginDate(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateUserLastLoginDate
            ' Forwards UID to the channel along with the callback and state.
            Return MyBase.Channel.BeginUpdateUserLastLoginDate(UID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateUserLastLoginDate
            ' Completes the call and rethrows any failure from it.
            MyBase.Channel.EndUpdateUserLastLoginDate(result)
        End Sub
        
        Private Function OnBeginUpdateUserLastLoginDate(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Unboxes the UID that UpdateUserLastLoginDateAsync placed at index 0.
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginUpdateUserLastLoginDate(UID, callback, asyncState)
        End Function
        
        Private Function OnEndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult) As Object()
            ' Completes the call so that InvokeAsync can record any exception in Error.
            Me.EndUpdateUserLastLoginDate(result)
            ' Returns Nothing, so Results is Nothing for this operation.
            Return Nothing
        End Function
        
        Private Sub OnUpdateUserLastLoginDateCompleted(ByVal state As Object)
            If (Not (Me.UpdateUserLastLoginDateCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Only Error, Cancelled and UserState are available to handlers.
                RaiseEvent UpdateUserLastLoginDateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateUserLastLoginDateAsync(ByVal UID As Integer)
            ' Delegates to the full overload with no user state.
            Me.UpdateUserLastLoginDateAsync(UID, CType(Nothing,Object))
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateUserLastLoginDateAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginUpdateUserLastLoginDateDelegate Is Nothing) Then
                Me.onBeginUpdateUserLastLoginDateDelegate = AddressOf Me.OnBeginUpdateUserLastLoginDate
            End If
            If (Me.onEndUpdateUserLastLoginDateDelegate Is Nothing) Then
                Me.onEndUpdateUserLastLoginDateDelegate = AddressOf Me.OnEndUpdateUserLastLoginDate
            End If
            If (Me.onUpdateUserLastLoginDateCompletedDelegate Is Nothing) Then
                Me.onUpdateUserLastLoginDateCompletedDelegate = AddressOf Me.OnUpdateUserLastLoginDateCompleted
            End If
            ' The single-element array carries UID at index 0.
            MyBase.InvokeAsync(Me.onBeginUpdateUserLastLoginDateDelegate, New Object() {UID}, Me.onEndUpdateUserLastLoginDateDelegate, Me.onUpdateUserLastLoginDateCompletedDelegate, userState)
        End Sub
        
        '''<remarks/>
        Public Function GetSharedProjectIds(ByVal UID As Integer) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.GetSharedProjectIds
            ' Returns one String rather than an array, and the layout of the ids inside it is
            ' decided by the service.
            Return MyBase.Channel.GetSharedProjectIds(UID)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetSharedProjectIds(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetSharedProjectIds
            ' Forwards UID to the channel along with the callback and state.
            Return MyBase.Channel.BeginGetSharedProjectIds(UID, callback, asyncState)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetSharedProjectIds(ByVal result As System.IAsyncResult) As String Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetSharedProjectIds
            ' Completes the call and returns the string or rethrows the failure.
            Return MyBase.Channel.EndGetSharedProjectIds(result)
        End Function
        
    End Class
    
End Namespace
