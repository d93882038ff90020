''' <summary>005's jobs over HTTP, as its time-and-expense client calls them.</summary>
<Collection("AOEOService")>
Public Class AOOServiceTests
    ''' <summary>
    ''' The one ServiceFixture shared by every class in the AOEOService collection, so rows written
    ''' here, such as the new account and the approved slip, stay in the database for the tests that
    ''' follow.
    ''' </summary>
    Private ReadOnly _f As ServiceFixture

    Public Sub New(f As ServiceFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Most list calls need both the seeded user's token and employee ID; reading _f.Token signs in
    ''' on first use, so the first test to call this pays for the sign-in.
    ''' </summary>
    Private Function TokenQuery() As String
        Return $"tokenid={_f.Token}&empid={_f.UserID}"
    End Function

    ''' <summary>
    ''' JavaScriptSerializer gives a JSON array as Object() and each object as a dictionary, so the
    ''' list is cast and each element is indexed by key. The value is lowercased because
    ''' Guid.ToString is lowercase. SingleOrDefault gives Nothing when no element matches, which the
    ''' delete checks rely on, and it throws on two matches, as the cast does when the answer is not
    ''' an array.
    ''' </summary>
    Private Shared Function Find(ByVal list As Object, ByVal key As String, ByVal id As Guid) As Object
        Return CType(list, Object()).SingleOrDefault(Function(e) e(key).ToString().ToLowerInvariant() = id.ToString())
    End Function

    <Fact>
    Public Sub ValidateUser_LocalMode_SignsIn_AndTokenListsTheUsersProjects()
        Dim answer = _f.SignIn(ServiceFixture.UserPassword)
        Assert.Equal("Successful", answer("StatusMessage"))
        Assert.Equal(_f.UserID.ToString(), answer("EmployeeID").ToString().ToLowerInvariant())
        ' The token comes URL-escaped with its fields joined by "|]"; fields 1 to 3, once
        ' decrypted, must be the catalog, user and password the fixture wrote into the INI, which
        ' shows that local mode took its connection from that file.
        Dim token() As String = Uri.UnescapeDataString(answer("TokenString")).Split({"|]"}, StringSplitOptions.None)
        Assert.Equal({"AOEOTest", "sa", "sa"}, token.Skip(1).Take(3).Select(Function(t) EvvaNex.Encryption.DecryptData(t)).ToArray())

        Dim projects = _f.GetJson($"GetProjectList?tokenid={answer("TokenString")}&empid={_f.UserID}&lastupdated=&pwhereclause=")
        Assert.Equal("Library Wing", projects(0)("ProjName"))
        Assert.Equal("Client One", projects(0)("ClientID"))
    End Sub

    <Fact>
    Public Sub ValidateUser_WrongPassword_IsRefused()
        Dim answer = _f.SignIn("wrong")
        Assert.NotEqual("Successful", answer("StatusMessage"))
        ' A refused sign-in may leave the token either null or empty, and both pass.
        Assert.True(String.IsNullOrEmpty(answer("TokenString")))
    End Sub

    <Fact>
    Public Sub ProjectPhaseTaskAndJobCodeLists_ReturnTheProjectsStructure()
        ' The phase list takes the project as projid without empid, while tasks and job codes take
        ' ProjectID and phaseid after the token query.
        Dim phases = _f.GetJson($"GetProjectPhasesList?tokenid={_f.Token}&projid={_f.ProjectID}&lastupdated=&pwhereclause=")
        Assert.Equal("Design", Find(phases, "PhaseID", _f.PhaseID)("PhaseName"))

        Dim tasks = _f.GetJson($"GetProjectTasksList?{TokenQuery()}&lastupdated=&pwhereclause=&ProjectID={_f.ProjectID}&phaseid={_f.PhaseID}")
        Assert.Equal("Drawings", Find(tasks, "TaskID", _f.TaskID)("TaskName"))

        Dim codes = _f.GetJson($"GetProjectJobCodeList?{TokenQuery()}&lastupdated=&pwhereclause=&ProjectID={_f.ProjectID}&phaseid={_f.PhaseID}")
        Assert.Equal("Architect", Find(codes, "ProjectJobCodeID", _f.JobCodeID)("ProjectJobCodeName"))
    End Sub

    <Fact>
    Public Sub ExpenseAndEmployeeLists_ReturnExpenseCodesAndActiveEmployees()
        Dim expenses = _f.GetJson($"GetExpenseList?{TokenQuery()}&lastupdated=&pwhereclause=&ProjectID=")
        Assert.Equal("Mileage", Find(expenses, "Exp_ID", _f.AccountCodeID)("ExpDesc"))

        Dim employees = _f.GetJson($"GetEmployeeList?{TokenQuery()}&lastupdated=&pwhereclause=")
        Dim tess = Find(employees, "EmpID", _f.UserID)
        Assert.Equal("Tester", tess("EmpLName"))
        ' The seed gives the user 100 in user_hr, 120 as a project member and 90 on the job code;
        ' the employee list must show the user_hr rate.
        Assert.Equal(100D, CDec(tess("EmpBillRate")))
    End Sub

    <Fact>
    Public Sub SaveTimeEntryData_InsertsUpdatesAndDeletes_AsGetTimeEntryShows()
        Dim teid As Guid = Guid.NewGuid()
        ' Keys are as the client sends them. The same TEID is posted three times: the first post
        ' inserts it, the second, with the TEID now present, updates it, and the third, with
        ' ToBeDeleted set, deletes it.
        Dim entry As New Dictionary(Of String, Object) From {
            {"TEID", teid.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"phase_id", _f.PhaseID.ToString()},
            {"job_code_id", _f.JobCodeID.ToString()}, {"TEHours", 2.5}, {"TEDescription", "Site visit"},
            {"TEDate", New DateTime(2024, 6, 15, 10, 0, 0, DateTimeKind.Utc)}, {"ToBeDeleted", False}}
        Dim getTime = $"GetTimeEntry?{TokenQuery()}&lastupdated=&pwhereclause="

        ' The body is an array of one slip and the answer is an array with one message per slip,
        ' hence the (0); StartsWith leaves room for text after the status.
        Assert.StartsWith("Inserted Successfully", _f.PostJson($"SaveTimeEntryData?{TokenQuery()}", {entry})(0)("Message"))
        Dim saved = Find(_f.GetJson(getTime), "TEID", teid)
        Assert.Equal("Site visit", saved("TEDescription"))
        Assert.Equal("COMPLETE", saved("TEBillStatus"))

        entry("TEDescription") = "Site visit and survey"
        Assert.StartsWith("Updated Successfully", _f.PostJson($"SaveTimeEntryData?{TokenQuery()}", {entry})(0)("Message"))
        Assert.Equal("Site visit and survey", Find(_f.GetJson(getTime), "TEID", teid)("TEDescription"))

        entry("ToBeDeleted") = True
        Assert.StartsWith("Data deleted successfully", _f.PostJson($"SaveTimeEntryData?{TokenQuery()}", {entry})(0)("Message"))
        Assert.Null(Find(_f.GetJson(getTime), "TEID", teid))
    End Sub

    <Fact>
    Public Sub SaveExpenseEntryData_InsertsUpdatesAndDeletes_AsGetExpenseLogShows()
        Dim elid As Guid = Guid.NewGuid()
        Dim entry As New Dictionary(Of String, Object) From {
            {"ELID", elid.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"phase_id", _f.PhaseID.ToString()},
            {"job_code_id", _f.JobCodeID.ToString()}, {"Exp_ID", _f.AccountCodeID.ToString()}, {"Quantity", 40},
            {"ELDescription", "Drive to site"}, {"ELDate", New DateTime(2024, 6, 15, 10, 0, 0, DateTimeKind.Utc)},
            {"EmployeeReimbursable", True}, {"ClientNonReimbursable", False}, {"ToBeDeleted", False}}
        Dim save = $"SaveExpenseEntryData?{TokenQuery()}&baseurl="
        Dim getLog = $"GetExpenseLog?{TokenQuery()}&lastupdated=&pwhereclause="

        Assert.StartsWith("Inserted Successfully", _f.PostJson(save, {entry})(0)("Message"))
        Dim saved = Find(_f.GetJson(getLog), "ELID", elid)
        ' The log names the expense code rather than its ID, and the rate is the code's
        ' default_amount of 0.65, not its cost_rate of 0.5, so 40 units give an ExtPrice of 40 ×
        ' 0.65 = 26.
        Assert.Equal("Mileage", saved("ExpID"))
        Assert.Equal(0.65D, CDec(saved("Rate")))
        Assert.Equal(26D, CDec(saved("ExtPrice")))

        entry("Quantity") = 50
        Assert.StartsWith("Updated Successfully", _f.PostJson(save, {entry})(0)("Message"))
        Assert.Equal(50D, CDec(Find(_f.GetJson(getLog), "ELID", elid)("Quantity")))

        entry("ToBeDeleted") = True
        Assert.StartsWith("Data deleted successfully", _f.PostJson(save, {entry})(0)("Message"))
        Assert.Null(Find(_f.GetJson(getLog), "ELID", elid))
    End Sub

    <Fact>
    Public Sub Receipt_UploadedListedDownloadedAndDeleted()
        Dim elid As Guid = Guid.NewGuid()
        Dim entry As New Dictionary(Of String, Object) From {
            {"ELID", elid.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"Exp_ID", _f.AccountCodeID.ToString()},
            {"Quantity", 1}, {"ELDate", New DateTime(2024, 6, 15, 0, 0, 0, DateTimeKind.Utc)}, {"ToBeDeleted", False}}
        ' The slip is saved first so that the upload has a linked record; this answer is not
        ' checked here.
        _f.PostJson($"SaveExpenseEntryData?{TokenQuery()}&baseurl=", {entry})
        Dim receipt As Byte() = {1, 2, 3, 4, 5}

        ' entryType=2 marks an expense receipt; the file lands in Expense_Receipts under the
        ' project's project_folder_path, which the fixture seeded as ProjectFolder.
        Dim uploaded = _f.PostBytes($"UploadFile?{TokenQuery()}&fileName=receipt.jpg&linkedRecordID={elid}&entryType=2&baseurl=", receipt)
        Assert.Equal("File Uploaded Successfully", uploaded("Message"))
        Assert.True(File.Exists(Path.Combine(_f.ProjectFolder, "Expense_Receipts", "receipt.jpg")))

        Dim files = _f.GetJson($"GetLinkedFiles?{TokenQuery()}&linkedRecordID={elid}")
        Assert.Equal("receipt.jpg", files(0)("Description"))
        Assert.Equal(receipt, _f.GetBytes($"DownloadFile?{TokenQuery()}&linkedID={elid}&baseurl="))

        ' operation=1 removes both the link and the file on disk; once none are left,
        ' GetLinkedFiles answers with a one-element list whose Message is No Files Found, not with
        ' an empty list.
        Assert.Equal("File Deleted Successfully", _f.GetJson($"SaveLinkedFiles?{TokenQuery()}&linkedID={elid}&operation=1")(0)("Message"))
        Assert.False(File.Exists(Path.Combine(_f.ProjectFolder, "Expense_Receipts", "receipt.jpg")))
        Assert.Equal("No Files Found", _f.GetJson($"GetLinkedFiles?{TokenQuery()}&linkedRecordID={elid}")(0)("Message"))
    End Sub

    <Fact>
    Public Sub SaveSubmitalInfo_SubmitsToTheProjectManager_AndAnApprovedSlipCannotBeDeleted()
        Dim teid As Guid = Guid.NewGuid()
        Dim entry As New Dictionary(Of String, Object) From {
            {"TEID", teid.ToString()}, {"Project_ID", _f.ProjectID.ToString()}, {"TEHours", 1}, {"TEDescription", "Meeting"},
            {"TEDate", New DateTime(2024, 6, 16, 0, 0, 0, DateTimeKind.Utc)}, {"ToBeDeleted", False}}
        _f.PostJson($"SaveTimeEntryData?{TokenQuery()}", {entry})
        Dim getTime = $"GetTimeEntry?{TokenQuery()}&lastupdated=&pwhereclause="

        Dim submit As New Dictionary(Of String, Object) From {
            {"LinkedRecordID", teid.ToString()}, {"EntryType", 1}, {"WorkFlowAction", "1"}, {"SentTo", "[[Project Manager]]"}, {"WorkFlowType", "TE"}}
        Assert.Equal("Success", _f.PostJson($"SaveSubmitalInfo?{TokenQuery()}", {submit})(0)("Message"))
        Assert.Equal(_f.ManagerID.ToString(), Find(_f.GetJson(getTime), "TEID", teid)("TEApprovedBy").ToString().ToLowerInvariant())

        ' Action 2, sent to the manager by ID, approves the slip; after that a delete request is
        ' refused and the slip stays in the shared database.
        submit("WorkFlowAction") = "2"
        submit("SentTo") = _f.ManagerID.ToString()
        Assert.Equal("Success", _f.PostJson($"SaveSubmitalInfo?{TokenQuery()}", {submit})(0)("Message"))
        Assert.Equal(1, Find(_f.GetJson(getTime), "TEID", teid)("IsApproved"))

        entry("ToBeDeleted") = True
        Assert.StartsWith("Cannot delete an approved slip", _f.PostJson($"SaveTimeEntryData?{TokenQuery()}", {entry})(0)("Message"))
    End Sub

    <Fact>
    Public Sub CreateNewAccount_AddsAUserWhoCanSignIn()
        Dim account As New Dictionary(Of String, Object) From {{"UserID", "newbie"}, {"Password", "pw1"}, {"FirstName", "New"}, {"LastName", "Bie"}}
        ' This operation takes and answers a single object, not an array; the account stays in the
        ' database, so the second call meets the duplicate.
        Assert.Equal("Account Created Successfully", _f.PostJson("CreateNewAccount", account)("Message"))
        Assert.Equal("Successful", _f.SignIn("pw1", "newbie")("StatusMessage"))
        Assert.Equal("An account with this User ID already exists", _f.PostJson("CreateNewAccount", account)("Message"))
    End Sub

    <Fact>
    Public Sub GetGlobalSettings_ReadsTheSetting_OrGivesTheDefault()
        ' AOEOTestSetting is seeded as on in AOSTable; a name with no row gives back defaultValue.
        Assert.Equal("on", _f.GetJson($"GetGlobalSettings?tokenid={_f.Token}&paramID=AOEOTestSetting&defaultValue=off")(0)("Message"))
        Assert.Equal("off", _f.GetJson($"GetGlobalSettings?tokenid={_f.Token}&paramID=NoSuchSetting&defaultValue=off")(0)("Message"))
    End Sub

    <Fact>
    Public Sub GetVersion_AnswersTheServiceVersion()
        ' GetVersion answers with raw text, decoded as ASCII, that must equal the file version of
        ' the service assembly the test project loads.
        Dim version = System.Text.Encoding.ASCII.GetString(_f.GetBytes("GetVersion"))
        Assert.Equal(Diagnostics.FileVersionInfo.GetVersionInfo(GetType(Global.AOEOWebService.AOOService).Assembly.Location).FileVersion, version)
    End Sub
End Class
