Option Strict On
Option Explicit On


Namespace MessageService

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class MessageClient
        Inherits System.ServiceModel.DuplexClientBase(Of MessageService.IMessage)
        Implements MessageService.IMessage

        '''<remarks/>
        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext)
            ' Duplex client: callbackInstance wraps the object that receives calls the service
            ' sends back, and this overload takes the endpoint for IMessage from configuration.
            MyBase.New(callbackInstance)
        End Sub

        '''<remarks/>
        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String)
            ' Picks the configured endpoint by name.
            MyBase.New(callbackInstance, endpointConfigurationName)
        End Sub

        '''<remarks/>
        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Uses the named configured endpoint but replaces its address with remoteAddress.
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        '''<remarks/>
        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        '''<remarks/>
        Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' The binding and the address come entirely from code, so no configuration entry is
            ' needed.
            MyBase.New(callbackInstance, binding, remoteAddress)
        End Sub

        '''<remarks/>
        Public Sub AddMessage(ByVal message As String) Implements MessageService.IMessage.AddMessage
            ' Each operation forwards to the channel created by the base class, which opens the
            ' channel on first use if it is not open yet.
            MyBase.Channel.AddMessage(message)
        End Sub

        '''<remarks/>
        Public Function Subscribe() As Boolean Implements MessageService.IMessage.Subscribe
            ' Returns the Boolean the service sends back, unchanged.
            Return MyBase.Channel.Subscribe
        End Function

        '''<remarks/>
        Public Function Unsubscribe() As Boolean Implements MessageService.IMessage.Unsubscribe
            Return MyBase.Channel.Unsubscribe
        End Function
    End Class


End Namespace
