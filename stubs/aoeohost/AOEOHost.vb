' Stand-in for the online host sign-in service that 005's AOEOOHostWebServices proxy calls
' (DBConnect, GetConnection, GetAccountDetailID). The real service cannot be had; this one answers
' from a plain accounts file (appSetting AccountsFile, see accounts.txt for its fields) and hands
' out the data file's server, database, login and password encrypted as 005 decrypts them.
Imports System.IO
Imports System.Web.Services
Imports System.Xml.Serialization

<WebService([Namespace]:="http://aoeohost/")>
<WebServiceBinding(Name:="AOEOOHostWebServicesSoap", [Namespace]:="http://aoeohost/")>
Public Class AOEOHost
    Inherits WebService

    ''' <summary>One line of the accounts file.</summary>
    Private Class Account
        Public Email, Password, AccountID, CompanyName, AccountDetailID, DataFileID, DataFileName, Server, Database, DBUser, DBPassword As String
    End Class

    Private Function ReadAccounts() As List(Of Account)
        Dim sFile As String = System.Configuration.ConfigurationManager.AppSettings("AccountsFile")
        If Not Path.IsPathRooted(sFile) Then sFile = Path.Combine(Server.MapPath("~"), sFile)
        Dim accounts As New List(Of Account)
        For Each sLine As String In File.ReadAllLines(sFile)
            If sLine.Trim() = "" OrElse sLine.TrimStart().StartsWith("#") Then Continue For
            Dim f() As String = sLine.Split("|"c)
            If f.Length < 11 Then Continue For
            accounts.Add(New Account With {.Email = f(0).Trim(), .Password = f(1), .AccountID = f(2).Trim(), .CompanyName = f(3).Trim(),
                         .AccountDetailID = f(4).Trim(), .DataFileID = f(5).Trim(), .DataFileName = f(6).Trim(), .Server = f(7).Trim(),
                         .Database = f(8).Trim(), .DBUser = f(9).Trim(), .DBPassword = f(10)})
        Next
        Return accounts
    End Function

    Private Shared Function ToConnection(ByVal a As Account) As AOEOConnection
        Return New AOEOConnection With {.Message = String.Empty, .Server = EvvaNex.Encryption.EncryptData(a.Server),
            .DbFile = EvvaNex.Encryption.EncryptData(a.Database), .DBUserID = EvvaNex.Encryption.EncryptData(a.DBUser),
            .DBPassword = EvvaNex.Encryption.EncryptData(a.DBPassword), .CompanyName = a.CompanyName, .AccountID = a.AccountID}
    End Function

    ''' <summary>
    ''' Signs in by e-mail and password: the data file, or with several the list of them (table WS:
    ''' DataFileID, DataFileName) as XML in Message with HasMultipleDB; else a Message.
    ''' </summary>
    <WebMethod()>
    Public Function DBConnect(ByVal strEmail As String, ByVal strPassword As String, ByVal blnIsTrial As Boolean) As AOEOConnection
        Dim found = ReadAccounts().Where(Function(a) String.Equals(a.Email, strEmail, StringComparison.OrdinalIgnoreCase) AndAlso a.Password = strPassword).ToList()
        If found.Count = 0 Then Return New AOEOConnection With {.Message = "Invalid Email or Password"}
        If found.Count = 1 Then Return ToConnection(found(0))
        Dim ds As New DataSet
        Dim ws As DataTable = ds.Tables.Add("WS")
        ws.Columns.Add("DataFileID")
        ws.Columns.Add("DataFileName")
        For Each a In found
            ws.Rows.Add(a.DataFileID, a.DataFileName)
        Next
        Return New AOEOConnection With {.Message = ds.GetXml(), .HasMultipleDB = True}
    End Function

    ''' <summary>The data file with the given ID, or a Message.</summary>
    <WebMethod()>
    Public Function GetConnection(ByVal strDataFileID As String) As AOEOConnection
        Dim a = ReadAccounts().FirstOrDefault(Function(x) x.DataFileID = strDataFileID)
        If a Is Nothing Then Return New AOEOConnection With {.Message = "Data file not found"}
        Return ToConnection(a)
    End Function

    ''' <summary>The account detail ID of a user of an account; "" when there is none.</summary>
    <WebMethod()>
    Public Function GetAccountDetailID(ByVal strEmail As String, ByVal strCompanyName As String, ByVal strAccountID As String) As String
        Dim a = ReadAccounts().FirstOrDefault(Function(x) String.Equals(x.Email, strEmail, StringComparison.OrdinalIgnoreCase) AndAlso
                                                 x.CompanyName = strCompanyName AndAlso x.AccountID = strAccountID)
        Return If(a Is Nothing, String.Empty, a.AccountDetailID)
    End Function
End Class

''' <summary>A data file as the proxy reads it (005 AOEOOHostWebServices.AOEOConnection).</summary>
<XmlType([Namespace]:="http://aoeohost/")>
Public Class AOEOConnection
    Public Property Message As String
    Public Property Server As String
    Public Property DbFile As String
    Public Property DBUserID As String
    Public Property DBPassword As String
    Public Property CompanyName As String
    Public Property AccountID As String
    Public Property HasMultipleDB As Boolean
End Class
