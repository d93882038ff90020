Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Configuration

Public Class pref_User_functions
    ''' <summary>
    ''' Returns every account code as a single column named ID, built as the name, the marker " |.
    ''' ", and the numeric id. Example: name "Travel" with id 12 gives "Travel |. 12", so a caller
    ''' can split on that marker to get the id back. DISTINCT removes identical text pairs, rows are
    ''' sorted by name, and with no codes the result is an empty table that still has the ID column.
    ''' The method opens and disposes its own connection instead of using the session connection.
    ''' </summary>
    Public Shared Function gf_getAccountCodes() As DataTable
        Dim cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString())
        Try
            ' A newly built connection is always closed, so this check always opens it; the check
            ' only matters if the construction above changes.
            If cn.State <> ConnectionState.Open Then cn.Open()
            Dim cms As SqlClient.SqlCommand = cn.CreateCommand
            With cms
                .CommandText = "SELECT distinct name + ' |. ' + CONVERT(VARCHAR(50),account_code_id) as ID From account_code order by name asc "
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
            End With
            Dim obj_dt As DataTable
            obj_dt = New DataTable("Account_code")
            ' Fill runs the command on the connection that is already open and leaves it open; the
            ' Finally block below disposes it even when Fill throws, so no connection outlives the
            ' call.
            Dim da = New SqlClient.SqlDataAdapter(cms)
            da.Fill(obj_dt)
            Return obj_dt
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Reads one user's cost rate from user_hr. ISNULL turns a stored null into 0. When no user_hr
    ''' row matches, ExecuteScalar returns Nothing and Decimal.Parse throws, so callers must pass a
    ''' user that already has an HR row (InsertUser creates one for every new user).
    ''' </summary>
    Public Shared Function gf_GetCostRate(ByVal user_id As Guid) As Decimal
        Dim cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString())
        Try
            If cn.State <> ConnectionState.Open Then cn.Open()
            Dim cms As SqlClient.SqlCommand = cn.CreateCommand
            With cms
                .CommandText = "SELECT isnull(cost_rate,0) FROM user_hr WHERE user_id = @user_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With
            ' ExecuteScalar returns an Object; it is converted to a string and parsed under the
            ' current culture, so the database decimal must read back in that culture's format.
            Return Decimal.Parse(cms.ExecuteScalar())
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Upserts one user's search flag for a contact, event or email. It first tries an UPDATE and
    ''' returns 1 if any row matched; otherwise it INSERTs a new row with a fresh Guid key and
    ''' returns the INSERT's row count. syncid arrives as text: the UPDATE sends it as NVarChar,
    ''' while the INSERT parses it as a Guid for contacts and emails and as a Decimal for events. A
    ''' badly formatted syncid therefore fails only on the insert path, with a FormatException.
    ''' </summary>
    Public Shared Function gf_AddUpdateUserSyncOptions(ByVal user_id As Guid, ByVal syncid As String, ByVal UsersyncType As UserSync, ByVal isActive As Byte) As Integer
        Dim cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString())
        Try
            If cn.State <> ConnectionState.Open Then cn.Open()
            Dim cms As SqlClient.SqlCommand = cn.CreateCommand
            Dim tblUserStr As String = ""  '' default to empty
            Dim tblWhereStr As String = ""  '' default to empty

            ' Chooses the table from the enum. Any value other than contact or event falls to the
            ' email table. Example: UserSync.event gives user_sync_event.
            Select Case UsersyncType
                Case UserSync.contact
                    tblUserStr = "user_sync_contact"
                Case UserSync.event
                    tblUserStr = "user_sync_event"
                Case Else
                    tblUserStr = "user_sync_email"
            End Select


            ' Chooses the key column with the same three cases, so table and column stay paired
            ' (event gives event_id). The two Select blocks must be changed together.
            Select Case UsersyncType
                Case UserSync.contact
                    tblWhereStr = "contact_id"
                Case UserSync.event
                    tblWhereStr = "event_id"
                Case Else
                    tblWhereStr = "email_id"
            End Select
            With cms
                ' Table and column names come only from the fixed strings chosen above, never from
                ' caller text; the three values travel as parameters.
                .CommandText = "update " & tblUserStr & " set flag_for_search=@flag_for_search where " & tblWhereStr & " =@syncid and user_id=@user_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                ' The Byte isActive is sent as an Int into flag_for_search; 0 and 1 are the values
                ' that InsertUser-style defaults use elsewhere.
                .Parameters.Add(New SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                .Parameters.Add(New SqlClient.SqlParameter("@syncid", SqlDbType.NVarChar)).Value = syncid
                .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With
            ' Rows affected above zero means a row for this user and sync id already existed.
            ' Every matching row was updated, and the method reports 1 whatever the actual count.
            If cms.ExecuteNonQuery > 0 Then
                Return 1
            Else
                With cms
                    ' The UPDATE's three parameters are still on the command; clearing them is
                    ' needed because the INSERT re-adds @flag_for_search and @user_id under the
                    ' same names, and duplicate names would break execution.
                    .Parameters.Clear()
                    If UsersyncType = UserSync.contact Then
                        .CommandText = "insert into user_sync_contact(user_sync_contact_id,user_id,contact_id,flag_for_search) values(@user_sync_contact_id,@user_id,@contact_id,@flag_for_search)"
                        .Parameters.Add(New SqlClient.SqlParameter("@user_sync_contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        .Parameters.Add(New SqlClient.SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                        .Parameters.Add(New SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                    ElseIf UsersyncType = UserSync.event Then
                        .CommandText = "insert into user_sync_event(user_sync_event_id,user_id,event_id,flag_for_search) values(@user_sync_event_id,@user_id,@event_id,@flag_for_search)"
                        .Parameters.Add(New SqlClient.SqlParameter("@user_sync_event_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        .Parameters.Add(New SqlClient.SqlParameter("@event_id", SqlDbType.Decimal)).Value = Decimal.Parse(syncid)
                        .Parameters.Add(New SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                    ElseIf UsersyncType = UserSync.email Then
                        .CommandText = "insert into user_sync_email(user_sync_email_id,user_id,email_id,flag_for_search) values(@user_sync_email_id,@user_id,@email_id,@flag_for_search)"
                        .Parameters.Add(New SqlClient.SqlParameter("@user_sync_email_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                        .Parameters.Add(New SqlClient.SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                        .Parameters.Add(New SqlClient.SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                    End If
                    ' @user_id is added once after the branch because all three INSERT statements
                    ' use it.
                    .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                End With
                ' Returns the INSERT's affected-row count, normally 1, so callers see 1 on both
                ' the update and the insert path.
                Return cms.ExecuteNonQuery
            End If
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the license and security group edits made in the user grid. Only rows whose hidden
    ''' hdnRowChanged field reads "RowChanged" are processed. Cells(0) holds the user id and
    ''' Cells(1) the group id as last saved. For each changed row the order is: paid-license cap,
    ''' the two last-administrator guards, saving the licensed flag and group, and then rebuilding
    ''' per-user privileges and reports if the group changed. A rejected row has its controls put
    ''' back, is skipped, and does not stop the loop.
    ''' </summary>
    Public Shared Sub gridUserUpdate(ByRef gridUser As DataGrid)
        Dim cmd_str As String

        Dim user_no As String
        Dim MyObj_user As users
        Dim Myobj_user_security_privilege As user_security_privilege
        Dim Myobj_user_security_report As user_security_report

        ' Several rows can fail in one call, but only the first failure shows an alert; later
        ' rejections are silent.
        Dim MsgPopup As Boolean = False  '' switch to make sure we popup only once!
        Dim iNumUserCheck As Integer
        ' indexUsLic is never changed, so the loop always starts at the first grid row.
        Dim indexUsLic As Integer = 0 '' preset to zero
        For iNumUserCheck = indexUsLic To gridUser.Items.Count - 1
            ' Concatenating with "" turns a Nothing Value into "", so a row without the hidden
            ' field compares as unchanged instead of throwing.
            If String.Concat(CType(gridUser.Items(iNumUserCheck).FindControl("hdnRowChanged"), HiddenField).Value, "") <> "RowChanged" Then
                Continue For
            End If
            ''resetting
            CType(gridUser.Items(iNumUserCheck).FindControl("hdnRowChanged"), HiddenField).Value = ""

            ' The cap is enforced only when a paid-user count is set (greater than zero) and the
            ' row's Licensed box is ticked; unticking a license is never limited here.
            If TimeLockRegLic.gvi_NumOfPaidUsers > 0 AndAlso CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked Then
                '' Check the number of licensed users against the maximum number of users allowed
                user_no = "SELECT COUNT(*) FROM [user_table] WHERE is_licensed <> 0 AND user_id <> '" & Guid.Parse(gridUser.Items(iNumUserCheck).Cells(0).Text).ToString() & "';"
                user_no = gf_ExecuteQueryScalar(user_no, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer")
                ' Val reads the leading number of the returned text; text with no number counts as
                ' 0, which lets the row through.
                If Val(user_no) >= TimeLockRegLic.gvi_NumOfPaidUsers Then
                    ' The box is unticked because the row is skipped without saving, so the grid
                    ' shows the value the database still has.
                    CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked = False
                    cmd_str = "Number of authorized users: " & TimeLockRegLic.gvi_NumOfPaidUsers & vbCrLf
                    cmd_str = cmd_str & "Number of Users Marked as ArchiOffice Users: " & user_no & vbCrLf
                    cmd_str = cmd_str & vbCrLf
                    cmd_str = cmd_str & "If you would like to obtain additional user licenses, please " & vbCrLf
                    cmd_str = cmd_str & "contact Example Vendor Co. at (555) 010-0100 or via " & vbCrLf
                    cmd_str = cmd_str & "email at sales@vendor.example" & vbCrLf
                    ' The fixed product word in the message text is replaced with gs_ProductMode,
                    ' so the alert names whichever product mode is running.
                    cmd_str = cmd_str.Replace("ArchiOffice", gs_ProductMode)
                    If MsgPopup = False Then
                        Alert.Show(cmd_str)
                        MsgPopup = True
                    End If
                    Continue For
                End If
            End If

            ' Cells(1) holds the group before the edit. The guards below run only for users whose
            ' saved group is this fixed id, which is the same id gf_IsLastAdministratorAccount
            ' counts.
            If gridUser.Items(iNumUserCheck).Cells(1).Text = "00000001-0000-0000-0000-000000000000" Then
                If gridUser.Items(iNumUserCheck).Cells(1).Text <> CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedItem.Value Then
                    ' gf_IsLastAdministratorAccount is declared As Integer, so its Boolean result
                    ' arrives as -1 or 0; -1 compares equal to True here.
                    If gf_IsLastAdministratorAccount(gridUser.Items(iNumUserCheck).Cells(0).Text) = True Then
                        'Cancel edit
                        CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedValue = "00000001-0000-0000-0000-000000000000"
                        CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked = True
                        cmd_str = "The user account is the last Administrator account."
                        cmd_str = cmd_str & "\nWorkgroup of this user cannot be changed."
                        cmd_str = cmd_str & "\nYou need at least one Administrator account."
                        If MsgPopup = False Then
                            Alert.Show(cmd_str)
                            MsgPopup = True
                        End If
                        Continue For
                    End If
                End If
                ''Workaround for a .net bug. When chkLicensed checkbox is checked and disabled,
                ''the triger RowUpdated is not passing the Checked state this checkbox
                If CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked = False Then
                    ' Refuses to unlicense the last licensed administrator, because a user without
                    ' a license would no longer be counted by the last-administrator query.
                    If gf_IsLastAdministratorAccount(gridUser.Items(iNumUserCheck).Cells(0).Text) = True Then
                        'Cancel edit'
                        CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked = True
                        cmd_str = "The user account is the last Administrator account."
                        cmd_str = cmd_str & "\nLicense of this user cannot be unset."
                        cmd_str = cmd_str & "\nYou need at least one Administrator account."
                        If MsgPopup = False Then
                            Alert.Show(cmd_str)
                            MsgPopup = True
                        End If
                        Continue For
                    End If
                End If
            End If
            MyObj_user = New users
            ' VB converts True to -1, and Math.Abs makes it 1, so is_licensed is stored as 1 or 0.
            MyObj_user.is_licensed = Math.Abs(CType(CType(gridUser.Items(iNumUserCheck).FindControl("chkLicensed"), CheckBox).Checked, Integer))
            ' Only the licensed flag and the group are set on a fresh users object before
            ' Update_users writes them for the id in Cells(0).
            MyObj_user.security_group_id = Guid.Parse(CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedItem.Value)
            MyObj_user.Update_users(Guid.Parse(gridUser.Items(iNumUserCheck).Cells(0).Text))

            ' The group comparison runs after the save, against the pre-edit group in Cells(1).
            If gridUser.Items(iNumUserCheck).Cells(1).Text <> CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedItem.Value Then
                'Delete all user security privileges and reports
                Myobj_user_security_report = New user_security_report
                ' Existing per-user reports and privileges are deleted before
                ' fp_Fill_Security_Group copies the new group's set, because that routine only
                ' inserts; without the delete, the old and new entries would both remain.
                Myobj_user_security_report.Delete_user_security_report_by_user_id(Guid.Parse(gridUser.Items(iNumUserCheck).Cells(0).Text))
                Myobj_user_security_privilege = New user_security_privilege
                Myobj_user_security_privilege.Delete_user_security_privilege_by_user_id(Guid.Parse(gridUser.Items(iNumUserCheck).Cells(0).Text))
                'User selected another group
                fp_Fill_Security_Group(CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedItem.Value, gridUser.Items(iNumUserCheck).Cells(0).Text)
                ' Writing the new group into Cells(1) makes it the saved value, so the guards and
                ' this comparison see the right baseline if the row is handled again during the
                ' same page life.
                gridUser.Items(iNumUserCheck).Cells(1).Text = CType(gridUser.Items(iNumUserCheck).FindControl("ddGroup"), DropDownList).SelectedItem.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Answers whether no other active, licensed, not-deleted user belongs to the fixed group id.
    ''' It does not check that pUserID is in that group itself; gridUserUpdate checks that first.
    ''' Because the function is declared Integer, True comes back as -1 and False as 0. Guid.Parse
    ''' throws on a malformed id.
    ''' </summary>
    Public Shared Function gf_IsLastAdministratorAccount(ByVal pUserID As String) As Integer
        '' Returns True if account is last enabled Administrator account
        Dim msgstr As String
        ' A null is_deleted counts as not deleted, matching the grid query in bindGridUser.
        msgstr = "SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '00000001-0000-0000-0000-000000000000' AND user_id <> '" & Guid.Parse(pUserID).ToString() & "';"
        gf_IsLastAdministratorAccount = (gf_ExecuteQueryScalar(msgstr, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer") = 0)
    End Function

    ''' <summary>
    ''' Deletes the user on the clicked grid row and returns 1 when the user and the dependent rows
    ''' are removed, otherwise 0. Checks run in this order: another administrator must remain, in
    ''' HOST mode the user must not be linked to an online account, and users cannot delete
    ''' themselves. Only after Delete_users succeeds are that user's reports, privileges and home
    ''' rows removed.
    ''' </summary>
    Public Shared Function gridUser_DeleteCommand(ByRef e As System.Web.UI.WebControls.DataGridCommandEventArgs) As Integer
        Dim MyObj_user As users
        Dim Myobj_user_security_privilege As user_security_privilege
        Dim Myobj_user_security_report As user_security_report
        Dim MyObj_home As home
        Dim msgstr As String

        '' Check that there are other Administrator accounts
        msgstr = "SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '00000001-0000-0000-0000-000000000000' AND user_id <> '" & Guid.Parse(e.Item.Cells(0).Text).ToString() & "';"
        ' "Not count > 0" is true only when the count is zero.
        If Not gf_ExecuteQueryScalar(msgstr, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "integer") > 0 Then
            msgstr = "This user account is the last Administrator account."
            msgstr = msgstr & vbCr
            msgstr = msgstr & "This user cannot be deleted."
            msgstr = msgstr & vbCr
            msgstr = msgstr & "You need at least one Administrator account."
            msgstr = msgstr & vbCr
            Alert.Show(msgstr)
            ' Exit Function leaves the Integer return value at its default, so blocked deletions
            ' return 0, the same as a failed delete.
            Exit Function
        End If

        ' The online-link check applies only when the session runs in HOST mode; in other modes
        ' onlineactid is not consulted.
        If HttpContext.Current.Session("MODE") = "HOST" Then
            msgstr = "SELECT onlineactid FROM [user_table] WHERE user_id = '" & Guid.Parse(e.Item.Cells(0).Text).ToString() & "';"
            msgstr = gf_ExecuteQueryScalar(msgstr, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' Any non-empty onlineactid means the user is linked. gf_MakeOnlineUser sets this
            ' column after it creates the online account.
            If msgstr <> "" Then
                msgstr = "This user is linked to ArchiOffice Online." & vbCr
                msgstr = msgstr & "This user cannot be deleted." & vbCr
                Alert.Show(msgstr)
                Exit Function
            End If
        End If

        MyObj_user = New users
        ' The row's id text is compared with the session user id as strings, so the comparison
        ' depends on both using the same Guid text form. A match returns 0 without an alert.
        If e.Item.Cells(0).Text = HttpContext.Current.Session("gs_user_id") Then
            gridUser_DeleteCommand = 0
        ElseIf MyObj_user.Delete_users(Guid.Parse(e.Item.Cells(0).Text)) Then
            Myobj_user_security_report = New user_security_report
            Myobj_user_security_privilege = New user_security_privilege
            MyObj_home = New home
            Myobj_user_security_report.Delete_user_security_report_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
            Myobj_user_security_privilege.Delete_user_security_privilege_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
            MyObj_home.Delete_homeUserDetails(Guid.Parse(e.Item.Cells(0).Text))
            gridUser_DeleteCommand = 1
        Else
            gridUser_DeleteCommand = 0
        End If

    End Function

    ''' <summary>
    ''' Copies a security group's report and privilege settings into per-user rows for one user,
    ''' giving each new row a fresh Guid. It only inserts: callers that change a user's group delete
    ''' the old per-user rows first (gridUserUpdate does), and InsertUser calls it for a brand-new
    ''' user. A null is_allowed is stored as 0, and a group with no rows inserts nothing.
    ''' </summary>
    Public Shared Sub fp_Fill_Security_Group(ByVal lsGroupID As String, ByVal lsUserID As String)
        Dim strSQL As String = ""
        Dim dt_Group_Report As DataTable
        Dim dr_Report As DataRow
        Dim MyObj_user_security_report As user_security_report

        Dim strSQL2 As String = ""
        Dim dt_Group_Privilege As DataTable
        Dim dr_Privilege As DataRow
        Dim MyObj_user_security_privilege As user_security_privilege

        'Get all reports
        strSQL = "SELECT report_id, [is_allowed] FROM [security_group_report] WHERE [security_group_id] = '" & Guid.Parse(lsGroupID).ToString() & "';"
        dt_Group_Report = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)

        ' One object is reused for every row; each pass sets all the fields that Insert uses
        ' before calling it, so values do not carry over between rows.
        MyObj_user_security_report = New user_security_report
        For Each dr_Report In dt_Group_Report.Rows
            MyObj_user_security_report.user_id = Guid.Parse(lsUserID)
            MyObj_user_security_report.users_security_report_id = Guid.NewGuid
            MyObj_user_security_report.report_id = dr_Report("report_id")
            MyObj_user_security_report.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            ' Concatenating with "" turns DBNull into "", which maps to 0; otherwise the stored
            ' value is copied as is.
            MyObj_user_security_report.is_allowed = If((dr_Report("is_allowed") & "") = "", 0, dr_Report("is_allowed"))

            MyObj_user_security_report.Insert()
        Next

        'Get all privileges
        strSQL2 = "SELECT security_privilege_id, [is_allowed] FROM security_group_privilege WHERE [security_group_id] = '" & Guid.Parse(lsGroupID).ToString() & "';"
        dt_Group_Privilege = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL2)

        MyObj_user_security_privilege = New user_security_privilege
        For Each dr_Privilege In dt_Group_Privilege.Rows
            MyObj_user_security_privilege.user_id = Guid.Parse(lsUserID)
            MyObj_user_security_privilege.user_security_privilege_id = Guid.NewGuid
            MyObj_user_security_privilege.security_privilege_id = dr_Privilege("security_privilege_id")
            MyObj_user_security_privilege.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            MyObj_user_security_privilege.is_allowed = If((dr_Privilege("is_allowed") & "") = "", 0, dr_Privilege("is_allowed"))

            MyObj_user_security_privilege.Insert_user_security_privilege()
        Next
    End Sub

    Public Shared Sub fp_Fill_Homedetails(ByVal sUserId As String)

        Dim oBj_Home_Details As home
        Dim strSQL As String = ""
        Dim dt_Home_Master As DataTable
        Dim dr_Report As Object

        strSQL = "SELECT home_master_id,form_name FROM home_master;"
        dt_Home_Master = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        oBj_Home_Details = New home()

        If Not dt_Home_Master Is Nothing Then
            For Each dr_Report In dt_Home_Master.Rows
                oBj_Home_Details.home_id = Guid.NewGuid
                oBj_Home_Details.user_id = Guid.Parse(sUserId)
                ' Concatenating with "" keeps a null form_name as "" instead of DBNull, so the
                ' ToString comparisons below do not throw.
                oBj_Home_Details.home_name = dr_Report("form_name") & ""
                oBj_Home_Details.home_master_id = dr_Report("home_master_id")
                If oBj_Home_Details.home_name.ToString() = "News" OrElse oBj_Home_Details.home_name.ToString() = "TimeExpense" OrElse oBj_Home_Details.home_name.ToString() = "Appointments" OrElse oBj_Home_Details.home_name.ToString() = "ToDo" OrElse oBj_Home_Details.home_name.ToString() = "Invoicing" OrElse oBj_Home_Details.home_name.ToString() = "Profitability" Then
                    oBj_Home_Details.flag_system = 1
                Else
                    oBj_Home_Details.flag_system = 0
                End If
                ' ToString throws if gs_ol_client is missing from the session, so this routine
                ' requires a signed-in client context.
                oBj_Home_Details.ol_client_id = HttpContext.Current.Session("gs_ol_client").ToString()

                oBj_Home_Details.Insert_home()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates a new user and every dependent record for the session's client, in this order: user
    ''' row, HR row, sync options, contact, contact check boxes, one address per named tab with a
    ''' communication row for each type, then group permissions, home entries and the display name.
    ''' The user, HR, sync and contact ids are generated up front so that each later insert can
    ''' reference them. The session must hold gs_ol_client, gs_user_id and the cnGlobal connection.
    ''' </summary>
    Public Shared Sub InsertUser(ByVal sUserName As String, ByVal sInitials As String, ByVal sLoginName As String, ByVal sPassword As String)
        Dim MyObj_contact As Contact
        Dim MyObj_user_hr As user_hr
        Dim MyObj_user_sync_options As user_sync_options
        Dim MyObj_user As users
        Dim sSQL As String
        Dim dtTelphoneTypes As DataTable
        Dim dtComp As DataTable
        Dim sSecurityGrpId As String
        Dim sWebMapURLId As String
        Dim dtTimeprefillDetails As DataTable
        Dim tabno As Integer
        Dim dtEntries As DataTable
        Dim MyObj_contact_address_details As ContactAddressdetails
        Dim i As Integer
        Dim dt As DataTable
        Dim dr_1 As Object
        Dim skypeClientDefault As String

        ' Only communication types with a non-zero addflag are read; each one becomes a
        ' communication row on every address tab created below.
        sSQL = "SELECT * FROM pref_communication_types WHERE addflag <> 0;"
        dtTelphoneTypes = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' The client's company row supplies the contact's company name and the Work tab's address.
        ' Rows(0) is read later, so a matching ol_client row must exist or those reads throw.
        sSQL = "SELECT state,city,company_name,address1 ,zip ,id ,address2,email,fax,country FROM ol_client" & " WHERE ol_client_id=" & HttpContext.Current.Session("gs_ol_client") & ";"
        dtComp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)

        ' The client's default security group must exist, because its id is parsed as a Guid when
        ' the user is built and is passed to fp_Fill_Security_Group at the end.
        sSQL = "SELECT security_group_id FROM security_group WHERE is_default <> 0 AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        sSecurityGrpId = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        MyObj_user = New users
        MyObj_user.clc_user_name = sUserName
        MyObj_user.initials = sInitials
        MyObj_user.user_logon = sLoginName
        MyObj_user.user_password = sPassword
        MyObj_user.calendar_view = "Weekly"
        MyObj_user.todo_look_ahead = 7
        ' Looks up a value in list 22 by a fixed name for the client. web_map_url_id is set only
        ' when that value is found and stays at the object's default otherwise.
        sWebMapURLId = gf_ExecuteQueryScalar("SELECT [vl_values_id] FROM [value_lists_values] WHERE [vl_id] = 22 AND name = 'Google Maps' AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If sWebMapURLId <> "" Then
            MyObj_user.web_map_url_id = Guid.Parse(sWebMapURLId)
        End If
        ' The ids are generated here, before any insert, because the HR, sync options and contact
        ' rows below reuse them as their keys or links.
        MyObj_user.user_id = Guid.NewGuid
        MyObj_user.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        MyObj_user.security_group_id = Guid.Parse(sSecurityGrpId)
        MyObj_user.user_hr_id = Guid.NewGuid
        MyObj_user.user_sync_options_id = Guid.NewGuid
        MyObj_user.contact_id = Guid.NewGuid
        MyObj_user.is_active = 1
        MyObj_user.status = "Active"
        MyObj_user.time_project_vl_format = 1
        ' The client-wide default from preferences_user_defaults is used when present; an empty
        ' result falls back to 0.
        skypeClientDefault = gf_ExecuteQueryScalar("SELECT use_skype FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        MyObj_user.skype_default_option = If(skypeClientDefault <> "", skypeClientDefault, 0)
        MyObj_user.flag_maintain_state = 1
        ' The user row goes in first, since every later record points at its ids.
        MyObj_user.Insert_users()

        'Inserting user hr details
        MyObj_user_hr = New user_hr
        ' Time-entry defaults: slots 2 through 6 require 8 hours and slots 1 and 7 require 0, a
        ' 40-hour total.
        MyObj_user_hr.time_expense_slip_date_option = "Current Date"
        MyObj_user_hr.time_expense_slip_proj_option = "Blank"
        MyObj_user_hr.time_expense_slip_emp_option = "Current User"
        MyObj_user_hr.time_expense_slip_type_option = "Time"
        MyObj_user_hr.req_hours1 = 0
        MyObj_user_hr.req_hours2 = 8
        MyObj_user_hr.req_hours3 = 8
        MyObj_user_hr.req_hours4 = 8
        MyObj_user_hr.req_hours5 = 8
        MyObj_user_hr.req_hours6 = 8
        MyObj_user_hr.req_hours7 = 0
        MyObj_user_hr.is_te_prefilled = 1
        'Inserting rates
        sSQL = "SELECT * FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';"
        dtTimeprefillDetails = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If Not dtTimeprefillDetails Is Nothing AndAlso dtTimeprefillDetails.Rows.Count > 0 Then
            ' Concatenating with "" turns DBNull into "", which selects 0. IIf evaluates both
            ' branches, which is harmless here because both are plain column reads.
            MyObj_user_hr.bill_rate = IIf((dtTimeprefillDetails.Rows(0)("charge_rate") & "") <> "", dtTimeprefillDetails.Rows(0)("charge_rate"), 0)
            MyObj_user_hr.cost_rate = IIf((dtTimeprefillDetails.Rows(0)("cost_rate") & "") <> "", dtTimeprefillDetails.Rows(0)("cost_rate"), 0)
            MyObj_user_hr.dpe_salary = IIf((dtTimeprefillDetails.Rows(0)("dpe_salary") & "") <> "", dtTimeprefillDetails.Rows(0)("dpe_salary"), 0)
            MyObj_user_hr.dse_salary = IIf((dtTimeprefillDetails.Rows(0)("dse_salary") & "") <> "", dtTimeprefillDetails.Rows(0)("dse_salary"), 0)
        Else
            MyObj_user_hr.dse_salary = 0
            MyObj_user_hr.dpe_salary = 0
            MyObj_user_hr.bill_rate = 0
            MyObj_user_hr.cost_rate = 0
        End If
        MyObj_user_hr.user_id = MyObj_user.user_id
        MyObj_user_hr.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        ' The HR row uses the id already stored on the user row, so the two stay linked.
        MyObj_user_hr.user_hr_id = MyObj_user.user_hr_id
        MyObj_user_hr.Insert_user_hr()

        ' Insert user sync options
        MyObj_user_sync_options = New user_sync_options
        MyObj_user_sync_options.mac_contacts_client = "AddrBook"
        MyObj_user_sync_options.mac_events_client = "iCal"
        MyObj_user_sync_options.email_signature_type = "Text"
        MyObj_user_sync_options.sync_emails_flag = 1
        MyObj_user_sync_options.use_sync_flag = 1
        MyObj_user_sync_options.mac_email_client = "AppleMail"
        MyObj_user_sync_options.pc_client = "Outlook"
        MyObj_user_sync_options.flag_attachments_encoded = 1
        MyObj_user_sync_options.user_id = MyObj_user.user_id
        MyObj_user_sync_options.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        ' The sync options row also reuses the id stored on the user.
        MyObj_user_sync_options.user_sync_options_id = MyObj_user.user_sync_options_id
        MyObj_user_sync_options.Insert_user_sync_options()

        'Inserting contact details
        MyObj_contact = New Contact
        MyObj_contact.contact_id = MyObj_user.contact_id
        MyObj_contact.contact_name = sUserName
        MyObj_contact.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        ' Concatenating with "" keeps a null company name as "".
        MyObj_contact.company_name = dtComp.Rows(0)("company_name") & ""
        MyObj_contact.category = ""
        MyObj_contact.user_id = MyObj_user.user_id
        MyObj_contact.account_number = ""
        ' The user name is split on single spaces: the first piece becomes the first name and the
        ' second the last name; any further pieces are dropped. Examples: "Ann Marie Lee" gives
        ' "Ann"/"Marie"; "Ann" gives "Ann"/""; " Ann" gives ""/"Ann".
        If sUserName.Contains(" ") Then
            MyObj_contact.first_name = String.Concat(sUserName.Split(" "c)(0), "")
        Else
            MyObj_contact.first_name = sUserName
        End If

        MyObj_contact.last_name = If(sUserName.Contains(" "), sUserName.Split(" "c)(1), "")
        ' Both names are cut to 50 characters; "Ann" stays as is.
        If MyObj_contact.first_name.ToString.Length > 50 Then
            MyObj_contact.first_name = MyObj_contact.first_name.Substring(0, 50)
        End If
        If MyObj_contact.last_name.ToString.Length > 50 Then
            MyObj_contact.last_name = MyObj_contact.last_name.Substring(0, 50)
        End If

        MyObj_contact.name_suffix = ""
        MyObj_contact.clc_contact_name_display = sUserName
        MyObj_contact.clc_sync_method = "Outlook"
        MyObj_contact.misc_comments = ""
        MyObj_contact.misc_keywords = ""
        MyObj_contact.misc_referred = ""
        MyObj_contact.misc_assignedto = Guid.Empty
        MyObj_contact.create_date = DateTime.UtcNow
        MyObj_contact.modify_date = DateTime.UtcNow
        ' Guid.Parse throws if the session has no valid gs_user_id, so the creating user must be
        ' signed in.
        MyObj_contact.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        MyObj_contact.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        MyObj_contact.clc_account_balance = 0
        ' old_fmp_id gets a random Guid because the contact has no earlier record to point at.
        MyObj_contact.old_fmp_id = Guid.NewGuid()
        MyObj_contact.clc_primary_communication = ""
        MyObj_contact.clc_retainer_balance = 0
        MyObj_contact.Create()

        ' Insert tab details based on value list 
        Dim contact_checkBox_details As Contact
        contact_checkBox_details = New Contact
        ' One check box row is created for each value in list 20, all unselected, all visible, all
        ' with sort_order 1, whatever the ORDER BY returns.
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT vl_values_id,sort_order,description,0 AS is_selected FROM value_lists_values " & " WHERE vl_id= 20 ORDER BY description DESC ")
        For i = 0 To dt.Rows.Count - 1
            contact_checkBox_details.contact_check_box_id = Guid.NewGuid
            contact_checkBox_details.contact_id = MyObj_contact.contact_id
            contact_checkBox_details.is_selected = 0
            contact_checkBox_details.is_visible = 1
            contact_checkBox_details.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            contact_checkBox_details.sort_order = 1
            contact_checkBox_details.vl_values_id = dt.Rows(i)("vl_values_id")
            contact_checkBox_details.InsertCheckBoxDtails()
        Next

        'inserting address details
        sSQL = "SELECT rank() OVER (ORDER BY sort_order) as tab_number, convert(varchar(100),[value_lists_values].description) AS name"
        sSQL += " from  [value_lists_values] WHERE vl_id=19 order by tab_number "
        dtEntries = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSQL)
        If Not dtEntries Is Nothing Then
            ' tabno starts at 1 and goes up only when a tab is actually inserted. Example: names
            ' "Work", "", "Home" give tabs 1 and 2, and the blank one is skipped.
            tabno = 1
            MyObj_contact_address_details = New ContactAddressdetails
            For Each dr_1 In dtEntries.Rows
                ' Concatenating with "" turns a null name into "", which the next check skips.
                MyObj_contact_address_details.tab_name = dr_1("name") & ""
                If String.IsNullOrEmpty(MyObj_contact_address_details.tab_name) Then
                    '' don't do anything
                Else
                    MyObj_contact_address_details.address_id = Guid.NewGuid
                    MyObj_contact_address_details.modify_date = Now
                    MyObj_contact_address_details.billing_flag = 0
                    MyObj_contact_address_details.create_date = Date.Today
                    MyObj_contact_address_details.directory_flag = 0
                    MyObj_contact_address_details.sync_flag = 0
                    MyObj_contact_address_details.first_name = MyObj_contact.first_name
                    MyObj_contact_address_details.middle_initial = MyObj_contact.middle_initial
                    MyObj_contact_address_details.last_name = MyObj_contact.last_name
                    MyObj_contact_address_details.created_by_id = Guid.Empty
                    MyObj_contact_address_details.modified_by_id = Guid.Empty
                    MyObj_contact_address_details.qblinkid = ""
                    MyObj_contact_address_details.contact_id = MyObj_user.contact_id
                    MyObj_contact_address_details.ol_client_id = HttpContext.Current.Session("gs_ol_client")
                    MyObj_contact_address_details.tab_number = tabno
                    MyObj_contact_address_details.company_name = dtComp.Rows(0)("company_name") & ""
                    ' The match ignores case, so "Work" or "WORK" receives the company's address
                    ' lines, state, city, zip and country.
                    If MyObj_contact_address_details.tab_name.ToUpper() = "WORK" Then
                        MyObj_contact_address_details.address1 = dtComp.Rows(0)("address1") & ""
                        MyObj_contact_address_details.address2 = dtComp.Rows(0)("address2") & ""
                        MyObj_contact_address_details.state = dtComp.Rows(0)("state") & ""
                        MyObj_contact_address_details.city = dtComp.Rows(0)("city") & ""
                        MyObj_contact_address_details.zip = dtComp.Rows(0)("zip") & ""
                        MyObj_contact_address_details.country = dtComp.Rows(0)("country") & ""
                    End If 'end if for tabname.ToUpper
                    MyObj_contact_address_details.InsertAddressDetails()
                    ' The counter moves only after an insert, so tab numbers have no gaps.
                    tabno += 1

                    'inserting tel details
                    If Not dtTelphoneTypes Is Nothing AndAlso dtTelphoneTypes.Rows.Count > 0 Then
                        For i = 0 To dtTelphoneTypes.Rows.Count - 1
                            Dim MyObj_contact_communication_details As ContactCommunicationDetails
                            ' A new object is made for each communication row, so optional ids
                            ' that are skipped below stay at the new object's defaults instead of
                            ' inheriting the last row's values.
                            MyObj_contact_communication_details = New ContactCommunicationDetails
                            MyObj_contact_communication_details.communication_id = Guid.NewGuid
                            ' The type id is copied only when the column is not null or empty.
                            If Not dtTelphoneTypes.Rows(i)("communication_type_id").ToString() = [String].Empty Then
                                MyObj_contact_communication_details.communication_type_id = dtTelphoneTypes.Rows(i)("communication_type_id")
                            End If
                            MyObj_contact_communication_details.contact_id = MyObj_user.contact_id
                            MyObj_contact_communication_details.description = ""
                            MyObj_contact_communication_details.extension = ""
                            MyObj_contact_communication_details.ol_client_id = HttpContext.Current.Session("gs_ol_client")
                            MyObj_contact_communication_details.address_id = MyObj_contact_address_details.address_id
                            MyObj_contact_communication_details.sort_order = dtTelphoneTypes.Rows(i)("sort_order")
                            MyObj_contact_communication_details.shuffle = 0
                            If Not dtTelphoneTypes.Rows(i)("system_type_id").ToString() = [String].Empty Then
                                MyObj_contact_communication_details.system_type_id = dtTelphoneTypes.Rows(i)("system_type_id")
                            End If
                            MyObj_contact_communication_details.qblinkid = ""

                            MyObj_contact_communication_details.InsertCommunicatDetails()
                        Next
                    End If '' end if for datatable of telephone check
                End If
            Next
        End If
        ' The new user gets the default group's reports and privileges; there is nothing to delete
        ' first because the user is new.
        fp_Fill_Security_Group(sSecurityGrpId, MyObj_user.user_id.ToString())
        'creating default home details
        fp_Fill_Homedetails(MyObj_user.user_id.ToString())

        ' MyObj_contact.user_id was set to the new user's id, so this rebuilds the new user's
        ' clc_user_name from the contact's name parts.
        gpSet_user_name_display_format(MyObj_contact.user_id.ToString)
        ' Resets the grid selection in the session and records the new user's id so the page can
        ' select that user.
        HttpContext.Current.Session("gridUser_SelectedIndex") = -1
        HttpContext.Current.Session("gridUser_SelectedUserID") = MyObj_user.user_id.ToString
    End Sub

    ''' <summary>
    ''' Checks a "^"-delimited entry whose first piece is the user name and third piece is the
    ''' login; the second piece is not read here. It returns "" when both are free, otherwise a
    ''' message. When both are taken, the login message overwrites the name message. Example: "Ann
    ''' Lee^AL^alee" checks "Ann Lee" and "alee". An entry with fewer than three pieces throws on
    ''' the third index.
    ''' </summary>
    Public Shared Function gf_ValidateUser(ByVal sUserDetails As String) As String
        Dim sSQL As String
        'Variable for user validating
        gf_ValidateUser = ""
        ' Only rows of the session client with a null is_deleted count as in use. The query uses
        ' the gf_CleanString form of the name, while the message shows the raw text.
        sSQL = "SELECT Count(U.user_id)" & " FROM [user_table] U" & " WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.clc_user_name = '" & gf_CleanString(sUserDetails).Split("^"c)(0) & "' AND U.is_deleted IS NULL"
        If gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) > 0 Then
            ' In VB, "\n" stays as two literal characters; they are left in the text for the alert
            ' shown by the caller.
            gf_ValidateUser = "The user name " & sUserDetails.Split("^"c)(0) & " is already in use with another user account. " & "\nPlease enter a distinct user name."
        End If

        sSQL = "SELECT Count(U.user_id)" & " FROM [user_table] U" & " WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.user_logon = '" & gf_CleanString(sUserDetails).Split("^"c)(2) & "' AND U.is_deleted IS NULL"
        If gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)) > 0 Then
            gf_ValidateUser = "The user login " & sUserDetails.Split("^"c)(2) & " is already in use with another user account. " & "\nPlease enter a distinct user login."
        End If

    End Function

    ''' <summary>
    ''' Rebuilds a user's clc_user_name from the locale template and the user's own contact.
    ''' Placeholders {firstname}, {lastname}, {first-initial}, {last-initial} and {middle-initial}
    ''' are replaced, an empty template means "{firstname}", one leading or one trailing comma is
    ''' removed, and a deleted user becomes "{Deleted}". Example: "{lastname}, {firstname}" with Ann
    ''' Lee gives "Lee, Ann". With no last name, ", Ann" loses its comma and is stored as " Ann".
    ''' With no matching row nothing is written.
    ''' </summary>
    Public Shared Sub gpSet_user_name_display_format(ByVal pID As String)
        Dim objAdp0 As SqlClient.SqlDataAdapter
        Dim objDt0 As DataTable
        Dim strSQL As String
        Dim strTmp As String = ""
        Dim strFirstname As String = ""
        Dim strFirstInitial As String = ""
        Dim strLastname As String = ""
        Dim strLastInitial As String = ""
        Dim strMidInitial As String = ""
        Dim sDR As DataRow
        Dim cUserNameDisplayFormat As String

        objDt0 = New DataTable
        cUserNameDisplayFormat = ""

        strTmp = gf_GetPreferenceLocaleValue("user_name_display_format")
        If strTmp.Trim = "" Then
            strTmp = "{firstname}"
        End If

        ' The join requires both the user id and the contact id to match, so only the contact
        ' linked to the user row is used, and only its first row is read.
        strSQL = "SELECT U.user_id,clc_user_name, first_name, last_name,middle_initial, is_deleted FROM contact C " & _
                        "INNER JOIN user_table U ON C.user_id = U.user_id AND C.contact_id = U.contact_id " & _
                    "WHERE C.user_id = '" & Guid.Parse(pID).ToString() & "';"
        objAdp0 = New SqlClient.SqlDataAdapter(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        objAdp0.Fill(objDt0)

        If Not objDt0 Is Nothing AndAlso objDt0.Rows.Count > 0 Then
            sDR = objDt0.Rows(0)

            cUserNameDisplayFormat = strTmp
            If sDR("first_name").ToString <> "" Then
                strFirstname = sDR("first_name").ToString
                ' The initial is the first character of the name; an empty name leaves the initial
                ' empty instead of throwing.
                strFirstInitial = CStr(sDR("first_name").ToString.ElementAt(0))
            End If
            If sDR("middle_initial").ToString <> "" Then
                ' middle_initial is used whole; it is not cut to one character.
                strMidInitial = CStr(sDR("middle_initial"))
            End If
            If sDR("last_name").ToString <> "" Then
                strLastname = sDR("last_name").ToString
                strLastInitial = CStr(sDR("last_name").ToString.ElementAt(0))
            End If

            cUserNameDisplayFormat = cUserNameDisplayFormat.Replace("{firstname}", strFirstname)
            cUserNameDisplayFormat = cUserNameDisplayFormat.Replace("{lastname}", strLastname)
            cUserNameDisplayFormat = cUserNameDisplayFormat.Replace("{first-initial}", strFirstInitial)
            cUserNameDisplayFormat = cUserNameDisplayFormat.Replace("{last-initial}", strLastInitial)
            cUserNameDisplayFormat = cUserNameDisplayFormat.Replace("{middle-initial}", strMidInitial)
            cUserNameDisplayFormat = cUserNameDisplayFormat.Trim

            ' Only one side is trimmed, and the leading comma wins: ",Ann," becomes "Ann,".
            If cUserNameDisplayFormat.StartsWith(",") Then
                cUserNameDisplayFormat = cUserNameDisplayFormat.Substring(1)
            ElseIf cUserNameDisplayFormat.EndsWith(",") Then
                cUserNameDisplayFormat = cUserNameDisplayFormat.Substring(0, cUserNameDisplayFormat.Length - 1)
            End If

            ' Only an is_deleted value whose text is "1" marks the name as deleted; any other
            ' value keeps the built name.
            If sDR("is_deleted").ToString() = "1" Then
                cUserNameDisplayFormat = "{Deleted}"
            End If

            ' An empty result leaves the stored name unchanged, for example when the template is
            ' only placeholders and every name part is empty.
            If cUserNameDisplayFormat.Trim() <> "" Then
                'Need to process
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "UPDATE user_table SET clc_user_name = N'" & gf_CleanString(cUserNameDisplayFormat) & "' WHERE user_id = '" & sDR("user_id").ToString & "'")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds and binds the user grid query. With the filter ticked, it combines a name clause
    ''' (starts with, contains, joined by AND or OR), a status clause and an optional group; without
    ''' the filter it lists all users. A non-admin session sees only its own row, deleted users are
    ''' always excluded, and ORDER BY accepts only a column list that passes the pattern. If a
    ''' filtered query finds nothing, it alerts, unticks the filter and calls itself once; the
    ''' second call cannot recurse because the filter is now off.
    ''' </summary>
    Public Shared Sub bindGridUser(ByRef gridUser As DataGrid, ByRef chkFilter As CheckBox, ByRef txtStart As TextBox, ByRef txtContains As TextBox, ByRef ddOrAnd As DropDownList, ByRef chkActive As CheckBox, ByRef chkOnLeave As CheckBox, ByRef chkTerminated As CheckBox, ByRef ddFGroup As DropDownList, Optional ByRef bFirstLoad As Boolean = False, Optional ByRef ViewState_OrderBy As String = "clc_user_name")
        Dim MsgStr As String = ""
        Dim sFilterStr As String = ""
        Dim sFilterStatusStr As String = ""
        Dim dt As DataTable

        If chkFilter.Checked Then
            MsgStr = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id,  "
            ' OnlineActID is read only in HOST mode; otherwise an empty column with the same name
            ' is returned so the grid can bind to it in either mode.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                MsgStr = MsgStr & "OnlineActID "
            Else
                MsgStr = MsgStr & " '' AS OnlineActID "
            End If
            ' WHERE 1=1 lets every later piece start with AND.
            MsgStr = MsgStr & " FROM [user_table] WHERE 1=1 "

            If txtStart.Text.Trim <> "" Then
                ' The name clause opens a parenthesis only when a start text is given, and it is
                ' closed only in that case at the end. Example: start "An", contains "ee" with OR
                ' gives "( clc_user_name LIKE 'An%' OR clc_user_name LIKE '%ee%' )". Single quotes
                ' are doubled.
                sFilterStr = " ( clc_user_name LIKE '" & txtStart.Text.Replace("'", "''") & "%' "
            End If

            If txtStart.Text.Trim <> "" And txtContains.Text.Trim <> "" Then
                ' The connector is AND only when the dropdown value is AND in any case; any other
                ' value becomes OR.
                sFilterStr = sFilterStr & " " & If(String.Equals(ddOrAnd.SelectedItem.Value.Trim(), "AND", StringComparison.OrdinalIgnoreCase), "AND", "OR") & " "
            End If

            If txtContains.Text.Trim <> "" Then
                sFilterStr = sFilterStr & " clc_user_name LIKE '%" & txtContains.Text.Replace("'", "''") & "%' "
            End If
            If txtStart.Text.Trim <> "" Then
                sFilterStr = sFilterStr & " ) "
            End If

            ' The ticked status boxes are joined with OR inside one " AND ( ... ) " group.
            ' Example: Active and Terminated give " AND ( Status = 'Active' OR Status =
            ' 'Terminated' ) ". With no box ticked there is no status restriction.
            If chkActive.Checked Then
                sFilterStatusStr = sFilterStatusStr & " AND ( "
                sFilterStatusStr = sFilterStatusStr & " Status = 'Active' "
            End If
            If chkOnLeave.Checked Then
                If sFilterStatusStr <> "" Then
                    sFilterStatusStr = sFilterStatusStr & " OR "
                Else
                    sFilterStatusStr = sFilterStatusStr & " AND ( "
                End If
                sFilterStatusStr = sFilterStatusStr & " Status = 'On Leave' "
            End If
            If chkTerminated.Checked Then
                If sFilterStatusStr <> "" Then
                    sFilterStatusStr = sFilterStatusStr & " OR "
                Else
                    sFilterStatusStr = sFilterStatusStr & " AND ( "
                End If
                sFilterStatusStr = sFilterStatusStr & " Status = 'Terminated' "
            End If
            If sFilterStatusStr <> "" Then
                sFilterStatusStr = sFilterStatusStr & " ) "
            End If
            ' An empty Guid in the group dropdown means all groups; any other value is parsed and
            ' appended, and it throws if it is not a Guid.
            If ddFGroup.SelectedValue <> Guid.Empty.ToString Then
                sFilterStatusStr = sFilterStatusStr & " AND security_group_id = '" & Guid.Parse(ddFGroup.SelectedItem.Value).ToString() & "' "
            End If

            If sFilterStr <> "" Then
                MsgStr = MsgStr & " AND " & sFilterStr
            End If
            If sFilterStatusStr <> "" Then
                ' The status piece is cleaned before it is wrapped: a trailing AND and then its
                ' leading AND are removed. Example: " AND ( Status = 'Active' ) AND
                ' security_group_id = 'g' " becomes "( Status = 'Active' ) AND security_group_id =
                ' 'g'", and the line below wraps it as " AND (...)".
                If sFilterStatusStr.Trim().EndsWith("AND") Then
                    sFilterStatusStr = sFilterStatusStr.Substring(0, sFilterStatusStr.Length - 4)
                End If
                If sFilterStatusStr.Trim().StartsWith("AND") Then
                    sFilterStatusStr = sFilterStatusStr.Trim().Substring(3)
                End If
                MsgStr = MsgStr & " AND (" & sFilterStatusStr & ")"
            End If

            bFirstLoad = True
        Else
            MsgStr = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id, "
            If HttpContext.Current.Session("Mode") = "HOST" Then
                MsgStr = MsgStr & "OnlineActID "
            Else
                MsgStr = MsgStr & " '' AS OnlineActID "
            End If
            MsgStr = MsgStr & "   FROM [user_table] "
        End If
        ' Removes a dangling "AND " from the end of the text so the clauses added next attach to a
        ' complete condition.
        If MsgStr.EndsWith("WHERE ") Then
            MsgStr = MsgStr.Replace("where ", " ")
        ElseIf MsgStr.EndsWith("AND ") Then
            MsgStr = MsgStr.Substring(0, MsgStr.Length - 4)
        End If
        'Special case: If user not allow to manage preferences then he could see only his own record.
        If HttpContext.Current.Session("AccessPreferences") = False Then
            If MsgStr.Contains("WHERE") Then
                MsgStr = MsgStr & " AND user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            Else
                MsgStr = MsgStr & " WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            End If
        End If
        If MsgStr.ToUpper.Contains("WHERE") Then
            MsgStr = MsgStr & " AND "
        Else
            MsgStr = MsgStr & " WHERE  "
        End If
        MsgStr = MsgStr & " (is_deleted = 0 or is_deleted IS NULL) "
        ' The requested order is used only if it is one or more comma-separated column names, each
        ' optionally bracketed, optionally with one qualifier, and optionally followed by ASC or
        ' DESC. Example: "clc_user_name DESC, status" passes, while "status; x" or an empty value
        ' falls back to clc_user_name.
        MsgStr = MsgStr & " ORDER BY " & If(Regex.IsMatch(ViewState_OrderBy & "", "^\s*\[?\w+\]?(\.\[?\w+\]?)?(\s+(ASC|DESC))?(\s*,\s*\[?\w+\]?(\.\[?\w+\]?)?(\s+(ASC|DESC))?)*\s*$", RegexOptions.IgnoreCase), ViewState_OrderBy, "clc_user_name")

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), MsgStr)

        ' An unfiltered empty result does not recurse; only a filtered one does, and the retry
        ' runs with the filter unticked.
        If chkFilter.Checked And (dt Is Nothing OrElse dt.Rows.Count = 0) Then
            Alert.Show("No users match this filter criteria.")
            chkFilter.Checked = False
            bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, bFirstLoad, ViewState_OrderBy)
        Else
            If dt Is Nothing Then
                ' When the query returns Nothing, WHERE 1=2 gives an empty table that still has
                ' columns, so DataBind has a schema to bind to.
                MsgStr = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id  FROM [user_table] WHERE 1=2 "
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), MsgStr)
            End If
            'Mantain state 
            HttpContext.Current.Session("gridUser_Filter_txtStartText") = txtStart.Text
            HttpContext.Current.Session("gridUser_Filter_ddOrAnd") = ddOrAnd.SelectedItem.Value
            HttpContext.Current.Session("gridUser_Filter_txtContains") = txtContains.Text
            HttpContext.Current.Session("gridUser_Filter_chkActive") = chkActive.Checked
            HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
            HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
            HttpContext.Current.Session("gridUser_Filter_chkTerminated") = chkTerminated.Checked
            HttpContext.Current.Session("gridUser_Filter_ddFGroup") = ddFGroup.SelectedValue
            HttpContext.Current.Session("gridUser_Filter_chkFilter") = chkFilter.Checked

            ' The first row is selected before the new data is bound.
            gridUser.SelectedIndex = 0
            gridUser.DataSource = dt
            gridUser.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' Reads one column of the client's locale preferences. pField is placed into the SQL as a
    ''' column name, so callers must pass a real column of preferences_locale. The value comes first
    ''' from the locale joined to preferences; if that is empty, the first locale row for the client
    ''' is used without the join. Both lookups use the session client and connection.
    ''' </summary>
    Public Shared Function gf_GetPreferenceLocaleValue(ByVal pField As String) As String
        Dim strSQL As String
        strSQL = "SELECT preferences_locale." & pField & " FROM preferences_locale INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        gf_GetPreferenceLocaleValue = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If gf_GetPreferenceLocaleValue = "" Then
            strSQL = "SELECT top(1) preferences_locale." & pField & " FROM preferences_locale WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            gf_GetPreferenceLocaleValue = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        End If
    End Function
    ''' <summary>
    ''' Returns the client's locale row joined with its preferences; when that is Nothing or empty,
    ''' falls back to the first locale row for the client alone, so the fallback table has fewer
    ''' columns.
    ''' </summary>
    Public Shared Function gf_GetPreferenceLocaleDataTable() As DataTable
        Dim strSQL As String
        strSQL = "SELECT * FROM [preferences_locale] INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        gf_GetPreferenceLocaleDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        If gf_GetPreferenceLocaleDataTable Is Nothing OrElse gf_GetPreferenceLocaleDataTable.Rows.Count = 0 Then
            strSQL = "SELECT top(1) * FROM preferences_locale WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            gf_GetPreferenceLocaleDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        End If
    End Function

    ''' <summary>
    ''' Creates an online account for an existing local user and links them, returning a message
    ''' text on every path. In order it checks the required fields, the purchased-license count, and
    ''' that the email is unused on the host connection; it then copies the current session
    ''' account's license details, creates profile, account and detail rows through
    ''' gf_CreateNewAccount, stores the new detail id in OnlineActID, and emails the generated
    ''' password. pstrAccountPWD and onlineAccID are filled by gf_CreateNewAccount through ByRef.
    ''' </summary>
    Public Shared Function gf_MakeOnlineUser(ByVal pEmailId As String, ByVal pFirstName As String, ByVal pLastName As String, ByVal pEmpType As String, ByVal pUserID As String) As Object

        Dim strSQL As String

        ' Check Login Name and E-Mail not blank
        If pEmailId.Trim = "" Or pFirstName.Trim = "" Or pLastName.Trim = "" Then
            Return "First name , last name, email address are rquired. Please enter these values."
        End If
        ' The limit applies only when the data file has a purchased registration. Example: 5
        ' licensed and 5 active gives 5 <= 5, so no user is added; each access to these properties
        ' runs its own query.
        If checkRegistrationPurchased = True Then
            If LicUsers <= ActiveUsers Then
                Return "Cannot add more users as all the licenses  purchased are in use. Click <a href='AddLicenses.aspx'>here</a> to add more licenses."
            End If
        End If
        ' Any isValid value, even "0", means the email already has an account; only an empty or
        ' Nothing result lets creation proceed.
        strSQL = "SELECT isValid FROM AccountTable WHERE actEmail='" & pEmailId.Replace("'", "''") & "';"
        Dim code As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
        Dim pstrAccountPWD = ""
        If code Is Nothing Or code = "" Then
            Dim objDs_home_AccountDetail As DataTable
            Dim onlineAccID As String = ""
            Dim LicenseKey As String = String.Empty
            Dim ExpirationDate As String = String.Empty
            Dim NoOfLicUser As String = String.Empty
            Dim AppVer As String = String.Empty
            Dim strStatusCode As String = String.Empty
            Dim strCountryID As String = String.Empty
            Dim strConnectionInfoID As String = ""

            strSQL = "SELECT licKey, expDate, NumofLicUser "
            strSQL += ",AppVersion, StatusCode, CountryID, connectionInfoID "
            strSQL += " FROM AccountDetail AS AD"
            strSQL += " INNER JOIN AccountTable AS AT on AT.actID = AD.actID "
            strSQL += " INNER JOIN ProfileTable AS PT ON AT.profileID = PT.profileID "
            strSQL += " WHERE adID ='" & HttpContext.Current.Session("adID") & "';"
            ' Details are copied from the account of the session's adID. When the table is Nothing
            ' the fields stay empty; a table with no rows would throw on Rows(0).
            objDs_home_AccountDetail = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL, 1, 1000, 1000, True)
            If Not objDs_home_AccountDetail Is Nothing Then
                LicenseKey = objDs_home_AccountDetail.Rows(0)("licKey") & ""
                ExpirationDate = objDs_home_AccountDetail.Rows(0)("expDate") & ""
                NoOfLicUser = objDs_home_AccountDetail.Rows(0)("NumofLicUser") & ""
                AppVer = objDs_home_AccountDetail.Rows(0)("AppVersion") & ""
                strStatusCode = objDs_home_AccountDetail.Rows(0)("StatusCode") & ""
                ' CountryID is copied only when it is not DBNull, because gf_CreateNewAccount adds
                ' the countryID column only for a non-empty value.
                If Not IsDBNull(objDs_home_AccountDetail.Rows(0)("CountryID")) Then
                    strCountryID = objDs_home_AccountDetail.Rows(0)("CountryID").ToString & ""
                End If

                strConnectionInfoID = objDs_home_AccountDetail.Rows(0)("connectionInfoID").ToString & ""
            End If
            ' The caller's address is URL-encoded before it is stored on the new account.
            Dim ipAddress As String = HttpContext.Current.Server.UrlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR"))
            ' The email becomes the account id, isOwner is 0 (so the detail row always gets an
            ' expiry date), pEmpType is passed as the userType number, and DBID is used both as
            ' datafileID and as the catalog. "1" is the only success value.
            If gf_CreateNewAccount(pEmailId, HttpContext.Current.Session("CompanyName").ToString, pLastName.Trim(), pFirstName.Trim(), pstrAccountPWD, strCountryID, "", 0, pEmpType, HttpContext.Current.Session("DBID").ToString(), HttpContext.Current.Session("SID").ToString(), HttpContext.Current.Session("DBID").ToString(), onlineAccID, LicenseKey, ExpirationDate, NoOfLicUser, ipAddress, AppVer, strStatusCode, "", 0, strConnectionInfoID, False) = "1" Then
                ' The local user is linked to the new AccountDetail id; gridUser_DeleteCommand
                ' refuses to delete a user with this column set in HOST mode.
                strSQL = "UPDATE user_table SET OnlineActID = '" & onlineAccID & "' WHERE user_id = '" & Guid.Parse(pUserID).ToString() & "';"
                ' The code treats -1 as a failed update, and in that case no email is sent.
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL) = -1 Then
                    Return "Error linking online account with this user."
                Else
                    ' The password generated by gf_CreateNewAccount goes into the email; 0 from
                    ' the sender means it was sent.
                    Dim iSendResult As Integer = SendConfirmationEmail(pEmailId, pFirstName, pstrAccountPWD)
                    If iSendResult = 0 Then
                        Return "User added successfully!. A confirmation email has been sent to the email address " & pEmailId & ""
                    Else
                        Return "Status: Problem Sending Email."
                    End If
                End If
            Else
                Return "Error creating the new account."
            End If
        Else
            Return "The email ID " & pEmailId & " is already in use. Please select a new email address."
        End If
    End Function
    ''' <summary>
    ''' True when the data file's owner detail row (isOwner = -1) has a non-empty license key. DBID
    ''' is wrapped in braces to match how gf_CreateNewAccount stores datafileID.
    ''' </summary>
    Public Shared ReadOnly Property checkRegistrationPurchased() As Boolean
        'Check if the current DBID is registered for more than 1 user.
        Get

            Dim code As String
            Dim sSQL As String = "SELECT licKey FROM AccountDetail "
            sSQL = sSQL & "WHERE datafileID ='{" & HttpContext.Current.Session("DBID").ToString() & "}'  AND "
            sSQL += "isOwner = -1;"
            code = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
            If Not String.IsNullOrEmpty(code) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The owner row's licensed-user count, or 0 when it is empty; Convert.ToInt32 throws on
    ''' non-numeric text.
    ''' </summary>
    Public Shared ReadOnly Property LicUsers() As Integer
        Get
            Dim sSQL As String = "SELECT NumofLicUser FROM AccountDetail "
            sSQL = sSQL & "WHERE datafileID ='{" & HttpContext.Current.Session("DBID").ToString() & "}'  AND "
            sSQL += "isOwner = -1;"
            Dim code As String = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
            If Not String.IsNullOrEmpty(code) Then
                Return Convert.ToInt32(code)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts the data file's account details whose account has accountStatus -1.
    ''' gf_CreateNewAccount always stores -1 there, so every account it creates is counted.
    ''' </summary>
    Public Shared ReadOnly Property ActiveUsers() As Integer
        Get
            Dim sSQL As String = "SELECT COUNT(AD.adID) FROM AccountDetail AS AD "
            sSQL += "INNER JOIN AccountTable AT ON AT.actID = AD.actID "
            sSQL = sSQL & "WHERE AD.datafileID  = '{" & HttpContext.Current.Session("DBID").ToString() & "}' "
            sSQL += "AND AT.accountStatus = -1;"
            Dim code As String = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
            If Not String.IsNullOrEmpty(code) Then
                Return Convert.ToInt32(code)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Inserts three linked rows on the host connection, in order ProfileTable, AccountTable,
    ''' AccountDetail, each pointing at the one before. It stops at the first failure and returns
    ''' that step's message; "1" means all three succeeded. It generates the password and the detail
    ''' id and hands both back through the ByRef pstrAccountPWD and stradGUID. An optional column is
    ''' written only when its value is non-empty, and the column list and VALUES list are built
    ''' under the same conditions and in the same order.
    ''' </summary>
    Public Shared Function gf_CreateNewAccount(ByVal pstrAccountID As String, ByVal pstrCompanyName As String, ByVal pstrLastName As String, _
                    ByVal pstrFirstName As String, ByRef pstrAccountPWD As String, ByVal strCountryID As String, _
                    ByVal strIndustryID As String, ByVal isOwner As Integer, ByVal userType As Integer, ByVal datafileID As String, ByVal serverName As String, _
                    ByVal InitialCatalog As String, ByRef stradGUID As String, ByVal LicKey As String, ByVal expDate As String, ByVal NumLic As String, ByVal ipAddress As String, Optional ByVal AppVersion As String = "", Optional ByVal StatusCode As String = "", Optional ByVal strPhoneNumber As String = "", Optional ByVal iUseSampleFile As Integer = 0, Optional ByVal strConnectionInfoID As String = "", Optional ByVal pIsQBOSubscribe As Boolean = False) As String

        Dim strActID As String
        Dim strProfileID As String
        Dim strSQL As String
        ' The precondition is a non-empty account id and company name; otherwise nothing is
        ' written.
        If Not pstrAccountID = "" And Not pstrCompanyName = "" Then
            strActID = Guid.NewGuid.ToString
            strProfileID = Guid.NewGuid.ToString
            stradGUID = Guid.NewGuid.ToString
            ' Generates 8 characters with no minimum count of non-alphanumeric characters, then
            ' passes them through gf_CleanPassword. The caller receives this plain text, while
            ' AccountTable stores the DoEncrypt form.
            pstrAccountPWD = System.Web.Security.Membership.GeneratePassword(8, 0)
            pstrAccountPWD = gf_CleanPassword(pstrAccountPWD)
            'PROCESS FOR THE NEW PROFILE
            strSQL = "INSERT INTO ProfileTable  "
            strSQL += "(profileID,firstName,lastName,company,profileEmail,"

            ' The optional profile columns must appear here in the same order as their values
            ' further down.
            If Not String.IsNullOrEmpty(strCountryID) Then
                strSQL += "countryID,"
            End If

            If Not String.IsNullOrEmpty(strIndustryID) Then
                strSQL += "industryID,"
            End If
            If Not String.IsNullOrEmpty(strPhoneNumber) Then
                strSQL += "Phone,"
            End If

            strSQL += "LastUpdated) VALUES ("

            strSQL += "'{" & strProfileID & "}',"
            strSQL += "'" & gf_CleanString(pstrFirstName) & "',"
            strSQL += "'" & gf_CleanString(pstrLastName) & "',"
            strSQL += "'" & gf_CleanString(pstrCompanyName) & "',"
            strSQL += "'" & pstrAccountID.Replace("'", "''") & "',"
            If Not String.IsNullOrEmpty(strCountryID) Then
                strSQL += "'" & strCountryID & "',"
            End If
            If Not String.IsNullOrEmpty(strIndustryID) Then
                strSQL += "'" & strIndustryID & "',"
            End If
            If Not String.IsNullOrEmpty(strPhoneNumber) Then
                strSQL += "'" & strPhoneNumber.Replace("'", "''") & "',"
            End If
            ' DateTime values are written as quoted text in the current culture's format.
            strSQL += "'" & DateTime.UtcNow & "'"

            strSQL += ")"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL) = -1 Then
                Return "Failed to create new Profile details."
            Else
                'PROCESS FOR THE NEW ACCOUNT
                strSQL = "INSERT INTO AccountTable  "
                ' The password expires 24 hours after creation (UTC), pswdStatus is 1, and
                ' accountStatus -1 makes the account count toward ActiveUsers.
                strSQL += "(actID, actEmail, actPassword, passwordExpiration, LastUpdated, pswdStatus, accountStatus, ipAddress,profileID) VALUES ("
                strSQL += "'{" & strActID & "}',"
                strSQL += "'" & pstrAccountID.Replace("'", "''") & "',"

                strSQL += "'" & ArchiOfficeAdmin.mdlGProc.DoEncrypt(pstrAccountPWD) & "',"
                strSQL += "'" & DateTime.UtcNow.AddHours(24.0) & "',"
                strSQL += "'" & DateTime.UtcNow & "',"
                strSQL += "1,"
                strSQL += "-1,"
                strSQL += "'" & ipAddress & "',"  ' Inserting IP Address
                strSQL += "'{" & strProfileID & "}'" ' Inserting new strprofileID

                strSQL += ")"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL) = -1 Then
                    Return "Failed to create new account."
                Else
                    'PROCESS FOR THE NEW ACCOUNT DETAIL
                    strSQL = "INSERT INTO AccountDetail  "
                    ' The optional detail columns added here must match the value branches further
                    ' down one for one.
                    strSQL += "(adID,actID,adEmail,companyName,isOwner, UserType,LastUpdated,serverName,accountCreated"
                    If Not datafileID = "" Then
                        strSQL += ",datafileID"
                    End If
                    If Not InitialCatalog = "" Then
                        strSQL += ",initialCatalog"
                    End If
                    If Not LicKey = "" Then
                        strSQL += ",licKey"
                    End If
                    ' Non-owner rows always get an expiry column; owner rows get one only when
                    ' expDate is given.
                    If isOwner = "0" Then
                        strSQL += ",expDate"
                    Else
                        If expDate = "" Then
                        Else
                            strSQL += ",expDate"
                        End If
                    End If
                    If Not NumLic = "" Then
                        strSQL += ",NumofLicUser"
                    End If
                    If Not AppVersion = "" Then
                        strSQL += ",AppVersion"
                    End If
                    If Not StatusCode = "" Then
                        strSQL += ",StatusCode"
                    End If
                    If Not iUseSampleFile = 0 Then ' Assume value of 1
                        strSQL += ",IsSampleFile"
                    End If

                    If Not strConnectionInfoID = "" Then
                        strSQL += ",connectionInfoID"
                    End If
                    strSQL += ") VALUES ("
                    strSQL += "'{" & stradGUID & "}',"
                    strSQL += "'{" & strActID & "}',"
                    strSQL += "'" & pstrAccountID.Replace("'", "''") & "',"
                    strSQL += "'" & gf_CleanString(pstrCompanyName) & "',"
                    ' isOwner and userType, like NumLic and StatusCode later, are written unquoted
                    ' as numbers.
                    strSQL += isOwner & ","
                    strSQL += userType & ","
                    strSQL += "'" & DateTime.UtcNow & "'"
                    ' serverName is a fixed column; a blank server is stored as an empty string.
                    If Not serverName = "" Then
                        strSQL += ",'" & serverName & "'"
                    Else
                        strSQL += ",''"
                    End If
                    strSQL += ",'" & DateTime.UtcNow & "'"

                    If Not datafileID = "" Then
                        strSQL += ",'{" & datafileID & "}'"
                    End If
                    If Not InitialCatalog = "" Then
                        strSQL += ",'" & InitialCatalog & "'"
                    End If
                    If Not LicKey = "" Then
                        strSQL += ",'" & LicKey & "'"
                    End If

                    If isOwner = "0" Then
                        If expDate = "" Then
                            ' A non-owner with no expiry date expires 15 days after today's UTC
                            ' date, at midnight.
                            strSQL += ",'" & DateTime.UtcNow.Date.AddDays(15) & "'"
                        Else
                            ' A given expiry is formatted by gf_AppendSQLInsertString as a date
                            ' value.
                            strSQL += "," & gf_AppendSQLInsertString(expDate, "date")
                        End If
                    Else
                        If expDate = "" Then
                        Else
                            strSQL += "," & gf_AppendSQLInsertString(expDate, "date")
                        End If
                    End If
                    If Not NumLic = "" Then
                        strSQL += "," & NumLic & ""
                    End If
                    If Not AppVersion = "" Then
                        strSQL += ",'" & AppVersion & "'"
                    End If
                    If Not StatusCode = "" Then
                        strSQL += "," & StatusCode & ""
                    End If
                    If Not iUseSampleFile = 0 Then
                        strSQL += "," & iUseSampleFile & ""
                    End If
                    If Not strConnectionInfoID = "" Then
                        strSQL += ",'{" & strConnectionInfoID & "}'"
                    End If
                    strSQL += ")"

                    If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL) = -1 Then
                        Return "Failed to create new AccountDetail."
                    Else
                        Return "1"
                    End If
                End If
            End If
        Else
            Return "Account ID and Password can not be blank."
        End If
    End Function
    ''' <summary>
    ''' Sends the account confirmation from the FirstTimeAccountOpen.txt template to one address.
    ''' The session subject and sender are set first because sendEmailMessages falls back to them
    ''' when the template's first lines are blank; the session body, to and cc are cleared. Returns
    ''' 0 when sent (or suppressed) and 1 on any error.
    ''' </summary>
    Private Shared Function SendConfirmationEmail(ByVal emailId As String, ByVal pFirstName As String, ByVal sReturnAccountPWD As String) As Integer
        Dim file As String
        Dim cc() As String = {"Customer"}
        Dim a(0) As String
        a(0) = emailId
        file = HttpContext.Current.Request.PhysicalApplicationPath & "EmailTemplates\FirstTimeAccountOpen.txt"
        HttpContext.Current.Session("EmailSubject") = "ArchiOffice Online Login Confirmation"
        HttpContext.Current.Session("EmailFrom") = "onlinesales@mailhost.example"
        HttpContext.Current.Session("EmailBody") = ""
        HttpContext.Current.Session("EmailTo") = ""
        HttpContext.Current.Session("EmailCc") = ""
        Return sendEmailMessages(pFirstName, cc, a, 1, "ArchiOffice Online login confirmation", "", file, sReturnAccountPWD)
    End Function

    Public Shared Function sendEmailMessages(ByVal UserName As String, ByVal recName() As String, ByVal recAddress() As String, ByVal recCount As Integer, ByVal Subject As String, ByVal Body As String, Optional ByVal pFileName As String = "", Optional ByVal pUserPassword As String = "") As Integer
        Dim fromAddress As MailAddress
        Dim myBody As String = ""
        Dim myStream As IO.StreamReader = Nothing
        Dim myEmailSubject As String = ""
        Dim myEmailFrom As String = ""
        Dim myMailMessage As New MailMessage
        Dim bIsHTMLTemplate As Boolean = False
        Dim UserName2 As String
        If Not pFileName = "" Then
            ' The extension check ignores case, so ".HTML" also counts as HTML.
            If pFileName.ToLower.EndsWith(".htm") Or pFileName.ToLower.EndsWith(".html") Then
                bIsHTMLTemplate = True
            End If

            If bIsHTMLTemplate Then
                myStream = New IO.StreamReader(pFileName)
                myBody = myStream.ReadToEnd
                myStream.Close()
            Else
                myStream = New IO.StreamReader(pFileName)
                'getting email subject from template if blank getting from session
                myEmailSubject = myStream.ReadLine
                If myEmailSubject = "" Then
                    myEmailSubject = HttpContext.Current.Session("EmailSubject")
                    myEmailFrom = HttpContext.Current.Session("EmailFrom")
                Else
                    myEmailFrom = myStream.ReadLine
                    'getting email from from template if blank getting from session
                    If myEmailFrom = "" Then
                        myEmailFrom = HttpContext.Current.Session("EmailFrom")
                    End If
                End If

                myBody = myStream.ReadToEnd
                myStream.Close()
            End If

            Try
                ' Split on a non-null name never throws; for a Nothing name the Catch keeps
                ' Nothing, and the next check (Nothing = "" is True in VB) substitutes the default
                ' customer wording.
                UserName2 = UserName.Split(" "c)(0)
            Catch ex As Exception
                UserName2 = UserName
            End Try

            If Not UserName = "" Then
                myBody = myBody.Replace("[[USERNAME]]", UserName2)
            Else
                myBody = myBody.Replace("[[USERNAME]]", "ArchiOffice Online Customer")
            End If

            ' recAddress(0) also fills the account id placeholder, since the account id is the
            ' email address.
            myBody = myBody.Replace("[[ACCOUNTID]]", recAddress(0))
            myBody = myBody.Replace("[[ACCOUNTPWD]]", pUserPassword)
            myBody = myBody.Replace("[DATE]", FormatDateTime(Now, DateFormat.LongDate))
            ' The validation link comes from the ValidateLink app setting, with the login and
            ' password URL-encoded; for the new-password and login-confirmation subjects both
            ' links also get op=changepwd.
            Dim sValidateWithIDLink As String = WebConfigurationManager.AppSettings("ValidateLink").ToString & "?un=" & HttpContext.Current.Server.UrlEncode(recAddress(0)) & "&pw=" & HttpContext.Current.Server.UrlEncode(pUserPassword)
            Dim sWithOutValidateLink As String = WebConfigurationManager.AppSettings("ValidateLink").ToString
            If Subject.Equals("ArchiOffice - New password") Or Subject.Equals("ArchiOffice Online login confirmation") Then
                sValidateWithIDLink = WebConfigurationManager.AppSettings("ValidateLink").ToString & "?un=" & HttpContext.Current.Server.UrlEncode(recAddress(0)) & "&pw=" & HttpContext.Current.Server.UrlEncode(pUserPassword) & "&op=changepwd"
                sWithOutValidateLink = WebConfigurationManager.AppSettings("ValidateLink").ToString & "?op=changepwd"
            End If
            myBody = myBody.Replace("[[VALIDATELINKWITHID]]", sValidateWithIDLink)
            myBody = myBody.Replace("[[VALIDATELINK]]", sWithOutValidateLink)
            Dim sLicenseKeys As String = ""
            If myBody.IndexOf("[LICENSEKEYS]") > 0 Then
                If Not sLicenseKeys = "" Then
                    myBody = myBody.Replace("[LICENSEKEYS]", sLicenseKeys)
                End If
            End If
            ' For receipt and sale mails, recName slots 0 to 3 are plan, users, amount and rate,
            ' and the company name comes from the session.
            If (Subject.Equals("ArchiOffice Online Receipt") Or Subject.Equals("ArchiOffice Online Sale")) Then
                myBody = myBody.Replace("[[WebsuitePlan]]", recName(0))
                myBody = myBody.Replace("[[users]]", recName(1))
                myBody = myBody.Replace("[[Amount]]", recName(2))
                myBody = myBody.Replace("[[Rate]]", recName(3))
                myBody = myBody.Replace("[[CompanyName]]", HttpContext.Current.Session("CompanyName").ToString)
            End If
            If Subject.Equals("ArchiOffice Online Receipt") Then
                Dim cc As String = (recName(4) & "")
                If cc <> "" Then
                    ' Only the last four characters of the card value are kept after twelve
                    ' asterisks: "12345678" becomes "************5678"; values of four or fewer
                    ' characters are left as they are.
                    If cc.Length > 4 Then
                        cc = "************" & cc.Substring(cc.Length - 4)
                    End If
                End If
                myBody = myBody.Replace("[[CCNumber]]", cc)
            ElseIf Subject.Equals("ArchiOffice Online Sale") Then
                myBody = myBody.Replace("[[UserEmail]]", recName(4))
            End If
            If Subject.Equals("ArchiOffice Online Support Issue") Then
                myBody = myBody.Replace("[[Issue]]", recName(0))
                myBody = myBody.Replace("[[Phone]]", recName(1))
                myBody = myBody.Replace("[[CompanyName]]", recName(2))
                myBody = myBody.Replace("[[UserEmail]]", recName(3))

                ' recName(4) is a file path; a failure to attach it is not caught here, so it ends
                ' in the outer result of 1 only if it happens inside that try, otherwise it
                ' propagates.
                If recName(4) <> "" Then
                    myMailMessage.Attachments.Add(New System.Net.Mail.Attachment(recName(4)))
                End If
            End If
            If Subject.Equals("ArchiOffice Online Conversion Failure") Or Subject.Equals("ArchiOffice Online Conversion Success") Then
                myBody = myBody.Replace("[[DataFile]]", recName(0))
                myBody = myBody.Replace("[[CompanyName]]", recName(1))
                If recName(2) <> "" Then
                    ' A missing conversion report is ignored so the status mail is still sent
                    ' without it.
                    Try
                        myMailMessage.Attachments.Add(New System.Net.Mail.Attachment(recName(2))) 'ReportFile
                    Catch ex As Exception
                    End Try
                End If
                myBody = myBody.Replace("[[OpStatus]]", recName(3))
                myBody = myBody.Replace("[[UserEmail]]", recName(4))
                myBody = myBody.Replace("[[ConversionDate]]", recName(5))
            End If
            If Subject.Equals("ArchiOffice Online Issue") Then
                myBody = myBody.Replace("[[DataFile]]", recName(0))
                myBody = myBody.Replace("[[CompanyName]]", recName(1))
                myBody = myBody.Replace("[[Issue]]", recName(2))
                myBody = myBody.Replace("[[IssueHeading]]", recName(3))
            End If
            If Subject.Equals("New Signup on ArchiOffice Online") Or Subject.Equals("Free License Request - New Signup on ArchiOffice Online") Then
                myBody = myBody.Replace("[[User]]", recName(0))
                myBody = myBody.Replace("[[Phone]]", recName(1))
                myBody = myBody.Replace("[[CompanyName]]", recName(2))
                myBody = myBody.Replace("[[UserEmail]]", recName(3))
                myBody = myBody.Replace("[[Country]]", recName(4))
                myBody = myBody.Replace("[[Industry]]", recName(5))
            End If
            If Subject.Equals("Request to add a user to ArchiOffice Online") Then
                ' For add-user requests, slot 0 is the new user, slot 1 that user's email, and
                ' slot 4 the owner's company.
                myBody = myBody.Replace("[[NEWUSER]]", recName(0))
                myBody = myBody.Replace("[[OWNERCOMPANYNAME]]", recName(4))
                myBody = myBody.Replace("[[NEWUSEREMAIL]]", recName(1))
            End If
            myStream.Close()
            myMailMessage.Subject = myEmailSubject
        Else
            myBody = Body
            ' For a raw body, a From is set from the session, but it is replaced below by the
            ' address that carries the display name.
            myMailMessage.From = New MailAddress(CStr(HttpContext.Current.Session("EmailFrom")))
            myMailMessage.Subject = Subject
        End If

        'Send email
        fromAddress = New MailAddress(If(myEmailFrom <> "", myEmailFrom, CStr(HttpContext.Current.Session("EmailFrom"))), "ArchiOffice Online")
        myMailMessage.From = fromAddress
        ' The template subject wins; the Subject argument is used only when the template gave none
        ' or there was no template.
        myMailMessage.Subject = If(myEmailSubject <> "", myEmailSubject, Subject)
        myMailMessage.Body = myBody
        If bIsHTMLTemplate Then
            myMailMessage.IsBodyHtml = True
        Else
            myMailMessage.IsBodyHtml = False
        End If

        myMailMessage.To.Add(recAddress(0))
        If recCount > 1 Then
            ' Only the first two addresses are used, however large recCount is.
            myMailMessage.CC.Add(recAddress(1))
        End If
        If False Then

            HttpContext.Current.Session("EmailSubject") = myMailMessage.Subject
            HttpContext.Current.Session("EmailFrom") = myMailMessage.From
            HttpContext.Current.Session("EmailBody") = myMailMessage.Body
            HttpContext.Current.Session("EmailTo") = myMailMessage.To
            HttpContext.Current.Session("EmailCc") = myMailMessage.CC
            myMailMessage = Nothing
            If bIsHTMLTemplate Then
                HttpContext.Current.Response.Write("<script language = ""Javascript"">var win=window.open('frmEmail.aspx?isHTML=True','Email','width=850,height=675,scrollbars=1,resizable=1,top=150,left=150','true');</script>")
            Else
                HttpContext.Current.Response.Write("<script language = ""Javascript"">var win=window.open('frmEmail.aspx?isHTML=False','Email','width=850,height=675,scrollbars=1,resizable=1,top=150,left=150','true');</script>")
            End If
        Else
            Try
                ' Server, port and credentials come from app settings; CInt throws on a
                ' non-numeric port, and this Try turns that into a return of 1.
                Dim SmtpMail As New SmtpClient(WebConfigurationManager.AppSettings("SMTPServer").ToString, CInt(WebConfigurationManager.AppSettings("SMTPPort").ToString))

                SmtpMail.UseDefaultCredentials = False
                ' CBool of a missing session value gives False, so SSL is off unless the session
                ' sets it.
                SmtpMail.EnableSsl = CBool(System.Web.HttpContext.Current.Session("EnableSMTPSSL"))
                Dim MailAuthentication As System.Net.NetworkCredential = New System.Net.NetworkCredential(WebConfigurationManager.AppSettings("SMTPUserID").ToString, WebConfigurationManager.AppSettings("SMTPPassword").ToString)
                SmtpMail.Credentials = MailAuthentication
                Try

                    ' A SendEmail=false query string, in any case, skips sending but still reports
                    ' success.
                    If Not HttpContext.Current.Request.QueryString("SendEmail") Is Nothing AndAlso HttpContext.Current.Request.QueryString("SendEmail").ToUpper = "FALSE" Then
                        'Do nothing
                    Else
                        SmtpMail.Send(myMailMessage)
                    End If
                Catch objEx As SmtpException
                    ' The rethrown SmtpException is caught by the outer handler, which returns 1.
                    Throw objEx
                End Try
                sendEmailMessages = 0
            Catch objException As Exception
                sendEmailMessages = 1
            End Try
        End If
        ' Disposing the message releases any attachment file handles opened above.
        If myMailMessage IsNot Nothing Then myMailMessage.Dispose()
        myMailMessage = Nothing
    End Function

End Class
