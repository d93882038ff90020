Imports System.ServiceModel
Imports System.ServiceModel.Web
''' <summary>
''' Every operation takes the token from the query string. Start reads its parameter list from a
''' JSON POST body. SetStatus takes its message from the query string and returns no body. GetStatus
''' and CheckStatus are plain GETs with JSON replies, so their URLs carry the token too.
''' </summary>
<ServiceContract()>
Public Interface IAOARService
    ' For Start
    <OperationContract()> _
    <WebInvoke(Method:="POST", UriTemplate:="Start?sTokenID={sTokenID}", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json)> _
    Function Start(ByVal pParam As ArrayList, ByVal sTokenID As String) As Start

    ' For Check Status
    <OperationContract()> _
    <WebInvoke(Method:="GET", UriTemplate:="CheckStatus?sTokenID={sTokenID}", ResponseFormat:=WebMessageFormat.Json)> _
    Function CheckStatus(ByVal sTokenID As String) As CheckStatus

    ' For Set Status 
    <OperationContract()> _
    <WebInvoke(Method:="POST", UriTemplate:="SetStatus?pMsg={pMsg}&sTokenID={sTokenID}", ResponseFormat:=WebMessageFormat.Json)> _
    Sub SetStatus(ByVal pMsg As String, ByVal sTokenID As String)

    ' For Get Status
    <OperationContract()> _
    <WebInvoke(Method:="GET", UriTemplate:="GetStatus?sTokenID={sTokenID}", ResponseFormat:=WebMessageFormat.Json)> _
    Function GetStatus(ByVal sTokenID As String) As GetStatus

End Interface
