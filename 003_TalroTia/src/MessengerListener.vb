' Subscribes to a WCF duplex message service and republishes each pushed message as a .NET event.
' Listener owns the client proxy: Open subscribes, the service calls back OnMessageAdded, and
' Dispose unsubscribes on a separate thread. MessengerServices opens a Listener in its constructor
' and forwards the event, so construction throws if the subscription fails.
Imports TalroTia.MessageService
Imports System.Threading


<ServiceModel.CallbackBehavior(ConcurrencyMode:=ServiceModel.ConcurrencyMode.Reentrant)>
Public Class MessengerServices
    Implements IDisposable
    ' Events
    Public Event MessageAdded As MessageAddedEventHandler

    ' Variables
    Private WithEvents _Listener As New Listener

    Public Sub New()
        _Listener.Open()
    End Sub

    Public Sub Listener_MessageAdded(ByVal message As String, ByVal timestamp As Date) Handles _Listener.MessageAdded
        RaiseEvent MessageAdded(message, timestamp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Listener.Dispose()
    End Sub

    ' Delegates
    Public Delegate Sub MessageAddedEventHandler(ByVal message As String, timestamp As DateTime)
End Class


''' <summary>
''' Reentrant lets the service call back into this object while an outgoing call on the same channel
''' is still in progress.
''' </summary>
<ServiceModel.CallbackBehavior(ConcurrencyMode:=ServiceModel.ConcurrencyMode.Reentrant)>
Public Class Listener
    Implements IMessageCallback
    Implements IDisposable

    Public Sub New()

    End Sub

    Private messageClient As MessageClient

    Public Sub Open()
        ' Create Client
        Dim context As New ServiceModel.InstanceContext(Me)
        ' The InstanceContext wraps this object, so service callbacks arrive at OnMessageAdded.
        ' The endpoint settings come from the configuration entry with this name.
        messageClient = New MessageClient(context, "NetTcpBinding_IMessage")

        ' Start Subscription
        Try
            messageClient.Subscribe()
        Catch
            ' On failure the channel is aborted and the field cleared, so a later Dispose exits
            ' early instead of unsubscribing.
            messageClient.Abort()
            messageClient = Nothing
            Throw
        End Try
    End Sub

    Public Event MessageAdded(message As String, timestamp As DateTime)
    Public Sub OnMessageAdded(ByVal message As String, ByVal timestamp As Date) Implements IMessageCallback.OnMessageAdded
        RaiseEvent MessageAdded(message, timestamp)
    End Sub

    ' Clean up service proxy
    Public Sub Dispose() Implements IDisposable.Dispose
        If IsNothing(messageClient) Then Exit Sub
        ' Unsubscribe and Close are network calls, so they run off the caller's thread and Dispose
        ' returns at once.
        Dim cleaningThread As New Thread(AddressOf CleanUp)
        cleaningThread.Start()
    End Sub

    Private Sub CleanUp()
        If IsNothing(messageClient) Then Exit Sub
        Try
            messageClient.Unsubscribe()
            messageClient.Close()
        Catch
            ' Abort tears the channel down without further calls when the orderly shutdown fails.
            messageClient.Abort()
        End Try
    End Sub

End Class
