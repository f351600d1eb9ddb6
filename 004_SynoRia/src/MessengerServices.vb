' Owns a Listener, opens its subscription on construction, and forwards its MessageAdded events to
' this class's own subscribers. Dispose passes on to the listener's background teardown.
Imports System.ServiceModel

<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Reentrant)> _
Public Class MessengerServices
    Implements IDisposable
    Public Event MessageAdded(message As String, timestamp As DateTime)
    Private WithEvents _Listener As Listener

    Public Sub New()
        ' The flag is reset before Open, which only ever writes false, and only when subscribing
        ' fails.
        IsMessengerServiceWorking = False
        _Listener = New Listener()
        _Listener.Open()
    End Sub

    Public Sub Listener_MessageAdded(message As String, timestamp As DateTime) Handles _Listener.MessageAdded
        RaiseEvent MessageAdded(message, timestamp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not IsNothing(_Listener) Then _Listener.Dispose()
    End Sub
End Class
