' Lets an operator pick a user from a filtered grid and view or edit that user's per-report
' permission flags, shown in a second grid limited to one report category. On the first request
' Page_Load restores the filter controls from Session, fills the category and group lists, sets
' the sort order and calls fp_Refresh, which binds the user grid, selects a row and binds that
' row's reports. Later postbacks are routed either by named event-source values (ApplyFilter,
' SELECTROW, MakeOnlineUser) or by ordinary control handlers. The group table cached in ViewState
' feeds both the group filter and every row's group dropdown. fb_ShowCustomSettingMsg is set while
' report rows bind and is read in PreRender to decide whether lblMsg keeps its text.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class UsersReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Starts False on each request because a new page instance handles every request; only
    ''' gridReport_ItemDataBound sets it to True.
    ''' </summary>
    Dim fb_ShowCustomSettingMsg As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID no longer matches the current session ID, the timeout message is
        ' written and Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot) : Response.End()
        End If

        '// Construction of controls
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        ' Registered on every request, postbacks included, so the values are always present in the
        ' rendered page.
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Each filter value comes back only when its session key holds text; "" & Nothing yields
        ' "", so a missing key leaves the control's default.
        If Not IsPostBack Then
            '// Initialize Filter Values
            If ("" & Session("gridUser_Filter_txtStartText")) <> "" Then txtStart.Text = CStr(Session("gridUser_Filter_txtStartText"))
            If ("" & Session("gridUser_Filter_ddOrAnd")) <> "" Then ddOrAnd.SelectedValue = CStr(Session("gridUser_Filter_ddOrAnd"))
            If ("" & Session("gridUser_Filter_txtContains")) <> "" Then txtContains.Text = CStr(Session("gridUser_Filter_txtContains"))

            If ("" & Session("gridUser_Filter_chkActive")) <> "" Then chkActive.Checked = CBool(Session("gridUser_Filter_chkActive"))
            If ("" & Session("gridUser_Filter_chkOnLeave")) <> "" Then chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            If ("" & Session("gridUser_Filter_chkOnLeave")) <> "" Then chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            If ("" & Session("gridUser_Filter_chkTerminated")) <> "" Then chkTerminated.Checked = CBool(Session("gridUser_Filter_chkTerminated"))
            ' The empty-GUID value belongs to the blank item added in fp_fillGroupDropDown and
            ' means no group filter, so it is not restored.
            If ("" & Session("gridUser_Filter_ddFGroup")) <> "" AndAlso Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then ddFGroup.SelectedValue = CStr(Session("gridUser_Filter_ddFGroup"))

            If ("" & Session("gridUser_Filter_chkFilter")) <> "" Then chkFilter.Checked = CBool(Session("gridUser_Filter_chkFilter"))

            ' Must run before fp_Refresh, because bindReportGrid filters on ddType.SelectedValue.
            fp_fillDropDown()

            ' Must also run before fp_Refresh, because gridUser_ItemDataBound binds each row's
            ' dropdown from ViewState("GroupDataTable"), which is filled here.
            fp_fillGroupDropDown()

            ' bindGridUser calls ToString on this entry, so it has to be set before the first
            ' refresh; on postbacks it comes back from ViewState.
            ViewState("OrderBy") = "clc_user_name ASC"

            '// Refresh Call - Essential to adjust the pagenum to valid rows
            fp_Refresh()

            '// Check for Default Group
            fp_CheckForDefaultGroup()
        Else
            ' Client script posts these command names as the event source; ApplyFilter reuses the
            ' checkbox handler with Nothing arguments, which works because that handler never
            ' reads them.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If

            ' SELECTROW takes the row from hdnSelRowId instead of the grid's own selection.
            If Request.Form(postEventSourceID) = "SELECTROW" Then fp_gridRowSelect("Row")
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then fp_MakeOnlineUser()
        End If

        ' The owner flag reaches the client only in HOST mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
        End If

        ' Recorded on the first request only, so postbacks are not counted as page views.
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Reports:UsersReports", "")

    End Sub

    ''' <summary>
    ''' No blank item is added, so the first category becomes the initial selection and the report
    ''' grid always has a category to filter on.
    ''' </summary>
    Protected Sub fp_fillDropDown()
        Dim ls_SqlSelect As String
        ls_SqlSelect = "Select [report_category_id], [name] FROM [report_category];"
        ddType.DataTextField = "name"
        ddType.DataValueField = "report_category_id"
        ddType.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SqlSelect)
        ddType.DataBind()
    End Sub

    ''' <summary>
    ''' The table is kept in ViewState so each row's dropdown can be rebound on postbacks without
    ''' another query.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim lo_DataTable As DataTable
        Dim ls_SqlSelect As String
        ls_SqlSelect = "SELECT [security_group_id], [name] FROM security_group;"
        ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SqlSelect)

        lo_DataTable = CType(ViewState("GroupDataTable"), DataTable)


        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()

        ' Inserted after DataBind because binding replaces the list's items; the empty GUID value
        ' is what the filter treats as no group.
        Dim liDefault As ListItem = New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, liDefault)
    End Sub

    Protected Sub bindGridUser()
        ' Filtering is delegated: the filter controls and the current ViewState sort expression
        ' are passed straight through.
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)
    End Sub


    ''' <summary>
    ''' Joins the user's report rows to the group's rows for the same report, so each result row
    ''' carries both the user's is_allowed and the group's is_allowed; later code relies on the
    ''' column order, with name at index 3. Single quotes in values are doubled before being placed
    ''' in the SQL.
    ''' </summary>
    Protected Sub bindReportGrid(Optional ByVal pUserId As String = "", Optional ByVal pSecGroupId As String = "")
        Dim lo_DataTable As DataTable
        Dim ls_NotInClause As String
        Dim ls_SqlSelect As String
        Dim lo_Row As DataRow

        ' The excluded report IDs depend on the mode; outside HOST only the empty GUID is
        ' excluded.
        If Session("Mode").ToString.ToUpper = "HOST" Then
            ls_NotInClause = "NOT IN ('00000081-0000-0000-0000-000000000000', '00000019-0000-0000-0000-000000000000', '0000000f-0000-0000-0000-000000000000')"
        Else
            ls_NotInClause = " <> '00000000-0000-0000-0000-000000000000' "
        End If

        ls_SqlSelect = "SELECT  USR.users_security_report_id, USR.is_allowed, USR.is_custom, R.name,  SGP.is_allowed AS group_is_allowed  "
        ls_SqlSelect += "FROM user_security_report USR INNER JOIN report R ON USR.report_id  = R.report_id   "
        ls_SqlSelect += "INNER JOIN security_group_report SGP "
        ls_SqlSelect += "ON R.report_id  = SGP.report_id  WHERE "
        ls_SqlSelect += "R.Report_id <> '00000012-0000-0000-0000-000000000000' AND "
        ls_SqlSelect += "R.Report_id " & ls_NotInClause & " And "
        ls_SqlSelect += "R.report_category_id  = '" & Replace(ddType.SelectedValue, "'", "''") & "'"

        ls_SqlSelect += "AND USR.user_id = '" & Replace(pUserId, "'", "''") & "' "
        ls_SqlSelect += "AND SGP.security_group_id = '" & Replace(pSecGroupId, "'", "''") & "' ORDER BY R.name"

        lo_DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SqlSelect)

        If HttpContext.Current.Session("Mode") = "HOST" Then
            ' Select() returns a separate array of rows, so deleting inside the loop does not
            ' disturb the iteration; the name match is case-insensitive because of ToUpper.
            For Each lo_Row In lo_DataTable.Select()
                If lo_Row.Item(3).ToString.ToUpper.StartsWith("AVERY") Then lo_Row.Delete()
            Next
            ' Commits the deletions so the removed rows are gone from the table before it is
            ' bound.
            lo_DataTable.AcceptChanges()
        End If

        gridReport.DataSource = lo_DataTable
        gridReport.DataBind()
        ' Needs a selected user row; callers reach here only after a row has been selected.
        lblReports.Text = "Reports: " & gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & gridUser.SelectedItem.Cells(10).Text

        ' DataGrid renders an empty cell as "&nbsp;". Either that or blank counts as not linked.
        If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
            ' A value in cell 12 marks the selected user as linked.
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If

    End Sub

    ''' <summary>
    ''' hdnSecChk becomes True when no group has is_default set, or when the count query returns
    ''' nothing.
    ''' </summary>
    Sub fp_CheckForDefaultGroup()
        Dim ls_Temp As String
        '// Check for Default Group
        ls_Temp = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        ls_Temp = mdlData.gf_ExecuteQueryScalar(ls_Temp, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If ls_Temp = "" Or ls_Temp = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, returns the Boolean value of the argument: DBNull gives False, and
    ''' anything CBool cannot convert (for example "abc") is caught and also gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        'A place holder to handle the null data
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CBool(objParam)
            End If
        Catch objE As Exception
            Return False
        End Try
    End Function

    '===================GRID ROUTINES=========================================
    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is reloaded only when the delete helper reports 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If
    End Sub

    Private Sub gridUser_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If
        ' Each data row's group dropdown is bound from the cached table and set to the group ID in
        ' cell 1; setting a value that is not in the list throws, so cell 1 must hold an ID from
        ' that table.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            '// bind the dropdown to current state values.
            DirectCast(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            DirectCast(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            DirectCast(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            DirectCast(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            DirectCast(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text
            ' Clicks on cells 4 and 5 call the client fp_SelRow with the row index, which feeds
            ' the SELECTROW postback; the license cell and the group dropdown mark the row as
            ' changed on the client.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            DirectCast(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If

    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        ' Server-side selection uses the default flag, so the grid's own SelectedIndex is taken as
        ' is.
        fp_gridRowSelect()
    End Sub

    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        ' hdnSelRowId holds caret-separated parts: part 0 is the user ID and part 2 is a one-based
        ' row number, so "id^x^3" selects index 2.
        If flag = "Row" Then
            If hdnSelRowId.Value IsNot Nothing Then
                Dim rowIdParts() As String
                rowIdParts = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = rowIdParts(0)
                gridUser.SelectedIndex = Convert.ToInt32(rowIdParts(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If
        ' Cell 0 supplies the user ID and cell 1 the group ID for the report query.
        bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)

        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If

    End Sub

    Private Sub gridReport_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridReport.ItemDataBound
        Dim ls_Allowed As String    'The Original Script
        Dim ls_Group As String  'The Original Script
        ' Rows where the two flag cells 4 and 5 differ are highlighted, and the message names the
        ' group chosen in the selected user's dropdown.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ls_Allowed = e.Item.Cells(5).Text & "" 'The Original Script
            ls_Group = e.Item.Cells(4).Text & "" 'The Original Script
            If ls_Allowed <> ls_Group Then
                lblMsg.Text = "Custom security settings based on Security Workgroup: " & DirectCast(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedItem.Text
                fb_ShowCustomSettingMsg = True
                e.Item.Cells(2).BackColor = System.Drawing.Color.LightSeaGreen
            End If
        End If
    End Sub

    Private Sub UsersReports_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim ls_Temp As String

        ' PreRender runs after the event handlers, so the message survives only if some report row
        ' was flagged during this request.
        If Not fb_ShowCustomSettingMsg Then lblMsg.Text = ""

        ' The contact button's click script is rebuilt for the selected user: cell 9 holds the
        ' contact ID, and a zero count gives an alert instead of navigation.
        If Not gridUser.SelectedIndex = -1 AndAlso gridUser.Items.Count > 0 Then
            ls_Temp = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            ls_Temp = mdlData.gf_ExecuteQueryScalar(ls_Temp, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If ls_Temp = "" Or ls_Temp = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If

    End Sub

    '===================END GRID ROUTINES=========================================
    Private Sub fp_Refresh()
        ' The code below reads SelectedItem and therefore depends on gp_gridUserRefresh leaving a
        ' row selected; when the grid is empty, the report grid and the online fields keep their
        ' previous contents.
        bindGridUser()
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)


            bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)


            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If

    End Sub

    Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        ' hdnUserDetails carries four caret-separated fields, which are passed in order once
        ' validation returns an empty message.
        Dim ls_ErrMsg As String = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If ls_ErrMsg = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(ls_ErrMsg)
        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save_user_security_report()
        ' Unlike cmdSave, this path also shows a success message after saving.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save_user_security_report()
    End Sub


    Protected Sub fp_Save_user_security_report()
        Dim lo_UserSecurityReport As user_security_report
        Dim fi_Counter As Integer
        ' User-grid edits flagged on the client are saved first, and the flag is reset so they are
        ' not saved a second time.
        If CBool(hdngridUserUpdated.Value) Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        lo_UserSecurityReport = New user_security_report()
        ' One object is reused for every row: both fields are set before each Update, which is
        ' keyed by the GUID text in cell 0; Guid.Parse throws on anything else.
        For fi_Counter = 0 To gridReport.Items.Count - 1
            If gridReport.Items(fi_Counter).Cells(4).Text & "" <> CInt(DirectCast(gridReport.Items(fi_Counter).FindControl("chkAllowed"), CheckBox).Checked).ToString _
            Then
                ' CInt(True) is -1 in VB, so Math.Abs stores 1 for checked and 0 for unchecked;
                ' for example, a checked box with cell 5 holding "0" saves is_allowed 1 with
                ' is_custom 1.
                lo_UserSecurityReport.is_allowed = Math.Abs(CInt(DirectCast(gridReport.Items(fi_Counter).FindControl("chkAllowed"), CheckBox).Checked))
                'Chain in the next query onto this IF statement if you want to link the CustomIndicator column with whether
                'or not the "Allowed" column has been modified (as opposed to just the CustomIndicator Column)
                If gridReport.Items(fi_Counter).Cells(5).Text & "" <> lo_UserSecurityReport.is_allowed & "" Then
                    lo_UserSecurityReport.is_custom = 1
                Else
                    lo_UserSecurityReport.is_custom = 0
                End If
                lo_UserSecurityReport.Update(Guid.Parse(gridReport.Items(fi_Counter).Cells(0).Text))
            End If
        Next fi_Counter

        ' Rebinding reloads the saved flags, so the cells used for the next comparison match the
        ' database.
        bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
    End Sub

    Private Sub ddType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' bindReportGrid reads SelectedItem, so nothing is done while no user row is selected.
        If gridUser.SelectedIndex = -1 Then Exit Sub
        bindReportGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
    End Sub

    Private Sub fp_MakeOnlineUser()
        Dim ls As String

        ' hdnUserDetailsOnline carries four caret fields; the user ID comes from the session value
        ' written by fp_gridRowSelect, so a row must have been selected earlier in the session.
        ls = pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), CType(Session("gridUser_SelectedUserID"), String))
        Alert.Show(ls)
        ' Only the user grid is rebound here; the report grid is left unchanged.
        bindGridUser()
    End Sub

    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim ls_CKCntId As String
        Dim lo_DataTable As DataTable
        Dim ls_SqlSelect As String
        ' The user's contact ID is looked up first; an empty result skips the detail query and
        ' leaves the textboxes unchanged.
        ls_SqlSelect = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        ls_CKCntId = ""
        ls_CKCntId = mdlData.gf_ExecuteQueryScalar(ls_SqlSelect, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If Not ls_CKCntId = "" Then
            ' Takes the name from the contact's address with tab_number 1 and the description of
            ' one communication type; the first matching row fills the three textboxes, with the
            ' description going into txtEmail.
            ls_SqlSelect = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id " & _
                        " INNER JOIN communications COM ON A.address_id = COM.address_id" & _
                        " WHERE tab_number = 1 AND C.contact_id='" & Replace(ls_CKCntId, "'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"
            lo_DataTable = CType(gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SqlSelect), DataTable)
            If Not lo_DataTable Is Nothing AndAlso lo_DataTable.Rows.Count > 0 Then
                txtFirstName.Text = lo_DataTable.Rows(0).Item("firstName").ToString
                txtLastName.Text = lo_DataTable.Rows(0).Item("lastName").ToString
                txtEmail.Text = lo_DataTable.Rows(0).Item("description").ToString
            End If
        End If
    End Sub
End Class
