' Duplex WCF client of the NetTcp message service ("NetTcpBinding_IMessage"): subscribe, then receive pushed messages through IMessageCallback.
Namespace MessageService

    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MessageService.IMessage", CallbackContract:=GetType(IMessageCallback))>
    Public Interface IMessage
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=True)>
        Sub AddMessage(ByVal message As String)
        <System.ServiceModel.OperationContractAttribute()>
        Function Subscribe() As Boolean
        <System.ServiceModel.OperationContractAttribute()>
        Function Unsubscribe() As Boolean
    End Interface

    Public Interface IMessageCallback
        <System.ServiceModel.OperationContractAttribute(IsOneWay:=True)>
        Sub OnMessageAdded(ByVal message As String, ByVal timestamp As Date)
    End Interface

    Public Class MessageClient
        Inherits System.ServiceModel.DuplexClientBase(Of IMessage)
        Implements IMessage

        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String)
            MyBase.New(callbackInstance, endpointConfigurationName)
        End Sub

        Public Sub AddMessage(ByVal message As String) Implements IMessage.AddMessage
            MyBase.Channel.AddMessage(message)
        End Sub

        Public Function Subscribe() As Boolean Implements IMessage.Subscribe
            Return MyBase.Channel.Subscribe
        End Function

        Public Function Unsubscribe() As Boolean Implements IMessage.Unsubscribe
            Return MyBase.Channel.Unsubscribe
        End Function
    End Class

End Namespace
