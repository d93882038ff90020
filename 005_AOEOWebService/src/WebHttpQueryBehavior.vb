Imports System.ServiceModel.Channels
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel.Web

''' <summary>
''' The webHttp endpoint behavior (Web.config: webHttpQuery) for hosting under Mono: Mono's
''' UriTemplate unescapes the whole query before splitting it at "&amp;" and "=", so a query value
''' holding an escaped "=" or "&amp;" (the Base64 parts of the token, a where clause) arrives cut
''' short. This binds each query parameter again from the request's query, split first and then
''' unescaped, as the WebGet/WebInvoke UriTemplate names it.
''' </summary>
Public Class WebHttpQueryBehavior
    Inherits WebHttpBehavior

    Protected Overrides Function GetRequestDispatchFormatter(operationDescription As OperationDescription, endpoint As ServiceEndpoint) As IDispatchMessageFormatter
        Return New QueryFormatter(MyBase.GetRequestDispatchFormatter(operationDescription, endpoint), operationDescription, GetQueryStringConverter(operationDescription))
    End Function

    Private Class QueryFormatter
        Implements IDispatchMessageFormatter

        Private ReadOnly _inner As IDispatchMessageFormatter
        Private ReadOnly _operation As OperationDescription
        Private ReadOnly _converter As QueryStringConverter
        ' Query key -> template variable (upper case), from the operation's UriTemplate.
        Private ReadOnly _keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(inner As IDispatchMessageFormatter, operation As OperationDescription, converter As QueryStringConverter)
            _inner = inner
            _operation = operation
            _converter = converter
            Dim webGet = operation.Behaviors.Find(Of WebGetAttribute)()
            Dim webInvoke = operation.Behaviors.Find(Of WebInvokeAttribute)()
            Dim template As String = If(webGet IsNot Nothing, webGet.UriTemplate, If(webInvoke IsNot Nothing, webInvoke.UriTemplate, Nothing))
            If template Is Nothing OrElse Not template.Contains("?") Then Return
            For Each pair As String In template.Substring(template.IndexOf("?"c) + 1).Split("&"c)
                Dim kv() As String = pair.Split("="c)
                If kv.Length = 2 AndAlso kv(1).StartsWith("{") AndAlso kv(1).EndsWith("}") Then
                    _keys(kv(0)) = kv(1).Trim("{"c, "}"c).ToUpperInvariant()
                End If
            Next
        End Sub

        Public Sub DeserializeRequest(message As Message, parameters() As Object) Implements IDispatchMessageFormatter.DeserializeRequest
            _inner.DeserializeRequest(message, parameters)
            If _keys.Count = 0 OrElse message.Headers.To Is Nothing Then Return
            Dim query = System.Web.HttpUtility.ParseQueryString(message.Headers.To.Query)
            Dim parts = _operation.Messages(0).Body.Parts
            For i As Integer = 0 To Math.Min(parts.Count, parameters.Length) - 1
                For Each key As String In _keys.Keys
                    If _keys(key) = parts(i).Name.ToUpperInvariant() AndAlso query(key) IsNot Nothing Then
                        parameters(i) = _converter.ConvertStringToValue(query(key), parts(i).Type)
                    End If
                Next
            Next
        End Sub

        Public Function SerializeReply(messageVersion As MessageVersion, parameters() As Object, result As Object) As Message Implements IDispatchMessageFormatter.SerializeReply
            Return _inner.SerializeReply(messageVersion, parameters, result)
        End Function
    End Class
End Class

''' <summary>Web.config element of WebHttpQueryBehavior (system.serviceModel/extensions/behaviorExtensions).</summary>
Public Class WebHttpQueryElement
    Inherits BehaviorExtensionElement

    Public Overrides ReadOnly Property BehaviorType As Type
        Get
            Return GetType(WebHttpQueryBehavior)
        End Get
    End Property

    Protected Overrides Function CreateBehavior() As Object
        Return New WebHttpQueryBehavior()
    End Function
End Class
