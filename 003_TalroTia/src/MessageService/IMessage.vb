' The WCF duplex contract of the message service: MessageClient calls IMessage, Listener receives IMessageCallback.
Namespace MessageService
    ''' <summary>
    ''' SessionMode.Required means the binding must support sessions, and the callback channel that
    ''' Subscribe and Unsubscribe act on belongs to that session.
    ''' </summary>
    <System.ServiceModel.ServiceContract(ConfigurationName:="MessageService.IMessage", CallbackContract:=GetType(IMessageCallback), SessionMode:=System.ServiceModel.SessionMode.Required)>
    Public Interface IMessage
        ''' <summary>
        ''' One-way, so the caller does not wait for the service and gets no reply or fault back.
        ''' </summary>
        <System.ServiceModel.OperationContract(IsOneWay:=True)>
        Sub AddMessage(ByVal message As String)
        ''' <summary>
        ''' Request-reply: the caller blocks until the service returns the Boolean.
        ''' </summary>
        <System.ServiceModel.OperationContract()>
        Function Subscribe() As Boolean
        <System.ServiceModel.OperationContract()>
        Function Unsubscribe() As Boolean
    End Interface

    Public Interface IMessageCallback
        ''' <summary>
        ''' One-way, so the service does not wait on a slow client when it pushes a message.
        ''' </summary>
        <System.ServiceModel.OperationContract(IsOneWay:=True)>
        Sub OnMessageAdded(ByVal message As String, ByVal timestamp As Date)
    End Interface
End Namespace
