Imports System.ServiceModel.Activation
Imports System.ServiceModel.Description

''' <summary>
''' Named by AOARService.svc. Puts JsonContentTypeMapper on the webHttpBinding endpoints read from
''' Web.config, where Mono's configuration cannot name it.
''' </summary>
Public Class AOARServiceHostFactory
    Inherits ServiceHostFactory

    Public Overrides Function CreateServiceHost(ByVal constructorString As String, ByVal baseAddresses As Uri()) As ServiceHostBase
        Dim host As New ServiceHost(GetType(AOARService), baseAddresses)
        For Each ep As ServiceEndpoint In host.Description.Endpoints
            If TypeOf ep.Binding Is WebHttpBinding Then CType(ep.Binding, WebHttpBinding).ContentTypeMapper = New JsonContentTypeMapper
        Next
        Return host
    End Function
End Class
