' Wraps a WCF ClientBase channel for the RENTETORSoap contract and exposes each remote operation
' in three calling styles: a blocking method, a Begin/End pair that forwards straight to the
' channel, and an event-based Async method. In the event-based style, the Async method caches
' delegates to three private helpers and passes them, with the arguments packed into an Object
' array, to ClientBase.InvokeAsync. InvokeAsync calls the OnBegin helper to unpack the array and
' start the Begin call. It then calls the OnEnd helper to finish the End call and box the result.
' Last, it posts the OnCompleted helper to the synchronization context captured at call time, and
' that helper raises the matching Completed event. The argument order packed by an Async method
' must match the index order its OnBegin helper reads back.
Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' Events raised when the matching Async call finishes. Operations with no return value,
        ''' such as this one and the three at the end of the list, hand handlers a plain
        ''' AsyncCompletedEventArgs that carries only Error, Cancelled and UserState.
        ''' </summary>
        Public Event UpdateUserLastLoginDateCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        ''' <summary>
        ''' Operations that return data use typed event args built from the InvokeAsync results
        ''' array, so handlers can read the reply without calling an End method themselves.
        ''' </summary>
        Public Event GetSharedProjectIdsCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetSharedProjectIdsCompletedEventArgs)
        
        Public Event ValidateUserCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.ValidateUserCompletedEventArgs)
        
        Public Event CreateUserDataFoldersCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.CreateUserDataFoldersCompletedEventArgs)
        
        Public Event CreateUserProjectBackupFolderCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.CreateUserProjectBackupFolderCompletedEventArgs)
        
        Public Event GetUserFolderPathCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetUserFolderPathCompletedEventArgs)
        
        Public Event GetMapImageByNameCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetMapImageByNameCompletedEventArgs)
        
        Public Event GetProjectThumbnailCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetProjectThumbnailCompletedEventArgs)
        
        Public Event SaveMapImageCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.SaveMapImageCompletedEventArgs)
        
        Public Event SaveZippedImagesCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.SaveZippedImagesCompletedEventArgs)
        
        Public Event DeletePoiListCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.DeletePoiListCompletedEventArgs)
        
        Public Event GetDefaultPoiImageListOneExCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetDefaultPoiImageListOneExCompletedEventArgs)
        
        Public Event GetDefaultPoiImageListTwoExCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetDefaultPoiImageListTwoExCompletedEventArgs)
        
        Public Event GetDefaultPoiImageListThreeExCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetDefaultPoiImageListThreeExCompletedEventArgs)
        
        Public Event GetAllPoiImageListNamesCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetAllPoiImageListNamesCompletedEventArgs)
        
        Public Event GetUserPoiListByNameCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetUserPoiListByNameCompletedEventArgs)
        
        Public Event SaveDataCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.SaveDataCompletedEventArgs)
        
        Public Event UpdateBuildingCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateBuildingCompletedEventArgs)
        
        Public Event UpdateFloorCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateFloorCompletedEventArgs)
        
        Public Event UpdateProjectCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateProjectCompletedEventArgs)
        
        Public Event UpdateProjectXMLCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateProjectXMLCompletedEventArgs)
        
        Public Event UpdateBuildingLockCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateBuildingLockCompletedEventArgs)
        
        Public Event UpdateFloorLockCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateFloorLockCompletedEventArgs)
        
        Public Event UpdateCampusLockCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.UpdateCampusLockCompletedEventArgs)
        
        Public Event GetCampusLockStatusCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetCampusLockStatusCompletedEventArgs)
        
        Public Event GetBuildingLockStatusCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetBuildingLockStatusCompletedEventArgs)
        
        Public Event GetFloorLockStatusCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetFloorLockStatusCompletedEventArgs)
        
        Public Event DeleteBuildingCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.DeleteBuildingCompletedEventArgs)
        
        Public Event DeleteFloorCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.DeleteFloorCompletedEventArgs)
        
        Public Event DeleteCampusMapCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.DeleteCampusMapCompletedEventArgs)
        
        Public Event PushItemIdUsedCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event PushFloorNumberUsedCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event RequestFrozenIdListCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event GetBuildingsXmlDataCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetBuildingsXmlDataCompletedEventArgs)
        
        Public Event GetProjectXmlCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetProjectXmlCompletedEventArgs)
        
        Public Event GetXmlByIdCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetXmlByIdCompletedEventArgs)
        
        Public Event GetBuildingCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetBuildingCompletedEventArgs)
        
        Public Event GetCampusCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetCampusCompletedEventArgs)
        
        Public Event GetFloorCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetFloorCompletedEventArgs)
        
        Public Event GetMaxMapsExCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetMaxMapsExCompletedEventArgs)
        
        Public Event GetUserNameCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetUserNameCompletedEventArgs)
        
        Public Event GetProjectsExCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetProjectsExCompletedEventArgs)
        
        Public Event GetProjectsByUserCompleted As System.EventHandler(Of TalroTia.RENTETORWebService.GetProjectsByUserCompletedEventArgs)
        
        ''' <summary>
        ''' Blocks the calling thread until the service replies. Channel failures such as a SOAP
        ''' fault, a timeout or a communication error reach the caller as exceptions, because
        ''' nothing here catches them.
        ''' </summary>
        Public Function GetAllProjectsByUser(ByVal UserID As String) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetAllProjectsByUser
            Return MyBase.Channel.GetAllProjectsByUser(UserID)
        End Function
        
        ''' <summary>
        ''' Starts the request without blocking and returns at once. The callback runs when the
        ''' reply arrives, and the returned IAsyncResult must then be passed to
        ''' EndGetAllProjectsByUser to get the array or to rethrow the failure. The Advanced
        ''' browsable state hides this member from default IntelliSense lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetAllProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetAllProjectsByUser
            Return MyBase.Channel.BeginGetAllProjectsByUser(UserID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a call started by BeginGetAllProjectsByUser. Any exception from the remote
        ''' call surfaces here rather than in Begin.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetAllProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetAllProjectsByUser
            Return MyBase.Channel.EndGetAllProjectsByUser(result)
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync with the array packed by GetAllProjectsByUserAsync, where index 0
        ''' holds UserID. A value of another type in that slot would make CType throw
        ''' InvalidCastException.
        ''' </summary>
        Private Function OnBeginGetAllProjectsByUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UserID As String = CType(inValues(0),String)
            Return Me.BeginGetAllProjectsByUser(UserID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the single return value in a one-element array because InvokeAsync carries results
        ''' as Object() in InvokeAsyncCompletedEventArgs.Results. For example, a reply of two ids
        ''' becomes {String(1)}.
        ''' </summary>
        Private Function OnEndGetAllProjectsByUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String() = Me.EndGetAllProjectsByUser(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs on the context captured by InvokeAsync. GetAllProjectsByUserCompletedEvent is the
        ''' hidden backing field VB creates for the event, and testing it skips building args when
        ''' no handler is attached. An exception thrown in the End step is not rethrown here; it
        ''' reaches handlers through e.Error, while e.Cancelled and e.UserState are passed through
        ''' unchanged.
        ''' </summary>
        Private Sub OnGetAllProjectsByUserCompleted(ByVal state As Object)
            If (Not (Me.GetAllProjectsByUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetAllProjectsByUserCompleted(Me, New GetAllProjectsByUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as the user state, so handlers cannot tell overlapping calls apart
        ''' through e.UserState.
        ''' </summary>
        Public Overloads Sub GetAllProjectsByUserAsync(ByVal UserID As String)
            Me.GetAllProjectsByUserAsync(UserID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The three delegates are created on the first call and kept in fields, so later calls
        ''' reuse them instead of allocating new ones. Whatever is passed as userState comes back as
        ''' e.UserState in the Completed event, which lets a caller match replies to requests.
        ''' </summary>
        Public Overloads Sub GetAllProjectsByUserAsync(ByVal UserID As String, ByVal userState As Object)
            If (Me.onBeginGetAllProjectsByUserDelegate Is Nothing) Then
                Me.onBeginGetAllProjectsByUserDelegate = AddressOf Me.OnBeginGetAllProjectsByUser
            End If
            If (Me.onEndGetAllProjectsByUserDelegate Is Nothing) Then
                Me.onEndGetAllProjectsByUserDelegate = AddressOf Me.OnEndGetAllProjectsByUser
            End If
            If (Me.onGetAllProjectsByUserCompletedDelegate Is Nothing) Then
                Me.onGetAllProjectsByUserCompletedDelegate = AddressOf Me.OnGetAllProjectsByUserCompleted
            End If
            ' UserID goes into slot 0 of the input array, which is the slot
            ' OnBeginGetAllProjectsByUser reads.
            MyBase.InvokeAsync(Me.onBeginGetAllProjectsByUserDelegate, New Object() {UserID}, Me.onEndGetAllProjectsByUserDelegate, Me.onGetAllProjectsByUserCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same three-style pattern as GetAllProjectsByUser, with the same single UserID argument
        ''' and a String array reply. Exceptions in this blocking form reach the caller directly.
        ''' </summary>
        Public Function GetSharedProjectsByUser(ByVal UserID As String) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.GetSharedProjectsByUser
            Return MyBase.Channel.GetSharedProjectsByUser(UserID)
        End Function
        
        ''' <summary>
        ''' Begin half of the pair. The IAsyncResult it returns must be handed to
        ''' EndGetSharedProjectsByUser to collect the array.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginGetSharedProjectsByUser(ByVal UserID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetSharedProjectsByUser
            Return MyBase.Channel.BeginGetSharedProjectsByUser(UserID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndGetSharedProjectsByUser(ByVal result As System.IAsyncResult) As String() Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetSharedProjectsByUser
            Return MyBase.Channel.EndGetSharedProjectsByUser(result)
        End Function
        
        ''' <summary>
        ''' Reads UserID from slot 0, matching how GetSharedProjectsByUserAsync packs its arguments.
        ''' </summary>
        Private Function OnBeginGetSharedProjectsByUser(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UserID As String = CType(inValues(0),String)
            Return Me.BeginGetSharedProjectsByUser(UserID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the reply into a one-element array so it travels through InvokeAsync as the
        ''' Results array.
        ''' </summary>
        Private Function OnEndGetSharedProjectsByUser(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String() = Me.EndGetSharedProjectsByUser(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetSharedProjectsByUserCompleted only when a handler is attached. A failure in
        ''' the End step arrives in e.Error rather than as a thrown exception.
        ''' </summary>
        Private Sub OnGetSharedProjectsByUserCompleted(ByVal state As Object)
            If (Not (Me.GetSharedProjectsByUserCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetSharedProjectsByUserCompleted(Me, New GetSharedProjectsByUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload that sends no user state.
        ''' </summary>
        Public Overloads Sub GetSharedProjectsByUserAsync(ByVal UserID As String)
            Me.GetSharedProjectsByUserAsync(UserID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily caches the three helper delegates, then hands UserID and the caller's state to
        ''' InvokeAsync, which drives the Begin, End and Completed helpers in that order.
        ''' </summary>
        Public Overloads Sub GetSharedProjectsByUserAsync(ByVal UserID As String, ByVal userState As Object)
            If (Me.onBeginGetSharedProjectsByUserDelegate Is Nothing) Then
                Me.onBeginGetSharedProjectsByUserDelegate = AddressOf Me.OnBeginGetSharedProjectsByUser
            End If
            If (Me.onEndGetSharedProjectsByUserDelegate Is Nothing) Then
                Me.onEndGetSharedProjectsByUserDelegate = AddressOf Me.OnEndGetSharedProjectsByUser
            End If
            If (Me.onGetSharedProjectsByUserCompletedDelegate Is Nothing) Then
                Me.onGetSharedProjectsByUserCompletedDelegate = AddressOf Me.OnGetSharedProjectsByUserCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetSharedProjectsByUserDelegate, New Object() {UserID}, Me.onEndGetSharedProjectsByUserDelegate, Me.onGetSharedProjectsByUserCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards PID, LockedBy and DoLock unchanged and returns the service's Boolean reply as
        ''' is. It blocks until the reply arrives or an exception is thrown.
        ''' </summary>
        Public Function UpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateProjectLockedStatus
            Return MyBase.Channel.UpdateProjectLockedStatus(PID, LockedBy, DoLock)
        End Function
        
        ''' <summary>
        ''' Non-blocking start of the same operation. The arguments follow the same order as the
        ''' blocking form, followed by the callback and the state.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function BeginUpdateProjectLockedStatus(ByVal PID As String, ByVal LockedBy As String, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateProjectLockedStatus
            Return MyBase.Channel.BeginUpdateProjectLockedStatus(PID, LockedBy, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the Boolean reply for a call begun by BeginUpdateProjectLockedStatus, or
        ''' rethrows that call's failure.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function EndUpdateProjectLockedStatus(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateProjectLockedStatus
            Return MyBase.Channel.EndUpdateProjectLockedStatus(result)
        End Function
        
        ''' <summary>
        ''' Unpacks positionally, so the packing side must use the order PID, LockedBy, DoLock. For
        ''' example, {"42", "user1", True} yields PID "42", LockedBy "user1" and DoLock True. CType
        ''' unboxes the last slot, so a non-Boolean value there throws.
        ''' </summary>
        Private Function OnBeginUpdateProjectLockedStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As String = CType(inValues(0),String)
            Dim LockedBy As String = CType(inValues(1),String)
            Dim DoLock As Boolean = CType(inValues(2),Boolean)
            Return Me.BeginUpdateProjectLockedStatus(PID, LockedBy, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean into a one-element array for the InvokeAsync results. For example, a
        ''' reply of False becomes {False}.
        ''' </summary>
        Private Function OnEndUpdateProjectLockedStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateProjectLockedStatus(result)
            Return New Object() {retVal}
        End Function
        
    End Class
    
End Namespace
