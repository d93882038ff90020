Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Net.Mail
Imports System.Web.Configuration
Imports System.Web.UI.WebControls

''' <summary>
''' Groups shared routines for user maintenance; most of them read the session keys "cnGlobal",
''' "cnGlobalHost", "gs_ol_client", "gs_user_id" or "DBID", so they need a request whose session has
''' already been filled with those values.
''' </summary>
Public Class pref_User_functions
    '---------------------------------------------------------------------------------
    Public Shared Function gf_getAccountCodes() As DataTable
        ' Opens its own connection from SQLNative rather than the session connection, so it owns
        ' the connection and must dispose it in the Finally block below.
        Dim cn_getAccount As New SqlConnection(New SQLNative().ConnectionString)
        Try
            If cn_getAccount.State <> ConnectionState.Open Then
                cn_getAccount.Open()
            End If

            Dim cmd_getAccount As SqlCommand = cn_getAccount.CreateCommand

            With cmd_getAccount
                ' Each row carries a single ID column that joins the name and the numeric key with
                ' " |. ", e.g. name "Design" and account_code_id 42 give "Design |. 42"; DISTINCT
                ' applies to that combined text.
                .CommandText = "SELECT distinct name + ' |. ' + CONVERT(VARCHAR(50),account_code_id) as ID From account_code order by name asc "
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
            End With
            Dim dt As New DataTable("Account_code")
            Dim da As New SqlDataAdapter(cmd_getAccount)
            ' Fill runs the command and loads every row into dt; an empty account_code table
            ' yields a DataTable with the ID column and no rows.
            da.Fill(dt)
            gf_getAccountCodes = dt
        Finally
            ' Disposing in Finally closes the connection even when Open or Fill throws, so a
            ' failed query does not leave a pooled connection checked out.
            If Not (cn_getAccount Is Nothing) Then cn_getAccount.Dispose()
        End Try
        '--------------------------------------------------------------------------------
    End Function
    '---------------------------------------------------------------------------------------
    Public Shared Function gf_GetCostRate(user_id As Guid) As Decimal
        ' Holds the user's hourly cost rate; it stays 0 when the user has no user_hr row or the
        ' column is null.
        Dim Costrate As Decimal
        Dim cn As New SqlConnection(New SQLNative().ConnectionString)
        Try
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmd As SqlCommand = cn.CreateCommand
            With cmd
                ' ISNULL turns a null cost_rate into 0 for an existing row, while a missing row
                ' makes ExecuteScalar return Nothing, which the If below also turns into 0.
                .CommandText = "SELECT isnull(cost_rate,0) FROM user_hr WHERE user_id = @user_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With
            ' If(x, 0) picks 0 when ExecuteScalar returns Nothing, so a user with no user_hr row
            ' gets 0 rather than a parse failure on Nothing.
            Costrate = Decimal.Parse(If(cmd.ExecuteScalar, 0))
            gf_GetCostRate = Costrate
        Finally
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        '----------------------------------------------------------------------------------------------------------------
    End Function
    '--------------------------------------------------------------------------------------'
    Public Shared Function gf_AddUpdateUserSyncOptions(user_id As Guid, syncid As String, UsersyncType As UserSync, isActive As Byte) As Integer
        ' TableName and id_Name are chosen together from UsersyncType, so the update always pairs
        ' a table with its own key column.
        Dim id_Name, TableName As String
        Dim cn As New SqlConnection(New SQLNative().ConnectionString)
        Try
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmd As SqlCommand = cn.CreateCommand

            ' contact and event select their own tables; any other UserSync value falls through to
            ' the email table.
            TableName = If(UsersyncType = UserSync.contact, "user_sync_contact", If(UsersyncType = UserSync.[event], "user_sync_event", "user_sync_email"))
            id_Name = If(UsersyncType = UserSync.contact, "contact_id", If(UsersyncType = UserSync.[event], "event_id", "email_id"))


            With cmd
                ' The table and column names are spliced in because SQL parameters can only carry
                ' values; the values themselves go in as parameters.
                .CommandText = "update " & TableName & " set flag_for_search=@flag_for_search where " & id_Name & " = @syncid and user_id = @user_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                ' isActive is a Byte but is sent as Int to match flag_for_search.
                .Parameters.Add(New SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                ' If(syncid, "") sends an empty string instead of Nothing, because a parameter
                ' whose Value is Nothing would not be sent to the server at all.
                .Parameters.Add(New SqlParameter("@syncid", SqlDbType.NVarChar)).Value = If(syncid, "")
                .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
            End With
            ' Update-then-insert: when a row for this user and sync id already exists its flag is
            ' changed and 1 is returned, so the insert below runs only for a pair not yet stored.
            If cmd.ExecuteNonQuery > 0 Then Return 1

            With cmd

                ' The insert uses different parameter names, so the update's parameters are
                ' cleared before the new set is added.
                .Parameters.Clear()
                If UsersyncType = UserSync.contact Then
                    .CommandText = "insert into user_sync_contact(user_sync_contact_id,user_id,contact_id,flag_for_search) values(@user_sync_contact_id,@user_id,@contact_id,@flag_for_search)"
                    .Parameters.Add(New SqlParameter("@user_sync_contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                    ' Contact ids are GUIDs; Guid.Parse throws FormatException if syncid is not a
                    ' GUID, and the exception propagates after the Finally disposes the
                    ' connection.
                    .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                    .Parameters.Add(New SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                ElseIf UsersyncType = UserSync.[event] Then
                    .CommandText = "insert into user_sync_event(user_sync_event_id,user_id,event_id,flag_for_search) values(@user_sync_event_id,@user_id,@event_id,@flag_for_search)"
                    .Parameters.Add(New SqlParameter("@user_sync_event_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                    ' Event ids are numeric, so syncid is parsed as Decimal here; a non-numeric
                    ' syncid throws before anything is inserted.
                    .Parameters.Add(New SqlParameter("@event_id", SqlDbType.Decimal)).Value = Decimal.Parse(syncid)
                    .Parameters.Add(New SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                ElseIf UsersyncType = UserSync.email Then
                    .CommandText = "insert into user_sync_email(user_sync_email_id,user_id,email_id,flag_for_search) values(@user_sync_email_id,@user_id,@email_id,@flag_for_search)"
                    .Parameters.Add(New SqlParameter("@user_sync_email_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                    .Parameters.Add(New SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = Guid.Parse(syncid)
                    .Parameters.Add(New SqlParameter("@flag_for_search", SqlDbType.Int)).Value = isActive
                End If

                ' @user_id is added once after the branch because every insert statement needs it.
                .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                .CommandType = CommandType.Text
                .Transaction = Nothing

            End With
            ' Returns the number of inserted rows, normally 1 for a fresh row.
            Return cmd.ExecuteNonQuery
        Finally
            If Not (cn Is Nothing) Then cn.Dispose()
        End Try
        '----------------------------------------------------------------------------------------------------
    End Function
    '----------------------------------------------------------------------------------------------
    Public Shared Sub gridUserUpdate(ByRef gridUser As DataGrid)


        ' Ensures at most one alert is shown per call, even when several rows are rejected; later
        ' rejected rows are still reverted but silently.
        Dim lbMessageShown As Boolean = False
        Dim item As DataGridItem
        Dim sMessage As String
        Dim scount As String
        ' Walks every grid row but only processes rows whose hidden field was marked "RowChanged"
        ' on the client; the marker is cleared first so the same change is not applied twice on a
        ' later call.
        For Each item In gridUser.Items
            If CType(item.FindControl("hdnRowChanged"), HiddenField).Value & "" <> "RowChanged" Then
                Continue For

            Else
                CType(item.FindControl("hdnRowChanged"), HiddenField).Value = ""
            End If

            ' The licence cap applies only when gvi_NumOfPaidUsers is positive and the row's
            ' licence box is ticked; a value of 0 disables the check.
            If gvi_NumOfPaidUsers > 0 AndAlso CType(item.FindControl("chkLicensed"), CheckBox).Checked Then
                ' Cells(0) holds the row's user id; excluding it counts only the other licensed
                ' users, so re-saving an already licensed user does not count that user twice.
                scount = "SELECT COUNT(*) FROM [user_table] WHERE is_licensed <> 0 AND user_id <> '" & item.Cells(0).Text & "';"
                scount = gf_ExecuteQueryScalar(scount, HttpContext.Current.Session("cnGlobal"), "integer")
                ' Rejects when the others already use every paid seat: with 5 paid users and 5
                ' others licensed, 5 >= 5 so the box is unticked; with 4 others, the user may take
                ' the fifth seat.
                If Val(scount) >= gvi_NumOfPaidUsers Then
                    CType(item.FindControl("chkLicensed"), CheckBox).Checked = False
                    sMessage = "Number of authorized users: " & CInt(gvi_NumOfPaidUsers) & vbNewLine
                    sMessage &= "Number of Users Marked as ArchiOffice Users: " & scount & vbNewLine
                    sMessage &= vbNewLine
                    sMessage &= "If you would like to obtain additional user licenses, please " & vbNewLine
                    sMessage &= "contact Example Vendor Inc. at (555) 010-0100 or via " & vbNewLine
                    sMessage &= "email at sales@vendor.example" & vbNewLine
                    ' Replaces the fixed product word in the message text with gs_ProductMode
                    ' before display.
                    sMessage = sMessage.Replace("ArchiOffice", gs_ProductMode)
                    If Not lbMessageShown Then
                        Alert.Show(sMessage)
                        lbMessageShown = True
                    End If
                    ' A rejected row is skipped entirely, so neither its licence nor its group
                    ' change is saved.
                    Continue For
                End If
            End If

            ' Cells(1) holds the group id stored when the grid was bound; this block runs only for
            ' users currently in the administrator group this GUID identifies in the messages and
            ' queries.
            If item.Cells(1).Text = "00000001-0000-0000-0000-000000000000" Then
                ' lbChange1 is True when the drop-down now names a different group than the stored
                ' one, i.e. the administrator is being moved out of the group.
                Dim lbChange1 As Boolean = (item.Cells(1).Text <> CType(item.FindControl("ddGroup"), DropDownList).SelectedItem.Value)
                ' gf_IsLastAdministratorAccount returns -1 (VB's True) when no other active,
                ' licensed administrator exists, so moving this one would leave none; the
                ' drop-down and licence box are restored.
                If lbChange1 AndAlso gf_IsLastAdministratorAccount(item.Cells(0).Text) = -1 Then
                    CType(item.FindControl("ddGroup"), DropDownList).SelectedValue = "00000001-0000-0000-0000-000000000000"
                    CType(item.FindControl("chkLicensed"), CheckBox).Checked = True
                    sMessage = "The user account is the last Administrator account."
                    sMessage &= "\nWorkgroup of this user cannot be changed."
                    sMessage &= "\nYou need at least one Administrator account."
                    If Not lbMessageShown Then
                        Alert.Show(sMessage)
                        lbMessageShown = True
                    End If
                    Continue For
                End If

                ' Unticking the licence of the last administrator is refused the same way, because
                ' the administrator count only includes licensed users.
                Dim lbChange2 As Boolean = Not CType(item.FindControl("chkLicensed"), CheckBox).Checked
                If lbChange2 AndAlso gf_IsLastAdministratorAccount(item.Cells(0).Text) = -1 Then
                    CType(item.FindControl("chkLicensed"), CheckBox).Checked = True
                    sMessage = "The user account is the last Administrator account."
                    sMessage &= "\nLicense of this user cannot be unset."
                    sMessage &= "\nYou need at least one Administrator account."
                    If Not lbMessageShown Then
                        Alert.Show(sMessage)
                        lbMessageShown = True
                    End If
                    Continue For
                End If

            End If

            Dim lObjUser As New users
            ' CInt on a Boolean gives -1 for True and 0 for False; Math.Abs maps that to 1 or 0
            ' for is_licensed.
            lObjUser.is_licensed = Math.Abs(CInt(CType(item.FindControl("chkLicensed"), CheckBox).Checked))
            lObjUser.security_group_id = Guid.Parse(CType(item.FindControl("ddGroup"), DropDownList).SelectedItem.Value)
            ' Saves licence and group for the user id in Cells(0); Guid.Parse throws if that cell
            ' is not a GUID.
            lObjUser.Update_users(Guid.Parse(item.Cells(0).Text))
            ' Per-user privileges are rebuilt only when the group really changed, since they are
            ' copied from the group's defaults.
            If item.Cells(1).Text <> CType(item.FindControl("ddGroup"), DropDownList).SelectedItem.Value Then
                'delete security_privilege and security_report records for user
                Dim lObjReports As New user_security_report
                lObjReports.Delete_user_security_report_by_user_id(Guid.Parse(item.Cells(0).Text))
                Dim lObjSecurity As New user_security_privilege
                lObjSecurity.Delete_user_security_privilege_by_user_id(Guid.Parse(item.Cells(0).Text))
                'create new security_privilege and security_report records for user
                fp_Fill_Security_Group(CType(item.FindControl("ddGroup"), DropDownList).SelectedItem.Value, item.Cells(0).Text)
                ' Writing the new group into Cells(1) keeps the grid's stored value in step with
                ' the database, so a later save compares against the new group.
                item.Cells(1).Text = CType(item.FindControl("ddGroup"), DropDownList).SelectedItem.Value
            End If
        Next
    End Sub
    '-----------------------------------------------------------------
    Public Shared Function gf_IsLastAdministratorAccount(pUserID As String) As Integer
        ' Counts active, licensed, not deleted administrators other than pUserID; a null
        ' is_deleted counts as not deleted.
        Dim lsSQL As String = "SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '00000001-0000-0000-0000-000000000000' AND user_id <> '" & pUserID & "';"
        Dim li_count As Double = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"), "integer")

        ' The Boolean result converts to Integer as -1 when the count is 0 (this user is the last
        ' administrator) and 0 otherwise, which is why callers compare with -1.
        Return (li_count = 0)
    End Function
    '----------------------------------------------------------------------------------------------
    Public Shared Function gridUser_DeleteCommand(ByRef e As System.Web.UI.WebControls.DataGridCommandEventArgs) As Integer

        ' Same count of other active licensed administrators as gf_IsLastAdministratorAccount,
        ' repeated inline for the row being deleted.
        Dim lsSQL As String = "SELECT COUNT(*) FROM [user_table] WHERE (is_deleted = 0 OR is_deleted IS NULL) AND status='Active' AND is_licensed <> 0 AND security_group_id = '00000001-0000-0000-0000-000000000000' AND user_id <> '" & e.Item.Cells(0).Text & "';"
        Dim li_count As Double = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"), "integer")

        ' A count of 0 means deleting this row would leave no administrator, so the delete is
        ' refused and 0 returned.
        If li_count <= 0 Then
            lsSQL = "This user account is the last Administrator account.\r"
            lsSQL &= "This user cannot be deleted.\r"
            lsSQL &= "You need at least one Administrator account.\r"
            Alert.Show(lsSQL)
            Return 0
        End If
        ' In HOST mode a user linked to an online account (non-empty onlineactid) cannot be
        ' deleted here.
        If HttpContext.Current.Session("MODE") = "HOST" Then
            lsSQL = "SELECT onlineactid FROM [user_table] WHERE user_id = '" & e.Item.Cells(0).Text & "';"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
            If lsSQL <> "" Then
                lsSQL = "This user is linked to ArchiOffice Online.\r"
                lsSQL &= "This user cannot be deleted.\r"
                Alert.Show(lsSQL)
                ' Exit Function returns the Integer default 0, so callers see the same result as
                ' any other refused delete.
                Exit Function
            End If
        End If
        Dim lObjUser As New users
        ' The signed-in user (session "gs_user_id") cannot delete their own account; 0 is returned
        ' without touching the database.
        If e.Item.Cells(0).Text = HttpContext.Current.Session("gs_user_id") Then
            Return 0
        ElseIf lObjUser.Delete_users(Guid.Parse(e.Item.Cells(0).Text)) Then
            Dim lObjReports As New user_security_report
            Dim lObjSecurity As New user_security_privilege
            Dim lObjHome As New home
            lObjReports.Delete_user_security_report_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
            lObjSecurity.Delete_user_security_privilege_by_user_id(Guid.Parse(e.Item.Cells(0).Text))
            lObjHome.Delete_homeUserDetails(Guid.Parse(e.Item.Cells(0).Text))
            ' 1 tells the caller the user and the records tied to that user were removed.
            Return 1
        Else
            Return 0
        End If
    End Function
    '----------------------------------------------------------------------------------------------------------------------
    Public Shared Sub fp_Fill_Security_Group(lsGroupID As String, lsUserID As String)
        Dim lsSQL As String = ""
        ' Reads the report permissions defined for the group; each becomes one per-user row below.
        lsSQL = "SELECT report_id, [is_allowed]" & " FROM [security_group_report]" & " WHERE [security_group_id] = '" & lsGroupID & "';"
        Dim drSecurity As DataRow
        Dim dtSecurity As DataTable
        dtSecurity = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        ' One object is reused for every insert; a fresh users_security_report_id is assigned each
        ' pass so each Insert writes a new row.
        Dim lObjReports As New user_security_report
        For Each drSecurity In dtSecurity.Rows
            lObjReports.user_id = Guid.Parse(lsUserID)
            lObjReports.users_security_report_id = Guid.NewGuid
            lObjReports.report_id = drSecurity("report_id")
            lObjReports.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            ' Appending "" turns DBNull into an empty string, so a null is_allowed is stored as 0
            ' instead of failing.
            lObjReports.is_allowed = If((drSecurity("is_allowed") & "" = ""), 0, drSecurity("is_allowed"))
            lObjReports.Insert()
        Next

        'create new security privilege and security_report rows for this user
        'based on the global defaults table

        lsSQL = ""
        ' Privileges are copied from the group the same way as the reports above, with a null
        ' is_allowed again stored as 0.
        lsSQL = "SELECT security_privilege_id, [is_allowed]" & " FROM security_group_privilege WHERE [security_group_id] = '" & lsGroupID & "';"

        Dim dtGroup As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        Dim drGroup As DataRow

        Dim lObjSecurity As New user_security_privilege
        For Each drGroup In dtGroup.Rows
            lObjSecurity.user_id = Guid.Parse(lsUserID)
            ' A new key per row, because the object is reused across iterations.
            lObjSecurity.user_security_privilege_id = Guid.NewGuid
            lObjSecurity.security_privilege_id = drGroup("security_privilege_id")
            lObjSecurity.ol_client_id = HttpContext.Current.Session("gs_ol_client")
            lObjSecurity.is_allowed = If((drGroup("is_allowed") & "" = ""), 0, drGroup("is_allowed"))
            lObjSecurity.Insert_user_security_privilege()
        Next

    End Sub

    '----------------------------Procedure fp_Fill_Homedetails() -------------------------
    Public Shared Sub fp_Fill_Homedetails(sUserId As String)
        Dim sSql As String = ""
        sSql = "SELECT home_master_id,form_name FROM home_master;" 'Fetching base form details  from home_master table
        Dim rObject As Object
        ' Returns every home form defined in home_master; each becomes one home row for the user.
        Dim dtHome As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSql)
        Dim lobjHome As New home
        ' A Nothing table from gf_GetDataTable2 skips the loop, so the user simply gets no home
        ' rows.
        If Not dtHome Is Nothing Then
            For Each rObject In dtHome.Rows
                lobjHome.home_id = Guid.NewGuid
                lobjHome.user_id = Guid.Parse(sUserId)
                lobjHome.home_name = rObject("form_name") & ""
                lobjHome.home_master_id = rObject("home_master_id")
                ' Only these six form names are marked as system entries (flag_system = 1); every
                ' other master form gets 0.
                If lobjHome.home_name.ToString = "News" OrElse lobjHome.home_name.ToString = "TimeExpense" OrElse _
                   lobjHome.home_name.ToString = "Appointments" OrElse lobjHome.home_name.ToString = "ToDo" _
                    OrElse lobjHome.home_name.ToString = "Invoicing" OrElse lobjHome.home_name.ToString = "Profitability" Then
                    lobjHome.flag_system = 1
                Else
                    lobjHome.flag_system = 0

                End If
                ' ToString throws if "gs_ol_client" is missing from the session, so this runs only
                ' for a signed-in client.
                lobjHome.ol_client_id = HttpContext.Current.Session("gs_ol_client").ToString
                lobjHome.Insert_home() 'Insert_home method is called
            Next rObject
        End If
    End Sub
    '--------------------------------Procedure InsertUser()------------------------
    Public Shared Sub InsertUser(sUserName As String, sInitials As String, sLoginName As String, sPassword As String)
        ' Builds a complete new user in order: user row, HR row, sync options, contact, contact
        ' check boxes, addresses with communication rows, then security, home records and display
        ' name; later steps reuse ids assigned on objUser, so the order matters.
        Dim dtContactDetails, dtComtype, dtCommusedvalue As DataTable
        Dim lsContactQuery, sUserGroup, scommunicationValue As String
        ' Communication types flagged addflag are read once here; one communication row per type
        ' is created under each address further down.
        lsContactQuery = "SELECT * FROM pref_communication_types WHERE addflag <> 0;"
        dtComtype = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsContactQuery)
        ' Row 0 of this client record supplies the company name and work address; an empty result
        ' makes the Rows(0) reads below throw.
        lsContactQuery = "SELECT state,city,company_name,address1 ,zip ,id ,address2,email,fax,country FROM ol_client WHERE ol_client_id=" & HttpContext.Current.Session("gs_ol_client") & ";"
        dtContactDetails = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsContactQuery)
        lsContactQuery = "SELECT security_group_id FROM security_group WHERE is_default <> 0 AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        ' The client's default security group; Guid.Parse below throws if no default group exists.
        sUserGroup = gf_ExecuteQueryScalar(lsContactQuery, HttpContext.Current.Session("cnGlobal"))
        Dim objUser As New users
        objUser.clc_user_name = sUserName
        objUser.initials = sInitials
        objUser.user_logon = sLoginName
        objUser.user_password = sPassword
        objUser.calendar_view = "Weekly"
        objUser.todo_look_ahead = 7
        ' Looks up a specific entry in value list 22 by name; a blank result leaves web_map_url_id
        ' unset.
        Dim webMapUrlID As String = gf_ExecuteQueryScalar("SELECT [vl_values_id] FROM [value_lists_values] WHERE [vl_id] = 22 AND name = 'Google Maps' AND ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";", HttpContext.Current.Session("cnGlobal"))
        If webMapUrlID <> "" Then objUser.web_map_url_id = Guid.Parse(webMapUrlID)
        ' All child ids are generated up front on objUser so the HR, sync option and contact rows
        ' created below can be keyed to them.
        objUser.user_id = Guid.NewGuid
        objUser.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        objUser.security_group_id = Guid.Parse(sUserGroup)
        objUser.user_hr_id = Guid.NewGuid
        objUser.user_sync_options_id = Guid.NewGuid
        objUser.contact_id = Guid.NewGuid
        objUser.is_active = 1
        objUser.status = "Active"
        objUser.time_project_vl_format = 1
        Dim strPrefSkypeConnection As String
        strPrefSkypeConnection = gf_ExecuteQueryScalar("SELECT use_skype FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';", HttpContext.Current.Session("cnGlobal"))
        ' Uses the client's stored default from preferences_user_defaults, or 0 when that value is
        ' blank or missing.
        objUser.skype_default_option = If(strPrefSkypeConnection <> "", strPrefSkypeConnection, 0)
        objUser.flag_maintain_state = 1
        objUser.Insert_users()

        Dim objUserHR As New user_hr
        objUserHR.time_expense_slip_date_option = "Current Date"
        objUserHR.time_expense_slip_proj_option = "Blank"
        objUserHR.time_expense_slip_emp_option = "Current User"
        objUserHR.time_expense_slip_type_option = "Time"

        ' Positions 1 and 7 of the required-hours list default to 0 and positions 2 to 6 to 8.
        objUserHR.req_hours1 = 0
        objUserHR.req_hours2 = 8
        objUserHR.req_hours3 = 8
        objUserHR.req_hours4 = 8
        objUserHR.req_hours5 = 8
        objUserHR.req_hours6 = 8
        objUserHR.req_hours7 = 0
        objUserHR.is_te_prefilled = 1

        Dim sSQL As String = "SELECT * FROM preferences_user_defaults WHERE ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "';"
        Dim dt As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' Rates and salaries come from the client's defaults row when one exists, each blank value
        ' replaced by 0; without a defaults row all four are 0.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            objUserHR.bill_rate = If(dt.Rows(0).Item("charge_rate") & "" <> "", dt.Rows(0).Item("charge_rate"), 0)
            objUserHR.cost_rate = If(dt.Rows(0).Item("cost_rate") & "" <> "", dt.Rows(0).Item("cost_rate"), 0)
            objUserHR.dpe_salary = If(dt.Rows(0).Item("dpe_salary") & "" <> "", dt.Rows(0).Item("dpe_salary"), 0)
            objUserHR.dse_salary = If(dt.Rows(0).Item("dse_salary") & "" <> "", dt.Rows(0).Item("dse_salary"), 0)
        Else
            objUserHR.dse_salary = 0
            objUserHR.dpe_salary = 0
            objUserHR.bill_rate = 0
            objUserHR.cost_rate = 0
        End If
        objUserHR.user_id = objUser.user_id
        objUserHR.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        ' Reuses the id pre-assigned on objUser so the user row and its HR row point at each
        ' other.
        objUserHR.user_hr_id = objUser.user_hr_id
        objUserHR.Insert_user_hr()
        Dim objSyncOptions As New user_sync_options
        objSyncOptions.mac_contacts_client = "AddrBook"
        objSyncOptions.mac_events_client = "iCal"
        objSyncOptions.email_signature_type = "Text"
        objSyncOptions.sync_emails_flag = 1
        objSyncOptions.use_sync_flag = 1
        objSyncOptions.mac_email_client = "AppleMail"
        objSyncOptions.pc_client = "Outlook"
        objSyncOptions.flag_attachments_encoded = 1
        objSyncOptions.user_id = objUser.user_id
        objSyncOptions.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        ' Reuses objUser.user_sync_options_id, linking the sync options row to the already
        ' inserted user row.
        objSyncOptions.user_sync_options_id = objUser.user_sync_options_id
        objSyncOptions.Insert_user_sync_options()

        Dim objContact As New Contact
        ' The contact takes the id pre-assigned on the user row, so the user and the contact are
        ' linked both ways.
        objContact.contact_id = objUser.contact_id
        objContact.contact_name = sUserName
        objContact.ol_client_id = HttpContext.Current.Session("gs_ol_client")
        objContact.company_name = dtContactDetails.Rows(0)("company_name") & ""
        objContact.category = ""
        objContact.user_id = objUser.user_id
        objContact.account_number = ""
        If sUserName.Contains(" ") Then
            ' The first name is the text before the first space and the last name the text after
            ' the last space: "Ann Marie Lee" gives first "Ann" and last "Lee"; a single word
            ' becomes the first name with an empty last name.
            objContact.first_name = sUserName.Split(" ")(0) & ""
        Else
            objContact.first_name = sUserName
        End If
        objContact.last_name = If(Not sUserName.Contains(" "), "", sUserName.Substring(sUserName.LastIndexOf(" "c) + 1))
        ' Both name parts are cut to 50 characters.
        If objContact.first_name.ToString.Length > 50 Then
            objContact.first_name = objContact.first_name.Substring(0, 50)
        End If
        If objContact.last_name.ToString.Length > 50 Then
            objContact.last_name = objContact.last_name.Substring(0, 50)
        End If

        objContact.name_suffix = ""
        objContact.clc_contact_name_display = sUserName
        objContact.clc_sync_method = "Outlook"
        objContact.misc_comments = ""
        objContact.misc_keywords = ""
        objContact.misc_referred = ""
        objContact.misc_assignedto = Guid.Empty

        objContact.create_date = Date.UtcNow
        objContact.modify_date = Date.UtcNow
        ' Guid.Parse throws if the session has no current user id, so this needs a signed-in user.
        objContact.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        objContact.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
        objContact.clc_account_balance = 0
        objContact.old_fmp_id = Guid.NewGuid
        objContact.clc_primary_communication = ""
        objContact.clc_retainer_balance = 0
        objContact.Create()
        Dim objChkcom As New Contact
        ' Every value in list 20 becomes one check-box row on the new contact, all unselected,
        ' visible and with sort order 1.
        Dim lsDataTable As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT vl_values_id,sort_order,description,0 AS is_selected FROM value_lists_values  WHERE vl_id= 20 ORDER BY description DESC ")
        For iCount As Integer = 0 To lsDataTable.Rows.Count - 1

            With objChkcom

                .contact_check_box_id = System.Guid.NewGuid
                .contact_id = objContact.contact_id
                .is_selected = 0
                .is_visible = 1
                .ol_client_id = HttpContext.Current.Session("gs_ol_client")
                .sort_order = 1
                .vl_values_id = lsDataTable.Rows(iCount)("vl_values_id")
                .InsertCheckBoxDtails()

            End With
        Next
        ' rank() orders list 19 values by sort_order, but the stored tab_number comes from the
        ' counter below, not from this column.
        scommunicationValue = "SELECT rank() OVER (ORDER BY sort_order) as tab_number, convert(varchar(100),[value_lists_values].description) AS name"
        scommunicationValue = scommunicationValue + " from  [value_lists_values] WHERE vl_id=19 order by tab_number "
        dtCommusedvalue = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), scommunicationValue)
        If Not dtCommusedvalue Is Nothing Then
            ' counter advances only for rows that produce an address, so tab numbers stay
            ' consecutive: names "Home", "", "Work" give tabs 1 and 2.
            Dim counter As Integer = 1
            Dim objAddress As New ContactAddressdetails
            For Each robject In dtCommusedvalue.Rows
                objAddress.tab_name = robject("name") & ""
                ' A blank tab name creates no address and no communication rows.
                If String.IsNullOrEmpty(objAddress.tab_name) Then Continue For
                objAddress.address_id = Guid.NewGuid
                objAddress.modify_date = Now
                objAddress.billing_flag = 0
                objAddress.create_date = Date.Today
                objAddress.directory_flag = 0
                objAddress.sync_flag = 0
                objAddress.first_name = objContact.first_name
                objAddress.middle_initial = objContact.middle_initial
                objAddress.last_name = objContact.last_name
                objAddress.created_by_id = Guid.Empty
                objAddress.modified_by_id = Guid.Empty
                objAddress.qblinkid = ""
                objAddress.contact_id = objUser.contact_id
                objAddress.ol_client_id = HttpContext.Current.Session("gs_ol_client")
                objAddress.tab_number = counter
                objAddress.company_name = dtContactDetails.Rows(0)("company_name") & ""
                ' Only the tab named "WORK" (any case) receives the client's street address; other
                ' tabs keep just the company name.
                If objAddress.tab_name.ToUpper = "WORK" Then
                    objAddress.address1 = dtContactDetails.Rows(0)("address1") & ""
                    objAddress.address2 = dtContactDetails.Rows(0)("address2") & ""
                    objAddress.state = dtContactDetails.Rows(0)("state") & ""
                    objAddress.city = dtContactDetails.Rows(0)("city") & ""
                    objAddress.zip = dtContactDetails.Rows(0)("zip") & ""
                    objAddress.country = dtContactDetails.Rows(0)("country") & ""
                End If
                objAddress.InsertAddressDetails()
                counter += 1
                ' Each address gets one communication row for every addflag type, so 2 addresses
                ' and 3 types produce 6 rows.
                If Not dtComtype Is Nothing AndAlso dtComtype.Rows.Count > 0 Then
                    For idx As Integer = 0 To dtComtype.Rows.Count - 1
                        Dim objComDetails As New ContactCommunicationDetails
                        objComDetails.communication_id = Guid.NewGuid
                        ' A blank communication_type_id leaves the property at its default instead
                        ' of converting an empty value.
                        If Not (dtComtype.Rows(idx)("communication_type_id").ToString = String.Empty) Then

                            objComDetails.communication_type_id = dtComtype.Rows(idx)("communication_type_id")
                        End If
                        objComDetails.contact_id = objUser.contact_id
                        objComDetails.description = ""
                        objComDetails.extension = ""
                        objComDetails.ol_client_id = HttpContext.Current.Session("gs_ol_client")
                        ' Ties the communication row to the address just inserted above, so this
                        ' must run after objAddress.address_id is assigned.
                        objComDetails.address_id = objAddress.address_id
                        objComDetails.sort_order = dtComtype.Rows(idx)("sort_order")
                        objComDetails.shuffle = 0
                        If Not (dtComtype.Rows(idx)("system_type_id").ToString = String.Empty) Then
                            objComDetails.system_type_id = dtComtype.Rows(idx)("system_type_id")
                        End If
                        objComDetails.qblinkid = ""
                        objComDetails.InsertCommunicatDetails()
                    Next
                End If
            Next
        End If
        ' Privileges, home records and the display name need the user and contact rows to exist
        ' first, so they run last.
        fp_Fill_Security_Group(sUserGroup, objUser.user_id.ToString)
        fp_Fill_Homedetails(objUser.user_id.ToString) 'Call to Home table insertion
        ' Recomputes clc_user_name from the contact's name parts using the client's display
        ' format.
        gpSet_user_name_display_format(objContact.user_id.ToString)

        ' Leaves the user grid with no selected index and the new user's id recorded for the page
        ' to select.
        HttpContext.Current.Session("gridUser_SelectedIndex") = -1
        HttpContext.Current.Session("gridUser_SelectedUserID") = objUser.user_id.ToString
    End Sub

    '--------------------------------------------------------------------------------------------------------
    Public Shared Function gf_ValidateUser(sUserDetails As String) As String
        ' An empty return means both the name and the login are free; otherwise it holds one or
        ' two messages joined with "\n".
        Dim sMessage As String = ""
        Dim lsSQL As String

        ' sUserDetails is a caret-separated string: "Jane Doe^JD^jdoe" gives name "Jane Doe" from
        ' part 0 and login "jdoe" from part 2; only rows with a null is_deleted are counted.
        lsSQL = "SELECT Count(U.user_id) FROM [user_table] U WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.clc_user_name = '" & gf_CleanString(sUserDetails).Split("^"c)(0) & "' AND U.is_deleted IS NULL"
        If gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal")) > 0 Then
            ' The message shows the raw text, while the query uses the gf_CleanString result.
            sMessage = "The user name " & sUserDetails.Split("^"c)(0) & " is already in use with another user account. \nPlease enter a distinct user name."
        End If
        lsSQL = "SELECT Count(U.user_id) FROM [user_table] U WHERE U.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND U.user_logon = '" & gf_CleanString(sUserDetails).Split("^"c)(2) & "' AND U.is_deleted IS NULL"
        If gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal")) > 0 Then
            ' The "\n" separator is added only when a name message already exists, so a lone login
            ' message has no leading break.
            sMessage &= If(sMessage <> "", "\n", "") & "The user login " & sUserDetails.Split("^"c)(2) & " is already in use with another user account. \nPlease enter a distinct user login."
        End If
        Return sMessage

    End Function
    '-------------
    Public Shared Sub gpSet_user_name_display_format(pID As String)

        ' The client's name template, with tokens such as {firstname} and {last-initial}; a blank
        ' template falls back to "{firstname}" below.
        Dim lsNamedisplay As String = gf_GetPreferenceLocaleValue("user_name_display_format")

        Dim sReplaceName As String = ""
        Dim sfirstname As String = ""
        Dim sfirstinitial As String = ""
        Dim slastname As String = ""
        Dim slastinitial As String = ""
        Dim smiddleinitial As String = ""
        Dim drMain As DataRow
        Dim lds As New DataTable
        Dim adpt As SqlClient.SqlDataAdapter
        Dim selectSQL As String = ""
        sReplaceName = ""

        If lsNamedisplay.Trim = "" Then
            lsNamedisplay = "{firstname}"
        End If
        ' Joins on both user_id and contact_id so only the user's own contact row is read, not
        ' other contacts owned by the same user.
        selectSQL = "SELECT U.user_id,clc_user_name, first_name, last_name,middle_initial, is_deleted FROM contact C INNER JOIN user_table U ON C.user_id = U.user_id AND C.contact_id = U.contact_id WHERE C.user_id = @user_id;"
        adpt = New SqlClient.SqlDataAdapter(selectSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' If(pID, "") sends an empty string instead of Nothing, which finds no row and leaves the
        ' name unchanged.
        adpt.SelectCommand.Parameters.Add(New SqlParameter("@user_id", SqlDbType.NVarChar)).Value = If(pID, "")
        ' Fill opens and closes the session connection itself when it is closed.
        adpt.Fill(lds)
        If Not lds Is Nothing AndAlso lds.Rows.Count > 0 Then
            drMain = lds.Rows(0)
            sReplaceName = lsNamedisplay
            If drMain("first_name").ToString <> "" Then
                sfirstname = drMain("first_name").ToString
                ' ElementAt(0) takes the first character as the initial.
                sfirstinitial = drMain("first_name").ToString.ElementAt(0)
            End If
            If drMain("middle_initial").ToString <> "" Then
                smiddleinitial = drMain("middle_initial")
            End If
            If drMain("last_name").ToString <> "" Then
                slastname = drMain("last_name").ToString
                slastinitial = drMain("last_name").ToString.ElementAt(0)
            End If
            ' Each token is replaced with its part or an empty string: template "{lastname},
            ' {first-initial}" for Ann Lee gives "Lee, A".
            sReplaceName = sReplaceName.Replace("{firstname}", sfirstname)
            sReplaceName = sReplaceName.Replace("{lastname}", slastname)
            sReplaceName = sReplaceName.Replace("{first-initial}", sfirstinitial)
            sReplaceName = sReplaceName.Replace("{last-initial}", slastinitial)
            sReplaceName = sReplaceName.Replace("{middle-initial}", smiddleinitial)
            sReplaceName = sReplaceName.Trim
            ' Removes a single leading or trailing comma left by an empty part, e.g.
            ' "{firstname}," with first name "Ann" gives "Ann"; only one end is trimmed.
            If sReplaceName.StartsWith(",") Then
                sReplaceName = sReplaceName.Substring(1)
            ElseIf sReplaceName.EndsWith(",") Then
                sReplaceName = sReplaceName.Substring(0, sReplaceName.Length - 1)
            End If
            ' A deleted user's stored name becomes the literal "{Deleted}" whatever the template
            ' produced.
            If drMain("is_deleted").ToString = "1" Then
                sReplaceName = "{Deleted}"
            End If

            ' An all-blank result is not written, so the previous clc_user_name stays.
            If sReplaceName.Trim <> "" Then
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE user_table SET clc_user_name = N'" & gf_CleanString(sReplaceName) & "' WHERE user_id = '" & drMain("user_id").ToString & "'")
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Shared Sub bindGridUser(ByRef gridUser As DataGrid, _
                                   ByRef chkFilter As CheckBox, ByRef txtStart As TextBox, ByRef txtContains As TextBox, _
                                   ByRef ddOrAnd As DropDownList, ByRef chkActive As CheckBox, _
                                   ByRef chkOnLeave As CheckBox, ByRef chkTerminated As CheckBox, _
                                   ByRef ddFGroup As DropDownList, _
                                   Optional ByRef bFirstLoad As Boolean = False, _
                                   Optional ByRef ViewState_OrderBy As String = "clc_user_name")
        Dim lsSQL As String = ""
        Dim lsName As String = ""
        Dim lsStatus As String = ""
        ' With the filter box ticked, a WHERE 1=1 base lets every clause below start with AND.
        If chkFilter.Checked Then
            lsSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id " & _
                    " FROM [user_table] WHERE 1=1 "
            If txtStart.Text.Trim <> "" Then
                ' Single quotes are doubled for the LIKE text; the opening parenthesis is added
                ' only when a starts-with value exists.
                lsName &= " ( clc_user_name LIKE '" & txtStart.Text.Replace("'", "''") & "%' "
            End If
            If txtStart.Text.Trim <> "" And txtContains.Text.Trim <> "" Then
                ' The joiner is "OR" only when the drop-down says OR (any case); every other value
                ' becomes "AND".
                lsName &= " " & If(String.Equals((ddOrAnd.SelectedItem.Value & "").Trim, "OR", StringComparison.OrdinalIgnoreCase), "OR", "AND") & " "
            End If
            If txtContains.Text.Trim <> "" Then
                lsName &= " clc_user_name LIKE '%" & txtContains.Text.Replace("'", "''") & "%' "
            End If
            ' Start "Jo", contains "n" and OR give "( clc_user_name LIKE 'Jo%' OR clc_user_name
            ' LIKE '%n%' )"; with only a contains value no parentheses are added.
            If txtStart.Text.Trim <> "" Then
                lsName &= " ) "
            End If

            ' Ticked status boxes form one OR group: Active and Terminated give "AND ( Status =
            ' 'Active' OR Status = 'Terminated' )"; the first ticked box opens the group.
            If chkActive.Checked Then
                lsStatus &= " AND ( "
                lsStatus &= " Status = 'Active' "
            End If
            If chkOnLeave.Checked Then
                If lsStatus <> "" Then
                    lsStatus &= " OR "
                Else
                    lsStatus &= " AND ( "
                End If
                lsStatus &= " Status = 'On Leave' "
            End If
            If chkTerminated.Checked Then
                If lsStatus <> "" Then
                    lsStatus &= " OR "
                Else
                    lsStatus &= " AND ( "
                End If
                lsStatus &= " Status = 'Terminated' "
            End If
            ' The group is closed only when some status box opened it.
            If lsStatus <> "" Then
                lsStatus &= " ) "
            End If
            'Security group filter
            If ddFGroup.SelectedValue <> Guid.Empty.ToString Then
                Dim lgGroup As Guid
                If Guid.TryParse(ddFGroup.SelectedItem.Value, lgGroup) Then
                    ' Appended after the status group, so with no status box ticked lsStatus
                    ' starts with " AND security_group_id".
                    lsStatus &= " AND security_group_id = '" & lgGroup.ToString & "' "
                End If
            End If
            If lsName <> "" Then lsSQL &= " AND " & lsName
            If lsStatus <> "" Then
                ' The leading AND of lsStatus is stripped so it can be wrapped in " AND (...)": "
                ' AND ( Status = 'Active' ) " becomes "( Status = 'Active' )".
                If lsStatus.Trim.EndsWith("AND") Then lsStatus = lsStatus.Substring(0, lsStatus.Length - 4)
                If lsStatus.Trim.StartsWith("AND") Then lsStatus = lsStatus.Trim.Substring(3)
                lsSQL &= " AND (" & lsStatus & ")"
            End If
            ' bFirstLoad is ByRef, so the caller sees True after any filtered bind.
            bFirstLoad = True
        Else
            lsSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id  " & _
                    " FROM [user_table] "
        End If
        lsSQL = If(lsSQL.EndsWith("WHERE "), lsSQL.Replace("where ", " "), lsSQL)
        lsSQL = If(lsSQL.EndsWith("AND "), lsSQL.Substring(0, (lsSQL.Length - 4)), lsSQL)

        ' Users without preference access see only their own row, from session "gs_user_id".
        If HttpContext.Current.Session("AccessPreferences") = False Then
            If lsSQL.Contains("WHERE") Then
                lsSQL &= " AND user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            Else
                lsSQL &= " WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString & "' "
            End If
        End If

        ' Soft-deleted users are always excluded, joining with AND or starting the WHERE depending
        ' on what was built so far.
        If lsSQL.ToUpper.Contains("WHERE") Then
            lsSQL &= " AND "
        Else
            lsSQL &= " WHERE  "
        End If
        lsSQL &= " (is_deleted = 0 or is_deleted IS NULL) "


        ' The sort text passes through gf_SortExpression, which falls back to clc_user_name for
        ' anything it cannot parse.
        lsSQL &= " ORDER BY " & gf_SortExpression(ViewState_OrderBy)
        Dim dt As DataTable
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)

        ' A filter that matches nothing shows an alert, clears the filter box and rebinds once
        ' unfiltered; the recursion ends because chkFilter is now unchecked.
        If chkFilter.Checked And (dt IsNot Nothing AndAlso dt.Rows.Count = 0) Then
            Alert.Show("No users match this filter criteria.")

            chkFilter.Checked = False
            bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, bFirstLoad, ViewState_OrderBy)
        Else
            If dt Is Nothing Then
                ' WHERE 1=2 returns the columns with no rows, so the grid can still bind when the
                ' first query gave Nothing.
                lsSQL = "SELECT user_id, clc_user_name, is_licensed, status, security_group_id, contact_id  FROM [user_table] WHERE 1=2 "
                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
            End If
            ' Filter inputs are kept in the session so the page can restore them on its next load.
            HttpContext.Current.Session("gridUser_Filter_txtStartText") = txtStart.Text
            HttpContext.Current.Session("gridUser_Filter_ddOrAnd") = ddOrAnd.SelectedItem.Value
            HttpContext.Current.Session("gridUser_Filter_txtContains") = txtContains.Text
            HttpContext.Current.Session("gridUser_Filter_chkActive") = chkActive.Checked
            HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
            HttpContext.Current.Session("gridUser_Filter_chkOnLeave") = chkOnLeave.Checked
            HttpContext.Current.Session("gridUser_Filter_chkTerminated") = chkTerminated.Checked
            HttpContext.Current.Session("gridUser_Filter_ddFGroup") = ddFGroup.SelectedValue
            HttpContext.Current.Session("gridUser_Filter_chkFilter") = chkFilter.Checked

            ' The grid's selection resets to the first row on every bind.
            gridUser.SelectedIndex = 0
            gridUser.DataSource = dt
            gridUser.DataBind()

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds an ORDER BY list from a sort expression, accepting only "column" or "column
    ''' ASC|DESC" terms separated by commas.
    ''' </summary>
    Private Shared Function gf_SortExpression(pOrderBy As String) As String
        Dim lsResult As String = ""
        For Each lsTerm As String In (pOrderBy & "").Split(","c)
            Dim laParts() As String = lsTerm.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' A blank term or one with more than two words makes the whole expression fall back to
            ' clc_user_name, not just that term.
            If laParts.Length = 0 OrElse laParts.Length > 2 Then Return "clc_user_name"
            ' Square brackets are removed, so "[status] desc" yields column "status".
            Dim lsColumn As String = laParts(0).Trim("["c, "]"c)
            ' The column must be a plain identifier of letters, digits and underscores not
            ' starting with a digit; anything else returns the default sort.
            If Not Regex.IsMatch(lsColumn, "^[A-Za-z_][A-Za-z0-9_]*$") Then Return "clc_user_name"
            Dim lsDirection As String = ""
            If laParts.Length = 2 Then
                If String.Equals(laParts(1), "ASC", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(laParts(1), "DESC", StringComparison.OrdinalIgnoreCase) Then
                    lsDirection = " " & laParts(1).ToUpper
                Else
                    Return "clc_user_name"
                End If
            End If
            ' "[status] desc, clc_user_name" becomes "status DESC, clc_user_name"; "status
            ' sideways" returns "clc_user_name".
            lsResult &= If(lsResult = "", "", ", ") & lsColumn & lsDirection
        Next
        Return If(lsResult = "", "clc_user_name", lsResult)
    End Function

    '-------------------------------Description : Here created new shared function gf_GetPreferenceLocaleValue() to fetch one record from Locale table------------------
    Public Shared Function gf_GetPreferenceLocaleValue(pField As String) As String
        Dim lsSQL As String = ""
        ' pField is spliced in as the column name; the first attempt reads the locale row that the
        ' preferences table points to.
        lsSQL = "SELECT preferences_locale." & pField & " FROM preferences_locale INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        lsSQL = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
        ' When no linked row gives a value, any locale row for the client is used; when that is
        ' also empty the empty string is returned.
        If lsSQL = "" Then
            lsSQL = "SELECT top(1) preferences_locale." & pField & " FROM preferences_locale WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            lsSQL = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
        End If
        Return lsSQL
    End Function
    Public Shared Function gf_GetPreferenceLocaleDataTable() As DataTable
        Dim dt As DataTable
        Dim lsSQL As String = ""
        ' Same two-step lookup as gf_GetPreferenceLocaleValue, returning whole rows: the linked
        ' locale joined with preferences, otherwise the first locale row of the client.
        lsSQL = "SELECT * FROM [preferences_locale] INNER JOIN preferences ON preferences_locale.preferences_locale_id = preferences.preferences_locale_id WHERE preferences_locale.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            lsSQL = "SELECT top(1) * FROM preferences_locale WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns a user-facing message string in every case; success is only recognisable by its
    ''' text.
    ''' </summary>
    Public Shared Function gf_MakeOnlineUser(ByVal pEmailId As String, ByVal pFirstName As String, ByVal pLastName As String, ByVal pEmpType As String, ByVal pUserID As String) As Object

        Dim strSQL As String

        ' Check Login Name and E-Mail not blank
        If pEmailId.Trim = "" Or pFirstName.Trim = "" Or pLastName.Trim = "" Then
            Return "First name , last name, email address are rquired. Please enter these values."
        End If
        ' The seat limit applies only when the data file has an owner registration; then, e.g., 5
        ' licences with 5 active accounts refuses the new user.
        If checkRegistrationPurchased = True Then
            If LicUsers <= ActiveUsers Then
                Return "Cannot add more users as all the licenses  purchased are in use. Click <a href='AddLicenses.aspx'>here</a> to add more licenses."
            End If
        End If
        ' The e-mail is looked up on the host connection ("cnGlobalHost"); any existing account
        ' with that e-mail stops the process with the "already in use" message.
        strSQL = "SELECT isValid FROM AccountTable WHERE actEmail='" & pEmailId.Replace("'", "''") & "';"
        Dim code As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection))
        ' Filled by gf_CreateNewAccount through its ByRef argument and later mailed to the user.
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
            ' Licence data is copied from the current account detail (session "adID") so the new
            ' account shares its key, expiry, seat count, version and status code.
            strSQL += " WHERE adID ='" & HttpContext.Current.Session("adID") & "';"
            objDs_home_AccountDetail = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL, 1, 1000, 1000, True)
            If Not objDs_home_AccountDetail Is Nothing Then
                LicenseKey = objDs_home_AccountDetail.Rows(0)("licKey") & ""
                ExpirationDate = objDs_home_AccountDetail.Rows(0)("expDate") & ""
                NoOfLicUser = objDs_home_AccountDetail.Rows(0)("NumofLicUser") & ""
                AppVer = objDs_home_AccountDetail.Rows(0)("AppVersion") & ""
                strStatusCode = objDs_home_AccountDetail.Rows(0)("StatusCode") & ""
                If Not IsDBNull(objDs_home_AccountDetail.Rows(0)("CountryID")) Then
                    strCountryID = objDs_home_AccountDetail.Rows(0)("CountryID").ToString & ""
                End If

                strConnectionInfoID = objDs_home_AccountDetail.Rows(0)("connectionInfoID").ToString & ""
            End If
            Dim ipAddress As String = HttpContext.Current.Server.UrlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR"))
            ' onlineAccID is ByRef and receives the new AccountDetail id; only the string "1"
            ' means all three host inserts succeeded.
            If gf_CreateNewAccount(pEmailId, HttpContext.Current.Session("CompanyName").ToString, pLastName.Trim(), pFirstName.Trim(), pstrAccountPWD, strCountryID, "", 0, pEmpType, HttpContext.Current.Session("DBID").ToString(), HttpContext.Current.Session("SID").ToString(), HttpContext.Current.Session("DBID").ToString(), onlineAccID, LicenseKey, ExpirationDate, NoOfLicUser, ipAddress, AppVer, strStatusCode, "", 0, strConnectionInfoID, False) = "1" Then
                ' Links the local user row to the new online account id; pUserID must be a GUID or
                ' Guid.Parse throws.
                strSQL = "UPDATE user_table SET OnlineActID = '" & onlineAccID & "' WHERE user_id = '" & Guid.Parse(pUserID).ToString() & "';"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL) = -1 Then
                    Return "Error linking online account with this user."
                Else
                    ' The e-mail goes out only after the link succeeded; SendConfirmationEmail
                    ' returns 0 on success.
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
    ''' True when the owner AccountDetail row for this data file has a non-empty licKey; datafileID
    ''' is stored wrapped in braces.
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
    ''' The owner row's licensed seat count, or 0 when no owner row exists; Convert.ToInt32 throws
    ''' on a non-numeric value.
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
    ''' Counts account details for this data file whose account has accountStatus -1, the status
    ''' gf_CreateNewAccount gives to new accounts.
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
    ''' Creates a host profile, then an account, then an account detail, each insert run only if the
    ''' previous one did not return -1; returns "1" on success or an error text.
    ''' </summary>
    Public Shared Function gf_CreateNewAccount(ByVal pstrAccountID As String, ByVal pstrCompanyName As String, ByVal pstrLastName As String, _
                    ByVal pstrFirstName As String, ByRef pstrAccountPWD As String, ByVal strCountryID As String, _
                    ByVal strIndustryID As String, ByVal isOwner As Integer, ByVal userType As Integer, ByVal datafileID As String, ByVal serverName As String, _
                    ByVal InitialCatalog As String, ByRef stradGUID As String, ByVal LicKey As String, ByVal expDate As String, ByVal NumLic As String, ByVal ipAddress As String, Optional ByVal AppVersion As String = "", Optional ByVal StatusCode As String = "", Optional ByVal strPhoneNumber As String = "", Optional ByVal iUseSampleFile As Integer = 0, Optional ByVal strConnectionInfoID As String = "", Optional ByVal pIsQBOSubscribe As Boolean = False) As String

        Dim strActID As String
        Dim strProfileID As String
        Dim strSQL As String
        ' Both the e-mail and the company name must be non-empty; otherwise nothing is inserted.
        If Not pstrAccountID = "" And Not pstrCompanyName = "" Then
            strActID = Guid.NewGuid.ToString
            strProfileID = Guid.NewGuid.ToString
            ' stradGUID is ByRef, giving the caller the new AccountDetail id.
            stradGUID = Guid.NewGuid.ToString
            ' GeneratePassword(8, 0) makes an 8-character password with no required punctuation;
            ' gf_CleanPassword then keeps only letters and digits.
            pstrAccountPWD = System.Web.Security.Membership.GeneratePassword(8, 0)
            pstrAccountPWD = gf_CleanPassword(pstrAccountPWD)
            'PROCESS FOR THE NEW PROFILE
            strSQL = "INSERT INTO ProfileTable  "
            strSQL += "(profileID,firstName,lastName,company,profileEmail,"

            ' Optional columns are added to the column list here and to the value list below under
            ' the same conditions, so the two lists stay aligned.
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

            ' GUIDs are stored wrapped in braces, e.g. '{...}', the same form the license queries
            ' use when matching datafileID.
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
            strSQL += "'" & DateTime.UtcNow & "'"

            strSQL += ")"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL) = -1 Then
                Return "Failed to create new Profile details."
            Else
                'PROCESS FOR THE NEW ACCOUNT
                strSQL = "INSERT INTO AccountTable  "
                strSQL += "(actID, actEmail, actPassword, passwordExpiration, LastUpdated, pswdStatus, accountStatus, ipAddress,profileID) VALUES ("
                strSQL += "'{" & strActID & "}',"
                strSQL += "'" & pstrAccountID.Replace("'", "''") & "',"

                ' The stored password is the DoEncrypt result; the plain text stays in
                ' pstrAccountPWD for the confirmation mail.
                strSQL += "'" & ArchiOfficeAdmin.mdlGProc.DoEncrypt(pstrAccountPWD) & "',"
                ' passwordExpiration is set 24 hours ahead in UTC.
                strSQL += "'" & DateTime.UtcNow.AddHours(24.0) & "',"
                strSQL += "'" & DateTime.UtcNow & "',"
                strSQL += "1,"
                ' accountStatus -1 is the value ActiveUsers counts, so the new account immediately
                ' takes a seat.
                strSQL += "-1,"
                strSQL += "'" & ipAddress & "',"  ' Inserting IP Address
                strSQL += "'{" & strProfileID & "}'" ' Inserting new strprofileID

                strSQL += ")"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobalHost"), SqlClient.SqlConnection), strSQL) = -1 Then
                    Return "Failed to create new account."
                Else
                    'PROCESS FOR THE NEW ACCOUNT DETAIL
                    strSQL = "INSERT INTO AccountDetail  "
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
                    ' isOwner is compared with the text "0"; a non-owner always gets an expDate
                    ' column, owners only when expDate is given.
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
                    ' isOwner and userType are inserted as bare numbers without quotes.
                    strSQL += isOwner & ","
                    strSQL += userType & ","
                    strSQL += "'" & DateTime.UtcNow & "'"
                    ' serverName is always written; a blank name stores an empty string.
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
                            ' A non-owner with no expiry gets today's UTC date plus 15 days.
                            strSQL += ",'" & DateTime.UtcNow.Date.AddDays(15) & "'"
                        Else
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
                        ' "1" is the only success value; gf_MakeOnlineUser tests for it exactly.
                        Return "1"
                    End If
                End If
            End If
        Else
            Return "Account ID and Password can not be blank."
        End If
    End Function
    ''' <summary>
    ''' Sends the first-time confirmation using the text template; cc is passed as recName, and with
    ''' recCount 1 only the single recipient is used.
    ''' </summary>
    Private Shared Function SendConfirmationEmail(ByVal emailId As String, ByVal pFirstName As String, ByVal sReturnAccountPWD As String) As Integer
        Dim file As String
        Dim cc() As String = {"Customer"}
        Dim a(0) As String
        a(0) = emailId
        file = HttpContext.Current.Request.PhysicalApplicationPath & "EmailTemplates\FirstTimeAccountOpen.txt"
        ' These session values are fallbacks used when the template's first two lines leave the
        ' subject or sender blank.
        HttpContext.Current.Session("EmailSubject") = "ArchiOffice Online Login Confirmation"
        HttpContext.Current.Session("EmailFrom") = "onlinesales@mailhost.example"
        HttpContext.Current.Session("EmailBody") = ""
        HttpContext.Current.Session("EmailTo") = ""
        HttpContext.Current.Session("EmailCc") = ""
        ' The subject must match the text checked in sendEmailMessages exactly so the validation
        ' links get "&op=changepwd".
        Return sendEmailMessages(pFirstName, cc, a, 1, "ArchiOffice Online login confirmation", "", file, sReturnAccountPWD)
    End Function

    ''' <summary>
    ''' Returns 0 when the message was sent or sending was skipped by the query string, and 1 on any
    ''' failure while setting up or sending.
    ''' </summary>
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
            ' .htm and .html templates are read whole as an HTML body; any other file is plain
            ' text with optional subject and sender lines.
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
                ' Only the first word of the name is used: "Ann Lee" gives "Ann"; a Nothing name
                ' throws, is caught, and then matches "" below, so the generic greeting is used.
                UserName2 = UserName.Split(" "c)(0)
            Catch ex As Exception
                UserName2 = UserName
            End Try

            If Not UserName = "" Then
                myBody = myBody.Replace("[[USERNAME]]", UserName2)
            Else
                myBody = myBody.Replace("[[USERNAME]]", "ArchiOffice Online Customer")
            End If

            myBody = myBody.Replace("[[ACCOUNTID]]", recAddress(0))
            ' The plain password is placed in the body and in the link query string, URL-encoded.
            myBody = myBody.Replace("[[ACCOUNTPWD]]", pUserPassword)
            myBody = myBody.Replace("[DATE]", FormatDateTime(Now, Microsoft.VisualBasic.DateFormat.LongDate))
            Dim sValidateWithIDLink As String = WebConfigurationManager.AppSettings("ValidateLink").ToString & "?un=" & HttpContext.Current.Server.UrlEncode(recAddress(0)) & "&pw=" & HttpContext.Current.Server.UrlEncode(pUserPassword)
            Dim sWithOutValidateLink As String = WebConfigurationManager.AppSettings("ValidateLink").ToString
            ' For password and login confirmation mails both links get "&op=changepwd" appended.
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
            ' For receipt and sale mails, recName is a list of values rather than names: positions
            ' 0 to 3 fill plan, users, amount and rate.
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
                    ' Only the last four card digits are kept: "123456789" becomes
                    ' "************6789"; values of 4 characters or fewer are shown as given.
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

                ' For support mails recName(4) is a file path attached to the message; a missing
                ' file throws and the method returns 1.
                If recName(4) <> "" Then
                    myMailMessage.Attachments.Add(New System.Net.Mail.Attachment(recName(4)))
                End If
            End If
            If Subject.Equals("ArchiOffice Online Conversion Failure") Or Subject.Equals("ArchiOffice Online Conversion Success") Then
                myBody = myBody.Replace("[[DataFile]]", recName(0))
                myBody = myBody.Replace("[[CompanyName]]", recName(1))
                If recName(2) <> "" Then
                    ' Conversion reports are attached if possible; a failed attachment is ignored
                    ' and the mail is still sent.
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
                myBody = myBody.Replace("[[NEWUSER]]", recName(0))
                myBody = myBody.Replace("[[OWNERCOMPANYNAME]]", recName(4))
                myBody = myBody.Replace("[[NEWUSEREMAIL]]", recName(1))
            End If
            myStream.Close()
            myMailMessage.Subject = myEmailSubject
        Else
            ' Without a template the caller's Body and Subject are used and the sender comes from
            ' session "EmailFrom".
            myBody = Body
            myMailMessage.From = New MailAddress(CStr(HttpContext.Current.Session("EmailFrom")))
            myMailMessage.Subject = Subject
        End If

        'Send email
        fromAddress = New MailAddress(If(myEmailFrom <> "", myEmailFrom, CStr(HttpContext.Current.Session("EmailFrom"))), "ArchiOffice Online")
        myMailMessage.From = fromAddress
        myMailMessage.Subject = If(myEmailSubject <> "", myEmailSubject, Subject)
        myMailMessage.Body = myBody
        If bIsHTMLTemplate Then
            myMailMessage.IsBodyHtml = True
        Else
            myMailMessage.IsBodyHtml = False
        End If

        ' recAddress(0) is always the To address; recAddress(1) is added as CC only when recCount
        ' is above 1.
        myMailMessage.To.Add(recAddress(0))
        If recCount > 1 Then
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
                ' Host, port and credentials come from AppSettings; a missing or non-numeric
                ' SMTPPort throws and yields 1.
                Dim SmtpMail As New SmtpClient(WebConfigurationManager.AppSettings("SMTPServer").ToString, CInt(WebConfigurationManager.AppSettings("SMTPPort").ToString))

                SmtpMail.UseDefaultCredentials = False
                SmtpMail.EnableSsl = CBool(System.Web.HttpContext.Current.Session("EnableSMTPSSL"))
                Dim MailAuthentication As System.Net.NetworkCredential = New System.Net.NetworkCredential(WebConfigurationManager.AppSettings("SMTPUserID").ToString, WebConfigurationManager.AppSettings("SMTPPassword").ToString)
                SmtpMail.Credentials = MailAuthentication
                Try

                    ' A request with SendEmail=FALSE (any case) builds the message but skips
                    ' sending, and still returns 0.
                    If Not HttpContext.Current.Request.QueryString("SendEmail") Is Nothing AndAlso HttpContext.Current.Request.QueryString("SendEmail").ToUpper = "FALSE" Then
                        'Do nothing
                    Else
                        SmtpMail.Send(myMailMessage)
                    End If
                Catch objEx As SmtpException
                    Throw objEx
                End Try
                sendEmailMessages = 0
            Catch objException As Exception
                sendEmailMessages = 1
            End Try
        End If
        ' The message is disposed in every path, which also releases any attachment files it
        ' opened.
        If myMailMessage IsNot Nothing Then myMailMessage.Dispose()
        myMailMessage = Nothing
    End Function
    ''' <summary>A generated password keeps only its letters and digits, so it reads back the same in mail and SQL text.</summary>
    Private Shared Function gf_CleanPassword(ByVal pPassword As String) As String
        ' A generated "a9#Kp!2x" becomes "a9Kp2x", so the mailed password can be shorter than
        ' eight characters.
        Return New String(pPassword.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray())
    End Function
End Class
