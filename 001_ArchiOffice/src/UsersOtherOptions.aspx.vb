Partial Class UsersOtherOptions
    Inherits System.Web.UI.Page
#Region "Page Events: Page_Load"
#Region "Page Events: Page_Load: Event Handlers"
    ''' <summary>
    ''' On the first request this restores the filter controls from session, fills the dropdowns,
    ''' binds the grid and loads the selected user's settings. On a postback it runs the custom
    ''' event named in the posted event source field.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the current SessionID gets the timeout message,
        ' and Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        hdnAOMode.Value = CStr(Session("Mode"))
        Call JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'When Page Loads
        If Not IsPostBack Then
            'Get Filter Information
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then
                ' Filters persist in session under gridUser_Filter_ keys. Appending "" turns a
                ' missing key (Nothing) into "", so an absent key leaves the control at its markup
                ' default.
                txtStart.Text = Session("gridUser_Filter_txtStartText")
            End If
            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then
                ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")
            End If
            If Session("gridUser_Filter_txtContains") & "" <> "" Then
                txtContains.Text = Session("gridUser_Filter_txtContains")
            End If
            If Session("gridUser_Filter_chkActive") & "" <> "" Then
                ' The session value is converted implicitly to Boolean, so it must hold something
                ' that converts, such as True or False text.
                chkActive.Checked = Session("gridUser_Filter_chkActive")
            End If
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If
            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")
            End If
            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then
                chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")
            End If
            ' Guid.Empty is the value of the blank first item that fp_fillGroupDropDown inserts,
            ' so a stored Guid.Empty means no group and is not restored.
            If Session("gridUser_Filter_ddFGroup") & "" <> "" AndAlso Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then
                ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")
            End If
            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = Session("gridUser_Filter_chkFilter")
            End If
            ' This must run before bindGridUser because gridUser_ItemDataBound binds every row's
            ' group dropdown from ViewState("GroupDataTable"), which this call sets.
            fp_fillGroupDropDown()
            ' bindGridUser reads this key with ToString(), so it has to be set before the first
            ' bind; keeping it in ViewState carries the sort across postbacks.
            Me.ViewState("OrderBy") = "clc_user_name ASC"
            bindGridUser()
            ' fp_Refresh binds the grid again and then fills the detail panel for the selected
            ' row.
            fp_Refresh()
            fp_CheckForDefaultGroup()
            ' Without preference access the buttons and the filter panel are hidden here, and
            ' gridUser_ItemDataBound also disables the row controls.
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divOtherOptionsFilterUsers.Visible = False
            End If
        Else
            ' These names come from client script postbacks rather than server controls. The
            ' filter handler ignores its arguments, so Nothing is passed. SELECTROW reads its row
            ' from hdnSelRowId, and MakeOnlineUser reads hdnUserDetailsOnline.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then chkFilter_CheckedChanged(Nothing, Nothing)
            If Request.Form(postEventSourceID) = "SELECTROW" Then fp_gridRowSelect("Row")
            If Request.Form(postEventSourceID) = "MakeOnlineUser" Then fp_MakeOnlineUser()
        End If

        ' IsOwner is sent to the client only in HOST mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Call JS.RegisterHiddenField("IsOwner", CStr(HttpContext.Current.Session("IsOwner")))
        End If

        'Add Page View in Audit Log
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Other:UsersOtherOptions", "")
    End Sub
#End Region
#End Region
#Region "Modules And Functions"
#Region "Modules And Functions: Fill DropDowns"
    ''' <summary>
    ''' Loads the security groups into ViewState, where the row dropdowns reuse them in
    ''' gridUser_ItemDataBound. It also loads the value-list entries for ddMapWebsite. Each list
    ''' gets a blank entry valued Guid.Empty.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()

        Dim dTable As DataTable
        Dim drow As DataRow
        Dim strSQL As String
        strSQL = "SELECT [security_group_id], [name] FROM security_group;"

        ' Keeping the table in ViewState makes it available on postbacks without another query,
        ' because item binding reads it back from there.
        Me.ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        dTable = CType(Me.ViewState("GroupDataTable"), DataTable)
        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = Me.ViewState("GroupDataTable")
        ddFGroup.DataBind()
        ' The blank item is inserted after DataBind because DataBind replaces the item list and
        ' would drop an earlier insert.
        ddFGroup.Items.Insert(0, New ListItem("", Guid.Empty.ToString))


        '' Time Expense Distribution
        dTable = Nothing
        drow = Nothing
        strSQL = "Select [vl_values_id], [name] FROM [value_lists_values] WHERE vl_id= 22;"
        dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        ' The blank row goes into the table itself so it survives DataBind. Its Guid.Empty value
        ' lets cmdSave_Click run Guid.Parse even when no website is chosen.
        drow = dTable.NewRow()
        drow(0) = Guid.Empty
        drow(1) = ""
        dTable.Rows.InsertAt(drow, 0)
        ddMapWebsite.DataTextField = "name"
        ddMapWebsite.DataValueField = "vl_values_id"
        ddMapWebsite.DataSource = dTable
        ddMapWebsite.DataBind()
    End Sub
#End Region
#Region "Modules And Functions: Check For Default Group"
    ''' <summary>
    ''' Sets hdnSecChk to "True" when no group has a nonzero is_default. For example, a count of
    ''' "0", or an empty scalar result, gives "True", and "2" gives "False".
    ''' </summary>
    Sub fp_CheckForDefaultGroup()
        Dim strSQL As String = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        If strSQL = "" Or strSQL = "0" Then
            hdnSecChk.Value = CStr(True)
        Else
            hdnSecChk.Value = CStr(False)
        End If
    End Sub
#End Region
#Region "Modules And Functions: ff_IsNull"
    ''' <summary>
    ''' Returns False for DBNull and for any value CBool cannot convert, through the Catch.
    ''' Otherwise it returns the Boolean value, so 1 gives True and "abc" gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = CBool(objParam)
            End If
        Catch ex As Exception
            ff_IsNull = False
        End Try
    End Function

#End Region
#End Region
#Region "GridUser"
    Protected Sub bindGridUser()
        ' The filter controls and the current ViewState sort order are passed to the shared
        ' binder, which fills gridUser from them.
        Call pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState.Item("OrderBy").ToString())
    End Sub
    Private Sub gridUser_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid and detail controls are reloaded only when the shared delete routine returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If

    End Sub
    Private Sub gridUser_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound

        With e.Item
            If .ItemType = ListItemType.Header Then
                .Cells(3).ToolTip = "License"
            End If
            If .ItemType = ListItemType.Item _
                    Or .ItemType = ListItemType.AlternatingItem _
                    Or .ItemType = ListItemType.SelectedItem Then

                ' Each row's group dropdown is bound from the cached group table and set to the
                ' group id in cell 1. Setting a SelectedValue that is not in the list raises
                ' ArgumentOutOfRangeException, so cell 1 must hold an existing group id.
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = Me.ViewState("GroupDataTable")
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text
                If HttpContext.Current.Session("AccessPreferences") = False Then
                    'if module access in denied in admin console
                    CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                    CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False

                    ' Cells 7 and 8 are hidden for users without preference access, along with
                    ' disabling the group and license controls.
                    e.Item.Cells(7).Visible = False
                    e.Item.Cells(8).Visible = False
                End If


                ' Clicking cell 4 or 5 calls the client fp_SelRow with the zero-based ItemIndex.
                ' For example, the third row passes 2.
                .Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" + (.ItemIndex).ToString + ")")
                .Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" + (.ItemIndex).ToString + ")")
                ' Changes to the license cell or the group dropdown call the client
                ' fpSetRowChangedState; cmdSave_Click saves grid rows only when hdngridUserUpdated
                ' is true.
                .Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
                CType(.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            End If

        End With
    End Sub
    Private Sub gridUser_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        'On Selecting Grid's Row, Query fields of the same selected row
        fp_gridRowSelect()
    End Sub
    ''' <summary>
    ''' With flag "Row" the selection comes from hdnSelRowId, split on "^": field 0 is the user id
    ''' and field 2 is a one-based row number. For example, "u1^x^3" selects user u1 at
    ''' SelectedIndex 2. Otherwise the grid's own selection is used, and both paths store it in
    ''' session.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional ByVal flag As String = "N")
        'On Selecting Grid's Row, Query fields of the same selected row
        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                Dim arr() As String = hdnSelRowId.Value.Split(CChar("^"))
                Session("gridUser_SelectedUserID") = arr(0)
                gridUser.SelectedIndex = Convert.ToInt32(arr(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If
        ' Filling the detail controls reads SelectedItem, so the index set above must fall within
        ' the bound rows.
        Call fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

        ' The online-user fields are filled only in HOST mode, matching fp_Refresh.
        If Session("Mode") = "HOST" Then
            Call fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If

    End Sub

#End Region
#Region "btnDone"
    Private Sub btnDone_Click(sender As Object, e As System.EventArgs) Handles btnDone.Click
        ' hdnUserDetails must hold at least four "^"-separated fields. gf_ValidateUser returns ""
        ' when the user may be inserted and otherwise a message, which is shown instead.
        Dim onlineUser As String = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If onlineUser = "" Then
            Dim user1 As String = hdnUserDetails.Value.Split(CChar("^"))(0)
            Dim user2 As String = hdnUserDetails.Value.Split(CChar("^"))(1)
            Dim user3 As String = hdnUserDetails.Value.Split(CChar("^"))(2)
            Dim user4 As String = hdnUserDetails.Value.Split(CChar("^"))(3)
            pref_User_functions.InsertUser(user1, user2, user3, user4)
            fp_Refresh()
        Else
            Call Alert.Show(onlineUser)
        End If
    End Sub
#End Region
#Region "Filter"
    Private Sub chkFilter_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub
#End Region
#Region "Refresh Grid"
    ''' <summary>
    ''' Rebinds the grid with the current filters. When rows exist, it calls gp_gridUserRefresh and
    ''' then fills the detail controls from SelectedItem, which needs a selected row at that point.
    ''' </summary>
    Protected Sub fp_Refresh()
        'Refilter Data, Refill Grid  on selecting checkbox.
        bindGridUser()
        If Me.gridUser.Items.Count > 0 Then
            Call mdlPreference.gp_gridUserRefresh(gridUser)
            Call fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

            If Session("Mode") = "HOST" Then
                Call fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If

    End Sub
#End Region
#Region "gridUser: fp_fillControls"
    ''' <summary>
    ''' Reads the user's settings row by id, with single quotes doubled in the literal. Each control
    ''' is set only when its column has a value, so a null column or a missing row leaves the
    ''' previous value showing. The name comes from grid cell 10.
    ''' </summary>
    Sub fp_fillControls(ByVal pUserID As String)
        Dim strSQL As String
        Dim dTable As DataTable

        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " + lblUserName.Text

        ''************GetData****************************************************************************
        strSQL = "SELECT calendar_view, [calendar_set_assigned], [skype_default_option], " & _
            "[flag_update_check], [todo_look_ahead], [web_map_url_id] " & _
            ",[flag_maintain_state] " & _
            "FROM [user_table] WHERE [user_id] = '" & Replace(pUserID, "'", "''") & "';"
        dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
        If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
            If Not dTable.Rows(0).Item("calendar_view") Is DBNull.Value Then
                ddCalendarView.SelectedValue = CStr(dTable.Rows(0).Item("calendar_view"))
            End If
            If Not dTable.Rows(0).Item("calendar_set_assigned") Is DBNull.Value Then
                chkCalenderFilter.Checked = CType(dTable.Rows(0).Item("calendar_set_assigned"), Boolean)
            End If
            ' DBNull.ToString() is "", so a null web_map_url_id keeps the current choice.
            If dTable.Rows(0).Item("web_map_url_id").ToString <> "" Then
                ddMapWebsite.SelectedValue = dTable.Rows(0).Item("web_map_url_id").ToString
            End If
            If Not dTable.Rows(0).Item("skype_default_option") Is DBNull.Value Then
                chkUseSkype.Checked = CType(dTable.Rows(0).Item("skype_default_option"), Boolean)
            End If
            If Not dTable.Rows(0).Item("flag_update_check") Is DBNull.Value Then
                chkTurnOffAutomaticUpdates.Checked = CType(dTable.Rows(0).Item("flag_update_check"), Boolean)
            End If
            ' Appending "" turns a DBNull look-ahead into empty text instead of raising an error.
            txtTodoLookAhead.Text = dTable.Rows(0).Item("todo_look_ahead") & ""
            If Not dTable.Rows(0).Item("flag_maintain_state") Is DBNull.Value Then
                chkMaintainState.Checked = CType(dTable.Rows(0).Item("flag_maintain_state"), Boolean)
            End If
            chkShowColorScheme.Checked = Document.Show_document_colorScheme(gridUser.SelectedItem.Cells(0).Text)

            ' Cell 12 counts as linked unless it is blank or "&nbsp;", the text a DataGrid shows
            ' for an empty cell.
            If gridUser.SelectedItem.Cells(12).Text.Trim <> "" And Not gridUser.SelectedItem.Cells(12).Text.Trim = "&nbsp;" Then
                hdnIsLinked.Value = CStr(True)
            Else
                hdnIsLinked.Value = CStr(False)
            End If

        Else
        End If

    End Sub
#End Region
#Region "PreRender"
    ''' <summary>
    ''' PreRender runs after the click and postback handlers, so the contact button script reflects
    ''' the final selection. A count of "0" or "" for the contact id in cell 9 makes the button show
    ''' an alert; otherwise it sends the parent window to ContactEdit with that id.
    ''' </summary>
    Private Sub UsersOtherOptions_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        If gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0 Then
            Dim Contact_id As String
            Dim strsql As String
            strsql = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            Contact_id = mdlData.gf_ExecuteQueryScalar(strsql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

            If Contact_id = "" Or Contact_id = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If

        End If

    End Sub
#End Region
#Region "cmdSave"
    ''' <summary>
    ''' Does nothing without a selected row. Pending grid edits are saved first. The detail controls
    ''' are then copied into a users object, the color scheme setting is written under
    ''' "DocumentColorScheme|" plus the user id, and the row is updated and the controls reloaded.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        If gridUser.SelectedItem Is Nothing Then Exit Sub

        ' The hidden field's text is converted implicitly to Boolean, and it is reset to "False"
        ' so the grid is not saved again on the next click.
        If hdngridUserUpdated.Value Then
            pref_User_functions.gridUserUpdate(gridUser)
            hdngridUserUpdated.Value = CStr(False)
        End If

        Dim dRow As users = New users
        dRow.calendar_view = ddCalendarView.SelectedItem.Value
        ' CInt(True) is -1 in VB, so Math.Abs stores 1 for checked and 0 for unchecked.
        dRow.calendar_set_assigned = Math.Abs(CInt(chkCalenderFilter.Checked))
        ' The blank item carries Guid.Empty, so Guid.Parse succeeds even with no website selected.
        dRow.web_map_url_id = Guid.Parse(ddMapWebsite.SelectedItem.Value)

        dRow.skype_default_option = Math.Abs(CInt(chkUseSkype.Checked))
        dRow.flag_update_check = Math.Abs(CInt(chkTurnOffAutomaticUpdates.Checked))
        ' Empty text is stored as 0. Text that is not numeric makes CInt throw, and the save stops
        ' before Update_users.
        dRow.todo_look_ahead = CInt(If(String.IsNullOrEmpty(txtTodoLookAhead.Text), "0", txtTodoLookAhead.Text))

        dRow.flag_maintain_state = CByte(Math.Abs(CInt(chkMaintainState.Checked)))
        gf_WriteSettings("", "DocumentColorScheme|" & gridUser.SelectedItem.Cells(0).Text, CStr(Math.Abs(CInt(chkShowColorScheme.Checked))))

        dRow.Update_users(Guid.Parse(gridUser.SelectedItem.Cells(0).Text))

        Call fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
        ' The session copy of maintain_state is updated from the value just saved, so it matches
        ' the database for the rest of the session.
        Session("maintain_state") = dRow.flag_maintain_state

    End Sub
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click
        'Update Values in row
        Call cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(Global.ArchiOffice.ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

#End Region
#Region "Make Online User"
    ''' <summary>
    ''' Reads four "^"-separated fields from hdnUserDetailsOnline and passes them with the user id
    ''' that fp_gridRowSelect stored in session. It then shows the returned text and rebinds the
    ''' grid.
    ''' </summary>
    Private Sub fp_MakeOnlineUser()
        Dim strRtnVal As String
        Dim onlineUser1 As String = hdnUserDetailsOnline.Value.Split(CChar("^"))(0)
        Dim onlineUser2 As String = hdnUserDetailsOnline.Value.Split(CChar("^"))(1)
        Dim onlineUser3 As String = hdnUserDetailsOnline.Value.Split(CChar("^"))(2)
        Dim onlineUser4 As String = hdnUserDetailsOnline.Value.Split(CChar("^"))(3)
        strRtnVal = CStr(pref_User_functions.gf_MakeOnlineUser(onlineUser1, onlineUser2, onlineUser3, onlineUser4, CStr(Session("gridUser_SelectedUserID"))))
        Alert.Show(strRtnVal)
        bindGridUser()
    End Sub
#End Region
#Region "Online User Controls"
    ''' <summary>
    ''' Finds the user's contact_id, then reads the name and description from the joined address and
    ''' communications rows for tab 1 and the given communication type. Only the first row is used,
    ''' and no match leaves the text boxes unchanged.
    ''' </summary>
    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim strSQL As String
        Dim dt1 As DataTable
        Dim contactID As String
        strSQL = "SELECT contact_id FROM user_table WHERE user_id = " &
            "'" & Replace(pUserID, "'", "''") & "';"
        contactID = ""
        ' The scalar comes back as a string, so an empty result skips the second query.
        contactID = mdlData.gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        If contactID <> "" Then
            ''************GetData************8
            strSQL = "SELECT A.first_name AS firstName, A.last_name AS lastName, " &
                "description FROM contact C " &
               "INNER JOIN address A " &
               "ON C.contact_id = A.contact_id " &
               " INNER JOIN communications COM ON A.address_id = COM.address_id " &
               "WHERE tab_number = 1 AND C.contact_id='" & Replace(contactID, "'", "''") & "' " &
               "AND communication_type_id = '00000002-0000-0000-0000-000000000000';"
            dt1 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSQL)
            If Not dt1 Is Nothing AndAlso dt1.Rows.Count > 0 Then
                txtFirstName.Text = dt1.Rows(0).Item("firstName").ToString
                txtLastName.Text = dt1.Rows(0).Item("lastName").ToString
                txtEmail.Text = dt1.Rows(0).Item("description").ToString
            End If
        End If

    End Sub
#End Region
End Class
