' Subclass of the generated RENTETORSoapClient that adds nothing of its own: each constructor
' passes its arguments unchanged to the matching base constructor, taking the endpoint from
' configuration, an address, or an explicit binding.
Imports System.ServiceModel

Public Class WebServiceWraper
    Inherits TalroTia.RENTETORWebService.RENTETORSoapClient

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
End Class
