' Declares, as an interface with no method bodies, the SOAP contract the client uses to call the
' remote service for projects, users, campus/building/floor locks, point-of-interest image lists,
' map images and project XML. Every operation appears three times: a blocking method, and a
' Begin/End pair. The Begin method carries the same SOAP action as the blocking one, so WCF treats
' all three as one wire operation, and a caller can pick either style without changing the
' message. An asynchronous call starts with Begin and must finish with End on the IAsyncResult
' that Begin returned; End yields the reply or rethrows the failure. The interface holds no state,
' and nothing in the contract enforces any order between operations.
Namespace RENTETORWebService
    
    ''' <summary>
    ''' The Namespace value becomes the XML namespace of the message bodies and the prefix of every
    ''' action below. ConfigurationName is the name that a client endpoint's contract setting in
    ''' configuration must match. Changing either breaks the match with the service or with the
    ''' configuration file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://floorplanservice.example/api/", ConfigurationName:="RENTETORWebService.RENTETORSoap")>  _
    Public Interface RENTETORSoap
        
        ''' <summary>
        ''' XmlSerializerFormat makes WCF serialize these messages with XmlSerializer instead of
        ''' DataContractSerializer. SupportFaults set to true sends fault details through
        ''' XmlSerializer as well. The asterisk ReplyAction means the contract fixes no action value
        ''' for the reply. UserID is typed String here, while other operations take an Integer user
        ''' id.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetAllProjectsByUser", ReplyAction:="*")>  _
        Function GetAllProjectsByUser(ByVal UserID As String) As String()
        
        ''' <summary>
        ''' AsyncPattern marks this as the start half of a Begin/End pair, and its Action equals the
        ''' blocking method's, which ties both to one operation. The callback runs when the reply
        ''' arrives or the call fails, possibly on a background thread, so code touching the UI must
        ''' marshal back. asyncState comes back unchanged as IAsyncResult.AsyncState.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetAllProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetAllProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Takes the exact IAsyncResult returned by BeginGetAllProjectsByUser. Called before
        ''' completion, it blocks until the reply is in. A service fault or transport error is
        ''' thrown here, not passed to the callback.
        ''' </summary>
        Function EndGetAllProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' Has the same parameter and result shape as GetAllProjectsByUser but a separate action,
        ''' so the two are distinct calls. The contract alone says nothing about whether their
        ''' arrays overlap.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetSharedProjectsByUser", ReplyAction:="*")>  _
        Function GetSharedProjectsByUser(ByVal UserID As String) As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetSharedProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetSharedProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Like every End method in this contract, it can be called only once for a given
        ''' IAsyncResult, and that result must come from the matching Begin call, not from another
        ''' operation's.
        ''' </summary>
        Function EndGetSharedProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' PID and LockedBy are Strings here, unlike the Integer PID of most operations below, so
        ''' callers convert numeric ids to text first. DoLock chooses between the two directions of
        ''' the change, and the Boolean is the service's answer.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateProjectLockedStatus", ReplyAction:="*")>  _
        Function UpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateProjectLockedStatus", ReplyAction:="*")>  _
        Function BeginUpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateProjectLockedStatus(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes no arguments and returns the whole list in one reply, so the message grows with
        ''' the number of entries the service holds.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetAllUsers", ReplyAction:="*")>  _
        Function GetAllUsers() As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetAllUsers", ReplyAction:="*")>  _
        Function BeginGetAllUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetAllUsers(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' Returns Object, so the runtime type of the result depends on what XmlSerializer
        ''' recognizes in the reply. Callers must test the type before casting rather than assume a
        ''' fixed one.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/CreateProjectBackUp", ReplyAction:="*")>  _
        Function CreateProjectBackUp(ByVal UID As Integer, ByVal PID As Integer) As Object
        
        ''' <summary>
        ''' UID and PID are Integers here, matching most of the operations below but not
        ''' GetProjectName or GetProjectXml.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/CreateProjectBackUp", ReplyAction:="*")>  _
        Function BeginCreateProjectBackUp(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndCreateProjectBackUp(ByVal result As System.IAsyncResult) As Object
        
        ''' <summary>
        ''' Although declared as a Sub, this operation is not marked one-way. The call still waits
        ''' for the service's empty reply, and a fault still reaches the caller as an exception.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/PushMessage", ReplyAction:="*")>  _
        Sub PushMessage(ByVal message As String)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/PushMessage", ReplyAction:="*")>  _
        Function BeginPushMessage(ByVal message As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns nothing, but it must still be called: only here does a failure of the
        ''' asynchronous PushMessage call surface to the caller.
        ''' </summary>
        Sub EndPushMessage(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' Has no parameters and no return value. Whatever the service does in response, nothing
        ''' comes back through this call except an empty reply or a fault.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/RequestLoggedInUsers", ReplyAction:="*")>  _
        Sub RequestLoggedInUsers()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/RequestLoggedInUsers", ReplyAction:="*")>  _
        Function BeginRequestLoggedInUsers(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndRequestLoggedInUsers(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' UserID is an Integer here but a String in GetAllProjectsByUser and
        ''' GetSharedProjectsByUser, so the same id must be passed in different forms depending on
        ''' the operation.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/PushLoggedInUser", ReplyAction:="*")>  _
        Sub PushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/PushLoggedInUser", ReplyAction:="*")>  _
        Function BeginPushLoggedInUser(ByVal UserID As Integer, ByVal IsLoggedIn As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndPushLoggedInUser(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The PlotterVersion result is built by XmlSerializer. That type therefore needs a public
        ''' parameterless constructor, and only its public read/write members travel in the message.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetLatestPlotterVersion", ReplyAction:="*")>  _
        Function GetLatestPlotterVersion() As PlotterVersion
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetLatestPlotterVersion", ReplyAction:="*")>  _
        Function BeginGetLatestPlotterVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetLatestPlotterVersion(ByVal result As System.IAsyncResult) As PlotterVersion
        
        ''' <summary>
        ''' Both UID and PID are Strings here, while CreateProjectBackUp and the folder operations
        ''' take them as Integers.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetProjectName", ReplyAction:="*")>  _
        Function GetProjectName(ByVal UID As String, ByVal PID As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetProjectName", ReplyAction:="*")>  _
        Function BeginGetProjectName(ByVal UID As String, ByVal PID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetProjectName(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' If the endpoint cannot be reached, the call throws a communication exception instead of
        ''' returning False. A check on the Boolean alone does not cover a service that is offline.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/ConnectionTest", ReplyAction:="*")>  _
        Function ConnectionTest() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/ConnectionTest", ReplyAction:="*")>  _
        Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' A transport failure of the asynchronous test is thrown from this End call, not reported
        ''' through the Boolean result.
        ''' </summary>
        Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' A Sub with only a user id. The service picks the value it stores, since no date is
        ''' passed from the client.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateUserLastLoginDate", ReplyAction:="*")>  _
        Sub UpdateUserLastLoginDate(ByVal UID As Integer)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateUserLastLoginDate", ReplyAction:="*")>  _
        Function BeginUpdateUserLastLoginDate(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndUpdateUserLastLoginDate(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' Returns one String rather than an array like GetSharedProjectsByUser. The contract does
        ''' not fix how several ids would be laid out in it.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetSharedProjectIds", ReplyAction:="*")>  _
        Function GetSharedProjectIds(ByVal UID As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetSharedProjectIds", ReplyAction:="*")>  _
        Function BeginGetSharedProjectIds(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetSharedProjectIds(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Email and Password travel as ordinary string elements in the SOAP body. The contract
        ''' adds no protection of its own, so any confidentiality depends on the binding. The
        ''' UserInfo result is built by XmlSerializer like the other complex results.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/ValidateUser", ReplyAction:="*")>  _
        Function ValidateUser(ByVal Email As String, ByVal Password As String) As UserInfo
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/ValidateUser", ReplyAction:="*")>  _
        Function BeginValidateUser(ByVal Email As String, ByVal Password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndValidateUser(ByVal result As System.IAsyncResult) As UserInfo
        
        ''' <summary>
        ''' Takes the same Integer UID and PID pair as CreateProjectBackUp but reports its outcome
        ''' as a Boolean rather than an Object.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/CreateUserDataFolders", ReplyAction:="*")>  _
        Function CreateUserDataFolders(ByVal UID As Integer, ByVal PID As Integer) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/CreateUserDataFolders", ReplyAction:="*")>  _
        Function BeginCreateUserDataFolders(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndCreateUserDataFolders(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes the same arguments as CreateUserDataFolders but returns a String rather than a
        ''' Boolean, so the two results cannot be checked the same way.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/CreateUserProjectBackupFolder", ReplyAction:="*")>  _
        Function CreateUserProjectBackupFolder(ByVal UID As Integer, ByVal PID As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/CreateUserProjectBackupFolder", ReplyAction:="*")>  _
        Function BeginCreateUserProjectBackupFolder(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndCreateUserProjectBackupFolder(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' xPathType is an unconstrained String rather than an enum like LockedItemType, so nothing
        ''' in the contract limits its values. fileName is passed alongside the ids, and the String
        ''' result comes entirely from the service.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetUserFolderPath", ReplyAction:="*")>  _
        Function GetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetUserFolderPath", ReplyAction:="*")>  _
        Function BeginGetUserFolderPath(ByVal UID As Integer, ByVal PID As Integer, ByVal xPathType As String, ByVal fileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetUserFolderPath(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Unlike the operations above, this one and the next three each take a single request
        ''' object and return a single response object. Their inputs and outputs are members of
        ''' those types, not method arguments, and the Begin form takes the same request object.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetMapImageByName", ReplyAction:="*")>  _
        Function GetMapImageByName(ByVal request As GetMapImageByNameRequest) As GetMapImageByNameResponse
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetMapImageByName", ReplyAction:="*")>  _
        Function BeginGetMapImageByName(ByVal request As GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As GetMapImageByNameResponse
        
        ''' <summary>
        ''' Follows the same single-request, single-response form as GetMapImageByName, so any new
        ''' input goes into GetProjectThumbnailRequest rather than into this signature.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetProjectThumbnail", ReplyAction:="*")>  _
        Function GetProjectThumbnail(ByVal request As GetProjectThumbnailRequest) As GetProjectThumbnailResponse
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetProjectThumbnail", ReplyAction:="*")>  _
        Function BeginGetProjectThumbnail(ByVal request As GetProjectThumbnailRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetProjectThumbnail(ByVal result As System.IAsyncResult) As GetProjectThumbnailResponse
        
        ''' <summary>
        ''' Sends its payload inside SaveMapImageRequest. Whatever the service reports back is read
        ''' from the SaveMapImageResponse members.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/SaveMapImage", ReplyAction:="*")>  _
        Function SaveMapImage(ByVal request As SaveMapImageRequest) As SaveMapImageResponse
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/SaveMapImage", ReplyAction:="*")>  _
        Function BeginSaveMapImage(ByVal request As SaveMapImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndSaveMapImage(ByVal result As System.IAsyncResult) As SaveMapImageResponse
        
        ''' <summary>
        ''' Follows the same request/response form; the End method returns the response object, not
        ''' its unwrapped contents.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/SaveZippedImages", ReplyAction:="*")>  _
        Function SaveZippedImages(ByVal request As SaveZippedImagesRequest) As SaveZippedImagesResponse
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/SaveZippedImages", ReplyAction:="*")>  _
        Function BeginSaveZippedImages(ByVal request As SaveZippedImagesRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndSaveZippedImages(ByVal result As System.IAsyncResult) As SaveZippedImagesResponse
        
        ''' <summary>
        ''' Returns Object like CreateProjectBackUp, so its result needs a runtime type check.
        ''' ListName is a free String identifying the list for the given UID.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/DeletePoiList", ReplyAction:="*")>  _
        Function DeletePoiList(ByVal UID As Integer, ByVal ListName As String) As Object
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/DeletePoiList", ReplyAction:="*")>  _
        Function BeginDeletePoiList(ByVal UID As Integer, ByVal ListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndDeletePoiList(ByVal result As System.IAsyncResult) As Object
        
        ''' <summary>
        ''' This and the next two operations take no arguments and return PoiImageListData. Each has
        ''' its own action, so they are three separate calls with the same result type.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetDefaultPoiImageListOneEx", ReplyAction:="*")>  _
        Function GetDefaultPoiImageListOneEx() As PoiImageListData
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetDefaultPoiImageListOneEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListOneEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetDefaultPoiImageListOneEx(ByVal result As System.IAsyncResult) As PoiImageListData
        
        ''' <summary>
        ''' Has the same parameterless shape and result type as GetDefaultPoiImageListOneEx,
        ''' differing only in its action.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetDefaultPoiImageListTwoEx", ReplyAction:="*")>  _
        Function GetDefaultPoiImageListTwoEx() As PoiImageListData
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetDefaultPoiImageListTwoEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListTwoEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetDefaultPoiImageListTwoEx(ByVal result As System.IAsyncResult) As PoiImageListData
        
        ''' <summary>
        ''' Has the same parameterless shape and result type as the previous two, differing only in
        ''' its action.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetDefaultPoiImageListThreeEx", ReplyAction:="*")>  _
        Function GetDefaultPoiImageListThreeEx() As PoiImageListData
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetDefaultPoiImageListThreeEx", ReplyAction:="*")>  _
        Function BeginGetDefaultPoiImageListThreeEx(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetDefaultPoiImageListThreeEx(ByVal result As System.IAsyncResult) As PoiImageListData
        
        ''' <summary>
        ''' Each returned string has the same type as the list-name argument of GetUserPoiListByName
        ''' and DeletePoiList. The contract does not itself require that they match.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetAllPoiImageListNames", ReplyAction:="*")>  _
        Function GetAllPoiImageListNames(ByVal UID As Integer) As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetAllPoiImageListNames", ReplyAction:="*")>  _
        Function BeginGetAllPoiImageListNames(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetAllPoiImageListNames(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' Takes a user id plus a list name and returns the same PoiImageListData type as the three
        ''' default-list operations, so callers can handle all four results the same way.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetUserPoiListByName", ReplyAction:="*")>  _
        Function GetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String) As PoiImageListData
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetUserPoiListByName", ReplyAction:="*")>  _
        Function BeginGetUserPoiListByName(ByVal UID As Integer, ByVal PoiListName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetUserPoiListByName(ByVal result As System.IAsyncResult) As PoiImageListData
        
        ''' <summary>
        ''' Takes a single String and no user or project id, unlike the Update operations below.
        ''' Returns a String array whose layout the contract does not define.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/SaveData", ReplyAction:="*")>  _
        Function SaveData(ByVal UrlEncodedXml As String) As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/SaveData", ReplyAction:="*")>  _
        Function BeginSaveData(ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndSaveData(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' The building id and name are passed next to the UrlEncodedXml string. The contract types
        ''' that string only as text and does not check any encoding its name suggests.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateBuilding", ReplyAction:="*")>  _
        Function UpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateBuilding", ReplyAction:="*")>  _
        Function BeginUpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateBuilding(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Four Integer parameters sit side by side, and FloorNumber is another Integer after
        ''' MapName. Swapping, say, BuildingID and MapID still compiles, so arguments must follow
        ''' the declared order exactly. IsCampusMap is a plain Boolean flag sent with the rest.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateFloor", ReplyAction:="*")>  _
        Function UpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String) As Boolean
        
        ''' <summary>
        ''' The Begin form carries all eight floor arguments followed by callback and asyncState,
        ''' ten parameters in total, in the same order as UpdateFloor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateFloor", ReplyAction:="*")>  _
        Function BeginUpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateFloor(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes only the user and project ids plus one text payload, with no building or floor id.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateProject", ReplyAction:="*")>  _
        Function UpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateProject", ReplyAction:="*")>  _
        Function BeginUpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateProject(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes no user id, unlike UpdateProject. BID and yOffsets travel with the XML string, and
        ''' yOffsets is typed only as String, so the contract fixes no format for it.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateProjectXML", ReplyAction:="*")>  _
        Function UpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateProjectXML", ReplyAction:="*")>  _
        Function BeginUpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateProjectXML(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' The three lock setters key their target at growing depth: campus by PID, building by PID
        ''' and BuildingID, floor by PID, BuildingID and MapID. Each takes UID and DoLock in
        ''' addition.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateBuildingLock", ReplyAction:="*")>  _
        Function UpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateBuildingLock", ReplyAction:="*")>  _
        Function BeginUpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Takes the building key plus MapID. The matching GetFloorLockStatus expects the same PID,
        ''' BuildingID and MapID triple, without UID.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateFloorLock", ReplyAction:="*")>  _
        Function UpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateFloorLock", ReplyAction:="*")>  _
        Function BeginUpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateFloorLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Only PID identifies the campus here, so the call holds no building or map id.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/UpdateCampusLock", ReplyAction:="*")>  _
        Function UpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/UpdateCampusLock", ReplyAction:="*")>  _
        Function BeginUpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndUpdateCampusLock(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' The status getters take the same keys as the setters but drop UID and DoLock. The
        ''' LockStatus result is deserialized by XmlSerializer.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetCampusLockStatus", ReplyAction:="*")>  _
        Function GetCampusLockStatus(ByVal PID As Integer) As LockStatus
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetCampusLockStatus", ReplyAction:="*")>  _
        Function BeginGetCampusLockStatus(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetCampusLockStatus(ByVal result As System.IAsyncResult) As LockStatus
        
        ''' <summary>
        ''' Passes the PID and BuildingID pair used by UpdateBuildingLock and returns the same
        ''' LockStatus type as GetCampusLockStatus.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetBuildingLockStatus", ReplyAction:="*")>  _
        Function GetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer) As LockStatus
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetBuildingLockStatus", ReplyAction:="*")>  _
        Function BeginGetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As LockStatus
        
        ''' <summary>
        ''' Passes the full PID, BuildingID and MapID key used by UpdateFloorLock.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetFloorLockStatus", ReplyAction:="*")>  _
        Function GetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer) As LockStatus
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetFloorLockStatus", ReplyAction:="*")>  _
        Function BeginGetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetFloorLockStatus(ByVal result As System.IAsyncResult) As LockStatus
        
        ''' <summary>
        ''' Returns a Boolean like the Update operations and takes the building key together with
        ''' UID.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/DeleteBuilding", ReplyAction:="*")>  _
        Function DeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/DeleteBuilding", ReplyAction:="*")>  _
        Function BeginDeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndDeleteBuilding(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Names its last id FloorID, while the floor lock operations call the same position MapID.
        ''' Both are Integers, and the contract does not tie them together.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/DeleteFloor", ReplyAction:="*")>  _
        Function DeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/DeleteFloor", ReplyAction:="*")>  _
        Function BeginDeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndDeleteFloor(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' Identifies the campus map only by UID and PID, mirroring UpdateCampusLock without
        ''' DoLock.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/DeleteCampusMap", ReplyAction:="*")>  _
        Function DeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/DeleteCampusMap", ReplyAction:="*")>  _
        Function BeginDeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndDeleteCampusMap(ByVal result As System.IAsyncResult) As Boolean
        
        ''' <summary>
        ''' LockedItemType is an enum, and XmlSerializer sends enum values by member name. Renaming
        ''' a member changes the wire value, and a name the receiver does not know fails
        ''' deserialization. Like the other Subs, this still waits for a reply.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/PushItemIdUsed", ReplyAction:="*")>  _
        Sub PushItemIdUsed(ByVal PID As Integer, ByVal ItemType As LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/PushItemIdUsed", ReplyAction:="*")>  _
        Function BeginPushItemIdUsed(ByVal PID As Integer, ByVal ItemType As LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndPushItemIdUsed(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' Has the same shape as PushItemIdUsed, with FloorNumber in place of the item type and id.
        ''' ParentID and IsFrozen keep their positions relative to PID.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/PushFloorNumberUsed", ReplyAction:="*")>  _
        Sub PushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/PushFloorNumberUsed", ReplyAction:="*")>  _
        Function BeginPushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Sub EndPushFloorNumberUsed(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' A Sub, so the requested list does not come back through this call or its End method. The
        ''' service must deliver it by some other route, if at all.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/RequestFrozenIdList", ReplyAction:="*")>  _
        Sub RequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType)
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/RequestFrozenIdList", ReplyAction:="*")>  _
        Function BeginRequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As LockedItemType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Returns nothing. Calling it is still the only way to observe a fault from
        ''' BeginRequestFrozenIdList.
        ''' </summary>
        Sub EndRequestFrozenIdList(ByVal result As System.IAsyncResult)
        
        ''' <summary>
        ''' The project id is spelled pid here and typed Integer. Parameter names become XML element
        ''' names under XmlSerializer, so renaming one changes the message.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetBuildingsXmlData", ReplyAction:="*")>  _
        Function GetBuildingsXmlData(ByVal pid As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetBuildingsXmlData", ReplyAction:="*")>  _
        Function BeginGetBuildingsXmlData(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetBuildingsXmlData(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' UID and pid are both Strings here, matching GetProjectName but not GetBuildingsXmlData,
        ''' which takes an Integer pid.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetProjectXml", ReplyAction:="*")>  _
        Function GetProjectXml(ByVal UID As String, ByVal pid As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetProjectXml", ReplyAction:="*")>  _
        Function BeginGetProjectXml(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetProjectXml(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Has the same signature as GetProjectXml but its own action, so the two are separate
        ''' service calls despite identical arguments.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetXmlById", ReplyAction:="*")>  _
        Function GetXmlById(ByVal UID As String, ByVal pid As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetXmlById", ReplyAction:="*")>  _
        Function BeginGetXmlById(ByVal UID As String, ByVal pid As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetXmlById(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Takes the project and building ids as Integers and returns the building as one String.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetBuilding", ReplyAction:="*")>  _
        Function GetBuilding(ByVal pid As Integer, ByVal bid As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetBuilding", ReplyAction:="*")>  _
        Function BeginGetBuilding(ByVal pid As Integer, ByVal bid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetBuilding(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Needs only the project id, since a project's campus is addressed without a building or
        ''' map id here.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetCampus", ReplyAction:="*")>  _
        Function GetCampus(ByVal pid As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetCampus", ReplyAction:="*")>  _
        Function BeginGetCampus(ByVal pid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetCampus(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Takes pid and MapID but no BuildingID, unlike GetFloorLockStatus, so a floor is
        ''' addressed here by map id within the project alone.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetFloor", ReplyAction:="*")>  _
        Function GetFloor(ByVal pid As Integer, ByVal MapID As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetFloor", ReplyAction:="*")>  _
        Function BeginGetFloor(ByVal pid As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetFloor(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Returns an Integer, a value type, so the result is never Nothing. A failed call throws
        ''' instead of yielding a sentinel.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetMaxMapsEx", ReplyAction:="*")>  _
        Function GetMaxMapsEx(ByVal PID As Integer) As Integer
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetMaxMapsEx", ReplyAction:="*")>  _
        Function BeginGetMaxMapsEx(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetMaxMapsEx(ByVal result As System.IAsyncResult) As Integer
        
        ''' <summary>
        ''' Takes the user id as an Integer, unlike GetProjectsEx below, which takes it as a String.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetUserName", ReplyAction:="*")>  _
        Function GetUserName(ByVal UID As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetUserName", ReplyAction:="*")>  _
        Function BeginGetUserName(ByVal UID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetUserName(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Takes UID as a String and returns a String array, the same result shape as
        ''' GetAllProjectsByUser under a separate action.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetProjectsEx", ReplyAction:="*")>  _
        Function GetProjectsEx(ByVal UID As String) As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetProjectsEx", ReplyAction:="*")>  _
        Function BeginGetProjectsEx(ByVal UID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetProjectsEx(ByVal result As System.IAsyncResult) As String()
        
        ''' <summary>
        ''' uPIDList is a single String rather than an array. The contract leaves the layout of
        ''' several ids inside it to caller and service.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://floorplanservice.example/api/GetProjectsByUser", ReplyAction:="*")>  _
        Function GetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String) As String()
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://floorplanservice.example/api/GetProjectsByUser", ReplyAction:="*")>  _
        Function BeginGetProjectsByUser(ByVal UserID As String, ByVal uPIDList As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' The last End method of the contract. Like the others, it rethrows any fault from the
        ''' matching Begin call and returns the String array only on success.
        ''' </summary>
        Function EndGetProjectsByUser(ByVal result As System.IAsyncResult) As String()
        
    End Interface
    
End Namespace
