' Client-side proxy members that send ManagerApiSoap service calls over a WCF ClientBase channel
' and offer each operation as a blocking call, a Begin/End pair, and an Async method that raises a
' Completed event. For the thumbnail, map image and zipped image operations, loose-argument
' overloads pack their values into a request object, call the interface member that talks to
' Channel, and return the single result field of the response. The Async methods store three
' delegates per operation in fields and hand them to ClientBase.InvokeAsync, which runs the
' matching OnBegin, OnEnd and OnCompleted helpers in that order. Arguments travel from an Async
' method to its OnBegin helper as an Object array, so the positions used on both sides must agree.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization


Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        ''' <summary>
        ''' Builds a GetProjectThumbnailRequest from the four loose arguments and starts the call
        ''' without blocking. callback and asyncState are passed on unchanged, and the returned
        ''' IAsyncResult must later be given to EndGetProjectThumbnail to collect the bytes.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetProjectThumbnail(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As GetProjectThumbnailRequest = New GetProjectThumbnailRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.width = width
            inValue.height = height
            ' The cast sends the call to the interface member that takes the request object, which
            ' is the one bound to the channel.
            Return CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).BeginGetProjectThumbnail(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Implements the interface End member and returns the whole response message from Channel.
        ''' Its name differs from the interface member, so the Byte() overload below can keep the
        ''' plain name. It expects the IAsyncResult returned by the matching Begin call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_ManagerApiSoap_EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.GetProjectThumbnailResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetProjectThumbnail
            Return MyBase.Channel.EndGetProjectThumbnail(result)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As Byte()
            ' The cast to ManagerApiSoap sends this call to the interface member
            ' RENTETORWebService_ManagerApiSoap_EndGetProjectThumbnail. Calling
            ' Me.EndGetProjectThumbnail(result) here would bind to this same Byte() overload and
            ' recurse until the stack overflows.
            Dim retVal As GetProjectThumbnailResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).EndGetProjectThumbnail(result)
            ' Only the result field of the response is handed back. This line relies on the
            ' channel returning a response object rather than Nothing.
            Return retVal.GetProjectThumbnailResult
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync to start the call. It unpacks the array that
        ''' GetProjectThumbnailAsync built: index 0 is UID, 1 is PID, 2 is width and 3 is height.
        ''' For example, GetProjectThumbnailAsync("a", "b", 120, 90) arrives as {"a", "b", 120, 90},
        ''' and width becomes 120 again after unboxing.
        ''' </summary>
        Private Function OnBeginGetProjectThumbnail(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim PID As String = CType(inValues(1),String)
            ' Width and height are both Integer, so if the packing order in
            ' GetProjectThumbnailAsync were swapped, nothing would fail here and the two sizes
            ' would simply be exchanged.
            Dim width As Integer = CType(inValues(2),Integer)
            Dim height As Integer = CType(inValues(3),Integer)
            Return Me.BeginGetProjectThumbnail(UID, PID, width, height, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync once the operation completes. It wraps the Byte() in a one-element
        ''' array, which InvokeAsync passes on as Results to the completion callback. An exception
        ''' thrown by EndGetProjectThumbnail is caught by InvokeAsync and reported through Error
        ''' instead of reaching the caller directly.
        ''' </summary>
        Private Function OnEndGetProjectThumbnail(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Byte() = Me.EndGetProjectThumbnail(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Receives the InvokeAsyncCompletedEventArgs that InvokeAsync posts through the
        ''' AsyncOperation captured when the call started, so handlers run on that caller's
        ''' synchronization context when there is one. GetProjectThumbnailCompletedEvent is the
        ''' event's backing field, and when no handler is attached the outcome is dropped, including
        ''' any error.
        ''' </summary>
        Private Sub OnGetProjectThumbnailCompleted(ByVal state As Object)
            If (Not (Me.GetProjectThumbnailCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Copies Results, Error, Cancelled and UserState into the operation-specific event
                ' argument type that handlers receive.
                RaiseEvent GetProjectThumbnailCompleted(Me, New GetProjectThumbnailCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without user state. It forwards Nothing, so handlers see UserState as Nothing
        ''' and cannot tell overlapping calls apart by it.
        ''' </summary>
        Public Overloads Sub GetProjectThumbnailAsync(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer)
            Me.GetProjectThumbnailAsync(UID, PID, width, height, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Starts the call and returns at once. The bytes reach the caller only through the
        ''' GetProjectThumbnailCompleted event.
        ''' </summary>
        Public Overloads Sub GetProjectThumbnailAsync(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer, ByVal userState As Object)
            ' Each of the three delegates is created on first use and kept in a field, so later
            ' calls reuse the same instances instead of allocating new ones.
            If (Me.onBeginGetProjectThumbnailDelegate Is Nothing) Then
                Me.onBeginGetProjectThumbnailDelegate = AddressOf Me.OnBeginGetProjectThumbnail
            End If
            If (Me.onEndGetProjectThumbnailDelegate Is Nothing) Then
                Me.onEndGetProjectThumbnailDelegate = AddressOf Me.OnEndGetProjectThumbnail
            End If
            If (Me.onGetProjectThumbnailCompletedDelegate Is Nothing) Then
                Me.onGetProjectThumbnailCompletedDelegate = AddressOf Me.OnGetProjectThumbnailCompleted
            End If
            ' The packing order here is the contract with OnBeginGetProjectThumbnail. userState
            ' comes back unchanged in the completed event, which lets a caller match results to
            ' requests.
            MyBase.InvokeAsync(Me.onBeginGetProjectThumbnailDelegate, New Object() {UID, PID, width, height}, Me.onEndGetProjectThumbnailDelegate, Me.onGetProjectThumbnailCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Interface implementation that sends a ready-made SaveMapImageRequest straight to Channel
        ''' and returns the full response message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SaveMapImage(ByVal request As SynoRia.RENTETORWebService.SaveMapImageRequest) As SynoRia.RENTETORWebService.SaveMapImageResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.SaveMapImage
            Return MyBase.Channel.SaveMapImage(request)
        End Function
        
        ''' <summary>
        ''' Blocking overload that fills a request with the four arguments, sends it, and returns
        ''' only the Boolean result. Here PID is an Integer, unlike the String PID used by the
        ''' thumbnail and zipped-image operations.
        ''' </summary>
        Public Function SaveMapImage(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String) As Boolean
            Dim inValue As SaveMapImageRequest = New SaveMapImageRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.imgBytes = imgBytes
            inValue.ImageName = ImageName
            ' Going through the interface reaches the member bound to ManagerApiSoap.SaveMapImage,
            ' which forwards the request to Channel.
            Dim retVal As SaveMapImageResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).SaveMapImage(inValue)
            Return retVal.SaveMapImageResult
        End Function
        
        ''' <summary>
        ''' Begin half of the request-based form. The IAsyncResult it returns is what the End
        ''' members for this operation expect.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveMapImage(ByVal request As SynoRia.RENTETORWebService.SaveMapImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginSaveMapImage
            Return MyBase.Channel.BeginSaveMapImage(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the request the same way as the blocking SaveMapImage but returns at once. To get
        ''' the Boolean, pass the returned IAsyncResult to EndSaveMapImage.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveMapImage(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As SaveMapImageRequest = New SaveMapImageRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.imgBytes = imgBytes
            inValue.ImageName = ImageName
            Return CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).BeginSaveMapImage(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Interface End implementation that returns the whole SaveMapImageResponse from Channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_ManagerApiSoap_EndSaveMapImage(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.SaveMapImageResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndSaveMapImage
            Return MyBase.Channel.EndSaveMapImage(result)
        End Function
        
        ''' <summary>
        ''' Boolean End overload. The interface-typed call reaches the response-returning End
        ''' member, and only SaveMapImageResult is kept from what it returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndSaveMapImage(ByVal result As System.IAsyncResult) As Boolean
            Dim retVal As SaveMapImageResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).EndSaveMapImage(result)
            Return retVal.SaveMapImageResult
        End Function
        
        ''' <summary>
        ''' Unpacks {UID, PID, imgBytes, ImageName} from SaveMapImageAsync. PID is unboxed as an
        ''' Integer, so a call such as SaveMapImageAsync(u, 7, bytes, n) stores a boxed 7 at index
        ''' 1, and it comes back here as 7.
        ''' </summary>
        Private Function OnBeginSaveMapImage(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim PID As Integer = CType(inValues(1),Integer)
            ' The cast returns the same array object the caller passed to SaveMapImageAsync. No
            ' copy is made on this path.
            Dim imgBytes() As Byte = CType(inValues(2),Byte())
            Dim ImageName As String = CType(inValues(3),String)
            Return Me.BeginSaveMapImage(UID, PID, imgBytes, ImageName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean into a one-element array, which becomes Results in the completed-event
        ''' arguments.
        ''' </summary>
        Private Function OnEndSaveMapImage(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndSaveMapImage(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises SaveMapImageCompleted only when a handler is attached, using the arguments
        ''' InvokeAsync passed as state. Without a handler, the result and any error are discarded.
        ''' </summary>
        Private Sub OnSaveMapImageCompleted(ByVal state As Object)
            If (Not (Me.SaveMapImageCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent SaveMapImageCompleted(Me, New SaveMapImageCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without user state. It passes Nothing as userState.
        ''' </summary>
        Public Overloads Sub SaveMapImageAsync(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String)
            Me.SaveMapImageAsync(UID, PID, imgBytes, ImageName, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of SaveMapImage. Its three delegates are cached in fields on first
        ''' use, and the Boolean result is delivered through SaveMapImageCompleted.
        ''' </summary>
        Public Overloads Sub SaveMapImageAsync(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String, ByVal userState As Object)
            If (Me.onBeginSaveMapImageDelegate Is Nothing) Then
                Me.onBeginSaveMapImageDelegate = AddressOf Me.OnBeginSaveMapImage
            End If
            If (Me.onEndSaveMapImageDelegate Is Nothing) Then
                Me.onEndSaveMapImageDelegate = AddressOf Me.OnEndSaveMapImage
            End If
            If (Me.onSaveMapImageCompletedDelegate Is Nothing) Then
                Me.onSaveMapImageCompletedDelegate = AddressOf Me.OnSaveMapImageCompleted
            End If
            ' This array order must match the indices read by OnBeginSaveMapImage.
            MyBase.InvokeAsync(Me.onBeginSaveMapImageDelegate, New Object() {UID, PID, imgBytes, ImageName}, Me.onEndSaveMapImageDelegate, Me.onSaveMapImageCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Interface implementation that sends a SaveZippedImagesRequest straight to Channel and
        ''' returns the full response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SaveZippedImages(ByVal request As SynoRia.RENTETORWebService.SaveZippedImagesRequest) As SynoRia.RENTETORWebService.SaveZippedImagesResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.SaveZippedImages
            Return MyBase.Channel.SaveZippedImages(request)
        End Function
        
        ''' <summary>
        ''' Blocking overload that takes five values. PID is a String for this operation, and the
        ''' Boolean returned comes from SaveZippedImagesResult in the response.
        ''' </summary>
        Public Function SaveZippedImages(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte) As Boolean
            Dim inValue As SaveZippedImagesRequest = New SaveZippedImagesRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.ListName = ListName
            inValue.xmlStr = xmlStr
            inValue.imgBytes = imgBytes
            ' The interface cast selects the request-taking member that forwards to Channel.
            Dim retVal As SaveZippedImagesResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).SaveZippedImages(inValue)
            Return retVal.SaveZippedImagesResult
        End Function
        
        ''' <summary>
        ''' Begin half of the request-based form. Its IAsyncResult is completed by the interface End
        ''' member or by the Boolean EndSaveZippedImages.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveZippedImages(ByVal request As SynoRia.RENTETORWebService.SaveZippedImagesRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginSaveZippedImages
            Return MyBase.Channel.BeginSaveZippedImages(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the five arguments the same way as the blocking SaveZippedImages and starts the
        ''' call through the interface without waiting.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginSaveZippedImages(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As SaveZippedImagesRequest = New SaveZippedImagesRequest()
            inValue.UID = UID
            inValue.PID = PID
            inValue.ListName = ListName
            inValue.xmlStr = xmlStr
            inValue.imgBytes = imgBytes
            Return CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).BeginSaveZippedImages(inValue, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Interface End member that returns the whole SaveZippedImagesResponse from Channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RENTETORWebService_ManagerApiSoap_EndSaveZippedImages(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.SaveZippedImagesResponse Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndSaveZippedImages
            Return MyBase.Channel.EndSaveZippedImages(result)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndSaveZippedImages(ByVal result As System.IAsyncResult) As Boolean
            ' The interface cast reaches RENTETORWebService_ManagerApiSoap_EndSaveZippedImages;
            ' without it this Boolean overload would call itself.
            Dim retVal As SaveZippedImagesResponse = CType(Me,SynoRia.RENTETORWebService.ManagerApiSoap).EndSaveZippedImages(result)
            ' Only the Boolean field of the response is passed back to the caller.
            Return retVal.SaveZippedImagesResult
        End Function
        
        ''' <summary>
        ''' Unpacks the five-element array from SaveZippedImagesAsync: UID, PID, ListName, xmlStr,
        ''' imgBytes. Indices 0 to 3 are all String, so a different order on the packing side would
        ''' not raise an error here; the values would just land in the wrong request fields.
        ''' </summary>
        Private Function OnBeginSaveZippedImages(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As String = CType(inValues(0),String)
            Dim PID As String = CType(inValues(1),String)
            Dim ListName As String = CType(inValues(2),String)
            Dim xmlStr As String = CType(inValues(3),String)
            Dim imgBytes() As Byte = CType(inValues(4),Byte())
            Return Me.BeginSaveZippedImages(UID, PID, ListName, xmlStr, imgBytes, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the Boolean in a one-element array for the completed-event arguments.
        ''' </summary>
        Private Function OnEndSaveZippedImages(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndSaveZippedImages(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises SaveZippedImagesCompleted with the InvokeAsync results when a handler is
        ''' attached. Otherwise it does nothing.
        ''' </summary>
        Private Sub OnSaveZippedImagesCompleted(ByVal state As Object)
            If (Not (Me.SaveZippedImagesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent SaveZippedImagesCompleted(Me, New SaveZippedImagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without user state. It forwards Nothing.
        ''' </summary>
        Public Overloads Sub SaveZippedImagesAsync(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte)
            Me.SaveZippedImagesAsync(UID, PID, ListName, xmlStr, imgBytes, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of SaveZippedImages. The delegates are created once and reused, and
        ''' the result arrives through SaveZippedImagesCompleted.
        ''' </summary>
        Public Overloads Sub SaveZippedImagesAsync(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte, ByVal userState As Object)
            If (Me.onBeginSaveZippedImagesDelegate Is Nothing) Then
                Me.onBeginSaveZippedImagesDelegate = AddressOf Me.OnBeginSaveZippedImages
            End If
            If (Me.onEndSaveZippedImagesDelegate Is Nothing) Then
                Me.onEndSaveZippedImagesDelegate = AddressOf Me.OnEndSaveZippedImages
            End If
            If (Me.onSaveZippedImagesCompletedDelegate Is Nothing) Then
                Me.onSaveZippedImagesCompletedDelegate = AddressOf Me.OnSaveZippedImagesCompleted
            End If
            ' The array order here must match OnBeginSaveZippedImages index for index.
            MyBase.InvokeAsync(Me.onBeginSaveZippedImagesDelegate, New Object() {UID, PID, ListName, xmlStr, imgBytes}, Me.onEndSaveZippedImagesDelegate, Me.onSaveZippedImagesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the three operations above, this one passes its parameters straight to Channel
        ''' with no request or response object. Its result is typed Object, so callers must convert
        ''' it themselves. UID is an Integer here.
        ''' </summary>
        Public Function DeletePoiList(ByVal UID As Integer, ByVal ListName As String) As Object Implements SynoRia.RENTETORWebService.ManagerApiSoap.DeletePoiList
            Return MyBase.Channel.DeletePoiList(UID, ListName)
        End Function
        
        ''' <summary>
        ''' Starts DeletePoiList on the channel with the two plain parameters and returns the
        ''' IAsyncResult for EndDeletePoiList.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeletePoiList(ByVal UID As Integer, ByVal ListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginDeletePoiList
            Return MyBase.Channel.BeginDeletePoiList(UID, ListName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the call started by BeginDeletePoiList and returns the channel's Object result
        ''' unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeletePoiList(ByVal result As System.IAsyncResult) As Object Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndDeletePoiList
            Return MyBase.Channel.EndDeletePoiList(result)
        End Function
        
        ''' <summary>
        ''' Reads index 0 as the Integer UID and index 1 as the String ListName, matching the
        ''' two-element array packed by DeletePoiListAsync.
        ''' </summary>
        Private Function OnBeginDeletePoiList(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim ListName As String = CType(inValues(1),String)
            Return Me.BeginDeletePoiList(UID, ListName, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndDeletePoiList already returns Object, so the value goes into the results array
        ''' without conversion.
        ''' </summary>
        Private Function OnEndDeletePoiList(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Object = Me.EndDeletePoiList(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeletePoiListCompleted from the InvokeAsync state when a handler is attached.
        ''' </summary>
        Private Sub OnDeletePoiListCompleted(ByVal state As Object)
            If (Not (Me.DeletePoiListCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeletePoiListCompleted(Me, New DeletePoiListCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without user state. It forwards Nothing.
        ''' </summary>
        Public Overloads Sub DeletePoiListAsync(ByVal UID As Integer, ByVal ListName As String)
            Me.DeletePoiListAsync(UID, ListName, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Non-blocking delete. The three delegates are cached in fields on first use.
        ''' </summary>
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
            ' For DeletePoiListAsync(5, "x"), the array is {5, "x"}, and OnBeginDeletePoiList
            ' reads 5 from index 0 and "x" from index 1.
            MyBase.InvokeAsync(Me.onBeginDeletePoiListDelegate, New Object() {UID, ListName}, Me.onEndDeletePoiListDelegate, Me.onDeletePoiListCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Parameterless operation that returns PoiImageListData directly from Channel, with no
        ''' request wrapper.
        ''' </summary>
        Public Function GetDefaultPoiImageListOneEx() As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetDefaultPoiImageListOneEx
            Return MyBase.Channel.GetDefaultPoiImageListOneEx
        End Function
        
        ''' <summary>
        ''' Starts the parameterless call. Only the callback and state are passed through.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListOneEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetDefaultPoiImageListOneEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListOneEx(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the PoiImageListData for a call started by BeginGetDefaultPoiImageListOneEx.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetDefaultPoiImageListOneEx
            Return MyBase.Channel.EndGetDefaultPoiImageListOneEx(result)
        End Function
        
        ''' <summary>
        ''' inValues is ignored, which is why GetDefaultPoiImageListOneExAsync can pass Nothing for
        ''' it.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListOneEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListOneEx(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the PoiImageListData in a one-element array for the completed-event arguments.
        ''' </summary>
        Private Function OnEndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListOneEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListOneExCompleted when a handler is attached. Otherwise the
        ''' result is dropped.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListOneExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListOneExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListOneExCompleted(Me, New GetDefaultPoiImageListOneExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without user state. It forwards Nothing.
        ''' </summary>
        Public Overloads Sub GetDefaultPoiImageListOneExAsync()
            Me.GetDefaultPoiImageListOneExAsync(CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Non-blocking form. The delegates are created on first use and reused by later calls.
        ''' </summary>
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
            ' Passing Nothing as the argument array works because
            ' OnBeginGetDefaultPoiImageListOneEx never reads it.
            MyBase.InvokeAsync(Me.onBeginGetDefaultPoiImageListOneExDelegate, CType(Nothing,Object()), Me.onEndGetDefaultPoiImageListOneExDelegate, Me.onGetDefaultPoiImageListOneExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same shape as the OneEx operation, but against GetDefaultPoiImageListTwoEx on the
        ''' channel.
        ''' </summary>
        Public Function GetDefaultPoiImageListTwoEx() As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetDefaultPoiImageListTwoEx
            Return MyBase.Channel.GetDefaultPoiImageListTwoEx
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListTwoEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetDefaultPoiImageListTwoEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListTwoEx(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetDefaultPoiImageListTwoEx
            Return MyBase.Channel.EndGetDefaultPoiImageListTwoEx(result)
        End Function
        
        ''' <summary>
        ''' Ignores inValues, so GetDefaultPoiImageListTwoExAsync can pass Nothing for the array.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListTwoEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListTwoEx(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the result in a one-element array for the event arguments.
        ''' </summary>
        Private Function OnEndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListTwoEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListTwoExCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListTwoExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListTwoExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListTwoExCompleted(Me, New GetDefaultPoiImageListTwoExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListTwoExAsync()
            Me.GetDefaultPoiImageListTwoExAsync(CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Caches the three delegates on first use, then starts the call through InvokeAsync.
        ''' </summary>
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
            ' The argument array is Nothing because this operation takes no parameters.
            MyBase.InvokeAsync(Me.onBeginGetDefaultPoiImageListTwoExDelegate, CType(Nothing,Object()), Me.onEndGetDefaultPoiImageListTwoExDelegate, Me.onGetDefaultPoiImageListTwoExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same shape as the OneEx and TwoEx operations, but against GetDefaultPoiImageListThreeEx
        ''' on the channel.
        ''' </summary>
        Public Function GetDefaultPoiImageListThreeEx() As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetDefaultPoiImageListThreeEx
            Return MyBase.Channel.GetDefaultPoiImageListThreeEx
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetDefaultPoiImageListThreeEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetDefaultPoiImageListThreeEx
            Return MyBase.Channel.BeginGetDefaultPoiImageListThreeEx(callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetDefaultPoiImageListThreeEx
            Return MyBase.Channel.EndGetDefaultPoiImageListThreeEx(result)
        End Function
        
        ''' <summary>
        ''' Ignores inValues, so GetDefaultPoiImageListThreeExAsync can pass Nothing for the array.
        ''' </summary>
        Private Function OnBeginGetDefaultPoiImageListThreeEx(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginGetDefaultPoiImageListThreeEx(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the PoiImageListData in a one-element array.
        ''' </summary>
        Private Function OnEndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.PoiImageListData = Me.EndGetDefaultPoiImageListThreeEx(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetDefaultPoiImageListThreeExCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetDefaultPoiImageListThreeExCompleted(ByVal state As Object)
            If (Not (Me.GetDefaultPoiImageListThreeExCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDefaultPoiImageListThreeExCompleted(Me, New GetDefaultPoiImageListThreeExCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDefaultPoiImageListThreeExAsync()
            Me.GetDefaultPoiImageListThreeExAsync(CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Non-blocking form. The delegates are cached on first use.
        ''' </summary>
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
            ' Nothing is passed as the argument array because the OnBegin helper takes no values
            ' from it.
            MyBase.InvokeAsync(Me.onBeginGetDefaultPoiImageListThreeExDelegate, CType(Nothing,Object()), Me.onEndGetDefaultPoiImageListThreeExDelegate, Me.onGetDefaultPoiImageListThreeExCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns the String array from Channel as it is. UID is an Integer for this operation.
        ''' </summary>
        Public Function GetAllPoiImageListNames(ByVal UID As Integer) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetAllPoiImageListNames
            Return MyBase.Channel.GetAllPoiImageListNames(UID)
        End Function
        
        ''' <summary>
        ''' Starts the list-name request with the Integer UID and returns the IAsyncResult for
        ''' EndGetAllPoiImageListNames.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetAllPoiImageListNames(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetAllPoiImageListNames
            Return MyBase.Channel.BeginGetAllPoiImageListNames(UID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the String array for a call started by BeginGetAllPoiImageListNames.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As String() Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetAllPoiImageListNames
            Return MyBase.Channel.EndGetAllPoiImageListNames(result)
        End Function
        
        ''' <summary>
        ''' Reads the single Integer UID from index 0 of the array packed by the Async overload.
        ''' </summary>
        Private Function OnBeginGetAllPoiImageListNames(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetAllPoiImageListNames(UID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The String() is stored as one element, so for names {"a", "b"} the results array is
        ''' {{"a", "b"}} with length 1. Results(0) holds the whole array, not its first name.
        ''' </summary>
        Private Function OnEndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndGetAllPoiImageListNames(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetAllPoiImageListNamesCompleted from the InvokeAsync state when a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnGetAllPoiImageListNamesCompleted(ByVal state As Object)
            If (Not (Me.GetAllPoiImageListNamesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetAllPoiImageListNamesCompleted(Me, New GetAllPoiImageListNamesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the overload that takes a user state, with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetAllPoiImageListNamesAsync(ByVal UID As Integer)
            Me.GetAllPoiImageListNamesAsync(UID, CType(Nothing,Object))
        End Sub
        
    End Class
    
End Namespace
