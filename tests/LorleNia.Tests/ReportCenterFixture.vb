Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in with a new database (CreateTables + MasterRows, one client, its
''' locale preferences and one user) and xsp4 serving 002's src folder as /ReportCenter. Stops both at the end.
''' </summary>
Public Class ReportCenterFixture
    Implements IDisposable

    Public ReadOnly UserID As Guid = Guid.NewGuid()
    Public ReadOnly BaseUrl As String
    Public ReadOnly ConnectionString As String
    Private ReadOnly _sql As Process
    Private ReadOnly _xsp As Process

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim data As String = Path.Combine(Path.GetTempPath(), "lorlenia_" & Guid.NewGuid().ToString("N"))
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        For Each script In {"AO2015_CreateTables.sql", "AO2015_MasterRows.sql"}
            RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load RCTest '{Path.Combine(scripts, script)}'")
        Next
        Dim sqlPort As Integer = FreePort()
        _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {sqlPort} --data '{data}'", "listening on")
        ConnectionString = $"Data Source=127.0.0.1,{sqlPort};Initial Catalog=RCTest;User ID=sa;Password=sa"
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            For Each statement In {
                "INSERT INTO ol_client (id, company_name) VALUES (1, 'Harbor Architects')",
                "INSERT INTO preferences_locale (preferences_locale_id, currency_locale, date_format, time_format, ol_client_id) VALUES (NEWID(), 'en_US', 'MM/DD/YYYY', 'hh:mm tt', 1)",
                "INSERT INTO user_table (user_id, user_logon, clc_user_name, user_password, status, is_licensed, ol_client_id) VALUES (@u, 'tester', 'Tess Tester', 'secret', 'Active', 1, 1)"}
                Using cmd As New SqlCommand(statement, cn)
                    cmd.Parameters.AddWithValue("@u", UserID)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim webPort As Integer = FreePort()
        _xsp = StartUntil(root, $"source stubs/env.sh && exec bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port {webPort} --nonstop --applications /ReportCenter:{Path.Combine(root, "002_LorleNia/src")}", "Listening on port")
        BaseUrl = $"http://127.0.0.1:{webPort}/ReportCenter/"
    End Sub

    ''' <summary>The launch query the calling application builds (001 mdlReports): the connection and user, encrypted.</summary>
    Public Function LaunchQuery(ByVal loadApp As String, ByVal userID As String) As String
        Dim info As String = "&DBConString=" & Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(ConnectionString)) & "&UserID=" & userID & "&PFFullName=Enterprise&DBEMsg=&PMode=ArchiOffice"
        Return "?LoadApp=" & loadApp & "&ReportCenterConfigInfo=" & Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(info))
    End Function

    ''' <summary>GETs a page without following redirects; gives the status, Location and body.</summary>
    Public Function GetPage(ByVal pathAndQuery As String, Optional ByVal cookies As CookieContainer = Nothing) As (Status As Integer, Location As String, Body As String)
        Dim req = CType(WebRequest.Create(BaseUrl & pathAndQuery), HttpWebRequest)
        req.AllowAutoRedirect = False
        req.CookieContainer = If(cookies, New CookieContainer())
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using reader As New StreamReader(resp.GetResponseStream())
                Return (CInt(resp.StatusCode), resp.Headers("Location"), reader.ReadToEnd())
            End Using
        End Using
    End Function

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Private Shared Function NewBash(ByVal dir As String, ByVal command As String) As Process
        Dim psi As New ProcessStartInfo("bash", "-c """ & command.Replace("""", "\""") & """") With {
            .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Return Process.Start(psi)
    End Function

    Private Shared Sub RunToEnd(ByVal dir As String, ByVal command As String)
        Using p As Process = NewBash(dir, command)
            Dim errText = p.StandardError.ReadToEndAsync()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(command & " failed: " & errText.Result)
        End Using
    End Sub

    Private Shared Function StartUntil(ByVal dir As String, ByVal command As String, ByVal readyText As String) As Process
        Dim p As Process = NewBash(dir, command)
        Dim ready As New System.Threading.ManualResetEventSlim()
        AddHandler p.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains(readyText) Then ready.Set()
        AddHandler p.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains(readyText) Then ready.Set()
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()
        If Not ready.Wait(TimeSpan.FromMinutes(3)) Then
            p.Kill()
            Throw New Exception(command & " did not start")
        End If
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {_xsp, _sql}
            Try
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Catch
            End Try
        Next
    End Sub
End Class

<CollectionDefinition("ReportCenter")>
Public Class ReportCenterCollection
    Implements ICollectionFixture(Of ReportCenterFixture)
End Class
