Imports Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Runs a user security administration page: a filtered grid of users and, for the selected user, a
''' grid of privileges in the chosen category set beside that user's security group values. On first
''' load, Page_Load restores saved filter values from session, fills the category and group
''' drop-downs, binds the user grid through fp_Refresh and shows the first selection. Later
''' postbacks are routed by the string posted in the event source field, or by control events, to
''' filtering, row selection, online-user creation, saving, renaming or password changes. Selecting
''' a row calls bindPrivilegeGrid and, in HOST mode, fp_fillOnlineControls. Saving writes each
''' changed checkbox back one privilege at a time. The handlers share fixed cell positions (user
''' grid cells 0, 1, 9, 10 and 12; privilege grid cells 0, 2, 4 and 5) and the group table kept in
''' ViewState, so the grid column layout and these indexes must change together.
''' </summary>
Public Class UsersSecurity
    Inherits System.Web.UI.Page
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	PageLoad
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   All load operations are done here
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private fb_ShowCustomSettingMsg As Boolean = False
    ''' <summary>
    ''' Holds the user_id of the user whose OnlineActID is set. bindGridUser fills it before binding
    ''' so gridUser_ItemDataBound can lock that row's group drop-down. It is only filled during a
    ''' request that binds the grid.
    ''' </summary>
    Private sOwner As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '####################################
        '### Check Session to make sure user is logged in or not. This is very important check
        '### Don't remove this check otherwise it will be security Hole in Application
        '#####################################

        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Ending the response here stops every later event handler, so nothing below runs for
            ' an expired session.
            Response.End()
        End If
        ' These hidden fields are registered on every request, first load and postback alike, so
        ' client script can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' Filter values saved under the gridUser_Filter_* session keys are restored before
            ' binding, so the grid comes back filtered as before. Appending "" turns a missing
            ' session entry into an empty string, so absent keys are skipped.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then txtStart.Text = Session("gridUser_Filter_txtStartText")
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")
            If Session("gridUser_Filter_txtContains") & "" <> "" Then txtContains.Text = Session("gridUser_Filter_txtContains")
            If Session("gridUser_Filter_chkActive") & "" <> "" Then chkActive.Checked = Session("gridUser_Filter_chkActive")
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")
            ' The group filter is also skipped when it holds Guid.Empty, which is the value of the
            ' blank entry that fp_fillGroupDropDown puts at the top.
            If Session("gridUser_Filter_ddFGroup") & "" <> "" AndAlso Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString() Then ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then chkFilter.Checked = Session("gridUser_Filter_chkFilter")

            ' The drop-downs must be filled before fp_Refresh. bindPrivilegeGrid reads
            ' ddType.SelectedItem, and each user row binds its ddGroup from the group table that
            ' fp_fillGroupDropDown stores in ViewState.
            fp_fillDropDown()
            fp_fillGroupDropDown()
            ' bindGridUser calls ToString on this value, so the default sort must be set before
            ' the first fp_Refresh.
            ViewState("OrderBy") = "clc_user_name ASC"
            fp_Refresh()

            ' Sets hdnSecChk so client script knows whether any default security group exists.
            fp_CheckForDefaultGroup()
        Else
            ' Client script starts server actions by posting a name in the event source field.
            ' Each name runs its own routine: ApplyFilter goes through the filter handler with
            ' Nothing arguments, SELECTROW selects the row given in hdnSelRowId, and
            ' MakeOnlineUser creates the online account.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If
            If Request.Form(postEventSourceID) = "SELECTROW" Then
                fp_gridRowSelect("Row")
            End If
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then
                fp_MakeOnlineUser()
            End If
        End If
        ' In HOST mode, the session's IsOwner value is also exposed to client script.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
        End If
        If Not IsPostBack Then
            ' The page view is recorded only on first load, not on postbacks.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Security:UsersSecurity", "")
        End If

    End Sub
    Sub fp_CheckForDefaultGroup()
        Dim sSQl As String
        sSQl = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        ' sSQl is reused to hold the scalar result. An empty result or "0" means no group has
        ' is_default set, which sets hdnSecChk to True; any other count sets it to False.
        sSQl = mdlData.gf_ExecuteQueryScalar(sSQl, HttpContext.Current.Session("cnGlobal"))
        If (sSQl = "" Or sSQl = "0") Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	bindGridUser
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   This method bind Grid's main data table and Detail data table
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Sub bindGridUser()
        ' This must run before the shared binder, because binding raises gridUser_ItemDataBound,
        ' which compares each row's user id in cell 0 with sOwner.
        sOwner = mdlData.gf_ExecuteQueryScalar("SELECT user_id FROM user_table WHERE OnlineActID IS NOT NULL", HttpContext.Current.Session("cnGlobal"))
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString())
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	fp_fillGroupDropDown
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Used to fill Security Group drop down
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Sub fp_fillGroupDropDown()
        Dim sSQL As String
        Dim Item As ListItem
        Dim dt As DataTable

        '-----------------------------------------------
        'Fetch All Groups available in the database
        '-----------------------------------------------
        sSQL = "SELECT [security_group_id], [name] FROM security_group;"

        'DropDown SELECTED TEXT 
        ViewState("GroupDataTable") = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        'DropDown DISPLAY TEXT
        dt = ViewState("GroupDataTable")
        ' The group table is kept in ViewState so gridUser_ItemDataBound can bind every row's
        ' ddGroup from it, including on postbacks that rebind the user grid without calling this
        ' method again. The filter drop-down below uses the same table.
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"

        'DATASOURCE OBJECT
        ddFGroup.DataSource = ViewState("GroupDataTable")

        ddFGroup.DataBind()

        'Insert Empty Values at zero index
        'to DISPLAY Blank at the top of a Combo Box
        Item = New ListItem("", Guid.Empty.ToString())
        ' The blank item is inserted after DataBind, because DataBind replaces the list's items.
        ' Its Guid.Empty value is what Page_Load treats as "no group filter".
        ddFGroup.Items.Insert(0, Item)
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	fp_fillDropDown
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Used to fill Security privilage Category drop down
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Sub fp_fillDropDown()

        Dim sSQL As String

        sSQL = "Select [security_privilege_category_id], [name] FROM [security_privilege_category] "
        ' In HOST mode the Documents category is left out of the list.
        If Session("Mode") = "HOST" Then
            sSQL = sSQL & " WHERE name <> 'Documents' "
        End If
        sSQL = sSQL & " ORDER BY name;"
        ddType.DataTextField = "name"
        ddType.DataValueField = "security_privilege_category_id"

        Dim objDS As DataTable = New DataTable()
        objDS = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        Dim objRowsToRemove As New List(Of DataRow)
        Dim drRowToRemoved As DataRow
        ' Rows named Project Tasks, compared in upper case, are first collected and then removed
        ' in a second loop, because removing rows from a DataTable while enumerating its Rows
        ' throws.
        For Each drRow As DataRow In objDS.Rows
            If drRow.Item("name").ToString().ToUpper = "PROJECT TASKS" Then
                objRowsToRemove.Add(drRow)
            End If
        Next drRow
        For Each drRowToRemoved In objRowsToRemove
            objDS.Rows.Remove(drRowToRemoved)
            objDS.AcceptChanges()
        Next
        'DATASOURCE OBJECT
        ddType.DataSource = objDS
        ddType.DataBind()

    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	bindPrivilegeGrid
    '~ Inputs		:	pUserId, pSecGroupId
    '~ Returns		:	
    '~ Description	:   Used to bind the Grid based on Drop down values
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Sub bindPrivilegeGrid(Optional ByVal pUserId As String = "", Optional ByVal pSecGroupId As String = "")
        Dim sSQL As String
        ' Returns one row per privilege in the selected category that has both a row for user
        ' pUserId and a row for group pSecGroupId, ordered by name. A null user is_allowed becomes
        ' 0, while group_is_allowed is left as stored. A selected user row is required, because
        ' SelectedItem is read below without a check.
        sSQL = "SELECT USP.user_security_privilege_id, " & _
                "isnull( USP.is_allowed,0) as is_allowed, " & _
                "USP.is_custom, SP.name, " & _
                " SGP.is_allowed AS group_is_allowed " & _
                " FROM user_security_privilege USP " & _
                "INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id " & _
                " INNER JOIN security_group_privilege SGP "
        sSQL = sSQL & "ON SP.security_privilege_id = SGP.security_privilege_id " & _
                "WHERE SP.security_privilege_category_id = '" & Replace(ddType.SelectedItem.Value, "'", "''") & "' "
        sSQL = sSQL & "AND USP.user_id = '" & Replace(pUserId, "'", "''") & "' AND SGP.security_group_id = '" & Replace(pSecGroupId, "'", "''") & "' ORDER BY SP.name ASC "
        gridPrivilege.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        gridPrivilege.DataBind()
        ' The privileges label and the contact button tooltip both use the text of cell 10 of the
        ' selected user row.
        lblPrivileges.Text = "Privileges: " & gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & gridUser.SelectedItem.Cells(10).Text

        ' A DataGrid renders an empty cell as "&nbsp;", so cell 12 counts as empty when it is
        ' blank or holds that entity. hdnIsLinked passes the result to client script.
        If gridUser.SelectedItem.Cells(12).Text.Trim() <> "" And gridUser.SelectedItem.Cells(12).Text.Trim() <> "&nbsp;" Then
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	ff_IsNull
    '~ Inputs		:	objParam
    '~ Returns		:	
    '~ Description	:   Converts a value to Boolean, treating DBNull as False
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' DBNull gives False. Any other value goes through VB's implicit Boolean conversion on
        ' return, and a value that cannot convert is caught and also gives False: for example -1
        ' gives True, and "abc" gives False.
        Try
            If IsDBNull(objParam) Then Return False
            Return objParam
        Catch ex As Exception
            Return False
        End Try
    End Function
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	fp_Refresh
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   This method will again do the bind after any operation
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub fp_Refresh()
        bindGridUser()
        ' The privilege grid and online controls are bound only when the user grid has rows, since
        ' both read SelectedItem. gp_gridUserRefresh runs before SelectedItem is read.
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser) ' To refresh the User grid after any operation
            bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If
        End If
    End Sub

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is refreshed only when the shared delete helper returns 1; any other result
        ' leaves the page as it is.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If

    End Sub
    '------------------------------------------------------------------------
    '   NAme:-ItemDataBound
    '   Inputs:- 
    '   Returns:-
    'Purpose:- Only row(item-cell) will refresh not whole grid
    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(3).ToolTip = "License"
        End If
        ' Only data rows are handled here. The header row gets only the License tooltip on cell 3.
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
            ' Each data row's ddGroup is bound from the ViewState group table and set to the group
            ' id in cell 1. If that id is not in the table, setting SelectedValue throws.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"

            'DATASOURCE OBJECT
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")

            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

            'in both cells added attribute so that row select attached with click on any cell of the selected row
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString() & ")")
            ' Clicking cell 4 or 5 calls fp_SelRow with the zero-based ItemIndex. fp_gridRowSelect
            ' subtracts 1 from the index posted back in hdnSelRowId, so that posted index is
            ' one-based.
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString() & ")")
            ' Changes to cell 3 or to the group drop-down call fpSetRowChangedState in the
            ' browser, marking the row as changed on the client.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            ' The owner's row, found through sOwner, gets its group drop-down disabled in the
            ' HTML, with a tooltip explaining why.
            If e.Item.Cells(0).Text = sOwner Then
                CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("disabled", "disabled")
                CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("title", "Option disabled for owner account.")
            End If

        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	ddType_SelectedIndexChanged
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Bind the Grid whenever a row is selected
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ddType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' The privileges are rebound for the new category only when a user row is selected.
        If gridUser.SelectedIndex <> -1 Then
            bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	btnDone_Click
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Done click is used to insert data into Grid
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Dim sError As String
        ' hdnUserDetails holds four fields joined by "^". gf_ValidateUser returns "" when they are
        ' valid. Only then is the value split, and it must have at least four parts: "a^b^c^d"
        ' passes a, b, c and d to InsertUser. Any error text is shown as an alert instead.
        sError = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If sError = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(sError)
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	gridUser_SelectedIndexChanged
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Used to bind details of grid whenever a row is selected
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub gridUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	fp_gridRowSelect
    '~ Inputs		:	flag
    '~ Returns		:	
    '~ Description	:   Used to bind details of grid whenever a row is selected
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        Dim strSplit() As String
        ' The "Row" path comes from the SELECTROW postback. hdnSelRowId holds the user id first
        ' and a one-based row index third, so "id^x^3" selects index 2. Any other call uses the
        ' selection the DataGrid already set. Both paths store the index and user id in session,
        ' where fp_MakeOnlineUser reads the id.
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                strSplit = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = strSplit(0)
                gridUser.SelectedIndex = Convert.ToInt32(strSplit(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If
        ' Cell 0 supplies the user id and cell 1 the group id for the privilege query.
        bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	fp_Save_user_security_privilege
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   This method is used to update user security privilege
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Sub fp_Save_user_security_privilege()
        Dim obj As user_security_privilege
        Dim i As Integer
        Dim lc_Security_Object As LorleNia.Security

        ' Pending user grid edits are written first when the hidden flag reads True. The flag is
        ' then reset so the same edits are not written again.
        If CBool(hdngridUserUpdated.Value) = True Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If
        obj = New user_security_privilege
        ' Cell 4 holds the stored is_allowed value. A checkbox passed through CInt gives -1 when
        ' checked and 0 when unchecked, so only rows whose cell text differs from that string are
        ' updated.
        For i = 0 To gridPrivilege.Items.Count - 1

            If "" & gridPrivilege.Items(i).Cells(4).Text <> "" & CInt(CType(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked) Then
                ' Multiplying by -1 maps checked to 1 and unchecked to 0 before saving.
                obj.is_allowed = CInt(CType(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked) * -1

                ' A privilege is marked custom when the new value differs from the group value in
                ' cell 5. For example, if cell 5 reads 1 and the box is checked, is_allowed is 1
                ' and is_custom is 0.
                If "" & gridPrivilege.Items(i).Cells(5).Text <> "" & CType(obj.is_allowed, String) Then
                    obj.is_custom = 1
                Else
                    obj.is_custom = 0
                End If
                obj.Update_user_security_privilege(System.Guid.Parse(gridPrivilege.Items(i).Cells(0).Text))
            End If
        Next
        ' The grid is rebound so the saved values and custom highlighting are shown again.
        bindPrivilegeGrid(gridUser.SelectedItem.Cells(0).Text, gridUser.SelectedItem.Cells(1).Text)
        ' When the edited user is the logged-in user, a new security object is built for that
        ' user's id.
        If gridUser.SelectedItem.Cells(0).Text.ToUpper = Session("gs_user_id").ToString.ToUpper Then
            lc_Security_Object = New LorleNia.Security(Session("gs_user_id").ToString)
        End If
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	cmdSave_Click
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Save Click is used to save the data into database
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save_user_security_privilege()
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	lnkSave_Click
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Save Click is used to save the data into database
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save_user_security_privilege()
        ' Unlike cmdSave, this save path also shows a success message through a startup script.
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	btnRPOk_Click
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Update new password of user in database
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub btnRPOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRPOk.Click
        Dim obj As users
        ' Without a selected user, nothing is changed.
        If gridUser.SelectedIndex = -1 Then Exit Sub
        obj = New users
        'Nullable values are properties of table object
        obj.user_password = txtRPassword.Text
        ' Only user_password is set, and the update targets the user id in cell 0. Guid.Parse
        ' throws if that cell is not a GUID.
        obj.Update_users(System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
    End Sub
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	btnUNOk_Click
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   Update username of user in database
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub btnUNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUNOk.Click
        Dim obj As users
        If gridUser.SelectedIndex = -1 Then Exit Sub
        Dim sSQLCheck As String
        ' Counts users who already have the requested logon, with single quotes doubled. An empty
        ' result or "0" means it is free.
        sSQLCheck = "SELECT COUNT(*) FROM [user_table] WHERE user_logon ='" & Replace(txtNewUsername.Text, "'", "''") & "';"
        sSQLCheck = mdlData.gf_ExecuteQueryScalar(sSQLCheck, HttpContext.Current.Session("cnGlobal"))
        If Not (sSQLCheck = "" Or sSQLCheck = "0") Then
            Alert.Show("Username already in use. Try different username")
            ' The rename panel is forced to display again, so the user can enter another name
            ' after the alert.
            pnlChangeUserName.Style.Add("display", "block")
            Exit Sub
        End If
        obj = New users
        'Nullable values are properties of table object
        obj.user_logon = txtNewUsername.Text
        obj.Update_users(System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	gridPrivilege_ItemDataBound
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub gridPrivilege_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPrivilege.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
            ' A row is custom when its group value in cell 5 differs from the user value in cell
            ' 4. Such a row gets cell 2 highlighted, the message naming the group selected in the
            ' user row's ddGroup, and the flag that keeps the message through Page_PreRender.
            If "" & e.Item.Cells(5).Text <> "" & e.Item.Cells(4).Text Then
                lblMsg.Text = "Custom security settings based on Security Workgroup: " & CType(gridUser.SelectedItem.FindControl("ddGroup"), DropDownList).SelectedItem.Text
                fb_ShowCustomSettingMsg = True
                e.Item.Cells(2).BackColor = System.Drawing.Color.LightSeaGreen
            End If
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~ Name			:	Page_PreRender
    '~ Inputs		:	
    '~ Returns		:	
    '~ Description	:   
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim sSQL As String
        ' This runs after all event handlers, so the message is cleared only when no custom row
        ' was bound during this request.
        If fb_ShowCustomSettingMsg = False Then
            lblMsg.Text = ""
        End If

        ' The contact button is left unchanged when no user row is selected or the grid is empty.
        If gridUser.SelectedIndex = -1 OrElse gridUser.Items.Count <= 0 Then Exit Sub
        ' Cell 9 of the selected row is checked against Contact. If no contact exists, the button
        ' only shows an alert; otherwise it sends the parent window to the contact edit page with
        ' that id.
        sSQL = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
        sSQL = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        If (sSQL = "" Or sSQL = "0") Then
            btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
        Else
            btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
        End If
    End Sub


    Protected Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        ' The whole page is rebound with the current filter controls. The ApplyFilter postback
        ' also reaches this handler, with Nothing as both arguments.
        fp_Refresh()
    End Sub
    Private Sub fp_MakeOnlineUser()
        Dim sRet As String
        ' hdnUserDetailsOnline holds four "^"-separated fields, which are passed with the user id
        ' saved in session by fp_gridRowSelect. The returned text is shown as an alert, and only
        ' the user grid is rebound, not the privileges.
        sRet = pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), Session("gridUser_SelectedUserID"))
        Alert.Show(sRet)
        bindGridUser()
    End Sub
    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim sSQL As String
        Dim dt As DataTable
        Dim sContactId As String

        ' The user's contact id is read first. When it is empty, the online fields keep whatever
        ' values they already had.
        sSQL = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        sContactId = ""
        sContactId = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        If sContactId <> "" Then
            ' Joins the contact's address with its communications for tab 1 and one fixed
            ' communication type id. Only the first row returned fills the name and email boxes.
            sSQL = "SELECT A.first_name AS firstName, A.last_name AS lastName, " & _
                    "description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id " & _
                    " INNER JOIN communications COM ON A.address_id = COM.address_id " & _
                    "WHERE tab_number = 1 AND C.contact_id='" & Replace(sContactId, "'", "''") & "' AND " & _
                    "communication_type_id = '00000002-0000-0000-0000-000000000000';"
            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                txtFirstName.Text = dt.Rows(0).Item("firstName").ToString()
                txtLastName.Text = dt.Rows(0).Item("lastName").ToString()
                txtEmail.Text = dt.Rows(0).Item("description").ToString()
            End If
        End If
    End Sub

End Class
