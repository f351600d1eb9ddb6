' Wraps the remote ManagerApiSoap operations in a WCF client so the rest of the program can call
' them in three styles: a blocking call, a Begin/End pair, or an event-based XAsync call. The
' blocking and Begin/End members forward straight to the channel held by ClientBase. The XAsync
' members instead hand three cached delegates to ClientBase.InvokeAsync. InvokeAsync calls the
' OnBegin delegate with the arguments boxed in an Object array, calls OnEnd when the reply arrives
' to box the result, then runs OnCompleted, which raises the typed Completed event on the
' synchronization context captured at the start. The positional order of those arrays is the only
' link between the XAsync and OnBegin halves of an operation.
Namespace RENTETORWebService
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap)
        Implements RENTETORWebService.ManagerApiSoap

        ''' <summary>
        ''' Finishes a call started with BeginPushLoggedInUser. The operation returns nothing, so
        ''' this only waits for the reply to be recorded against the IAsyncResult and rethrows any
        ''' fault or communication error the channel stored for it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushLoggedInUser(ByVal result As System.IAsyncResult) Implements RENTETORWebService.ManagerApiSoap.EndPushLoggedInUser
            MyBase.Channel.EndPushLoggedInUser(result)
        End Sub

        ''' <summary>
        ''' Runs inside ClientBase.InvokeAsync with the array built by PushLoggedInUserAsync. Index
        ''' 0 must be the user id and index 1 the logged-in flag, matching that array; otherwise the
        ''' CType conversions read the wrong slots and the wrong values reach the service.
        ''' </summary>
        Private Function OnBeginPushLoggedInUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UserID As Integer = CType(inValues(0),Integer)
            Dim IsLoggedIn As Boolean = CType(inValues(1),Boolean)
            Return Me.BeginPushLoggedInUser(UserID, IsLoggedIn, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns Nothing rather than an array because the operation yields no data, so
        ''' OnPushLoggedInUserCompleted has no e.Results to read.
        ''' </summary>
        Private Function OnEndPushLoggedInUser(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushLoggedInUser(result)
            Return Nothing
        End Function

        ''' <summary>
        ''' Called by InvokeAsync after OnEndPushLoggedInUser. The Is Nothing test on the event's
        ''' backing delegate skips building arguments when no handler is attached. An exception
        ''' thrown by EndPushLoggedInUser is not thrown here; it arrives as e.Error, so subscribers
        ''' must check it.
        ''' </summary>
        Private Sub OnPushLoggedInUserCompleted(ByVal state As Object)
            If (Not (Me.PushLoggedInUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs is enough because there is no result to carry,
                ' only the error, the cancellation flag and the caller's userState.
                RaiseEvent PushLoggedInUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Handlers of overlapping calls
        ''' then cannot tell them apart by e.UserState.
        ''' </summary>
        Public Sub PushLoggedInUserAsync(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean)
            Me.PushLoggedInUserAsync(UserID, IsLoggedIn, Nothing)
        End Sub

        Public Sub PushLoggedInUserAsync(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal userState As Object)
            ' The three delegates are created on the first call and kept in fields, so later calls
            ' reuse them. They hold no per-call data: arguments travel in the Object array and the
            ' caller's identity travels in userState.
            If (Me.onBeginPushLoggedInUserDelegate Is Nothing) Then
                Me.onBeginPushLoggedInUserDelegate = AddressOf Me.OnBeginPushLoggedInUser
            End If
            If (Me.onEndPushLoggedInUserDelegate Is Nothing) Then
                Me.onEndPushLoggedInUserDelegate = AddressOf Me.OnEndPushLoggedInUser
            End If
            If (Me.onPushLoggedInUserCompletedDelegate Is Nothing) Then
                Me.onPushLoggedInUserCompletedDelegate = AddressOf Me.OnPushLoggedInUserCompleted
            End If
            ' Boxes the arguments in the order OnBeginPushLoggedInUser unpacks them, {UserID,
            ' IsLoggedIn}. InvokeAsync returns at once, and completion is reported only through
            ' PushLoggedInUserCompleted.
            MyBase.InvokeAsync(Me.onBeginPushLoggedInUserDelegate, New Object() {UserID, IsLoggedIn}, Me.onEndPushLoggedInUserDelegate, Me.onPushLoggedInUserCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Blocking call through the client's channel. It returns only when the service replies,
        ''' and faults or communication errors reach the caller as exceptions rather than as a
        ''' special return value.
        ''' </summary>
        Public Function GetLatestPlotterVersion() As RENTETORWebService.PlotterVersion Implements RENTETORWebService.ManagerApiSoap.GetLatestPlotterVersion
            Return MyBase.Channel.GetLatestPlotterVersion
        End Function

        ''' <summary>
        ''' Starts the operation without blocking. The returned IAsyncResult must later be passed to
        ''' EndGetLatestPlotterVersion to get the PlotterVersion or the stored error.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetLatestPlotterVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetLatestPlotterVersion
            Return MyBase.Channel.BeginGetLatestPlotterVersion(callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes the Begin call and returns the PlotterVersion from the channel; calling it
        ''' before the operation finishes blocks until it does.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As RENTETORWebService.PlotterVersion Implements RENTETORWebService.ManagerApiSoap.EndGetLatestPlotterVersion
            Return MyBase.Channel.EndGetLatestPlotterVersion(result)
        End Function

        ''' <summary>
        ''' The operation takes no arguments, so inValues is not read; GetLatestPlotterVersionAsync
        ''' passes Nothing for it.
        ''' </summary>
        Private Function OnBeginGetLatestPlotterVersion(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetLatestPlotterVersion(callback, asyncState)
        End Function

        ''' <summary>
        ''' Wraps the single PlotterVersion in a one-element array. That array becomes e.Results,
        ''' from which the typed completed-event arguments are built.
        ''' </summary>
        Private Function OnEndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As RENTETORWebService.PlotterVersion = Me.EndGetLatestPlotterVersion(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Converts the base class's InvokeAsyncCompletedEventArgs into
        ''' GetLatestPlotterVersionCompletedEventArgs, so subscribers get the result, error,
        ''' cancellation flag and userState together. If EndGetLatestPlotterVersion threw, e.Error
        ''' holds the exception and OnEnd produced no result array.
        ''' </summary>
        Private Sub OnGetLatestPlotterVersionCompleted(ByVal state As Object)
            If (Not (Me.GetLatestPlotterVersionCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetLatestPlotterVersionCompleted(Me, New RENTETORWebService.GetLatestPlotterVersionCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetLatestPlotterVersionAsync()
            Me.GetLatestPlotterVersionAsync(Nothing)
        End Sub

        ''' <summary>
        ''' Uses the same lazy delegate caching as the other operations. The OnBegin delegate
        ''' ignores its argument array, which is why Nothing is passed to InvokeAsync below.
        ''' </summary>
        Public Sub GetLatestPlotterVersionAsync(ByVal userState As Object)
            If (Me.onBeginGetLatestPlotterVersionDelegate Is Nothing) Then
                Me.onBeginGetLatestPlotterVersionDelegate = AddressOf Me.OnBeginGetLatestPlotterVersion
            End If
            If (Me.onEndGetLatestPlotterVersionDelegate Is Nothing) Then
                Me.onEndGetLatestPlotterVersionDelegate = AddressOf Me.OnEndGetLatestPlotterVersion
            End If
            If (Me.onGetLatestPlotterVersionCompletedDelegate Is Nothing) Then
                Me.onGetLatestPlotterVersionCompletedDelegate = AddressOf Me.OnGetLatestPlotterVersionCompleted
            End If
            ' Nothing is passed as the argument array because the operation has no parameters.
            ' userState is handed through untouched and comes back as e.UserState.
            MyBase.InvokeAsync(Me.onBeginGetLatestPlotterVersionDelegate, Nothing, Me.onEndGetLatestPlotterVersionDelegate, Me.onGetLatestPlotterVersionCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' UID and PID are strings here, while UpdateUserLastLoginDate, GetSharedProjectIds and
        ''' GetUserFolderPath take them as Integer. Callers must convert to match each operation's
        ''' signature.
        ''' </summary>
        Public Function GetProjectName(ByVal UID As String, ByVal PID As String) As String Implements RENTETORWebService.ManagerApiSoap.GetProjectName
            Return MyBase.Channel.GetProjectName(UID, PID)
        End Function

        ''' <summary>
        ''' Starts GetProjectName on the channel with both ids. The IAsyncResult it returns is the
        ''' only handle for collecting the name later through EndGetProjectName.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectName(ByVal UID As String, ByVal PID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetProjectName
            Return MyBase.Channel.BeginGetProjectName(UID, PID, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectName(ByVal result As System.IAsyncResult) As String Implements RENTETORWebService.ManagerApiSoap.EndGetProjectName
            Return MyBase.Channel.EndGetProjectName(result)
        End Function

        ''' <summary>
        ''' Unpacks {UID, PID} from the array built in GetProjectNameAsync. Both are strings, so
        ''' swapping the order would send the values in the wrong roles with no cast error to reveal
        ''' it.
        ''' </summary>
        Private Function OnBeginGetProjectName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim PID As String = CType(inValues(1),String)
            Return Me.BeginGetProjectName(UID, PID, callback, asyncState)
        End Function

        ''' <summary>
        ''' The returned name is the only element of the result array. A Nothing string from the
        ''' service is boxed as a Nothing element and is not treated as a failure.
        ''' </summary>
        Private Function OnEndGetProjectName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetProjectName(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Raises GetProjectNameCompleted only when a handler is attached. The typed arguments
        ''' receive e.Results, whose element 0 is the name boxed by OnEndGetProjectName.
        ''' </summary>
        Private Sub OnGetProjectNameCompleted(ByVal state As Object)
            If (Not (Me.GetProjectNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectNameCompleted(Me, New RENTETORWebService.GetProjectNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetProjectNameAsync(ByVal UID As String, ByVal PID As String)
            Me.GetProjectNameAsync(UID, PID, Nothing)
        End Sub

        ''' <summary>
        ''' Caches the three delegates on the first call, then starts the operation; the method
        ''' returns before the service replies.
        ''' </summary>
        Public Sub GetProjectNameAsync(ByVal UID As String, ByVal PID As String, ByVal userState As Object)
            If (Me.onBeginGetProjectNameDelegate Is Nothing) Then
                Me.onBeginGetProjectNameDelegate = AddressOf Me.OnBeginGetProjectName
            End If
            If (Me.onEndGetProjectNameDelegate Is Nothing) Then
                Me.onEndGetProjectNameDelegate = AddressOf Me.OnEndGetProjectName
            End If
            If (Me.onGetProjectNameCompletedDelegate Is Nothing) Then
                Me.onGetProjectNameCompletedDelegate = AddressOf Me.OnGetProjectNameCompleted
            End If
            ' Argument order {UID, PID} must match the indexes read in OnBeginGetProjectName.
            MyBase.InvokeAsync(Me.onBeginGetProjectNameDelegate, New Object() {UID, PID}, Me.onEndGetProjectNameDelegate, Me.onGetProjectNameCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Returns the service's Boolean reply. A service that cannot be reached does not yield
        ''' False here; the channel throws instead, so callers probing connectivity must catch the
        ''' exception.
        ''' </summary>
        Public Function ConnectionTest() As Boolean Implements RENTETORWebService.ManagerApiSoap.ConnectionTest
            Return MyBase.Channel.ConnectionTest
        End Function

        ''' <summary>
        ''' Starts the connection test without blocking; a transport failure is reported when
        ''' EndConnectionTest is called, not here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginConnectionTest
            Return MyBase.Channel.BeginConnectionTest(callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean Implements RENTETORWebService.ManagerApiSoap.EndConnectionTest
            Return MyBase.Channel.EndConnectionTest(result)
        End Function

        ''' <summary>
        ''' inValues is not read; ConnectionTestAsync passes Nothing.
        ''' </summary>
        Private Function OnBeginConnectionTest(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginConnectionTest(callback, asyncState)
        End Function

        ''' <summary>
        ''' The Boolean reply is boxed into a one-element array that becomes e.Results.
        ''' </summary>
        Private Function OnEndConnectionTest(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndConnectionTest(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' An unreachable service shows up here as e.Error rather than as an exception, because
        ''' InvokeAsync catches what EndConnectionTest throws and passes it to this callback.
        ''' </summary>
        Private Sub OnConnectionTestCompleted(ByVal state As Object)
            If (Not (Me.ConnectionTestCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent ConnectionTestCompleted(Me, New RENTETORWebService.ConnectionTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub ConnectionTestAsync()
            Me.ConnectionTestAsync(Nothing)
        End Sub

        Public Sub ConnectionTestAsync(ByVal userState As Object)
            If (Me.onBeginConnectionTestDelegate Is Nothing) Then
                Me.onBeginConnectionTestDelegate = AddressOf Me.OnBeginConnectionTest
            End If
            If (Me.onEndConnectionTestDelegate Is Nothing) Then
                Me.onEndConnectionTestDelegate = AddressOf Me.OnEndConnectionTest
            End If
            If (Me.onConnectionTestCompletedDelegate Is Nothing) Then
                Me.onConnectionTestCompletedDelegate = AddressOf Me.OnConnectionTestCompleted
            End If
            ' Passes Nothing as the argument array since the operation takes none; the result
            ' arrives only through ConnectionTestCompleted.
            MyBase.InvokeAsync(Me.onBeginConnectionTestDelegate, Nothing, Me.onEndConnectionTestDelegate, Me.onConnectionTestCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Has no return value and blocks until the service replies, so success is signalled only
        ''' by the absence of an exception.
        ''' </summary>
        Public Sub UpdateUserLastLoginDate(ByVal UID As Integer) Implements RENTETORWebService.ManagerApiSoap.UpdateUserLastLoginDate
            MyBase.Channel.UpdateUserLastLoginDate(UID)
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateUserLastLoginDate(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginUpdateUserLastLoginDate
            Return MyBase.Channel.BeginUpdateUserLastLoginDate(UID, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes the update call; the only thing it can hand back is an exception stored for
        ''' the IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult) Implements RENTETORWebService.ManagerApiSoap.EndUpdateUserLastLoginDate
            MyBase.Channel.EndUpdateUserLastLoginDate(result)
        End Sub

        ''' <summary>
        ''' Reads the single Integer user id from index 0 of the array built in
        ''' UpdateUserLastLoginDateAsync.
        ''' </summary>
        Private Function OnBeginUpdateUserLastLoginDate(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginUpdateUserLastLoginDate(UID, callback, asyncState)
        End Function

        ''' <summary>
        ''' There is no result to report, so Nothing is returned and the completed event uses plain
        ''' AsyncCompletedEventArgs.
        ''' </summary>
        Private Function OnEndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult) As Object()
            Me.EndUpdateUserLastLoginDate(result)
            Return Nothing
        End Function

        ''' <summary>
        ''' Raises UpdateUserLastLoginDateCompleted only when a handler is attached; e.Error is the
        ''' only way a failure of the update reaches subscribers.
        ''' </summary>
        Private Sub OnUpdateUserLastLoginDateCompleted(ByVal state As Object)
            If (Not (Me.UpdateUserLastLoginDateCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateUserLastLoginDateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub UpdateUserLastLoginDateAsync(ByVal UID As Integer)
            Me.UpdateUserLastLoginDateAsync(UID, Nothing)
        End Sub

        Public Sub UpdateUserLastLoginDateAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginUpdateUserLastLoginDateDelegate Is Nothing) Then
                Me.onBeginUpdateUserLastLoginDateDelegate = AddressOf Me.OnBeginUpdateUserLastLoginDate
            End If
            If (Me.onEndUpdateUserLastLoginDateDelegate Is Nothing) Then
                Me.onEndUpdateUserLastLoginDateDelegate = AddressOf Me.OnEndUpdateUserLastLoginDate
            End If
            If (Me.onUpdateUserLastLoginDateCompletedDelegate Is Nothing) Then
                Me.onUpdateUserLastLoginDateCompletedDelegate = AddressOf Me.OnUpdateUserLastLoginDateCompleted
            End If
            ' {UID} is a one-element array; OnBeginUpdateUserLastLoginDate reads only index 0.
            MyBase.InvokeAsync(Me.onBeginUpdateUserLastLoginDateDelegate, New Object() {UID}, Me.onEndUpdateUserLastLoginDateDelegate, Me.onUpdateUserLastLoginDateCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Returns the service's string unchanged; nothing here parses or splits it.
        ''' </summary>
        Public Function GetSharedProjectIds(ByVal UID As Integer) As String Implements RENTETORWebService.ManagerApiSoap.GetSharedProjectIds
            Return MyBase.Channel.GetSharedProjectIds(UID)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetSharedProjectIds(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetSharedProjectIds
            Return MyBase.Channel.BeginGetSharedProjectIds(UID, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetSharedProjectIds(ByVal result As System.IAsyncResult) As String Implements RENTETORWebService.ManagerApiSoap.EndGetSharedProjectIds
            Return MyBase.Channel.EndGetSharedProjectIds(result)
        End Function

        ''' <summary>
        ''' Index 0 holds the Integer user id placed there by GetSharedProjectIdsAsync.
        ''' </summary>
        Private Function OnBeginGetSharedProjectIds(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetSharedProjectIds(UID, callback, asyncState)
        End Function

        ''' <summary>
        ''' The string reply becomes element 0 of e.Results for
        ''' GetSharedProjectIdsCompletedEventArgs.
        ''' </summary>
        Private Function OnEndGetSharedProjectIds(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetSharedProjectIds(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Builds the typed arguments only when a handler is attached. A failed call arrives with
        ''' e.Error set instead of a result array.
        ''' </summary>
        Private Sub OnGetSharedProjectIdsCompleted(ByVal state As Object)
            If (Not (Me.GetSharedProjectIdsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetSharedProjectIdsCompleted(Me, New RENTETORWebService.GetSharedProjectIdsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetSharedProjectIdsAsync(ByVal UID As Integer)
            Me.GetSharedProjectIdsAsync(UID, Nothing)
        End Sub

        Public Sub GetSharedProjectIdsAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginGetSharedProjectIdsDelegate Is Nothing) Then
                Me.onBeginGetSharedProjectIdsDelegate = AddressOf Me.OnBeginGetSharedProjectIds
            End If
            If (Me.onEndGetSharedProjectIdsDelegate Is Nothing) Then
                Me.onEndGetSharedProjectIdsDelegate = AddressOf Me.OnEndGetSharedProjectIds
            End If
            If (Me.onGetSharedProjectIdsCompletedDelegate Is Nothing) Then
                Me.onGetSharedProjectIdsCompletedDelegate = AddressOf Me.OnGetSharedProjectIdsCompleted
            End If
            ' {UID} must stay the sole element, since OnBeginGetSharedProjectIds reads index 0
            ' only.
            MyBase.InvokeAsync(Me.onBeginGetSharedProjectIdsDelegate, New Object() {UID}, Me.onEndGetSharedProjectIdsDelegate, Me.onGetSharedProjectIdsCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Sends the email and password to the service and returns whatever UserInfo it builds.
        ''' This class adds no checks of its own, so the outcome of a rejected login is decided by
        ''' the service and the UserInfo type.
        ''' </summary>
        Public Function ValidateUser(ByVal Email As String, ByVal Password As String) As RENTETORWebService.UserInfo Implements RENTETORWebService.ManagerApiSoap.ValidateUser
            Return MyBase.Channel.ValidateUser(Email, Password)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginValidateUser(ByVal Email As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginValidateUser
            Return MyBase.Channel.BeginValidateUser(Email, Password, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndValidateUser(ByVal result As System.IAsyncResult) As RENTETORWebService.UserInfo Implements RENTETORWebService.ManagerApiSoap.EndValidateUser
            Return MyBase.Channel.EndValidateUser(result)
        End Function

        ''' <summary>
        ''' Index 0 is the email and index 1 the password, matching the array in ValidateUserAsync.
        ''' Both are strings, so swapping them would raise no cast error.
        ''' </summary>
        Private Function OnBeginValidateUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim Email As String = CType(inValues(0),String)
            Dim Password As String = CType(inValues(1),String)
            Return Me.BeginValidateUser(Email, Password, callback, asyncState)
        End Function

        ''' <summary>
        ''' Boxes the returned UserInfo as element 0 of e.Results; a Nothing reply is boxed the same
        ''' way and is not reported as an error.
        ''' </summary>
        Private Function OnEndValidateUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As RENTETORWebService.UserInfo = Me.EndValidateUser(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Converts to ValidateUserCompletedEventArgs so subscribers read the UserInfo, error,
        ''' cancellation flag and userState from one object.
        ''' </summary>
        Private Sub OnValidateUserCompleted(ByVal state As Object)
            If (Not (Me.ValidateUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent ValidateUserCompleted(Me, New RENTETORWebService.ValidateUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub ValidateUserAsync(ByVal Email As String, ByVal Password As String)
            Me.ValidateUserAsync(Email, Password, Nothing)
        End Sub

        Public Sub ValidateUserAsync(ByVal Email As String, ByVal Password As String, ByVal userState As Object)
            If (Me.onBeginValidateUserDelegate Is Nothing) Then
                Me.onBeginValidateUserDelegate = AddressOf Me.OnBeginValidateUser
            End If
            If (Me.onEndValidateUserDelegate Is Nothing) Then
                Me.onEndValidateUserDelegate = AddressOf Me.OnEndValidateUser
            End If
            If (Me.onValidateUserCompletedDelegate Is Nothing) Then
                Me.onValidateUserCompletedDelegate = AddressOf Me.OnValidateUserCompleted
            End If
            ' The email and password stay in the boxed argument array until InvokeAsync calls
            ' OnBeginValidateUser with it.
            MyBase.InvokeAsync(Me.onBeginValidateUserDelegate, New Object() {Email, Password}, Me.onEndValidateUserDelegate, Me.onValidateUserCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' UID and PID are Integers here. xPathType and fileName are forwarded unchanged, and the
        ''' returned path is whatever string the service computes.
        ''' </summary>
        Public Function GetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String) As String Implements RENTETORWebService.ManagerApiSoap.GetUserFolderPath
            Return MyBase.Channel.GetUserFolderPath(UID, PID, xPathType, fileName)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetUserFolderPath
            Return MyBase.Channel.BeginGetUserFolderPath(UID, PID, xPathType, fileName, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetUserFolderPath(ByVal result As System.IAsyncResult) As String Implements RENTETORWebService.ManagerApiSoap.EndGetUserFolderPath
            Return MyBase.Channel.EndGetUserFolderPath(result)
        End Function

        ''' <summary>
        ''' Unpacks four positional values: Integers at indexes 0 and 1, then xPathType at 2 and
        ''' fileName at 3. The two string slots can be swapped without any cast error, so the order
        ''' must stay in step with GetUserFolderPathAsync.
        ''' </summary>
        Private Function OnBeginGetUserFolderPath(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim xPathType As String = CType(inValues(2),String)
            Dim fileName As String = CType(inValues(3),String)
            Return Me.BeginGetUserFolderPath(UID, PID, xPathType, fileName, callback, asyncState)
        End Function

        ''' <summary>
        ''' The computed path string becomes the only element of e.Results.
        ''' </summary>
        Private Function OnEndGetUserFolderPath(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetUserFolderPath(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Raises GetUserFolderPathCompleted with typed arguments built from e.Results, or with
        ''' e.Error set when EndGetUserFolderPath threw.
        ''' </summary>
        Private Sub OnGetUserFolderPathCompleted(ByVal state As Object)
            If (Not (Me.GetUserFolderPathCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetUserFolderPathCompleted(Me, New RENTETORWebService.GetUserFolderPathCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetUserFolderPathAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String)
            Me.GetUserFolderPathAsync(UID, PID, xPathType, fileName, Nothing)
        End Sub

        Public Sub GetUserFolderPathAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal userState As Object)
            If (Me.onBeginGetUserFolderPathDelegate Is Nothing) Then
                Me.onBeginGetUserFolderPathDelegate = AddressOf Me.OnBeginGetUserFolderPath
            End If
            If (Me.onEndGetUserFolderPathDelegate Is Nothing) Then
                Me.onEndGetUserFolderPathDelegate = AddressOf Me.OnEndGetUserFolderPath
            End If
            If (Me.onGetUserFolderPathCompletedDelegate Is Nothing) Then
                Me.onGetUserFolderPathCompletedDelegate = AddressOf Me.OnGetUserFolderPathCompleted
            End If
            ' Array order {UID, PID, xPathType, fileName} is what OnBeginGetUserFolderPath reads
            ' by index.
            MyBase.InvokeAsync(Me.onBeginGetUserFolderPathDelegate, New Object() {UID, PID, xPathType, fileName}, Me.onEndGetUserFolderPathDelegate, Me.onGetUserFolderPathCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Message-contract form of the operation: the arguments travel inside a
        ''' GetMapImageByNameRequest and the image bytes come back inside a
        ''' GetMapImageByNameResponse. It is marked Advanced because callers normally use the
        ''' unwrapped overload that follows.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetMapImageByName(ByVal request As RENTETORWebService.GetMapImageByNameRequest) As RENTETORWebService.GetMapImageByNameResponse Implements RENTETORWebService.ManagerApiSoap.GetMapImageByName
            Return MyBase.Channel.GetMapImageByName(request)
        End Function

        ''' <summary>
        ''' Builds the request wrapper from the three strings, calls the wrapped operation through
        ''' the interface, and returns only the byte array from the response. The cast to
        ''' ManagerApiSoap makes the call bind to the interface member, which maps to the
        ''' wrapper-typed implementation above.
        ''' </summary>
        Public Function GetMapImageByName(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String) As Byte()
            Dim inValue As RENTETORWebService.GetMapImageByNameRequest = New RENTETORWebService.GetMapImageByNameRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.MapImageName = MapImageName
            Dim retVal As RENTETORWebService.GetMapImageByNameResponse = CType(Me,RENTETORWebService.ManagerApiSoap).GetMapImageByName(inValue)
            Return retVal.GetMapImageByNameResult
        End Function

        ''' <summary>
        ''' Wrapper-typed Begin that implements the interface; the request must already hold UID,
        ''' PID and MapImageName.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMapImageByName(ByVal request As RENTETORWebService.GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetMapImageByName
            Return MyBase.Channel.BeginGetMapImageByName(request, callback, asyncState)
        End Function

        ''' <summary>
        ''' Unwrapped Begin overload: packs the strings into a request and starts the wrapped call
        ''' through the interface. The matching finish is the Byte()-returning EndGetMapImageByName.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMapImageByName(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As RENTETORWebService.GetMapImageByNameRequest = New RENTETORWebService.GetMapImageByNameRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.MapImageName = MapImageName
            Return CType(Me,RENTETORWebService.ManagerApiSoap).BeginGetMapImageByName(inValue, callback, asyncState)
        End Function

        ''' <summary>
        ''' Implements the interface's EndGetMapImageByName under a different name because the
        ''' public EndGetMapImageByName below takes the same IAsyncResult parameter and differs only
        ''' in return type, which Visual Basic does not allow as an overload. Code reaches it
        ''' through the interface.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_ManagerApiSoap_EndGetMapImageByName(ByVal result As System.IAsyncResult) As RENTETORWebService.GetMapImageByNameResponse Implements RENTETORWebService.ManagerApiSoap.EndGetMapImageByName
            Return MyBase.Channel.EndGetMapImageByName(result)
        End Function

        ''' <summary>
        ''' Finishes the call and unwraps the response to its byte array. The interface cast selects
        ''' the response-returning implementation above; calling Me.EndGetMapImageByName instead
        ''' would call this method again.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As Byte()
            Dim retVal As RENTETORWebService.GetMapImageByNameResponse = CType(Me,RENTETORWebService.ManagerApiSoap).EndGetMapImageByName(result)
            Return retVal.GetMapImageByNameResult
        End Function

        ''' <summary>
        ''' Unpacks UID, PID and MapImageName from indexes 0 to 2 and calls the unwrapped Begin
        ''' overload. The async path therefore builds its request wrapper the same way the blocking
        ''' one does.
        ''' </summary>
        Private Function OnBeginGetMapImageByName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim PID As String = CType(inValues(1),String)
            Dim MapImageName As String = CType(inValues(2),String)
            Return Me.BeginGetMapImageByName(UID, PID, MapImageName, callback, asyncState)
        End Function

        ''' <summary>
        ''' Calls the Byte() End overload, so e.Results holds the image bytes rather than the
        ''' response wrapper.
        ''' </summary>
        Private Function OnEndGetMapImageByName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Byte() = Me.EndGetMapImageByName(result)
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Raises GetMapImageByNameCompleted only when a handler is attached, passing the bytes
        ''' from element 0 of e.Results along with error, cancellation and userState.
        ''' </summary>
        Private Sub OnGetMapImageByNameCompleted(ByVal state As Object)
            If (Not (Me.GetMapImageByNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMapImageByNameCompleted(Me, New RENTETORWebService.GetMapImageByNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetMapImageByNameAsync(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String)
            Me.GetMapImageByNameAsync(UID, PID, MapImageName, Nothing)
        End Sub

        Public Sub GetMapImageByNameAsync(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String, ByVal userState As Object)
            If (Me.onBeginGetMapImageByNameDelegate Is Nothing) Then
                Me.onBeginGetMapImageByNameDelegate = AddressOf Me.OnBeginGetMapImageByName
            End If
            If (Me.onEndGetMapImageByNameDelegate Is Nothing) Then
                Me.onEndGetMapImageByNameDelegate = AddressOf Me.OnEndGetMapImageByName
            End If
            If (Me.onGetMapImageByNameCompletedDelegate Is Nothing) Then
                Me.onGetMapImageByNameCompletedDelegate = AddressOf Me.OnGetMapImageByNameCompleted
            End If
            ' Array order {UID, PID, MapImageName} must match the indexes read in
            ' OnBeginGetMapImageByName.
            MyBase.InvokeAsync(Me.onBeginGetMapImageByNameDelegate, New Object() {UID, PID, MapImageName}, Me.onEndGetMapImageByNameDelegate, Me.onGetMapImageByNameCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Message-contract form of the thumbnail request, taking and returning the wrapper types;
        ''' width and height travel inside the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectThumbnail(ByVal request As RENTETORWebService.GetProjectThumbnailRequest) As RENTETORWebService.GetProjectThumbnailResponse Implements RENTETORWebService.ManagerApiSoap.GetProjectThumbnail
            Return MyBase.Channel.GetProjectThumbnail(request)
        End Function

        ''' <summary>
        ''' Unwrapped overload: copies UID, PID, width and height into a GetProjectThumbnailRequest,
        ''' then calls the wrapped operation through the interface so it binds to the wrapper-typed
        ''' implementation. It returns only the thumbnail bytes, and nothing here checks width or
        ''' height before sending them.
        ''' </summary>
        Public Function GetProjectThumbnail(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer) As Byte()
            Dim inValue As RENTETORWebService.GetProjectThumbnailRequest = New RENTETORWebService.GetProjectThumbnailRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.width = width
            inValue.height = height
            Dim retVal As RENTETORWebService.GetProjectThumbnailResponse = CType(Me,RENTETORWebService.ManagerApiSoap).GetProjectThumbnail(inValue)
            Return retVal.GetProjectThumbnailResult
        End Function

        ''' <summary>
        ''' Starts the wrapped thumbnail call on the channel without blocking; the caller keeps the
        ''' IAsyncResult to finish the call later.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectThumbnail(ByVal request As RENTETORWebService.GetProjectThumbnailRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORWebService.ManagerApiSoap.BeginGetProjectThumbnail
            Return MyBase.Channel.BeginGetProjectThumbnail(request, callback, asyncState)
        End Function

    End Class
End Namespace
