' A code-behind page for editing workgroups (security groups) and the privileges each one allows,
' scoped to the client id held in session. The group grid drives everything: its selected row's id
' (cell 0) picks which privilege rows load, filtered by the category dropdown. Adding a group
' first saves pending edits, then seeds one denied privilege row and one denied report row per
' existing privilege and report. Saving writes only privilege rows whose checkbox differs from the
' stored value, and only group rows that client script flagged as changed. Sort state lives in
' ViewState and feeds the ORDER BY on every rebind.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class WorkGroupSecurity
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Carries the new group's id from the add handler into ItemDataBound, which replaces it with
    ''' that row's index so the add handler can select the new row after rebinding.
    ''' </summary>
    Dim lsAddedRecord As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") holds the session id for a live login; any mismatch ends the response
        ' here, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        Else
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
        ' On first load the dropdown must be filled before the privilege grid binds, because
        ' bindPrivilegeGrid reads ddType.SelectedItem.
        If Not (IsPostBack) Then
            fp_fillDropDown()
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                ' Selecting a row first matters: bindPrivilegeGrid builds its label from
                ' gridGroup.SelectedItem and would fail with no selection.
                gridGroup.SelectedIndex = 0
                bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If
        'Page View Code starts
        If Not Page.IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Security:WorkGroupSecurity", "")
        End If
        'Page View Code ends
    End Sub

    Protected Sub bindGridGroup()
        ' The LEFT JOIN yields a non-null USG_ID only when at least one non-deleted user of this
        ' client belongs to the group, which marks the group as in use. The ORDER BY comes from
        ' ViewState("OrderBy") as set by the sort handler, falling back to "name ASC".
        Dim lsSQLQuery As String = "SELECT security_group.[security_group_id]," _
        & " [name]," _
        & " [is_default]," _
        & " UT.[security_group_id] AS USG_ID" _
        & " FROM security_group" _
        & " LEFT JOIN (SELECT DISTINCT security_group_id FROM [user_table]" _
        & " WHERE (is_deleted IS NULL OR is_deleted = 0)" _
        & " AND ol_client_id = " & Session("gs_ol_client") _
        & ") UT ON UT.security_group_id = security_group.security_group_id" _
        & " WHERE security_group.ol_client_id = " & Session("gs_ol_client") _
        & " ORDER BY " & If(CStr(ViewState("OrderBy") & "") <> "", CStr(ViewState("OrderBy")), "name ASC") & ";"
        gridGroup.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLQuery)
        gridGroup.DataBind()
    End Sub
    ''' <summary>
    ''' Returns False for DBNull or for any value CBool cannot convert; otherwise returns the value
    ''' as a Boolean, so "1" or True gives True.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) = True Then
                Return False
            Else
                Return CBool(objParam)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists the group's privileges within the category selected in ddType, sorted by name, then
    ''' shows the selected group's name from its textbox in the heading label.
    ''' </summary>
    Protected Sub bindPrivilegeGrid(Optional ByVal pGroupID As String = "")
        Dim lsSQLQuery As String = "SELECT a.security_group_privilege_id, a.is_allowed,a.security_privilege_id,b.name, a.security_group_id FROM security_group_privilege a, security_privilege b "
        lsSQLQuery += "WHERE a.security_privilege_id = b.security_privilege_id "
        lsSQLQuery += "AND b.security_privilege_category_id = '" & ddType.SelectedItem.Value.Replace("'", "''") & "' "
        lsSQLQuery += "AND a.security_group_id = '" & pGroupID.Replace("'", "''") & "' "
        ' In HOST mode, document-related and the accounting export privileges are left out,
        ' matching the Documents category hidden from the dropdown.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            lsSQLQuery += "AND name <> 'Docs - Create New Folder' AND name NOT LIKE '%document%' AND name <> 'Access Accounting Export / QuickBooks Sync' "
        End If
        lsSQLQuery += "ORDER BY name ASC ;"
        gridPrivilege.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLQuery)
        gridPrivilege.DataBind()
        lblPrivileges.Text = "Privileges: " & DirectCast(gridGroup.SelectedItem.FindControl("txtname"), TextBox).Text
    End Sub
    Protected Sub fp_fillDropDown()
        Dim lsSQLQuery As String = "Select [security_privilege_category_id], [name] FROM [security_privilege_category] "
        If Session("Mode") = "HOST" Then
            lsSQLQuery += " WHERE name <> 'Documents' "
        End If
        lsSQLQuery += " ORDER BY name ASC;"
        ddType.DataTextField = "name"
        ddType.DataValueField = "security_privilege_category_id"
        ddType.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLQuery)
        ddType.DataBind()
    End Sub

    Private Sub ddType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddType.SelectedIndexChanged
        ' With no group selected there is no id to filter by, so the grid is left as it was.
        If gridGroup.SelectedIndex = -1 Then
            Exit Sub
        End If
        bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
    End Sub

    Private Sub gridGroup_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridGroup.DeleteCommand
        Dim llSecurityGroup As New security_group
        Dim llSecurityGroupPrivilege As New security_group_privilege
        Dim llSecurityGroupReport As New security_group_report

        ' Privilege and report rows for the group are removed only when the group delete itself
        ' returns True; otherwise the grid is left unchanged.
        If llSecurityGroup.Delete_security_group(Guid.Parse(e.Item.Cells(0).Text)) Then
            llSecurityGroupPrivilege.Delete_security_group_privilege_by_group_id(Guid.Parse(e.Item.Cells(0).Text))
            llSecurityGroupReport.Delete_security_group_report_by_group_id(Guid.Parse(e.Item.Cells(0).Text))

            bindGridGroup()
            ' After the delete the first remaining group is selected again so the privilege grid
            ' has a group; with no groups left, it keeps its old rows.
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If

        End If
    End Sub
    Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending edits are saved first so rebinding below does not discard them; passing True
        ' suppresses the success message.
        lnkSave_Click(lnkSave, New System.EventArgs, True)
        Dim llSecurityGroup As New security_group
        Dim llSecurityGroupPrivilege As New security_group_privilege
        Dim llSecurityGroupReport As New security_group_report

        Dim llGUID As Guid
        llGUID = System.Guid.NewGuid

        llSecurityGroup.security_group_id = llGUID
        llSecurityGroup.sort_order = 0
        llSecurityGroup.ol_client_id = CType(Session("gs_ol_client"), Integer)
        llSecurityGroup.is_default = 0
        ' The new group starts with an empty name; focus is moved to its name textbox below so the
        ' user can type one.
        llSecurityGroup.name = ""
        llSecurityGroup.shuffle = 0

        llSecurityGroup.Insert_security_group()

        'Insert records into security_group_privilege table 
        'first fetch all security_privilege_id
        Dim lsSQLQuery As String = ""
        lsSQLQuery = "SELECT security_privilege_id FROM security_privilege;"
        Dim llSecurityPrivilegeDT As DataTable
        Dim llSecurityPrivilegeDR As DataRow
        llSecurityPrivilegeDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLQuery)
        ' Every row in security_privilege gets a denied entry for the new group, with no category
        ' or client filter on the read; the one object is reused, each field being set again
        ' before each insert.
        For Each llSecurityPrivilegeDR In llSecurityPrivilegeDT.Rows
            llSecurityGroupPrivilege.security_group_privilege_id = System.Guid.NewGuid()
            llSecurityGroupPrivilege.security_group_id = llGUID
            llSecurityGroupPrivilege.ol_client_id = CType(Session("gs_ol_client"), Integer)
            llSecurityGroupPrivilege.security_privilege_id = CType(llSecurityPrivilegeDR("security_privilege_id"), Guid)
            llSecurityGroupPrivilege.is_allowed = 0
            llSecurityGroupPrivilege.Insert_security_group_privilege()

        Next

        lsSQLQuery = ""
        lsSQLQuery = "SELECT report_id FROM report;"
        Dim llReportDT As DataTable
        Dim llReportDR As DataRow
        llReportDT = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLQuery)
        ' Reports are seeded the same way: one denied security_group_report row per report.
        For Each llReportDR In llReportDT.Rows
            llSecurityGroupReport.security_group_report_id = System.Guid.NewGuid()
            llSecurityGroupReport.security_group_id = llGUID
            llSecurityGroupReport.ol_client_id = CType(Session("gs_ol_client"), Integer)
            llSecurityGroupReport.report_id = CType(llReportDR("report_id"), Guid)
            llSecurityGroupReport.is_allowed = 0
            llSecurityGroupReport.Insert_security_group_report()
        Next

        lsAddedRecord = llSecurityGroup.security_group_id.ToString

        bindGridGroup()
        If gridGroup.Items.Count > 0 Then
            ' During the rebind ItemDataBound swaps the stored id for the matching row's index,
            ' for example "3" if the new group lands fourth by the current sort; if no row
            ' matched, the value is not numeric and row 0 is chosen.
            gridGroup.SelectedIndex = CInt(If(IsNumeric(lsAddedRecord), lsAddedRecord, CObj(0)))
            bindPrivilegeGrid(gridGroup.SelectedItem.Cells(0).Text)
            gridGroup.SelectedItem.FindControl("txtname").Focus()
        End If
        ' Cleared so later binds do not try to match the id again.
        lsAddedRecord = ""

    End Sub
    Private Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        Dim lsTooltip As String
        Dim clm As TableCell

        ' Every cell of every item, header included, gets a "Sort by" tooltip from its column's
        ' header text.
        For i As Integer = 0 To gridGroup.Columns.Count - 1
            lsTooltip = "Sort by " + gridGroup.Columns(i).HeaderText
            clm = e.Item.Cells(i)
            clm.ToolTip = lsTooltip
        Next
        'Bind Delete confirm with confiramtion 
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' A non-blank cell 6 means the group is in use, and deletion is blocked in the
            ' browser. DataGrid renders an empty bound value as "&nbsp;", so both forms count as
            ' blank.
            If e.Item.Cells(6).Text <> "" And e.Item.Cells(6).Text <> "&nbsp;" Then
                DirectCast(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: alert('This workgroup is in use.\nYou need to assign users from this workgroup to other workgroup before attempting to delete this workgroup.'); return false;")
            Else
                DirectCast(e.Item.FindControl("lnkDelete"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this item?');")
            End If
            ' Client script toggles the default checkbox and marks the row changed; the save
            ' routine later reads that mark from hdnRowChanged.
            DirectCast(e.Item.FindControl("chkDefault"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fnCheckUnCheck(this.id);fpSetRowChangedState(this);")
            DirectCast(e.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            'Focus record after add
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                ' The integer index is stored as a string, which the add handler then tests with
                ' IsNumeric.
                lsAddedRecord = e.Item.ItemIndex
            End If

        End If

    End Sub
    Private Sub gridGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridGroup.SelectedIndexChanged
        Dim sGroup As String = gridGroup.SelectedItem.Cells(0).Text
        bindPrivilegeGrid(sGroup)
    End Sub
    Private Sub WorkGroupSecurity_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand

        ' Clicking the same column again flips its direction; a new column always starts
        ' ascending. Example: name, name, then is_default gives "name ASC", "name DESC",
        ' "is_default ASC".
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGridGroup()
    End Sub

    Protected Sub fp_Save_security_group_privilege()

        Dim llSecurityGroupPrivilege As New security_group_privilege

        Dim llUserSecPriv As New user_security_privilege

        'Update user_security_privilege table
        For i As Integer = 0 To gridPrivilege.Items.Count - 1
            ' The right side works out to 1 when the box is checked and 0 when not: checked gives
            ' -1 times -1, which is 1. The row is written only when this differs from the number
            ' shown in cell 3.
            If CDbl(gridPrivilege.Items(i).Cells(3).Text & "") <> (-CDbl(If(DirectCast(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked = True, 1, 0)) * -CInt(1).ToString) Then
                llSecurityGroupPrivilege.is_allowed = If(DirectCast(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked = True, 1, 0)
                llSecurityGroupPrivilege.Update_security_group_privilege(Guid.Parse(gridPrivilege.Items(i).Cells(0).Text))

                llUserSecPriv.is_allowed = If(DirectCast(gridPrivilege.Items(i).FindControl("chkAllowed"), CheckBox).Checked = True, 1, 0)
                llUserSecPriv.is_custom = 0
                ' The same allowed value is pushed to user_security_privilege with is_custom 0,
                ' keyed by the ids in cells 5 and 4.
                llUserSecPriv.Update_user_security_privilege_by_security_privilege_id(Guid.Parse(gridPrivilege.Items(i).Cells(5).Text), Guid.Parse(gridPrivilege.Items(i).Cells(4).Text))
            End If

        Next
        Dim llSecurityGroup As New security_group

        For j As Integer = 0 To gridGroup.Items.Count - 1
            ' Rows whose hidden flag was not set to "RowChanged" by client script are skipped, so
            ' untouched groups are never written.
            If Not (DirectCast(gridGroup.Items(j).FindControl("hdnRowChanged"), HiddenField).Value & "" = "RowChanged") Then Continue For

            ' The flag is cleared before writing so a later save in the same page lifetime does
            ' not write the row again.
            DirectCast(gridGroup.Items(j).FindControl("hdnRowChanged"), HiddenField).Value = ""

            llSecurityGroup.name = DirectCast(gridGroup.Items(j).FindControl("txtname"), TextBox).Text
            llSecurityGroup.is_default = If(DirectCast(gridGroup.Items(j).FindControl("chkDefault"), CheckBox).Checked = True, 1, 0)
            ' Reset_Default_Field_security_group runs before each changed group is written.
            llSecurityGroup.Reset_Default_Field_security_group()
            llSecurityGroup.Update_security_group(Guid.Parse(gridGroup.Items(j).Cells(0).Text))
        Next

    End Sub
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        ' This save button shows no confirmation message, unlike lnkSave.
        fp_Save_security_group_privilege()
    End Sub
    ''' <summary>
    ''' The optional pFromCode lets code call this handler without the startup message; the add
    ''' handler passes True.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click
        fp_Save_security_group_privilege()
        If Not pFromCode Then
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub
End Class
