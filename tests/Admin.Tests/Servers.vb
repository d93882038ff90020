Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>Starts the SQL Server stand-in and xsp4 (006 at /Admin) on free ports for the tests.</summary>
Public Class Servers
    Implements IDisposable

    ''' <summary>
    ''' Root is the first folder, walking up from the test assembly's folder, that holds
    ''' stubs/env.sh. Both servers are started from it.
    ''' </summary>
    Public ReadOnly Root As String
    ''' <summary>
    ''' Work is a per-run temp folder holding the SQL data, the server logs and every app folder;
    ''' Dispose deletes it.
    ''' </summary>
    Public ReadOnly Work As String
    ''' <summary>
    ''' Field initializers run before the constructor body, so both ports are chosen before either
    ''' server starts.
    ''' </summary>
    Public ReadOnly SqlPort As Integer = FreePort()
    Public ReadOnly WebPort As Integer = FreePort()
    Private ReadOnly procs As New List(Of Process)

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        ' Each pass trims a trailing slash and moves to the parent, for example from
        ' .../bin/Debug/ to .../bin.
        Do Until File.Exists(Path.Combine(Root, "stubs", "env.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        Work = Path.Combine(Path.GetTempPath(), "admin-tests-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Work)
        ' A constructor that throws leaves no object for the test runner to dispose. So Dispose is
        ' called here to stop a server that already started and to remove Work before rethrowing.
        Try
            Start("bash stubs/sqlserver/sqlserver.sh --port " & SqlPort & " --data " & Work & "/sqldata", SqlPort, "sql")
            ' The Admin app's src folder is served at /Admin, the path Browser builds its base URL
            ' on.
            Start("bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port " & WebPort & " --nonstop --applications /Admin:" & Root & "/006_ArchiOfficeAdmin/src", WebPort, "xsp")
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 makes the OS pick a free loopback port. The listener is stopped once its port is
        ' read so the server can bind it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Sub Start(command As String, port As Integer, name As String)
        ' setsid runs the command in a new session, and Dispose signals that group by the started
        ' process's ID. Output goes to <name>.log in Work, which is read back if the port never
        ' opens.
        Dim psi As New ProcessStartInfo("setsid", "bash -c 'source stubs/env.sh; exec " & command & " > " & Work & "/" & name & ".log 2>&1'") With {
            .WorkingDirectory = Root, .UseShellExecute = False}
        procs.Add(Process.Start(psi))
        ' Up to 240 tries, 500 ms apart, allow about two minutes before the start is treated as
        ' failed.
        For i = 1 To 240
            Try
                ' A successful connect means the server is listening, and the probe connection is
                ' closed at once.
                Using c As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(500)
            End Try
        Next
        Throw New Exception(name & " did not start: " & File.ReadAllText(Work & "/" & name & ".log"))
    End Sub

    Public Function ServerName() As String
        ' "host,port" is the form SqlClient takes for a server on a given port.
        Return "127.0.0.1," & SqlPort
    End Function

    Public Function ConnectionString(db As String) As String
        ' Every database is reached as sa with password pw, the same credentials the tests post on
        ' the database page.
        Return "Data Source=" & ServerName() & ";Initial Catalog=" & db & ";User ID=sa;Password=pw"
    End Function

    Public Function Scalar(db As String, sql As String) As Object
        Using cn As New SqlConnection(ConnectionString(db))
            cn.Open()
            ' ExecuteScalar returns the first column of the first row, so each query here selects
            ' a single value.
            Return New SqlCommand(sql, cn).ExecuteScalar()
        End Using
    End Function

    Public Sub Execute(db As String, sql As String)
        Using cn As New SqlConnection(ConnectionString(db))
            cn.Open()
            Call New SqlCommand(sql, cn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A folder standing for the main app: frmStartupOptions gets it as ReturnPath.</summary>
    Public Function NewAppFolder() As String
        ' Six hex characters of a Guid keep the app folders of one run apart. The Setting
        ' subfolder is created because the settings file is written there.
        Dim app = Path.Combine(Work, "app" & Guid.NewGuid().ToString("N").Substring(0, 6))
        Directory.CreateDirectory(Path.Combine(app, "Setting"))
        Return app
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In procs
            ' The negative ID after "--" makes kill signal a whole process group. WaitForExit
            ' waits only for kill itself.
            Process.Start("kill", "-TERM -- -" & p.Id).WaitForExit()
        Next
        Try
            ' Errors while deleting are swallowed so that Dispose always finishes.
            Directory.Delete(Work, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>A browser session: keeps cookies and posts back the page's hidden fields.</summary>
Public Class Browser
    ''' <summary>
    ''' One container is kept for every request, so the session cookie from the first page carries
    ''' through later posts.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer()
    Private ReadOnly baseUrl As String
    Public Html As String = ""
    ''' <summary>
    ''' Location holds the Location header of the last response. Redirects are not followed, so
    ''' tests read the redirect target from it.
    ''' </summary>
    Public Location As String

    Public Sub New(s As Servers)
        baseUrl = "http://127.0.0.1:" & s.WebPort & "/Admin/"
    End Sub

    Public Function [Get](page As String) As String
        Return Send(page, Nothing)
    End Function

    ''' <summary>Posts the last page's form: its hidden fields and the given "name=value" fields.</summary>
    Public Function Post(ParamArray fields() As String) As String
        Dim values As New Dictionary(Of String, String)
        ' Only hidden inputs written with name, id and value in this order are collected. Their
        ' values are HTML-decoded because the markup encodes them.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each f In fields
            ' A given field overrides a hidden field of the same name. Each field is split at its
            ' first "=", so a value may itself contain "=".
            values(f.Substring(0, f.IndexOf("="c))) = f.Substring(f.IndexOf("="c) + 1)
        Next
        Dim body As New List(Of String)
        For Each kv In values
            ' Keys and values are percent-encoded, so \\srv\billing is sent as
            ' %5C%5Csrv%5Cbilling.
            body.Add(Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))
        Next
        Dim action = Regex.Match(Html, "<form [^>]*action=""([^""]*)""").Groups(1).Value
        ' The action, for example "./frmOtherSettings.aspx?a=1&amp;b=2", is decoded and stripped
        ' of leading dots and slashes so it joins baseUrl.
        Return Send(Net.WebUtility.HtmlDecode(action).TrimStart("."c, "/"c), String.Join("&", body))
    End Function

    Private Function Send(page As String, body As String) As String
        Dim req = CType(WebRequest.Create(baseUrl & page), HttpWebRequest)
        req.CookieContainer = cookies
        req.AllowAutoRedirect = False
        req.Timeout = 180000
        If body IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Using w As New StreamWriter(req.GetRequestStream())
                w.Write(body)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Location = resp.Headers("Location")
            ' Html is replaced by each response, so the next Post reads the form of the latest
            ' page.
            Html = New StreamReader(resp.GetResponseStream()).ReadToEnd()
        End Using
        Return Html
    End Function
End Class
