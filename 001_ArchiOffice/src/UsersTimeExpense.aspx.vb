Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic


Partial Public Class UsersTimeExpense
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Requests whose stored session ID no longer matches the current session get a time-out
        ' message, and Response.End stops the request there, so none of the page logic below runs
        ' for them.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields pass the product flavor and product mode to client script.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        If Not IsPostBack Then
            ' On first load, the filter controls are restored from session entries under the
            ' gridUser_Filter_ keys. Appending "" turns a missing entry (Nothing) into an empty
            ' string, so keys that were never saved are skipped rather than converted.
            If Session("gridUser_Filter_txtStartText") & "" <> "" Then
                txtStart.Text = CStr(Session("gridUser_Filter_txtStartText"))
            End If

            If Session("gridUser_Filter_ddOrAnd") & "" <> "" Then
                ddOrAnd.SelectedValue = CStr(Session("gridUser_Filter_ddOrAnd"))
            End If

            If Session("gridUser_Filter_txtContains") & "" <> "" Then
                txtContains.Text = CStr(Session("gridUser_Filter_txtContains"))
            End If

            If Session("gridUser_Filter_chkActive") & "" <> "" Then
                chkActive.Checked = CBool(Session("gridUser_Filter_chkActive"))
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            End If

            If Session("gridUser_Filter_chkOnLeave") & "" <> "" Then
                chkOnLeave.Checked = CBool(Session("gridUser_Filter_chkOnLeave"))
            End If

            If Session("gridUser_Filter_chkTerminated") & "" <> "" Then
                chkTerminated.Checked = CBool(Session("gridUser_Filter_chkTerminated"))
            End If

            If Session("gridUser_Filter_ddFGroup") & "" <> "" Then
                ' The blank group entry uses the empty Guid string as its value, so a saved "no
                ' group" choice is not restored. The list control holds a value set before its
                ' items exist and applies it when fp_fillGroupDropDown binds.
                If Session("gridUser_Filter_ddFGroup") <> System.Guid.Empty.ToString Then
                    ddFGroup.SelectedValue = CStr(Session("gridUser_Filter_ddFGroup"))
                End If
            End If

            If Session("gridUser_Filter_chkFilter") & "" <> "" Then
                chkFilter.Checked = CBool(Session("gridUser_Filter_chkFilter"))
            End If

            ' The order matters here. fp_fillGroupDropDown must fill ViewState("GroupDataTable")
            ' first, because gridUser_ItemDataBound binds each row's ddGroup from it. OrderBy must
            ' also be set before fp_Refresh, because bindGridUser calls ToString on it.
            fp_fillGroupDropDown()
            ViewState("OrderBy") = "clc_user_name ASC"
            fp_Refresh()
            fp_CheckForDefaultGroup()
            ' Without the AccessPreferences session flag, the new-user, contact, filter and detail
            ' sections are hidden, so the page shows only the grid.
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divTimeExpensesFilterUsers.Visible = False
                timeExpDetailsUser.Visible = False
            End If
        Else
            ' Client script posts back with custom values in the event-source field, and each
            ' value is dispatched here. "ApplyFilter" reuses the chkFilter handler with Nothing
            ' arguments; that handler only refreshes the grid.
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
            JS.RegisterHiddenField("IsOwner", CStr(System.Web.HttpContext.Current.Session("IsOwner")))
        End If
        ' The page view is recorded once, on the first load only, and not on postbacks.
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Time:UsersTimeExpense", "")
        End If
    End Sub

    ''' <summary>
    ''' Loads every security group and keeps the table in ViewState. Each row's ddGroup in
    ''' gridUser_ItemDataBound reuses that table on later bindings, including after postbacks,
    ''' without querying again. A blank item whose value is the empty Guid is inserted at index 0 as
    ''' the "any group" filter choice.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()
        ViewState("GroupDataTable") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT [security_group_id], [name] FROM security_group;")
        Dim tblTemp As DataTable = ViewState("GroupDataTable")

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = ViewState("GroupDataTable")
        ddFGroup.DataBind()
        Dim blankItem As ListItem = New ListItem("", System.Guid.Empty.ToString)
        ddFGroup.Items.Insert(0, blankItem)
    End Sub

    ''' <summary>
    ''' Counts groups whose is_default is nonzero. A count of "0", or an empty scalar result, means
    ''' no default group exists, and then hdnSecChk is set to "True". Otherwise it is set to
    ''' "False".
    ''' </summary>
    Public Sub fp_CheckForDefaultGroup()
        Dim strSQL As String
        strSQL = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
        If strSQL = "" Or strSQL = "0" Then
            'No Default specified
            hdnSecChk.Value = CStr(True)
        Else
            hdnSecChk.Value = CStr(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the argument converted to Boolean. DBNull gives False, and any value that cannot be
    ''' converted is caught and also gives False. For example, 1 gives True and "abc" gives False.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub bindGridUser()
        ' Binding is delegated to the shared helper. It receives the filter controls and the
        ' current sort expression held in ViewState("OrderBy").
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, False, ViewState("OrderBy").ToString)
    End Sub

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridUser.DeleteCommand
        ' The grid is rebound only when the helper returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then fp_Refresh()
    End Sub

    ''' <summary>
    ''' The header's fourth cell gets a tooltip. Each data row's ddGroup is bound from the cached
    ''' group table and set to the group id carried in cell 1. Clicks on cells 4 and 5 send the row
    ''' index to fp_SelRow. Changes to cell 3 or the group list call fpSetRowChangedState.
    ''' </summary>
    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        If (e.Item.ItemType = ListItemType.Header) Then
            e.Item.Cells(3).ToolTip = "License"
        ElseIf ((e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.SelectedItem)) Then
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

            ' When preference access is off, the row's group and license controls are disabled and
            ' cells 7 and 8 are hidden.
            If System.Web.HttpContext.Current.Session("AccessPreferences") = False Then
                CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).Enabled = False
                CType(e.Item.Cells(3).FindControl("chkLicensed"), CheckBox).Enabled = False
                e.Item.Cells(7).Visible = False
                e.Item.Cells(8).Visible = False
            End If
            e.Item.Cells(4).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(5).Attributes.Add("onclick", "javascript:fp_SelRow(" & e.Item.ItemIndex.ToString & ")")
            e.Item.Cells(3).Attributes.Add("onclick", "javascript: fpSetRowChangedState(this);")
            CType(e.Item.Cells(6).FindControl("ddGroup"), DropDownList).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If
    End Sub

    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged
        fp_gridRowSelect()
    End Sub

    ''' <summary>
    ''' A row is selected in one of two ways. With flag "Row", hdnSelRowId holds '^'-separated
    ''' values: field 0 is the user id and field 2 is a 1-based row number, so "id^x^3" selects
    ''' index 2. Otherwise the grid's own selection is used. Both paths store the index and user id
    ''' in session, and fp_MakeOnlineUser later reads that user id.
    ''' </summary>
    Private Sub fp_gridRowSelect(Optional flag As String = "N")

        If flag = "Row" Then
            If Not hdnSelRowId.Value Is Nothing Then
                Dim arrRowId() As String = hdnSelRowId.Value.Split("^"c)
                Session("gridUser_SelectedUserID") = arrRowId(0)
                gridUser.SelectedIndex = Convert.ToInt32(arrRowId(2)) - 1
                Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            End If
        Else
            Session("gridUser_SelectedIndex") = gridUser.SelectedIndex
            Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        End If

        ' The detail controls are always filled from cell 0 (the user id) of the row that is now
        ' selected.
        fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

        If Session("Mode") = "HOST" Then
            fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
        End If
    End Sub
    ''' <summary>
    ''' hdnUserDetails carries four '^'-separated fields. An empty string from gf_ValidateUser means
    ''' the input is valid, and only then is the user inserted and the grid refreshed. Any other
    ''' result is shown to the user, and nothing is inserted.
    ''' </summary>
    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDone.Click
        Dim result As String = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If result = "" Then
            pref_User_functions.InsertUser(hdnUserDetails.Value.Split("^")(0), hdnUserDetails.Value.Split("^")(1), hdnUserDetails.Value.Split("^")(2), hdnUserDetails.Value.Split("^")(3))
            fp_Refresh()
        Else
            Alert.Show(result)
        End If
    End Sub

    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        fp_Refresh()
    End Sub

    Protected Sub fp_Refresh()
        Call bindGridUser()

        ' fp_fillControls and fp_fillOnlineControls read gridUser.SelectedItem, so they run only
        ' when the bound grid has rows.
        If gridUser.Items.Count > 0 Then
            gp_gridUserRefresh(gridUser)
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)
            If Session("Mode") = "HOST" Then
                fp_fillOnlineControls(gridUser.SelectedItem.Cells(0).Text)
            End If

        End If
    End Sub
    ''' <summary>
    ''' This runs after all postback handlers, so the contact button reflects the final selection.
    ''' The currency format is applied only at render time. cmdSave_Click removes it before parsing,
    ''' so a save always sees plain numbers.
    ''' </summary>
    Private Sub UsersTimeExpense_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, txtDSESalary, txtDPESalary, txtChargeRate, txtCostRate)
        Dim strSQL As String
        If (gridUser.SelectedIndex <> -1 AndAlso gridUser.Items.Count > 0) Then
            ' Cell 9 of the selected row holds the contact id, with quotes doubled for the SQL
            ' literal. If no matching contact exists, the button shows an alert and cancels.
            ' Otherwise it navigates the parent window to the contact edit page.
            strSQL = "SELECT COUNT(*) FROM Contact WHERE Contact_ID ='" & Replace(gridUser.SelectedItem.Cells(9).Text, "'", "''") & "';"
            strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

            If strSQL = "" Or strSQL = "0" Then
                btnGoToContact.Attributes.Add("onclick", "javascript: alert('Contact Record does not exist for this user.'); return false;")
            Else
                btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & gridUser.SelectedItem.Cells(9).Text & "'; return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the user's user_hr row, left-joined to user_table, by pUserID. The name label,
    ''' however, comes from cell 10 of the selected row rather than from the parameter. When an
    ''' option column is DBNull, that dropdown keeps whatever it already showed.
    ''' </summary>
    Sub fp_fillControls(ByVal pUserID As String)

        lblUserName.Text = gridUser.SelectedItem.Cells(10).Text
        btnGoToContact.ToolTip = "Go to the Contact Record of " & lblUserName.Text
        Dim tblTemp As DataTable
        Dim sql As String
        sql = "SELECT user_hr.user_hr_id,[time_expense_slip_date_option], [time_expense_slip_proj_option], [time_expense_slip_emp_option], [time_expense_slip_type_option],[req_hours1], [req_hours2], [req_hours3], [req_hours4], [req_hours5], [req_hours6], [req_hours7]" & _
              ", [dse_salary], [dpe_salary], [bill_rate], [cost_rate], [is_hourly], [overhead_tag], [time_project_vl_format],user_hr.is_te_prefilled" & _
              " FROM [user_hr] LEFT JOIN [user_table] ON user_hr.user_id = user_table.user_id WHERE user_hr.user_id = '" & Replace(pUserID, "'", "''") & "';"
        tblTemp = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
        If Not tblTemp Is Nothing AndAlso tblTemp.Rows.Count > 0 Then
            txtUserHRID.Value = tblTemp.Rows(0).Item("user_hr_id").ToString
            If Not tblTemp.Rows(0).Item("time_expense_slip_date_option") Is DBNull.Value Then ddDate.SelectedValue = CType(tblTemp.Rows(0).Item("time_expense_slip_date_option"), String)
            If Not tblTemp.Rows(0).Item("time_expense_slip_proj_option") Is DBNull.Value Then ddProject.SelectedValue = CType(tblTemp.Rows(0).Item("time_expense_slip_proj_option"), String)
            If Not tblTemp.Rows(0).Item("time_expense_slip_emp_option") Is DBNull.Value Then ddEmployee.SelectedValue = CType(tblTemp.Rows(0).Item("time_expense_slip_emp_option"), String)
            If Not tblTemp.Rows(0).Item("time_expense_slip_type_option") Is DBNull.Value Then ddType.SelectedValue = CType(tblTemp.Rows(0).Item("time_expense_slip_type_option"), String)
            txtSunHours.Text = tblTemp.Rows(0).Item("req_hours1") & ""
            txtMonHours.Text = tblTemp.Rows(0).Item("req_hours2") & ""
            txtTueHours.Text = tblTemp.Rows(0).Item("req_hours3") & ""
            txtWedHours.Text = tblTemp.Rows(0).Item("req_hours4") & ""
            txtThuHours.Text = tblTemp.Rows(0).Item("req_hours5") & ""
            txtFriHours.Text = tblTemp.Rows(0).Item("req_hours6") & ""
            txtSatHours.Text = tblTemp.Rows(0).Item("req_hours7") & ""
            ' Weekly total: a blank day counts as 0, and Val reads the leading numeric part of
            ' each entry. For example, 8 on each weekday with the weekend blank gives 40, and
            ' "7.5h" counts as 7.5.
            txtTotalHours.Text = Val(If(txtSunHours.Text.Trim = "", 0, txtSunHours.Text.Trim)) + Val(If(txtMonHours.Text.Trim = "", 0, txtMonHours.Text.Trim)) + Val(If(txtTueHours.Text.Trim = "", 0, txtTueHours.Text.Trim)) + Val(If(txtWedHours.Text.Trim = "", 0, txtWedHours.Text.Trim)) + Val(If(txtThuHours.Text.Trim = "", 0, txtThuHours.Text.Trim)) + Val(If(txtFriHours.Text.Trim = "", 0, txtFriHours.Text.Trim)) + Val(If(txtSatHours.Text.Trim = "", 0, txtSatHours.Text.Trim))
            txtDSESalary.Text = tblTemp.Rows(0).Item("dse_salary") & ""
            txtDPESalary.Text = tblTemp.Rows(0).Item("dpe_salary") & ""
            txtChargeRate.Text = tblTemp.Rows(0).Item("bill_rate") & ""
            txtCostRate.Text = tblTemp.Rows(0).Item("cost_rate") & ""
            ' A DBNull flag is shown as unchecked. A non-null value is assigned to the checkbox
            ' through implicit conversion.
            If Not tblTemp.Rows(0).Item("is_hourly") Is DBNull.Value Then
                chkHourly.Checked = tblTemp.Rows(0).Item("is_hourly")
            Else
                chkHourly.Checked = False
            End If
            If Not tblTemp.Rows(0).Item("is_te_prefilled") Is DBNull.Value Then
                chkprefilledte.Checked = tblTemp.Rows(0).Item("is_te_prefilled")
            Else
                chkprefilledte.Checked = False
            End If
            If Not tblTemp.Rows(0).Item("overhead_tag") Is DBNull.Value Then
                chkOverhead.Checked = tblTemp.Rows(0).Item("overhead_tag")
            Else
                chkOverhead.Checked = False
            End If

            ' time_project_vl_format values 1 to 4 map to the Name, Number, Number-Name and
            ' Name-Number radios; DBNull is treated like 1. Any other value leaves the radios as
            ' they were. cmdSave_Click applies the reverse mapping.
            If tblTemp.Rows(0).Item("time_project_vl_format") Is DBNull.Value Then
                rdName.Checked = True
                rdNameNumber.Checked = False
                rdNumber.Checked = False
                rdNumberName.Checked = False
            ElseIf tblTemp.Rows(0).Item("time_project_vl_format") = 1 Then
                rdName.Checked = True
                rdNumber.Checked = False
                rdNumberName.Checked = False
                rdNameNumber.Checked = False
            ElseIf tblTemp.Rows(0).Item("time_project_vl_format") = 2 Then
                rdName.Checked = False
                rdNumber.Checked = True
                rdNumberName.Checked = False
                rdNameNumber.Checked = False
            ElseIf tblTemp.Rows(0).Item("time_project_vl_format") = 3 Then
                rdName.Checked = False
                rdNumber.Checked = False
                rdNumberName.Checked = True
                rdNameNumber.Checked = False
            ElseIf tblTemp.Rows(0).Item("time_project_vl_format") = 4 Then
                rdName.Checked = False
                rdNumber.Checked = False
                rdNumberName.Checked = False
                rdNameNumber.Checked = True
            End If
            ' The grid renders an empty cell as "&nbsp;", so cell 12 counts as linked only when it
            ' is neither blank nor that entity.
            If Not (gridUser.SelectedItem.Cells(12).Text.Trim = "" Or gridUser.SelectedItem.Cells(12).Text.Trim = "&nbsp;") Then
                hdnIsLinked.Value = True
            Else : hdnIsLinked.Value = False
            End If
        Else
            ' With no user_hr row, the hidden id is cleared, which makes cmdSave_Click insert a
            ' new row instead of updating one.
            txtUserHRID.Value = ""
        End If
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' Nothing is saved when no grid row is selected.
        If gridUser.SelectedItem Is Nothing Then
        Else
            Dim user_hr As user_hr
            Dim user_table As users
            Dim strSQL As String
            Session("UserTEPref") = Nothing

            ' The currency formatting is stripped before the values are parsed. If the grid was
            ' marked as changed, its edits are saved first and the flag is reset.
            AOCulture.gf_RemoveFormat(AOCulture.Format.Currency, txtDSESalary, txtDPESalary, txtChargeRate, txtCostRate)
            If CType(hdngridUserUpdated.Value, Boolean) = True Then
                pref_User_functions.gridUserUpdate(gridUser)
                hdngridUserUpdated.Value = False
            End If

            user_hr = New user_hr
            user_hr.time_expense_slip_date_option = ddDate.SelectedValue
            user_hr.time_expense_slip_proj_option = ddProject.SelectedValue
            user_hr.time_expense_slip_emp_option = ddEmployee.SelectedValue
            user_hr.time_expense_slip_type_option = ddType.SelectedValue

            ' Any non-numeric hour entry is stored as 0. The displayed total is recomputed with
            ' the same Val rule used in fp_fillControls.
            user_hr.req_hours1 = If(Not IsNumeric(txtSunHours.Text.Trim), 0, txtSunHours.Text.Trim)
            user_hr.req_hours2 = If(Not IsNumeric(txtMonHours.Text.Trim), 0, txtMonHours.Text.Trim)
            user_hr.req_hours3 = If(Not IsNumeric(txtTueHours.Text.Trim), 0, txtTueHours.Text.Trim)
            user_hr.req_hours4 = If(Not IsNumeric(txtWedHours.Text.Trim), 0, txtWedHours.Text.Trim)
            user_hr.req_hours5 = If(Not IsNumeric(txtThuHours.Text.Trim), 0, txtThuHours.Text.Trim)
            user_hr.req_hours6 = If(Not IsNumeric(txtFriHours.Text.Trim), 0, txtFriHours.Text.Trim)
            user_hr.req_hours7 = If(Not IsNumeric(txtSatHours.Text.Trim), 0, txtSatHours.Text.Trim)
            txtTotalHours.Text = Val(If(txtSunHours.Text.Trim = "", 0, txtSunHours.Text.Trim)) + Val(If(txtMonHours.Text.Trim = "", 0, txtMonHours.Text.Trim)) + Val(If(txtTueHours.Text.Trim = "", 0, txtTueHours.Text.Trim)) + Val(If(txtWedHours.Text.Trim = "", 0, txtWedHours.Text.Trim)) + Val(If(txtThuHours.Text.Trim = "", 0, txtThuHours.Text.Trim)) + Val(If(txtFriHours.Text.Trim = "", 0, txtFriHours.Text.Trim)) + Val(If(txtSatHours.Text.Trim = "", 0, txtSatHours.Text.Trim))

            With user_hr
                .dse_salary = 0
                .dpe_salary = 0
                .bill_rate = 0
                .cost_rate = 0
            End With


            ' TryParse stores 0 when the text does not parse, so invalid amounts are saved as 0.
            Decimal.TryParse(txtDSESalary.Text, user_hr.dse_salary)
            Decimal.TryParse(txtDPESalary.Text, user_hr.dpe_salary)
            If txtChargeRate.Text.Trim = String.Empty Then
                user_hr.bill_rate = 0
            Else
                Decimal.TryParse(txtChargeRate.Text, user_hr.bill_rate)
            End If
            If txtCostRate.Text.Trim = String.Empty Then
                user_hr.cost_rate = 0
            Else
                Decimal.TryParse(txtCostRate.Text, user_hr.cost_rate)
            End If
            ' A checked box is True, which is -1 in VB, so negating it stores 1, and unchecked
            ' stores 0. The "BASIC" flavor always stores 0 for the prefilled option.
            user_hr.is_hourly = -chkHourly.Checked
            user_hr.is_te_prefilled = -chkprefilledte.Checked
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                user_hr.is_te_prefilled = 0
            End If
            user_hr.overhead_tag = -chkOverhead.Checked
            ' Checks whether the user_hr id held in txtUserHRID still exists. An empty result
            ' inserts a new row with a fresh Guid, using the selected row's user id and the
            ' session client id. Otherwise the row found is updated by its id.
            strSQL = "SELECT user_hr_id FROM user_hr WHERE user_hr_id = '" & Replace(txtUserHRID.Value, "'", "''") & "';"
            strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

            If strSQL = "" Then
                user_hr.user_id = System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text)
                user_hr.ol_client_id = Session("gs_ol_client")
                user_hr.user_hr_id = System.Guid.NewGuid
                user_hr.Insert_user_hr()
            Else
                user_hr.Update_user_hr(System.Guid.Parse(strSQL))
            End If

            ' The project list format is written to user_table. If no radio is checked, the format
            ' is left unset. The controls are then reloaded, so they show the values as they were
            ' stored.
            user_table = New users
            If rdName.Checked = True Then
                user_table.time_project_vl_format = 1
            ElseIf rdNumber.Checked = True Then
                user_table.time_project_vl_format = 2
            ElseIf rdNumberName.Checked = True Then
                user_table.time_project_vl_format = 3
            ElseIf rdNameNumber.Checked = True Then
                user_table.time_project_vl_format = 4
            End If
            user_table.Update_users(System.Guid.Parse(gridUser.SelectedItem.Cells(0).Text))
            fp_fillControls(gridUser.SelectedItem.Cells(0).Text)

            ' A client-side confirmation message is shown once the page loads.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The save logic is reused with Nothing arguments, and the same confirmation script is
        ' registered again.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub fp_MakeOnlineUser()
        ' hdnUserDetailsOnline carries four '^'-separated fields. The user id stored in session by
        ' fp_gridRowSelect is also passed. The helper's returned text is shown as an alert, and
        ' the grid is then rebound.
        Dim availableSlots As String = pref_User_functions.gf_MakeOnlineUser(hdnUserDetailsOnline.Value.Split("^")(0), hdnUserDetailsOnline.Value.Split("^")(1), hdnUserDetailsOnline.Value.Split("^")(2), hdnUserDetailsOnline.Value.Split("^")(3), Session("gridUser_SelectedUserID"))
        Alert.Show(availableSlots)
        bindGridUser()

    End Sub

    ''' <summary>
    ''' Finds the user's contact id, then reads the first and last name from the contact's address
    ''' where tab_number is 1, along with the description of one fixed communication type. If there
    ''' is no contact or no matching row, the three text boxes keep their previous values.
    ''' </summary>
    Private Sub fp_fillOnlineControls(ByVal pUserID As String)
        Dim tblTemp As DataTable
        Dim strSQL, contactId As String

        strSQL = "SELECT contact_id FROM user_table WHERE user_id = '" & Replace(pUserID, "'", "''") & "';"
        contactId = ""
        contactId = mdlData.gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
        If contactId <> "" Then
            strSQL = "SELECT A.first_name AS firstName, A.last_name AS lastName, description FROM contact C INNER JOIN address A ON C.contact_id = A.contact_id " & _
                    " INNER JOIN communications COM ON A.address_id = COM.address_id WHERE tab_number = 1 AND C.contact_id='" & Replace(contactId, "'", "''") & "' AND communication_type_id = '00000002-0000-0000-0000-000000000000';"
            tblTemp = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
            If Not tblTemp Is Nothing AndAlso tblTemp.Rows.Count > 0 Then
                txtFirstName.Text = tblTemp.Rows(0).Item("firstName").ToString
                txtLastName.Text = tblTemp.Rows(0).Item("lastName").ToString
                txtEmail.Text = tblTemp.Rows(0).Item("description").ToString
            End If
        End If

    End Sub
End Class
