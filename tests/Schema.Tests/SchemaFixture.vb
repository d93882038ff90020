Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in on a free port with its own data folder, creates a database, runs
''' AO2015_CreateTables.sql through AONewDB.gf_CreateTables (as the setup does) and loads
''' AO2015_MasterRows.sql with the stand-in's one-command load. Stops the stand-in at the end.
''' </summary>
Public Class SchemaFixture
    Implements IDisposable

    ''' <summary>
    ''' The database name is quoted in CREATE DATABASE and added as Initial Catalog afterwards.
    ''' </summary>
    Public Const Db As String = "SchemaTest"
    Public ReadOnly ConnectionString As String
    Public ReadOnly CreateTablesResult As Boolean
    Public ReadOnly CreateTablesMessage As String = ""
    Private ReadOnly _sql As Process
    Private ReadOnly _data As String

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        ' Walks up from the test binaries to the folder that holds Directory.Build.props. The
        ' trailing "/" is trimmed because GetDirectoryName of "a/b/" returns "a/b" and would not
        ' move up.
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        ' A fresh data folder for each fixture, deleted again in Dispose.
        Dim data As String = Path.Combine(Path.GetTempPath(), "schema_" & Guid.NewGuid().ToString("N"))
        _data = data
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        Dim port As Integer = FreePort()
        ' Returns once "listening on" appears on either output stream.
        _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {port} --data '{data}'", "listening on")
        Dim server As String = $"Data Source=127.0.0.1,{port};User ID=sa;Password=sa;"
        Using cn As New SqlConnection(server)
            cn.Open()
            ' The database is created over a connection without a catalog. Only then does
            ' ConnectionString add it.
            Using cmd As New SqlCommand("CREATE DATABASE """ & Db & """;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ConnectionString = server & "Initial Catalog=" & Db & ";"
        CreateTablesResult = New AONewDB().gf_CreateTables(Path.Combine(scripts, "AO2015_CreateTables.sql"), ConnectionString, CreateTablesMessage)
        ' The master rows load through a second run of the script against the same data folder. A
        ' non-zero exit throws.
        RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load {Db} '{Path.Combine(scripts, "AO2015_MasterRows.sql")}'")
    End Sub

    Public Function Scalar(ByVal sql As String) As Object
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Kills the server only if it still runs. It then removes the data folder. Any error
            ' during cleanup is ignored.
            If _sql IsNot Nothing AndAlso Not _sql.HasExited Then
                _sql.Kill()
                _sql.WaitForExit(10000)
            End If
            Directory.Delete(_data, True)
        Catch
        End Try
    End Sub
End Class
