Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Starts the SQL Server stand-in with a new company database (CreateTables + MasterRows, then the
''' company row and the Admin user the Admin app's frmNewdatabase makes) and xsp4 serving 001 twice:
''' at / with Setting/AO2015Setting.ini written the way the Admin app writes it, and at /fresh with
''' no settings yet. Each app folder is a temp folder linking 001's files. Stops both at the end.
''' </summary>
Public Class WebAppFixture
    Implements IDisposable

    Public AdminID As Guid
    Public ReadOnly BaseUrl As String
    Private ReadOnly _sql As Process
    Private ReadOnly _xsp As Process

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim work As String = Path.Combine(Path.GetTempPath(), "archioffice_" & Guid.NewGuid().ToString("N"))
        Dim data As String = Path.Combine(work, "data")
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        For Each script In {"AO2015_CreateTables.sql", "AO2015_MasterRows.sql"}
            RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load AOTest '{Path.Combine(scripts, script)}'")
        Next
        Dim sqlPort As Integer = FreePort()
        _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {sqlPort} --data '{data}'", "listening on")
        Seed($"Data Source=127.0.0.1,{sqlPort};Initial Catalog=AOTest;User ID=sa;Password=sa")

        Dim app As String = LinkApp(root, Path.Combine(work, "app"))
        Dim fresh As String = LinkApp(root, Path.Combine(work, "fresh"))
        Directory.CreateDirectory(Path.Combine(app, "Setting"))
        File.WriteAllText(Path.Combine(app, "Setting/AO2015Setting.ini"), String.Join(vbLf,
            "[APPSETTINGS]", "BQAPPMODE=Exists", "DataProvider=SQL", $"ServerName=127.0.0.1,{sqlPort}",
            "InitialCatalog=AOTest", "UID=sa", "PWD=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("sa"), "UseWinAuth=0",
            "ProdCode=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("AO2015")) & vbLf)

        Dim webPort As Integer = FreePort()
        _xsp = StartUntil(root, $"source stubs/env.sh && exec bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port {webPort} --nonstop --applications /:{app},/fresh:{fresh}", "Listening on port")
        BaseUrl = $"http://127.0.0.1:{webPort}/"
    End Sub

    ''' <summary>The company and Admin user (as the Admin app makes them) and this user's day.</summary>
    Private Sub Seed(ByVal connectionString As String)
        Dim otherUser As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        Dim contact As Guid = Guid.NewGuid(), other As Guid = Guid.NewGuid()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The Admin user as frmNewdatabase makes it when the master rows bring none; its
            ' privileges and the locale row are what the master rows are to bring (requested).
            Using cmd As New SqlCommand("INSERT INTO user_table (user_id, user_logon, user_password, is_active, status, is_licensed, ol_client_id) SELECT NEWID(), 'Admin', 'Admin', 1, 'Active', 1, 1 WHERE NOT EXISTS (SELECT 1 FROM user_table)", cn)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "SELECT user_id FROM user_table WHERE user_logon = 'Admin'"
                AdminID = CType(cmd.ExecuteScalar(), Guid)
            End Using
            For Each statement In {
                "INSERT INTO ol_client (id, company_name, ol_client_id, eo_version) VALUES (NEWID(), 'Harbor Architects', 1, 0)",
                "INSERT INTO preferences_locale (preferences_locale_id, currency_locale, date_format, time_format, ol_client_id) SELECT NEWID(), 'en_US', 'MM/DD/YYYY', 'hh:mm tt', 1 WHERE NOT EXISTS (SELECT 1 FROM preferences_locale)",
                "INSERT INTO user_security_privilege (user_security_privilege_id, security_privilege_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), security_privilege_id, @admin, 1, 1 FROM security_privilege WHERE NOT EXISTS (SELECT 1 FROM user_security_privilege WHERE user_id = @admin)",
                "INSERT INTO project (project_id, project_number, project_name, status, folder, ol_client_id) VALUES (@project, 'P-1001', 'Harbor Library', 'Active', 'P-1001', 1)",
                "INSERT INTO project_member (project_member_id, project_id, user_id, flag_active, ol_client_id) VALUES (NEWID(), @project, @admin, 1, 1)",
                "INSERT INTO time_expense (time_expense_id, project_id, user_id, slip_date, slip_type_id, hours, total, ol_client_id) VALUES (NEWID(), @project, @admin, @today, 1, 3.5, 350, 1)",
                "INSERT INTO event (name, project_id, event_type_id, event_date, flag_progress_done, ol_client_id) VALUES ('Send drawings', @project, '00000002-0000-0000-0000-000000000000', @today, 0, 1)",
                "INSERT INTO event (name, project_id, event_type_id, event_date, start_datetime, ol_client_id) VALUES ('Site visit', @project, '00000003-0000-0000-0000-000000000000', @today, @ten, 1)",
                "INSERT INTO event_attendee (event_attendee_id, event_id, user_id) SELECT NEWID(), event_id, @admin FROM event",
                "INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@contact, 'Dana Client', 'Client Corp')",
                "INSERT INTO user_contact (user_contact_id, contact_id, user_id) VALUES (NEWID(), @contact, @admin)",
                "INSERT INTO contact (contact_id, contact_name, company_name) VALUES (@other, 'Olive Other', 'Other Corp')",
                "INSERT INTO user_contact (user_contact_id, contact_id, user_id) VALUES (NEWID(), @other, @otherUser)"}
                Using cmd As New SqlCommand(statement, cn)
                    cmd.Parameters.AddWithValue("@admin", AdminID)
                    cmd.Parameters.AddWithValue("@otherUser", otherUser)
                    cmd.Parameters.AddWithValue("@project", project)
                    cmd.Parameters.AddWithValue("@contact", contact)
                    cmd.Parameters.AddWithValue("@other", other)
                    cmd.Parameters.AddWithValue("@today", DateTime.Today)
                    cmd.Parameters.AddWithValue("@ten", DateTime.Today.AddHours(10))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>A folder that serves 001's files (markup, Web.config, bin) with its own Setting folder.</summary>
    Private Shared Function LinkApp(ByVal root As String, ByVal folder As String) As String
        Directory.CreateDirectory(folder)
        Dim src As String = Path.Combine(root, "001_ArchiOffice/src")
        For Each entry In Directory.GetFileSystemEntries(src)
            Dim name As String = Path.GetFileName(entry)
            If name <> "Setting" AndAlso name <> "obj" Then RunToEnd(root, $"ln -s '{entry}' '{Path.Combine(folder, name)}'")
        Next
        Return folder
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

''' <summary>One browser session: keeps its cookies, follows no redirects, posts a page's form back.</summary>
Public Class Browser
    Private ReadOnly _base As String
    Private ReadOnly _cookies As New CookieContainer()
    Public Status As Integer
    Public Location As String
    Public ContentType As String
    Public Html As String

    Public Sub New(ByVal f As WebAppFixture)
        _base = f.BaseUrl
    End Sub

    Public Function [Get](ByVal pathAndQuery As String) As Browser
        Return Send(CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest), Nothing)
    End Function

    ''' <summary>Posts the last page's hidden fields (view state) with the given fields back to pathAndQuery.</summary>
    Public Function Post(ByVal pathAndQuery As String, ParamArray fields As String()) As Browser
        Dim body As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""\1"" value=""([^""]*)""")
            body.Add(m.Groups(1).Value & "=" & Uri.EscapeDataString(Web.HttpUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        For Each field In fields
            Dim i As Integer = field.IndexOf("="c)
            body.Add(field.Substring(0, i) & "=" & Uri.EscapeDataString(field.Substring(i + 1)))
        Next
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Return Send(req, Text.Encoding.UTF8.GetBytes(String.Join("&", body)))
    End Function

    ''' <summary>Logs in on /Default.aspx the way the login form posts (the OK image button).</summary>
    Public Function Login(ByVal user As String, ByVal password As String) As Browser
        [Get]("Default.aspx")
        Return Post("Default.aspx", "txtUserName=" & user, "txtPassword=" & password, "ibOk.x=5", "ibOk.y=5")
    End Function

    Private Function Send(ByVal req As HttpWebRequest, ByVal body As Byte()) As Browser
        req.AllowAutoRedirect = False
        req.CookieContainer = _cookies
        If body IsNot Nothing Then
            Using s = req.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using reader As New StreamReader(resp.GetResponseStream())
                Status = CInt(resp.StatusCode)
                Location = resp.Headers("Location")
                ContentType = resp.ContentType
                Html = reader.ReadToEnd()
            End Using
        End Using
        Return Me
    End Function
End Class

<CollectionDefinition("WebApp")>
Public Class WebAppCollection
    Implements ICollectionFixture(Of WebAppFixture)
End Class
