Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in with a new database (CreateTables + MasterRows, then one client, a
''' user allowed every privilege and the master rows' reports, a second report, two projects with
''' an invoice each and the mail settings), an SMTP server that prints what it receives
''' (Python's smtpd DebuggingServer) and xsp4 serving 002's src folder as /ReportCenter. Stops them at the end.
''' </summary>
Public Class ReportCenterFixture
    Implements IDisposable

    ''' <summary>
    ''' A new id per fixture. It is the tester user's id in the database, and tests use it when they
    ''' grant that user further reports.
    ''' </summary>
    Public ReadOnly UserID As Guid = Guid.NewGuid()
    ' The master rows' report category, its "Project List" report and the "Invoice Type A" template.
    Public Shared ReadOnly CategoryID As New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01")
    Public Shared ReadOnly ProjectListID As New Guid("00000002-0000-0000-0000-000000000000")
    Public Shared ReadOnly TemplateID As New Guid("c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03")
    ''' <summary>
    ''' Ends in a slash. Browser resolves relative paths such as "Default.aspx" against it, and
    ''' without the slash the last segment "ReportCenter" would be replaced, giving /Default.aspx.
    ''' </summary>
    Public ReadOnly BaseUrl As String
    Public ReadOnly ConnectionString As String
    Public ReadOnly SrcDir As String
    Private ReadOnly _sql As Process
    Private ReadOnly _xsp As Process
    Private ReadOnly _smtp As Process
    ''' <summary>
    ''' A temp folder per fixture that holds the database files and xsp4's TMPDIR. Dispose deletes
    ''' it.
    ''' </summary>
    Private ReadOnly _data As String
    ''' <summary>
    ''' Filled from the SMTP process's output on a background thread and read by Mail. Both sides
    ''' lock on it.
    ''' </summary>
    Private ReadOnly _mail As New System.Text.StringBuilder()

    ''' <summary>
    ''' The order matters. The scripts load before the database server starts, the rows go in only
    ''' after it listens, the SMTP port must be known before its AOSTable row is written, and the
    ''' web server starts last.
    ''' </summary>
    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        ' Walks up from the test binaries' folder to the folder holding Directory.Build.props. The
        ' trailing "/" is trimmed so GetDirectoryName drops a whole folder rather than only the
        ' separator.
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        ' A new folder name per fixture, so two runs never share database files.
        Dim data As String = Path.Combine(Path.GetTempPath(), "lorlenia_" & Guid.NewGuid().ToString("N"))
        _data = data
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        ' CreateTables runs before MasterRows because the master rows need the tables to exist.
        ' Each script is loaded into the RCTest catalog.
        For Each script In {"AO2015_CreateTables.sql", "AO2015_MasterRows.sql"}
            RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load RCTest '{Path.Combine(scripts, script)}'")
        Next
        Dim sqlPort As Integer = FreePort()
        ' exec replaces the bash shell with the server, so the process Kill reaches in Dispose is
        ' the server itself.
        _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {sqlPort} --data '{data}'", "listening on")
        ' "host,port" is SqlClient's Data Source form for a TCP port.
        ConnectionString = $"Data Source=127.0.0.1,{sqlPort};Initial Catalog=RCTest;User ID=sa;Password=sa"
        Dim smtpPort As Integer = FreePort()
        ' -u keeps Python's output unbuffered, so each printed line reaches the handler as soon as
        ' it is written. DebuggingServer prints every message it receives and delivers none.
        _smtp = NewBash(root, $"exec python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:{smtpPort}")
        AddHandler _smtp.OutputDataReceived, Sub(o, e)
                                                  ' A Nothing line marks the end of the stream and is
                                                  ' not stored.
                                                  If e.Data Is Nothing Then Return
                                                  SyncLock _mail
                                                      _mail.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        _smtp.BeginOutputReadLine()
        _smtp.BeginErrorReadLine()
        ' The mail settings written below point at this port, so the server must already be
        ' listening before any test sends mail.
        WaitForPort(smtpPort)
        Dim group As Guid = Guid.NewGuid()
        Dim harbor As Guid = Guid.NewGuid(), dockside As Guid = Guid.NewGuid()
        Dim wip As New Guid("00000000-0000-0000-0000-0000000000d2")
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            ' The statements run in list order. The user needs its security group first, and the
            ' invoice_options rows are copied from every invoice, so they come after both invoice
            ' rows.
            For Each statement In {
                "INSERT INTO ol_client (id, company_name) VALUES (1, 'Harbor Architects')",
                "INSERT INTO preferences_locale (preferences_locale_id, currency_locale, date_format, time_format, ol_client_id) VALUES (NEWID(), 'en_US', 'MM/DD/YYYY', 'hh:mm tt', 1)",
                "INSERT INTO security_group (security_group_id, ol_client_id, name) VALUES (@group, 1, 'Staff')",
                "INSERT INTO user_table (user_id, user_logon, clc_user_name, user_password, status, is_licensed, ol_client_id, security_group_id) VALUES (@u, 'tester', 'Tess Tester', 'secret', 'Active', 1, 1, @group)",
                "INSERT INTO user_security_privilege (user_security_privilege_id, security_privilege_id, is_allowed, user_id, ol_client_id) SELECT NEWID(), security_privilege_id, 1, @u, 1 FROM security_privilege",
                "INSERT INTO report (report_id, parent_id, name, title, sort_order, flag_system, IsCustom, base_table_name, ol_client_id, sql_query) VALUES (@wip, @category, 'WIP Reconciliation', 'WIP Reconciliation', 2, 1, 0, 'invoice', 1, 'SELECT invoice_number AS INVNO, project_number AS PROJNO FROM invoice')",
                "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) VALUES (NEWID(), @list, @u, 1, 1)",
                "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) VALUES (NEWID(), @wip, @u, 1, 1)",
                "INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@harbor, 'P-100', 'Harbor Library', 'Active', 1)",
                "INSERT INTO project (project_id, project_number, project_name, status, ol_client_id) VALUES (@dockside, 'P-200', 'Dockside Lofts', 'Active', 1)",
                "INSERT INTO invoice (invoice_id, invoice_number, project_id, project_number, ol_client_id, flag_draft, flag_finalized, is_legacy_invoice) VALUES (NEWID(), '1001', @harbor, 'P-100', 1, 0, 1, 0)",
                "INSERT INTO invoice (invoice_id, invoice_number, project_id, project_number, ol_client_id, flag_draft, flag_finalized, is_legacy_invoice) VALUES (NEWID(), '1002', @dockside, 'P-200', 1, 0, 1, 0)",
                "INSERT INTO invoice_options (invoice_options_id, invoice_id, project_id, invoice_output, invoice_report, flag_include_statement, ol_client_id) SELECT NEWID(), invoice_id, project_id, 0, @template, 0, 1 FROM invoice",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTPOUTGOINGMAILSERVER', '127.0.0.1')",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTPPORTNO', @smtpPort)",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTPDELIVERYMETHOD', '1')",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTPUSESSL', 'False')",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('SMTP_EMAIL_FROM', 'reports@harbor.test')"}
                Using cmd As New SqlCommand(statement, cn)
                    ' Each statement is given only the parameters its text names, because the
                    ' statements use different subsets of them.
                    For Each p In {("@u", UserID), ("@group", group), ("@category", CategoryID), ("@list", ProjectListID), ("@wip", wip), ("@harbor", harbor), ("@dockside", dockside), ("@template", TemplateID)}
                        If statement.Contains(p.Item1) Then cmd.Parameters.AddWithValue(p.Item1, p.Item2)
                    Next
                    ' Stored as text, like the other AOSTable values.
                    If statement.Contains("@smtpPort") Then cmd.Parameters.AddWithValue("@smtpPort", smtpPort.ToString())
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        SrcDir = Path.Combine(root, "002_LorleNia/src")
        ' Exports of earlier runs would answer for a run that wrote none.
        If Directory.Exists(Path.Combine(SrcDir, "ReportExport")) Then Directory.Delete(Path.Combine(SrcDir, "ReportExport"), True)
        Dim webPort As Integer = FreePort()
        ' Created before xsp4 starts, because its TMPDIR points into this folder.
        Directory.CreateDirectory(Path.Combine(data, "tmp"))
        ' Its own TMPDIR: xsp4 compiles the pages under the temp folder, per application path, and another
        ' xsp4 serving the same folder (start.sh, another test run) would replace those assemblies.
        _xsp = StartUntil(root, $"source stubs/env.sh && TMPDIR='{Path.Combine(data, "tmp")}' exec bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port {webPort} --nonstop --applications /ReportCenter:{Path.Combine(root, "002_LorleNia/src")}", "Listening on port")
        BaseUrl = $"http://127.0.0.1:{webPort}/ReportCenter/"
    End Sub

    ''' <summary>The launch query the calling application builds (001 mdlReports): the connection and user, encrypted.</summary>
    Public Function LaunchQuery(ByVal loadApp As String, ByVal userID As String) As String
        ' The info string starts with "&" so it reads as further query fields. The connection
        ' string is encrypted and URL-encoded inside it, and then the whole string is encrypted
        ' and encoded once more.
        Dim info As String = "&DBConString=" & Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(ConnectionString)) & "&UserID=" & userID & "&PFFullName=Enterprise&DBEMsg=&PMode=ArchiOffice"
        Return "?LoadApp=" & loadApp & "&ReportCenterConfigInfo=" & Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(info))
    End Function

    ''' <summary>A browser started as the calling application starts the Report Center (LoadApp, encrypted config and report info).</summary>
    Public Function Launch(ByVal loadApp As String, Optional ByVal reportInfo As String = Nothing) As Browser
        ' The first GET must answer with a 302. Follow then GETs its Location in the same Browser,
        ' so the session cookie set by the first answer is sent with the second request.
        Dim b As New Browser(BaseUrl)
        b.Get("Default.aspx" & LaunchQuery(loadApp, UserID.ToString()) & If(reportInfo Is Nothing, "", "&ReportCenterReportInfo=" & Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(reportInfo))))
        Assert.True(b.Status = 302, b.Body)
        Return b.Follow()
    End Function

    ''' <summary>What the SMTP server has printed of the mail it received so far.</summary>
    Public ReadOnly Property Mail As String
        Get
            ' Locks on the same builder the output handler appends to, so a line is never read
            ' while half written.
            SyncLock _mail
                Return _mail.ToString()
            End SyncLock
        End Get
    End Property

    ''' <summary>The SMTP server's output once a whole message holding marker has arrived (5 s at most).</summary>
    Public Function MailWith(ByVal marker As String) As String
        ' Polls up to 50 times at 100 ms, about 5 s in all. It stops once "END MESSAGE" follows
        ' the marker's first occurrence. On timeout it returns the last text anyway, so the
        ' caller's assertion fails and shows that text.
        Dim text As String = Mail
        For i = 1 To 50
            ' IndexOf gives -1 when "END MESSAGE" is missing, which fails the "> 0" test and keeps
            ' the loop polling.
            If text.Contains(marker) AndAlso text.IndexOf("END MESSAGE", text.IndexOf(marker)) > 0 Then Exit For
            Threading.Thread.Sleep(100)
            text = Mail
        Next
        Return text
    End Function

    ''' <summary>GETs a page without following redirects; gives the status, Location and body.</summary>
    Public Function GetPage(ByVal pathAndQuery As String, Optional ByVal cookies As CookieContainer = Nothing) As (Status As Integer, Location As String, Body As String)
        Dim req = CType(WebRequest.Create(BaseUrl & pathAndQuery), HttpWebRequest)
        req.AllowAutoRedirect = False
        ' Uses a new container unless one is passed, so the request carries no session cookies by
        ' default.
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

    ''' <summary>
    ''' Tries up to 100 times at 100 ms, about 10 s. The first connection that succeeds shows
    ''' something is listening, and the client is closed at once.
    ''' </summary>
    Private Shared Sub WaitForPort(ByVal port As Integer)
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New Exception("Nothing listens on port " & port)
    End Sub

    ''' <summary>
    ''' Kills the web server, then the database server, then the SMTP server. A Kill that fails, for
    ''' example because the process exited after the HasExited check, is ignored.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {_xsp, _sql, _smtp}
            Try
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Catch
            End Try
        Next
        ' A folder that is already gone raises DirectoryNotFoundException, which is an IOException
        ' and so is ignored as well.
        For Each folder In {Path.Combine(SrcDir, "ReportExport"), _data}
            Try
                Directory.Delete(folder, True)
            Catch ex As IOException
            End Try
        Next
    End Sub
End Class

''' <summary>
''' Tests that name the "ReportCenter" collection share one fixture instance, so the processes start
''' once and all those tests share one database.
''' </summary>
<CollectionDefinition("ReportCenter")>
Public Class ReportCenterCollection
    Implements ICollectionFixture(Of ReportCenterFixture)
End Class
