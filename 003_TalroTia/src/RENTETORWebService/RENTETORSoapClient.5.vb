' Wraps several SOAP operations of the RENTETORSoap contract for a WCF client built on ClientBase,
' offering them in up to three call styles. A synchronous method forwards straight to
' MyBase.Channel, and a Begin/End pair forwards the asynchronous pattern to the same channel. An
' XxxAsync method hands three cached delegates, OnBeginXxx, OnEndXxx and OnXxxCompleted, to
' ClientBase.InvokeAsync. In that event-based path the arguments travel boxed in an Object array
' that OnBeginXxx unpacks by position. OnEndXxx wraps the single result in a new Object array, and
' OnXxxCompleted turns the base completion arguments into the operation's typed event.
' SaveZippedImages alone goes through request and response wrapper objects, which its
' flat-parameter overloads build and unwrap.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' Completion callback that SaveMapImageAsync gives to InvokeAsync. ClientBase posts it
        ''' through the AsyncOperation it created when the call started, so handlers run on the
        ''' synchronization context that was current at that moment, such as a UI thread.
        ''' </summary>
        Private Sub OnSaveMapImageCompleted(ByVal state As Object)
            ' SaveMapImageCompletedEvent is the hidden backing field that Visual Basic generates
            ' for the SaveMapImageCompleted event. Checking it for Nothing skips building the
            ' typed arguments when no handler is attached, and in that case the outcome of the
            ' call is not reported anywhere.
            If (Not (Me.SaveMapImageCompletedEvent) Is Nothing) Then
                ' The state object holds the completion arguments InvokeAsync built. Results is
                ' the Object array the end delegate returned, and Error is any exception raised
                ' while the call was being ended.
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Error, Cancelled and UserState pass through unchanged, so the userState given to
                ' SaveMapImageAsync comes back on the event and lets a handler tell overlapping
                ' calls apart.
                RaiseEvent SaveMapImageCompleted(Me, New SaveMapImageCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Supplies Nothing as the user state. With this overload, handlers of
        ''' SaveMapImageCompleted cannot tell concurrent uploads apart by UserState.
        ''' </summary>
        Public Overloads Sub SaveMapImageAsync(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String)
            Me.SaveMapImageAsync(UID, PID, imgBytes, ImageName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts SaveMapImage without blocking. InvokeAsync calls the begin delegate with the
        ''' packed arguments, calls the end delegate once the IAsyncResult completes, and then posts
        ''' the completed delegate with the outcome.
        ''' </summary>
        Public Overloads Sub SaveMapImageAsync(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String, ByVal userState As Object)
            ' Each delegate is created on first use and kept in an instance field, so later calls
            ' on the same client reuse it instead of allocating a new delegate every time.
            If (Me.onBeginSaveMapImageDelegate Is Nothing) Then
                Me.onBeginSaveMapImageDelegate = AddressOf Me.OnBeginSaveMapImage
            End If
            If (Me.onEndSaveMapImageDelegate Is Nothing) Then
                Me.onEndSaveMapImageDelegate = AddressOf Me.OnEndSaveMapImage
            End If
            If (Me.onSaveMapImageCompletedDelegate Is Nothing) Then
                Me.onSaveMapImageCompletedDelegate = AddressOf Me.OnSaveMapImageCompleted
            End If
            ' InvokeAsync passes this array unchanged to the begin delegate as its inValues
            ' parameter. The element order UID, PID, imgBytes, ImageName therefore defines the
            ' positions that delegate has to read, and here PID is boxed as an Integer.
            Me.InvokeAsync(Me.onBeginSaveMapImageDelegate, New Object() {UID, PID, imgBytes, ImageName}, Me.onEndSaveMapImageDelegate, Me.onSaveMapImageCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Contract member that sends a prebuilt SaveZippedImagesRequest over the channel. The
        ''' Advanced attribute hides it from default editor completion lists, which leaves the
        ''' flat-parameter overload below as the visible entry point.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SaveZippedImages(ByVal request As TalroTia.RENTETORWebService.SaveZippedImagesRequest) As TalroTia.RENTETORWebService.SaveZippedImagesResponse Implements TalroTia.RENTETORWebService.RENTETORSoap.SaveZippedImages
            ' MyBase.Channel is the contract proxy held by ClientBase, so service faults and
            ' communication exceptions surface from this call to the caller.
            Return MyBase.Channel.SaveZippedImages(request)
        End Function
        
        ''' <summary>
        ''' Flat-parameter form of the upload. It copies the five arguments into a fresh request
        ''' wrapper, sends the wrapper through the contract member above, and returns only the
        ''' Boolean inside the response.
        ''' </summary>
        Public Function SaveZippedImages(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte) As Boolean
            Dim inValue As TalroTia.RENTETORWebService.SaveZippedImagesRequest = New TalroTia.RENTETORWebService.SaveZippedImagesRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.ListName = ListName
            inValue.xmlStr = xmlStr
            inValue.imgBytes = imgBytes
            ' The call goes through the RENTETORSoap interface so that it binds to the
            ' wrapper-taking contract implementation rather than to this five-parameter overload.
            Dim retVal As TalroTia.RENTETORWebService.SaveZippedImagesResponse = CType(Me,TalroTia.RENTETORWebService.RENTETORSoap).SaveZippedImages(inValue)
            ' The Boolean is read straight from the response wrapper, so if retVal is Nothing this
            ' line raises NullReferenceException instead of returning False.
            Return retVal.SaveZippedImagesResult
        End Function
        
        ''' <summary>
        ''' Begin half of the asynchronous pattern for the wrapper form. The IAsyncResult it returns
        ''' must later be passed to an End method on this same client to obtain the response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveZippedImages(ByVal request As TalroTia.RENTETORWebService.SaveZippedImagesRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginSaveZippedImages
            Return MyBase.Channel.BeginSaveZippedImages(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Builds the same request wrapper as the synchronous flat overload, then starts the call
        ''' through the interface. It pairs with the Boolean-returning EndSaveZippedImages below,
        ''' and it is also the method OnBeginSaveZippedImages uses for the event-based path.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveZippedImages(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As TalroTia.RENTETORWebService.SaveZippedImagesRequest = New TalroTia.RENTETORWebService.SaveZippedImagesRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.ListName = ListName
            inValue.xmlStr = xmlStr
            inValue.imgBytes = imgBytes
            Return CType(Me,TalroTia.RENTETORWebService.RENTETORSoap).BeginSaveZippedImages(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' This contract member has a distinct name because the public EndSaveZippedImages below
        ''' takes the same IAsyncResult parameter but returns Boolean, and Visual Basic cannot
        ''' overload on return type alone. The Implements clause is what binds it to the interface.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_RENTETORSoap_EndSaveZippedImages(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.SaveZippedImagesResponse Implements TalroTia.RENTETORWebService.RENTETORSoap.EndSaveZippedImages
            Return MyBase.Channel.EndSaveZippedImages(result)
        End Function
        
        ''' <summary>
        ''' Completes a call started by either BeginSaveZippedImages overload, blocking until the
        ''' response is available if it has not yet arrived, and unwraps the Boolean result.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndSaveZippedImages(ByVal result As System.IAsyncResult) As Boolean
            ' The interface cast routes to RENTETORWebService_RENTETORSoap_EndSaveZippedImages,
            ' which returns the response wrapper. Calling EndSaveZippedImages by name here would
            ' call this method again.
            Dim retVal As TalroTia.RENTETORWebService.SaveZippedImagesResponse = CType(Me,TalroTia.RENTETORWebService.RENTETORSoap).EndSaveZippedImages(result)
            Return retVal.SaveZippedImagesResult
        End Function
        
        ''' <summary>
        ''' Begin delegate for InvokeAsync. It unpacks the array built by SaveZippedImagesAsync by
        ''' position (0 UID, 1 PID, 2 ListName, 3 xmlStr, 4 imgBytes) and starts the flat-parameter
        ''' Begin call with the callback and state supplied by InvokeAsync.
        ''' </summary>
        Private Function OnBeginSaveZippedImages(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            ' In this operation both UID and PID are Strings. SaveMapImage boxes an Integer PID,
            ' and the other operations here use an Integer UID, so code copied between these
            ' methods has to keep each operation's own types.
            Dim PID As String = CType(inValues(1),String)
            Dim ListName As String = CType(inValues(2),String)
            Dim xmlStr As String = CType(inValues(3),String)
            ' CType from Object to a Byte array is a reference conversion, so it yields the
            ' caller's array itself rather than a copy.
            Dim imgBytes() As Byte = CType(inValues(4),Byte())
            Return Me.BeginSaveZippedImages(UID, PID, ListName, xmlStr, imgBytes, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End delegate. It completes the call through the Boolean-returning EndSaveZippedImages
        ''' and boxes that value as the only element of the array. InvokeAsync passes this array on
        ''' as Results, so Results has exactly one element, at index 0.
        ''' </summary>
        Private Function OnEndSaveZippedImages(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndSaveZippedImages(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Follows the same completion pattern as SaveMapImage. SaveZippedImagesCompleted is raised
        ''' only when a handler is attached, and it carries the one-element Results array, any
        ''' Error, the Cancelled flag and the caller's UserState.
        ''' </summary>
        Private Sub OnSaveZippedImagesCompleted(ByVal state As Object)
            If (Not (Me.SaveZippedImagesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent SaveZippedImagesCompleted(Me, New SaveZippedImagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Starts the zipped upload with Nothing as user state. Use the next overload to tag
        ''' concurrent uploads.
        ''' </summary>
        Public Overloads Sub SaveZippedImagesAsync(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte)
            Me.SaveZippedImagesAsync(UID, PID, ListName, xmlStr, imgBytes, Nothing)
        End Sub
        
        Public Overloads Sub SaveZippedImagesAsync(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte, ByVal userState As Object)
            ' The three delegates for this operation are created lazily and cached in instance
            ' fields. The same instances are then reused by every later SaveZippedImagesAsync call
            ' on this client.
            If (Me.onBeginSaveZippedImagesDelegate Is Nothing) Then
                Me.onBeginSaveZippedImagesDelegate = AddressOf Me.OnBeginSaveZippedImages
            End If
            If (Me.onEndSaveZippedImagesDelegate Is Nothing) Then
                Me.onEndSaveZippedImagesDelegate = AddressOf Me.OnEndSaveZippedImages
            End If
            If (Me.onSaveZippedImagesCompletedDelegate Is Nothing) Then
                Me.onSaveZippedImagesCompletedDelegate = AddressOf Me.OnSaveZippedImagesCompleted
            End If
            ' The arguments are boxed in the order UID, PID, ListName, xmlStr, imgBytes, which is
            ' exactly the index order OnBeginSaveZippedImages unpacks. Adding or reordering a
            ' parameter means changing both places together.
            Me.InvokeAsync(Me.onBeginSaveZippedImagesDelegate, New Object() {UID, PID, ListName, xmlStr, imgBytes}, Me.onEndSaveZippedImagesDelegate, Me.onSaveZippedImagesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Synchronous DeletePoiList. The contract declares its result as Object, so callers get
        ''' whatever the channel deserialized and must cast it themselves.
        ''' </summary>
        Public Function DeletePoiList(ByVal UID As Integer, ByVal ListName As String) As Object Implements TalroTia.RENTETORWebService.RENTETORSoap.DeletePoiList
            Return MyBase.Channel.DeletePoiList(UID, ListName)
        End Function
        
        ''' <summary>
        ''' Begin half of DeletePoiList. Unlike SaveZippedImages, the contract takes bare parameters
        ''' here, so the Begin and End methods forward to the channel without any wrapper objects.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeletePoiList(ByVal UID As Integer, ByVal ListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginDeletePoiList
            Return MyBase.Channel.BeginDeletePoiList(UID, ListName, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeletePoiList(ByVal result As System.IAsyncResult) As Object Implements TalroTia.RENTETORWebService.RENTETORSoap.EndDeletePoiList
            Return MyBase.Channel.EndDeletePoiList(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is unboxed as the Integer UID that DeletePoiListAsync placed there, and index 1
        ''' is read as ListName.
        ''' </summary>
        Private Function OnBeginDeletePoiList(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim ListName As String = CType(inValues(1),String)
            Return Me.BeginDeletePoiList(UID, ListName, callback, asyncState)
        End Function
        
        Private Function OnEndDeletePoiList(ByVal result As System.IAsyncResult) As Object()
            ' The result is already typed Object, but it is still placed inside a one-element
            ' array, because InvokeAsync expects the end delegate to return an Object array.
            Dim retVal As Object = Me.EndDeletePoiList(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeletePoiListCompleted only for attached handlers. The untyped service result
        ''' sits at index 0 of e.Results.
        ''' </summary>
        Private Sub OnDeletePoiListCompleted(ByVal state As Object)
            If (Not (Me.DeletePoiListCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeletePoiListCompleted(Me, New DeletePoiListCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the three-parameter overload with Nothing as user state.
        ''' </summary>
        Public Overloads Sub DeletePoiListAsync(ByVal UID As Integer, ByVal ListName As String)
            Me.DeletePoiListAsync(UID, ListName, Nothing)
        End Sub
        
        Public Overloads Sub DeletePoiListAsync(ByVal UID As Integer, ByVal ListName As String, ByVal userState As Object)
            If (Me.onBeginDeletePoiListDelegate Is Nothing) Then
                Me.onBeginDeletePoiListDelegate = AddressOf Me.OnBeginDeletePoiList
            End If
            If (Me.onEndDeletePoiListDelegate Is Nothing) Then
                Me.onEndDeletePoiListDelegate = AddressOf Me.OnEndDeletePoiList
            End If
            If (Me.onDeletePoiListCompletedDelegate Is Nothing) Then
                Me.onDeletePoiListCompletedDelegate = AddressOf Me.OnDeletePoiListCompleted
            End If
            ' The array holds UID first and ListName second, matching indexes 0 and 1 in
            ' OnBeginDeletePoiList. UID is boxed as an Integer here, so the unboxing CType there
            ' receives the matching type.
            Me.InvokeAsync(Me.onBeginDeletePoiListDelegate, New Object() {UID, ListName}, Me.onEndDeletePoiListDelegate, Me.onDeletePoiListCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' First of three parameterless list fetches (One, Two and Three). All three return
        ''' PoiImageListData and share the same code shape; they differ only in the contract
        ''' operation they invoke.
        ''' </summary>
        Public Function GetDefaultPoiImageListOneEx() As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.GetDefaultPoiImageListOneEx
            ' Visual Basic allows a parameterless method to be called without parentheses, so this
            ' line calls the contract operation rather than reading a property.
            Return MyBase.Channel.GetDefaultPoiImageListOneEx
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListOneEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetDefaultPoiImageListOneEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListOneEx(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetDefaultPoiImageListOneEx
            Return MyBase.Channel.EndGetDefaultPoiImageListOneEx(result)
        End Function
        
        ''' <summary>
        ''' inValues is ignored because GetDefaultPoiImageListOneExAsync passes Nothing for it. Only
        ''' the callback and state from InvokeAsync are forwarded.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListOneEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListOneEx(callback, asyncState)
        End Function
        
        Private Function OnEndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As Object()
            ' The PoiImageListData reference is boxed as the single element of the Results array.
            Dim retVal As TalroTia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListOneEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListOneExCompleted only for attached handlers, carrying the
        ''' one-element Results array.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListOneExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListOneExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListOneExCompleted(Me, New GetDefaultPoiImageListOneExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListOneExAsync()
            Me.GetDefaultPoiImageListOneExAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListOneExAsync(ByVal userState As Object)
            If (Me.onBeginGetDefaultPoiImageListOneExDelegate Is Nothing) Then
                Me.onBeginGetDefaultPoiImageListOneExDelegate = AddressOf Me.OnBeginGetDefaultPoiImageListOneEx
            End If
            If (Me.onEndGetDefaultPoiImageListOneExDelegate Is Nothing) Then
                Me.onEndGetDefaultPoiImageListOneExDelegate = AddressOf Me.OnEndGetDefaultPoiImageListOneEx
            End If
            If (Me.onGetDefaultPoiImageListOneExCompletedDelegate Is Nothing) Then
                Me.onGetDefaultPoiImageListOneExCompletedDelegate = AddressOf Me.OnGetDefaultPoiImageListOneExCompleted
            End If
            ' Nothing is passed instead of an argument array because the begin delegate reads no
            ' arguments. Adding a parameter to this operation would require building an array here
            ' and unpacking it in OnBeginGetDefaultPoiImageListOneEx.
            Me.InvokeAsync(Me.onBeginGetDefaultPoiImageListOneExDelegate, Nothing, Me.onEndGetDefaultPoiImageListOneExDelegate, Me.onGetDefaultPoiImageListOneExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same pattern as the One variant, but bound to the GetDefaultPoiImageListTwoEx contract
        ''' operation.
        ''' </summary>
        Public Function GetDefaultPoiImageListTwoEx() As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.GetDefaultPoiImageListTwoEx
            Return MyBase.Channel.GetDefaultPoiImageListTwoEx
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListTwoEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetDefaultPoiImageListTwoEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListTwoEx(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetDefaultPoiImageListTwoEx
            Return MyBase.Channel.EndGetDefaultPoiImageListTwoEx(result)
        End Function
        
        ''' <summary>
        ''' Like the One variant, it ignores inValues, which GetDefaultPoiImageListTwoExAsync passes
        ''' as Nothing.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListTwoEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListTwoEx(callback, asyncState)
        End Function
        
        Private Function OnEndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListTwoEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListTwoExCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListTwoExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListTwoExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListTwoExCompleted(Me, New GetDefaultPoiImageListTwoExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListTwoExAsync()
            Me.GetDefaultPoiImageListTwoExAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListTwoExAsync(ByVal userState As Object)
            If (Me.onBeginGetDefaultPoiImageListTwoExDelegate Is Nothing) Then
                Me.onBeginGetDefaultPoiImageListTwoExDelegate = AddressOf Me.OnBeginGetDefaultPoiImageListTwoEx
            End If
            If (Me.onEndGetDefaultPoiImageListTwoExDelegate Is Nothing) Then
                Me.onEndGetDefaultPoiImageListTwoExDelegate = AddressOf Me.OnEndGetDefaultPoiImageListTwoEx
            End If
            If (Me.onGetDefaultPoiImageListTwoExCompletedDelegate Is Nothing) Then
                Me.onGetDefaultPoiImageListTwoExCompletedDelegate = AddressOf Me.OnGetDefaultPoiImageListTwoExCompleted
            End If
            ' Passes Nothing as the argument array, since OnBeginGetDefaultPoiImageListTwoEx reads
            ' none.
            Me.InvokeAsync(Me.onBeginGetDefaultPoiImageListTwoExDelegate, Nothing, Me.onEndGetDefaultPoiImageListTwoExDelegate, Me.onGetDefaultPoiImageListTwoExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same pattern again, bound to the GetDefaultPoiImageListThreeEx contract operation.
        ''' </summary>
        Public Function GetDefaultPoiImageListThreeEx() As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.GetDefaultPoiImageListThreeEx
            Return MyBase.Channel.GetDefaultPoiImageListThreeEx
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListThreeEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetDefaultPoiImageListThreeEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListThreeEx(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetDefaultPoiImageListThreeEx
            Return MyBase.Channel.EndGetDefaultPoiImageListThreeEx(result)
        End Function
        
        ''' <summary>
        ''' Ignores inValues, which GetDefaultPoiImageListThreeExAsync passes as Nothing.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListThreeEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListThreeEx(callback, asyncState)
        End Function
        
        Private Function OnEndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListThreeEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListThreeExCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListThreeExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListThreeExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListThreeExCompleted(Me, New GetDefaultPoiImageListThreeExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListThreeExAsync()
            Me.GetDefaultPoiImageListThreeExAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListThreeExAsync(ByVal userState As Object)
            If (Me.onBeginGetDefaultPoiImageListThreeExDelegate Is Nothing) Then
                Me.onBeginGetDefaultPoiImageListThreeExDelegate = AddressOf Me.OnBeginGetDefaultPoiImageListThreeEx
            End If
            If (Me.onEndGetDefaultPoiImageListThreeExDelegate Is Nothing) Then
                Me.onEndGetDefaultPoiImageListThreeExDelegate = AddressOf Me.OnEndGetDefaultPoiImageListThreeEx
            End If
            If (Me.onGetDefaultPoiImageListThreeExCompletedDelegate Is Nothing) Then
                Me.onGetDefaultPoiImageListThreeExCompletedDelegate = AddressOf Me.OnGetDefaultPoiImageListThreeExCompleted
            End If
            ' Passes Nothing as the argument array, since OnBeginGetDefaultPoiImageListThreeEx
            ' reads none.
            Me.InvokeAsync(Me.onBeginGetDefaultPoiImageListThreeExDelegate, Nothing, Me.onEndGetDefaultPoiImageListThreeExDelegate, Me.onGetDefaultPoiImageListThreeExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns list names for a numeric UID as a String array. Here UID is an Integer, unlike
        ''' the String UID used by SaveZippedImages.
        ''' </summary>
        Public Function GetAllPoiImageListNames(ByVal UID As Integer) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetAllPoiImageListNames
            Return MyBase.Channel.GetAllPoiImageListNames(UID)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetAllPoiImageListNames(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetAllPoiImageListNames
            Return MyBase.Channel.BeginGetAllPoiImageListNames(UID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetAllPoiImageListNames
            Return MyBase.Channel.EndGetAllPoiImageListNames(result)
        End Function
        
        Private Function OnBeginGetAllPoiImageListNames(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Unboxes the single Integer at index 0. For example, after
            ' GetAllPoiImageListNamesAsync(42), inValues(0) is a boxed 42 and UID becomes 42.
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetAllPoiImageListNames(UID, callback, asyncState)
        End Function
        
        Private Function OnEndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As Object()
            ' The whole String array becomes one element. For a reply of three names, e.Results
            ' has length 1, and e.Results(0) is the three-element names array rather than the
            ' first name.
            Dim retVal() As String = Me.EndGetAllPoiImageListNames(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetAllPoiImageListNamesCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetAllPoiImageListNamesCompleted(ByVal state As Object)
            If (Not (Me.GetAllPoiImageListNamesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetAllPoiImageListNamesCompleted(Me, New GetAllPoiImageListNamesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetAllPoiImageListNamesAsync(ByVal UID As Integer)
            Me.GetAllPoiImageListNamesAsync(UID, Nothing)
        End Sub
        
        Public Overloads Sub GetAllPoiImageListNamesAsync(ByVal UID As Integer, ByVal userState As Object)
            If (Me.onBeginGetAllPoiImageListNamesDelegate Is Nothing) Then
                Me.onBeginGetAllPoiImageListNamesDelegate = AddressOf Me.OnBeginGetAllPoiImageListNames
            End If
            If (Me.onEndGetAllPoiImageListNamesDelegate Is Nothing) Then
                Me.onEndGetAllPoiImageListNamesDelegate = AddressOf Me.OnEndGetAllPoiImageListNames
            End If
            If (Me.onGetAllPoiImageListNamesCompletedDelegate Is Nothing) Then
                Me.onGetAllPoiImageListNamesCompletedDelegate = AddressOf Me.OnGetAllPoiImageListNamesCompleted
            End If
            ' Builds a one-element array holding the boxed Integer UID, which matches the single
            ' index read in OnBeginGetAllPoiImageListNames.
            Me.InvokeAsync(Me.onBeginGetAllPoiImageListNamesDelegate, New Object() {UID}, Me.onEndGetAllPoiImageListNamesDelegate, Me.onGetAllPoiImageListNamesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Fetches one named list for a numeric UID. It returns the same PoiImageListData type as
        ''' the three default-list operations.
        ''' </summary>
        Public Function GetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String) As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.GetUserPoiListByName
            Return MyBase.Channel.GetUserPoiListByName(UID, PoiListName)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetUserPoiListByName
            Return MyBase.Channel.BeginGetUserPoiListByName(UID, PoiListName, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetUserPoiListByName(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.PoiImageListData Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetUserPoiListByName
            Return MyBase.Channel.EndGetUserPoiListByName(result)
        End Function
        
        Private Function OnBeginGetUserPoiListByName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Index 0 is the Integer UID and index 1 is PoiListName, in the order
            ' GetUserPoiListByNameAsync packs them.
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PoiListName As String = CType(inValues(1),String)
            Return Me.BeginGetUserPoiListByName(UID, PoiListName, callback, asyncState)
        End Function
        
        Private Function OnEndGetUserPoiListByName(ByVal result As System.IAsyncResult) As Object()
            ' The PoiImageListData result is boxed as the only element of the Results array.
            Dim retVal As TalroTia.RENTETORWebService.PoiImageListData = Me.EndGetUserPoiListByName(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetUserPoiListByNameCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetUserPoiListByNameCompleted(ByVal state As Object)
            If (Not (Me.GetUserPoiListByNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetUserPoiListByNameCompleted(Me, New GetUserPoiListByNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetUserPoiListByNameAsync(ByVal UID As Integer, ByVal PoiListName As String)
            Me.GetUserPoiListByNameAsync(UID, PoiListName, Nothing)
        End Sub
        
        Public Overloads Sub GetUserPoiListByNameAsync(ByVal UID As Integer, ByVal PoiListName As String, ByVal userState As Object)
            If (Me.onBeginGetUserPoiListByNameDelegate Is Nothing) Then
                Me.onBeginGetUserPoiListByNameDelegate = AddressOf Me.OnBeginGetUserPoiListByName
            End If
            If (Me.onEndGetUserPoiListByNameDelegate Is Nothing) Then
                Me.onEndGetUserPoiListByNameDelegate = AddressOf Me.OnEndGetUserPoiListByName
            End If
            If (Me.onGetUserPoiListByNameCompletedDelegate Is Nothing) Then
                Me.onGetUserPoiListByNameCompletedDelegate = AddressOf Me.OnGetUserPoiListByNameCompleted
            End If
            ' The array holds UID first and PoiListName second, matching indexes 0 and 1 in
            ' OnBeginGetUserPoiListByName.
            Me.InvokeAsync(Me.onBeginGetUserPoiListByNameDelegate, New Object() {UID, PoiListName}, Me.onEndGetUserPoiListByNameDelegate, Me.onGetUserPoiListByNameCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends a single string and returns a String array. The string is passed to the channel as
        ''' given, so any URL encoding of the XML has to be done by the caller beforehand.
        ''' </summary>
        Public Function SaveData(ByVal UrlEncodedXml As String) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.SaveData
            Return MyBase.Channel.SaveData(UrlEncodedXml)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveData(ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginSaveData
            Return MyBase.Channel.BeginSaveData(UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndSaveData(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndSaveData
            Return MyBase.Channel.EndSaveData(result)
        End Function
        
        Private Function OnBeginSaveData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Reads the lone string at index 0 as the XML argument.
            Dim UrlEncodedXml As String = CType(inValues(0),String)
            Return Me.BeginSaveData(UrlEncodedXml, callback, asyncState)
        End Function
        
        Private Function OnEndSaveData(ByVal result As System.IAsyncResult) As Object()
            ' As with GetAllPoiImageListNames, the whole String array becomes element 0 of
            ' Results, not a spread of its items.
            Dim retVal() As String = Me.EndSaveData(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises SaveDataCompleted only when a handler is attached. Like the other completion
        ''' callbacks, it is posted by InvokeAsync through the context captured when the call
        ''' started.
        ''' </summary>
        Private Sub OnSaveDataCompleted(ByVal state As Object)
            If (Not (Me.SaveDataCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent SaveDataCompleted(Me, New SaveDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the overload that also takes a user state, passing Nothing for it.
        ''' </summary>
        Public Overloads Sub SaveDataAsync(ByVal UrlEncodedXml As String)
            Me.SaveDataAsync(UrlEncodedXml, Nothing)
        End Sub
        
    End Class
    
End Namespace
