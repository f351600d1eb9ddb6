' The WebsiteApiSoap service contract behind WebsiteApiSoapClient: operations, message contracts and completed-event arguments.
Imports System.ServiceModel
Namespace WayfindingApi

    ''' <summary>
    ''' ConfigurationName is the contract name the client's endpoint configuration must use;
    ''' XmlSerializerFormat makes messages, and with SupportFaults also faults, go through
    ''' XmlSerializer instead of DataContractSerializer.
    ''' </summary>
    <ServiceContract([Namespace]:="http://api.synoria.com", ConfigurationName:="WayfindingApi.WebsiteApiSoap"), XmlSerializerFormat(SupportFaults:=True)>
    Public Interface WebsiteApiSoap
        ''' <summary>
        ''' Each operation appears as a synchronous method and a Begin/End pair with the same
        ''' Action; ReplyAction "*" accepts a reply carrying any action.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/ConnectionTest", ReplyAction:="*")>
        Function ConnectionTest() As Boolean
        ''' <summary>
        ''' AsyncPattern:=True marks the Begin method; WCF treats it and the synchronous method as
        ''' one operation, so both must keep the same Action.
        ''' </summary>
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/ConnectionTest", ReplyAction:="*")>
        Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ''' <summary>
        ''' End methods carry no attribute: WCF matches them to Begin by name, and calling one with
        ''' the IAsyncResult returns the result or throws the call's exception.
        ''' </summary>
        Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean
        <OperationContract(Action:="http://api.synoria.com/AA_Context", ReplyAction:="*")>
        Function AA_Context() As String()
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/AA_Context", ReplyAction:="*")>
        Function BeginAA_Context(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndAA_Context(ByVal result As System.IAsyncResult) As String()
        ''' <summary>
        ''' ServiceKnownType lets XmlSerializer read FloorPathInfo elements inside the Object()
        ''' result; ReadPath in ApiHelper tells them apart from direction strings with TryCast.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetPath", ReplyAction:="*"), ServiceKnownType(GetType(FloorPathInfo))>
        Function GetPath(ByVal request As GetPathRequest) As GetPathResponse
        ''' <summary>
        ''' The async variant needs the same known type, since it describes the same operation.
        ''' </summary>
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetPath", ReplyAction:="*"), ServiceKnownType(GetType(FloorPathInfo))>
        Function BeginGetPath(ByVal request As GetPathRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetPath(ByVal result As System.IAsyncResult) As GetPathResponse
        ''' <summary>
        ''' Parameter names become the body element names, so renaming one changes what is sent;
        ''' BuildingID is Integer here but String in GetDestinations.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetMultiFloorNodeYOffsets", ReplyAction:="*")>
        Function GetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer) As String()
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetMultiFloorNodeYOffsets", ReplyAction:="*")>
        Function BeginGetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetMultiFloorNodeYOffsets(ByVal result As System.IAsyncResult) As String()
        <OperationContract(Action:="http://api.synoria.com/GetProjectOwnerStatus", ReplyAction:="*")>
        Function GetProjectOwnerStatus(ByVal ProjectUniqueId As String) As String
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetProjectOwnerStatus", ReplyAction:="*")>
        Function BeginGetProjectOwnerStatus(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetProjectOwnerStatus(ByVal result As System.IAsyncResult) As String
        <OperationContract(Action:="http://api.synoria.com/GetProjectNameFromUniqueID", ReplyAction:="*")>
        Function GetProjectNameFromUniqueID(ByVal ProjectUniqueId As String) As String
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetProjectNameFromUniqueID", ReplyAction:="*")>
        Function BeginGetProjectNameFromUniqueID(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetProjectNameFromUniqueID(ByVal result As System.IAsyncResult) As String
        ''' <summary>
        ''' Operations that take a request class use message contracts, which let GetPath and
        ''' GetMapImageByName put AuthHeader in the SOAP header.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetMapImageByName", ReplyAction:="*")>
        Function GetMapImageByName(ByVal request As GetMapImageByNameRequest) As GetMapImageByNameResponse
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetMapImageByName", ReplyAction:="*")>
        Function BeginGetMapImageByName(ByVal request As GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As GetMapImageByNameResponse
        <OperationContract(Action:="http://api.synoria.com/GetDestinations", ReplyAction:="*")>
        Function GetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String) As String()
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetDestinations", ReplyAction:="*")>
        Function BeginGetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetDestinations(ByVal result As System.IAsyncResult) As String()
        ''' <summary>
        ''' The String result is JSON text; ApiHelper reads it as a list of DestinationGroup and
        ''' flattens their destinations.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetGroupedDestinationsAndPoi", ReplyAction:="*")>
        Function GetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean) As String
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetGroupedDestinationsAndPoi", ReplyAction:="*")>
        Function BeginGetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetGroupedDestinationsAndPoi(ByVal result As System.IAsyncResult) As String
        ''' <summary>
        ''' Also returns JSON text, which ApiHelper reads into MapImage entries, each of whose Url
        ''' becomes a BitmapImage.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetMapImageUrls", ReplyAction:="*")>
        Function GetMapImageUrls(ByVal ProjectUniqueId As String) As String
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetMapImageUrls", ReplyAction:="*")>
        Function BeginGetMapImageUrls(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetMapImageUrls(ByVal result As System.IAsyncResult) As String
        ''' <summary>
        ''' Returns ImageEx objects directly rather than text.
        ''' </summary>
        <OperationContract(Action:="http://api.synoria.com/GetPoiImages", ReplyAction:="*")>
        Function GetPoiImages(ByVal ProjectUniqueId As String) As ImageEx()
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetPoiImages", ReplyAction:="*")>
        Function BeginGetPoiImages(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetPoiImages(ByVal result As System.IAsyncResult) As ImageEx()
        <OperationContract(Action:="http://api.synoria.com/GetMultiFloorImage", ReplyAction:="*")>
        Function GetMultiFloorImage(ByVal request As GetMultiFloorImageRequest) As GetMultiFloorImageResponse
        <OperationContract(AsyncPattern:=True, Action:="http://api.synoria.com/GetMultiFloorImage", ReplyAction:="*")>
        Function BeginGetMultiFloorImage(ByVal request As GetMultiFloorImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Function EndGetMultiFloorImage(ByVal result As System.IAsyncResult) As GetMultiFloorImageResponse
    End Interface

    ''' <summary>
    ''' IsWrapped puts the body members inside one GetPath element in the service namespace, and
    ''' Order fixes their element sequence from 0 to 6.
    ''' </summary>
    <MessageContract(WrapperName:="GetPath", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetPathRequest
        ''' <summary>
        ''' Sent as a SOAP header, not a body element; callers can pass the shared
        ''' ApiHelper.AuthHeader.
        ''' </summary>
        <MessageHeader([Namespace]:="http://api.synoria.com")> Public AuthHeader As AuthHeader
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public ProjectUniqueId As String
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=1)> Public BuildingIdNum As String
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=2)> Public StartFloor As Integer
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=3)> Public StartLocation As String
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=4)> Public EndFloor As Integer
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=5)> Public EndLocation As String
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=6)> Public DoReturnOffsetNodes As Boolean
    End Class

    <MessageContract(WrapperName:="GetPathResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetPathResponse
        ''' <summary>
        ''' One array mixing direction strings and FloorPathInfo items, exposed as Result by
        ''' GetPathCompletedEventArgs.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public GetPathResult As Object()
    End Class

    ''' <summary>
    ''' Same wrapping as GetPathRequest, with the header and two ordered body members.
    ''' </summary>
    <MessageContract(WrapperName:="GetMapImageByName", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMapImageByNameRequest
        <MessageHeader([Namespace]:="http://api.synoria.com")> Public AuthHeader As AuthHeader
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public ProjectUniqueId As String
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=1)> Public MapImageName As String
    End Class

    <MessageContract(WrapperName:="GetMapImageByNameResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMapImageByNameResponse
        ''' <summary>
        ''' XmlSerializer carries a Byte() as base64 text inside the element.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public GetMapImageByNameResult As Byte()
    End Class

    <MessageContract(WrapperName:="GetMultiFloorImage", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMultiFloorImageRequest
        ''' <summary>
        ''' This request has no header member, unlike GetPathRequest and GetMapImageByNameRequest.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public ProjectUniqueId As String
    End Class

    <MessageContract(WrapperName:="GetMultiFloorImageResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMultiFloorImageResponse
        <MessageBodyMember([Namespace]:="http://api.synoria.com", Order:=0)> Public GetMultiFloorImageResult As Byte()
    End Class

    ''' <summary>
    ''' Shared base of the completion arguments below: it keeps the results array and exposes its
    ''' first element as Result of type T.
    ''' </summary>
    Public Class ApiCompletedEventArgs(Of T)
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        Private results() As Object
        ''' <summary>
        ''' exception, cancelled and userState go to AsyncCompletedEventArgs, which exposes them as
        ''' Error, Cancelled and UserState.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result() As T
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled; ApiHelper.Failed checks Error
                ' before Result is touched.
                MyBase.RaiseExceptionIfNecessary()
                ' Only element 0 is read; CType converts the boxed element to T, and a Nothing
                ' element gives T's default value.
                Return CType(Me.results(0), T)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each subclass fixes T to its operation's return type and forwards the four constructor
    ''' arguments unchanged; here Result is Boolean.
    ''' </summary>
    Public Class ConnectionTestCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of Boolean)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the String() array returned by AA_Context.
    ''' </summary>
    Public Class AA_ContextCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the mixed Object() array that ApiHelper passes to ReadPath.
    ''' </summary>
    Public Class GetPathCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of Object())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the String() array returned by GetMultiFloorNodeYOffsets.
    ''' </summary>
    Public Class GetMultiFloorNodeYOffsetsCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the status String returned by GetProjectOwnerStatus.
    ''' </summary>
    Public Class GetProjectOwnerStatusCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the String returned by GetProjectNameFromUniqueID.
    ''' </summary>
    Public Class GetProjectNameFromUniqueIDCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the image bytes from GetMapImageByNameResponse.
    ''' </summary>
    Public Class GetMapImageByNameCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of Byte())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the String() array from GetDestinations, not the JSON text of the grouped call.
    ''' </summary>
    Public Class GetDestinationsCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the JSON text that ApiHelper.ReadGroups parses.
    ''' </summary>
    Public Class GetGroupedDestinationsAndPoiCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the JSON text that ApiHelper reads into the map image list.
    ''' </summary>
    Public Class GetMapImageUrlsCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the ImageEx() array returned by GetPoiImages.
    ''' </summary>
    Public Class GetPoiImagesCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of ImageEx())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is the image bytes from GetMultiFloorImageResponse.
    ''' </summary>
    Public Class GetMultiFloorImageCompletedEventArgs
        Inherits ApiCompletedEventArgs(Of Byte())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
