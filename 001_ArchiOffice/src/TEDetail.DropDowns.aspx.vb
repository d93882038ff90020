' Fills the dropdowns of a time-and-expense detail page and reacts when they change. The two
' employee lists show active, non-deleted users, narrowed to the session user unless the security
' checks grant view_all and view_hours_all. Projects are filtered by the employee chosen in
' ddEmployee, so fp_FillEmployeeDD has to run before fp_FillProjectDD. Both choices are carried
' across requests in the session keys DVEMP and DVPRJ, and the Emp and TEID query values preset
' the employee and the grid row to show. At prerender the page derives a status label from the
' slip image URL and sets panels from the loaded time-expense object.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web.HttpServerUtility
Imports System.Web.HttpContext
Imports System.Web

Partial Public Class TEDetail
    Inherits System.Web.UI.Page
#Region "Dim Higher Classes"
#End Region

#Region "Routines"
    ''' <summary>
    ''' Binds ddlteemployee and ddEmployee from two separate queries, so the two lists can differ in
    ''' content and in their preset selection.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        Try
            Dim dtEmployee As DataTable
            Dim strSelect As String
            dtEmployee = New DataTable

            ' gf_GetTEEmployees applies a stricter test that also requires edit_all, so
            ' ddlteemployee may hold only the current user even when ddEmployee lists everyone.
            dtEmployee = gf_GetTEEmployees(Session("gs_user_id").ToString)

            ddlteemployee.DataSource = dtEmployee
            ddlteemployee.DataTextField = "User_Logon"
            ddlteemployee.DataValueField = "User_ID"
            ddlteemployee.DataBind()
            ' When both permissions hold, a blank item whose value is Guid.Empty goes first to
            ' mean no particular employee; fp_FillProjectDD treats that value as no filter.
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") AndAlso LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                ddlteemployee.SelectedIndex = -1
                ddlteemployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            Else
                ddlteemployee.SelectedIndex = -1
                ddlteemployee.SelectedIndex = 0
            End If
            ' With no Emp parameter, index 1 is the first real user after the blank item; Math.Min
            ' drops it to 0 for a one-item list, e.g. a single restricted user gives Count - 1 =
            ' 0.
            If Request.QueryString("Emp") = "" Then
                ddlteemployee.SelectedIndex = Math.Min(1, ddlteemployee.Items.Count - 1)
            Else
                ' Setting SelectedValue to a value that is not in the list throws, and the Catch
                ' then ends the method before ddEmployee is filled.
                ddlteemployee.SelectedValue = Request.QueryString("Emp")
            End If


            ' Same two-permission test as for ddlteemployee, without edit_all, choosing the query
            ' for ddEmployee.
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") AndAlso LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                strSelect = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon ;  "
            Else
                strSelect = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where user_id='" + Session("gs_user_id").ToString + "' and (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon;"
            End If
            ' Reuses the connection kept in the session under cnGlobal instead of opening one
            ' here.
            Dim _sqlConnection As SqlConnection = CType(Session("cnGlobal"), SqlConnection)
            dtEmployee = gf_GetDataTable2(_sqlConnection, strSelect)

            ddEmployee.DataSource = dtEmployee
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") AndAlso LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then
                ddEmployee.SelectedIndex = -1
                ddEmployee.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
            Else
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0
            End If
            If Request.QueryString("Emp") = "" Then
                ' Without an Emp parameter the logged-in user is preselected, unlike
                ' ddlteemployee, which takes the first listed user.
                ddEmployee.SelectedValue = Session("gs_user_id").ToString
            Else
                ddEmployee.SelectedValue = Request.QueryString("Emp")
            End If
            'load drilldown in case it contains same values
            If Not Session("DVEMP") Is Nothing Then
                ' A value saved in DVEMP by an earlier fill overrides both the query string and
                ' the default; clearing first avoids two selected items. If that user is no longer
                ' listed, FindByValue returns Nothing and the Catch takes over.
                ddEmployee.SelectedIndex = -1
                ddEmployee.Items.FindByValue(CType(Session("DVEMP"), String)).Selected = True
            Else
                ' The first fill stores the chosen employee so later fills restore it.
                Session("DVEMP") = ddEmployee.SelectedValue
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shared, so it can be called without a page instance; returns Nothing when the query throws.
    ''' Single quotes in the user id are doubled before it is placed in the SQL text.
    ''' </summary>
    Public Shared Function gf_GetTEEmployees(ByVal loginuser As String) As DataTable
        Try
            Dim strSelect As String

            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") AndAlso LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") AndAlso LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "edit_all") Then
                strSelect = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' order by User_Logon ;"
            Else
                strSelect = "SELECT clc_user_name as User_Logon,User_ID,Initials FROM User_Table where (is_deleted is null or is_deleted =0) and rtrim(Ltrim(upper(status)))='ACTIVE' and user_id='" + loginuser.Replace("'", "''") + "' order by User_Logon ;"
            End If
            Return TypeHelper.gf_GetDataTable(strSelect)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' For each data row, colours div_Hrs from the BackColor column and remembers the DataItemIndex
    ''' of the row whose TEID matches the TEID query value; only the first match is kept because the
    ''' hidden field is written only while empty.
    ''' </summary>
    Private Sub gridDetails_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridDetails.RowDataBound
        Dim divHrs As HtmlGenericControl

        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                divHrs = CType(e.Row.FindControl("div_Hrs"), HtmlGenericControl)
                divHrs.Style.Add("background-color", e.Row.DataItem("BackColor"))

                If Request.QueryString("TEID") <> "" Then
                    If e.Row.DataItem("TEID").ToString() = Request.QueryString("TEID") AndAlso HiddenIndexWanted.Value = "" Then
                        HiddenIndexWanted.Value = e.Row.DataItemIndex
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless the product flavour is ENTERPRISE, leaving ddProject as it was.
    ''' </summary>
    Private Sub fp_FillProjectDD()
        Try
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper <> "ENTERPRISE" Then
                Exit Sub
            End If

            Dim strSelect As String
            Dim dtProject As New DataTable
            Dim lstItem As ListItem

            strSelect = "SELECT distinct project_name,Project.Project_ID From Project INNER JOIN Project_Member ON Project.Project_ID=Project_Member.Project_ID "

            ' Filters by member only for a real employee; an empty or Guid.Empty value lists every
            ' project with any member, and DISTINCT removes the repeats the join produces for
            ' projects with several members.
            If ddEmployee.SelectedValue <> "" AndAlso ddEmployee.SelectedValue <> Guid.Empty.ToString Then
                strSelect += "WHERE Project_Member.user_id='" & ddEmployee.SelectedValue.Replace("'", "''") & "'"
            End If
            strSelect += " order by project_name"
            Dim _sqlConnection As SqlConnection = CType(Session("cnGlobal"), SqlConnection)
            dtProject = gf_GetDataTable2(_sqlConnection, strSelect)

            ddProject.DataSource = dtProject
            ddProject.DataTextField = "project_name"
            ddProject.DataValueField = "Project_ID"
            ddProject.DataBind()
            ' A leading blank item lets the user leave the project unchosen.
            lstItem = New ListItem("", "")
            ddProject.Items.Insert(0, lstItem)
            ' DVPRJ keeps the project choice across fills, in the same way DVEMP does for the
            ' employee.
            If Not Session("DVPRJ") Is Nothing Then
                ddProject.SelectedIndex = -1
                ddProject.Items.FindByValue(CType(Session("DVPRJ"), String)).Selected = True
            Else
                Session("DVPRJ") = ddProject.SelectedValue
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fixed list with values 1 Employee and 2 Fixed Rate; there is no blank item, so Employee is
    ''' selected by default.
    ''' </summary>
    Private Sub fp_FillRateTypeDD()
        Try
            Dim drRateTypeRow As DataRow
            Dim dtRateType As New DataTable

            dtRateType.Columns.Add("ID")
            dtRateType.Columns.Add("Rate_Type")

            drRateTypeRow = dtRateType.NewRow
            drRateTypeRow(0) = 1
            drRateTypeRow(1) = "Employee"
            dtRateType.Rows.Add(drRateTypeRow)

            drRateTypeRow = dtRateType.NewRow
            drRateTypeRow(0) = 2
            drRateTypeRow(1) = "Fixed Rate"
            dtRateType.Rows.Add(drRateTypeRow)

            ddRateType.DataSource = dtRateType
            ddRateType.DataTextField = "Rate_Type"
            ddRateType.DataValueField = "ID"
            ddRateType.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fixed list with values 1 Charge, 0 No Charge and -1 Hold; Charge comes first and is
    ''' therefore the default.
    ''' </summary>
    Private Sub fp_FillChargeTypeDD()
        Try
            Dim drChargeTypeRow As DataRow
            Dim dtChargeType As New DataTable

            dtChargeType.Columns.Add("ID")
            dtChargeType.Columns.Add("Charge_Type")

            drChargeTypeRow = dtChargeType.NewRow
            drChargeTypeRow(0) = 1
            drChargeTypeRow(1) = "Charge"
            dtChargeType.Rows.Add(drChargeTypeRow)

            drChargeTypeRow = dtChargeType.NewRow
            drChargeTypeRow(0) = 0
            drChargeTypeRow(1) = "No Charge"
            dtChargeType.Rows.Add(drChargeTypeRow)

            drChargeTypeRow = dtChargeType.NewRow
            drChargeTypeRow(0) = -1
            drChargeTypeRow(1) = "Hold"
            dtChargeType.Rows.Add(drChargeTypeRow)

            ddChargeStatus.DataSource = dtChargeType
            ddChargeStatus.DataTextField = "Charge_Type"
            ddChargeStatus.DataValueField = "ID"
            ddChargeStatus.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the role choices from one value list in value_lists_values, sorted by description,
    ''' with a blank item first.
    ''' </summary>
    Private Sub fp_FillRolesDD()
        Try
            Dim strSelect As String
            Dim dtExpenseType As New DataTable

            strSelect = "SELECT vl_values_id, description From value_lists_values WHERE vl_id=4 order by description;"

            Dim _sqlConnection As SqlConnection = CType(Session("cnGlobal"), SqlConnection)
            dtExpenseType = gf_GetDataTable2(_sqlConnection, strSelect)

            ddRole.DataSource = dtExpenseType
            ddRole.DataTextField = "description"
            ddRole.DataValueField = "vl_values_id"
            ddRole.DataBind()
            ddRole.Items.Insert(0, New ListItem("", ""))
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lists expense account codes for the client id held in gs_ol_client; account_type is compared
    ''' upper-cased, so any casing matches.
    ''' </summary>
    Private Sub fp_FillddExpenseTypeDD()
        Try
            Dim strSelect As String
            Dim dtExpenseType As New DataTable

            strSelect = "SELECT name,account_code_id AS ID From account_code  WHERE upper(account_type) = 'EXPENSE' AND ol_client_id = " & Session("gs_ol_client") & " order by name ASC;;"

            Dim _sqlConnection As SqlConnection = CType(Session("cnGlobal"), SqlConnection)
            dtExpenseType = gf_GetDataTable2(_sqlConnection, strSelect)

            ddExpenseType.DataSource = dtExpenseType
            ddExpenseType.DataTextField = "name"
            ddExpenseType.DataValueField = "ID"
            ddExpenseType.DataBind()
            ddExpenseType.Items.Insert(0, New ListItem("", ""))
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Button"

    ''' <summary>
    ''' Sets the entry type and status label, and enables or locks controls, just before the page
    ''' renders.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            If _istime Then
                HiddenEntryType.Value = "TIME"
            Else
                HiddenEntryType.Value = "EXPENSE"
            End If

            imgSlipstatus.ImageUrl = imgSlipstatus.ImageUrl.Replace("media:///", "../AO_Images/")
            ' The status comes from a substring of the upper-cased URL, e.g.
            ' ../AO_Images/slip_billed.png contains SLIP_BILLED and gives Billed; a URL matching
            ' none of the cases leaves the label unchanged.
            If String.IsNullOrEmpty(imgSlipstatus.ImageUrl) Then
                lblTEStatus.Text = "Incomplete"
            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_COMPLETE") Then
                lblTEStatus.Text = "complete"
            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_INCOMPLETE") Then
                lblTEStatus.Text = "Incomplete"
            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_DRAFT") Then
                lblTEStatus.Text = "Draft"
            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_BILLED") Then
                lblTEStatus.Text = "Billed"
            ElseIf imgSlipstatus.ImageUrl.ToUpper.Contains("SLIP_APPROVED") Then
                lblTEStatus.Text = "Approved"
            End If
            Label1.Focus()

            If Not _timeexpenseObj Is Nothing Then
                ' The approval panel opens only for a saved slip whose project requires approval
                ' and whose completion image is not the incomplete one.
                If Not String.IsNullOrEmpty(_timeexpenseObj.completion_image) AndAlso _timeexpenseObj.State <> BoState.New AndAlso _timeexpenseObj.clc_project_requires_approval = 1 AndAlso _timeexpenseObj.completion_image.ToUpper.Contains("SLIP_INCOMPLETE") = False Then
                    pnlApprovedcontrols.Visible = True
                    pnlApprovedcontrols.Enabled = True
                End If
                ' This check is case-sensitive, unlike the label tests above, so the image name
                ' has to be exactly slip_approved.png.
                If _timeexpenseObj.flag_approved = 1 AndAlso _timeexpenseObj.completion_image.Contains("slip_approved.png") Then
                    pnlTextFields.Attributes.Add("disabled", "disabled")
                Else
                    pnlTextFields.Attributes.Remove("disabled")
                End If
            End If
            If Not _timeexpenseObj Is Nothing AndAlso _timeexpenseObj.flag_approved = 1 Then
                lblApprovedBy.Visible = True
            Else
                lblApprovedBy.Visible = False
            End If

        Catch ex As Exception

        Finally
            ' Runs in Finally so it applies even when an earlier step throws. For BASIC, the task
            ' box is hidden, the times become editable, and the cost rate is locked once the label
            ' reads Draft, Billed or Approved.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                txttask.Visible = False
                txtStartTime.ReadOnly = False
                txtEndTime.ReadOnly = False
                If "Draft Billed Approved".Contains(lblTEStatus.Text) = True Then
                    txtusercostrate.Enabled = False
                End If
            End If
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Refills the projects for the new employee, then refills the grid and resets the entry
    ''' controls and hdnBufferState, and finally reapplies the preferred slip employee.
    ''' </summary>
    Private Sub ddEmployee_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmployee.SelectedIndexChanged
        Try
            fp_FillProjectDD()
            fp_FillTEGrid("ALL")
            fp_InitilizeControl()
            hdnBufferState.Value = "0"
            setUserName()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' When the user preference names a slip employee, the selection is cleared first. If that
    ''' employee is in ddlteemployee, it is selected and its text and value are copied into
    ''' txtEmpName and HiddenEmpName; otherwise nothing is left selected.
    ''' </summary>
    Private Sub setUserName()
        Dim uid As Guid = Guid.Empty
        Try
            Dim tl As TimeAndExpense.UserTESetting = TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False)
            If tl.time_expense_slip_emp <> Guid.Empty Then
                uid = TimeAndExpense.gf_GetUserPrefSetting(Me, Nothing, False).time_expense_slip_emp
                Me.ddlteemployee.SelectedIndex = -1
                If Me.ddlteemployee.Items.FindByValue(uid.ToString) IsNot Nothing Then
                    Me.ddlteemployee.Items.FindByValue(uid.ToString).Selected = True
                    Me.txtEmpName.Text = Me.ddlteemployee.SelectedItem.Text
                    Me.HiddenEmpName.Value = Me.ddlteemployee.SelectedValue
                    uid = System.Guid.Parse(Me.HiddenEmpName.Value.Trim)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same refresh as an employee change but keeps the project list; there is no Try here, so
    ''' errors from these calls propagate.
    ''' </summary>
    Private Sub ddProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProject.SelectedIndexChanged
        fp_FillTEGrid("ALL")
        fp_InitilizeControl()
        hdnBufferState.Value = "0"
        setUserName()
    End Sub

    ''' <summary>
    ''' Saves the current entry by calling fp_CreateUpdate_TimeExpense with False.
    ''' </summary>
    Private Sub cmdAddUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddUpdate.Click
        fp_CreateUpdate_TimeExpense(False)

    End Sub

End Class
