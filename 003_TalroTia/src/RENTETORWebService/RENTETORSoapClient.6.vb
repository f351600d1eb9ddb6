' Exposes web-service operations on a WCF ClientBase-derived client in three styles: blocking
' methods, Begin/End pairs that forward to the channel's asynchronous pattern, and event-based
' XxxAsync methods built on ClientBase.InvokeAsync. An event-based call moves through four steps.
' XxxAsync packs the arguments into an Object array. InvokeAsync hands that array to OnBeginXxx,
' which unpacks it by position and calls BeginXxx. When the call completes, OnEndXxx calls EndXxx
' and wraps the result in a one-element array, and OnXxxCompleted raises XxxCompleted with that
' array, any error, the cancel flag and the caller's userState. Each operation's three delegates
' are cached in instance fields on first use, and the packing order in XxxAsync must match the
' indices read in OnBeginXxx.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)
        Implements TalroTia.RENTETORWebService.RENTETORSoap
        
        ''' <summary>
        ''' Starts SaveData without blocking, following the same pattern as the other operations: it
        ''' caches the begin, end and completion delegates, then lets InvokeAsync run them in order.
        ''' userState travels unchanged to the completed event so the caller can tell overlapping
        ''' calls apart.
        ''' </summary>
        Public Overloads Sub SaveDataAsync(ByVal UrlEncodedXml As String, ByVal userState As Object)
            ' Each delegate is created only on the first call and reused afterwards, so repeated
            ' async calls do not allocate new delegate objects.
            If (Me.onBeginSaveDataDelegate Is Nothing) Then
                Me.onBeginSaveDataDelegate = AddressOf Me.OnBeginSaveData
            End If
            If (Me.onEndSaveDataDelegate Is Nothing) Then
                Me.onEndSaveDataDelegate = AddressOf Me.OnEndSaveData
            End If
            If (Me.onSaveDataCompletedDelegate Is Nothing) Then
                Me.onSaveDataCompletedDelegate = AddressOf Me.OnSaveDataCompleted
            End If
            ' The single-element array is the only channel for arguments into OnBeginSaveData, so
            ' its contents and order must match what that method reads.
            MyBase.InvokeAsync(Me.onBeginSaveDataDelegate, New Object() {UrlEncodedXml}, Me.onEndSaveDataDelegate, Me.onSaveDataCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking call; the calling thread waits until the service replies, and the Boolean it
        ''' returns is exactly the value produced by the channel proxy.
        ''' </summary>
        Public Function UpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateBuilding
            Return MyBase.Channel.UpdateBuilding(UID, PID, BuildingID, BuildingName, UrlEncodedXml)
        End Function
        
        ''' <summary>
        ''' Advanced browsability hides this from the default IntelliSense list; callers are steered
        ''' toward UpdateBuilding or UpdateBuildingAsync, but InvokeAsync reaches it through
        ''' OnBeginUpdateBuilding.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateBuilding(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateBuilding
            Return MyBase.Channel.BeginUpdateBuilding(UID, PID, BuildingID, BuildingName, UrlEncodedXml, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult returned by the matching BeginUpdateBuilding; it blocks
        ''' until that call finishes and rethrows any fault the call produced.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateBuilding(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateBuilding
            Return MyBase.Channel.EndUpdateBuilding(result)
        End Function
        
        ''' <summary>
        ''' Adapter with the signature InvokeAsync expects: it turns the generic argument array back
        ''' into typed parameters. Positions 0 to 4 correspond to the array built in
        ''' UpdateBuildingAsync, so UID is read from index 0 and UrlEncodedXml from index 4.
        ''' </summary>
        Private Function OnBeginUpdateBuilding(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            ' CType unboxes the value; with Option Strict On an explicit conversion is required
            ' here because the array holds Object.
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim BuildingID As Integer
            BuildingID = CType(inValues(2),Integer)
            Dim BuildingName As String
            ' A boxed Integer in this slot would convert to its text rather than fail, so a
            ' reordered array could silently send, for example, BuildingID 12 as BuildingName
            ' "12".
            BuildingName = CType(inValues(3),String)
            Dim UrlEncodedXml As String
            UrlEncodedXml = CType(inValues(4),String)
            ' Passing callback and asyncState through unchanged lets InvokeAsync recognise
            ' completion and route it to OnEndUpdateBuilding.
            Return Me.BeginUpdateBuilding(UID, PID, BuildingID, BuildingName, UrlEncodedXml, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync once the call completes; wrapping the Boolean in a one-element
        ''' array is the shape InvokeAsync delivers to the completion handler as e.Results.
        ''' </summary>
        Private Function OnEndUpdateBuilding(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateBuilding(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Completion handler; InvokeAsync passes its InvokeAsyncCompletedEventArgs here as a plain
        ''' Object, after posting it through the AsyncOperation created for the call, so handlers
        ''' run on the caller's synchronization context when one exists.
        ''' </summary>
        Private Sub OnUpdateBuildingCompleted(ByVal state As Object)
            ' UpdateBuildingCompletedEvent is the hidden backing field Visual Basic generates for
            ' the event; when it is Nothing no handler is attached and the cast and argument
            ' allocation are skipped.
            If (Not (Me.UpdateBuildingCompletedEvent) Is Nothing) Then
                ' The cast holds because InvokeAsync always supplies this type to the completion
                ' delegate it is given.
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                ' e.Results carries the array from OnEndUpdateBuilding; when the call failed,
                ' e.Error holds the exception, so handlers should check Error before reading the
                ' result.
                RaiseEvent UpdateBuildingCompleted(Me, New UpdateBuildingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload that supplies Nothing as userState, so completed events for
        ''' overlapping calls cannot be told apart by state.
        ''' </summary>
        Public Sub UpdateBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String)
            Me.UpdateBuildingAsync(UID, PID, BuildingID, BuildingName, UrlEncodedXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking UpdateBuilding; it returns at once and reports the outcome only through the
        ''' UpdateBuildingCompleted event.
        ''' </summary>
        Public Sub UpdateBuildingAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal BuildingName As String, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateBuildingDelegate Is Nothing) Then
                Me.onBeginUpdateBuildingDelegate = AddressOf Me.OnBeginUpdateBuilding
            End If
            If (Me.onEndUpdateBuildingDelegate Is Nothing) Then
                Me.onEndUpdateBuildingDelegate = AddressOf Me.OnEndUpdateBuilding
            End If
            If (Me.onUpdateBuildingCompletedDelegate Is Nothing) Then
                Me.onUpdateBuildingCompletedDelegate = AddressOf Me.OnUpdateBuildingCompleted
            End If
            ' The array order UID, PID, BuildingID, BuildingName, UrlEncodedXml is the contract
            ' OnBeginUpdateBuilding relies on; changing one side without the other misassigns
            ' parameters.
            MyBase.InvokeAsync(Me.onBeginUpdateBuildingDelegate, New Object() {UID, PID, BuildingID, BuildingName, UrlEncodedXml}, Me.onEndUpdateBuildingDelegate, Me.onUpdateBuildingCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking form of the floor update; all eight arguments are forwarded unchanged to the
        ''' channel.
        ''' </summary>
        Public Function UpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateFloor
            Return MyBase.Channel.UpdateFloor(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml)
        End Function
        
        ''' <summary>
        ''' Begin half of the floor update; the IAsyncResult it returns must later be passed to
        ''' EndUpdateFloor.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateFloor(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateFloor
            Return MyBase.Channel.BeginUpdateFloor(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateFloor(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateFloor
            Return MyBase.Channel.EndUpdateFloor(result)
        End Function
        
        ''' <summary>
        ''' Unpacks eight positional values in the order set by UpdateFloorAsync: indices 0 to 3 are
        ''' Integers, 4 is MapName, 5 is FloorNumber, 6 is IsCampusMap and 7 is UrlEncodedXml.
        ''' </summary>
        Private Function OnBeginUpdateFloor(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim BuildingID As Integer
            BuildingID = CType(inValues(2),Integer)
            Dim MapID As Integer
            MapID = CType(inValues(3),Integer)
            Dim MapName As String
            MapName = CType(inValues(4),String)
            Dim FloorNumber As Integer
            FloorNumber = CType(inValues(5),Integer)
            Dim IsCampusMap As Boolean
            ' Conversion to Boolean succeeds only if index 6 holds a Boolean or a value
            ' convertible to one; a string such as a map name here would raise
            ' InvalidCastException.
            IsCampusMap = CType(inValues(6),Boolean)
            Dim UrlEncodedXml As String
            ' The last slot is read as text; the call goes out only after all eight conversions
            ' succeed.
            UrlEncodedXml = CType(inValues(7),String)
            Return Me.BeginUpdateFloor(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Turns the Boolean reply into the one-element Results array the completion handler
        ''' forwards.
        ''' </summary>
        Private Function OnEndUpdateFloor(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateFloor(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises UpdateFloorCompleted with the outcome, skipping the work when no handler is
        ''' attached, as the other completion handlers do.
        ''' </summary>
        Private Sub OnUpdateFloorCompleted(ByVal state As Object)
            If (Not (Me.UpdateFloorCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateFloorCompleted(Me, New UpdateFloorCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Supplies Nothing as userState and delegates to the full overload below.
        ''' </summary>
        Public Sub UpdateFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String)
            Me.UpdateFloorAsync(UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily binds the three floor-update delegates and starts the call; the method returns
        ''' before the service replies.
        ''' </summary>
        Public Sub UpdateFloorAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal MapName As String, ByVal FloorNumber As Integer, ByVal IsCampusMap As Boolean, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateFloorDelegate Is Nothing) Then
                Me.onBeginUpdateFloorDelegate = AddressOf Me.OnBeginUpdateFloor
            End If
            If (Me.onEndUpdateFloorDelegate Is Nothing) Then
                Me.onEndUpdateFloorDelegate = AddressOf Me.OnEndUpdateFloor
            End If
            If (Me.onUpdateFloorCompletedDelegate Is Nothing) Then
                Me.onUpdateFloorCompletedDelegate = AddressOf Me.OnUpdateFloorCompleted
            End If
            ' Eight values are packed here, and OnBeginUpdateFloor reads exactly indices 0 through
            ' 7 of this array.
            MyBase.InvokeAsync(Me.onBeginUpdateFloorDelegate, New Object() {UID, PID, BuildingID, MapID, MapName, FloorNumber, IsCampusMap, UrlEncodedXml}, Me.onEndUpdateFloorDelegate, Me.onUpdateFloorCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Blocking project update that returns the channel's Boolean reply.
        ''' </summary>
        Public Function UpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateProject
            Return MyBase.Channel.UpdateProject(UID, PID, UrlEncodedXml)
        End Function
        
        ''' <summary>
        ''' Begin half of the project update, exposed for callers who prefer the IAsyncResult
        ''' pattern over events.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateProject(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateProject
            Return MyBase.Channel.BeginUpdateProject(UID, PID, UrlEncodedXml, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateProject(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateProject
            Return MyBase.Channel.EndUpdateProject(result)
        End Function
        
        ''' <summary>
        ''' Reads UID, PID and UrlEncodedXml from indices 0, 1 and 2, matching the three-element
        ''' array built in UpdateProjectAsync.
        ''' </summary>
        Private Function OnBeginUpdateProject(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim UrlEncodedXml As String
            UrlEncodedXml = CType(inValues(2),String)
            Return Me.BeginUpdateProject(UID, PID, UrlEncodedXml, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Ends the project update and packages its Boolean as Results for UpdateProjectCompleted.
        ''' </summary>
        Private Function OnEndUpdateProject(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateProject(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Converts the generic completion state into UpdateProjectCompletedEventArgs, doing so
        ''' only when a handler is subscribed.
        ''' </summary>
        Private Sub OnUpdateProjectCompleted(ByVal state As Object)
            If (Not (Me.UpdateProjectCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateProjectCompleted(Me, New UpdateProjectCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overload without userState; equivalent to passing Nothing.
        ''' </summary>
        Public Sub UpdateProjectAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String)
            Me.UpdateProjectAsync(UID, PID, UrlEncodedXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same begin, end and complete wiring as the other operations, using the project-specific
        ''' delegate fields.
        ''' </summary>
        Public Sub UpdateProjectAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal UrlEncodedXml As String, ByVal userState As Object)
            If (Me.onBeginUpdateProjectDelegate Is Nothing) Then
                Me.onBeginUpdateProjectDelegate = AddressOf Me.OnBeginUpdateProject
            End If
            If (Me.onEndUpdateProjectDelegate Is Nothing) Then
                Me.onEndUpdateProjectDelegate = AddressOf Me.OnEndUpdateProject
            End If
            If (Me.onUpdateProjectCompletedDelegate Is Nothing) Then
                Me.onUpdateProjectCompletedDelegate = AddressOf Me.OnUpdateProjectCompleted
            End If
            ' Three arguments go into the array; OnBeginUpdateProject expects exactly this order.
            MyBase.InvokeAsync(Me.onBeginUpdateProjectDelegate, New Object() {UID, PID, UrlEncodedXml}, Me.onEndUpdateProjectDelegate, Me.onUpdateProjectCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the other update calls it takes PID and BID but no UID, plus a yOffsets string
        ''' passed through untouched.
        ''' </summary>
        Public Function UpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateProjectXML
            Return MyBase.Channel.UpdateProjectXML(PID, BID, UrlEncodedXml, yOffsets)
        End Function
        
        ''' <summary>
        ''' Begin half of UpdateProjectXML; pair it with EndUpdateProjectXML using the same
        ''' IAsyncResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateProjectXML(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateProjectXML
            Return MyBase.Channel.BeginUpdateProjectXML(PID, BID, UrlEncodedXml, yOffsets, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateProjectXML(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateProjectXML
            Return MyBase.Channel.EndUpdateProjectXML(result)
        End Function
        
        ''' <summary>
        ''' Positions match UpdateProjectXMLAsync: PID at 0, BID at 1, UrlEncodedXml at 2 and
        ''' yOffsets at 3.
        ''' </summary>
        Private Function OnBeginUpdateProjectXML(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer
            PID = CType(inValues(0),Integer)
            Dim BID As Integer
            BID = CType(inValues(1),Integer)
            Dim UrlEncodedXml As String
            UrlEncodedXml = CType(inValues(2),String)
            Dim yOffsets As String
            ' Both string slots, 2 and 3, are read the same way, so swapping them in the packing
            ' array would pass silently and send the XML as yOffsets.
            yOffsets = CType(inValues(3),String)
            Return Me.BeginUpdateProjectXML(PID, BID, UrlEncodedXml, yOffsets, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Ends the XML update and wraps its Boolean for the completion handler.
        ''' </summary>
        Private Function OnEndUpdateProjectXML(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateProjectXML(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises UpdateProjectXMLCompleted, carrying through error, cancellation and the userState
        ''' given at the start.
        ''' </summary>
        Private Sub OnUpdateProjectXMLCompleted(ByVal state As Object)
            If (Not (Me.UpdateProjectXMLCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateProjectXMLCompleted(Me, New UpdateProjectXMLCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the overload below with Nothing as userState.
        ''' </summary>
        Public Sub UpdateProjectXMLAsync(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String)
            Me.UpdateProjectXMLAsync(PID, BID, UrlEncodedXml, yOffsets, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts UpdateProjectXML on the event-based pattern, reusing delegates cached by earlier
        ''' calls.
        ''' </summary>
        Public Sub UpdateProjectXMLAsync(ByVal PID As Integer, ByVal BID As Integer, ByVal UrlEncodedXml As String, ByVal yOffsets As String, ByVal userState As Object)
            If (Me.onBeginUpdateProjectXMLDelegate Is Nothing) Then
                Me.onBeginUpdateProjectXMLDelegate = AddressOf Me.OnBeginUpdateProjectXML
            End If
            If (Me.onEndUpdateProjectXMLDelegate Is Nothing) Then
                Me.onEndUpdateProjectXMLDelegate = AddressOf Me.OnEndUpdateProjectXML
            End If
            If (Me.onUpdateProjectXMLCompletedDelegate Is Nothing) Then
                Me.onUpdateProjectXMLCompletedDelegate = AddressOf Me.OnUpdateProjectXMLCompleted
            End If
            ' Array order PID, BID, UrlEncodedXml, yOffsets must stay in step with
            ' OnBeginUpdateProjectXML.
            MyBase.InvokeAsync(Me.onBeginUpdateProjectXMLDelegate, New Object() {PID, BID, UrlEncodedXml, yOffsets}, Me.onEndUpdateProjectXMLDelegate, Me.onUpdateProjectXMLCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' DoLock selects which direction the lock request takes; the value is passed straight
        ''' through and the Boolean reply is returned as is.
        ''' </summary>
        Public Function UpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateBuildingLock
            Return MyBase.Channel.UpdateBuildingLock(UID, PID, BuildingID, DoLock)
        End Function
        
        ''' <summary>
        ''' Begin half of the building lock request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateBuildingLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateBuildingLock
            Return MyBase.Channel.BeginUpdateBuildingLock(UID, PID, BuildingID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the matching BeginUpdateBuildingLock call completes and then returns its
        ''' Boolean.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateBuildingLock
            Return MyBase.Channel.EndUpdateBuildingLock(result)
        End Function
        
        ''' <summary>
        ''' Reads four values: three Integers at indices 0 to 2 and the DoLock flag at index 3.
        ''' </summary>
        Private Function OnBeginUpdateBuildingLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim BuildingID As Integer
            BuildingID = CType(inValues(2),Integer)
            Dim DoLock As Boolean
            ' DoLock comes from the last slot; a packing array with fewer than four elements would
            ' fail here with IndexOutOfRangeException.
            DoLock = CType(inValues(3),Boolean)
            Return Me.BeginUpdateBuildingLock(UID, PID, BuildingID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packages the lock reply as the single Results element.
        ''' </summary>
        Private Function OnEndUpdateBuildingLock(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateBuildingLock(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises UpdateBuildingLockCompleted only when it has handlers; e.Results is built by
        ''' OnEndUpdateBuildingLock.
        ''' </summary>
        Private Sub OnUpdateBuildingLockCompleted(ByVal state As Object)
            If (Not (Me.UpdateBuildingLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateBuildingLockCompleted(Me, New UpdateBuildingLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No-userState overload of the building lock request.
        ''' </summary>
        Public Sub UpdateBuildingLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean)
            Me.UpdateBuildingLockAsync(UID, PID, BuildingID, DoLock, Nothing)
        End Sub
        
        ''' <summary>
        ''' Wires up the building-lock delegates on first use and starts the call without blocking.
        ''' </summary>
        Public Sub UpdateBuildingLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateBuildingLockDelegate Is Nothing) Then
                Me.onBeginUpdateBuildingLockDelegate = AddressOf Me.OnBeginUpdateBuildingLock
            End If
            If (Me.onEndUpdateBuildingLockDelegate Is Nothing) Then
                Me.onEndUpdateBuildingLockDelegate = AddressOf Me.OnEndUpdateBuildingLock
            End If
            If (Me.onUpdateBuildingLockCompletedDelegate Is Nothing) Then
                Me.onUpdateBuildingLockCompletedDelegate = AddressOf Me.OnUpdateBuildingLockCompleted
            End If
            ' Order UID, PID, BuildingID, DoLock matches the indices read in
            ' OnBeginUpdateBuildingLock.
            MyBase.InvokeAsync(Me.onBeginUpdateBuildingLockDelegate, New Object() {UID, PID, BuildingID, DoLock}, Me.onEndUpdateBuildingLockDelegate, Me.onUpdateBuildingLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Floor-level lock request identified by BuildingID and MapID; arguments and reply pass
        ''' through unchanged.
        ''' </summary>
        Public Function UpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateFloorLock
            Return MyBase.Channel.UpdateFloorLock(UID, PID, BuildingID, MapID, DoLock)
        End Function
        
        ''' <summary>
        ''' Begin half of the floor lock request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateFloorLock(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateFloorLock
            Return MyBase.Channel.BeginUpdateFloorLock(UID, PID, BuildingID, MapID, DoLock, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateFloorLock(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateFloorLock
            Return MyBase.Channel.EndUpdateFloorLock(result)
        End Function
        
        ''' <summary>
        ''' Unpacks UID, PID, BuildingID and MapID from indices 0 to 3 and DoLock from index 4.
        ''' </summary>
        Private Function OnBeginUpdateFloorLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim BuildingID As Integer
            BuildingID = CType(inValues(2),Integer)
            Dim MapID As Integer
            MapID = CType(inValues(3),Integer)
            Dim DoLock As Boolean
            ' Because all four preceding slots are Integers, a swap among them would convert
            ' without error and lock the wrong target, so the packing order matters even where
            ' types agree.
            DoLock = CType(inValues(4),Boolean)
            Return Me.BeginUpdateFloorLock(UID, PID, BuildingID, MapID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes the floor lock call and wraps its Boolean for the event.
        ''' </summary>
        Private Function OnEndUpdateFloorLock(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateFloorLock(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises UpdateFloorLockCompleted after translating the InvokeAsync state into typed event
        ''' arguments.
        ''' </summary>
        Private Sub OnUpdateFloorLockCompleted(ByVal state As Object)
            If (Not (Me.UpdateFloorLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateFloorLockCompleted(Me, New UpdateFloorLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as userState to the full overload.
        ''' </summary>
        Public Sub UpdateFloorLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean)
            Me.UpdateFloorLockAsync(UID, PID, BuildingID, MapID, DoLock, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the floor lock request on the event-based pattern.
        ''' </summary>
        Public Sub UpdateFloorLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal BuildingID As Integer, ByVal MapID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateFloorLockDelegate Is Nothing) Then
                Me.onBeginUpdateFloorLockDelegate = AddressOf Me.OnBeginUpdateFloorLock
            End If
            If (Me.onEndUpdateFloorLockDelegate Is Nothing) Then
                Me.onEndUpdateFloorLockDelegate = AddressOf Me.OnEndUpdateFloorLock
            End If
            If (Me.onUpdateFloorLockCompletedDelegate Is Nothing) Then
                Me.onUpdateFloorLockCompletedDelegate = AddressOf Me.OnUpdateFloorLockCompleted
            End If
            ' Five values go into the array, in the order OnBeginUpdateFloorLock reads them.
            MyBase.InvokeAsync(Me.onBeginUpdateFloorLockDelegate, New Object() {UID, PID, BuildingID, MapID, DoLock}, Me.onEndUpdateFloorLockDelegate, Me.onUpdateFloorLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Campus-wide lock request that takes no building or map identifiers, only UID, PID and
        ''' DoLock.
        ''' </summary>
        Public Function UpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.UpdateCampusLock
            Return MyBase.Channel.UpdateCampusLock(UID, PID, DoLock)
        End Function
        
        ''' <summary>
        ''' Begin half of the campus lock request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUpdateCampusLock(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginUpdateCampusLock
            Return MyBase.Channel.BeginUpdateCampusLock(UID, PID, DoLock, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUpdateCampusLock(ByVal result As System.IAsyncResult) As Boolean Implements TalroTia.RENTETORWebService.RENTETORSoap.EndUpdateCampusLock
            Return MyBase.Channel.EndUpdateCampusLock(result)
        End Function
        
        ''' <summary>
        ''' Reads UID at 0, PID at 1 and DoLock at 2 from the array built in UpdateCampusLockAsync.
        ''' </summary>
        Private Function OnBeginUpdateCampusLock(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim UID As Integer
            UID = CType(inValues(0),Integer)
            Dim PID As Integer
            PID = CType(inValues(1),Integer)
            Dim DoLock As Boolean
            ' DoLock is the final slot; its Boolean conversion fails if a non-convertible value is
            ' placed there.
            DoLock = CType(inValues(2),Boolean)
            Return Me.BeginUpdateCampusLock(UID, PID, DoLock, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Ends the campus lock call and returns its Boolean in a one-element array.
        ''' </summary>
        Private Function OnEndUpdateCampusLock(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = Me.EndUpdateCampusLock(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Raises UpdateCampusLockCompleted only if a handler is attached.
        ''' </summary>
        Private Sub OnUpdateCampusLockCompleted(ByVal state As Object)
            If (Not (Me.UpdateCampusLockCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap).InvokeAsyncCompletedEventArgs)
                RaiseEvent UpdateCampusLockCompleted(Me, New UpdateCampusLockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload with Nothing as userState.
        ''' </summary>
        Public Sub UpdateCampusLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean)
            Me.UpdateCampusLockAsync(UID, PID, DoLock, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the campus-lock delegates and hands them to InvokeAsync.
        ''' </summary>
        Public Sub UpdateCampusLockAsync(ByVal UID As Integer, ByVal PID As Integer, ByVal DoLock As Boolean, ByVal userState As Object)
            If (Me.onBeginUpdateCampusLockDelegate Is Nothing) Then
                Me.onBeginUpdateCampusLockDelegate = AddressOf Me.OnBeginUpdateCampusLock
            End If
            If (Me.onEndUpdateCampusLockDelegate Is Nothing) Then
                Me.onEndUpdateCampusLockDelegate = AddressOf Me.OnEndUpdateCampusLock
            End If
            If (Me.onUpdateCampusLockCompletedDelegate Is Nothing) Then
                Me.onUpdateCampusLockCompletedDelegate = AddressOf Me.OnUpdateCampusLockCompleted
            End If
            ' Array order UID, PID, DoLock must match OnBeginUpdateCampusLock.
            MyBase.InvokeAsync(Me.onBeginUpdateCampusLockDelegate, New Object() {UID, PID, DoLock}, Me.onEndUpdateCampusLockDelegate, Me.onUpdateCampusLockCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the other operations it returns a LockStatus rather than a Boolean, taking only
        ''' PID.
        ''' </summary>
        Public Function GetCampusLockStatus(ByVal PID As Integer) As LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.GetCampusLockStatus
            Return MyBase.Channel.GetCampusLockStatus(PID)
        End Function
        
        ''' <summary>
        ''' Begin half of the lock-status query.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetCampusLockStatus(ByVal PID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TalroTia.RENTETORWebService.RENTETORSoap.BeginGetCampusLockStatus
            Return MyBase.Channel.BeginGetCampusLockStatus(PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns the LockStatus produced by the call started with BeginGetCampusLockStatus.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetCampusLockStatus(ByVal result As System.IAsyncResult) As TalroTia.RENTETORWebService.LockStatus Implements TalroTia.RENTETORWebService.RENTETORSoap.EndGetCampusLockStatus
            Return MyBase.Channel.EndGetCampusLockStatus(result)
        End Function
        
        ''' <summary>
        ''' Reads the single PID argument from index 0 and starts the status query.
        ''' </summary>
        Private Function OnBeginGetCampusLockStatus(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim PID As Integer
            PID = CType(inValues(0),Integer)
            Return Me.BeginGetCampusLockStatus(PID, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the LockStatus in a one-element array, the same Results shape the Boolean
        ''' operations use.
        ''' </summary>
        Private Function OnEndGetCampusLockStatus(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As TalroTia.RENTETORWebService.LockStatus = Me.EndGetCampusLockStatus(result)
            Return New Object() {retVal}
        End Function
        
    End Class
    
End Namespace
