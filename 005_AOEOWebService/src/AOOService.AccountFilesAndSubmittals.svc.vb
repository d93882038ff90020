Imports System.IO
Imports System.Data.SqlClient
Imports System.ServiceModel.Web
Imports System.Web.Hosting
Imports EvvaNex.GlobalProc

Partial Public Class AOOService

    ''' <summary>Operations of SaveLinkedFiles.</summary>
    Private Enum LinkedFileOperation
        ''' <summary>
        ''' Delete is the only operation SaveLinkedFiles carries out. Any other pOperation value is
        ''' answered with "Unknown operation", and the file and its link are left as they are.
        ''' </summary>
        Delete = 1
    End Enum

    ''' <summary>
    ''' Creates a user account (logon, password, name) in the data file named by the INI the Admin
    ''' app writes, as ValidateUser's local mode reads it. The new user can then sign in.
    ''' </summary>
    Public Function CreateNewAccount(pAccount As AccountData) As ReturnStatus Implements IAOOService.CreateNewAccount
        ' ID stays Guid.Empty on every failure path. Only a fully created account sets it to the
        ' new user_id, so a client can tell success by a non-empty ID.
        Dim Result As New ReturnStatus With {.ID = Guid.Empty}
        ' These checks run before any file or database access. FirstName and LastName may be
        ' Nothing, because they are always appended to "" before use.
        If pAccount Is Nothing OrElse String.IsNullOrEmpty(pAccount.UserID) OrElse String.IsNullOrEmpty(pAccount.Password) Then
            Result.Message = "User ID and Password are required"
            Return Result
        End If
        ' ApplicationPhysicalPath ends in a separator, so GetParent gives the application folder
        ' itself and Parent the folder above it. For an application at C:\Sites\Svc\ the INI is
        ' read from C:\Sites\Setting\AO2015Setting.ini.
        Dim iniFilePath As String = Directory.GetParent(HostingEnvironment.ApplicationPhysicalPath).Parent.FullName & "\Setting\AO2015Setting.ini"
        Dim sProductionMode As String = ff_GetSettings("APPSETTINGS", "BQAPPMODE", iniFilePath)
        ' An empty BQAPPMODE means no data file has been set up. Any mode containing "NEW" is
        ' refused too, whatever its case, because it is upper-cased before the test.
        If sProductionMode = "" Or sProductionMode.ToUpper().Contains("NEW") Then
            Result.Message = "Error: There is no information about the datafile in ini file. File Path: " & iniFilePath
            Return Result
        End If
        ' Equals compares case-sensitively, so only the exact text "SQL" passes.
        If Not ff_GetSettings("APPSETTINGS", "DataProvider", iniFilePath).Equals("SQL") Then
            Result.Message = "Error: This application can only work with SQL data file."
            Return Result
        End If
        ' Of the INI values, only PWD goes through BQDecrypt. The server, catalog and login are
        ' used as written.
        Dim sConnection As String = "Data Source=" & ff_GetSettings("APPSETTINGS", "ServerName", iniFilePath) & ";Initial Catalog=" & ff_GetSettings("APPSETTINGS", "InitialCatalog", iniFilePath) &
                                    ";User ID=" & ff_GetSettings("APPSETTINGS", "UID", iniFilePath) & ";Password=" & BQDecrypt(ff_GetSettings("APPSETTINGS", "PWD", iniFilePath)) & ";"
        ' Any exception while connecting or inserting ends up in Message, with ID still empty. The
        ' inserts run without a transaction, so rows written before a failing statement remain.
        Try
            ' Using closes the connection on every path out, including the early return for a
            ' duplicate logon.
            Using cnGlobal As New SqlConnection(sConnection)
                cnGlobal.Open()
                ' Unlike gf_IsWebUser, this count has no is_deleted or is_active filter. A logon
                ' held by a deleted or inactive user therefore also counts as taken.
                Dim Cmd As New SqlCommand("SELECT COUNT(*) FROM user_table WHERE user_logon = @user_logon", cnGlobal)
                Cmd.Parameters.AddWithValue("@user_logon", pAccount.UserID)
                If CInt(Cmd.ExecuteScalar()) > 0 Then
                    Result.Message = "An account with this User ID already exists"
                    Return Result
                End If
                ' The four keys are made before any insert because the rows reference each other.
                ' user_table points at the contact, user_hr and sync options rows, and those rows
                ' point back at newID.
                Dim newID As Guid = Guid.NewGuid(), contactID As Guid = Guid.NewGuid(), hrID As Guid = Guid.NewGuid(), syncID As Guid = Guid.NewGuid()
                ' The user as the program's user creation (pref_User_functions.InsertUser) makes one: in
                ' the default workgroup with its rights, reports and home panels, a user_hr row (the rates
                ' and time-slip defaults time entries read), sync options, and a contact (which invoices
                ' and employee lists join) with an address per address tab holding the default
                ' communication types.
                For Each sSQL As String In {
                    "INSERT INTO user_table (user_id, user_logon, user_password, clc_user_name, is_active, status, is_licensed, ol_client_id, create_date, modify_date, security_group_id, contact_id, user_hr_id, user_sync_options_id, calendar_view, todo_look_ahead, web_map_url_id, time_project_vl_format, skype_default_option, flag_maintain_state) " &
                        "SELECT @user_id, @user_logon, @user_password, @clc_user_name, 1, 'Active', 0, 1, @create_date, @create_date, (SELECT TOP 1 security_group_id FROM security_group WHERE is_default <> 0 AND ol_client_id = 1), @contact_id, @user_hr_id, @user_sync_options_id, 'Weekly', 7, " &
                        "(SELECT TOP 1 vl_values_id FROM value_lists_values WHERE vl_id = 22 AND name = 'Google Maps' AND ol_client_id = 1), 1, ISNULL((SELECT TOP 1 use_skype FROM preferences_user_defaults WHERE ol_client_id = 1), 0), 1",
                    "INSERT INTO user_hr (user_hr_id, user_id, ol_client_id, bill_rate, cost_rate, dpe_salary, dse_salary, req_hours1, req_hours2, req_hours3, req_hours4, req_hours5, req_hours6, req_hours7, is_te_prefilled, time_expense_slip_date_option, time_expense_slip_proj_option, time_expense_slip_emp_option, time_expense_slip_type_option) " &
                        "SELECT @user_hr_id, @user_id, 1, ISNULL(MAX(charge_rate), 0), ISNULL(MAX(cost_rate), 0), ISNULL(MAX(dpe_salary), 0), ISNULL(MAX(dse_salary), 0), 0, 8, 8, 8, 8, 8, 0, 1, 'Current Date', 'Blank', 'Current User', 'Time' FROM preferences_user_defaults WHERE ol_client_id = 1",
                    "INSERT INTO user_sync_options (user_sync_options_id, user_id, ol_client_id, mac_contacts_client, mac_events_client, email_signature_type, sync_emails_flag, use_sync_flag, mac_email_client, pc_client, flag_attachments_encoded) " &
                        "VALUES (@user_sync_options_id, @user_id, 1, 'AddrBook', 'iCal', 'Text', 1, 1, 'AppleMail', 'Outlook', 1)",
                    "INSERT INTO contact (contact_id, contact_name, ol_client_id, company_name, category, user_id, account_number, first_name, last_name, name_suffix, clc_contact_name_display, clc_sync_method, misc_comments, misc_keywords, misc_referred, misc_assignedto, create_date, modify_date, created_by_id, modified_by_id, clc_account_balance, old_fmp_id, clc_primary_communication, clc_retainer_balance) " &
                        "SELECT @contact_id, @clc_user_name, 1, ISNULL((SELECT TOP 1 company_name FROM ol_client WHERE ol_client_id = 1), ''), '', @user_id, '', @first_name, @last_name, '', @clc_user_name, 'Outlook', '', '', '', @empty, @create_date, @create_date, @user_id, @user_id, 0, NEWID(), '', 0",
                    "INSERT INTO address (address_id, contact_id, ol_client_id, tab_number, tab_name, first_name, last_name, company_name, billing_flag, directory_flag, sync_flag, qblinkid, create_date, modify_date, created_by_id, modified_by_id) " &
                        "SELECT NEWID(), @contact_id, 1, RANK() OVER (ORDER BY sort_order), CONVERT(varchar(100), description), @first_name, @last_name, ISNULL((SELECT TOP 1 company_name FROM ol_client WHERE ol_client_id = 1), ''), 0, 0, 0, '', @create_date, @create_date, @empty, @empty FROM value_lists_values WHERE vl_id = 19 AND ISNULL(description, '') <> ''",
                    "INSERT INTO communications (communication_id, ol_Client_ID, description, extension, communication_type_id, sort_order, shuffle, address_id, contact_id, system_type_id, qblinkid) " &
                        "SELECT NEWID(), 1, '', '', CT.communication_type_id, CT.sort_order, 0, A.address_id, A.contact_id, CT.system_type_id, '' FROM address A, pref_communication_types CT WHERE A.contact_id = @contact_id AND CT.addflag <> 0",
                    "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), report_id, @user_id, ISNULL(is_allowed, 0), 1 FROM security_group_report WHERE security_group_id = (SELECT security_group_id FROM user_table WHERE user_id = @user_id)",
                    "INSERT INTO user_security_privilege (user_security_privilege_id, security_privilege_id, user_id, is_allowed, ol_client_id) SELECT NEWID(), security_privilege_id, @user_id, ISNULL(is_allowed, 0), 1 FROM security_group_privilege WHERE security_group_id = (SELECT security_group_id FROM user_table WHERE user_id = @user_id)",
                    "INSERT INTO home (home_id, home_name, home_master_id, user_id, flag_system, ol_client_id) SELECT NEWID(), form_name, home_master_id, @user_id, CASE WHEN form_name IN ('News', 'TimeExpense', 'Appointments', 'ToDo', 'Invoicing', 'Profitability') THEN 1 ELSE 0 END, 1 FROM home_master"}
                    ' Order matters here. The communications insert reads the address rows
                    ' inserted just before it, and both security inserts read the
                    ' security_group_id of the user_table row inserted first. Each statement gets
                    ' a fresh command bound with all eleven values, whether it uses them or not,
                    ' so one loop body serves all nine statements.
                    Cmd = New SqlCommand(sSQL, cnGlobal)
                    Cmd.Parameters.AddWithValue("@user_id", newID)
                    Cmd.Parameters.AddWithValue("@user_logon", pAccount.UserID)
                    Cmd.Parameters.AddWithValue("@user_password", pAccount.Password)
                    ' The display name drops a missing part and its space. "Ann" with an empty
                    ' last name gives "Ann", and two empty parts give "".
                    Cmd.Parameters.AddWithValue("@clc_user_name", (pAccount.FirstName & " " & pAccount.LastName).Trim())
                    Cmd.Parameters.AddWithValue("@first_name", pAccount.FirstName & "")
                    Cmd.Parameters.AddWithValue("@last_name", pAccount.LastName & "")
                    ' Now is read once per statement, so the create_date of the nine inserts can
                    ' differ slightly.
                    Cmd.Parameters.AddWithValue("@create_date", Now)
                    Cmd.Parameters.AddWithValue("@contact_id", contactID)
                    Cmd.Parameters.AddWithValue("@user_hr_id", hrID)
                    Cmd.Parameters.AddWithValue("@user_sync_options_id", syncID)
                    ' Guid.Empty fills misc_assignedto and the address rows' created_by_id and
                    ' modified_by_id.
                    Cmd.Parameters.AddWithValue("@empty", Guid.Empty)
                    Cmd.ExecuteNonQuery()
                Next
                ' This line is reached only after all nine statements ran without an exception.
                Result.ID = newID
                Result.Message = "Account Created Successfully"
            End Using
        Catch ex As Exception
            Result.Message = "Error creating account: " & ex.Message
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Saves the posted file as the receipt of an entry, where DownloadFile looks for it (the
    ''' project's Expense_Receipts folder, or UploadPath\database on the cloud host), and links it
    ''' to the entry.
    ''' </summary>
    Public Function UploadFile(pTokenID As String, pEmployeeID As String, pfileName As String, plinkedRecordID As String, pEntryType As Integer, pBaseUrl As String, imageStream As Stream) As ReturnStatus Implements IAOOService.UploadFile
        ' ID echoes plinkedRecordID. When that text is not a Guid, TryParse leaves Guid.Empty, and
        ' the project lookup below then finds no row.
        Dim Result As New ReturnStatus
        Guid.TryParse(plinkedRecordID, Result.ID)
        Dim cnGlobal As New SqlConnection(ValidateToken(pTokenID, False))
        ' A failure to open is swallowed here. The State check below turns it into "Authentication
        ' Failed".
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try
        If cnGlobal.State <> ConnectionState.Open Then
            Result.Message = "Authentication Failed"
            Return Result
        End If
        Try
            ' GetFileName keeps only the last path part the client sends, so "..\x\r.jpg" is saved
            ' as "r.jpg" inside sFolder.
            Dim sFileName As String = Path.GetFileName(pfileName & "")
            ' The folder is chosen the same way SaveLinkedFiles chooses it for
            ' GetAttachementFilePath, so a later read or delete looks in the same place.
            Dim sFolder As String = fp_GetOnlineUploadFolder(pBaseUrl, cnGlobal)
            If sFolder = "" Then
                Dim Cmd As New SqlCommand("SELECT project_id FROM time_expense WHERE time_expense_id = @time_expense_id", cnGlobal)
                Cmd.Parameters.AddWithValue("@time_expense_id", Result.ID)
                ' When no entry has this ID, ExecuteScalar gives Nothing, and Convert.ToString
                ' turns that into "" rather than throwing.
                sFolder = get_DocumentPath(Convert.ToString(Cmd.ExecuteScalar()), cnGlobal)
                ' The document path is joined without a separator, exactly as
                ' gf_GetAttachementFilePath does, so both build the same folder name.
                If Not String.IsNullOrEmpty(sFolder) Then sFolder &= "Expense_Receipts"
            End If
            ' Nothing is written when no folder was found or the name has no file part, for
            ' example a pfileName ending in "\".
            If String.IsNullOrEmpty(sFolder) OrElse sFileName = "" Then
                Result.Message = "Error uploading file: no folder for this entry's project"
            Else
                ' CreateDirectory does nothing when the folder already exists.
                Directory.CreateDirectory(sFolder)
                ' FileMode.Create overwrites an earlier receipt of the same name in that folder.
                Using fs As New FileStream(Path.Combine(sFolder, sFileName), FileMode.Create)
                    imageStream.CopyTo(fs)
                End Using
                ' The file is written before the link is made. If no entry matches both this ID
                ' and pEntryType, the file stays on disk and the message reports the entry as not
                ' found.
                If UpdateTEELFromLinkedFiles(plinkedRecordID, sFileName, pEntryType.ToString(), cnGlobal) Then
                    Result.Message = "File Uploaded Successfully"
                Else
                    Result.Message = "Error uploading file: entry not found"
                End If
            End If
        Catch ex As Exception
            Result.Message = "Error uploading file: " & ex.Message
        End Try
        ' The connection is closed after the Try block whether or not the upload succeeded.
        cnGlobal.Close()
        Return Result
    End Function

    ''' <summary>Changes the file linked to an entry; Delete removes the file and the link.</summary>
    Public Function SaveLinkedFiles(pTokenID As String, pEmployeeID As String, pLinkedFileID As String, pOperation As Integer) As List(Of ReturnStatus) Implements IAOOService.SaveLinkedFiles
        Dim ReturnList As New List(Of ReturnStatus)
        Dim Result As New ReturnStatus
        ' ID is handled as in UploadFile: text that is not a Guid leaves it as Guid.Empty.
        Guid.TryParse(pLinkedFileID, Result.ID)
        ReturnList.Add(Result)
        Dim cnGlobal As New SqlConnection(ValidateToken(pTokenID, False))
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try
        If cnGlobal.State <> ConnectionState.Open Then
            Result.Message = "Authentication Failed"
            Return ReturnList
        End If
        Try
            If pOperation <> LinkedFileOperation.Delete Then
                Result.Message = "Unknown operation"
            Else
                ' An empty base URL is passed, so on the cloud host the receipt is looked for in
                ' UploadPath\database. Elsewhere it is looked for in the project's
                ' Expense_Receipts folder.
                Dim sFilePath As String = GetAttachementFilePath(pLinkedFileID, cnGlobal, fp_GetOnlineUploadFolder("", cnGlobal))
                If sFilePath = "" Then
                    Result.Message = "No Files Found"
                Else
                    ' A file already gone from disk is not an error; the link is still cleared.
                    If File.Exists(sFilePath) Then File.Delete(sFilePath)
                    ' The slip's own type is read back so that the slip_type_id condition in
                    ' UpdateTEELFromLinkedFiles matches. NULL counts as 1 on both sides.
                    Dim Cmd As New SqlCommand("SELECT ISNULL(slip_type_id, 1) FROM time_expense WHERE time_expense_id = @time_expense_id", cnGlobal)
                    Cmd.Parameters.AddWithValue("@time_expense_id", Result.ID)
                    ' With an empty file name, the update sets flag_receipt to 0 and the receipt
                    ' name to NULL.
                    UpdateTEELFromLinkedFiles(pLinkedFileID, "", Cmd.ExecuteScalar().ToString(), cnGlobal)
                    Result.Message = "File Deleted Successfully"
                End If
            End If
        Catch ex As Exception
            Result.Message = "Error saving linked file: " & ex.Message
        End Try
        cnGlobal.Close()
        Return ReturnList
    End Function

    ''' <summary>Records each submittal step (submit, approve, reject) of a time or expense entry.</summary>
    Public Function SaveSubmitalInfo(pTokenID As String, pEmployeeID As String, pWorkFlowList As List(Of WorkFlowData)) As List(Of ReturnStatus) Implements IAOOService.SaveSubmitalInfo
        ' The list holds one ReturnStatus per item, in the order of pWorkFlowList. Only a failed
        ' authentication gives a single entry with Guid.Empty instead.
        Dim ReturnList As New List(Of ReturnStatus)
        Dim cnGlobal As New SqlConnection(ValidateToken(pTokenID, False))
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try
        If cnGlobal.State <> ConnectionState.Open Then
            ReturnList.Add(New ReturnStatus With {.ID = Guid.Empty, .Message = "Authentication Failed"})
            Return ReturnList
        End If
        For Each Item As WorkFlowData In pWorkFlowList
            Dim Result As New ReturnStatus
            Guid.TryParse(Item.LinkedRecordID, Result.ID)
            ' Each item gets its own WorkFlow object, and all of them share the one open
            ' connection.
            Dim objWorkFlow As New EvvaNex.WorkFlow(cnGlobal)
            objWorkFlow.LinkedRecordID = Item.LinkedRecordID
            objWorkFlow.EntryType = Item.EntryType
            objWorkFlow.WorkFlowAction = Item.WorkFlowAction
            ' ActionBy and EmployeeID both come from the request's pEmployeeID, never from the
            ' item.
            objWorkFlow.ActionBy = pEmployeeID
            objWorkFlow.EmployeeID = pEmployeeID
            objWorkFlow.SentTo = Item.SentTo
            objWorkFlow.Notes = Item.Notes & String.Empty
            objWorkFlow.WorkFlowType = Item.WorkFlowType
            ' The text SaveWorkflow returns is passed on unchanged as the item's message.
            Result.Message = objWorkFlow.SaveWorkflow()
            ReturnList.Add(Result)
        Next
        cnGlobal.Close()
        Return ReturnList
    End Function

    ''' <summary>
    ''' As DownloadFile: on the cloud host (no base URL) files live in UploadPath\database;
    ''' elsewhere "" (the project's own folder).
    ''' </summary>
    Private Function fp_GetOnlineUploadFolder(ByVal pBaseUrl As String, ByVal cnGlobal As SqlConnection) As String
        ' This branch is taken only when no base URL is given and the request's base URI host
        ' contains the cloud host name. It reads the current WCF web request, so it needs a web
        ' operation context. For a database named Firm1 the folder is UploadPath\Firm1.
        If pBaseUrl = "" AndAlso WebOperationContext.Current.IncomingRequest.UriTemplateMatch.BaseUri.Host.Contains("cloudhost.example") Then
            Return Path.Combine(My.MySettings.Default.UploadPath, cnGlobal.Database)
        End If
        ' An empty result tells callers to fall back to the project's Expense_Receipts folder.
        Return String.Empty
    End Function
End Class
