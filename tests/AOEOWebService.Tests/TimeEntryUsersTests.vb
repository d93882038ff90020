Imports System.Data.SqlClient

''' <summary>005's time entries for the users a new data file has (the master rows' Admin, a user made
''' by CreateNewAccount), and the entry lists' filters.</summary>
<Collection("AOEOService")>
Public Class TimeEntryUsersTests
    ''' <summary>
    ''' The fixture is shared by every class in the "AOEOService" collection, so its project, job
    ''' code, phase, token and user are the same across them, and rows added here stay in its
    ''' database.
    ''' </summary>
    Private ReadOnly _f As ServiceFixture

    Public Sub New(f As ServiceFixture)
        _f = f
    End Sub

    ''' <summary>Saves one slip on the fixture's project and job code as the given user; the answer's message.</summary>
    Private Function SaveSlip(ByVal logon As String, ByVal password As String, Optional ByVal teid As Guid = Nothing) As String
        ' SignIn takes the password first and the logon second. Its answer supplies the token and
        ' employee ID for the save URL, so the slip is saved as that user rather than as the
        ' fixture's user.
        Dim answer = _f.SignIn(password, logon)
        ' When teid is left out it stays Guid.Empty and a fresh Guid is used. A caller passes one
        ' only when it needs to find the row afterwards. TEDate is a fixed UTC instant.
        Dim entry As New Dictionary(Of String, Object) From {
            {"TEID", If(teid = Guid.Empty, Guid.NewGuid(), teid).ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"job_code_id", _f.JobCodeID.ToString()}, {"TEHours", 1.5},
            {"TEDescription", "Slip of " & logon}, {"TEDate", New DateTime(2024, 7, 1, 10, 0, 0, DateTimeKind.Utc)}, {"ToBeDeleted", False}}
        ' The body is an array holding one entry, and the answer is indexed the same way. Element
        ' 0 is this slip's result, and only its Message is returned.
        Return _f.PostJson($"SaveTimeEntryData?tokenid={answer("TokenString")}&empid={answer("EmployeeID")}", {entry})(0)("Message")
    End Function

    <Fact>
    Public Sub SaveTimeEntryData_ForTheAdminUser_IsInserted()
        Dim teid As Guid = Guid.NewGuid()
        ' The caller keeps teid so the query below can find the row this save inserted.
        Assert.StartsWith("Inserted Successfully", SaveSlip("Admin", "Admin", teid))
        ' Admin is no member of the project: the slip takes the job code's bill rate.
        Using cn As New SqlConnection(_f.ConnectionString), cmd As New SqlCommand("SELECT bill_rate FROM time_expense WHERE time_expense_id = @id", cn)
            cmd.Parameters.AddWithValue("@id", teid)
            cn.Open()
            Assert.Equal(90.0, CDbl(cmd.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub SecurityCheck_ForTheAdminUser_ReadsTheAdminsRight()
        Dim admin As New Guid("00000001-0000-0000-0000-000000000000")
        ' Security is built over the fixture's database with the given Guid. The test passes only
        ' if the TimeExpense module's "delete" right comes back True.
        Assert.True(New EvvaNex.Security(_f.ConnectionString, admin).gf_GetOneSecurity(EvvaNex.Security.SecModules.TimeExpense, "delete"))
    End Sub

    <Fact>
    Public Sub SaveTimeEntryData_ForAUserMadeByCreateNewAccount_IsInserted()
        Dim account As New Dictionary(Of String, Object) From {{"UserID", "fielder"}, {"Password", "pw9"}, {"FirstName", "Flo"}, {"LastName", "Fielder"}}
        ' The account must exist before SaveSlip signs in with it; the UserID and Password posted
        ' here are the logon and password passed to SaveSlip.
        Assert.Equal("Account Created Successfully", _f.PostJson("CreateNewAccount", account)("Message"))
        Assert.StartsWith("Inserted Successfully", SaveSlip("fielder", "pw9"))
    End Sub

    <Fact>
    Public Sub SaveTimeEntryData_AnEntryWithNoProject_DoesNotTakeTheEntryBefore()
        ' Two entries for the same day go in one call. The first has a project and phase; the
        ' second has empty strings for both. The test passes only if the second row is stored with
        ' NULL in both columns rather than the first entry's values.
        Dim first As Guid = Guid.NewGuid(), second As Guid = Guid.NewGuid()
        Dim day As New DateTime(2024, 7, 2, 10, 0, 0, DateTimeKind.Utc)
        Dim entries = {
            New Dictionary(Of String, Object) From {{"TEID", first.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"phase_id", _f.PhaseID.ToString()}, {"TEHours", 1}, {"TEDescription", "On the project"}, {"TEDate", day}, {"ToBeDeleted", False}},
            New Dictionary(Of String, Object) From {{"TEID", second.ToString()}, {"Project_ID", ""}, {"phase_id", ""}, {"TEHours", 2}, {"TEDescription", "Office time"}, {"TEDate", day}, {"ToBeDeleted", False}}}
        ' The answer is not checked here; only the row it leaves is queried.
        _f.PostJson($"SaveTimeEntryData?tokenid={_f.Token}&empid={_f.UserID}", entries)
        Using cn As New SqlConnection(_f.ConnectionString), cmd As New SqlCommand("SELECT COUNT(*) FROM time_expense WHERE time_expense_id = @id AND project_id IS NULL AND phase_id IS NULL", cn)
            cmd.Parameters.AddWithValue("@id", second)
            cn.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub GetProjectJobCodeList_ChangedSinceADate_ListsTheJobCode()
        ' lastupdated=2000-01-01 lies before any row the fixture made, so its job codes count as
        ' changed since then; pwhereclause is sent empty.
        Dim codes = _f.GetJson($"GetProjectJobCodeList?tokenid={_f.Token}&empid={_f.UserID}&lastupdated=2000-01-01&pwhereclause=&ProjectID={_f.ProjectID}&phaseid={_f.PhaseID}")
        ' The JSON result is cast to Object() so Assert.Contains can search its items for one
        ' whose ProjectJobCodeName is "Architect".
        Assert.Contains(CType(codes, Object()), Function(c) c("ProjectJobCodeName") = "Architect")
    End Sub
End Class
