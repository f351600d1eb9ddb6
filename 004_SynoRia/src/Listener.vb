' Subscribes to a WCF duplex message service and re-raises each service callback as a MessageAdded
' event. Open builds the client around an instance context that points at this object, using the
' endpoint configuration named NetTcpBinding_IMessage. Dispose hands teardown to a background
' thread, which unsubscribes and closes an opened client and aborts the client in every other
' case.
Imports System.ServiceModel
Imports System.ServiceModel.Channels

<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Reentrant)> _
Public Class Listener
    Implements MessageService.IMessageCallback
    Implements IDisposable

    Public Event MessageAdded(message As String, timestamp As DateTime)

    Private messageClient As MessageService.MessageClient

    Public Sub Open()
        Dim context As New InstanceContext(Me)
        messageClient = New MessageService.MessageClient(context, "NetTcpBinding_IMessage")
        Try
            messageClient.Subscribe()
        Catch ex As Exception
            ' A failed subscribe is swallowed and recorded in the shared flag instead of being
            ' thrown.
            GlobalFunctions.IsMessengerServiceWorking = False
        End Try
    End Sub

    Public Sub OnMessageAdded(message As String, timestamp As DateTime) Implements MessageService.IMessageCallback.OnMessageAdded
        RaiseEvent MessageAdded(message, timestamp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not IsNothing(messageClient) Then
            ' Teardown runs on a new thread so Dispose returns without waiting on the unsubscribe
            ' and close calls.
            Dim t As New System.Threading.Thread(AddressOf CleanUp)
            t.Start()
        End If
    End Sub

    Private Sub CleanUp()
        If Not IsNothing(messageClient) Then
            If messageClient.State = ServiceModel.CommunicationState.Opened Then
                Try
                    messageClient.Unsubscribe()
                    messageClient.Close()
                Catch ex As Exception
                    messageClient.Abort()
                End Try
            Else
                messageClient.Abort()
            End If
        End If
    End Sub

End Class
