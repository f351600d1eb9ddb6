Namespace RENTETORWebService
    
    ''' <summary>
    ''' Client side of the SOAP contract. ConfigurationName must match the contract attribute of an
    ''' endpoint in the application configuration, or creating a channel for this interface fails.
    ''' The Namespace qualifies every message element and prefixes every Action below, so it must
    ''' equal the service's namespace exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://api.mapservice.example", ConfigurationName:="RENTETORWebService.ManagerApiSoap")>  _
    Public Interface ManagerApiSoap
        
        ''' <summary>
        ''' This operation passes one request object and returns one response object instead of
        ''' plain parameters. The element layout on the wire is defined by those two classes, so
        ''' changing the call means changing them, not this signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/IsUserIpAllowed_Test", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function IsUserIpAllowed_Test(ByVal request As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest) As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse
        
        ''' <summary>
        ''' Each operation appears twice, as a synchronous method and as a Begin/End pair. WCF
        ''' merges them into one operation only if the Begin method repeats the same Action with
        ''' AsyncPattern set. Its parameters must be the synchronous ones in the same order,
        ''' followed by the callback and state. Otherwise loading the contract throws.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/IsUserIpAllowed_Test", ReplyAction:="*")>  _
        Function BeginIsUserIpAllowed_Test(ByVal request As SynoRia.RENTETORWebService.IsUserIpAllowed_TestRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The End half carries no attribute of its own. It must be given the IAsyncResult returned
        ''' by the matching Begin call. It returns the same type as the synchronous method, and a
        ''' fault or transport error from the call is raised here rather than in Begin.
        ''' </summary>
        Function EndIsUserIpAllowed_Test(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.IsUserIpAllowed_TestResponse
        
        ''' <summary>
        ''' A Sub here is still request-reply, because IsOneWay is not set. The caller blocks until
        ''' the service sends an empty reply, and a service error still comes back as an exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/PushMessage", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub PushMessage(ByVal message As String)
        
        ''' <summary>
        ''' Only the message string goes into the request body. The callback and asyncState stay on
        ''' the client and are never serialized; the state object comes back as AsyncState on the
        ''' returned IAsyncResult.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/PushMessage", ReplyAction:="*")>  _
        Function BeginPushMessage(ByVal message As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' There is no value to return, but this call is still needed to finish the operation. Any
        ''' error the reply carried is raised only here, so skipping it leaves a failed push
        ''' unnoticed.
        ''' </summary>
        Sub EndPushMessage(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' There are no parameters and no result. The only outcome visible to the caller is success
        ''' or an exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/RequestLoggedInUsers", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub RequestLoggedInUsers()
        
        ''' <summary>
        ''' With no operation parameters, the Begin form takes only the callback and the state
        ''' object. The request body for this Action therefore carries no values at all.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/RequestLoggedInUsers", ReplyAction:="*")>  _
        Function BeginRequestLoggedInUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' If the reply has not arrived yet, this blocks the calling thread until it does. Calling
        ''' it from the callback given to the Begin call avoids that wait.
        ''' </summary>
        Sub EndRequestLoggedInUsers(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' UserID and IsLoggedIn are value types, so both are always written into the message. An
        ''' absent user or an unknown login state cannot be expressed by this call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/PushLoggedInUser", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub PushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean)
        
        ''' <summary>
        ''' Parameter names become element names in the request body, so UserID and IsLoggedIn must
        ''' keep the same spelling and order here as in PushLoggedInUser.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/PushLoggedInUser", ReplyAction:="*")>  _
        Function BeginPushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Completes the push started by BeginPushLoggedInUser. Call it once for that IAsyncResult;
        ''' a service error surfaces as an exception at this point.
        ''' </summary>
        Sub EndPushLoggedInUser(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The reply is read into a PlotterVersion by XmlSerializer. Reply elements that the class
        ''' does not declare are skipped, and declared members with no matching element keep their
        ''' default values.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetLatestPlotterVersion", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetLatestPlotterVersion() As SynoRia.RENTETORWebService.PlotterVersion
        
        ''' <summary>
        ''' Starts the same request without holding the caller's thread. The PlotterVersion is not
        ''' available from the IAsyncResult itself, only from EndGetLatestPlotterVersion.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetLatestPlotterVersion", ReplyAction:="*")>  _
        Function BeginGetLatestPlotterVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the same PlotterVersion the synchronous call would give. Each Begin call must be
        ''' paired with exactly one call to this method.
        ''' </summary>
        Function EndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PlotterVersion
        
        ''' <summary>
        ''' UID and PID travel as strings here, while most other operations take them as Integer.
        ''' The declared type sets the XML type on the wire, so switching one to Integer changes
        ''' what the service receives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetProjectName", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProjectName(ByVal UID As String, ByVal PID As String) As String
        
        ''' <summary>
        ''' UID and PID stay String in the async form too. If either became Integer here but not in
        ''' GetProjectName, the pair would no longer match and the contract could not be loaded.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetProjectName", ReplyAction:="*")>  _
        Function BeginGetProjectName(ByVal UID As String, ByVal PID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The name arrives as plain text. This contract gives no sign of what comes back for a UID
        ''' or PID the service does not recognise.
        ''' </summary>
        Function EndGetProjectName(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' A reply can only arrive if the endpoint, binding and contract namespace all line up with
        ''' the service. A mismatch in any of them raises an exception before a Boolean can be
        ''' returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/ConnectionTest", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConnectionTest() As Boolean
        
        ''' <summary>
        ''' Useful for probing the connection from a thread that must stay responsive, because the
        ''' wait for the service happens outside the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/ConnectionTest", ReplyAction:="*")>  _
        Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' An unreachable service raises an exception here rather than returning False. A caller
        ''' has to handle both outcomes separately.
        ''' </summary>
        Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Only UID is sent, and no date or time goes over the wire. Whatever timestamp is stored
        ''' is therefore produced on the service side.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateUserLastLoginDate", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub UpdateUserLastLoginDate(ByVal UID As Integer)
        
        ''' <summary>
        ''' Lets a caller carry on without waiting for this update to finish. Its errors then show
        ''' up only when EndUpdateUserLastLoginDate is called.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateUserLastLoginDate", ReplyAction:="*")>  _
        Function BeginUpdateUserLastLoginDate(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' This is the only place a failure of the update becomes visible, because the operation
        ''' returns nothing else that could be checked.
        ''' </summary>
        Sub EndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The shared project ids come back as one string, not an array. Splitting it is left to
        ''' the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetSharedProjectIds", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetSharedProjectIds(ByVal UID As Integer) As String
        
        ''' <summary>
        ''' UID is Integer in both forms of this operation, while GetProjectsEx takes UID as String.
        ''' Changing the type on only one of the paired methods breaks the pairing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetSharedProjectIds", ReplyAction:="*")>  _
        Function BeginGetSharedProjectIds(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the combined id string exactly as the reply carried it. An empty result has to
        ''' be handled by the caller before any splitting.
        ''' </summary>
        Function EndGetSharedProjectIds(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' The password is passed as an ordinary string parameter in the message body. The
        ''' protection it gets depends on the binding in the configuration.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/ValidateUser", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ValidateUser(ByVal Email As String, ByVal Password As String) As SynoRia.RENTETORWebService.UserInfo
        
        ''' <summary>
        ''' Email and Password are sent with the same element names and in the same order as in
        ''' ValidateUser. The password therefore travels in the body in the same way as in the
        ''' synchronous call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/ValidateUser", ReplyAction:="*")>  _
        Function BeginValidateUser(ByVal Email As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The UserInfo is built by XmlSerializer from the reply. What it contains when validation
        ''' does not succeed is decided by the service, not by this contract.
        ''' </summary>
        Function EndValidateUser(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.UserInfo
        
        ''' <summary>
        ''' All four values are sent as given; the path is built by the service. Both xPathType and
        ''' fileName are free strings with no format set by this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetUserFolderPath", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String) As String
        
        ''' <summary>
        ''' All four operation values come before the callback and state, in the order UID, PID,
        ''' xPathType, fileName, matching GetUserFolderPath exactly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetUserFolderPath", ReplyAction:="*")>  _
        Function BeginGetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the path text built by the service. Nothing in this call checks whether the path
        ''' exists or is reachable from the client.
        ''' </summary>
        Function EndGetUserFolderPath(ByVal result As System.IAsyncResult) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetMapImageByName", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetMapImageByName(ByVal request As SynoRia.RENTETORWebService.GetMapImageByNameRequest) As SynoRia.RENTETORWebService.GetMapImageByNameResponse
        
        ''' <summary>
        ''' Takes the same wrapped request object as GetMapImageByName, so both forms share one
        ''' message layout. That layout is defined by GetMapImageByNameRequest.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetMapImageByName", ReplyAction:="*")>  _
        Function BeginGetMapImageByName(ByVal request As SynoRia.RENTETORWebService.GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the wrapped response object. Any image content has to be read from its members,
        ''' since the operation has no direct return value.
        ''' </summary>
        Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.GetMapImageByNameResponse
        
        ''' <summary>
        ''' The call shape is fixed by GetProjectThumbnailRequest and GetProjectThumbnailResponse. A
        ''' larger reply must also fit the maximum received message size set for the binding in
        ''' configuration.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetProjectThumbnail", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProjectThumbnail(ByVal request As SynoRia.RENTETORWebService.GetProjectThumbnailRequest) As SynoRia.RENTETORWebService.GetProjectThumbnailResponse
        
        ''' <summary>
        ''' Uses the same request class as the synchronous form, followed by the callback and the
        ''' state object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetProjectThumbnail", ReplyAction:="*")>  _
        Function BeginGetProjectThumbnail(ByVal request As SynoRia.RENTETORWebService.GetProjectThumbnailRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the response object for the thumbnail request. Its contents must be read from
        ''' its members; a fault or transport failure arrives here as an exception.
        ''' </summary>
        Function EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.GetProjectThumbnailResponse
        
        ''' <summary>
        ''' Everything sent travels inside SaveMapImageRequest. The whole request must fit the
        ''' message size limits of both the client binding and the service binding.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/SaveMapImage", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SaveMapImage(ByVal request As SynoRia.RENTETORWebService.SaveMapImageRequest) As SynoRia.RENTETORWebService.SaveMapImageResponse
        
        ''' <summary>
        ''' Starts the same save without blocking, using the same request class as SaveMapImage.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/SaveMapImage", ReplyAction:="*")>  _
        Function BeginSaveMapImage(ByVal request As SynoRia.RENTETORWebService.SaveMapImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns SaveMapImageResponse. A normal return only means a reply arrived, so any success
        ''' indication inside the response must still be checked.
        ''' </summary>
        Function EndSaveMapImage(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.SaveMapImageResponse
        
        ''' <summary>
        ''' The zipped content is carried inside SaveZippedImagesRequest. This contract neither
        ''' compresses nor decompresses anything; preparing the archive is the caller's job.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/SaveZippedImages", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SaveZippedImages(ByVal request As SynoRia.RENTETORWebService.SaveZippedImagesRequest) As SynoRia.RENTETORWebService.SaveZippedImagesResponse
        
        ''' <summary>
        ''' Sends the same SaveZippedImagesRequest as the synchronous form. A large archive keeps
        ''' the operation pending until the service has received the whole message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/SaveZippedImages", ReplyAction:="*")>  _
        Function BeginSaveZippedImages(ByVal request As SynoRia.RENTETORWebService.SaveZippedImagesRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The response object is returned whole. Whatever it reports about the save has to be read
        ''' from its members by the caller.
        ''' </summary>
        Function EndSaveZippedImages(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.SaveZippedImagesResponse
        
        ''' <summary>
        ''' The declared result is Object, so the serializer reads it as an untyped value. The
        ''' caller has to inspect the runtime type of whatever comes back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/DeletePoiList", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DeletePoiList(ByVal UID As Integer, ByVal ListName As String) As Object
        
        ''' <summary>
        ''' Keeps UID as Integer and ListName as String, matching DeletePoiList element for element,
        ''' with callback and state last.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/DeletePoiList", ReplyAction:="*")>  _
        Function BeginDeletePoiList(ByVal UID As Integer, ByVal ListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Also declared as Object, like DeletePoiList, so the same runtime type check applies to
        ''' the value returned here.
        ''' </summary>
        Function EndDeletePoiList(ByVal result As System.IAsyncResult) As Object
        
        ''' <summary>
        ''' This is one of three operations with no parameters that return PoiImageListData. Which
        ''' list comes back is chosen only by the operation that is called, so by its Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetDefaultPoiImageListOneEx", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDefaultPoiImageListOneEx() As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' The service dispatches on the Action string. It must equal the One variant's Action
        ''' exactly and must not be copied from one of the sibling list operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetDefaultPoiImageListOneEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListOneEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the PoiImageListData for the One variant once the reply has arrived.
        ''' </summary>
        Function EndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' Same shape as the One variant; only the name and Action differ. Copying one declaration
        ''' into another without updating both Actions would silently fetch the wrong list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetDefaultPoiImageListTwoEx", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDefaultPoiImageListTwoEx() As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' The Action here must match GetDefaultPoiImageListTwoEx, not the One or Three variant, or
        ''' the wrong list is returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetDefaultPoiImageListTwoEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListTwoEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the PoiImageListData for the Two variant.
        ''' </summary>
        Function EndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' The third parameterless list operation. It has the same return type as the other two, so
        ''' only its Action tells the service which list is wanted.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetDefaultPoiImageListThreeEx", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetDefaultPoiImageListThreeEx() As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' The Action must match GetDefaultPoiImageListThreeEx exactly, like the other Begin forms.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetDefaultPoiImageListThreeEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListThreeEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the PoiImageListData for the Three variant.
        ''' </summary>
        Function EndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' Returns only names, as a plain string array. The contract does not tie these names to
        ''' the list name parameters of GetUserPoiListByName or DeletePoiList, which are also plain
        ''' strings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetAllPoiImageListNames", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllPoiImageListNames(ByVal UID As Integer) As String()
        
        ''' <summary>
        ''' Takes the same Integer UID as the synchronous form, then the callback and the state
        ''' object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetAllPoiImageListNames", ReplyAction:="*")>  _
        Function BeginGetAllPoiImageListNames(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array of names from the reply; the caller decides how to use each entry.
        ''' </summary>
        Function EndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' The list is selected by UID together with PoiListName. The reply has the same
        ''' PoiImageListData shape as the three default list operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetUserPoiListByName", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String) As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' UID and PoiListName are repeated here in the same order and with the same types as in
        ''' GetUserPoiListByName.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetUserPoiListByName", ReplyAction:="*")>  _
        Function BeginGetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the PoiImageListData for the named list, built by XmlSerializer from the reply.
        ''' </summary>
        Function EndGetUserPoiListByName(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.PoiImageListData
        
        ''' <summary>
        ''' The XML goes as one string parameter, and the result is a string array. Nothing in this
        ''' contract fixes the number or meaning of the returned entries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/SaveData", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function SaveData(ByVal UrlEncodedXml As String) As String()
        
        ''' <summary>
        ''' The string is sent exactly as given; nothing in this call URL-encodes it. XmlSerializer
        ''' escapes characters such as &lt; and &amp; in string values, so the text still reaches
        ''' the service unchanged.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/SaveData", ReplyAction:="*")>  _
        Function BeginSaveData(ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Call this once for each BeginSaveData. The string array from the service is available
        ''' only from this method.
        ''' </summary>
        Function EndSaveData(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' BuildingName is sent alongside the XML as a separate value, so it can differ from any
        ''' name inside the XML.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateBuilding", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String) As Boolean
        
        ''' <summary>
        ''' The five operation values go first, in the order UID, PID, BuildingID, BuildingName,
        ''' UrlEncodedXml, and then the callback and state, just as UpdateBuilding declares them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateBuilding", ReplyAction:="*")>  _
        Function BeginUpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' True or False is the service's own answer. Transport failures and faults come as
        ''' exceptions instead, so both paths need handling.
        ''' </summary>
        Function EndUpdateBuilding(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' The line continuation only splits the signature. Parameters are sent in declaration
        ''' order, and the Begin form must list them identically.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateFloor", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, _
                    ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String) As Boolean
        
        ''' <summary>
        ''' This list must stay parameter-for-parameter identical to UpdateFloor, with callback and
        ''' asyncState last, for the pair to stay one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateFloor", ReplyAction:="*")>  _
        Function BeginUpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, _
                    ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, _
                    ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the service's Boolean answer for the floor update started by BeginUpdateFloor.
        ''' </summary>
        Function EndUpdateFloor(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Unlike UpdateProjectXML, this sends UID as well as PID, and it has no BID or yOffsets.
        ''' The two operations are not interchangeable.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateProject", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String) As Boolean
        
        ''' <summary>
        ''' Sends UID, PID and UrlEncodedXml in that order, then the callback and state, matching
        ''' UpdateProject.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateProject", ReplyAction:="*")>  _
        Function BeginUpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the Boolean from the reply for the project update.
        ''' </summary>
        Function EndUpdateProject(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' yOffsets is a single string, so the formatting of multiple offsets is agreed with the
        ''' service, not enforced here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateProjectXML", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String) As Boolean
        
        ''' <summary>
        ''' Neither form sends a UID, so the request identifies its target only by PID and BID. The
        ''' parameters keep the same order as in UpdateProjectXML.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateProjectXML", ReplyAction:="*")>  _
        Function BeginUpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the service's Boolean answer for the XML update.
        ''' </summary>
        Function EndUpdateProjectXML(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' The same operation both sets and clears the lock, depending on DoLock. The Boolean
        ''' result is the only sign of whether the change was applied.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateBuildingLock", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean) As Boolean
        
        ''' <summary>
        ''' DoLock is passed through unchanged, so this async form can both take and release a
        ''' building lock, exactly as the synchronous form does.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateBuildingLock", ReplyAction:="*")>  _
        Function BeginUpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' A refused lock change comes back as False, not as an exception. The value must be
        ''' checked here.
        ''' </summary>
        Function EndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' A floor lock is addressed by project, building and map ids together. All three must
        ''' describe the same floor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateFloorLock", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean) As Boolean
        
        ''' <summary>
        ''' The same UID, PID, BuildingID, MapID and DoLock values as UpdateFloorLock, in the same
        ''' order, followed by the callback and state.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateFloorLock", ReplyAction:="*")>  _
        Function BeginUpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns whether the floor lock change was applied; False is not raised as an error.
        ''' </summary>
        Function EndUpdateFloorLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' The campus lock is keyed by project alone, so at most one campus lock exists per
        ''' project.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateCampusLock", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean) As Boolean
        
        ''' <summary>
        ''' Sends UID, PID and DoLock as UpdateCampusLock does, with callback and state last.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateCampusLock", ReplyAction:="*")>  _
        Function BeginUpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the Boolean result of the campus lock change, which has to be checked by value.
        ''' </summary>
        Function EndUpdateCampusLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Lock status is read separately from the lock calls, through the LockStatus type. Reading
        ''' it does not take or release the lock.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetCampusLockStatus", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetCampusLockStatus(ByVal PID As Integer) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' Reading the campus status needs only PID, the same key UpdateCampusLock uses. No UID is
        ''' sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetCampusLockStatus", ReplyAction:="*")>  _
        Function BeginGetCampusLockStatus(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' LockStatus is deserialized from the reply. It is a snapshot and can change before the
        ''' caller acts on it, so it does not replace the Boolean returned by the lock calls.
        ''' </summary>
        Function EndGetCampusLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' Reads the status of one building by PID and BuildingID. Unlike UpdateBuildingLock, no
        ''' UID is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetBuildingLockStatus", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' Takes PID and BuildingID as Integer, in the same order as GetBuildingLockStatus.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetBuildingLockStatus", ReplyAction:="*")>  _
        Function BeginGetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the building's LockStatus as read at the moment the service answered.
        ''' </summary>
        Function EndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' Uses the same PID, BuildingID and MapID trio as UpdateFloorLock, but without UID or
        ''' DoLock, because it only reads the status.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetFloorLockStatus", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' PID, BuildingID and MapID go in that order, then the callback and state.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetFloorLockStatus", ReplyAction:="*")>  _
        Function BeginGetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the floor's LockStatus from the reply.
        ''' </summary>
        Function EndGetFloorLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus
        
        ''' <summary>
        ''' The outcome is reported as a Boolean rather than an exception, so a False result must be
        ''' checked by the caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/DeleteBuilding", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer) As Boolean
        
        ''' <summary>
        ''' Sends UID, PID and BuildingID in the same order as DeleteBuilding.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/DeleteBuilding", ReplyAction:="*")>  _
        Function BeginDeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns whether the building deletion was applied.
        ''' </summary>
        Function EndDeleteBuilding(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Here the floor is addressed by FloorID, while the floor lock and read calls use MapID.
        ''' The element names differ on the wire, so one parameter cannot simply be renamed to the
        ''' other.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/DeleteFloor", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer) As Boolean
        
        ''' <summary>
        ''' Keeps the name FloorID, matching DeleteFloor, so that the async request carries the same
        ''' element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/DeleteFloor", ReplyAction:="*")>  _
        Function BeginDeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns whether the floor deletion was applied.
        ''' </summary>
        Function EndDeleteFloor(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes UID and PID only, with no map id, which matches how the campus lock and campus
        ''' status calls are keyed by PID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/DeleteCampusMap", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function DeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer) As Boolean
        
        ''' <summary>
        ''' Sends UID and PID, then the callback and state, as DeleteCampusMap does.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/DeleteCampusMap", ReplyAction:="*")>  _
        Function BeginDeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns whether the campus map deletion was applied.
        ''' </summary>
        Function EndDeleteCampusMap(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' No value comes back from this call. Whether the item id was accepted can only be learned
        ''' from another call, such as RequestFrozenIdList.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/PushItemIdUsed", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub PushItemIdUsed(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
        
        ''' <summary>
        ''' ItemType is a LockedItemType. By default XmlSerializer writes an enum value as its
        ''' member name, so renaming a member of that enum changes what the service receives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/PushItemIdUsed", ReplyAction:="*")>  _
        Function BeginPushItemIdUsed(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Completes the push. It returns nothing, but any error from the service is raised here.
        ''' </summary>
        Sub EndPushItemIdUsed(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' Unlike PushItemIdUsed, no item type is sent. FloorNumber stands where ItemID does, with
        ''' the same PID, ParentID and IsFrozen pattern.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/PushFloorNumberUsed", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub PushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
        
        ''' <summary>
        ''' Sends PID, ParentID, FloorNumber and IsFrozen in the same order as PushFloorNumberUsed.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/PushFloorNumberUsed", ReplyAction:="*")>  _
        Function BeginPushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Completes the floor number push, and raises any error from the service.
        ''' </summary>
        Sub EndPushFloorNumberUsed(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' This is also a Sub with no result. The request only triggers the service side, so the
        ''' list itself cannot arrive through this method's return.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/RequestFrozenIdList", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Sub RequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType)
        
        ''' <summary>
        ''' ItemType travels as a LockedItemType here too, so its serialized form must match what
        ''' the service expects, just as in PushItemIdUsed.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/RequestFrozenIdList", ReplyAction:="*")>  _
        Function BeginRequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Completes only the request. No list is returned from here, just as with the synchronous
        ''' form.
        ''' </summary>
        Sub EndRequestFrozenIdList(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The lowercase pid here is part of the wire format, not a style slip. It must stay as
        ''' written for this operation to bind on the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetBuildingsXmlData", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetBuildingsXmlData(ByVal pid As Integer) As String
        
        ''' <summary>
        ''' The async form must also spell pid in lowercase. The element name comes from the
        ''' parameter name, and XML names are case-sensitive.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetBuildingsXmlData", ReplyAction:="*")>  _
        Function BeginGetBuildingsXmlData(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the XML as one string. Parsing it is left to the caller.
        ''' </summary>
        Function EndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' UID is uppercase and pid lowercase, and both are String. Each spelling is the element
        ''' name the service reads.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetProjectXml", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProjectXml(ByVal UID As String, ByVal pid As String) As String
        
        ''' <summary>
        ''' Keeps the same names, casing and String types as GetProjectXml.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetProjectXml", ReplyAction:="*")>  _
        Function BeginGetProjectXml(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the XML text from the reply, unparsed.
        ''' </summary>
        Function EndGetProjectXml(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' The parameters, types and casing are the same as in GetProjectXml, and only the Action
        ''' differs. How the two results differ is decided by the service alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetXmlById", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetXmlById(ByVal UID As String, ByVal pid As String) As String
        
        ''' <summary>
        ''' Repeats UID and pid exactly as GetXmlById declares them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetXmlById", ReplyAction:="*")>  _
        Function BeginGetXmlById(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the XML text from the reply.
        ''' </summary>
        Function EndGetXmlById(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Takes pid and bid in lowercase as Integer, unlike the uppercase PID and BID of
        ''' UpdateProjectXML. The spellings are not interchangeable on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetBuilding", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetBuilding(ByVal pid As Integer, ByVal bid As Integer) As String
        
        ''' <summary>
        ''' pid and bid keep their lowercase spelling here as well.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetBuilding", ReplyAction:="*")>  _
        Function BeginGetBuilding(ByVal pid As Integer, ByVal bid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the building data as a string for the caller to parse.
        ''' </summary>
        Function EndGetBuilding(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Needs only pid, like the campus lock and status calls, and returns its result as text.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetCampus", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetCampus(ByVal pid As Integer) As String
        
        ''' <summary>
        ''' Sends pid alone, followed by the callback and state.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetCampus", ReplyAction:="*")>  _
        Function BeginGetCampus(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the campus data as a string.
        ''' </summary>
        Function EndGetCampus(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Addresses the floor by pid and MapID alone, without a building id. UpdateFloorLock and
        ''' GetFloorLockStatus also require BuildingID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetFloor", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetFloor(ByVal pid As Integer, ByVal MapID As Integer) As String
        
        ''' <summary>
        ''' Keeps pid lowercase and MapID in its mixed case, matching GetFloor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetFloor", ReplyAction:="*")>  _
        Function BeginGetFloor(ByVal pid As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the floor data as a string.
        ''' </summary>
        Function EndGetFloor(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' The result is an Integer limit for the given project. The service gets no value that
        ''' would let it bound this per user.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetMaxMapsEx", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetMaxMapsEx(ByVal PID As Integer) As Integer
        
        ''' <summary>
        ''' Sends PID only, then the callback and state.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetMaxMapsEx", ReplyAction:="*")>  _
        Function BeginGetMaxMapsEx(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The result is a value type, so it can never come back as Nothing. Any special meaning of
        ''' zero is up to the service.
        ''' </summary>
        Function EndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Integer
        
        ''' <summary>
        ''' UID is Integer here. A caller that holds the String UID used by GetProjectsEx must
        ''' convert it before calling this.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetUserName", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetUserName(ByVal UID As Integer) As String
        
        ''' <summary>
        ''' Takes the Integer UID, matching GetUserName.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetUserName", ReplyAction:="*")>  _
        Function BeginGetUserName(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the name text from the reply.
        ''' </summary>
        Function EndGetUserName(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' UID is a string here, unlike GetUserName and GetSharedProjectIds, which take Integer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetProjectsEx", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProjectsEx(ByVal UID As String) As String()
        
        ''' <summary>
        ''' UID stays String here as well, so the async form matches GetProjectsEx.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetProjectsEx", ReplyAction:="*")>  _
        Function BeginGetProjectsEx(ByVal UID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array from the reply; the contract sets no format for its entries.
        ''' </summary>
        Function EndGetProjectsEx(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' uPIDList carries several project ids in one string. The separator is not defined by this
        ''' contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetProjectsByUser", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String) As String()
        
        ''' <summary>
        ''' The parameter is named UserID, not UID, so it is a different element on the wire even
        ''' when the same value is passed.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array of entries for the user and the given uPIDList.
        ''' </summary>
        Function EndGetProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' Sends the same UserID string as GetProjectsByUser, but without uPIDList, so the service
        ''' receives no list to filter by.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetAllProjectsByUser", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllProjectsByUser(ByVal UserID As String) As String()
        
        ''' <summary>
        ''' Sends UserID alone, then the callback and state.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetAllProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetAllProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array from the reply.
        ''' </summary>
        Function EndGetAllProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' Returns an array, while GetSharedProjectIds returns one string and takes UID as Integer.
        ''' The two calls are not drop-in replacements for each other.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetSharedProjectsByUser", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetSharedProjectsByUser(ByVal UserID As String) As String()
        
        ''' <summary>
        ''' Takes the UserID string, matching GetSharedProjectsByUser.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetSharedProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetSharedProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array of entries from the reply.
        ''' </summary>
        Function EndGetSharedProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' PID and LockedBy are strings, and DoLock both locks and unlocks the project, as with the
        ''' building and floor locks.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/UpdateProjectLockedStatus", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function UpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean) As Boolean
        
        ''' <summary>
        ''' PID and LockedBy stay String and DoLock stays Boolean, in the same order as
        ''' UpdateProjectLockedStatus.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/UpdateProjectLockedStatus", ReplyAction:="*")>  _
        Function BeginUpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' A False result means the service did not apply the change; it is not raised as an
        ''' exception.
        ''' </summary>
        Function EndUpdateProjectLockedStatus(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' There are no parameters, so the service alone decides which users are returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.mapservice.example/GetAllUsers", ReplyAction:="*")>  _
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetAllUsers() As String()
        
        ''' <summary>
        ''' Takes only the callback and the state object, since the operation has no parameters.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.mapservice.example/GetAllUsers", ReplyAction:="*")>  _
        Function BeginGetAllUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns the array from the reply. Its entries are plain strings, and the contract sets
        ''' no format for them.
        ''' </summary>
        Function EndGetAllUsers(ByVal result As System.IAsyncResult) As String()
    End Interface
    
End Namespace
