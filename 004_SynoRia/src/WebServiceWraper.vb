' Subclasses the generated SOAP client for the manager API and passes each constructor through to
' the base, so the wrapper accepts the same configuration, address and binding choices.
Imports System.ServiceModel

Public Class WebServiceWraper
    Inherits RENTETORWebService.ManagerApiSoapClient

    ''' <summary>
    ''' The parameterless form uses the base client's default endpoint configuration.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(endpointConfigurationName As String, remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(endpointConfigurationName As String, remoteAddress As EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(binding As Channels.Binding, remoteAddress As EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

End Class
