Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Starts the SQL Server stand-in with a new company database (CreateTables + MasterRows, then the
''' company row the Admin app's open makes: as the README's first run leaves it) and xsp4 serving 001 twice:
''' at / with Setting/AO2015Setting.ini written the way the Admin app writes it, and at /fresh with
''' no settings yet. Each app folder is a temp folder linking 001's files. Stops both at the end.
''' What both print goes to xsp4.log and sqlserver.log in LogFolder.
''' </summary>
Public Class WebAppFixture
    Implements IDisposable

    Public AdminID As Guid
    Public ReadOnly ConnectionString As String
    Public ReadOnly BaseUrl As String
    ''' <summary>The temp folder holding xsp4.log and sqlserver.log.</summary>
    Public ReadOnly LogFolder As String
    ''' <summary>The sessions Browser.Login(user, password, share) keeps logged in, by share name:
    ''' the cookies and the login's answer (status, location, page).</summary>
    Friend ReadOnly SharedLogins As New Dictionary(Of String, Tuple(Of CookieContainer, Integer, String, String))
    Private ReadOnly _sql As Process
    Private ReadOnly _xsp As Process

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim work As String = Path.Combine(Path.GetTempPath(), "archioffice_" & Guid.NewGuid().ToString("N"))
        Dim data As String = Path.Combine(work, "data")
        LogFolder = work
        Directory.CreateDirectory(work)
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        For Each script In {"AO2015_CreateTables.sql", "AO2015_MasterRows.sql"}
            RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load AOTest '{Path.Combine(scripts, script)}'")
        Next
        Dim sqlPort As Integer = FreePort()
        _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {sqlPort} --data '{data}'", "listening on", Path.Combine(work, "sqlserver.log"))
        ConnectionString = $"Data Source=127.0.0.1,{sqlPort};Initial Catalog=AOTest;User ID=sa;Password=sa"
        Seed(ConnectionString)

        Dim app As String = LinkApp(root, Path.Combine(work, "app"))
        Dim fresh As String = LinkApp(root, Path.Combine(work, "fresh"))
        Directory.CreateDirectory(Path.Combine(app, "Setting"))
        File.WriteAllText(Path.Combine(app, "Setting/AO2015Setting.ini"), String.Join(vbLf,
            "[APPSETTINGS]", "BQAPPMODE=Exists", "DataProvider=SQL", $"ServerName=127.0.0.1,{sqlPort}",
            "InitialCatalog=AOTest", "UID=sa", "PWD=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("sa"), "UseWinAuth=0",
            "ProdCode=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("AO2015")) & vbLf)

        ' 010 as start.sh mounts it (its schema script two folders above it); xsp4 loads it only when asked.
        Dim site As String = Path.Combine(work, "site")
        Directory.CreateDirectory(Path.Combine(site, "Web"))
        RunToEnd(root, $"ln -s '{Path.Combine(root, "006_ArchiOfficeAdmin/src")}' '{Path.Combine(site, "Admin")}'")
        RunToEnd(root, $"ln -s '{Path.Combine(root, "010_AOArchiveRestoreAPI/src")}' '{Path.Combine(site, "Web/AOArchiveRestoreAPI")}'")

        Dim webPort As Integer = FreePort()
        _xsp = StartUntil(root, $"source stubs/env.sh && exec bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port {webPort} --nonstop --applications /:{app},/fresh:{fresh},/AOArchiveRestoreAPI:{site}/Web/AOArchiveRestoreAPI", "Listening on port", Path.Combine(work, "xsp4.log"))
        BaseUrl = $"http://127.0.0.1:{webPort}/"
    End Sub

    ''' <summary>The first value a query answers in the test database (parameters @p0, @p1, ...).</summary>
    Public Function Scalar(ByVal sql As String, ParamArray values As Object()) As Object
        Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs work as a page of the program does: the session's connection (cnGlobal) is one to the test database.</summary>
    Public Function InSession(Of T)(ByVal work As Func(Of T)) As T
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Web.HttpContext.Current = New Web.HttpContext(New Web.HttpRequest("", "http://localhost/", ""), New Web.HttpResponse(New IO.StringWriter()))
            Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(Web.HttpContext.Current, New Web.SessionState.HttpSessionStateContainer("s", New Web.SessionState.SessionStateItemCollection(), New Web.HttpStaticObjectsCollection(), 20, True, Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
            Web.HttpContext.Current.Session("cnGlobal") = cn
            Try
                Return work()
            Finally
                Web.HttpContext.Current = Nothing
            End Try
        End Using
    End Function

    ''' <summary>Sets one of the Admin user's rights (a login made after it reads it).</summary>
    Public Sub SetAdminRight(ByVal category As String, ByVal code As String, ByVal allowed As Integer)
        Scalar("UPDATE user_security_privilege SET is_allowed = @p3 WHERE user_id = @p0 AND security_privilege_id IN (SELECT sp.security_privilege_id FROM security_privilege sp " &
                  "INNER JOIN security_privilege_category c ON c.security_privilege_category_id = sp.security_privilege_category_id WHERE c.name = @p1 AND sp.code = @p2)", AdminID, category, code, allowed)
    End Sub

    ''' <summary>The company row (as the Admin app's open makes it) and the Admin user's day: the
    ''' database starts as the README's first run leaves it.</summary>
    Private Sub Seed(ByVal connectionString As String)
        Dim otherUser As Guid = Guid.NewGuid(), project As Guid = Guid.NewGuid()
        Dim contact As Guid = Guid.NewGuid(), other As Guid = Guid.NewGuid()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The Admin user the master rows bring.
            Using cmd As New SqlCommand("SELECT user_id FROM user_table WHERE user_logon = 'Admin'", cn)
                AdminID = CType(cmd.ExecuteScalar(), Guid)
            End Using
            For Each statement In {
                "INSERT INTO ol_client (id, company_name, ol_client_id, eo_version) VALUES (NEWID(), 'Harbor Architects', 1, 0)",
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

    Private Shared Function StartUntil(ByVal dir As String, ByVal command As String, ByVal readyText As String, ByVal logFile As String) As Process
        Dim p As Process = NewBash(dir, command)
        Dim ready As New System.Threading.ManualResetEventSlim()
        Dim log As TextWriter = TextWriter.Synchronized(New StreamWriter(logFile, True) With {.AutoFlush = True})
        Dim onLine As DataReceivedEventHandler = Sub(s, e)
                                                     If e.Data Is Nothing Then Return
                                                     log.WriteLine(e.Data)
                                                     If e.Data.Contains(readyText) Then ready.Set()
                                                 End Sub
        AddHandler p.OutputDataReceived, onLine
        AddHandler p.ErrorDataReceived, onLine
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
    Private ReadOnly _f As WebAppFixture
    Private ReadOnly _base As String
    Private _cookies As New CookieContainer()
    Public Status As Integer
    Public Location As String
    Public ContentType As String
    Public Html As String
    ''' <summary>The User-Agent header sent, as a browser sends one (none when not set).</summary>
    Public UserAgent As String

    Public Sub New(ByVal f As WebAppFixture)
        _f = f
        _base = f.BaseUrl
    End Sub

    Public Function [Get](ByVal pathAndQuery As String) As Browser
        Return Send(CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest), Nothing)
    End Function

    ''' <summary>Posts the last page's hidden fields (view state) with the given fields back to pathAndQuery.</summary>
    Public Function Post(ByVal pathAndQuery As String, ParamArray fields As String()) As Browser
        Dim body As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""\1"" value=""([^""]*)""")
            If fields.Any(Function(x) x.StartsWith(m.Groups(1).Value & "=")) Then Continue For ' given: __EVENTTARGET
            body.Add(m.Groups(1).Value & "=" & Net.WebUtility.UrlEncode(Web.HttpUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        For Each field In fields
            Dim i As Integer = field.IndexOf("="c)
            body.Add(field.Substring(0, i) & "=" & Net.WebUtility.UrlEncode(field.Substring(i + 1)))
        Next
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Return Send(req, Text.Encoding.UTF8.GetBytes(String.Join("&", body)))
    End Function

    ''' <summary>Posts the last page's hidden fields with the given ones as an update panel's partial
    ''' postback does (the X-MicrosoftAjax header); Html is then the panel's delta.</summary>
    Public Function PostAsync(ByVal pathAndQuery As String, ParamArray fields As String()) As Browser
        Dim body As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""\1"" value=""([^""]*)""")
            If fields.Any(Function(x) x.StartsWith(m.Groups(1).Value & "=")) Then Continue For
            body.Add(m.Groups(1).Value & "=" & Net.WebUtility.UrlEncode(Web.HttpUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        body.AddRange(fields.Select(Function(f) f.Substring(0, f.IndexOf("="c)) & "=" & Net.WebUtility.UrlEncode(f.Substring(f.IndexOf("="c) + 1))))
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        req.Headers("X-MicrosoftAjax") = "Delta=true"
        Return Send(req, Text.Encoding.UTF8.GetBytes(String.Join("&", body)))
    End Function

    ''' <summary>Posts the last page's hidden fields with the given ones and a file, as a form with a
    ''' file input posts (multipart/form-data).</summary>
    Public Function PostFile(ByVal pathAndQuery As String, ByVal fileField As String, ByVal fileName As String, ByVal content As Byte(), ParamArray fields As String()) As Browser
        Dim boundary As String = "----" & Guid.NewGuid().ToString("N")
        Dim body As New MemoryStream()
        Dim write = Sub(s As String)
                        Dim bytes = Text.Encoding.UTF8.GetBytes(s)
                        body.Write(bytes, 0, bytes.Length)
                    End Sub
        Dim all As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""\1"" value=""([^""]*)""")
            If Not fields.Any(Function(x) x.StartsWith(m.Groups(1).Value & "=")) Then all.Add(m.Groups(1).Value & "=" & Web.HttpUtility.HtmlDecode(m.Groups(2).Value))
        Next
        all.AddRange(fields)
        For Each field In all
            Dim i As Integer = field.IndexOf("="c)
            write($"--{boundary}{vbCrLf}Content-Disposition: form-data; name=""{field.Substring(0, i)}""{vbCrLf}{vbCrLf}{field.Substring(i + 1)}{vbCrLf}")
        Next
        write($"--{boundary}{vbCrLf}Content-Disposition: form-data; name=""{fileField}""; filename=""{fileName}""{vbCrLf}Content-Type: application/octet-stream{vbCrLf}{vbCrLf}")
        body.Write(content, 0, content.Length)
        write($"{vbCrLf}--{boundary}--{vbCrLf}")
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "multipart/form-data; boundary=" & boundary
        Return Send(req, body.ToArray())
    End Function

    ''' <summary>Posts a JSON body, as a page's script calls a page method (PageMethods.X posts to Page.aspx/X).</summary>
    Public Function PostJson(ByVal pathAndQuery As String, ByVal json As String) As Browser
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json; charset=utf-8"
        Return Send(req, Text.Encoding.UTF8.GetBytes(json))
    End Function

    ''' <summary>Posts the last page's whole form as a browser does (each named input's value, the
    ''' checked boxes, each select's chosen option, textareas) with the given fields put over it.</summary>
    Public Function Submit(ByVal pathAndQuery As String, ParamArray fields As String()) As Browser
        Dim values As New List(Of KeyValuePair(Of String, String))
        Dim attr = Function(tag As String, name As String) As String
                       Dim m = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
                       Return If(m.Success, Web.HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
                   End Function
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim type As String = If(attr(m.Value, "type"), "text").ToLowerInvariant(), name As String = attr(m.Value, "name")
            If name Is Nothing OrElse {"submit", "image", "button", "file"}.Contains(type) Then Continue For
            Dim box As Boolean = type = "checkbox" OrElse type = "radio"
            If box AndAlso Not m.Value.Contains("checked=""checked""") Then Continue For
            values.Add(New KeyValuePair(Of String, String)(name, If(attr(m.Value, "value"), If(box, "on", ""))))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b[^>]*>.*?</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(m.Value, "<option\b[^>]*>").Cast(Of Match)().Select(Function(o) o.Value).ToList()
            Dim chosen As String = If(options.FirstOrDefault(Function(o) o.Contains("selected=""selected""")), options.FirstOrDefault())
            If chosen IsNot Nothing Then values.Add(New KeyValuePair(Of String, String)(attr(m.Value, "name"), attr(chosen, "value")))
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            values.Add(New KeyValuePair(Of String, String)(attr(m.Value, "name"), Web.HttpUtility.HtmlDecode(m.Groups(1).Value.TrimStart(ChrW(13), ChrW(10)))))
        Next
        For Each field In fields
            Dim i As Integer = field.IndexOf("="c)
            values.RemoveAll(Function(v) v.Key = field.Substring(0, i))
            values.Add(New KeyValuePair(Of String, String)(field.Substring(0, i), field.Substring(i + 1)))
        Next
        Dim req = CType(WebRequest.Create(_base & pathAndQuery), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Return Send(req, Text.Encoding.UTF8.GetBytes(String.Join("&", values.Select(Function(v) Net.WebUtility.UrlEncode(v.Key) & "=" & Net.WebUtility.UrlEncode(If(v.Value, ""))))))
    End Function

    ''' <summary>Logs in on /Default.aspx the way the login form posts (the OK image button).</summary>
    Public Function Login(ByVal user As String, ByVal password As String) As Browser
        [Get]("Default.aspx")
        Return Post("Default.aspx", "txtUserName=" & user, "txtPassword=" & password, "ibOk.x=5", "ibOk.y=5")
    End Function

    ''' <summary>
    ''' Logs in once per share name and takes over that session at each later call with the name
    ''' (the same login answer, no new login): the web app keeps a database connection open for each
    ''' session (Session("cnGlobal"), 20 minutes), so a login per test runs the connection pool (100)
    ''' dry in a full run and later pages wait for a connection.
    ''' </summary>
    Public Function Login(ByVal user As String, ByVal password As String, ByVal share As String) As Browser
        Dim key As String = share & "|" & user & "|" & password, known As Tuple(Of CookieContainer, Integer, String, String) = Nothing
        If _f.SharedLogins.TryGetValue(key, known) Then
            _cookies = known.Item1
            Status = known.Item2
            Location = known.Item3
            Html = known.Item4
            Return Me
        End If
        Login(user, password)
        If Status = 302 Then _f.SharedLogins(key) = Tuple.Create(_cookies, Status, Location, Html)
        Return Me
    End Function

    Private Function Send(ByVal req As HttpWebRequest, ByVal body As Byte()) As Browser
        req.AllowAutoRedirect = False
        ' A page that hangs fails its test in 30 s (not the default 100 s), naming the page and the logs.
        req.Timeout = 30000
        req.ReadWriteTimeout = 30000
        req.CookieContainer = _cookies
        If UserAgent IsNot Nothing Then req.UserAgent = UserAgent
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
        Catch ex As WebException When ex.Status = WebExceptionStatus.Timeout
            Throw New TimeoutException($"{req.Method} {req.RequestUri.PathAndQuery} got no answer in 30 s (see xsp4.log and sqlserver.log in {_f.LogFolder})", ex)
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
