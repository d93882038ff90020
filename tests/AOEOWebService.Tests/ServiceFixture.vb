Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Web.Script.Serialization

''' <summary>
''' Starts the SQL Server stand-in with a new database (CreateTables + MasterRows, then a user, a
''' project manager, a client and a project with a phase, task and job code, an expense code and a
''' setting, as the web app would enter them), an INI as the Admin app writes it, and xsp4 serving
''' 005 from a folder beside that INI's Setting folder. Stops both at the end.
''' </summary>
Public Class ServiceFixture
    Implements IDisposable

    Public Const UserLogon As String = "tester"
    Public Const UserPassword As String = "secret"
    ''' <summary>
    ''' These are new GUIDs for each fixture instance; Seed writes rows under these IDs and the
    ''' tests look those rows up by them.
    ''' </summary>
    Public ReadOnly UserID As Guid = Guid.NewGuid()
    Public ReadOnly ManagerID As Guid = Guid.NewGuid()
    Public ReadOnly ProjectID As Guid = Guid.NewGuid()
    Public ReadOnly PhaseID As Guid = Guid.NewGuid()
    Public ReadOnly TaskID As Guid = Guid.NewGuid()
    Public ReadOnly JobCodeID As Guid = Guid.NewGuid()
    Public ReadOnly AccountCodeID As Guid = Guid.NewGuid()
    ''' <summary>
    ''' Set only once xsp is up; it ends in a slash so that operation names and queries can be
    ''' appended directly.
    ''' </summary>
    Public ReadOnly BaseUrl As String
    Public ReadOnly ConnectionString As String
    ''' <summary>The project's document folder (project.project_folder_path).</summary>
    Public ReadOnly ProjectFolder As String
    Private ReadOnly _work As String
    Private ReadOnly _sql As Process
    Private ReadOnly _xsp As Process
    Private _token As String

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        ' Walks up from the test output folder to the folder holding Directory.Build.props.
        ' BaseDirectory ends in a separator, and GetDirectoryName of "/r/bin/" gives only
        ' "/r/bin", so without TrimEnd the first step would not climb. Past the root, root becomes
        ' Nothing and the loop throws.
        Do Until File.Exists(Path.Combine(root, "Directory.Build.props"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        ' A new folder for each fixture holds the server data, the site with its Setting folder
        ' and the project documents; Dispose deletes all of it.
        _work = Path.Combine(Path.GetTempPath(), "aoeo_" & Guid.NewGuid().ToString("N"))
        Dim data As String = Path.Combine(_work, "data")
        Dim site As String = Path.Combine(_work, "site")
        Directory.CreateDirectory(Path.Combine(site, "Setting"))
        ProjectFolder = Path.Combine(_work, "ProjectDocs")
        Directory.CreateDirectory(ProjectFolder)
        Dim scripts As String = Path.Combine(root, "006_ArchiOfficeAdmin/src/Database_SQLScripts")
        Dim sqlSh As String = Path.Combine(root, "stubs/sqlserver/sqlserver.sh")
        ' The tables script, then the master-rows script, is loaded into the data folder before
        ' the server is started on it.
        For Each script In {"AO2015_CreateTables.sql", "AO2015_MasterRows.sql"}
            RunToEnd(root, $"bash '{sqlSh}' --data '{data}' --load AOEOTest '{Path.Combine(scripts, script)}'")
        Next
        Try
            Dim sqlPort As Integer = FreePort()
            ' exec turns the bash process into the server, so _sql is the server process itself
            ' and Kill in Dispose stops it.
            _sql = StartUntil(root, $"exec bash '{sqlSh}' --port {sqlPort} --data '{data}'", "listening on")
            ' This uses the same server, catalog and sa login as the INI below, which the sign-in
            ' test later finds decrypted inside the token.
            ConnectionString = $"Data Source=127.0.0.1,{sqlPort};Initial Catalog=AOEOTest;User ID=sa;Password=sa;"
            Seed()

            ' The INI sits in site/Setting, beside the AOEOWebService folder; PWD and ProdCode go
            ' through the Admin app's DoEncrypt, while the catalog and UID stay plain.
            File.WriteAllText(Path.Combine(site, "Setting/AO2015Setting.ini"),
                "[APPSETTINGS]" & vbCrLf & "BQAPPMODE=Exists" & vbCrLf & "DataProvider=SQL" & vbCrLf &
                $"ServerName=127.0.0.1,{sqlPort}" & vbCrLf & "InitialCatalog=AOEOTest" & vbCrLf & "UID=sa" & vbCrLf &
                "PWD=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("sa") & vbCrLf & "ProdCode=" & ArchiOfficeAdmin.mdlGProc.DoEncrypt("AOEOTEST") & vbCrLf)
            ' The site's AOEOWebService entry is a symbolic link to the service source, so xsp
            ' serves that source in place while the INI stays beside it in site.
            RunToEnd(root, $"ln -s '{Path.Combine(root, "005_AOEOWebService/src")}' '{Path.Combine(site, "AOEOWebService")}'")
            Dim webPort As Integer = FreePort()
            _xsp = StartUntil(root, $"source stubs/env.sh && exec bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port {webPort} --nonstop --applications /AOEOWebService:{Path.Combine(site, "AOEOWebService")}", "Listening on port")
            BaseUrl = $"http://127.0.0.1:{webPort}/AOEOWebService/AOOService.svc/"
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The client and person IDs exist only here. The person contact becomes the user's contact,
    ''' and the manager, who has no contact, is the Project Manager member that submissions resolve
    ''' to.
    ''' </summary>
    Private Sub Seed()
        Dim clientID As Guid = Guid.NewGuid()
        Dim personID As Guid = Guid.NewGuid()
        Dim values As New Dictionary(Of String, Object) From {
            {"@u", UserID}, {"@m", ManagerID}, {"@logon", UserLogon}, {"@pwd", UserPassword}, {"@client", clientID},
            {"@person", personID}, {"@p", ProjectID}, {"@folder", ProjectFolder}, {"@ph", PhaseID}, {"@t", TaskID},
            {"@j", JobCodeID}, {"@a", AccountCodeID}}
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            For Each statement In {
                "INSERT INTO contact (contact_id, contact_name, ol_client_id) VALUES (@client, 'Client One', 1)",
                "INSERT INTO contact (contact_id, contact_name, first_name, last_name, ol_client_id) VALUES (@person, 'Tess Tester', 'Tess', 'Tester', 1)",
                "INSERT INTO user_table (user_id, user_logon, user_password, contact_id, is_active, status, is_licensed, ol_client_id) VALUES (@u, @logon, @pwd, @person, 1, 'Active', 1, 1)",
                "INSERT INTO user_table (user_id, user_logon, user_password, is_active, status, is_licensed, ol_client_id) VALUES (@m, 'manager', 'x', 1, 'Active', 1, 1)",
                "INSERT INTO user_hr (user_hr_id, user_id, bill_rate, cost_rate, ol_client_id) VALUES (NEWID(), @u, 100, 40, 1)",
                "INSERT INTO project (project_id, project_name, project_number, contact_id, status, project_folder_path, ol_client_id) VALUES (@p, 'Library Wing', 'P-1', @client, 'Active', @folder, 1)",
                "INSERT INTO project_address (project_address_id, project_id, project_address1, project_zip, ol_client_id) VALUES (NEWID(), @p, '1 Main St', '12345', 1)",
                "INSERT INTO project_member (project_member_id, project_id, user_id, bill_rate, ol_client_id) VALUES (NEWID(), @p, @u, 120, 1)",
                "INSERT INTO project_member (project_member_id, project_id, user_id, member_role, ol_client_id) VALUES (NEWID(), @p, @m, 'Project Manager', 1)",
                "INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, node_has_children, ol_client_id) VALUES (@ph, @p, 'Design', 1, 0, 1)",
                "INSERT INTO project_task (project_task_id, project_id, phase_id, task, status, node_has_children, ol_client_id) VALUES (@t, @p, @ph, 'Drawings', 'Pending', 0, 1)",
                "INSERT INTO project_job_code (project_job_code_id, project_id, job_code_name, flag_active, node_has_children, sort_order, bill_rate, ol_client_id) VALUES (@j, @p, 'Architect', 1, 0, 1, 90, 1)",
                "INSERT INTO project_phase_job_code (project_phase_job_code_id, project_phase_id, project_job_code_id, ol_client_id) VALUES (NEWID(), @ph, @j, 1)",
                "INSERT INTO account_code (account_code_id, code, name, account_type, cost_rate, default_amount, ol_client_id) VALUES (@a, 'MIL', 'Mileage', 'expense', 0.5, 0.65, 1)",
                "INSERT INTO AOSTable (ParamName, ParamValue) VALUES ('AOEOTestSetting', 'on')"}
                ' Each statement gets only the parameters whose names appear in its text, by plain
                ' substring match, so @p is also added wherever @person, @ph or @pwd appear; the
                ' first user_table insert, for example, gets @u, @logon, @pwd, @person and @p.
                Using cmd As New SqlCommand(statement, cn)
                    For Each pair In values
                        If statement.Contains(pair.Key) Then cmd.Parameters.AddWithValue(pair.Key, pair.Value)
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The token of the seeded user (signed in once).</summary>
    Public ReadOnly Property Token As String
        Get
            ' Signs in once per fixture and reuses the token; if the answer's TokenString is
            ' Nothing, the next read tries again.
            If _token Is Nothing Then _token = SignIn(UserPassword)("TokenString")
            Return _token
        End Get
    End Property

    ''' <summary>GETs an operation and returns its JSON answer.</summary>
    Public Function GetJson(ByVal pathAndQuery As String) As Object
        Using client As New WebClient()
            ' JavaScriptSerializer turns a JSON object into a Dictionary(Of String, Object) and an
            ' array into Object(), so callers index the result late-bound; a non-success HTTP
            ' status surfaces as WebClient's WebException.
            Return New JavaScriptSerializer().DeserializeObject(client.DownloadString(BaseUrl & pathAndQuery))
        End Using
    End Function

    ''' <summary>GETs an operation and returns its raw answer.</summary>
    Public Function GetBytes(ByVal pathAndQuery As String) As Byte()
        Using client As New WebClient()
            Return client.DownloadData(BaseUrl & pathAndQuery)
        End Using
    End Function

    ''' <summary>POSTs a JSON body to an operation and returns its JSON answer.</summary>
    Public Function PostJson(ByVal pathAndQuery As String, ByVal body As Object) As Object
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            ' JavaScriptSerializer writes a DateTime as \/Date(milliseconds since 1970 UTC)\/.
            ' When the service answers an HTTP error with a body, that body becomes the message of
            ' the rethrown exception; a failure with no response passes through unchanged.
            Try
                Return New JavaScriptSerializer().DeserializeObject(client.UploadString(BaseUrl & pathAndQuery, New JavaScriptSerializer().Serialize(body)))
            Catch ex As WebException When ex.Response IsNot Nothing
                Throw New Exception(New StreamReader(ex.Response.GetResponseStream()).ReadToEnd(), ex)
            End Try
        End Using
    End Function

    ''' <summary>POSTs raw bytes to an operation and returns its JSON answer.</summary>
    Public Function PostBytes(ByVal pathAndQuery As String, ByVal body As Byte()) As Object
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/octet-stream"
            ' The answer bytes are read as UTF-8 JSON; unlike in PostJson, an HTTP error here
            ' surfaces as the bare WebException.
            Return New JavaScriptSerializer().DeserializeObject(System.Text.Encoding.UTF8.GetString(client.UploadData(BaseUrl & pathAndQuery, body)))
        End Using
    End Function

    ''' <summary>Signs the seeded user in and returns the answer (TokenString, EmployeeID, StatusMessage).</summary>
    Public Function SignIn(ByVal password As String, Optional ByVal logon As String = UserLogon) As Dictionary(Of String, Object)
        ' Only the password is escaped; baseurl=local selects the local mode whose token the first
        ' test unpacks, and datafileID is sent empty.
        Return GetJson($"ValidateUser?uid={logon}&pwd={Uri.EscapeDataString(password)}&baseurl=local&datafileID=")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The web server is stopped before the SQL server; each Kill has its own Try, so a failure
        ' on one still lets the other and the folder deletion run, and errors while deleting the
        ' folder are dropped.
        For Each p In {_xsp, _sql}
            Try
                If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
            Catch
            End Try
        Next
        Try
            Directory.Delete(_work, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Ties the AOEOService collection name used by the test classes to one ServiceFixture, built
''' before their first test and disposed after their last; xUnit runs a collection's tests one at a
''' time, so they share one database and one token.
''' </summary>
<CollectionDefinition("AOEOService")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
