Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text
Imports System.Web

''' <summary>
''' Starts the SQL Server stand-in with a live database made from the schema script, lays the
''' service out as its code expects (Admin/Database_SQLScripts two folders above the service) and
''' runs it under xsp4 at /AOArchiveRestoreAPI, both on free ports of 127.0.0.1.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const Db As String = "ARLive"
    ''' <summary>
    ''' The repository root, found by walking up from the test output folder until a folder holds
    ''' Directory.Build.props.
    ''' </summary>
    Public ReadOnly Root As String
    Public ReadOnly SqlPort As Integer
    Public ReadOnly WebPort As Integer
    Public ReadOnly Token As String
    Public ReadOnly Http As New HttpClient With {.Timeout = TimeSpan.FromMinutes(5)}
    ''' <summary>
    ''' A folder unique to each fixture instance holds the database files and the site layout, and
    ''' Dispose removes it.
    ''' </summary>
    Private ReadOnly _work As String = Path.Combine(Path.GetTempPath(), "artests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _sql As Process
    Private ReadOnly _web As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "Directory.Build.props"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        Directory.CreateDirectory(_work)
        ' Both ports are picked before either server starts, because the start arguments and the
        ' token need them.
        SqlPort = FreePort() : WebPort = FreePort()

        Dim stub = Path.Combine(Root, "stubs/sqlserver/sqlserver.sh")
        Dim data = Path.Combine(_work, "data")
        ' Loads the schema script into the data folder as database ARLive. This run must finish
        ' before the server is started on the same data folder.
        Run("bash", $"""{stub}"" --data ""{data}"" --load {Db} ""{Path.Combine(Root, "006_ArchiOfficeAdmin/src/Database_SQLScripts/AO2015_CreateTables.sql")}""")
        _sql = Start("bash", $"""{stub}"" --port {SqlPort} --data ""{data}""", "listening on")

        ' The service reads <app>/../../Admin/Database_SQLScripts/AO2015_CreateTables.sql.
        Directory.CreateDirectory(Path.Combine(_work, "site/Web"))
        ' These are symlinks, not copies, so the service reads the schema script and its own code
        ' straight from the repository.
        Run("ln", $"-s ""{Path.Combine(Root, "006_ArchiOfficeAdmin/src")}"" ""{Path.Combine(_work, "site/Admin")}""")
        Dim app = Path.Combine(_work, "site/Web/AOArchiveRestoreAPI")
        Run("ln", $"-s ""{Path.Combine(Root, "010_AOArchiveRestoreAPI/src")}"" ""{app}""")
        ' With no ready text, Start returns at once, and the poll below checks when the server is
        ' ready instead.
        _web = Start("bash", $"""{Path.Combine(Root, "stubs/xsp4/xsp4.sh")}"" --address 127.0.0.1 --port {WebPort} --nonstop --applications /AOArchiveRestoreAPI:{app}", Nothing)

        ' The token carries the same address and credentials that Connect uses, so the service and
        ' the tests work on one database.
        Token = MakeToken($"127.0.0.1,{SqlPort}", Db, "sa", "sa")
        ' Polls CheckStatus every 500 ms for up to two minutes. Exceptions raised while xsp4 is
        ' not yet accepting connections are swallowed and retried.
        Dim until = DateTime.Now.AddMinutes(2)
        Do
            Try
                If Http.GetAsync(Url("CheckStatus")).Result.IsSuccessStatusCode Then Exit Do
            Catch ex As Exception
            End Try
            If DateTime.Now > until Then Throw New Exception("xsp4 did not answer")
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>The token as 001's ArchiveRestore page builds it (hdnTokenID).</summary>
    Public Shared Function MakeToken(server As String, database As String, user As String, pwd As String) As String
        ' Each of the four values is encrypted, URL-encoded and followed by an encoded "|]", the
        ' last one included, and then the whole string is encoded once more.
        Dim t As String = ""
        For Each v In {server, database, user, pwd}
            t &= HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(v), Encoding.UTF8)
            t &= HttpUtility.UrlEncode("|]", Encoding.UTF8)
        Next
        Return HttpUtility.UrlEncode(t)
    End Function

    Public Function Url(op As String, Optional extra As String = "") As String
        ' Any extra query part must end with "&", because the token is appended right after it,
        ' for example "pMsg=Archiving%20now&".
        Return $"http://127.0.0.1:{WebPort}/AOArchiveRestoreAPI/AOARService.svc/{op}?{extra}sTokenID={Token}"
    End Function

    ''' <summary>POSTs Start with [pType, pTypeBy, ids, "", overwrite] and returns the reply body.</summary>
    Public Function StartJob(pType As String, pTypeBy As String, ParamArray ids() As Guid) As String
        ' For one id this builds ["1","Project",["<guid>"],"",false]. The join puts "," between
        ' the ids, so each id sits inside its own quotes.
        Dim body = $"[""{pType}"",""{pTypeBy}"",[""{String.Join(""",""", ids)}""],"""",false]"
        Dim r = Http.PostAsync(Url("Start"), New StringContent(body, Encoding.UTF8, "application/json")).Result
        Dim text = r.Content.ReadAsStringAsync().Result
        Assert.True(r.IsSuccessStatusCode, text)
        Return text
    End Function

    Public Function Connect(database As String) As SqlConnection
        ' With pooling off, disposing the connection really closes it. The caller owns the
        ' returned connection and must dispose it, as Exec and Count do with Using.
        Dim cn As New SqlConnection($"Data Source=127.0.0.1,{SqlPort};Initial Catalog={database};User ID=sa;Password=sa;Pooling=false")
        cn.Open()
        Return cn
    End Function

    Public Sub Exec(database As String, sql As String, ParamArray args() As Object)
        Using cn = Connect(database), cmd As New SqlCommand(sql, cn)
            For i = 0 To args.Length - 1
                ' The arguments bind in order as @p0, @p1 and so on, matching the placeholders in
                ' the tests' SQL.
                cmd.Parameters.AddWithValue("@p" & i, args(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Count(database As String, table As String, keyColumn As String, id As Guid) As Integer
        ' The table and key column come from the calling test as text, and only the id is bound as
        ' a parameter.
        Using cn = Connect(database), cmd As New SqlCommand($"SELECT COUNT(*) FROM {table} WHERE {keyColumn} = @p0", cn)
            cmd.Parameters.AddWithValue("@p0", id)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the OS pick a free port, and the listener stops at once so that a server can
        ' bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    Private Shared Function Psi(file As String, args As String) As ProcessStartInfo
        Dim si As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Every child process, whether the servers or the bash, ln and rm runs, gets
        ' MONO_IOMAP=all.
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        Return si
    End Function

    Private Shared Sub Run(file As String, args As String)
        Using p = Process.Start(Psi(file, args))
            ' Standard error is read asynchronously while standard output is read to the end, so
            ' the child cannot block on a full pipe, and both outputs go into the exception.
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception($"{file} {args}: {out}{err.Result}")
        End Using
    End Sub

    ''' <summary>Starts a server; with ready given, waits until it prints that.</summary>
    Private Shared Function Start(file As String, args As String, ready As String) As Process
        Dim p = Process.Start(Psi(file, args))
        ' When ready is Nothing the event starts out set, so the Wait below returns at once.
        Dim seen As New Threading.ManualResetEventSlim(ready Is Nothing)
        AddHandler p.OutputDataReceived, Sub(s, e)
                                             If e.Data IsNot Nothing AndAlso ready IsNot Nothing AndAlso e.Data.Contains(ready) Then seen.Set()
                                         End Sub
        ' The handler does nothing, but reading the error stream keeps the server from blocking on
        ' a full pipe.
        AddHandler p.ErrorDataReceived, Sub(s, e)
                                        End Sub
        p.BeginOutputReadLine() : p.BeginErrorReadLine()
        ' Waits at most one minute for the ready text and throws if it never appears.
        If Not seen.Wait(TimeSpan.FromMinutes(1)) Then Throw New Exception($"{file} {args} did not start")
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The web server is stopped before the database, and any failure to kill is ignored so the
        ' folder removal still runs.
        For Each p In {_web, _sql}
            Try
                ' Both scripts exec their server, so the process started is the server itself.
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Catch ex As Exception
            End Try
        Next
        ' rm -rf removes the symlinks to the parts without following them.
        Run("rm", $"-rf ""{_work}""")
    End Sub
End Class
