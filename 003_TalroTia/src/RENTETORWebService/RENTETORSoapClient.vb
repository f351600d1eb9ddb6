' Provides the client-side proxy for the RENTETORSoap service contract. RENTETORSoapClient
' inherits WCF's ClientBase, which builds and owns the channel from a binding and an endpoint
' address. It also implements the same contract interface, so callers can hold it either as the
' concrete client or as RENTETORSoap. For each service operation it keeps a trio of private
' delegate fields (begin, end and completion callback), which belong to ClientBase's event-based
' asynchronous pattern, and it declares public Completed events that carry results back to
' subscribers. The constructors only decide how the endpoint is resolved: nothing is sent until an
' operation is invoked, and ClientBase opens the channel on first use if Open was not called
' first.
Imports System.ServiceModel


Namespace RENTETORWebService
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of RENTETORWebService.RENTETORSoap)
        Implements RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' Each operation's trio has the same shape. The BeginOperationDelegate starts the call and
        ''' returns an IAsyncResult. The EndOperationDelegate turns that IAsyncResult into an Object
        ''' array of outputs. The SendOrPostCallback receives the packaged completion.
        ''' ClientBase.InvokeAsync takes all three together, so a trio is only meaningful as a set.
        ''' </summary>
        Private onBeginGetAllProjectsByUserDelegate As BeginOperationDelegate
        
        Private onEndGetAllProjectsByUserDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' A SendOrPostCallback is what an AsyncOperation posts through the SynchronizationContext
        ''' captured when the call started. In a UI application the completion handler therefore
        ''' runs on the thread that started the call, not on the I/O thread that finished it.
        ''' </summary>
        Private onGetAllProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetSharedProjectsByUserDelegate As BeginOperationDelegate
        
        Private onEndGetSharedProjectsByUserDelegate As EndOperationDelegate
        
        Private onGetSharedProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateProjectLockedStatusDelegate As BeginOperationDelegate
        
        Private onEndUpdateProjectLockedStatusDelegate As EndOperationDelegate
        
        Private onUpdateProjectLockedStatusCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetAllUsersDelegate As BeginOperationDelegate
        
        Private onEndGetAllUsersDelegate As EndOperationDelegate
        
        Private onGetAllUsersCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginCreateProjectBackUpDelegate As BeginOperationDelegate
        
        Private onEndCreateProjectBackUpDelegate As EndOperationDelegate
        
        Private onCreateProjectBackUpCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' PushMessage, RequestLoggedInUsers and PushLoggedInUser have full trios like every other
        ''' operation, even though their completion events further down use the untyped
        ''' AsyncCompletedEventArgs.
        ''' </summary>
        Private onBeginPushMessageDelegate As BeginOperationDelegate
        
        Private onEndPushMessageDelegate As EndOperationDelegate
        
        Private onPushMessageCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginRequestLoggedInUsersDelegate As BeginOperationDelegate
        
        Private onEndRequestLoggedInUsersDelegate As EndOperationDelegate
        
        Private onRequestLoggedInUsersCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginPushLoggedInUserDelegate As BeginOperationDelegate
        
        Private onEndPushLoggedInUserDelegate As EndOperationDelegate
        
        Private onPushLoggedInUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetLatestPlotterVersionDelegate As BeginOperationDelegate
        
        Private onEndGetLatestPlotterVersionDelegate As EndOperationDelegate
        
        Private onGetLatestPlotterVersionCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetProjectNameDelegate As BeginOperationDelegate
        
        Private onEndGetProjectNameDelegate As EndOperationDelegate
        
        Private onGetProjectNameCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginConnectionTestDelegate As BeginOperationDelegate
        
        Private onEndConnectionTestDelegate As EndOperationDelegate
        
        Private onConnectionTestCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateUserLastLoginDateDelegate As BeginOperationDelegate
        
        Private onEndUpdateUserLastLoginDateDelegate As EndOperationDelegate
        
        Private onUpdateUserLastLoginDateCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetSharedProjectIdsDelegate As BeginOperationDelegate
        
        Private onEndGetSharedProjectIdsDelegate As EndOperationDelegate
        
        Private onGetSharedProjectIdsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginValidateUserDelegate As BeginOperationDelegate
        
        Private onEndValidateUserDelegate As EndOperationDelegate
        
        Private onValidateUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginCreateUserDataFoldersDelegate As BeginOperationDelegate
        
        Private onEndCreateUserDataFoldersDelegate As EndOperationDelegate
        
        Private onCreateUserDataFoldersCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginCreateUserProjectBackupFolderDelegate As BeginOperationDelegate
        
        Private onEndCreateUserProjectBackupFolderDelegate As EndOperationDelegate
        
        Private onCreateUserProjectBackupFolderCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetUserFolderPathDelegate As BeginOperationDelegate
        
        Private onEndGetUserFolderPathDelegate As EndOperationDelegate
        
        Private onGetUserFolderPathCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetMapImageByNameDelegate As BeginOperationDelegate
        
        Private onEndGetMapImageByNameDelegate As EndOperationDelegate
        
        Private onGetMapImageByNameCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetProjectThumbnailDelegate As BeginOperationDelegate
        
        Private onEndGetProjectThumbnailDelegate As EndOperationDelegate
        
        Private onGetProjectThumbnailCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginSaveMapImageDelegate As BeginOperationDelegate
        
        Private onEndSaveMapImageDelegate As EndOperationDelegate
        
        Private onSaveMapImageCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginSaveZippedImagesDelegate As BeginOperationDelegate
        
        Private onEndSaveZippedImagesDelegate As EndOperationDelegate
        
        Private onSaveZippedImagesCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginDeletePoiListDelegate As BeginOperationDelegate
        
        Private onEndDeletePoiListDelegate As EndOperationDelegate
        
        Private onDeletePoiListCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The OneEx, TwoEx and ThreeEx trios are three separate operations with their own
        ''' delegates. None of their fields is shared, so a change to one leaves the other two
        ''' untouched.
        ''' </summary>
        Private onBeginGetDefaultPoiImageListOneExDelegate As BeginOperationDelegate
        
        Private onEndGetDefaultPoiImageListOneExDelegate As EndOperationDelegate
        
        Private onGetDefaultPoiImageListOneExCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetDefaultPoiImageListTwoExDelegate As BeginOperationDelegate
        
        Private onEndGetDefaultPoiImageListTwoExDelegate As EndOperationDelegate
        
        Private onGetDefaultPoiImageListTwoExCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetDefaultPoiImageListThreeExDelegate As BeginOperationDelegate
        
        Private onEndGetDefaultPoiImageListThreeExDelegate As EndOperationDelegate
        
        Private onGetDefaultPoiImageListThreeExCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetAllPoiImageListNamesDelegate As BeginOperationDelegate
        
        Private onEndGetAllPoiImageListNamesDelegate As EndOperationDelegate
        
        Private onGetAllPoiImageListNamesCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetUserPoiListByNameDelegate As BeginOperationDelegate
        
        Private onEndGetUserPoiListByNameDelegate As EndOperationDelegate
        
        Private onGetUserPoiListByNameCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginSaveDataDelegate As BeginOperationDelegate
        
        Private onEndSaveDataDelegate As EndOperationDelegate
        
        Private onSaveDataCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateBuildingDelegate As BeginOperationDelegate
        
        Private onEndUpdateBuildingDelegate As EndOperationDelegate
        
        Private onUpdateBuildingCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateFloorDelegate As BeginOperationDelegate
        
        Private onEndUpdateFloorDelegate As EndOperationDelegate
        
        Private onUpdateFloorCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateProjectDelegate As BeginOperationDelegate
        
        Private onEndUpdateProjectDelegate As EndOperationDelegate
        
        Private onUpdateProjectCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateProjectXMLDelegate As BeginOperationDelegate
        
        Private onEndUpdateProjectXMLDelegate As EndOperationDelegate
        
        Private onUpdateProjectXMLCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The lock-related operations for building, floor and campus each have an update trio and
        ''' a status trio. Each of these is a distinct round trip to the service, so a status read
        ''' started after an update can still complete before that update's callback fires.
        ''' </summary>
        Private onBeginUpdateBuildingLockDelegate As BeginOperationDelegate
        
        Private onEndUpdateBuildingLockDelegate As EndOperationDelegate
        
        Private onUpdateBuildingLockCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateFloorLockDelegate As BeginOperationDelegate
        
        Private onEndUpdateFloorLockDelegate As EndOperationDelegate
        
        Private onUpdateFloorLockCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginUpdateCampusLockDelegate As BeginOperationDelegate
        
        Private onEndUpdateCampusLockDelegate As EndOperationDelegate
        
        Private onUpdateCampusLockCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetCampusLockStatusDelegate As BeginOperationDelegate
        
        Private onEndGetCampusLockStatusDelegate As EndOperationDelegate
        
        Private onGetCampusLockStatusCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetBuildingLockStatusDelegate As BeginOperationDelegate
        
        Private onEndGetBuildingLockStatusDelegate As EndOperationDelegate
        
        Private onGetBuildingLockStatusCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFloorLockStatusDelegate As BeginOperationDelegate
        
        Private onEndGetFloorLockStatusDelegate As EndOperationDelegate
        
        Private onGetFloorLockStatusCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginDeleteBuildingDelegate As BeginOperationDelegate
        
        Private onEndDeleteBuildingDelegate As EndOperationDelegate
        
        Private onDeleteBuildingCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginDeleteFloorDelegate As BeginOperationDelegate
        
        Private onEndDeleteFloorDelegate As EndOperationDelegate
        
        Private onDeleteFloorCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginDeleteCampusMapDelegate As BeginOperationDelegate
        
        Private onEndDeleteCampusMapDelegate As EndOperationDelegate
        
        Private onDeleteCampusMapCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginPushItemIdUsedDelegate As BeginOperationDelegate
        
        Private onEndPushItemIdUsedDelegate As EndOperationDelegate
        
        Private onPushItemIdUsedCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginPushFloorNumberUsedDelegate As BeginOperationDelegate
        
        Private onEndPushFloorNumberUsedDelegate As EndOperationDelegate
        
        Private onPushFloorNumberUsedCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginRequestFrozenIdListDelegate As BeginOperationDelegate
        
        Private onEndRequestFrozenIdListDelegate As EndOperationDelegate
        
        Private onRequestFrozenIdListCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetBuildingsXmlDataDelegate As BeginOperationDelegate
        
        Private onEndGetBuildingsXmlDataDelegate As EndOperationDelegate
        
        Private onGetBuildingsXmlDataCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetProjectXmlDelegate As BeginOperationDelegate
        
        Private onEndGetProjectXmlDelegate As EndOperationDelegate
        
        Private onGetProjectXmlCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetXmlByIdDelegate As BeginOperationDelegate
        
        Private onEndGetXmlByIdDelegate As EndOperationDelegate
        
        Private onGetXmlByIdCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetBuildingDelegate As BeginOperationDelegate
        
        Private onEndGetBuildingDelegate As EndOperationDelegate
        
        Private onGetBuildingCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetCampusDelegate As BeginOperationDelegate
        
        Private onEndGetCampusDelegate As EndOperationDelegate
        
        Private onGetCampusCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFloorDelegate As BeginOperationDelegate
        
        Private onEndGetFloorDelegate As EndOperationDelegate
        
        Private onGetFloorCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetMaxMapsExDelegate As BeginOperationDelegate
        
        Private onEndGetMaxMapsExDelegate As EndOperationDelegate
        
        Private onGetMaxMapsExCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetUserNameDelegate As BeginOperationDelegate
        
        Private onEndGetUserNameDelegate As EndOperationDelegate
        
        Private onGetUserNameCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetProjectsExDelegate As BeginOperationDelegate
        
        Private onEndGetProjectsExDelegate As EndOperationDelegate
        
        Private onGetProjectsExCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetProjectsByUserDelegate As BeginOperationDelegate
        
        Private onEndGetProjectsByUserDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' All these fields are instance fields, so two client objects never share callbacks. Every
        ''' async call that one client issues for the same operation does go through that client's
        ''' single trio, however.
        ''' </summary>
        Private onGetProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' ClientBase reads the client endpoint for the RENTETORSoap contract from the application
        ''' configuration. This form requires exactly one matching endpoint there; with none, or
        ''' with more than one, construction throws InvalidOperationException.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the client endpoint whose name attribute matches endpointConfigurationName. A name
        ''' with no matching configuration entry makes construction fail before any call is made.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the binding and behaviors of the named endpoint but replaces its address with
        ''' remoteAddress. The string is turned into an EndpointAddress, so it must parse as an
        ''' absolute URI or construction throws.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string form, but an EndpointAddress can also carry identity and address
        ''' headers. Those would be lost if the address were passed as plain text.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Reads no configuration at all: the binding and the address come entirely from code. This
        ''' suits hosts without an app.config, and it means timeouts and message size quotas are
        ''' whatever the passed binding object holds.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The completion events are instance events on this client. Subscribe before starting the
        ''' matching async call, or a fast completion can be missed. A handler left attached keeps
        ''' its subscriber reachable for as long as the client lives.
        ''' </summary>
        Public Event GetAllProjectsByUserCompleted As EventHandler(Of GetAllProjectsByUserCompletedEventArgs)
        
        ''' <summary>
        ''' The event is raised for failed or cancelled calls too. Handlers should check e.Error and
        ''' e.Cancelled before using anything else in the arguments.
        ''' </summary>
        Public Event GetSharedProjectsByUserCompleted As EventHandler(Of GetSharedProjectsByUserCompletedEventArgs)
        
        ''' <summary>
        ''' When several calls to the same operation are in flight on one client, they all raise
        ''' this one event. The userState object passed when starting each call comes back as
        ''' e.UserState and is the only way to tell the completions apart.
        ''' </summary>
        Public Event UpdateProjectLockedStatusCompleted As EventHandler(Of UpdateProjectLockedStatusCompletedEventArgs)
        
        Public Event GetAllUsersCompleted As EventHandler(Of GetAllUsersCompletedEventArgs)
        
        Public Event CreateProjectBackUpCompleted As EventHandler(Of CreateProjectBackUpCompletedEventArgs)
        
        ''' <summary>
        ''' PushMessageCompleted, and the two events after it, are typed with the base
        ''' AsyncCompletedEventArgs. Their subscribers get only Error, Cancelled and UserState, with
        ''' no result value to read.
        ''' </summary>
        Public Event PushMessageCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event RequestLoggedInUsersCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event PushLoggedInUserCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        ''' <summary>
        ''' The typed argument classes for this and the other non-base events derive from
        ''' AsyncCompletedEventArgs. The same Error, Cancelled and UserState checks therefore apply
        ''' before their operation-specific members are used.
        ''' </summary>
        Public Event GetLatestPlotterVersionCompleted As EventHandler(Of GetLatestPlotterVersionCompletedEventArgs)
        
        Public Event GetProjectNameCompleted As EventHandler(Of GetProjectNameCompletedEventArgs)
        
        ''' <summary>
        ''' ConnectionTestCompleted reports through the same pattern as the rest, so a failed test
        ''' shows up as a non-null e.Error in the handler. The exception does not propagate to the
        ''' code that started the call.
        ''' </summary>
        Public Event ConnectionTestCompleted As EventHandler(Of ConnectionTestCompletedEventArgs)
        
    End Class
    
End Namespace
