' Wraps a remote manager service contract in a client proxy that offers each operation in three
' forms: a blocking call, a Begin/End pair, and an event-based Async call. The blocking and
' Begin/End members forward straight to the base class channel. The Async path hands the base
' InvokeAsync a packed argument array and three private callbacks. An OnBegin callback unpacks the
' array by position and calls Begin, an OnEnd callback calls End and boxes the return value into
' an array, and an OnCompleted callback turns the base completion args into a typed event. The
' callbacks are cached in per-operation delegate fields the first time an Async overload runs, and
' the pack order in each Async method must match the unpack order in its OnBegin.
Option Strict Off
Option Explicit On

Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        ''' <summary>
        ''' Begin half of UpdateCampusLock; the attribute keeps it out of the default IntelliSense
        ''' list. The returned IAsyncResult must later go to EndUpdateCampusLock to get the Boolean,
        ''' and callback and asyncState reach the channel unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginUpdateCampusLock
            Return MyBase.Channel.BeginUpdateCampusLock(UID, PID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Finishes a call started by BeginUpdateCampusLock; a fault or communication error from
        ''' the service is thrown here, not from Begin.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateCampusLock(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndUpdateCampusLock
            Return MyBase.Channel.EndUpdateCampusLock(result)
        End Function
        
        ''' <summary>
        ''' Begin callback for the event-based path. InvokeAsync passes back the array built in
        ''' UpdateCampusLockAsync, so index 0 is UID, 1 is PID and 2 is DoLock. For example,
        ''' UpdateCampusLockAsync(7, 3, True) builds {7, 3, True}, and this calls
        ''' BeginUpdateCampusLock(7, 3, True, callback, asyncState).
        ''' </summary>
        Private Function OnBeginUpdateCampusLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            ' UID and PID are both Integer, so swapping slots 0 and 1 here or in the packing
            ' method would compile and run but send the IDs in the wrong roles.
            Dim PID As Integer = CType(inValues(1),Integer)
            ' CType from Object follows VB conversion rules, so a misplaced Integer in this slot
            ' would be read as a Boolean, with 3 becoming True, rather than raising an error.
            Dim DoLock As Boolean = CType(inValues(2),Boolean)
            Return Me.BeginUpdateCampusLock(UID, PID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End callback: the base expects results as an Object array, so the single Boolean is
        ''' boxed into a one-element array that later arrives as e.Results.
        ''' </summary>
        Private Function OnEndUpdateCampusLock(ByVal result As System.IAsyncResult) As Object()
            ' If the service faulted, EndUpdateCampusLock throws here, and the base InvokeAsync
            ' reports the exception as e.Error in the completion args instead of letting it
            ' escape.
            Dim retVal As Boolean = Me.EndUpdateCampusLock(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Completion callback run by the base class after the call finishes. The state is the
        ''' InvokeAsyncCompletedEventArgs that InvokeAsync builds, because this delegate is only
        ''' handed to InvokeAsync.
        ''' </summary>
        Private Sub OnUpdateCampusLockCompleted(ByVal state As Object)
            ' Testing the event's backing field skips building event args when nothing is
            ' subscribed; with no handler attached, the result is simply dropped.
            If (Not (Me.UpdateCampusLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                ' Passes results, error, cancel flag and the caller's userState on to the typed
                ' event args, so a handler gets back exactly the userState given to
                ' UpdateCampusLockAsync.
                RaiseEvent UpdateCampusLockCompleted(Me, New UpdateCampusLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Short overload: it sends Nothing as userState, so handlers of overlapping calls cannot
        ''' tell them apart by state.
        ''' </summary>
        Public Overloads Sub UpdateCampusLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean)
            Me.UpdateCampusLockAsync(UID, PID, DoLock, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Event-based entry that returns at once, with the outcome arriving through
        ''' UpdateCampusLockCompleted. The three delegates are created on first use and kept in
        ''' fields, so later calls on this client reuse the same delegate objects.
        ''' </summary>
        Public Overloads Sub UpdateCampusLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateCampusLockDelegate Is Nothing) Then
                Me.onBeginUpdateCampusLockDelegate = AddressOf Me.OnBeginUpdateCampusLock
            End If
            If (Me.onEndUpdateCampusLockDelegate Is Nothing) Then
                Me.onEndUpdateCampusLockDelegate = AddressOf Me.OnEndUpdateCampusLock
            End If
            If (Me.onUpdateCampusLockCompletedDelegate Is Nothing) Then
                Me.onUpdateCampusLockCompletedDelegate = AddressOf Me.OnUpdateCampusLockCompleted
            End If
            ' The order {UID, PID, DoLock} is the contract with OnBeginUpdateCampusLock, and
            ' userState travels with the call until it returns in the event args.
            MyBase.InvokeAsync(Me.onBeginUpdateCampusLockDelegate, New Object() {UID, PID, DoLock}, Me.onEndUpdateCampusLockDelegate, Me.onUpdateCampusLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking query that waits on the caller's thread until the service replies; failures are
        ''' thrown from here.
        ''' </summary>
        Public Function GetCampusLockStatus(ByVal PID As Integer) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetCampusLockStatus
            Return MyBase.Channel.GetCampusLockStatus(PID)
        End Function
        
        ''' <summary>
        ''' Begin half of GetCampusLockStatus; the LockStatus result is only available from
        ''' EndGetCampusLockStatus.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetCampusLockStatus(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetCampusLockStatus
            Return MyBase.Channel.BeginGetCampusLockStatus(PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the LockStatus for the call identified by result, or throws if that call failed.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetCampusLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetCampusLockStatus
            Return MyBase.Channel.EndGetCampusLockStatus(result)
        End Function
        
        ''' <summary>
        ''' Single-argument case: GetCampusLockStatusAsync packs {PID}, so only index 0 is read.
        ''' GetCampusLockStatusAsync(12) therefore leads to BeginGetCampusLockStatus(12, callback,
        ''' asyncState).
        ''' </summary>
        Private Function OnBeginGetCampusLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Return Me.BeginGetCampusLockStatus(PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the LockStatus in a one-element array; the typed completed args for this operation
        ''' are built from that array, so its length and position must stay in step with them.
        ''' </summary>
        Private Function OnEndGetCampusLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.LockStatus = Me.EndGetCampusLockStatus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetCampusLockStatusCompleted only when a handler is attached, converting the base
        ''' args into the operation's typed args.
        ''' </summary>
        Private Sub OnGetCampusLockStatusCompleted(ByVal state As Object)
            If (Not (Me.GetCampusLockStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetCampusLockStatusCompleted(Me, New GetCampusLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState to the two-argument overload.
        ''' </summary>
        Public Overloads Sub GetCampusLockStatusAsync(ByVal PID As Integer)
            Me.GetCampusLockStatusAsync(PID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Caches this operation's three delegates in their own fields, separate from every other
        ''' operation's, and then starts the call through InvokeAsync.
        ''' </summary>
        Public Overloads Sub GetCampusLockStatusAsync(ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginGetCampusLockStatusDelegate Is Nothing) Then
                Me.onBeginGetCampusLockStatusDelegate = AddressOf Me.OnBeginGetCampusLockStatus
            End If
            If (Me.onEndGetCampusLockStatusDelegate Is Nothing) Then
                Me.onEndGetCampusLockStatusDelegate = AddressOf Me.OnEndGetCampusLockStatus
            End If
            If (Me.onGetCampusLockStatusCompletedDelegate Is Nothing) Then
                Me.onGetCampusLockStatusCompletedDelegate = AddressOf Me.OnGetCampusLockStatusCompleted
            End If
            ' The one-element array {PID} is all OnBeginGetCampusLockStatus expects to find.
            MyBase.InvokeAsync(Me.onBeginGetCampusLockStatusDelegate, New Object() {PID}, Me.onEndGetCampusLockStatusDelegate, Me.onGetCampusLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking query taking PID and BuildingID in that order. Both are Integer, so swapping
        ''' them at a call site compiles but asks about a different building.
        ''' </summary>
        Public Function GetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetBuildingLockStatus
            Return MyBase.Channel.GetBuildingLockStatus(PID, BuildingID)
        End Function
        
        ''' <summary>
        ''' Begin half of GetBuildingLockStatus; the pair must be completed with
        ''' EndGetBuildingLockStatus on the returned IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetBuildingLockStatus
            Return MyBase.Channel.BeginGetBuildingLockStatus(PID, BuildingID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetBuildingLockStatus
            Return MyBase.Channel.EndGetBuildingLockStatus(result)
        End Function
        
        ''' <summary>
        ''' Reads PID from index 0 and BuildingID from index 1, matching the {PID, BuildingID} array
        ''' from GetBuildingLockStatusAsync. For example, GetBuildingLockStatusAsync(5, 40) calls
        ''' BeginGetBuildingLockStatus(5, 40, callback, asyncState).
        ''' </summary>
        Private Function OnBeginGetBuildingLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim BuildingID As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetBuildingLockStatus(PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' A fault thrown by EndGetBuildingLockStatus leaves this array unbuilt, and the base
        ''' reports the exception as e.Error instead.
        ''' </summary>
        Private Function OnEndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.LockStatus = Me.EndGetBuildingLockStatus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Completion for the building query; the cast relies on state coming from the base
        ''' InvokeAsync.
        ''' </summary>
        Private Sub OnGetBuildingLockStatusCompleted(ByVal state As Object)
            If (Not (Me.GetBuildingLockStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetBuildingLockStatusCompleted(Me, New GetBuildingLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub GetBuildingLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer)
            Me.GetBuildingLockStatusAsync(PID, BuildingID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Creates the building-query delegates once per client instance, then hands InvokeAsync
        ''' the packed arguments.
        ''' </summary>
        Public Overloads Sub GetBuildingLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal userState As Object)
            If (Me.onBeginGetBuildingLockStatusDelegate Is Nothing) Then
                Me.onBeginGetBuildingLockStatusDelegate = AddressOf Me.OnBeginGetBuildingLockStatus
            End If
            If (Me.onEndGetBuildingLockStatusDelegate Is Nothing) Then
                Me.onEndGetBuildingLockStatusDelegate = AddressOf Me.OnEndGetBuildingLockStatus
            End If
            If (Me.onGetBuildingLockStatusCompletedDelegate Is Nothing) Then
                Me.onGetBuildingLockStatusCompletedDelegate = AddressOf Me.OnGetBuildingLockStatusCompleted
            End If
            ' The pack order here must match the reads in OnBeginGetBuildingLockStatus.
            MyBase.InvokeAsync(Me.onBeginGetBuildingLockStatusDelegate, New Object() {PID, BuildingID}, Me.onEndGetBuildingLockStatusDelegate, Me.onGetBuildingLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking floor query; MapID is the third Integer argument, after PID and BuildingID.
        ''' </summary>
        Public Function GetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.GetFloorLockStatus
            Return MyBase.Channel.GetFloorLockStatus(PID, BuildingID, MapID)
        End Function
        
        ''' <summary>
        ''' Begin half of GetFloorLockStatus, passing all three IDs and the callback state straight
        ''' to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginGetFloorLockStatus
            Return MyBase.Channel.BeginGetFloorLockStatus(PID, BuildingID, MapID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetFloorLockStatus(ByVal result As System.IAsyncResult) As SynoRia.RENTETORWebService.LockStatus Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndGetFloorLockStatus
            Return MyBase.Channel.EndGetFloorLockStatus(result)
        End Function
        
        ''' <summary>
        ''' Three positional reads. GetFloorLockStatusAsync(5, 40, 2) packs {5, 40, 2}, which
        ''' becomes BeginGetFloorLockStatus(5, 40, 2, callback, asyncState). Adding a parameter
        ''' means changing this method, the array in GetFloorLockStatusAsync and the Begin call
        ''' together.
        ''' </summary>
        Private Function OnBeginGetFloorLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim BuildingID As Integer = CType(inValues(1),Integer)
            Dim MapID As Integer = CType(inValues(2),Integer)
            Return Me.BeginGetFloorLockStatus(PID, BuildingID, MapID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the floor LockStatus into the one-element results array.
        ''' </summary>
        Private Function OnEndGetFloorLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As SynoRia.RENTETORWebService.LockStatus = Me.EndGetFloorLockStatus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetFloorLockStatusCompleted only when subscribed, carrying error, cancel flag and
        ''' userState across unchanged.
        ''' </summary>
        Private Sub OnGetFloorLockStatusCompleted(ByVal state As Object)
            If (Not (Me.GetFloorLockStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFloorLockStatusCompleted(Me, New GetFloorLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub GetFloorLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer)
            Me.GetFloorLockStatusAsync(PID, BuildingID, MapID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Lazily sets up the floor-query delegates and starts the call; the method returns before
        ''' the service answers.
        ''' </summary>
        Public Overloads Sub GetFloorLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal userState As Object)
            If (Me.onBeginGetFloorLockStatusDelegate Is Nothing) Then
                Me.onBeginGetFloorLockStatusDelegate = AddressOf Me.OnBeginGetFloorLockStatus
            End If
            If (Me.onEndGetFloorLockStatusDelegate Is Nothing) Then
                Me.onEndGetFloorLockStatusDelegate = AddressOf Me.OnEndGetFloorLockStatus
            End If
            If (Me.onGetFloorLockStatusCompletedDelegate Is Nothing) Then
                Me.onGetFloorLockStatusCompletedDelegate = AddressOf Me.OnGetFloorLockStatusCompleted
            End If
            ' The order {PID, BuildingID, MapID} must match OnBeginGetFloorLockStatus.
            MyBase.InvokeAsync(Me.onBeginGetFloorLockStatusDelegate, New Object() {PID, BuildingID, MapID}, Me.onEndGetFloorLockStatusDelegate, Me.onGetFloorLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking delete that returns the service's Boolean answer. A fault is thrown rather than
        ''' turned into False, so callers need to handle both outcomes.
        ''' </summary>
        Public Function DeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.DeleteBuilding
            Return MyBase.Channel.DeleteBuilding(UID, PID, BuildingID)
        End Function
        
        ''' <summary>
        ''' Begin half of DeleteBuilding; the Boolean answer comes only from EndDeleteBuilding.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginDeleteBuilding
            Return MyBase.Channel.BeginDeleteBuilding(UID, PID, BuildingID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteBuilding(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndDeleteBuilding
            Return MyBase.Channel.EndDeleteBuilding(result)
        End Function
        
        ''' <summary>
        ''' Unpacks {UID, PID, BuildingID}; all three are Integer, so only the order tells them
        ''' apart. DeleteBuildingAsync(1, 5, 40) becomes BeginDeleteBuilding(1, 5, 40, callback,
        ''' asyncState).
        ''' </summary>
        Private Function OnBeginDeleteBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim BuildingID As Integer = CType(inValues(2),Integer)
            Return Me.BeginDeleteBuilding(UID, PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean delete result for the base class to place in e.Results.
        ''' </summary>
        Private Function OnEndDeleteBuilding(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteBuilding(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeleteBuildingCompleted if anyone listens; otherwise the outcome, including any
        ''' error, goes unobserved.
        ''' </summary>
        Private Sub OnDeleteBuildingCompleted(ByVal state As Object)
            If (Not (Me.DeleteBuildingCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteBuildingCompleted(Me, New DeleteBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub DeleteBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer)
            Me.DeleteBuildingAsync(UID, PID, BuildingID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Creates the delete-building delegates on first use and starts the call without blocking.
        ''' </summary>
        Public Overloads Sub DeleteBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal userState As Object)
            If (Me.onBeginDeleteBuildingDelegate Is Nothing) Then
                Me.onBeginDeleteBuildingDelegate = AddressOf Me.OnBeginDeleteBuilding
            End If
            If (Me.onEndDeleteBuildingDelegate Is Nothing) Then
                Me.onEndDeleteBuildingDelegate = AddressOf Me.OnEndDeleteBuilding
            End If
            If (Me.onDeleteBuildingCompletedDelegate Is Nothing) Then
                Me.onDeleteBuildingCompletedDelegate = AddressOf Me.OnDeleteBuildingCompleted
            End If
            ' The argument order here is the contract with OnBeginDeleteBuilding.
            MyBase.InvokeAsync(Me.onBeginDeleteBuildingDelegate, New Object() {UID, PID, BuildingID}, Me.onEndDeleteBuildingDelegate, Me.onDeleteBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking delete with four Integer IDs in the order UID, PID, BuildingID, FloorID.
        ''' </summary>
        Public Function DeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.DeleteFloor
            Return MyBase.Channel.DeleteFloor(UID, PID, BuildingID, FloorID)
        End Function
        
        ''' <summary>
        ''' Begin half of DeleteFloor; callback and asyncState follow the four IDs.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginDeleteFloor
            Return MyBase.Channel.BeginDeleteFloor(UID, PID, BuildingID, FloorID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteFloor(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndDeleteFloor
            Return MyBase.Channel.EndDeleteFloor(result)
        End Function
        
        ''' <summary>
        ''' Four-slot unpack. DeleteFloorAsync(1, 5, 40, 2) packs {1, 5, 40, 2}, so this reads UID
        ''' 1, PID 5, BuildingID 40 and FloorID 2 before calling BeginDeleteFloor.
        ''' </summary>
        Private Function OnBeginDeleteFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim BuildingID As Integer = CType(inValues(2),Integer)
            Dim FloorID As Integer = CType(inValues(3),Integer)
            Return Me.BeginDeleteFloor(UID, PID, BuildingID, FloorID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the Boolean from EndDeleteFloor in a one-element array.
        ''' </summary>
        Private Function OnEndDeleteFloor(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteFloor(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeleteFloorCompleted when subscribed, using the base args passed in as state.
        ''' </summary>
        Private Sub OnDeleteFloorCompleted(ByVal state As Object)
            If (Not (Me.DeleteFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteFloorCompleted(Me, New DeleteFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub DeleteFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer)
            Me.DeleteFloorAsync(UID, PID, BuildingID, FloorID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Sets up the delete-floor delegates once and hands InvokeAsync the four IDs in the order
        ''' OnBeginDeleteFloor reads them.
        ''' </summary>
        Public Overloads Sub DeleteFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer, ByVal userState As Object)
            If (Me.onBeginDeleteFloorDelegate Is Nothing) Then
                Me.onBeginDeleteFloorDelegate = AddressOf Me.OnBeginDeleteFloor
            End If
            If (Me.onEndDeleteFloorDelegate Is Nothing) Then
                Me.onEndDeleteFloorDelegate = AddressOf Me.OnEndDeleteFloor
            End If
            If (Me.onDeleteFloorCompletedDelegate Is Nothing) Then
                Me.onDeleteFloorCompletedDelegate = AddressOf Me.OnDeleteFloorCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginDeleteFloorDelegate, New Object() {UID, PID, BuildingID, FloorID}, Me.onEndDeleteFloorDelegate, Me.onDeleteFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking delete taking UID and PID and returning the service's Boolean answer.
        ''' </summary>
        Public Function DeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.DeleteCampusMap
            Return MyBase.Channel.DeleteCampusMap(UID, PID)
        End Function
        
        ''' <summary>
        ''' Begin half of DeleteCampusMap.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginDeleteCampusMap
            Return MyBase.Channel.BeginDeleteCampusMap(UID, PID, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteCampusMap(ByVal result As System.IAsyncResult) As Boolean Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndDeleteCampusMap
            Return MyBase.Channel.EndDeleteCampusMap(result)
        End Function
        
        ''' <summary>
        ''' Reads UID from index 0 and PID from index 1. DeleteCampusMapAsync(1, 5) leads to
        ''' BeginDeleteCampusMap(1, 5, callback, asyncState).
        ''' </summary>
        Private Function OnBeginDeleteCampusMap(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Return Me.BeginDeleteCampusMap(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean result for e.Results.
        ''' </summary>
        Private Function OnEndDeleteCampusMap(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteCampusMap(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeleteCampusMapCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnDeleteCampusMapCompleted(ByVal state As Object)
            If (Not (Me.DeleteCampusMapCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteCampusMapCompleted(Me, New DeleteCampusMapCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub DeleteCampusMapAsync(ByVal UID As Integer, ByVal PID As Integer)
            Me.DeleteCampusMapAsync(UID, PID, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Creates the delete-map delegates on first use, then starts the call with {UID, PID}.
        ''' </summary>
        Public Overloads Sub DeleteCampusMapAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal userState As Object)
            If (Me.onBeginDeleteCampusMapDelegate Is Nothing) Then
                Me.onBeginDeleteCampusMapDelegate = AddressOf Me.OnBeginDeleteCampusMap
            End If
            If (Me.onEndDeleteCampusMapDelegate Is Nothing) Then
                Me.onEndDeleteCampusMapDelegate = AddressOf Me.OnEndDeleteCampusMap
            End If
            If (Me.onDeleteCampusMapCompletedDelegate Is Nothing) Then
                Me.onDeleteCampusMapCompletedDelegate = AddressOf Me.OnDeleteCampusMapCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginDeleteCampusMapDelegate, New Object() {UID, PID}, Me.onEndDeleteCampusMapDelegate, Me.onDeleteCampusMapCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns nothing, so a failure is signalled only by an exception thrown from the channel.
        ''' </summary>
        Public Sub PushItemIdUsed(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean) Implements SynoRia.RENTETORWebService.ManagerApiSoap.PushItemIdUsed
            MyBase.Channel.PushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen)
        End Sub
        
        ''' <summary>
        ''' Begin half of PushItemIdUsed; the argument order is PID, ItemType, ParentID, ItemID,
        ''' IsFrozen, followed by callback and state.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushItemIdUsed(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginPushItemIdUsed
            Return MyBase.Channel.BeginPushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End must still be called even though there is no return value, because that is where a
        ''' fault from the service appears.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushItemIdUsed(ByVal result As System.IAsyncResult) Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndPushItemIdUsed
            MyBase.Channel.EndPushItemIdUsed(result)
        End Sub
        
        ''' <summary>
        ''' Five slots of mixed types, with index 1 a LockedItemType and index 4 a Boolean.
        ''' PushItemIdUsedAsync(5, t, 40, 9, False) packs {5, t, 40, 9, False}, and this unpacks it
        ''' in the same order.
        ''' </summary>
        Private Function OnBeginPushItemIdUsed(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            ' The enum value was boxed when the array was built, so it is cast back to
            ' LockedItemType here.
            Dim ItemType As SynoRia.RENTETORWebService.LockedItemType = CType(inValues(1),SynoRia.RENTETORWebService.LockedItemType)
            Dim ParentID As Integer = CType(inValues(2),Integer)
            Dim ItemID As Integer = CType(inValues(3),Integer)
            Dim IsFrozen As Boolean = CType(inValues(4),Boolean)
            Return Me.BeginPushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' With no return value, this returns Nothing instead of an array. Nothing reads results
        ''' for this operation because its completed event uses plain AsyncCompletedEventArgs.
        ''' </summary>
        Private Function OnEndPushItemIdUsed(ByVal result As System.IAsyncResult) As Object()
            ' The End call is kept so that a service fault is raised here and reported by the base
            ' class as e.Error.
            Me.EndPushItemIdUsed(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Uses the framework AsyncCompletedEventArgs, which carries only error, cancel flag and
        ''' userState, because there is no result to pass on.
        ''' </summary>
        Private Sub OnPushItemIdUsedCompleted(ByVal state As Object)
            If (Not (Me.PushItemIdUsedCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent PushItemIdUsedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub PushItemIdUsedAsync(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
            Me.PushItemIdUsedAsync(PID, ItemType, ParentID, ItemID, IsFrozen, CType(Nothing,Object))
        End Sub
        
        ''' <summary>
        ''' Caches the push delegates on first use, then starts the call with the five values in the
        ''' order OnBeginPushItemIdUsed expects.
        ''' </summary>
        Public Overloads Sub PushItemIdUsedAsync(ByVal PID As Integer, ByVal ItemType As SynoRia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal userState As Object)
            If (Me.onBeginPushItemIdUsedDelegate Is Nothing) Then
                Me.onBeginPushItemIdUsedDelegate = AddressOf Me.OnBeginPushItemIdUsed
            End If
            If (Me.onEndPushItemIdUsedDelegate Is Nothing) Then
                Me.onEndPushItemIdUsedDelegate = AddressOf Me.OnEndPushItemIdUsed
            End If
            If (Me.onPushItemIdUsedCompletedDelegate Is Nothing) Then
                Me.onPushItemIdUsedCompletedDelegate = AddressOf Me.OnPushItemIdUsedCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginPushItemIdUsedDelegate, New Object() {PID, ItemType, ParentID, ItemID, IsFrozen}, Me.onEndPushItemIdUsedDelegate, Me.onPushItemIdUsedCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns nothing; the arguments are PID, ParentID, FloorNumber and IsFrozen, in that
        ''' order.
        ''' </summary>
        Public Sub PushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean) Implements SynoRia.RENTETORWebService.ManagerApiSoap.PushFloorNumberUsed
            MyBase.Channel.PushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen)
        End Sub
        
        ''' <summary>
        ''' Begin half of PushFloorNumberUsed, forwarding all four values and the callback state to
        ''' the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements SynoRia.RENTETORWebService.ManagerApiSoap.BeginPushFloorNumberUsed
            Return MyBase.Channel.BeginPushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the push; calling it is the only way to see whether the service reported a
        ''' fault.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushFloorNumberUsed(ByVal result As System.IAsyncResult) Implements SynoRia.RENTETORWebService.ManagerApiSoap.EndPushFloorNumberUsed
            MyBase.Channel.EndPushFloorNumberUsed(result)
        End Sub
        
        ''' <summary>
        ''' Unpacks {PID, ParentID, FloorNumber, IsFrozen}. For example, (5, 40, 3, True) leads to
        ''' BeginPushFloorNumberUsed(5, 40, 3, True, callback, asyncState).
        ''' </summary>
        Private Function OnBeginPushFloorNumberUsed(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim ParentID As Integer = CType(inValues(1),Integer)
            Dim FloorNumber As Integer = CType(inValues(2),Integer)
            Dim IsFrozen As Boolean = CType(inValues(3),Boolean)
            Return Me.BeginPushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing after End, because the completed event for this operation carries no
        ''' results.
        ''' </summary>
        Private Function OnEndPushFloorNumberUsed(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushFloorNumberUsed(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Raises PushFloorNumberUsedCompleted with the framework args, passing on only error,
        ''' cancel flag and userState.
        ''' </summary>
        Private Sub OnPushFloorNumberUsedCompleted(ByVal state As Object)
            If (Not (Me.PushFloorNumberUsedCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent PushFloorNumberUsedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Short overload that forwards the four values with a Nothing userState to the overload
        ''' taking a userState.
        ''' </summary>
        Public Overloads Sub PushFloorNumberUsedAsync(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
            Me.PushFloorNumberUsedAsync(PID, ParentID, FloorNumber, IsFrozen, CType(Nothing,Object))
        End Sub
        
    End Class
    
End Namespace
