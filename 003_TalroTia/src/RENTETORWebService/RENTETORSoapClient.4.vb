' Exposes a service contract's operations in three calling styles: a blocking call, a Begin/End
' pair, and an event-based Async method, all forwarding to the channel held by ClientBase. For the
' event style, each Async method boxes its arguments into an object array and hands three
' delegates to InvokeAsync. The OnBegin method unpacks the array and starts the call, the OnEnd
' method finishes it and boxes the return value into a one-element array, and the Completed method
' turns the base class's completion arguments into a typed event. Operations whose contract uses
' request and response message objects also get overloads that build the request from loose
' parameters and return only the result field. The delegate fields are filled on first use and
' reused for later calls on the same client.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of RENTETORSoap)
        Implements RENTETORSoap
        
        ''' <summary>
        ''' Begin step for GetSharedProjectIdsAsync. InvokeAsync passes back the array built there,
        ''' so index 0 must hold the UID. The callback and asyncState belong to the base class and
        ''' must be handed on unchanged; otherwise the base class never learns that the call
        ''' finished, and the completed handler never runs.
        ''' </summary>
        Private Function OnBeginGetSharedProjectIds(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Return Me.BeginGetSharedProjectIds(UID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End step: finishes the call and boxes the string result into a one-element array, which
        ''' the base class keeps as Results. A service fault thrown here is caught by InvokeAsync
        ''' and reported through the Error property of the completion arguments instead of escaping
        ''' to the caller.
        ''' </summary>
        Private Function OnEndGetSharedProjectIds(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String
            retVal = Me.EndGetSharedProjectIds(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Completion step. The base class posts it through the synchronization context captured
        ''' when the Async method was called, so a handler attached on a UI thread runs there.
        ''' GetSharedProjectIdsCompletedEvent is the backing field Visual Basic creates for the
        ''' event. With no handler attached it is Nothing, and the result, including any error, is
        ''' dropped silently.
        ''' </summary>
        Private Sub OnGetSharedProjectIdsCompleted(ByVal state As Object)
            If (Not (Me.GetSharedProjectIdsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Copies Results, Error, Cancelled and UserState across unchanged, so the handler
                ' sees the same state object that was passed to the Async overload.
                RaiseEvent GetSharedProjectIdsCompleted(Me, New GetSharedProjectIdsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as user state. If several calls started this way overlap, the completed
        ''' handler cannot tell their results apart by UserState.
        ''' </summary>
        Public Overloads Sub GetSharedProjectIdsAsync(ByVal UID As Integer)
            Me.GetSharedProjectIdsAsync(UID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Each delegate field is assigned only while it is still Nothing, so later calls reuse the
        ''' same three delegates instead of creating new ones.
        ''' </summary>
        Public Overloads Sub GetSharedProjectIdsAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginGetSharedProjectIdsDelegate Is Nothing) Then
                Me.onBeginGetSharedProjectIdsDelegate = AddressOf Me.OnBeginGetSharedProjectIds
            End If
            If (Me.onEndGetSharedProjectIdsDelegate Is Nothing) Then
                Me.onEndGetSharedProjectIdsDelegate = AddressOf Me.OnEndGetSharedProjectIds
            End If
            If (Me.onGetSharedProjectIdsCompletedDelegate Is Nothing) Then
                Me.onGetSharedProjectIdsCompletedDelegate = AddressOf Me.OnGetSharedProjectIdsCompleted
            End If
            ' The array order is the contract with OnBeginGetSharedProjectIds. For UID = 7 the
            ' array is {7}, and OnBeginGetSharedProjectIds reads inValues(0) back as 7. Adding a
            ' parameter means changing both places together.
            MyBase.InvokeAsync(Me.onBeginGetSharedProjectIdsDelegate, New Object() {UID}, Me.onEndGetSharedProjectIdsDelegate, Me.onGetSharedProjectIdsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking call straight through the channel. The email and password are forwarded as
        ''' given, with no checks here, and a service fault surfaces to the caller as an exception.
        ''' </summary>
        Public Function ValidateUser(ByVal Email As String, ByVal Password As String) As UserInfo Implements RENTETORSoap.ValidateUser
            Return MyBase.Channel.ValidateUser(Email, Password)
        End Function
        
        ''' <summary>
        ''' Marked Advanced so editors hide the Begin/End pair from default member lists. The caller
        ''' keeps the returned IAsyncResult and must pass it to EndValidateUser to collect the
        ''' UserInfo or the fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginValidateUser(ByVal Email As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginValidateUser
            Return MyBase.Channel.BeginValidateUser(Email, Password, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call started by BeginValidateUser completes, then returns its UserInfo.
        ''' The IAsyncResult must come from this client's own Begin call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndValidateUser(ByVal result As System.IAsyncResult) As UserInfo Implements RENTETORSoap.EndValidateUser
            Return MyBase.Channel.EndValidateUser(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is Email and index 1 is Password, matching the array built in ValidateUserAsync.
        ''' Both are strings, so if the two were swapped there, each value would land in the other's
        ''' slot with no cast error to reveal it.
        ''' </summary>
        Private Function OnBeginValidateUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim Email As String
            Email = CType(inValues(0),String)
            Dim Password As String
            Password = CType(inValues(1),String)
            Return Me.BeginValidateUser(Email, Password, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the UserInfo in the single-slot array that the base class stores as Results for
        ''' the completion step.
        ''' </summary>
        Private Function OnEndValidateUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As UserInfo
            retVal = Me.EndValidateUser(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises ValidateUserCompleted only when a handler is attached, on the context captured
        ''' when ValidateUserAsync ran. Errors from EndValidateUser arrive here in e.Error rather
        ''' than as exceptions.
        ''' </summary>
        Private Sub OnValidateUserCompleted(ByVal state As Object)
            If (Not (Me.ValidateUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent ValidateUserCompleted(Me, New ValidateUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with Nothing as user state; see the three-argument overload for the
        ''' shared call path.
        ''' </summary>
        Public Overloads Sub ValidateUserAsync(ByVal Email As String, ByVal Password As String)
            Me.ValidateUserAsync(Email, Password, Nothing)
        End Sub
        
        ''' <summary>
        ''' Fills the three delegate fields on first use, then hands Email and Password to
        ''' InvokeAsync in the order that OnBeginValidateUser expects.
        ''' </summary>
        Public Overloads Sub ValidateUserAsync(ByVal Email As String, ByVal Password As String, ByVal userState As Object)
            If (Me.onBeginValidateUserDelegate Is Nothing) Then
                Me.onBeginValidateUserDelegate = AddressOf Me.OnBeginValidateUser
            End If
            If (Me.onEndValidateUserDelegate Is Nothing) Then
                Me.onEndValidateUserDelegate = AddressOf Me.OnEndValidateUser
            End If
            If (Me.onValidateUserCompletedDelegate Is Nothing) Then
                Me.onValidateUserCompletedDelegate = AddressOf Me.OnValidateUserCompleted
            End If
            ' The array {Email, Password} is unpacked by position in OnBeginValidateUser, so its
            ' order must not change independently.
            MyBase.InvokeAsync(Me.onBeginValidateUserDelegate, New Object() {Email, Password}, Me.onEndValidateUserDelegate, Me.onValidateUserCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns the service's Boolean result. Here UID and PID are Integer, whereas
        ''' GetMapImageByName takes them as String, so values moving between these operations need
        ''' converting.
        ''' </summary>
        Public Function CreateUserDataFolders(ByVal UID As Integer, ByVal PID As Integer) As Boolean Implements RENTETORSoap.CreateUserDataFolders
            Return MyBase.Channel.CreateUserDataFolders(UID, PID)
        End Function
        
        ''' <summary>
        ''' Starts the call on the channel. The returned IAsyncResult must later go to
        ''' EndCreateUserDataFolders on this same client.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginCreateUserDataFolders(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginCreateUserDataFolders
            Return MyBase.Channel.BeginCreateUserDataFolders(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call completes and returns its Boolean, or throws the service's fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndCreateUserDataFolders(ByVal result As System.IAsyncResult) As Boolean Implements RENTETORSoap.EndCreateUserDataFolders
            Return MyBase.Channel.EndCreateUserDataFolders(result)
        End Function
        
        ''' <summary>
        ''' Reads back the two boxed Integers in the order that CreateUserDataFoldersAsync packs
        ''' them. For example, CreateUserDataFoldersAsync(3, 9) packs {3, 9}, giving UID = 3 and PID
        ''' = 9 here.
        ''' </summary>
        Private Function OnBeginCreateUserDataFolders(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Return Me.BeginCreateUserDataFolders(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean, so Results(0) holds an Object containing True or False rather than a
        ''' Boolean.
        ''' </summary>
        Private Function OnEndCreateUserDataFolders(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean
            retVal = Me.EndCreateUserDataFolders(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises CreateUserDataFoldersCompleted only when a handler is attached. A fault reaches
        ''' the handler through e.Error, not as a thrown exception.
        ''' </summary>
        Private Sub OnCreateUserDataFoldersCompleted(ByVal state As Object)
            If (Not (Me.CreateUserDataFoldersCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent CreateUserDataFoldersCompleted(Me, New CreateUserDataFoldersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with no user state.
        ''' </summary>
        Public Overloads Sub CreateUserDataFoldersAsync(ByVal UID As Integer, ByVal PID As Integer)
            Me.CreateUserDataFoldersAsync(UID, PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Caches the three delegates on first use, then starts the call through InvokeAsync with
        ''' UID and PID packed in that order.
        ''' </summary>
        Public Overloads Sub CreateUserDataFoldersAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginCreateUserDataFoldersDelegate Is Nothing) Then
                Me.onBeginCreateUserDataFoldersDelegate = AddressOf Me.OnBeginCreateUserDataFolders
            End If
            If (Me.onEndCreateUserDataFoldersDelegate Is Nothing) Then
                Me.onEndCreateUserDataFoldersDelegate = AddressOf Me.OnEndCreateUserDataFolders
            End If
            If (Me.onCreateUserDataFoldersCompletedDelegate Is Nothing) Then
                Me.onCreateUserDataFoldersCompletedDelegate = AddressOf Me.OnCreateUserDataFoldersCompleted
            End If
            ' The array order {UID, PID} must match the indices read in
            ' OnBeginCreateUserDataFolders.
            MyBase.InvokeAsync(Me.onBeginCreateUserDataFoldersDelegate, New Object() {UID, PID}, Me.onEndCreateUserDataFoldersDelegate, Me.onCreateUserDataFoldersCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns the service's string unchanged. Although it takes the same UID/PID pair as
        ''' CreateUserDataFolders, this client does not enforce any order between the two calls.
        ''' </summary>
        Public Function CreateUserProjectBackupFolder(ByVal UID As Integer, ByVal PID As Integer) As String Implements RENTETORSoap.CreateUserProjectBackupFolder
            Return MyBase.Channel.CreateUserProjectBackupFolder(UID, PID)
        End Function
        
        ''' <summary>
        ''' Starts the call on the channel. The IAsyncResult must be finished with
        ''' EndCreateUserProjectBackupFolder on this client.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginCreateUserProjectBackupFolder(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginCreateUserProjectBackupFolder
            Return MyBase.Channel.BeginCreateUserProjectBackupFolder(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until completion and returns the string result, or throws the service's fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndCreateUserProjectBackupFolder(ByVal result As System.IAsyncResult) As String Implements RENTETORSoap.EndCreateUserProjectBackupFolder
            Return MyBase.Channel.EndCreateUserProjectBackupFolder(result)
        End Function
        
        ''' <summary>
        ''' Unpacks UID from index 0 and PID from index 1, matching
        ''' CreateUserProjectBackupFolderAsync. Both values are boxed Integers.
        ''' </summary>
        Private Function OnBeginCreateUserProjectBackupFolder(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Return Me.BeginCreateUserProjectBackupFolder(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the string result into the single Results slot.
        ''' </summary>
        Private Function OnEndCreateUserProjectBackupFolder(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String
            retVal = Me.EndCreateUserProjectBackupFolder(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Forwards the base class's completion arguments into the typed event when a handler is
        ''' attached; otherwise the result is dropped.
        ''' </summary>
        Private Sub OnCreateUserProjectBackupFolderCompleted(ByVal state As Object)
            If (Not (Me.CreateUserProjectBackupFolderCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent CreateUserProjectBackupFolderCompleted(Me, New CreateUserProjectBackupFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with Nothing as user state.
        ''' </summary>
        Public Overloads Sub CreateUserProjectBackupFolderAsync(ByVal UID As Integer, ByVal PID As Integer)
            Me.CreateUserProjectBackupFolderAsync(UID, PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the same lazy delegate caching as the other Async methods, then starts the call
        ''' with {UID, PID}.
        ''' </summary>
        Public Overloads Sub CreateUserProjectBackupFolderAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginCreateUserProjectBackupFolderDelegate Is Nothing) Then
                Me.onBeginCreateUserProjectBackupFolderDelegate = AddressOf Me.OnBeginCreateUserProjectBackupFolder
            End If
            If (Me.onEndCreateUserProjectBackupFolderDelegate Is Nothing) Then
                Me.onEndCreateUserProjectBackupFolderDelegate = AddressOf Me.OnEndCreateUserProjectBackupFolder
            End If
            If (Me.onCreateUserProjectBackupFolderCompletedDelegate Is Nothing) Then
                Me.onCreateUserProjectBackupFolderCompletedDelegate = AddressOf Me.OnCreateUserProjectBackupFolderCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginCreateUserProjectBackupFolderDelegate, New Object() {UID, PID}, Me.onEndCreateUserProjectBackupFolderDelegate, Me.onCreateUserProjectBackupFolderCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards all four arguments in the order UID, PID, xPathType, fileName. The two strings
        ''' are passed on without any checks here.
        ''' </summary>
        Public Function GetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String) As String Implements RENTETORSoap.GetUserFolderPath
            Return MyBase.Channel.GetUserFolderPath(UID, PID, xPathType, fileName)
        End Function
        
        ''' <summary>
        ''' Starts the call on the channel with the same four arguments. The caller must finish it
        ''' with EndGetUserFolderPath.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginGetUserFolderPath
            Return MyBase.Channel.BeginGetUserFolderPath(UID, PID, xPathType, fileName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call completes and returns the service's string, or throws its fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetUserFolderPath(ByVal result As System.IAsyncResult) As String Implements RENTETORSoap.EndGetUserFolderPath
            Return MyBase.Channel.EndGetUserFolderPath(result)
        End Function
        
        ''' <summary>
        ''' Reads four positions back out of the array. For example, GetUserFolderPathAsync(1, 2,
        ''' "a", "b.txt") packs {1, 2, "a", "b.txt"}, so UID = 1, PID = 2, xPathType = "a" and
        ''' fileName = "b.txt".
        ''' </summary>
        Private Function OnBeginGetUserFolderPath(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim xPathType As String
            xPathType = CType(inValues(2),String)
            Dim fileName As String
            fileName = CType(inValues(3),String)
            Return Me.BeginGetUserFolderPath(UID, PID, xPathType, fileName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the string result into the single Results slot.
        ''' </summary>
        Private Function OnEndGetUserFolderPath(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String
            retVal = Me.EndGetUserFolderPath(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetUserFolderPathCompleted only if a handler is attached, carrying Error,
        ''' Cancelled and UserState through unchanged.
        ''' </summary>
        Private Sub OnGetUserFolderPathCompleted(ByVal state As Object)
            If (Not (Me.GetUserFolderPathCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetUserFolderPathCompleted(Me, New GetUserFolderPathCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with no user state.
        ''' </summary>
        Public Overloads Sub GetUserFolderPathAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String)
            Me.GetUserFolderPathAsync(UID, PID, xPathType, fileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Caches the delegates on first use, then starts the call with a four-element argument
        ''' array.
        ''' </summary>
        Public Overloads Sub GetUserFolderPathAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal userState As Object)
            If (Me.onBeginGetUserFolderPathDelegate Is Nothing) Then
                Me.onBeginGetUserFolderPathDelegate = AddressOf Me.OnBeginGetUserFolderPath
            End If
            If (Me.onEndGetUserFolderPathDelegate Is Nothing) Then
                Me.onEndGetUserFolderPathDelegate = AddressOf Me.OnEndGetUserFolderPath
            End If
            If (Me.onGetUserFolderPathCompletedDelegate Is Nothing) Then
                Me.onGetUserFolderPathCompletedDelegate = AddressOf Me.OnGetUserFolderPathCompleted
            End If
            ' The order {UID, PID, xPathType, fileName} is read back by index in
            ' OnBeginGetUserFolderPath. Reordering only one side would swap the two strings
            ' silently.
            MyBase.InvokeAsync(Me.onBeginGetUserFolderPathDelegate, New Object() {UID, PID, xPathType, fileName}, Me.onEndGetUserFolderPathDelegate, Me.onGetUserFolderPathCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Message-contract form: the request and response objects carry the parameters and the
        ''' result, which is why the loose-parameter overload below exists for ordinary callers.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetMapImageByName(ByVal request As GetMapImageByNameRequest) As GetMapImageByNameResponse Implements RENTETORSoap.GetMapImageByName
            Return MyBase.Channel.GetMapImageByName(request)
        End Function
        
        ''' <summary>
        ''' Builds a GetMapImageByNameRequest from three strings and returns only
        ''' GetMapImageByNameResult, so callers get the image bytes without handling message
        ''' objects. UID and PID are strings here, unlike in the folder operations.
        ''' </summary>
        Public Function GetMapImageByName(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String) As Byte()
            Dim inValue As GetMapImageByNameRequest = New GetMapImageByNameRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.MapImageName = MapImageName
            ' The cast to RENTETORSoap routes the call through the interface member, so it reaches
            ' the wrapped version rather than this overload.
            Dim retVal As GetMapImageByNameResponse = CType(Me,RENTETORSoap).GetMapImageByName(inValue)
            Return retVal.GetMapImageByNameResult
        End Function
        
        ''' <summary>
        ''' Starts the message-contract call on the channel. It is finished by the interface's End
        ''' member, which is implemented below under a prefixed name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMapImageByName(ByVal request As GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginGetMapImageByName
            Return MyBase.Channel.BeginGetMapImageByName(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Loose-parameter Begin overload. It fills the request the same way as the synchronous
        ''' overload and starts the call through the interface member.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetMapImageByName(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As GetMapImageByNameRequest = New GetMapImageByNameRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.MapImageName = MapImageName
            ' The returned IAsyncResult is the channel's own, so it must be completed with
            ' EndGetMapImageByName on this same client.
            Return CType(Me,RENTETORSoap).BeginGetMapImageByName(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Implements the interface's End member under a different name, because the
        ''' Byte()-returning EndGetMapImageByName below takes the same parameter, and Visual Basic
        ''' cannot overload on return type alone.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_RENTETORSoap_EndGetMapImageByName(ByVal result As System.IAsyncResult) As GetMapImageByNameResponse Implements RENTETORSoap.EndGetMapImageByName
            Return MyBase.Channel.EndGetMapImageByName(result)
        End Function
        
        ''' <summary>
        ''' Reaches the renamed implementation through the interface cast, then keeps only the byte
        ''' array from the response object.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As Byte()
            Dim retVal As GetMapImageByNameResponse = CType(Me,RENTETORSoap).EndGetMapImageByName(result)
            Return retVal.GetMapImageByNameResult
        End Function
        
        ''' <summary>
        ''' Unpacks UID, PID and MapImageName from indices 0 to 2, all as strings, matching the
        ''' array built in GetMapImageByNameAsync.
        ''' </summary>
        Private Function OnBeginGetMapImageByName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String
            UID = CType(inValues(0),String)
            Dim PID As String
            PID = CType(inValues(1),String)
            Dim MapImageName As String
            MapImageName = CType(inValues(2),String)
            Return Me.BeginGetMapImageByName(UID, PID, MapImageName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Calls the Byte() overload of EndGetMapImageByName, so Results(0) holds the image bytes
        ''' rather than the response object.
        ''' </summary>
        Private Function OnEndGetMapImageByName(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Byte()
            retVal = Me.EndGetMapImageByName(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetMapImageByNameCompleted only when a handler is attached. Errors from
        ''' OnEndGetMapImageByName arrive in e.Error.
        ''' </summary>
        Private Sub OnGetMapImageByNameCompleted(ByVal state As Object)
            If (Not (Me.GetMapImageByNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMapImageByNameCompleted(Me, New GetMapImageByNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with Nothing as user state.
        ''' </summary>
        Public Overloads Sub GetMapImageByNameAsync(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String)
            Me.GetMapImageByNameAsync(UID, PID, MapImageName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Caches the three delegates on first use, then starts the call with the string arguments
        ''' in the order that OnBeginGetMapImageByName reads them.
        ''' </summary>
        Public Overloads Sub GetMapImageByNameAsync(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String, ByVal userState As Object)
            If (Me.onBeginGetMapImageByNameDelegate Is Nothing) Then
                Me.onBeginGetMapImageByNameDelegate = AddressOf Me.OnBeginGetMapImageByName
            End If
            If (Me.onEndGetMapImageByNameDelegate Is Nothing) Then
                Me.onEndGetMapImageByNameDelegate = AddressOf Me.OnEndGetMapImageByName
            End If
            If (Me.onGetMapImageByNameCompletedDelegate Is Nothing) Then
                Me.onGetMapImageByNameCompletedDelegate = AddressOf Me.OnGetMapImageByNameCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetMapImageByNameDelegate, New Object() {UID, PID, MapImageName}, Me.onEndGetMapImageByNameDelegate, Me.onGetMapImageByNameCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Message-contract form of the thumbnail call. The loose-parameter overload below wraps
        ''' it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectThumbnail(ByVal request As GetProjectThumbnailRequest) As GetProjectThumbnailResponse Implements RENTETORSoap.GetProjectThumbnail
            Return MyBase.Channel.GetProjectThumbnail(request)
        End Function
        
        ''' <summary>
        ''' Packs UID, PID, width and height into a GetProjectThumbnailRequest and returns only the
        ''' result bytes. The sizes get no range check here, so zero or negative values reach the
        ''' service as given.
        ''' </summary>
        Public Function GetProjectThumbnail(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer) As Byte()
            Dim inValue As GetProjectThumbnailRequest = New GetProjectThumbnailRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.width = width
            inValue.height = height
            Dim retVal As GetProjectThumbnailResponse = CType(Me,RENTETORSoap).GetProjectThumbnail(inValue)
            Return retVal.GetProjectThumbnailResult
        End Function
        
        ''' <summary>
        ''' Starts the message-contract call on the channel. It is completed by the renamed
        ''' interface End member.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectThumbnail(ByVal request As GetProjectThumbnailRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginGetProjectThumbnail
            Return MyBase.Channel.BeginGetProjectThumbnail(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Builds the same request as the synchronous overload and starts it through the interface
        ''' member, so the channel receives the message object.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectThumbnail(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As GetProjectThumbnailRequest = New GetProjectThumbnailRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.width = width
            inValue.height = height
            Return CType(Me,RENTETORSoap).BeginGetProjectThumbnail(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Named with a prefix because the Byte()-returning EndGetProjectThumbnail has the same
        ''' parameter list and differs only in return type.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_RENTETORSoap_EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As GetProjectThumbnailResponse Implements RENTETORSoap.EndGetProjectThumbnail
            Return MyBase.Channel.EndGetProjectThumbnail(result)
        End Function
        
        ''' <summary>
        ''' Routes through the interface cast to reach the renamed member, then unwraps
        ''' GetProjectThumbnailResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As Byte()
            Dim retVal As GetProjectThumbnailResponse = CType(Me,RENTETORSoap).EndGetProjectThumbnail(result)
            Return retVal.GetProjectThumbnailResult
        End Function
        
        ''' <summary>
        ''' Reads two strings and then two Integers. For example, GetProjectThumbnailAsync("u", "p",
        ''' 64, 48) packs {"u", "p", 64, 48}, giving width = 64 and height = 48.
        ''' </summary>
        Private Function OnBeginGetProjectThumbnail(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String
            UID = CType(inValues(0),String)
            Dim PID As String
            PID = CType(inValues(1),String)
            Dim width As Integer
            width = CType(inValues(2),Integer)
            Dim height As Integer
            height = CType(inValues(3),Integer)
            Return Me.BeginGetProjectThumbnail(UID, PID, width, height, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Uses the Byte() overload of EndGetProjectThumbnail, so the boxed result is the thumbnail
        ''' bytes.
        ''' </summary>
        Private Function OnEndGetProjectThumbnail(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Byte()
            retVal = Me.EndGetProjectThumbnail(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetProjectThumbnailCompleted only if a handler is attached; otherwise the
        ''' completion, including any error, is ignored.
        ''' </summary>
        Private Sub OnGetProjectThumbnailCompleted(ByVal state As Object)
            If (Not (Me.GetProjectThumbnailCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs
                e = CType(state,System.ServiceModel.ClientBase(Of RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectThumbnailCompleted(Me, New GetProjectThumbnailCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the call with no user state.
        ''' </summary>
        Public Overloads Sub GetProjectThumbnailAsync(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer)
            Me.GetProjectThumbnailAsync(UID, PID, width, height, Nothing)
        End Sub
        
        ''' <summary>
        ''' Caches the three delegates on first use, then starts the call with {UID, PID, width,
        ''' height} in the order OnBeginGetProjectThumbnail expects.
        ''' </summary>
        Public Overloads Sub GetProjectThumbnailAsync(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer, ByVal userState As Object)
            If (Me.onBeginGetProjectThumbnailDelegate Is Nothing) Then
                Me.onBeginGetProjectThumbnailDelegate = AddressOf Me.OnBeginGetProjectThumbnail
            End If
            If (Me.onEndGetProjectThumbnailDelegate Is Nothing) Then
                Me.onEndGetProjectThumbnailDelegate = AddressOf Me.OnEndGetProjectThumbnail
            End If
            If (Me.onGetProjectThumbnailCompletedDelegate Is Nothing) Then
                Me.onGetProjectThumbnailCompletedDelegate = AddressOf Me.OnGetProjectThumbnailCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetProjectThumbnailDelegate, New Object() {UID, PID, width, height}, Me.onEndGetProjectThumbnailDelegate, Me.onGetProjectThumbnailCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Message-contract form of the save call. The loose-parameter overload below builds its
        ''' request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SaveMapImage(ByVal request As SaveMapImageRequest) As SaveMapImageResponse Implements RENTETORSoap.SaveMapImage
            Return MyBase.Channel.SaveMapImage(request)
        End Function
        
        ''' <summary>
        ''' Fills a SaveMapImageRequest and returns only its Boolean result. Here PID is an Integer
        ''' while UID stays a String, unlike in GetMapImageByName, where both are strings.
        ''' </summary>
        Public Function SaveMapImage(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String) As Boolean
            Dim inValue As SaveMapImageRequest = New SaveMapImageRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.imgBytes = imgBytes
            inValue.ImageName = ImageName
            Dim retVal As SaveMapImageResponse = CType(Me,RENTETORSoap).SaveMapImage(inValue)
            Return retVal.SaveMapImageResult
        End Function
        
        ''' <summary>
        ''' Starts the message-contract save on the channel. It is finished by the renamed interface
        ''' End member.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveMapImage(ByVal request As SaveMapImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RENTETORSoap.BeginSaveMapImage
            Return MyBase.Channel.BeginSaveMapImage(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Loose-parameter Begin overload. It builds the same request as SaveMapImage and starts it
        ''' through the interface member.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveMapImage(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As SaveMapImageRequest = New SaveMapImageRequest
            inValue.UID = UID
            inValue.PID = PID
            inValue.imgBytes = imgBytes
            inValue.ImageName = ImageName
            Return CType(Me,RENTETORSoap).BeginSaveMapImage(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Carries a prefixed name because the Boolean-returning EndSaveMapImage below has the same
        ''' parameter and Visual Basic cannot overload on return type alone.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_RENTETORSoap_EndSaveMapImage(ByVal result As System.IAsyncResult) As SaveMapImageResponse Implements RENTETORSoap.EndSaveMapImage
            Return MyBase.Channel.EndSaveMapImage(result)
        End Function
        
        ''' <summary>
        ''' Goes through the interface cast to the renamed member and returns only
        ''' SaveMapImageResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndSaveMapImage(ByVal result As System.IAsyncResult) As Boolean
            Dim retVal As SaveMapImageResponse = CType(Me,RENTETORSoap).EndSaveMapImage(result)
            Return retVal.SaveMapImageResult
        End Function
        
        ''' <summary>
        ''' Index 2 is cast back to Byte(), so it must hold a byte array. The order is UID, PID,
        ''' imgBytes, ImageName, with PID as an Integer.
        ''' </summary>
        Private Function OnBeginSaveMapImage(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String
            UID = CType(inValues(0),String)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim imgBytes() As Byte
            imgBytes = CType(inValues(2),Byte())
            Dim ImageName As String
            ImageName = CType(inValues(3),String)
            Return Me.BeginSaveMapImage(UID, PID, imgBytes, ImageName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Calls the Boolean overload of EndSaveMapImage, so the boxed value is the save result
        ''' rather than the response object.
        ''' </summary>
        Private Function OnEndSaveMapImage(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean
            retVal = Me.EndSaveMapImage(result)
            Return New Object() {retVal}
        End Function
        
    End Class
    
End Namespace
