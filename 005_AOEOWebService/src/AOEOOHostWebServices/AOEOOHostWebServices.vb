Option Strict On
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AOEOOHostWebServices

    ''' <summary>
    ''' SOAP client of the online host sign-in service: finds an online account's data file and the
    ''' account detail ID of a user. Its address is the setting
    ''' AOEOWebService_AOEOOHostWebServices_AOEOOHostWebServices.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     WebServiceBindingAttribute(Name:="AOEOOHostWebServicesSoap", [Namespace]:=AOEOOHostWebServices.HostNamespace)>
    Partial Public Class AOEOOHostWebServices
        Inherits SoapHttpClientProtocol

        Public Const HostNamespace As String = "http://aoeohost/"

        Public Sub New()
            MyBase.New()
            Me.Url = Global.AOEOWebService.My.MySettings.Default.AOEOWebService_AOEOOHostWebServices_AOEOOHostWebServices
        End Sub

        ''' <summary>Signs a user in by e-mail and password; the answer names the data file, or a Message.</summary>
        <SoapDocumentMethodAttribute(HostNamespace & "DBConnect", RequestNamespace:=HostNamespace, ResponseNamespace:=HostNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function DBConnect(ByVal strEmail As String, ByVal strPassword As String, ByVal blnIsTrial As Boolean) As AOEOConnection
            Dim results() As Object = Me.Invoke("DBConnect", New Object() {strEmail, strPassword, blnIsTrial})
            Return CType(results(0), AOEOConnection)
        End Function

        ''' <summary>The data file of a given data file ID (chosen when an account has several).</summary>
        <SoapDocumentMethodAttribute(HostNamespace & "GetConnection", RequestNamespace:=HostNamespace, ResponseNamespace:=HostNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetConnection(ByVal strDataFileID As String) As AOEOConnection
            Dim results() As Object = Me.Invoke("GetConnection", New Object() {strDataFileID})
            Return CType(results(0), AOEOConnection)
        End Function

        ''' <summary>The account detail ID (user_table.OnlineActID) of a user of an account.</summary>
        <SoapDocumentMethodAttribute(HostNamespace & "GetAccountDetailID", RequestNamespace:=HostNamespace, ResponseNamespace:=HostNamespace, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function GetAccountDetailID(ByVal strEmail As String, ByVal strCompanyName As String, ByVal strAccountID As String) As String
            Dim results() As Object = Me.Invoke("GetAccountDetailID", New Object() {strEmail, strCompanyName, strAccountID})
            Return CType(results(0), String)
        End Function
    End Class

    ''' <summary>
    ''' A data file as the host answers it: server, database, login and password (each encrypted
    ''' with EvvaNex.Encryption), the company and account, or a Message when sign-in fails (with
    ''' HasMultipleDB, the Message lists the account's data files as XML).
    ''' </summary>
    <System.SerializableAttribute(),
     XmlTypeAttribute([Namespace]:=AOEOOHostWebServices.HostNamespace)>
    Partial Public Class AOEOConnection
        Public Property Message As String
        Public Property Server As String
        Public Property DbFile As String
        Public Property DBUserID As String
        Public Property DBPassword As String
        Public Property CompanyName As String
        Public Property AccountID As String
        Public Property HasMultipleDB As Boolean
    End Class
End Namespace
