Imports System.Object
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Management
Imports System.Web.UI.WebControls.TreeNode
Imports Microsoft.VisualBasic
Imports BQTimeLock2015Netx64

Partial Class UsersDetails
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created anew in fp_GetAddressDetails on every call, which runs the address query through it
    ''' instead of through the session connection "cnGlobal" that the other queries use.
    ''' </summary>
    Private sqlnative As SQLNative
    ''' <summary>
    ''' Shared scratch SQL text for fp_GetTabs, fp_GetCommunicationDetails and fp_BindProjectGrid.
    ''' fp_fillGroupDropDown, fp_CheckForDefaultGroup and UsersDetails_PreRender declare a local
    ''' fs_SQL that hides this field.
    ''' </summary>
    Dim fs_SQL As String = ""
    ''' <summary>
    ''' Holds the tab list last bound to ddType by fp_GetTabs. fp_fillDropdowns uses its own local
    ''' fdt instead.
    ''' </summary>
    Private fdt As DataTable = Nothing
    ''' <summary>
    ''' Result of the latest address query in fp_GetAddressDetails, which reads only its first
    ''' table.
    ''' </summary>
    Private fds As New DataSet
    ''' <summary>
    ''' A new page object is created for each request, so this is True during every Page_Load and
    ''' False in the control event handlers that run after it. It is passed to the grid binding
    ''' helper so the helper can tell the two cases apart.
    ''' </summary>
    Private bFirstLoad As Boolean = True
    ''' <summary>
    ''' Carries a newly inserted communication id from btnAddRecord_Click into
    ''' gridContactCommunication_RowDataBound. There it is swapped for the row index of the matching
    ''' row, then cleared at the end of the click handler.
    ''' </summary>
    Private lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The stored "ID" must match the current session id. When it does not, a timeout message
        ' is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Hidden fields give client script the product flavor and mode on every request, postbacks
        ' included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        hdnUserID.Value = CStr(Session("gs_user_id"))

        ' This custom postback is handled before the IsPostBack branch. The detail panels
        ' therefore already show the row picked in the browser when later handlers run.
        If Request.Form(postEventSourceID) = "SELECTROW" Then fp_gridRowSelect("Row")

        If Not IsPostBack Then
            ' Filter choices are restored from session only on the first GET. Concatenating with
            ' "" turns a missing session key into "", so filters that were never saved are
            ' skipped.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then txtStart.Text = Session("gridUser_Filter_txtStartText")
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")
            If Session("gridUser_Filter_txtContains") & "" <> "" Then txtContains.Text = Session("gridUser_Filter_txtContains")
            If Session("gridUser_Filter_chkActive") & "" <> "" Then chkActive.Checked = Session("gridUser_Filter_chkActive")
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")
            ' Guid.Empty is the value of the blank first item in ddFGroup, meaning no group
            ' filter, so it is not reapplied.
            If Session("gridUser_Filter_ddFGroup") & "" <> "" AndAlso Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then chkFilter.Checked = Session("gridUser_Filter_chkFilter")

            'to get the formate from preference
            fp_GetFormat()
            ' Must run before fp_Refresh. gridUser_ItemDataBound binds each row's group list from
            ' ViewState("GroupDataTable"), which this call fills.
            fp_fillGroupDropDown()
            ' The sort order has to exist before the first bind. bindGridUser calls ToString on
            ' it, and a missing value would end up in fp_Refresh's error alert.
            Me.ViewState("OrderBy") = "clc_user_name ASC"
            fp_Refresh()
            ' Runs after fp_Refresh, and fp_fillDropdowns then reads gridUser.SelectedItem. Both
            ' depend on the grid being bound and a row being selected first.
            fp_CheckForDefaultGroup()
            fillAjaxSessions()
            fp_fillDropdowns()
            ' Without the AccessPreferences right, the filter, project and create controls are
            ' hidden. gridUser_ItemDataBound applies the same check to each grid row.
            If Session.Item("AccessPreferences") = False Then
                divFilterUsers.Visible = False
                divProjectsUsers.Visible = False
                btnAssignProject.Visible = False
                Label2.Visible = False
                btnGoToContact.Visible = False
                btnNew.Visible = False
                chkPrincipal.Visible = False
            End If
        Else
            ' Client script can post these event sources directly to re-run the filter or to turn
            ' the selected user into an online user without a server control event.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then chkFilter_CheckedChanged(Nothing, Nothing)
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then fp_MakeOnlineUser()
        End If

        ' The owner flag reaches client script only in HOST mode.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            JS.RegisterHiddenField("IsOwner", HttpContext.Current.Session("IsOwner"))
        End If

        ' After a partial postback the replaced markup loses its client hover bindings, so
        ' RebindOnHover is queued to run again.
        If ScriptManager1.IsInAsyncPostBack = True Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "", "javascript: RebindOnHover();", True)
        End If

        ' Everything after this line, including control event handlers, binds the grid with the
        ' not-first-load flag.
        bFirstLoad = False

        ' The page view is recorded once per initial GET, not on each postback.
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Details:UsersDetails", "")
    End Sub
    ''' <summary>
    ''' Copies the phone format preferences into hidden fields for client-side formatting. Any
    ''' exception is swallowed, which leaves the fields unchanged.
    ''' </summary>
    Private Sub fp_GetFormat()
        Try
            phone_format.Value = LorleNia.pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_format")
            phone_ext.Value = pref_User_functions.gf_GetPreferenceLocaleValue("phone_number_split_extension")
            phone_format_flag.Value = pref_User_functions.gf_GetPreferenceLocaleValue("flag_use_no_phone_format")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The group table is kept in ViewState so row binding on later postbacks can fill each row's
    ''' group list without querying again. A blank item whose value is Guid.Empty is put at index 0
    ''' to stand for "any group".
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        Dim fs_SQL As String = "SELECT [security_group_id], [name] FROM security_group;"
        Me.ViewState("GroupDataTable") = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), fs_SQL)
        Dim dt As DataTable
        dt = Me.ViewState("GroupDataTable")
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = Me.ViewState("GroupDataTable")
        ddFGroup.DataBind()
        Dim blankItem As New ListItem("", Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, blankItem)
    End Sub
    ''' <summary>
    ''' Each row of the value-list query is one string, the description followed by " |. " and the
    ''' id. The table is kept in session so it outlives this request.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Session("UserDetails_Role") = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4;")
    End Sub
    ''' <summary>
    ''' hdnSecChk becomes True when no security group has is_default set, counting an empty scalar
    ''' result as zero, and False otherwise.
    ''' </summary>
    Public Sub fp_CheckForDefaultGroup()
        Dim fs_SQL As String = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        fs_SQL = mdlData.gf_ExecuteQueryScalar(fs_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
        If fs_SQL = "" Or fs_SQL = "0" Then hdnSecChk.Value = True Else hdnSecChk.Value = False
    End Sub
    ''' <summary>
    ''' Returns False for DBNull and for any value that cannot convert to Boolean. Otherwise it
    ''' returns the converted value.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then Return False Else Return CType(objParam, Boolean)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' All filter controls, the first-load flag and the current sort order are handed to the shared
    ''' helper that queries and binds gridUser.
    ''' </summary>
    Protected Sub bindGridUser()
        pref_User_functions.bindGridUser(Me.gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, bFirstLoad, Me.ViewState("OrderBy").ToString())
    End Sub
    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is refreshed only when the delete helper returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then fp_Refresh()
    End Sub
    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        ' Only the header of column 3 gets the "License" tooltip.
        If e.Item.ItemType = ListItemType.Header Then e.Item.Cells(3).ToolTip = "License"
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' Column 1 holds the row's security group id, and it becomes the selection of the
            ' group list in column 2. The list is filled from the table cached by
            ' fp_fillGroupDropDown.
            Dim ddlGroup As DropDownList = CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList)
            ddlGroup.DataTextField = "name"
            ddlGroup.DataValueField = "security_group_id"
            ddlGroup.DataSource = Me.ViewState("GroupDataTable")
            ddlGroup.DataBind()
            ddlGroup.SelectedValue = e.Item.Cells(1).Text

            ' Without the AccessPreferences right, the group and license controls are disabled and
            ' columns 7 and 8 are hidden in every data row.
            If Session.Item("AccessPreferences") = False Then
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If

            ' Clicking columns 4 or 5 calls client fp_SelRow with the zero-based item index.
            ' fp_gridRowSelect later subtracts 1 from the row number that comes back in
            ' hdnSelRowId.
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:return fp_SelRow(" + e.Item.ItemIndex.ToString + ");")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:return fp_SelRow(" + e.Item.ItemIndex.ToString + ");")

            ' The license cell and group list flag the row as changed on the client. fp_Save
            ' pushes grid edits back only when hdngridUserUpdated is true.
            e.Item.Cells(3).Attributes.Add("onclick", "javascript:fpSetRowChangedState(this);")
            DirectCast(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If
    End Sub
    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        Call fp_gridRowSelect()
    End Sub
    ''' <summary>
    ''' "Row" means the custom SELECTROW postback, which reads the selection from hdnSelRowId; any
    ''' other flag trusts the grid's own SelectedIndex. The selected user id goes to session for
    ''' fp_MakeOnlineUser. Cell 9 holds the contact id that drives the detail panels.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                ' hdnSelRowId is split on "^": part 0 is the user id and part 2 is a one-based row
                ' number. For example "U1^x^3" stores U1 and selects index 2.
                Dim pageValues As String() = hdnSelRowId.Value.Split("^")
                Session("gridUser_SelectedUserID") = pageValues(0)
                gridUser.SelectedIndex = Convert.ToInt32(pageValues(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        ' The argument 1 converts to True, so the user id, the principal flag and the project
        ' dropdowns are reloaded as well. setUserAddType then reselects the tab last used for this
        ' contact.
        fp_fillContactDetails(gridUser.SelectedItem.Cells(9).Text, 1)
        setUserAddType(gridUser.SelectedItem.Cells(9).Text)
    End Sub
    Private Sub btnDone_Click(sender As System.Object, e As System.EventArgs) Handles btnDone.Click
        Dim lsStatus As String

        ' An empty status from the validator means the user can be created. Any other text is
        ' shown as an alert and nothing is inserted.
        lsStatus = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If lsStatus = "" Then
            ' hdnUserDetails carries name^login^password^type, split on "^" in that order.
            Dim user_name As String = hdnUserDetails.Value.Split("^")(0)
            Dim Login_Name As String = hdnUserDetails.Value.Split("^")(1)
            Dim passwrod As String = hdnUserDetails.Value.Split("^")(2)
            Dim userType As String = hdnUserDetails.Value.Split("^")(3)
            pref_User_functions.InsertUser(user_name, Login_Name, passwrod, userType)
            ' Clears the tab number that fp_Save keeps in session.
            Session.Item("ddType") = Nothing
            fp_Refresh()
        Else
            Alert.Show(lsStatus)
        End If
    End Sub

    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Rebinds the user grid and, when it has rows, reloads every detail panel for the selected row
    ''' with pSetValues True. Any exception, including having no selected row, becomes a client
    ''' alert instead of an error page.
    ''' </summary>
    Protected Sub fp_Refresh()
        Try
            bindGridUser()
            If gridUser.Items.Count > 0 Then
                gp_gridUserRefresh(gridUser)
                fp_fillContactDetails(gridUser.SelectedItem.Cells(9).Text, True)
            End If
        Catch ex As Exception
            System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "RefreshError", "alert('Unable to load user details.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs after all event handlers, so both contact links match the final selection. They alert
    ''' instead of navigating when no Contact row exists for the selected contact id in cell 9.
    ''' </summary>
    Private Sub UsersDetails_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        If gridUser.SelectedIndex <> -1 Then
            If gridUser.Items.Count = 0 Then Exit Sub

            Dim fs_SQL As String = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" + Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") + "';"
            fs_SQL = mdlData.gf_ExecuteQueryScalar(fs_SQL, System.Web.HttpContext.Current.Session("cnGlobal"))

            If fs_SQL = "" Or fs_SQL = "0" Then
                lnkGotoContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                lnkGotoContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + gridUser.SelectedItem.Cells(9).Text + "'; return false;")
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + gridUser.SelectedItem.Cells(9).Text + "'; return false;")
            End If
        End If
    End Sub
    'Getting Contact Detail according to clicked row
    Private Sub fp_fillContactDetails(ByVal pContact_id As String, Optional ByVal pSetValues As Boolean = False)

        ' StateBag.Add replaces an existing key, so this keeps the contact id current for later
        ' postbacks such as ddType_SelectedIndexChanged and fp_Save.
        Me.ViewState.Add("Contact_id", pContact_id)
        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text
        fp_GetTabs(pContact_id)
        fp_GetAddressDetails(pContact_id, ddType.SelectedValue)
        fp_GetCommunicationDetails(pContact_id)
        fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)

        ' Only when pSetValues is True are the user id, the principal checkbox and the project
        ' dropdowns reloaded. The checkbox is unchecked when principal_flag is empty or "0".
        If pSetValues = True Then
            Me.ViewState.Add("user_id", gridUser.SelectedItem.Cells(0).Text)
            hdnUserID.Value = gridUser.SelectedItem.Cells(0).Text
            Dim str As String = "SELECT [principal_flag] FROM [user_table] WHERE [user_id] = '" & Replace(gridUser.SelectedItem.Cells(0).Text, "'", "''") & "';"
            str = mdlData.gf_ExecuteQueryScalar(str, System.Web.HttpContext.Current.Session("cnGlobal"))
            If str = "" Or str = "0" Then chkPrincipal.Checked = False Else chkPrincipal.Checked = True
            fp_fillDropdowns()
        End If


        ' The grid renders an empty cell as "&nbsp;", so both that and blank text count as not
        ' linked in cell 12.
        If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And gridUser.SelectedItem.Cells(12).Text.Trim <> "&nbsp;" Then
            hdnIsLinked.Value = True
        Else
            hdnIsLinked.Value = False
        End If
    End Sub
    'Getting Address Tabs For the selected user
    Private Sub fp_GetTabs(ByVal pContact_id As String)
        fs_SQL = "SELECT address_id,convert(varchar(100),tab_name) AS name,tab_number  from address where contact_id = '" & Replace(pContact_id, "'", "''") & "' and ol_client_id = 1 AND tab_name is not null and tab_name <>'' ORDER BY tab_number;"
        fdt = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), fs_SQL)
        ddType.DataSource = fdt
        ddType.DataValueField = "tab_number"
        ddType.DataTextField = "name"
        ddType.DataBind()
    End Sub
    'Getting Address Details of the selected user
    Private Sub fp_GetAddressDetails(ByVal pContact_id As String, ByVal pTabnumber As String)
        Dim lcStr As String = String.Empty
        sqlnative = New SQLNative
        ' A tab value that is not numeric, such as "" when ddType has no items, falls back to tab
        ' 1.
        If IsNumeric(pTabnumber) = False Then
            pTabnumber = 1
        End If
        lcStr = "SELECT * FROM address WHERE contact_id = '" + Replace(pContact_id, "'", "''") + "' AND tab_number=" & CInt(pTabnumber)
        fds = sqlnative.ExecuteSqlDataSet(lcStr)
        ' When an address row exists its id is kept in ViewState. When none exists the fields are
        ' blanked, but the earlier address_id stays in ViewState.
        If fds.Tables(0).Rows.Count > 0 Then
            Me.ViewState.Add("address_id", Convert.ToString(fds.Tables(0).Rows(0)("address_id")))
            ' The job title comes from the contact table, not the address row. The trailing ""
            ' turns a null result into an empty string.
            txt_title.Text = mdlData.gf_ExecuteQueryScalar("SELECT job_title FROM contact WHERE contact_id = '" & Replace(pContact_id, "'", "''") & "'", System.Web.HttpContext.Current.Session("cnGlobal")) & ""
            txt_salutation.Text = Convert.ToString(fds.Tables(0).Rows(0)("salutation"))
            txt_firstname.Text = Convert.ToString(fds.Tables(0).Rows(0)("first_name"))
            txt_middleintial.Text = Convert.ToString(fds.Tables(0).Rows(0)("middle_initial"))
            txt_lastname.Text = Convert.ToString(fds.Tables(0).Rows(0)("last_name"))
            txt_address1.Text = Convert.ToString(fds.Tables(0).Rows(0)("address1"))
            txt_address2.Text = Convert.ToString(fds.Tables(0).Rows(0)("address2"))
            txt_city.Text = Convert.ToString(fds.Tables(0).Rows(0)("city"))
            txt_state.Text = Convert.ToString(fds.Tables(0).Rows(0)("state"))
            txt_country.Text = Convert.ToString(fds.Tables(0).Rows(0)("country"))
            txt_zip.Text = Convert.ToString(fds.Tables(0).Rows(0)("zip"))

            ' The same names also fill txtFirstName and txtLastName.
            txtFirstName.Text = Convert.ToString(fds.Tables(0).Rows(0)("first_name"))
            txtLastName.Text = Convert.ToString(fds.Tables(0).Rows(0)("last_name"))
        Else
            txt_title.Text = ""
            txt_salutation.Text = ""
            txt_firstname.Text = ""
            txt_middleintial.Text = ""
            txt_lastname.Text = ""
            txt_address1.Text = ""
            txt_address2.Text = ""
            txt_city.Text = ""
            txt_state.Text = ""
            txt_country.Text = ""
            txt_zip.Text = ""
        End If
    End Sub
    'Getting Communication Details according to the selected user 
    Private Sub fp_GetCommunicationDetails(ByVal pContact_id As String)
        fs_SQL = "Select  description,communication_type_id,item_image,system_type_id FROM pref_communication_types"
        Me.ViewState("CommunicationDD") = mdlData.gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), fs_SQL)
        fs_SQL = "SELECT * FROM communications LEFT JOIN pref_communication_types ON communications.communication_type_id=pref_communication_types.communication_type_id WHERE communications.contact_id= '" & Replace(pContact_id, "'", "''") & "' AND communications.address_id='" & Replace(Me.ViewState("address_id") & "", "'", "''") & "'"
        gridContactCommunication.DataSource = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), fs_SQL)
        Me.ViewState.Add("CommunicationDetails", gridContactCommunication.DataSource)
        gridContactCommunication.DataBind()

        ' With no rows, the helper shows "No communication details!" in the grid instead of an
        ' empty grid.
        If gridContactCommunication.Rows.Count <= 0 Then
            Dim cd As New Contact
            cd.ShowNoResultFound(Me.ViewState("CommunicationDetails"), gridContactCommunication, "No communication details!")
        End If
    End Sub
    'Project Grid according to the selected User
    Private Sub fp_BindProjectGrid(ByVal pUser_id As String)
        fs_SQL = "SELECT pm.project_member_id, p.project_name, pm.member_role, pm.flag_active,pm.role_id, p.project_number, p.project_id " & _
                 "FROM project_member pm INNER JOIN project p ON pm.project_id = p.project_id " & _
                 "WHERE pm.user_id = '" & Replace(pUser_id, "'", "''") & "' ORDER BY p.project_name ASC"
        gridProject.DataSource = gf_GetDataTable2(CType(Session.Item("cnGlobal"), SqlConnection), fs_SQL)
        gridProject.DataBind()
    End Sub
    Private Sub gridContactCommunication_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridContactCommunication.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            CType(e.Row.FindControl("txtDescription"), TextBox).Attributes.Add("onblur", "javascript: showformat(this,false);")
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataSource = Me.ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunication"), DropDownList).DataBind()
            ' Each row's type list is selected from cell 0, but only after binding has left the
            ' list with a current item.
            If CType(e.Row.FindControl("ddCommunication"), DropDownList).Text <> "" Then CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedValue = e.Row.Cells(0).Text
            ' Cell 8 holds a number that is turned into an enum member name, with blank text
            ' treated as 0. Double underscores in that name become a dot, so a name like a__b
            ' yields the file a.b under ../images/.
            CType(e.Row.FindControl("cmd_CommType"), System.Web.UI.WebControls.ImageButton).ImageUrl = "../images/" & System.Enum.GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(IIf(e.Row.Cells(8).Text.Replace("&nbsp;", "") & "" = "", 0, e.Row.Cells(8).Text))).Replace("__", ".")
            ' When the row just inserted by btnAddRecord_Click is bound, the stored id is replaced
            ' by its row index. For example, a match at row 3 sets lsAddedRecord to "3".
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Row.Cells(1).Text Then lsAddedRecord = e.Row.RowIndex
            ' When a row's type matches this fixed type id, its description is copied into
            ' txtEmail.
            If CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedItem IsNot Nothing AndAlso CType(e.Row.FindControl("ddCommunication"), DropDownList).SelectedValue = "00000002-0000-0000-0000-000000000000" Then
                txtEmail.Text = CType(e.Row.FindControl("txtDescription"), TextBox).Text
            End If
        End If
        If e.Row.RowType = DataControlRowType.Footer Then
            CType(e.Row.FindControl("txtDescriptionTypeFooter"), TextBox).Attributes.Add("onblur", "javascript: showformat(this,true);")

            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataTextField = "description"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataValueField = "communication_type_id"
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataSource = Me.ViewState("CommunicationDD")
            CType(e.Row.FindControl("ddCommunicationFooter"), DropDownList).DataBind()
            ' The client id of the footer description box is kept so the page can put focus there.
            Me.ViewState.Add("SetContactCommunicationGridFocus", CType(e.Row.FindControl("txtDescriptionTypeFooter"), TextBox).ClientID)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the address and communications for the newly chosen tab and remembers that tab for
    ''' this contact through getUserAddType. The client script re-attaches its lists to the replaced
    ''' markup.
    ''' </summary>
    Private Sub ddType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddType.SelectedIndexChanged
        fp_GetAddressDetails(Me.ViewState("Contact_id"), ddType.SelectedValue)
        fp_GetCommunicationDetails(Me.ViewState("Contact_id"))
        getUserAddType(Me.ViewState("Contact_id"))
        System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, Me.GetType(), "ReAssign", "javascript: ReassignAjaxList();", True)
    End Sub

    ''' <summary>
    ''' Parent.Parent climbs from the list through its cell to the GridViewRow. Cell 9 gets the
    ''' system type id of the new choice from the cached type table, which must contain that id,
    ''' since Select(...)(0) needs a match.
    ''' </summary>
    Protected Sub ddCommunication_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim ddl As DropDownList = DirectCast(sender, DropDownList)
        Dim gvr As GridViewRow = TryCast(ddl.Parent.Parent, GridViewRow)
        Dim lsImage As String

        lsImage = mdlData.gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" & Replace(ddl.SelectedItem.Value, "'", "''") & "'", Session.Item("cnGlobal"))


        If gvr.RowType = DataControlRowType.DataRow Then
            CType(gvr.FindControl("cmd_CommType"), ImageButton).ImageUrl = "../images/" & System.Enum.GetName(GetType(pref_communication_types.Image_Type_Vale), CInt(IIf(lsImage.Replace("&nbsp;", "") & "" = "", 0, lsImage))).Replace("__", ".")
            gvr.Cells(9).Text = CType(Me.ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & ddl.SelectedItem.Value & "'")(0).Item("system_type_id").ToString
        End If
    End Sub

    Protected Sub ddCommunicationFooter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim ddl As DropDownList = DirectCast(sender, DropDownList)
        Dim gvr As GridViewRow = TryCast(ddl.Parent.Parent, GridViewRow)
        Dim lsImage As String

        lsImage = mdlData.gf_ExecuteQueryScalar("Select item_image FROM pref_communication_types where communication_type_id='" & Replace(ddl.SelectedItem.Value, "'", "''") & "'", Session.Item("cnGlobal"))


        If gvr.RowType = DataControlRowType.Footer Then
            gvr.Cells(9).Text = CType(Me.ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & ddl.SelectedItem.Value & "'")(0).Item("system_type_id").ToString
        End If
    End Sub

    ''' <summary>
    ''' On "deleterow", cell 1 supplies the communication id to delete; an empty cell deletes
    ''' nothing. Every row command then refreshes the whole page state.
    ''' </summary>
    Private Sub gridContactCommunication_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridContactCommunication.RowCommand
        Dim obj As New ContactCommunicationDetails
        If e.CommandName = "deleterow" Then
            Dim gvr As GridViewRow = DirectCast(CType(e.CommandSource, Control).NamingContainer, GridViewRow)
            Dim recordId As String = gvr.Cells(1).Text
            If recordId <> String.Empty Then obj.DeleteCommunicationDetail(Guid.Parse(recordId))
        End If
        fp_Refresh()
    End Sub

    Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnAddRecord.Click
        ' Same guard as fp_Save: an address row and a selected tab are both needed, because the
        ' new record is tied to ViewState("address_id").
        If Me.ViewState("address_id") & "" = "" Or IsNothing(ddType.SelectedItem) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "javascript: alert('Please select Tab first.');", True)
            Exit Sub
        End If

        ' Pending edits are saved first. True suppresses the saved message and the refresh, so the
        ' current grids stay in place until the rebind below.
        fp_Save(True)

        Dim objContactCommunicationDetails As New ContactCommunicationDetails
        ' A new record starts with the footer's type, an empty description, sort order 0 and
        ' system type 1. The user then edits it in the grid.
        objContactCommunicationDetails.communication_id = Guid.NewGuid
        objContactCommunicationDetails.communication_type_id = Guid.Parse(CType(gridContactCommunication.FooterRow.FindControl("ddCommunicationFooter"), DropDownList).SelectedValue)
        objContactCommunicationDetails.contact_id = Guid.Parse(Me.ViewState("Contact_id"))
        objContactCommunicationDetails.description = ""
        objContactCommunicationDetails.extension = ""
        objContactCommunicationDetails.ol_client_id = CInt(Session("gs_ol_client"))
        objContactCommunicationDetails.address_id = Guid.Parse(Me.ViewState("address_id"))
        objContactCommunicationDetails.sort_order = 0
        objContactCommunicationDetails.shuffle = 0
        objContactCommunicationDetails.qblinkid = ""
        objContactCommunicationDetails.system_type_id = 1
        objContactCommunicationDetails.InsertCommunicatDetails()

        lsAddedRecord = objContactCommunicationDetails.communication_id.ToString

        fp_GetCommunicationDetails(Me.ViewState("Contact_id"))

        If gridContactCommunication.Rows.Count > 0 Then
            ' If RowDataBound found the new row, lsAddedRecord is now its index and that row gets
            ' selected and focused. Otherwise the GUID text is not numeric and row 0 is used.
            gridContactCommunication.SelectedIndex = IIf(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridContactCommunication.SelectedRow.FindControl("txtDescription").Focus()
        End If

        lsAddedRecord = ""
    End Sub

    Private Sub gridProject_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.DeleteCommand
        Try
            Dim projectID As String
            Dim lsResult As String
            ' Cell 3 holds the project id and cell 0 the project_member_id.
            projectID = e.Item.Cells(3).Text
            lsResult = "SELECT COUNT(user_id)FROM time_expense WHERE user_id='" + Replace(gridUser.SelectedItem.Cells(0).Text, "'", "''") + "' AND project_id='" + Replace(projectID, "'", "''") + "'"
            lsResult = mdlData.gf_ExecuteQueryScalar(lsResult, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' A member with time_expense rows on the project cannot be removed. A non-numeric
            ' count makes CInt throw, which leads to the generic failure alert.
            If CInt(lsResult) > 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('This Team Member has already contributed information to the project and cannot be deleted \n You can make this Team Member InActive on the  project so they can no longer work on it.');", True)
            Else
                Dim pm As New Project_member
                pm.Delete_project_member(Guid.Parse(e.Item.Cells(0).Text))
                ' After deletion the project grid and the available-project list are rebuilt, so
                ' the project can be picked again.
                fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)
                fp_fillDropdowns()
            End If
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('Unable to delete the project member.');", True)
        End Try
    End Sub

    Private Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
        End If
    End Sub

    ''' <summary>
    ''' The first list offers the client's active projects that the selected user is not yet a
    ''' member of. The second lists the client's project types. Both get a blank first item.
    ''' </summary>
    Private Sub fp_fillDropdowns()
        Dim fs_InnerSql As String
        Dim fdt As DataTable

        fs_InnerSql = "SELECT p.project_name, p.project_number, p.project_id "
        fs_InnerSql = fs_InnerSql & " FROM project p "
        fs_InnerSql += " WHERE p.ol_client_id = " & Session("gs_ol_client") & " AND p.status = 'Active' "
        fs_InnerSql = fs_InnerSql & " AND p.project_id NOT IN (SELECT pm.project_id "
        fs_InnerSql = fs_InnerSql & " FROM project_member pm  "
        fs_InnerSql = fs_InnerSql & " INNER JOIN project p2 "
        fs_InnerSql = fs_InnerSql & " ON pm.project_id = p2.project_id "
        fs_InnerSql = fs_InnerSql & " WHERE pm.user_id = '" & Replace(gridUser.SelectedItem.Cells(0).Text, "'", "''") & "')"
        fs_InnerSql = fs_InnerSql & " ORDER BY p.project_name"

        fdt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), fs_InnerSql)
        ddListProject.DataSource = fdt
        ddListProject.DataTextField = "project_name"
        ddListProject.DataValueField = "project_id"
        ddListProject.DataBind()
        ddListProject.Items.Insert("0", "")

        fs_InnerSql = "SELECT pref_project_types_id, description FROM pref_project_types WHERE ol_client_id = " & Session.Item("gs_ol_client") & ";"
        fdt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), fs_InnerSql)
        ddListProjectTypes.DataSource = fdt
        ddListProjectTypes.DataTextField = "description"
        ddListProjectTypes.DataValueField = "pref_project_types_id"
        ddListProjectTypes.DataBind()
        ddListProjectTypes.Items.Insert("0", "")
    End Sub

    Private Sub btnAPCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAPCancel.Click
    End Sub

    ''' <summary>
    ''' An empty hdnProjectSelected does nothing. With hdnType "Project" it holds one project id.
    ''' Otherwise it names a category (BILLABLE, RFP or INTERNAL) and the user is added to every
    ''' project flagged for it that they are not already in.
    ''' </summary>
    Private Sub btnAPOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAPOK.Click
        Dim fs_InnerSql As String
        Dim fs_ProjectSql As String
        Dim pm As New Project_member
        Dim selectedUsers() As DataRow
        Dim dt, dtActiveProject As DataTable
        Dim rowActiveProject As Object

        If hdnProjectSelected.Value = "" Then
        Else
            ' The user's bill rate comes from user_hr through user_table. A missing or non-numeric
            ' result becomes 0.
            fs_InnerSql = "SELECT UH.bill_rate From user_hr UH"
            fs_InnerSql += " INNER JOIN user_table U " & _
                            " ON UH.user_hr_id = U.user_hr_id "
            fs_InnerSql += " WHERE UH.ol_client_id=" & Session("gs_ol_client")
            fs_InnerSql = fs_InnerSql & " AND U.user_id = '" & Replace(gridUser.SelectedItem.Cells(0).Text, "'", "''") & "';"

            fs_InnerSql = mdlData.gf_ExecuteQueryScalar(fs_InnerSql, System.Web.HttpContext.Current.Session("cnGlobal"))
            If Not IsNumeric(fs_InnerSql) Then fs_InnerSql = "0"

            If hdnType.Value = "Project" Then
                pm.bill_rate = CDbl(fs_InnerSql)
                pm.project_member_id = System.Guid.NewGuid()
                pm.project_id = Guid.Parse(hdnProjectSelected.Value)
                pm.sort_order = 0
                pm.ol_client_id = CDbl(Session("gs_ol_client"))
                pm.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                pm.flag_active = 1
                pm.Insert_project_member()
            Else
                If hdnProjectSelected.Value.ToUpper = "BILLABLE" Then
                    fs_ProjectSql = "SELECT project_id FROM project WHERE flag_billable = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                ElseIf hdnProjectSelected.Value.ToUpper = "RFP" Then
                    fs_ProjectSql = "SELECT project_id FROM project WHERE flag_rfp = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                ElseIf hdnProjectSelected.Value.ToUpper = "INTERNAL" Then
                    fs_ProjectSql = "SELECT project_id FROM project WHERE flag_internal = 1 AND ol_client_id = " & Session("gs_ol_client") & " ; "
                End If
                dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), fs_ProjectSql)
                dtActiveProject = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT project_id, user_id FROM project_member WHERE user_id = '" & Replace(gridUser.SelectedItem.Cells(0).Text, "'", "''") & "';")

                If Not dt Is Nothing Then
                    For Each rowActiveProject In dt.Rows
                        ' Projects where the user already has a membership row are skipped, so
                        ' running this twice adds no duplicates.
                        selectedUsers = dtActiveProject.Select("project_id = '" & rowActiveProject("project_id").ToString() & "'")
                        If Not selectedUsers Is Nothing AndAlso selectedUsers.Length > 0 Then
                        Else
                            ' One Project_member object is reused. Each loop pass overwrites every
                            ' field it inserts with a new id.
                            pm.project_member_id = System.Guid.NewGuid()
                            pm.project_id = CType(rowActiveProject("project_id"), Guid)
                            pm.sort_order = 0
                            pm.ol_client_id = CDbl(Session("gs_ol_client"))
                            pm.user_id = Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                            pm.flag_active = 1
                            pm.bill_rate = CDbl(fs_InnerSql)
                            pm.Insert_project_member()
                        End If
                    Next
                End If
            End If
            ' The selection is cleared, then both project views are rebuilt to show the new
            ' memberships.
            hdnProjectSelected.Value = ""
            fp_BindProjectGrid(gridUser.SelectedItem.Cells(0).Text)
            fp_fillDropdowns()
        End If
    End Sub

    ''' <summary>
    ''' Saves grid edits, the principal flag, the address row, the contact name and title, every
    ''' communication row and each project member's active flag, all for the selected user. Nothing
    ''' is saved unless an address_id exists and a tab is selected.
    ''' </summary>
    Private Sub fp_Save(Optional ByVal pFromCode As Boolean = False)
        If Me.ViewState("address_id") & "" = "" Or IsNothing(ddType.SelectedItem) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "javascript: alert('Please select Tab first.');", True)
            Exit Sub
        End If

        ' The hidden flag is set on the client when a user-grid row changes. Grid edits are pushed
        ' only then, and the flag is reset afterwards.
        If CType(hdngridUserUpdated.Value, Boolean) = True Then
            Call pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = False
        End If

        Dim objUser As New users
        ' CInt(True) is -1 in Visual Basic, so Math.Abs gives 1 for checked and 0 for unchecked.
        objUser.principal_flag = Math.Abs(CInt(chkPrincipal.Checked))
        objUser.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))

        Dim objContactAddressdetails As New ContactAddressdetails(Guid.Parse(Me.ViewState("address_id")))
        objContactAddressdetails.address1 = txt_address1.Text.Trim
        objContactAddressdetails.modify_date = Now
        objContactAddressdetails.zip = txt_zip.Text.Trim
        objContactAddressdetails.address2 = txt_address2.Text.Trim
        objContactAddressdetails.first_name = txt_firstname.Text.Trim
        objContactAddressdetails.middle_initial = txt_middleintial.Text.Trim
        objContactAddressdetails.last_name = txt_lastname.Text.Trim
        objContactAddressdetails.modified_by_id = Guid.Parse(Session("gs_user_id"))
        objContactAddressdetails.salutation = txt_salutation.Text.Trim
        objContactAddressdetails.country = txt_country.Text.Trim
        objContactAddressdetails.state = txt_state.Text.Trim
        ' The tab number is copied only when numeric. The value kept in session is whatever
        ' tab_number ends up holding.
        If IsNumeric(ddType.SelectedValue) Then
            objContactAddressdetails.tab_number = ddType.SelectedValue
        End If
        Session.Item("ddType") = objContactAddressdetails.tab_number
        If Not IsNothing(ddType.SelectedItem) Then objContactAddressdetails.tab_name = ddType.SelectedItem.Text & ""
        objContactAddressdetails.ol_client_id = CInt(Session("gs_ol_client"))
        objContactAddressdetails.contact_id = Guid.Parse(Me.ViewState("Contact_id"))
        objContactAddressdetails.city = txt_city.Text.Trim
        objContactAddressdetails.UpdateAddressDetails()

        Dim objContact As New Contact(Guid.Parse(Me.ViewState("Contact_id")))
        objContact.salutation = txt_salutation.Text.Trim
        objContact.first_name = txt_firstname.Text.Trim
        objContact.middle_initial = txt_middleintial.Text.Trim
        objContact.last_name = txt_lastname.Text.Trim
        objContact.job_title = txt_title.Text
        objContact.Update()

        Dim ObjCommDetails As New ContactCommunicationDetails
        'Updating the record of Communication Details
        For i = 0 To gridContactCommunication.Rows.Count - 1
            ' Rows with a blank id cell, such as a no-results row, are skipped.
            If gridContactCommunication.Rows(i).Cells(1).Text.Trim = "" Then
                Continue For
            End If
            Dim row As GridViewRow = gridContactCommunication.Rows(i)
            Dim ddlcomm As DropDownList = row.FindControl("ddCommunication")
            Dim txt_desc As TextBox = row.FindControl("txtDescription")
            Dim txtExt As TextBox = row.FindControl("txtExtension")
            ObjCommDetails.communication_id = Guid.Parse(gridContactCommunication.Rows(i).Cells(1).Text)
            ObjCommDetails.communication_type_id = Guid.Parse(ddlcomm.SelectedItem.Value)
            ObjCommDetails.contact_id = Guid.Parse(Me.ViewState("Contact_id"))
            ObjCommDetails.description = txt_desc.Text
            ObjCommDetails.extension = txtExt.Text
            ObjCommDetails.ol_client_id = 1
            ObjCommDetails.address_id = Guid.Parse(Me.ViewState("address_id"))
            ' Sort order follows the grid position, so rows 0, 1 and 2 are saved as 1, 2 and 3.
            ObjCommDetails.sort_order = i + 1
            ObjCommDetails.shuffle = 0

            ' The system type id is derived again from the currently selected type, using the
            ' cached type table, before the row is updated.
            row.Cells(9).Text = CType(Me.ViewState("CommunicationDD"), DataTable).Select("communication_type_id ='" & CType(row.FindControl("ddCommunication"), DropDownList).SelectedValue & "'")(0).Item("system_type_id").ToString
            If row.Cells(9).Text.Trim <> "" Then ObjCommDetails.system_type_id = row.Cells(9).Text
            ObjCommDetails.qblinkid = ""
            ObjCommDetails.UpdateCommunicationDetails()
        Next

        'Updating Project Member Details
        Dim pm As New Project_member
        For i = 0 To gridProject.Items.Count - 1
            ' Each checkbox becomes 1 or 0 through the same Abs(CInt) conversion, keyed by the
            ' project_member_id in cell 0.
            pm.flag_active = Math.Abs(CInt(CType(gridProject.Items(i).FindControl("chkActive"), CheckBox).Checked))
            pm.Update_project_member(Guid.Parse(gridProject.Items(i).Cells(0).Text))
        Next

        ' Only a direct save shows the message and refreshes. A call from btnAddRecord_Click
        ' passes True and skips both.
        If pFromCode = False Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Details saved successfully.','MID');", True)
            fp_Refresh()
        End If

        ' Reselects the tab remembered for this contact, which reloads its address and
        ' communications.
        setUserAddType(Me.ViewState("Contact_id"))
    End Sub
    Protected Sub cmdSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' Remembers the selected tab per key in a session Hashtable. Callers pass the contact id
    ''' despite the parameter name. An existing key is updated in place and the code jumps past Add,
    ''' which would throw on a duplicate key. Leaving the loop right away also avoids enumerating
    ''' after a change.
    ''' </summary>
    Public Function getUserAddType(ByVal userid As String)
        Try
            Dim AddTab As New Hashtable
            If Session("AddressType") Is Nothing Then Session("AddressType") = New Hashtable
            AddTab = CType(Session("AddressType"), Hashtable)
            For Each key In AddTab.Keys
                If key = userid Then
                    AddTab(key) = ddType.SelectedValue
                    GoTo skip
                End If
            Next
            AddTab.Add(userid, ddType.SelectedValue)
            Session("AddressType") = AddTab
        Catch ex As Exception

        End Try
skip:
    End Function

    ''' <summary>
    ''' Restores the remembered tab for the key, if any. Clearing SelectedIndex first drops the old
    ''' selection. The value must exist in ddType, otherwise the exception is swallowed. The change
    ''' handler is called directly because setting the value in code raises no event.
    ''' </summary>
    Public Function setUserAddType(ByVal userid As String)
        Try
            Dim AddTab As New Hashtable
            If Session("AddressType") Is Nothing Then GoTo skip
            AddTab = CType(Session("AddressType"), Hashtable)
            For Each key In AddTab.Keys
                If key = userid Then
                    ddType.SelectedIndex = -1
                    ddType.SelectedValue = AddTab(key)
                    ddType_SelectedIndexChanged(Nothing, Nothing)
                    GoTo skip
                End If
            Next
        Catch ex As Exception

        End Try
skip:
    End Function

    ''' <summary>
    ''' hdnUserDetailsOnline uses the same name^login^password^type layout as btnDone_Click, and the
    ''' target is the user id fp_gridRowSelect stored in session. The status is always shown, and
    ''' only the user grid is rebound.
    ''' </summary>
    Private Sub fp_MakeOnlineUser()
        Dim user_name As String = hdnUserDetailsOnline.Value.Split("^")(0)
        Dim Login_Name As String = hdnUserDetailsOnline.Value.Split("^")(1)
        Dim passwrod As String = hdnUserDetailsOnline.Value.Split("^")(2)
        Dim userType As String = hdnUserDetailsOnline.Value.Split("^")(3)

        Dim lsStatus As String = pref_User_functions.gf_MakeOnlineUser(user_name, Login_Name, passwrod, userType, Session.Item("gridUser_SelectedUserID"))

        Alert.Show(lsStatus)
        bindGridUser()
    End Sub

End Class
