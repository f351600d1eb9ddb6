Option Strict On
Option Explicit On


Namespace RENTETORWebService

    Partial Public Class RENTETORSoapClient
        Inherits System.ServiceModel.ClientBase(Of TalroTia.RENTETORWebService.RENTETORSoap)

        ''' <summary>
        ''' Completion callback posted by InvokeAsync: state carries the results, error,
        ''' cancellation flag and user state, which are repackaged into the typed event args, and
        ''' nothing is raised when no handler is attached.
        ''' </summary>
        Private Sub OnGetProjectsByUserCompleted(ByVal state As Object)
            If (Not (Me.GetProjectsByUserCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state, InvokeAsyncCompletedEventArgs)
                RaiseEvent GetProjectsByUserCompleted(Me, New TalroTia.RENTETORWebService.GetProjectsByUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub

        '''<remarks/>
        Public Overloads Sub GetProjectsByUserAsync(ByVal UserID As String, ByVal uPIDList As String)
            Me.GetProjectsByUserAsync(UserID, uPIDList, Nothing)
        End Sub

        '''<remarks/>
        Public Overloads Sub GetProjectsByUserAsync(ByVal UserID As String, ByVal uPIDList As String, ByVal userState As Object)
            ' The three delegates are created on the first call and reused afterwards.
            If (Me.onBeginGetProjectsByUserDelegate Is Nothing) Then
                Me.onBeginGetProjectsByUserDelegate = New BeginOperationDelegate(AddressOf Me.OnBeginGetProjectsByUser)
            End If
            If (Me.onEndGetProjectsByUserDelegate Is Nothing) Then
                Me.onEndGetProjectsByUserDelegate = New EndOperationDelegate(AddressOf Me.OnEndGetProjectsByUser)
            End If
            If (Me.onGetProjectsByUserCompletedDelegate Is Nothing) Then
                Me.onGetProjectsByUserCompletedDelegate = New System.Threading.SendOrPostCallback(AddressOf Me.OnGetProjectsByUserCompleted)
            End If
            ' InvokeAsync runs the begin/end pair with the arguments in this order and posts the
            ' completion through the caller's synchronization context, so the event is raised on
            ' the starting thread when that thread has one, such as the UI thread.
            Me.InvokeAsync(Me.onBeginGetProjectsByUserDelegate, New Object() {UserID, uPIDList}, Me.onEndGetProjectsByUserDelegate, Me.onGetProjectsByUserCompletedDelegate, userState)
        End Sub
    End Class
End Namespace
