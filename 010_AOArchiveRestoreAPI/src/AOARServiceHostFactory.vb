Imports System.ServiceModel.Activation
Imports System.ServiceModel.Channels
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
            If TypeOf ep.Binding Is WebHttpBinding Then CType(ep.Binding, WebHttpBinding).ContentTypeMapper = New DefaultMapping
        Next
        Return host
    End Function

    ''' <summary>
    ''' JsonContentTypeMapper, with WCF's own mapping where it answers Default: Mono's encoder
    ''' does not fall back to that mapping and ends the process instead.
    ''' </summary>
    Private Class DefaultMapping
        Inherits WebContentTypeMapper

        Private ReadOnly _mapper As New JsonContentTypeMapper

        Public Overrides Function GetMessageFormatForContentType(ByVal contentType As String) As WebContentFormat
            Dim format As WebContentFormat = _mapper.GetMessageFormatForContentType(contentType)
            If format <> WebContentFormat.Default Then Return format
            Dim mediaType As String = If(contentType, "").Split(";"c)(0).Trim().ToLowerInvariant()
            If mediaType = "application/json" Then Return WebContentFormat.Json
            If mediaType = "application/xml" OrElse mediaType = "text/xml" Then Return WebContentFormat.Xml
            Return WebContentFormat.Raw
        End Function
    End Class
End Class
