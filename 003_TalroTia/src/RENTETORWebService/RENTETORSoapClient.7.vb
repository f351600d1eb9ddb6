' Wraps a SOAP contract that reads campus, building and floor lock status, deletes buildings,
' floors and campus maps, reports used item IDs and floor numbers, and requests frozen ID lists.
' Every operation here is forwarded to the WCF channel that ClientBase owns. Most operations come
' in three forms: a blocking call, a Begin/End pair that goes straight to the channel, and an
' event-based Async form. The Async form packs its arguments into an Object array and hands it to
' ClientBase.InvokeAsync along with three cached delegates. The OnBegin helper unpacks that array
' by position and calls Begin, OnEnd calls End and wraps any result, and OnCompleted raises the
' Completed event, so argument order in the array and in OnBegin must stay in step.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' ClientBase calls this with the InvokeAsyncCompletedEventArgs it builds after the end
        ''' delegate finishes. Its Results hold the array that the end delegate returned, and its
        ''' Error holds any exception that End threw.
        ''' </summary>
        Private Sub OnGetCampusLockStatusCompleted(ByVal state As Object)
            ' GetCampusLockStatusCompletedEvent is the backing field VB creates for the event.
            ' Testing it for Nothing skips the cast and the allocation of new event args when
            ' nobody has subscribed.
            If (Not (Me.GetCampusLockStatusCompletedEvent) Is Nothing) Then
                ' The cast holds because InvokeAsync always passes an
                ' InvokeAsyncCompletedEventArgs as the state of its completion callback.
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied over as they are. A failed
                ' call therefore still raises the event, with Error set instead of an exception
                ' being thrown here.
                RaiseEvent GetCampusLockStatusCompleted(Me, New TalroTia.RENTETORWebService.GetCampusLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as userState. Callers that start several lock-status requests at once
        ''' then cannot tell the completions apart by UserState.
        ''' </summary>
        Public Overloads Sub GetCampusLockStatusAsync(ByVal PID As Integer)
            Me.GetCampusLockStatusAsync(PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The three delegates are built once per client instance and kept in fields. Later Async
        ''' calls reuse them instead of creating new delegate objects.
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
            ' The one-element array {PID} is what the begin delegate receives as inValues.
            ' userState travels through to the completion event's UserState.
            MyBase.InvokeAsync(Me.onBeginGetCampusLockStatusDelegate, New Object() {PID}, Me.onEndGetCampusLockStatusDelegate, Me.onGetCampusLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocks until the service replies. Any exception raised by the channel, such as a fault
        ''' or communication failure, reaches the caller unchanged.
        ''' </summary>
        Public Function GetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer) As TalroTia.RENTETORWebService.LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.GetBuildingLockStatus
            Return MyBase.Channel.GetBuildingLockStatus(PID, BuildingID)
        End Function
        
        ''' <summary>
        ''' Hidden from the default IntelliSense list by EditorBrowsable Advanced. It returns at
        ''' once, and the caller must pass the returned IAsyncResult to EndGetBuildingLockStatus to
        ''' obtain the LockStatus.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetBuildingLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetBuildingLockStatus
            Return MyBase.Channel.BeginGetBuildingLockStatus(PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Under the usual APM pattern, this waits if the operation is still running and rethrows
        ''' any error from the call. It accepts only an IAsyncResult that came from the matching
        ''' Begin.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetBuildingLockStatus
            Return MyBase.Channel.EndGetBuildingLockStatus(result)
        End Function
        
        ''' <summary>
        ''' inValues must follow the order built in GetBuildingLockStatusAsync. For example,
        ''' GetBuildingLockStatusAsync(7, 42) packs {7, 42}, which gives PID = 7 and BuildingID = 42
        ''' here. CType unboxes each Object back to Integer.
        ''' </summary>
        Private Function OnBeginGetBuildingLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim BuildingID As Integer = CType(inValues(1),Integer)
            Return Me.BeginGetBuildingLockStatus(PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the single LockStatus in a one-element array. That array surfaces as e.Results in
        ''' OnGetBuildingLockStatusCompleted.
        ''' </summary>
        Private Function OnEndGetBuildingLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.LockStatus = Me.EndGetBuildingLockStatus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Runs after OnEndGetBuildingLockStatus, or after it threw. It turns the generic
        ''' completion args into the operation-specific GetBuildingLockStatusCompletedEventArgs.
        ''' </summary>
        Private Sub OnGetBuildingLockStatusCompleted(ByVal state As Object)
            ' No handlers attached means no work is done and the result is silently dropped.
            If (Not (Me.GetBuildingLockStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetBuildingLockStatusCompleted(Me, New TalroTia.RENTETORWebService.GetBuildingLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload that leaves userState as Nothing.
        ''' </summary>
        Public Overloads Sub GetBuildingLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer)
            Me.GetBuildingLockStatusAsync(PID, BuildingID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The lazy checks mean the first call on an instance fills the three delegate fields, and
        ''' every later call just reads them.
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
            ' The element order PID then BuildingID must match the indexes read in
            ' OnBeginGetBuildingLockStatus. Because both are Integer, a swap would compile and
            ' silently query the wrong IDs.
            MyBase.InvokeAsync(Me.onBeginGetBuildingLockStatusDelegate, New Object() {PID, BuildingID}, Me.onEndGetBuildingLockStatusDelegate, Me.onGetBuildingLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking form that identifies a floor by PID, BuildingID and MapID and returns the
        ''' service's LockStatus for it.
        ''' </summary>
        Public Function GetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer) As TalroTia.RENTETORWebService.LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.GetFloorLockStatus
            Return MyBase.Channel.GetFloorLockStatus(PID, BuildingID, MapID)
        End Function
        
        ''' <summary>
        ''' Starts the floor-status request without blocking. EndGetFloorLockStatus must later be
        ''' called with the returned IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetFloorLockStatus(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetFloorLockStatus
            Return MyBase.Channel.BeginGetFloorLockStatus(PID, BuildingID, MapID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a BeginGetFloorLockStatus call and returns its LockStatus, or rethrows the
        ''' error that ended it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetFloorLockStatus(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetFloorLockStatus
            Return MyBase.Channel.EndGetFloorLockStatus(result)
        End Function
        
        ''' <summary>
        ''' Reads three positional values. GetFloorLockStatusAsync(7, 42, 3) packs {7, 42, 3},
        ''' giving PID = 7, BuildingID = 42 and MapID = 3. A shorter array would raise
        ''' IndexOutOfRangeException here.
        ''' </summary>
        Private Function OnBeginGetFloorLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim BuildingID As Integer = CType(inValues(1),Integer)
            Dim MapID As Integer = CType(inValues(2),Integer)
            Return Me.BeginGetFloorLockStatus(PID, BuildingID, MapID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The one-element result array becomes e.Results for the floor completion event.
        ''' </summary>
        Private Function OnEndGetFloorLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.LockStatus = Me.EndGetFloorLockStatus(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises GetFloorLockStatusCompleted only when a handler is attached, carrying the result
        ''' array, error, cancel flag and user state.
        ''' </summary>
        Private Sub OnGetFloorLockStatusCompleted(ByVal state As Object)
            If (Not (Me.GetFloorLockStatusCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFloorLockStatusCompleted(Me, New TalroTia.RENTETORWebService.GetFloorLockStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with userState = Nothing.
        ''' </summary>
        Public Overloads Sub GetFloorLockStatusAsync(ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer)
            Me.GetFloorLockStatusAsync(PID, BuildingID, MapID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy delegate caching as the other Async methods, kept in fields specific to this
        ''' operation.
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
            ' The array order PID, BuildingID, MapID is the contract with
            ' OnBeginGetFloorLockStatus.
            MyBase.InvokeAsync(Me.onBeginGetFloorLockStatusDelegate, New Object() {PID, BuildingID, MapID}, Me.onEndGetFloorLockStatusDelegate, Me.onGetFloorLockStatusCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' UID comes first and PID second here, unlike the lock-status calls, which start with PID.
        ''' The Boolean comes from the service reply.
        ''' </summary>
        Public Function DeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.DeleteBuilding
            Return MyBase.Channel.DeleteBuilding(UID, PID, BuildingID)
        End Function
        
        ''' <summary>
        ''' Begins the building deletion, and EndDeleteBuilding retrieves its Boolean outcome.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginDeleteBuilding
            Return MyBase.Channel.BeginDeleteBuilding(UID, PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the Boolean the service sent back, or rethrows the error that ended the call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteBuilding(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndDeleteBuilding
            Return MyBase.Channel.EndDeleteBuilding(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is UID, 1 is PID and 2 is BuildingID. For example, DeleteBuildingAsync(5, 7, 42)
        ''' yields UID = 5, PID = 7 and BuildingID = 42.
        ''' </summary>
        Private Function OnBeginDeleteBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim BuildingID As Integer = CType(inValues(2),Integer)
            Return Me.BeginDeleteBuilding(UID, PID, BuildingID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The Boolean is boxed into a one-element array so it can travel through InvokeAsync's
        ''' Object() result.
        ''' </summary>
        Private Function OnEndDeleteBuilding(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteBuilding(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Passes the boxed Boolean array on as e.Results in DeleteBuildingCompletedEventArgs.
        ''' </summary>
        Private Sub OnDeleteBuildingCompleted(ByVal state As Object)
            If (Not (Me.DeleteBuildingCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteBuildingCompleted(Me, New TalroTia.RENTETORWebService.DeleteBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without userState, which delegates with Nothing.
        ''' </summary>
        Public Overloads Sub DeleteBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer)
            Me.DeleteBuildingAsync(UID, PID, BuildingID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegates are created on first use and reused for every later deletion on this
        ''' client.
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
            ' Array order UID, PID, BuildingID must stay aligned with OnBeginDeleteBuilding. All
            ' three are Integer, so a mismatch would not be caught at compile time.
            MyBase.InvokeAsync(Me.onBeginDeleteBuildingDelegate, New Object() {UID, PID, BuildingID}, Me.onEndDeleteBuildingDelegate, Me.onDeleteBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Deletes a floor named by four Integer keys and returns the service's Boolean.
        ''' </summary>
        Public Function DeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.DeleteFloor
            Return MyBase.Channel.DeleteFloor(UID, PID, BuildingID, FloorID)
        End Function
        
        ''' <summary>
        ''' Asynchronous start of the floor deletion, to be paired with EndDeleteFloor.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginDeleteFloor
            Return MyBase.Channel.BeginDeleteFloor(UID, PID, BuildingID, FloorID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Yields the Boolean result of a BeginDeleteFloor call, or rethrows its error.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteFloor(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndDeleteFloor
            Return MyBase.Channel.EndDeleteFloor(result)
        End Function
        
        ''' <summary>
        ''' Four positional values are read. DeleteFloorAsync(5, 7, 42, 3) gives UID = 5, PID = 7,
        ''' BuildingID = 42 and FloorID = 3.
        ''' </summary>
        Private Function OnBeginDeleteFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim BuildingID As Integer = CType(inValues(2),Integer)
            Dim FloorID As Integer = CType(inValues(3),Integer)
            Return Me.BeginDeleteFloor(UID, PID, BuildingID, FloorID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Boxes the Boolean into the single-element Results array.
        ''' </summary>
        Private Function OnEndDeleteFloor(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteFloor(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises DeleteFloorCompleted with the typed args when handlers exist, and does nothing
        ''' otherwise.
        ''' </summary>
        Private Sub OnDeleteFloorCompleted(ByVal state As Object)
            If (Not (Me.DeleteFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteFloorCompleted(Me, New TalroTia.RENTETORWebService.DeleteFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub DeleteFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal FloorID As Integer)
            Me.DeleteFloorAsync(UID, PID, BuildingID, FloorID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The first call fills onBeginDeleteFloorDelegate, onEndDeleteFloorDelegate and
        ''' onDeleteFloorCompletedDelegate, and later calls reuse them.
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
            ' The element order UID, PID, BuildingID, FloorID is what OnBeginDeleteFloor indexes 0
            ' to 3 expect.
            MyBase.InvokeAsync(Me.onBeginDeleteFloorDelegate, New Object() {UID, PID, BuildingID, FloorID}, Me.onEndDeleteFloorDelegate, Me.onDeleteFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes only UID and PID and returns the service's Boolean for the campus-map deletion.
        ''' </summary>
        Public Function DeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.DeleteCampusMap
            Return MyBase.Channel.DeleteCampusMap(UID, PID)
        End Function
        
        ''' <summary>
        ''' Non-blocking start of the campus-map deletion, completed by EndDeleteCampusMap.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDeleteCampusMap(ByVal UID As Integer, ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginDeleteCampusMap
            Return MyBase.Channel.BeginDeleteCampusMap(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the Boolean outcome, or rethrows the error that ended the call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDeleteCampusMap(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndDeleteCampusMap
            Return MyBase.Channel.EndDeleteCampusMap(result)
        End Function
        
        ''' <summary>
        ''' Index 0 is UID and 1 is PID. DeleteCampusMapAsync(5, 7) gives UID = 5 and PID = 7.
        ''' </summary>
        Private Function OnBeginDeleteCampusMap(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Return Me.BeginDeleteCampusMap(UID, PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the Boolean so the completion handler receives it as e.Results.
        ''' </summary>
        Private Function OnEndDeleteCampusMap(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndDeleteCampusMap(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Converts the generic completion args into DeleteCampusMapCompletedEventArgs when a
        ''' handler is attached.
        ''' </summary>
        Private Sub OnDeleteCampusMapCompleted(ByVal state As Object)
            If (Not (Me.DeleteCampusMapCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent DeleteCampusMapCompleted(Me, New TalroTia.RENTETORWebService.DeleteCampusMapCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Supplies Nothing as the user state.
        ''' </summary>
        Public Overloads Sub DeleteCampusMapAsync(ByVal UID As Integer, ByVal PID As Integer)
            Me.DeleteCampusMapAsync(UID, PID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Caches the three delegates on first use, as the other operations do.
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
            ' Two-element array {UID, PID} in the order OnBeginDeleteCampusMap reads it.
            MyBase.InvokeAsync(Me.onBeginDeleteCampusMapDelegate, New Object() {UID, PID}, Me.onEndDeleteCampusMapDelegate, Me.onDeleteCampusMapCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sub with no return value. The call still waits for the channel operation to finish
        ''' before returning, and channel exceptions reach the caller.
        ''' </summary>
        Public Sub PushItemIdUsed(ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean) Implements TalroTia.RENTETORWebService.RENTETORSoap.PushItemIdUsed
            MyBase.Channel.PushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen)
        End Sub
        
        ''' <summary>
        ''' Starts the push asynchronously. EndPushItemIdUsed gives no value but must still be
        ''' called to finish the operation and surface errors.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushItemIdUsed(ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginPushItemIdUsed
            Return MyBase.Channel.BeginPushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Has nothing to return, and only completes the call or rethrows its error.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushItemIdUsed(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndPushItemIdUsed
            MyBase.Channel.EndPushItemIdUsed(result)
        End Sub
        
        ''' <summary>
        ''' Five positional values of mixed type. Index 1 holds a boxed LockedItemType and index 4 a
        ''' boxed Boolean, so reordering the array in PushItemIdUsedAsync would fail at these casts
        ''' at run time rather than at compile time.
        ''' </summary>
        Private Function OnBeginPushItemIdUsed(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim ItemType As TalroTia.RENTETORWebService.LockedItemType = CType(inValues(1),TalroTia.RENTETORWebService.LockedItemType)
            Dim ParentID As Integer = CType(inValues(2),Integer)
            Dim ItemID As Integer = CType(inValues(3),Integer)
            Dim IsFrozen As Boolean = CType(inValues(4),Boolean)
            Return Me.BeginPushItemIdUsed(PID, ItemType, ParentID, ItemID, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing because there is no result. The completion handler for this operation
        ''' never reads e.Results.
        ''' </summary>
        Private Function OnEndPushItemIdUsed(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushItemIdUsed(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Uses plain AsyncCompletedEventArgs rather than a typed subclass, since the operation has
        ''' no result to expose.
        ''' </summary>
        Private Sub OnPushItemIdUsedCompleted(ByVal state As Object)
            If (Not (Me.PushItemIdUsedCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent PushItemIdUsedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the full overload with userState = Nothing.
        ''' </summary>
        Public Overloads Sub PushItemIdUsedAsync(ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
            Me.PushItemIdUsedAsync(PID, ItemType, ParentID, ItemID, IsFrozen, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate fields are filled lazily and reused for every later push from this
        ''' instance.
        ''' </summary>
        Public Overloads Sub PushItemIdUsedAsync(ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean, ByVal userState As Object)
            If (Me.onBeginPushItemIdUsedDelegate Is Nothing) Then
                Me.onBeginPushItemIdUsedDelegate = AddressOf Me.OnBeginPushItemIdUsed
            End If
            If (Me.onEndPushItemIdUsedDelegate Is Nothing) Then
                Me.onEndPushItemIdUsedDelegate = AddressOf Me.OnEndPushItemIdUsed
            End If
            If (Me.onPushItemIdUsedCompletedDelegate Is Nothing) Then
                Me.onPushItemIdUsedCompletedDelegate = AddressOf Me.OnPushItemIdUsedCompleted
            End If
            ' The order PID, ItemType, ParentID, ItemID, IsFrozen must match indexes 0 to 4 in
            ' OnBeginPushItemIdUsed.
            MyBase.InvokeAsync(Me.onBeginPushItemIdUsedDelegate, New Object() {PID, ItemType, ParentID, ItemID, IsFrozen}, Me.onEndPushItemIdUsedDelegate, Me.onPushItemIdUsedCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Fire-and-wait call with no result. The floor is identified by PID and ParentID, and
        ''' IsFrozen is sent as a plain Boolean.
        ''' </summary>
        Public Sub PushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean) Implements TalroTia.RENTETORWebService.RENTETORSoap.PushFloorNumberUsed
            MyBase.Channel.PushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen)
        End Sub
        
        ''' <summary>
        ''' Begins the floor-number push, and EndPushFloorNumberUsed must be called to complete it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginPushFloorNumberUsed(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginPushFloorNumberUsed
            Return MyBase.Channel.BeginPushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the push and rethrows any error. There is no return value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndPushFloorNumberUsed(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndPushFloorNumberUsed
            MyBase.Channel.EndPushFloorNumberUsed(result)
        End Sub
        
        ''' <summary>
        ''' Index 0 is PID, 1 is ParentID, 2 is FloorNumber and 3 is IsFrozen.
        ''' PushFloorNumberUsedAsync(7, 42, 2, True) gives PID = 7, ParentID = 42, FloorNumber = 2
        ''' and IsFrozen = True.
        ''' </summary>
        Private Function OnBeginPushFloorNumberUsed(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer = CType(inValues(0),Integer)
            Dim ParentID As Integer = CType(inValues(1),Integer)
            Dim FloorNumber As Integer = CType(inValues(2),Integer)
            Dim IsFrozen As Boolean = CType(inValues(3),Boolean)
            Return Me.BeginPushFloorNumberUsed(PID, ParentID, FloorNumber, IsFrozen, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing since the operation yields no data.
        ''' </summary>
        Private Function OnEndPushFloorNumberUsed(ByVal result As System.IAsyncResult) As Object()
            Me.EndPushFloorNumberUsed(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Raises PushFloorNumberUsedCompleted with the error, cancel flag and user state only.
        ''' </summary>
        Private Sub OnPushFloorNumberUsedCompleted(ByVal state As Object)
            If (Not (Me.PushFloorNumberUsedCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent PushFloorNumberUsedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload that supplies Nothing as userState.
        ''' </summary>
        Public Overloads Sub PushFloorNumberUsedAsync(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
            Me.PushFloorNumberUsedAsync(PID, ParentID, FloorNumber, IsFrozen, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily caches the three delegates for this operation.
        ''' </summary>
        Public Overloads Sub PushFloorNumberUsedAsync(ByVal PID As Integer, ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean, ByVal userState As Object)
            If (Me.onBeginPushFloorNumberUsedDelegate Is Nothing) Then
                Me.onBeginPushFloorNumberUsedDelegate = AddressOf Me.OnBeginPushFloorNumberUsed
            End If
            If (Me.onEndPushFloorNumberUsedDelegate Is Nothing) Then
                Me.onEndPushFloorNumberUsedDelegate = AddressOf Me.OnEndPushFloorNumberUsed
            End If
            If (Me.onPushFloorNumberUsedCompletedDelegate Is Nothing) Then
                Me.onPushFloorNumberUsedCompletedDelegate = AddressOf Me.OnPushFloorNumberUsedCompleted
            End If
            ' The array order must stay aligned with OnBeginPushFloorNumberUsed's indexes.
            MyBase.InvokeAsync(Me.onBeginPushFloorNumberUsedDelegate, New Object() {PID, ParentID, FloorNumber, IsFrozen}, Me.onEndPushFloorNumberUsedDelegate, Me.onPushFloorNumberUsedCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sub with no return value. The channel call completes before this returns, and no list is
        ''' handed back to the caller.
        ''' </summary>
        Public Sub RequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType) Implements TalroTia.RENTETORWebService.RENTETORSoap.RequestFrozenIdList
            MyBase.Channel.RequestFrozenIdList(UID, PID, ItemType)
        End Sub
        
        ''' <summary>
        ''' Asynchronous start of the frozen-ID request, paired with EndRequestFrozenIdList.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginRequestFrozenIdList(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginRequestFrozenIdList
            Return MyBase.Channel.BeginRequestFrozenIdList(UID, PID, ItemType, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the request and rethrows any error. It yields no value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Sub EndRequestFrozenIdList(ByVal result As System.IAsyncResult) Implements TalroTia.RENTETORWebService.RENTETORSoap.EndRequestFrozenIdList
            MyBase.Channel.EndRequestFrozenIdList(result)
        End Sub
        
        ''' <summary>
        ''' Index 0 is UID, 1 is PID and 2 is a boxed LockedItemType, which CType unboxes back to
        ''' the enum.
        ''' </summary>
        Private Function OnBeginRequestFrozenIdList(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer = CType(inValues(0),Integer)
            Dim PID As Integer = CType(inValues(1),Integer)
            Dim ItemType As TalroTia.RENTETORWebService.LockedItemType = CType(inValues(2),TalroTia.RENTETORWebService.LockedItemType)
            Return Me.BeginRequestFrozenIdList(UID, PID, ItemType, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns Nothing, so there are no Results for the completion event.
        ''' </summary>
        Private Function OnEndRequestFrozenIdList(ByVal result As System.IAsyncResult) As Object()
            Me.EndRequestFrozenIdList(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Raises RequestFrozenIdListCompleted with plain AsyncCompletedEventArgs when a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnRequestFrozenIdListCompleted(ByVal state As Object)
            If (Not (Me.RequestFrozenIdListCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent RequestFrozenIdListCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as userState to the RequestFrozenIdListAsync overload that takes one.
        ''' </summary>
        Public Overloads Sub RequestFrozenIdListAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal ItemType As TalroTia.RENTETORWebService.LockedItemType)
            Me.RequestFrozenIdListAsync(UID, PID, ItemType, Nothing)
        End Sub
        
    End Class
    
End Namespace
