' Wraps the ManagerApiSoap service contract in a WCF client. The class derives from ClientBase,
' which owns the channel to the remote endpoint picked at construction, and it implements the same
' contract, so callers can hold it as the service interface. For each remote operation it keeps
' three delegate fields in a fixed begin, end, completed order, matching the three delegates that
' ClientBase.InvokeAsync takes for the event-based asynchronous pattern. The constructors only
' forward to ClientBase, so the binding and address come either from the application configuration
' or from the caller. A typed event reports completion of the IsUserIpAllowed_Test operation.
Namespace RENTETORWebService

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap

        ''' <summary>
        ''' Every operation name gets a triple of fields: a BeginOperationDelegate, an
        ''' EndOperationDelegate, and a SendOrPostCallback. In ClientBase's event pattern, the begin
        ''' delegate receives the packed input values, a callback and a state object, and returns an
        ''' IAsyncResult. The end delegate turns that IAsyncResult into an object array of outputs.
        ''' The callback is posted through the SynchronizationContext captured when the call was
        ''' started.
        ''' </summary>
        Private onBeginIsUserIpAllowed_TestDelegate As BeginOperationDelegate

        ''' <summary>
        ''' As an EndOperationDelegate, this field must unpack the IAsyncResult produced by the
        ''' begin delegate above it. Pairing it with another operation's begin delegate would hand
        ''' it an IAsyncResult of the wrong call.
        ''' </summary>
        Private onEndIsUserIpAllowed_TestDelegate As EndOperationDelegate

        ''' <summary>
        ''' A SendOrPostCallback receives a single object argument. In ClientBase's event pattern
        ''' that argument is the InvokeAsyncCompletedEventArgs holding the outputs, any error, the
        ''' cancelled flag and the user state. This is where a typed completed event such as
        ''' IsUserIpAllowed_TestCompleted would be raised.
        ''' </summary>
        Private onIsUserIpAllowed_TestCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Every later group repeats the same begin, end, completed layout, one group per operation
        ''' name. Adding an operation to the contract means adding all three fields with the
        ''' matching name.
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

        ''' <summary>
        ''' Fields are declared Private without New, so each one starts as Nothing.
        ''' ClientBase.InvokeAsync needs non-null begin and end delegates at the moment of the call.
        ''' </summary>
        Private onBeginDeletePoiListDelegate As BeginOperationDelegate

        Private onEndDeletePoiListDelegate As EndOperationDelegate

        Private onDeletePoiListCompletedDelegate As System.Threading.SendOrPostCallback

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

        ''' <summary>
        ''' The UpdateProjectXML group and the GetProjectXml group further down differ in spelling
        ''' as well as in direction. Each group is tied to its own operation name, so the two must
        ''' not be merged.
        ''' </summary>
        Private onBeginUpdateProjectXMLDelegate As BeginOperationDelegate

        Private onEndUpdateProjectXMLDelegate As EndOperationDelegate

        Private onUpdateProjectXMLCompletedDelegate As System.Threading.SendOrPostCallback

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

        ''' <summary>
        ''' The read operations from here on (buildings, project and per-id XML, building, campus,
        ''' floor) follow the same shape as the update operations above. The only thing that differs
        ''' per operation is what its end delegate unpacks.
        ''' </summary>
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

        Private onGetProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback

        Private onBeginGetAllProjectsByUserDelegate As BeginOperationDelegate

        Private onEndGetAllProjectsByUserDelegate As EndOperationDelegate

        Private onGetAllProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback

        Private onBeginGetSharedProjectsByUserDelegate As BeginOperationDelegate

        Private onEndGetSharedProjectsByUserDelegate As EndOperationDelegate

        Private onGetSharedProjectsByUserCompletedDelegate As System.Threading.SendOrPostCallback

        Private onBeginUpdateProjectLockedStatusDelegate As BeginOperationDelegate

        Private onEndUpdateProjectLockedStatusDelegate As EndOperationDelegate

        Private onUpdateProjectLockedStatusCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' This is the last triple. Fields for an operation added to the contract would follow it,
        ''' and each new operation also needs its own typed completed event, like the one declared
        ''' below the constructors.
        ''' </summary>
        Private onBeginGetAllUsersDelegate As BeginOperationDelegate

        Private onEndGetAllUsersDelegate As EndOperationDelegate

        Private onGetAllUsersCompletedDelegate As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Uses the single endpoint configured for the ManagerApiSoap contract in the application
        ''' configuration. ClientBase raises InvalidOperationException if none is configured or if
        ''' several are and the choice is ambiguous. In that case use the overload that takes an
        ''' endpoint configuration name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Picks the named endpoint element from configuration. The name must match the element's
        ''' name attribute exactly, otherwise ClientBase throws when it builds the channel factory.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes binding and behaviours from the named configuration entry but replaces its address
        ''' with the given URI string. ClientBase parses the string into an EndpointAddress, so a
        ''' malformed URI fails here rather than on the first call.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Same as the string overload, but the caller supplies a ready EndpointAddress. That
        ''' address can also carry an identity or headers that a plain string cannot express.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Bypasses configuration entirely: the caller supplies both binding and address. Timeouts,
        ''' message size limits and security settings then come only from the Binding object passed
        ''' in.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Subscribers receive IsUserIpAllowed_TestCompletedEventArgs on the SynchronizationContext
        ''' that was current when the asynchronous call started, which is the UI thread in a
        ''' WinForms or WPF caller. Handlers should check the Error and Cancelled members before
        ''' reading a result, because a faulted call still completes through this event. With no
        ''' subscriber attached, a completion has nowhere to go and is silently dropped.
        ''' </summary>
        Public Event IsUserIpAllowed_TestCompleted As System.EventHandler(Of IsUserIpAllowed_TestCompletedEventArgs)

    End Class

End Namespace
