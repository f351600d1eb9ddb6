Namespace WayfindingApi

    ''' <summary>
    ''' Client proxy for the WebsiteApiSoap contract. Each operation comes in three forms: a
    ''' blocking call, a Begin/End pair on the channel, and an XxxAsync method whose outcome arrives
    ''' through the matching XxxCompleted event. One instance wraps one channel obtained from
    ''' ClientBase.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Class WebsiteApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap)
        Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap

        ''' <summary>
        ''' The three delegates per operation are created on the first XxxAsync call for that
        ''' operation and reused on every later call. They are instance fields, so each client
        ''' object builds its own set.
        ''' </summary>
        Private onBeginConnectionTestDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Set on the first ConnectionTestAsync call to OnEndConnectionTest, which ClientBase runs
        ''' once the reply arrives to turn the Boolean into a one-slot results array.
        ''' </summary>
        Private onEndConnectionTestDelegate As EndOperationDelegate

        ''' <summary>
        ''' Points at OnConnectionTestCompleted. ClientBase posts it through the captured
        ''' synchronization context and does not call it directly from the I/O thread.
        ''' </summary>
        Private onConnectionTestCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Set on the first AA_ContextAsync call to OnBeginAA_Context. That method ignores the
        ''' argument array, because the operation has no inputs.
        ''' </summary>
        Private onBeginAA_ContextDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndAA_Context, which wraps the returned String array as a single element of the
        ''' results array.
        ''' </summary>
        Private onEndAA_ContextDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnAA_ContextCompleted, which raises AA_ContextCompleted only when a handler is
        ''' attached.
        ''' </summary>
        Private onAA_ContextCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetPath, which unpacks eight boxed arguments by position. The array built
        ''' in GetPathAsync has to keep that exact order.
        ''' </summary>
        Private onBeginGetPathDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetPath, which nests the Object() path result inside a one-element results
        ''' array.
        ''' </summary>
        Private onEndGetPathDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetPathCompleted, the only code that raises GetPathCompleted.
        ''' </summary>
        Private onGetPathCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetMultiFloorNodeYOffsets, which reads a String at index 0 and a boxed
        ''' Integer at index 1.
        ''' </summary>
        Private onBeginGetMultiFloorNodeYOffsetsDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetMultiFloorNodeYOffsets. ClientBase calls it inside its own error handling,
        ''' so an exception thrown by the End call ends up in e.Error.
        ''' </summary>
        Private onEndGetMultiFloorNodeYOffsetsDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetMultiFloorNodeYOffsetsCompleted, which repackages ClientBase's completion
        ''' arguments into GetMultiFloorNodeYOffsetsCompletedEventArgs.
        ''' </summary>
        Private onGetMultiFloorNodeYOffsetsCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetProjectOwnerStatus, which reads only index 0 of the argument array.
        ''' </summary>
        Private onBeginGetProjectOwnerStatusDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetProjectOwnerStatus, which puts the status String into the single results
        ''' slot.
        ''' </summary>
        Private onEndGetProjectOwnerStatusDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetProjectOwnerStatusCompleted. Without a subscriber to
        ''' GetProjectOwnerStatusCompleted, the outcome of the call is dropped.
        ''' </summary>
        Private onGetProjectOwnerStatusCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetProjectNameFromUniqueID, which takes its only argument from index 0.
        ''' </summary>
        Private onBeginGetProjectNameFromUniqueIDDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetProjectNameFromUniqueID, which wraps the returned name String.
        ''' </summary>
        Private onEndGetProjectNameFromUniqueIDDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetProjectNameFromUniqueIDCompleted, which raises
        ''' GetProjectNameFromUniqueIDCompleted.
        ''' </summary>
        Private onGetProjectNameFromUniqueIDCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetMapImageByName, which reads AuthHeader, project id and image name from
        ''' indices 0 to 2.
        ''' </summary>
        Private onBeginGetMapImageByNameDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetMapImageByName, which stores the whole Byte array as one result object.
        ''' </summary>
        Private onEndGetMapImageByNameDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetMapImageByNameCompleted, which raises GetMapImageByNameCompleted.
        ''' </summary>
        Private onGetMapImageByNameCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetDestinations. Both of its slots are Strings, so a swapped order would
        ''' pass the conversions and go unnoticed.
        ''' </summary>
        Private onBeginGetDestinationsDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetDestinations, which wraps the returned String array.
        ''' </summary>
        Private onEndGetDestinationsDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetDestinationsCompleted, which raises GetDestinationsCompleted.
        ''' </summary>
        Private onGetDestinationsCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetGroupedDestinationsAndPoi, which unboxes its third slot to Boolean.
        ''' </summary>
        Private onBeginGetGroupedDestinationsAndPoiDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetGroupedDestinationsAndPoi, which wraps the single returned String.
        ''' </summary>
        Private onEndGetGroupedDestinationsAndPoiDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetGroupedDestinationsAndPoiCompleted, which raises
        ''' GetGroupedDestinationsAndPoiCompleted.
        ''' </summary>
        Private onGetGroupedDestinationsAndPoiCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetMapImageUrls, which reads the project id from index 0.
        ''' </summary>
        Private onBeginGetMapImageUrlsDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetMapImageUrls, which wraps the one returned String.
        ''' </summary>
        Private onEndGetMapImageUrlsDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetMapImageUrlsCompleted, which raises GetMapImageUrlsCompleted.
        ''' </summary>
        Private onGetMapImageUrlsCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetPoiImages, which reads the project id from index 0.
        ''' </summary>
        Private onBeginGetPoiImagesDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetPoiImages, which puts the ImageEx array into one result slot.
        ''' </summary>
        Private onEndGetPoiImagesDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetPoiImagesCompleted, which raises GetPoiImagesCompleted.
        ''' </summary>
        Private onGetPoiImagesCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Holds OnBeginGetMultiFloorImage, which calls the String overload of
        ''' BeginGetMultiFloorImage. That overload builds the request object.
        ''' </summary>
        Private onBeginGetMultiFloorImageDelegate As BeginOperationDelegate

        ''' <summary>
        ''' Holds OnEndGetMultiFloorImage, which wraps the unwrapped image bytes.
        ''' </summary>
        Private onEndGetMultiFloorImageDelegate As EndOperationDelegate

        ''' <summary>
        ''' Holds OnGetMultiFloorImageCompleted, which raises GetMultiFloorImageCompleted.
        ''' </summary>
        Private onGetMultiFloorImageCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Reads the single endpoint configured for this contract from the application config.
        ''' ClientBase fails if the config holds no endpoint for the contract, or more than one.
        ''' </summary>
        Public Sub New()
            ' No channel is opened here. ClientBase only prepares the channel factory for the
            ' endpoint it finds.
            MyBase.New
        End Sub

        ''' <summary>
        ''' Selects the endpoint element whose name attribute equals endpointConfigurationName.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' A name that matches no endpoint element makes ClientBase throw at construction,
            ' before any call is made.
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' The binding and behaviors still come from the named config element, while remoteAddress
        ''' replaces its address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' remoteAddress is a String here, so it must parse as an absolute URI for ClientBase
            ' to accept it.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Same as the String overload, but takes a ready EndpointAddress. That object can also
        ''' carry an endpoint identity and address headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no config entry. The binding and address are taken entirely from the arguments.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Both arguments go to ClientBase unchanged. The contract comes from the Of
            ' WebsiteApiSoap in the Inherits clause.
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' These events fire only for calls started through the XxxAsync methods, never for the
        ''' blocking or Begin/End forms. Handlers should check e.Error and e.Cancelled before
        ''' reading a result.
        ''' </summary>
        Public Event ConnectionTestCompleted As System.EventHandler(Of ConnectionTestCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnAA_ContextCompleted. The results array it carries holds the whole String
        ''' array at index 0.
        ''' </summary>
        Public Event AA_ContextCompleted As System.EventHandler(Of AA_ContextCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetPathCompleted. Index 0 of the results holds the Object() path array.
        ''' </summary>
        Public Event GetPathCompleted As System.EventHandler(Of GetPathCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetMultiFloorNodeYOffsetsCompleted, with the String array at index 0 of the
        ''' results.
        ''' </summary>
        Public Event GetMultiFloorNodeYOffsetsCompleted As System.EventHandler(Of GetMultiFloorNodeYOffsetsCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetProjectOwnerStatusCompleted, with the status String at index 0.
        ''' </summary>
        Public Event GetProjectOwnerStatusCompleted As System.EventHandler(Of GetProjectOwnerStatusCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetProjectNameFromUniqueIDCompleted, with the name String at index 0.
        ''' </summary>
        Public Event GetProjectNameFromUniqueIDCompleted As System.EventHandler(Of GetProjectNameFromUniqueIDCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetMapImageByNameCompleted, with the Byte array at index 0.
        ''' </summary>
        Public Event GetMapImageByNameCompleted As System.EventHandler(Of GetMapImageByNameCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetDestinationsCompleted, with the String array at index 0.
        ''' </summary>
        Public Event GetDestinationsCompleted As System.EventHandler(Of GetDestinationsCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetGroupedDestinationsAndPoiCompleted, with the single String at index 0.
        ''' </summary>
        Public Event GetGroupedDestinationsAndPoiCompleted As System.EventHandler(Of GetGroupedDestinationsAndPoiCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetMapImageUrlsCompleted, with the single String at index 0.
        ''' </summary>
        Public Event GetMapImageUrlsCompleted As System.EventHandler(Of GetMapImageUrlsCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetPoiImagesCompleted, with the ImageEx array at index 0.
        ''' </summary>
        Public Event GetPoiImagesCompleted As System.EventHandler(Of GetPoiImagesCompletedEventArgs)

        ''' <summary>
        ''' Raised by OnGetMultiFloorImageCompleted, with the image bytes at index 0.
        ''' </summary>
        Public Event GetMultiFloorImageCompleted As System.EventHandler(Of GetMultiFloorImageCompletedEventArgs)

        ''' <summary>
        ''' Blocks the calling thread until the reply arrives or the binding's timeout expires.
        ''' Called from the WPF UI thread, it freezes the window for that long.
        ''' </summary>
        Public Function ConnectionTest() As Boolean Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.ConnectionTest
            ' A SOAP fault or a transport failure arrives here as an exception, not as a False
            ' return. False only comes back when the service itself replies False.
            Return MyBase.Channel.ConnectionTest
        End Function

        ''' <summary>
        ''' Returns as soon as the request is sent. The callback may run on another thread, and the
        ''' returned IAsyncResult must later go to EndConnectionTest exactly once.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginConnectionTest
            Return MyBase.Channel.BeginConnectionTest(callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndConnectionTest
            ' If the call has not finished, this waits for it. Any fault or communication error
            ' raised while it ran is rethrown here, not in BeginConnectionTest.
            Return MyBase.Channel.EndConnectionTest(result)
        End Function

        ''' <summary>
        ''' inValues is ignored because the operation takes no arguments, and ConnectionTestAsync
        ''' passes Nothing for it.
        ''' </summary>
        Private Function OnBeginConnectionTest(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' callback and asyncState here belong to ClientBase. The caller's userState travels
            ' separately and comes back as e.UserState.
            Return Me.BeginConnectionTest(callback, asyncState)
        End Function

        ''' <summary>
        ''' InvokeAsync expects the end delegate to return Object(). The returned array becomes
        ''' e.Results in the completion callback, so the Boolean is boxed into its single slot.
        ''' </summary>
        Private Function OnEndConnectionTest(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndConnectionTest(result)
            ' Because the Boolean is boxed, e.Results(0) holds the True or False reply.
            Return New Object() {retVal}
        End Function

        ''' <summary>
        ''' Receives the single state object that ClientBase posts. Nothing here touches the
        ''' channel; the method only repackages the outcome for subscribers.
        ''' </summary>
        Private Sub OnConnectionTestCompleted(ByVal state As Object)
            ' With no subscriber the outcome is dropped, including any error InvokeAsync caught
            ' from the End call, and nothing is thrown.
            If (Not (Me.ConnectionTestCompletedEvent) Is Nothing) Then
                ' The cast holds because ClientBase always hands this callback an
                ' InvokeAsyncCompletedEventArgs carrying the results, error, cancel flag and user
                ' state.
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' The results array from OnEndConnectionTest passes through unchanged. When the
                ' End call threw, e.Error carries that exception and the results are not set.
                RaiseEvent ConnectionTestCompleted(Me, New ConnectionTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Passes Nothing as userState. Handlers then cannot tell several calls made through this
        ''' overload apart by e.UserState.
        ''' </summary>
        Public Sub ConnectionTestAsync()
            Me.ConnectionTestAsync(Nothing)
        End Sub

        ''' <summary>
        ''' userState comes back unchanged as e.UserState. That is how a handler tells apart several
        ''' overlapping calls made on the same client.
        ''' </summary>
        Public Sub ConnectionTestAsync(ByVal userState As Object)
            ' These three checks make each later ConnectionTestAsync call reuse the delegates
            ' built on the first call, not allocate new ones.
            If (Me.onBeginConnectionTestDelegate Is Nothing) Then
                Me.onBeginConnectionTestDelegate = AddressOf Me.OnBeginConnectionTest
            End If
            If (Me.onEndConnectionTestDelegate Is Nothing) Then
                Me.onEndConnectionTestDelegate = AddressOf Me.OnEndConnectionTest
            End If
            If (Me.onConnectionTestCompletedDelegate Is Nothing) Then
                Me.onConnectionTestCompletedDelegate = AddressOf Me.OnConnectionTestCompleted
            End If
            ' InvokeAsync captures the calling thread's synchronization context and posts the
            ' completion callback through it. Started from the WPF dispatcher thread, the
            ' Completed event is therefore raised on that thread.
            MyBase.InvokeAsync(Me.onBeginConnectionTestDelegate, Nothing, Me.onEndConnectionTestDelegate, Me.onConnectionTestCompletedDelegate, userState)
        End Sub

        Public Function AA_Context() As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.AA_Context
            ' The String array goes back exactly as deserialized. The proxy adds no check for
            ' Nothing or an empty array.
            Return MyBase.Channel.AA_Context
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginAA_Context(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginAA_Context
            ' The IAsyncResult returned here has to be ended through EndAA_Context on this same
            ' client.
            Return MyBase.Channel.BeginAA_Context(callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndAA_Context(ByVal result As System.IAsyncResult) As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndAA_Context
            ' If the call is still running, this waits for it, and it rethrows any error from the
            ' call.
            Return MyBase.Channel.EndAA_Context(result)
        End Function

        Private Function OnBeginAA_Context(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' AA_ContextAsync passes Nothing for inValues, so this method must not read it.
            Return Me.BeginAA_Context(callback, asyncState)
        End Function

        Private Function OnEndAA_Context(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndAA_Context(result)
            ' The String array sits whole at index 0. For example, a three-element reply gives a
            ' results array of length 1, not 3.
            Return New Object() {retVal}
        End Function

        Private Sub OnAA_ContextCompleted(ByVal state As Object)
            ' With no handler, the outcome and any error are dropped.
            If (Not (Me.AA_ContextCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent AA_ContextCompleted(Me, New AA_ContextCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub AA_ContextAsync()
            ' Forwards with a Nothing userState.
            Me.AA_ContextAsync(Nothing)
        End Sub

        Public Sub AA_ContextAsync(ByVal userState As Object)
            ' Creates the three AA_Context delegates lazily, as in ConnectionTestAsync.
            If (Me.onBeginAA_ContextDelegate Is Nothing) Then
                Me.onBeginAA_ContextDelegate = AddressOf Me.OnBeginAA_Context
            End If
            If (Me.onEndAA_ContextDelegate Is Nothing) Then
                Me.onEndAA_ContextDelegate = AddressOf Me.OnEndAA_Context
            End If
            If (Me.onAA_ContextCompletedDelegate Is Nothing) Then
                Me.onAA_ContextCompletedDelegate = AddressOf Me.OnAA_ContextCompleted
            End If
            ' Nothing goes in as inValues, because the operation has no inputs.
            MyBase.InvokeAsync(Me.onBeginAA_ContextDelegate, Nothing, Me.onEndAA_ContextDelegate, Me.onAA_ContextCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Message-contract form: the request object carries AuthHeader together with the body
        ''' parameters. The flat overload below builds this object for callers.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function GetPath(ByVal request As GetPathRequest) As GetPathResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetPath
            ' The request object is sent as is. Nothing here fills or checks AuthHeader, so the
            ' caller sets it.
            Return MyBase.Channel.GetPath(request)
        End Function

        ''' <summary>
        ''' Returns only GetPathResult and discards the rest of the response message. The elements
        ''' of the untyped Object() are whatever the service sends.
        ''' </summary>
        Public Function GetPath(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean) As Object()
            ' Each parameter is copied one to one into the message object. The wire message
            ' therefore equals what GetPath(request) would send for the same values.
            Dim inValue As GetPathRequest = New GetPathRequest()
            inValue.AuthHeader = AuthHeader
            inValue.ProjectUniqueId = ProjectUniqueId
            inValue.BuildingIdNum = BuildingIdNum
            inValue.StartFloor = StartFloor
            inValue.StartLocation = StartLocation
            inValue.EndFloor = EndFloor
            inValue.EndLocation = EndLocation
            inValue.DoReturnOffsetNodes = DoReturnOffsetNodes
            ' The cast reaches the Implements member GetPath(GetPathRequest), which forwards to
            ' MyBase.Channel.GetPath.
            Dim retVal As GetPathResponse = CType(Me, WebsiteApiSoap).GetPath(inValue)
            ' If the reply holds no result element, this is Nothing and is returned unchanged.
            Return retVal.GetPathResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetPath(ByVal request As GetPathRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetPath
            ' Request form of the asynchronous start. End it with
            ' WayfindingApi_WebsiteApiSoap_EndGetPath to get the full response, or with EndGetPath
            ' to get only the path.
            Return MyBase.Channel.BeginGetPath(request, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetPath(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same GetPathRequest as the blocking flat overload, so either End form can
            ' finish the call.
            Dim inValue As GetPathRequest = New GetPathRequest()
            inValue.AuthHeader = AuthHeader
            inValue.ProjectUniqueId = ProjectUniqueId
            inValue.BuildingIdNum = BuildingIdNum
            inValue.StartFloor = StartFloor
            inValue.StartLocation = StartLocation
            inValue.EndFloor = EndFloor
            inValue.EndLocation = EndLocation
            inValue.DoReturnOffsetNodes = DoReturnOffsetNodes
            ' The cast picks the interface's BeginGetPath(request, callback, asyncState), which
            ' passes straight to the channel.
            Return CType(Me, WebsiteApiSoap).BeginGetPath(inValue, callback, asyncState)
        End Function

        ''' <summary>
        ''' This interface member has its own name because EndGetPath(IAsyncResult) is taken by the
        ''' overload below. That overload has the same parameter list and differs only in return
        ''' type, which VB cannot overload on.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function WayfindingApi_WebsiteApiSoap_EndGetPath(ByVal result As System.IAsyncResult) As GetPathResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetPath
            ' Returns the whole GetPathResponse, for callers that need more than GetPathResult.
            Return MyBase.Channel.EndGetPath(result)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetPath(ByVal result As System.IAsyncResult) As Object()
            ' The cast reaches the interface's EndGetPath, which is implemented by
            ' WayfindingApi_WebsiteApiSoap_EndGetPath. Calling Me.EndGetPath here would call this
            ' method again.
            Dim retVal As GetPathResponse = CType(Me, WebsiteApiSoap).EndGetPath(result)
            ' Only the path array is kept, and the rest of the response is discarded.
            Return retVal.GetPathResult
        End Function

        ''' <summary>
        ''' The indices must follow the array order built in GetPathAsync. CType on the boxed values
        ''' converts where it can, so a shifted order either fails the conversion or quietly sends a
        ''' wrong value, for example a location string parsed as a floor.
        ''' </summary>
        Private Function OnBeginGetPath(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Example: GetPathAsync(h, "p", "b", 2, "A", 3, "B", True) packs {h, "p", "b", 2, "A",
            ' 3, "B", True}. Here StartFloor reads 2 from index 3 and EndFloor reads 3 from index
            ' 5.
            Dim AuthHeader As AuthHeader = CType(inValues(0), AuthHeader)
            Dim ProjectUniqueId As String = CType(inValues(1), String)
            Dim BuildingIdNum As String = CType(inValues(2), String)
            Dim StartFloor As Integer = CType(inValues(3), Integer)
            Dim StartLocation As String = CType(inValues(4), String)
            Dim EndFloor As Integer = CType(inValues(5), Integer)
            Dim EndLocation As String = CType(inValues(6), String)
            Dim DoReturnOffsetNodes As Boolean = CType(inValues(7), Boolean)
            ' Calls the flat BeginGetPath overload, which rebuilds a GetPathRequest. ClientBase's
            ' callback and asyncState pass through unchanged.
            Return Me.BeginGetPath(AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes, callback, asyncState)
        End Function

        Private Function OnEndGetPath(ByVal result As System.IAsyncResult) As Object()
            ' retVal is itself an Object(), so the outer array has exactly one element holding the
            ' whole path array. e.Results(0) is the path, not its first item.
            Dim retVal() As Object = Me.EndGetPath(result)
            Return New Object() {retVal}
        End Function

        Private Sub OnGetPathCompleted(ByVal state As Object)
            ' When no handler is attached, no event args object is built at all.
            If (Not (Me.GetPathCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' Handlers unwrap index 0 of Results to reach the path array itself.
                RaiseEvent GetPathCompleted(Me, New GetPathCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetPathAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean)
            ' Forwards all eight operation arguments in the same positions, with a Nothing
            ' userState.
            Me.GetPathAsync(AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes, Nothing)
        End Sub

        Public Sub GetPathAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean, ByVal userState As Object)
            ' Lazy, one-time creation of the GetPath delegates, as for the other operations.
            If (Me.onBeginGetPathDelegate Is Nothing) Then
                Me.onBeginGetPathDelegate = AddressOf Me.OnBeginGetPath
            End If
            If (Me.onEndGetPathDelegate Is Nothing) Then
                Me.onEndGetPathDelegate = AddressOf Me.OnEndGetPath
            End If
            If (Me.onGetPathCompletedDelegate Is Nothing) Then
                Me.onGetPathCompletedDelegate = AddressOf Me.OnGetPathCompleted
            End If
            ' This order is the one OnBeginGetPath reads by index: AuthHeader, ProjectUniqueId,
            ' BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation,
            ' DoReturnOffsetNodes. The two floors and the flag travel boxed.
            MyBase.InvokeAsync(Me.onBeginGetPathDelegate, New Object() {AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes}, Me.onEndGetPathDelegate, Me.onGetPathCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' BuildingID is an Integer here. GetDestinations and GetGroupedDestinationsAndPoi take it
        ''' as a String, and GetPath takes a String BuildingIdNum, so callers holding one form must
        ''' convert for the others.
        ''' </summary>
        Public Function GetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer) As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetMultiFloorNodeYOffsets
            ' Each element comes back as a raw String. This proxy does no parsing of the offsets.
            Return MyBase.Channel.GetMultiFloorNodeYOffsets(ProjectUniqueId, BuildingID)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetMultiFloorNodeYOffsets
            ' BuildingID is sent as an Integer on this path as well, so it matches the blocking
            ' form.
            Return MyBase.Channel.BeginGetMultiFloorNodeYOffsets(ProjectUniqueId, BuildingID, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetMultiFloorNodeYOffsets(ByVal result As System.IAsyncResult) As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetMultiFloorNodeYOffsets
            ' If the call is still running, this waits for it, and it rethrows any fault from the
            ' call.
            Return MyBase.Channel.EndGetMultiFloorNodeYOffsets(result)
        End Function

        ''' <summary>
        ''' The order matches the array built in GetMultiFloorNodeYOffsetsAsync: the project id
        ''' first, then the boxed building id.
        ''' </summary>
        Private Function OnBeginGetMultiFloorNodeYOffsets(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            Dim BuildingID As Integer = CType(inValues(1), Integer)
            ' Both values pass to the public Begin method, which goes straight to the channel with
            ' ClientBase's callback.
            Return Me.BeginGetMultiFloorNodeYOffsets(ProjectUniqueId, BuildingID, callback, asyncState)
        End Function

        Private Function OnEndGetMultiFloorNodeYOffsets(ByVal result As System.IAsyncResult) As Object()
            ' The whole String array goes into the single result slot.
            Dim retVal() As String = Me.EndGetMultiFloorNodeYOffsets(result)
            Return New Object() {retVal}
        End Function

        Private Sub OnGetMultiFloorNodeYOffsetsCompleted(ByVal state As Object)
            ' If no handler is subscribed, the result is dropped silently.
            If (Not (Me.GetMultiFloorNodeYOffsetsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' e.Results(0) holds the offsets array, or the results are not set when e.Error is
                ' set.
                RaiseEvent GetMultiFloorNodeYOffsetsCompleted(Me, New GetMultiFloorNodeYOffsetsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetMultiFloorNodeYOffsetsAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer)
            ' Forwards with a Nothing userState.
            Me.GetMultiFloorNodeYOffsetsAsync(ProjectUniqueId, BuildingID, Nothing)
        End Sub

        Public Sub GetMultiFloorNodeYOffsetsAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer, ByVal userState As Object)
            ' The delegates are built once per client on the first call and then reused.
            If (Me.onBeginGetMultiFloorNodeYOffsetsDelegate Is Nothing) Then
                Me.onBeginGetMultiFloorNodeYOffsetsDelegate = AddressOf Me.OnBeginGetMultiFloorNodeYOffsets
            End If
            If (Me.onEndGetMultiFloorNodeYOffsetsDelegate Is Nothing) Then
                Me.onEndGetMultiFloorNodeYOffsetsDelegate = AddressOf Me.OnEndGetMultiFloorNodeYOffsets
            End If
            If (Me.onGetMultiFloorNodeYOffsetsCompletedDelegate Is Nothing) Then
                Me.onGetMultiFloorNodeYOffsetsCompletedDelegate = AddressOf Me.OnGetMultiFloorNodeYOffsetsCompleted
            End If
            ' Both arguments are packed in the order OnBeginGetMultiFloorNodeYOffsets unpacks
            ' them.
            MyBase.InvokeAsync(Me.onBeginGetMultiFloorNodeYOffsetsDelegate, New Object() {ProjectUniqueId, BuildingID}, Me.onEndGetMultiFloorNodeYOffsetsDelegate, Me.onGetMultiFloorNodeYOffsetsCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Returns the status as a plain String. Any meaning of its values is defined by the
        ''' service.
        ''' </summary>
        Public Function GetProjectOwnerStatus(ByVal ProjectUniqueId As String) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetProjectOwnerStatus
            ' The String goes back unchanged. The proxy does not check it for Nothing or empty.
            Return MyBase.Channel.GetProjectOwnerStatus(ProjectUniqueId)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetProjectOwnerStatus(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetProjectOwnerStatus
            ' The IAsyncResult must be passed to EndGetProjectOwnerStatus exactly once.
            Return MyBase.Channel.BeginGetProjectOwnerStatus(ProjectUniqueId, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetProjectOwnerStatus(ByVal result As System.IAsyncResult) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetProjectOwnerStatus
            ' This rethrows any fault the call raised.
            Return MyBase.Channel.EndGetProjectOwnerStatus(result)
        End Function

        ''' <summary>
        ''' A single argument, so index 0 is the only slot read.
        ''' </summary>
        Private Function OnBeginGetProjectOwnerStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Passes the id on with ClientBase's callback and state.
            Return Me.BeginGetProjectOwnerStatus(ProjectUniqueId, callback, asyncState)
        End Function

        Private Function OnEndGetProjectOwnerStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetProjectOwnerStatus(result)
            ' The status String goes into the single results slot.
            Return New Object() {retVal}
        End Function

        Private Sub OnGetProjectOwnerStatusCompleted(ByVal state As Object)
            ' With no handler attached, both a result and an error are dropped.
            If (Not (Me.GetProjectOwnerStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' e.Results(0) holds the status String.
                RaiseEvent GetProjectOwnerStatusCompleted(Me, New GetProjectOwnerStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetProjectOwnerStatusAsync(ByVal ProjectUniqueId As String)
            ' Forwards with a Nothing userState.
            Me.GetProjectOwnerStatusAsync(ProjectUniqueId, Nothing)
        End Sub

        Public Sub GetProjectOwnerStatusAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            ' Lazy, one-time creation of this operation's three delegates.
            If (Me.onBeginGetProjectOwnerStatusDelegate Is Nothing) Then
                Me.onBeginGetProjectOwnerStatusDelegate = AddressOf Me.OnBeginGetProjectOwnerStatus
            End If
            If (Me.onEndGetProjectOwnerStatusDelegate Is Nothing) Then
                Me.onEndGetProjectOwnerStatusDelegate = AddressOf Me.OnEndGetProjectOwnerStatus
            End If
            If (Me.onGetProjectOwnerStatusCompletedDelegate Is Nothing) Then
                Me.onGetProjectOwnerStatusCompletedDelegate = AddressOf Me.OnGetProjectOwnerStatusCompleted
            End If
            ' The one-element array must line up with the index 0 read in
            ' OnBeginGetProjectOwnerStatus.
            MyBase.InvokeAsync(Me.onBeginGetProjectOwnerStatusDelegate, New Object() {ProjectUniqueId}, Me.onEndGetProjectOwnerStatusDelegate, Me.onGetProjectOwnerStatusCompletedDelegate, userState)
        End Sub

        Public Function GetProjectNameFromUniqueID(ByVal ProjectUniqueId As String) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetProjectNameFromUniqueID
            ' Looks up the project name for the given id. Only the returned String comes back,
            ' with no wrapping.
            Return MyBase.Channel.GetProjectNameFromUniqueID(ProjectUniqueId)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetProjectNameFromUniqueID(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetProjectNameFromUniqueID
            ' Finish the call by passing the returned IAsyncResult to
            ' EndGetProjectNameFromUniqueID.
            Return MyBase.Channel.BeginGetProjectNameFromUniqueID(ProjectUniqueId, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetProjectNameFromUniqueID(ByVal result As System.IAsyncResult) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetProjectNameFromUniqueID
            ' If the call has not finished, this waits, and it rethrows any fault from it.
            Return MyBase.Channel.EndGetProjectNameFromUniqueID(result)
        End Function

        Private Function OnBeginGetProjectNameFromUniqueID(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Index 0 must hold the id packed by GetProjectNameFromUniqueIDAsync.
            Return Me.BeginGetProjectNameFromUniqueID(ProjectUniqueId, callback, asyncState)
        End Function

        Private Function OnEndGetProjectNameFromUniqueID(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetProjectNameFromUniqueID(result)
            ' The name String is wrapped as the only result.
            Return New Object() {retVal}
        End Function

        Private Sub OnGetProjectNameFromUniqueIDCompleted(ByVal state As Object)
            ' No subscriber means the outcome is dropped.
            If (Not (Me.GetProjectNameFromUniqueIDCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectNameFromUniqueIDCompleted(Me, New GetProjectNameFromUniqueIDCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetProjectNameFromUniqueIDAsync(ByVal ProjectUniqueId As String)
            ' Forwards with a Nothing userState.
            Me.GetProjectNameFromUniqueIDAsync(ProjectUniqueId, Nothing)
        End Sub

        Public Sub GetProjectNameFromUniqueIDAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            If (Me.onBeginGetProjectNameFromUniqueIDDelegate Is Nothing) Then
                Me.onBeginGetProjectNameFromUniqueIDDelegate = AddressOf Me.OnBeginGetProjectNameFromUniqueID
            End If
            If (Me.onEndGetProjectNameFromUniqueIDDelegate Is Nothing) Then
                Me.onEndGetProjectNameFromUniqueIDDelegate = AddressOf Me.OnEndGetProjectNameFromUniqueID
            End If
            If (Me.onGetProjectNameFromUniqueIDCompletedDelegate Is Nothing) Then
                Me.onGetProjectNameFromUniqueIDCompletedDelegate = AddressOf Me.OnGetProjectNameFromUniqueIDCompleted
            End If
            ' The id is packed at index 0, where OnBeginGetProjectNameFromUniqueID reads it.
            MyBase.InvokeAsync(Me.onBeginGetProjectNameFromUniqueIDDelegate, New Object() {ProjectUniqueId}, Me.onEndGetProjectNameFromUniqueIDDelegate, Me.onGetProjectNameFromUniqueIDCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Message-contract form, as with GetPath: AuthHeader travels inside the request object
        ''' alongside the project id and image name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function GetMapImageByName(ByVal request As GetMapImageByNameRequest) As GetMapImageByNameResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetMapImageByName
            ' The request goes out as given, so the caller must have set AuthHeader,
            ' ProjectUniqueId and MapImageName on it.
            Return MyBase.Channel.GetMapImageByName(request)
        End Function

        ''' <summary>
        ''' Returns only the raw bytes in GetMapImageByNameResult. This method does not decode them
        ''' or check their format.
        ''' </summary>
        Public Function GetMapImageByName(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal MapImageName As String) As Byte()
            ' Wraps the three arguments in a GetMapImageByNameRequest, so the flat and request
            ' forms send the same message.
            Dim inValue As GetMapImageByNameRequest = New GetMapImageByNameRequest()
            inValue.AuthHeader = AuthHeader
            inValue.ProjectUniqueId = ProjectUniqueId
            inValue.MapImageName = MapImageName
            ' The cast reaches the Implements member that takes the request object.
            Dim retVal As GetMapImageByNameResponse = CType(Me, WebsiteApiSoap).GetMapImageByName(inValue)
            ' Other response members are dropped. A missing result element comes back as Nothing,
            ' not as an empty array.
            Return retVal.GetMapImageByNameResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMapImageByName(ByVal request As GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetMapImageByName
            ' Request form. The result can be ended through either End method for this operation.
            Return MyBase.Channel.BeginGetMapImageByName(request, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMapImageByName(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal MapImageName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same request as the blocking flat overload before the asynchronous start.
            Dim inValue As GetMapImageByNameRequest = New GetMapImageByNameRequest()
            inValue.AuthHeader = AuthHeader
            inValue.ProjectUniqueId = ProjectUniqueId
            inValue.MapImageName = MapImageName
            ' Routes through the interface's request-taking BeginGetMapImageByName, which goes
            ' straight to the channel.
            Return CType(Me, WebsiteApiSoap).BeginGetMapImageByName(inValue, callback, asyncState)
        End Function

        ''' <summary>
        ''' Has its own name for the same reason as WayfindingApi_WebsiteApiSoap_EndGetPath: the
        ''' overload below takes the same parameter and returns Byte().
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function WayfindingApi_WebsiteApiSoap_EndGetMapImageByName(ByVal result As System.IAsyncResult) As GetMapImageByNameResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetMapImageByName
            ' Returns the full GetMapImageByNameResponse for callers that want it whole.
            Return MyBase.Channel.EndGetMapImageByName(result)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As Byte()
            ' The cast is required. Me.EndGetMapImageByName would resolve to this method and call
            ' itself.
            Dim retVal As GetMapImageByNameResponse = CType(Me, WebsiteApiSoap).EndGetMapImageByName(result)
            ' Only the image bytes are handed back.
            Return retVal.GetMapImageByNameResult
        End Function

        ''' <summary>
        ''' The indices follow the array built in GetMapImageByNameAsync: AuthHeader,
        ''' ProjectUniqueId, MapImageName.
        ''' </summary>
        Private Function OnBeginGetMapImageByName(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim AuthHeader As AuthHeader = CType(inValues(0), AuthHeader)
            Dim ProjectUniqueId As String = CType(inValues(1), String)
            Dim MapImageName As String = CType(inValues(2), String)
            ' Calls the flat Begin overload, which rebuilds the request object from these three
            ' values.
            Return Me.BeginGetMapImageByName(AuthHeader, ProjectUniqueId, MapImageName, callback, asyncState)
        End Function

        Private Function OnEndGetMapImageByName(ByVal result As System.IAsyncResult) As Object()
            ' The byte array goes into the result slot as one object and is not split per byte.
            Dim retVal() As Byte = Me.EndGetMapImageByName(result)
            Return New Object() {retVal}
        End Function

        Private Sub OnGetMapImageByNameCompleted(ByVal state As Object)
            ' Without a handler, the image bytes and any error are dropped.
            If (Not (Me.GetMapImageByNameCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' e.Results(0) holds the whole Byte array.
                RaiseEvent GetMapImageByNameCompleted(Me, New GetMapImageByNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetMapImageByNameAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal MapImageName As String)
            ' Forwards with a Nothing userState.
            Me.GetMapImageByNameAsync(AuthHeader, ProjectUniqueId, MapImageName, Nothing)
        End Sub

        Public Sub GetMapImageByNameAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal MapImageName As String, ByVal userState As Object)
            ' Lazy, one-time creation of the GetMapImageByName delegates.
            If (Me.onBeginGetMapImageByNameDelegate Is Nothing) Then
                Me.onBeginGetMapImageByNameDelegate = AddressOf Me.OnBeginGetMapImageByName
            End If
            If (Me.onEndGetMapImageByNameDelegate Is Nothing) Then
                Me.onEndGetMapImageByNameDelegate = AddressOf Me.OnEndGetMapImageByName
            End If
            If (Me.onGetMapImageByNameCompletedDelegate Is Nothing) Then
                Me.onGetMapImageByNameCompletedDelegate = AddressOf Me.OnGetMapImageByNameCompleted
            End If
            ' This order must stay in step with the indices read in OnBeginGetMapImageByName.
            MyBase.InvokeAsync(Me.onBeginGetMapImageByNameDelegate, New Object() {AuthHeader, ProjectUniqueId, MapImageName}, Me.onEndGetMapImageByNameDelegate, Me.onGetMapImageByNameCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' BuildingID is a String for this operation, unlike GetMultiFloorNodeYOffsets.
        ''' </summary>
        Public Function GetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String) As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetDestinations
            ' The String array goes back unchanged. Nothing here checks it for Nothing or empty.
            Return MyBase.Channel.GetDestinations(ProjectUniqueId, BuildingID)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetDestinations
            ' BuildingID stays a String on the asynchronous path as well.
            Return MyBase.Channel.BeginGetDestinations(ProjectUniqueId, BuildingID, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetDestinations(ByVal result As System.IAsyncResult) As String() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetDestinations
            ' If the call is still running, this waits, and it rethrows any fault.
            Return MyBase.Channel.EndGetDestinations(result)
        End Function

        Private Function OnBeginGetDestinations(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Index 0 must be the project id, as packed by GetDestinationsAsync.
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Both slots are strings here, so swapping the order in GetDestinationsAsync would
            ' pass the conversion and silently send the project id as the building.
            Dim BuildingID As String = CType(inValues(1), String)
            Return Me.BeginGetDestinations(ProjectUniqueId, BuildingID, callback, asyncState)
        End Function

        Private Function OnEndGetDestinations(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As String = Me.EndGetDestinations(result)
            ' The destinations array is stored whole at index 0.
            Return New Object() {retVal}
        End Function

        Private Sub OnGetDestinationsCompleted(ByVal state As Object)
            ' No subscriber means the result is dropped.
            If (Not (Me.GetDestinationsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDestinationsCompleted(Me, New GetDestinationsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetDestinationsAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String)
            ' Forwards with a Nothing userState.
            Me.GetDestinationsAsync(ProjectUniqueId, BuildingID, Nothing)
        End Sub

        Public Sub GetDestinationsAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal userState As Object)
            If (Me.onBeginGetDestinationsDelegate Is Nothing) Then
                Me.onBeginGetDestinationsDelegate = AddressOf Me.OnBeginGetDestinations
            End If
            If (Me.onEndGetDestinationsDelegate Is Nothing) Then
                Me.onEndGetDestinationsDelegate = AddressOf Me.OnEndGetDestinations
            End If
            If (Me.onGetDestinationsCompletedDelegate Is Nothing) Then
                Me.onGetDestinationsCompletedDelegate = AddressOf Me.OnGetDestinationsCompleted
            End If
            ' The project id goes first and the building second. This is the order
            ' OnBeginGetDestinations reads.
            MyBase.InvokeAsync(Me.onBeginGetDestinationsDelegate, New Object() {ProjectUniqueId, BuildingID}, Me.onEndGetDestinationsDelegate, Me.onGetDestinationsCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' The result is one String whether or not DoSplitIntoGroups is set. Any grouping or
        ''' structure inside it is defined by the service and parsed by the caller.
        ''' </summary>
        Public Function GetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetGroupedDestinationsAndPoi
            ' DoSplitIntoGroups is sent to the service as is. This method gives the flag no
            ' meaning of its own.
            Return MyBase.Channel.GetGroupedDestinationsAndPoi(ProjectUniqueId, BuildingID, DoSplitIntoGroups)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetGroupedDestinationsAndPoi
            ' The flag travels alongside the two String ids in the same parameter order as the
            ' blocking form.
            Return MyBase.Channel.BeginGetGroupedDestinationsAndPoi(ProjectUniqueId, BuildingID, DoSplitIntoGroups, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetGroupedDestinationsAndPoi(ByVal result As System.IAsyncResult) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetGroupedDestinationsAndPoi
            ' If the call is still running, this waits, and it rethrows any fault.
            Return MyBase.Channel.EndGetGroupedDestinationsAndPoi(result)
        End Function

        ''' <summary>
        ''' The indices match the array in GetGroupedDestinationsAndPoiAsync; the third slot is
        ''' unboxed to Boolean.
        ''' </summary>
        Private Function OnBeginGetGroupedDestinationsAndPoi(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            Dim BuildingID As String = CType(inValues(1), String)
            Dim DoSplitIntoGroups As Boolean = CType(inValues(2), Boolean)
            ' The three values go on with ClientBase's callback and state.
            Return Me.BeginGetGroupedDestinationsAndPoi(ProjectUniqueId, BuildingID, DoSplitIntoGroups, callback, asyncState)
        End Function

        Private Function OnEndGetGroupedDestinationsAndPoi(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetGroupedDestinationsAndPoi(result)
            ' The one String is wrapped as the only result.
            Return New Object() {retVal}
        End Function

        Private Sub OnGetGroupedDestinationsAndPoiCompleted(ByVal state As Object)
            ' With no handler attached, the outcome is dropped.
            If (Not (Me.GetGroupedDestinationsAndPoiCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetGroupedDestinationsAndPoiCompleted(Me, New GetGroupedDestinationsAndPoiCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetGroupedDestinationsAndPoiAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean)
            ' Forwards with a Nothing userState.
            Me.GetGroupedDestinationsAndPoiAsync(ProjectUniqueId, BuildingID, DoSplitIntoGroups, Nothing)
        End Sub

        Public Sub GetGroupedDestinationsAndPoiAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean, ByVal userState As Object)
            ' Lazy, one-time creation of this operation's delegates.
            If (Me.onBeginGetGroupedDestinationsAndPoiDelegate Is Nothing) Then
                Me.onBeginGetGroupedDestinationsAndPoiDelegate = AddressOf Me.OnBeginGetGroupedDestinationsAndPoi
            End If
            If (Me.onEndGetGroupedDestinationsAndPoiDelegate Is Nothing) Then
                Me.onEndGetGroupedDestinationsAndPoiDelegate = AddressOf Me.OnEndGetGroupedDestinationsAndPoi
            End If
            If (Me.onGetGroupedDestinationsAndPoiCompletedDelegate Is Nothing) Then
                Me.onGetGroupedDestinationsAndPoiCompletedDelegate = AddressOf Me.OnGetGroupedDestinationsAndPoiCompleted
            End If
            ' DoSplitIntoGroups is boxed into the third slot that
            ' OnBeginGetGroupedDestinationsAndPoi reads.
            MyBase.InvokeAsync(Me.onBeginGetGroupedDestinationsAndPoiDelegate, New Object() {ProjectUniqueId, BuildingID, DoSplitIntoGroups}, Me.onEndGetGroupedDestinationsAndPoiDelegate, Me.onGetGroupedDestinationsAndPoiCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Returns a single String despite the plural name. This proxy does not split it into
        ''' separate entries.
        ''' </summary>
        Public Function GetMapImageUrls(ByVal ProjectUniqueId As String) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetMapImageUrls
            ' The returned String passes through unchanged.
            Return MyBase.Channel.GetMapImageUrls(ProjectUniqueId)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMapImageUrls(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetMapImageUrls
            ' End with EndGetMapImageUrls on this client.
            Return MyBase.Channel.BeginGetMapImageUrls(ProjectUniqueId, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetMapImageUrls(ByVal result As System.IAsyncResult) As String Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetMapImageUrls
            ' If the call is still running, this waits, and it rethrows any fault.
            Return MyBase.Channel.EndGetMapImageUrls(result)
        End Function

        Private Function OnBeginGetMapImageUrls(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Reads the only argument, the project id at index 0.
            Return Me.BeginGetMapImageUrls(ProjectUniqueId, callback, asyncState)
        End Function

        Private Function OnEndGetMapImageUrls(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetMapImageUrls(result)
            ' The single String becomes e.Results(0).
            Return New Object() {retVal}
        End Function

        Private Sub OnGetMapImageUrlsCompleted(ByVal state As Object)
            ' Without a handler, the outcome is dropped.
            If (Not (Me.GetMapImageUrlsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMapImageUrlsCompleted(Me, New GetMapImageUrlsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetMapImageUrlsAsync(ByVal ProjectUniqueId As String)
            ' Forwards with a Nothing userState.
            Me.GetMapImageUrlsAsync(ProjectUniqueId, Nothing)
        End Sub

        Public Sub GetMapImageUrlsAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            If (Me.onBeginGetMapImageUrlsDelegate Is Nothing) Then
                Me.onBeginGetMapImageUrlsDelegate = AddressOf Me.OnBeginGetMapImageUrls
            End If
            If (Me.onEndGetMapImageUrlsDelegate Is Nothing) Then
                Me.onEndGetMapImageUrlsDelegate = AddressOf Me.OnEndGetMapImageUrls
            End If
            If (Me.onGetMapImageUrlsCompletedDelegate Is Nothing) Then
                Me.onGetMapImageUrlsCompletedDelegate = AddressOf Me.OnGetMapImageUrlsCompleted
            End If
            ' The project id is packed at index 0.
            MyBase.InvokeAsync(Me.onBeginGetMapImageUrlsDelegate, New Object() {ProjectUniqueId}, Me.onEndGetMapImageUrlsDelegate, Me.onGetMapImageUrlsCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' Returns ImageEx objects as the service serializes them. This method does no further
        ''' processing.
        ''' </summary>
        Public Function GetPoiImages(ByVal ProjectUniqueId As String) As ImageEx() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetPoiImages
            ' The ImageEx array passes through unchanged. The proxy does not check it for Nothing
            ' or empty.
            Return MyBase.Channel.GetPoiImages(ProjectUniqueId)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetPoiImages(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetPoiImages
            ' End with EndGetPoiImages to get the array or the rethrown fault.
            Return MyBase.Channel.BeginGetPoiImages(ProjectUniqueId, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetPoiImages(ByVal result As System.IAsyncResult) As ImageEx() Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetPoiImages
            ' If the call is still running, this waits, and it rethrows any fault.
            Return MyBase.Channel.EndGetPoiImages(result)
        End Function

        Private Function OnBeginGetPoiImages(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Passes on the id read from index 0.
            Return Me.BeginGetPoiImages(ProjectUniqueId, callback, asyncState)
        End Function

        Private Function OnEndGetPoiImages(ByVal result As System.IAsyncResult) As Object()
            ' The whole ImageEx array occupies the one result slot.
            Dim retVal() As ImageEx = Me.EndGetPoiImages(result)
            Return New Object() {retVal}
        End Function

        Private Sub OnGetPoiImagesCompleted(ByVal state As Object)
            ' If no handler is subscribed, the images and any error are dropped.
            If (Not (Me.GetPoiImagesCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetPoiImagesCompleted(Me, New GetPoiImagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetPoiImagesAsync(ByVal ProjectUniqueId As String)
            ' Forwards with a Nothing userState.
            Me.GetPoiImagesAsync(ProjectUniqueId, Nothing)
        End Sub

        Public Sub GetPoiImagesAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            If (Me.onBeginGetPoiImagesDelegate Is Nothing) Then
                Me.onBeginGetPoiImagesDelegate = AddressOf Me.OnBeginGetPoiImages
            End If
            If (Me.onEndGetPoiImagesDelegate Is Nothing) Then
                Me.onEndGetPoiImagesDelegate = AddressOf Me.OnEndGetPoiImages
            End If
            If (Me.onGetPoiImagesCompletedDelegate Is Nothing) Then
                Me.onGetPoiImagesCompletedDelegate = AddressOf Me.OnGetPoiImagesCompleted
            End If
            ' The project id is packed at index 0 for OnBeginGetMultiFloorImage to read.
            MyBase.InvokeAsync(Me.onBeginGetPoiImagesDelegate, New Object() {ProjectUniqueId}, Me.onEndGetPoiImagesDelegate, Me.onGetPoiImagesCompletedDelegate, userState)
        End Sub

        ''' <summary>
        ''' For this operation all three interface members have prefixed names. The plain names
        ''' GetMultiFloorImage, BeginGetMultiFloorImage and EndGetMultiFloorImage belong to the
        ''' ProjectUniqueId and unwrapped overloads, so the request forms are reachable only through
        ''' the interface.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function WayfindingApi_WebsiteApiSoap_GetMultiFloorImage(ByVal request As GetMultiFloorImageRequest) As GetMultiFloorImageResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.GetMultiFloorImage
            ' Sends the request object unchanged and returns the full response.
            Return MyBase.Channel.GetMultiFloorImage(request)
        End Function

        ''' <summary>
        ''' Flat form: wraps the id in a request, calls the operation and returns only the result
        ''' bytes.
        ''' </summary>
        Public Function GetMultiFloorImage(ByVal ProjectUniqueId As String) As Byte()
            ' Unlike GetMapImageByName, this request carries only ProjectUniqueId and no
            ' AuthHeader.
            Dim inValue As GetMultiFloorImageRequest = New GetMultiFloorImageRequest()
            ' The project id is the only value this overload sets on the request.
            inValue.ProjectUniqueId = ProjectUniqueId
            ' The cast routes the request object to
            ' WayfindingApi_WebsiteApiSoap_GetMultiFloorImage. No public member named
            ' GetMultiFloorImage accepts a GetMultiFloorImageRequest.
            Dim retVal As GetMultiFloorImageResponse = CType(Me, WebsiteApiSoap).GetMultiFloorImage(inValue)
            ' A missing result element comes back as Nothing, which is passed straight on.
            Return retVal.GetMultiFloorImageResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function WayfindingApi_WebsiteApiSoap_BeginGetMultiFloorImage(ByVal request As GetMultiFloorImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.BeginGetMultiFloorImage
            ' The request form is reachable only through the interface or under this prefixed
            ' name.
            Return MyBase.Channel.BeginGetMultiFloorImage(request, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetMultiFloorImage(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim inValue As GetMultiFloorImageRequest = New GetMultiFloorImageRequest()
            ' Builds the request just as the blocking flat overload does.
            inValue.ProjectUniqueId = ProjectUniqueId
            ' The cast reaches WayfindingApi_WebsiteApiSoap_BeginGetMultiFloorImage. This method
            ' shares the plain name but takes a String.
            Return CType(Me, WebsiteApiSoap).BeginGetMultiFloorImage(inValue, callback, asyncState)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function WayfindingApi_WebsiteApiSoap_EndGetMultiFloorImage(ByVal result As System.IAsyncResult) As GetMultiFloorImageResponse Implements DesktopTemplate.WayfindingApi.WebsiteApiSoap.EndGetMultiFloorImage
            ' Returns the full response; EndGetMultiFloorImage unwraps it.
            Return MyBase.Channel.EndGetMultiFloorImage(result)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetMultiFloorImage(ByVal result As System.IAsyncResult) As Byte()
            ' The cast is needed because Me.EndGetMultiFloorImage would call this method again.
            Dim retVal As GetMultiFloorImageResponse = CType(Me, WebsiteApiSoap).EndGetMultiFloorImage(result)
            ' Only the image bytes are handed back.
            Return retVal.GetMultiFloorImageResult
        End Function

        ''' <summary>
        ''' A single argument, so index 0 must be the project id packed by GetMultiFloorImageAsync.
        ''' </summary>
        Private Function OnBeginGetMultiFloorImage(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0), String)
            ' Calls the String overload of BeginGetMultiFloorImage, which builds the request
            ' object.
            Return Me.BeginGetMultiFloorImage(ProjectUniqueId, callback, asyncState)
        End Function

        Private Function OnEndGetMultiFloorImage(ByVal result As System.IAsyncResult) As Object()
            Dim retVal() As Byte = Me.EndGetMultiFloorImage(result)
            ' The image bytes occupy the one result slot, as with GetMapImageByName.
            Return New Object() {retVal}
        End Function

        Private Sub OnGetMultiFloorImageCompleted(ByVal state As Object)
            ' Without a subscriber, the outcome is dropped.
            If (Not (Me.GetMultiFloorImageCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of DesktopTemplate.WayfindingApi.WebsiteApiSoap).InvokeAsyncCompletedEventArgs)
                ' e.Results(0) holds the image bytes, or the results are not set when e.Error is
                ' set.
                RaiseEvent GetMultiFloorImageCompleted(Me, New GetMultiFloorImageCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        Public Sub GetMultiFloorImageAsync(ByVal ProjectUniqueId As String)
            ' Forwards with a Nothing userState.
            Me.GetMultiFloorImageAsync(ProjectUniqueId, Nothing)
        End Sub

        Public Sub GetMultiFloorImageAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            ' Lazy, one-time creation of the GetMultiFloorImage delegates, reused on later calls.
            If (Me.onBeginGetMultiFloorImageDelegate Is Nothing) Then
                Me.onBeginGetMultiFloorImageDelegate = AddressOf Me.OnBeginGetMultiFloorImage
            End If
            If (Me.onEndGetMultiFloorImageDelegate Is Nothing) Then
                Me.onEndGetMultiFloorImageDelegate = AddressOf Me.OnEndGetMultiFloorImage
            End If
            If (Me.onGetMultiFloorImageCompletedDelegate Is Nothing) Then
                Me.onGetMultiFloorImageCompletedDelegate = AddressOf Me.OnGetMultiFloorImageCompleted
            End If
            ' InvokeAsync returns at once. The result comes only through
            ' GetMultiFloorImageCompleted.
            MyBase.InvokeAsync(Me.onBeginGetMultiFloorImageDelegate, New Object() {ProjectUniqueId}, Me.onEndGetMultiFloorImageDelegate, Me.onGetMultiFloorImageCompletedDelegate, userState)
        End Sub

    End Class

End Namespace
