' Lets a user manage the security workgroups of the current client and choose which reports each
' workgroup may run. On first load the report category list is filled, the workgroup grid is
' bound, and the first workgroup is selected so that its reports for the chosen category are
' shown. Later events rebind the grids from the database. ViewState "OrderBy" carries the sort
' order between the sort handler and bindGridGroup, and lsAddedRecord carries a new group's ID
' through data binding so that its row can be selected. Saving writes changed report checkboxes
' and edited workgroup rows back through the security_group and report objects.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class WorkGroupReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds a new group's ID as text just before the grid is rebound, then that row's item index
    ''' once ItemDataBound finds it, and is cleared after the add handler finishes.
    ''' </summary>
    Dim lsAddedRecord As String

#Region " "

#End Region 'Region " " 

#Region " "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID does not match the current session ID gets the timeout
        ' message, and Response.End stops the page before anything is bound.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' The category list must be bound before bindReportGrid, because the report query
            ' filters on ddType's selected value.
            fp_fillDropDown()
            bindGridGroup()
            If gridGroup.Items.Count > 0 Then
                gridGroup.SelectedIndex = 0
                bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
            End If
        End If
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Reports:WorkGroupReports", "")
        End If
    End Sub

#End Region 'Region " "

#Region " "

    ''' <summary>
    ''' Binds the workgroups of the session's client, and USG_ID tells whether any non-deleted user
    ''' of that client is in each group.
    ''' </summary>
    Protected Sub bindGridGroup()
        Dim SQL As String

        SQL = "SELECT security_group.[security_group_id], [name], [is_default], UT.[security_group_id] AS USG_ID "
        SQL &= "FROM security_group "
        SQL &= "LEFT JOIN (SELECT DISTINCT security_group_id FROM [user_table] WHERE (is_deleted IS NULL OR is_deleted = 0) AND ol_client_id = " & Session("gs_ol_client") & ") UT "
        SQL &= "ON UT.security_group_id = security_group.security_group_id "
        SQL &= "WHERE security_group.ol_client_id = " & Session("gs_ol_client") & " "
        ' Uses the order stored by gridGroup_SortCommand, and falls back to "name ASC" when none
        ' is stored yet.
        SQL &= "ORDER BY " & If(Me.ViewState("OrderBy") & "" <> "", CStr(Me.ViewState("OrderBy")), "name ASC") & ";"

        Me.gridGroup.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQL)
        Me.gridGroup.DataBind()

    End Sub
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds the report permission rows of one workgroup, limited to the report category selected
    ''' in ddType, and captions them with the selected group's name.
    ''' </summary>
    Protected Sub bindReportGrid(Optional ByVal pGroupID As String = "")
        Dim SQL As String

        SQL = "SELECT a.security_group_report_id, a.is_allowed, a.report_id, b.name FROM security_group_report a, report b "
        SQL &= "WHERE a.report_id = b.report_id "

        SQL &= "AND b.report_category_id = '" & Replace(Me.ddType.SelectedItem.Value, "'", "''") & "' "
        SQL &= "AND a.security_group_id = '" & Replace(pGroupID, "'", "''") & "' "

        If HttpContext.Current.Session("mode") = "HOST" Then
            ' In HOST mode, Avery label reports and "Labels and Envelopes" are left out of the
            ' list.
            SQL &= "AND b.name NOT LIKE 'Avery%' AND b.name <> 'Labels and Envelopes'"
        End If

        SQL &= "ORDER BY name ASC;"

        Me.gridReport.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQL)
        gridReport.DataBind()

        ' Reads the name from the selected row's text box, so callers must set a selected item
        ' first.
        lblPrivileges.Text = "Reports: " & CType(gridGroup.SelectedItem.FindControl("txtname"), TextBox).Text

    End Sub
    Protected Sub fp_fillDropDown()
        Dim lsSQL As String

        lsSQL = "Select [report_category_id], [name] FROM [report_category];"
        ddType.DataTextField = "name"
        ddType.DataValueField = "report_category_id"
        ddType.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
        ddType.DataBind()

    End Sub

#End Region 'Region " " 

#Region " "
    Private Sub ddType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        ' With no workgroup selected there is no group whose reports can be shown, so nothing is
        ' rebound.
        If Me.gridGroup.SelectedIndex = -1 Then Exit Sub

        bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)

    End Sub

    Private Sub gridGroup_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGroup.DeleteCommand
        With e
            Dim lo_SG As New security_group()

            Dim lo_SG_P As New security_group_privilege
            Dim lo_SG_R As New security_group_report

            ' The group's report and privilege rows are removed only when deleting the group
            ' itself reports success, and then the first remaining group is selected.
            If lo_SG.Delete_security_group(Guid.Parse(.Item.Cells(0).Text)) Then
                lo_SG_R.Delete_security_group_report_by_group_id(Guid.Parse(.Item.Cells(0).Text))
                lo_SG_P.Delete_security_group_privilege_by_group_id(Guid.Parse(.Item.Cells(0).Text))
                bindGridGroup()

                If gridGroup.Items.Count > 0 Then
                    gridGroup.SelectedIndex = 0
                    bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)
                End If

            End If
        End With

    End Sub

    Private Sub gridGroup_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGroup.ItemCommand
    End Sub

    ''' <summary>
    ''' Creates a new, unnamed workgroup with every report and every privilege denied, then selects
    ''' its row and focuses its name box.
    ''' </summary>
    Private Sub btnAddRecord_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Saves pending edits first, and passes True so that the success message is not shown.
        lnkSave_Click(lnkSave, New System.EventArgs, True)
        Dim SQL As String
        Dim loD_T As DataTable
        Dim loD_R As DataRow

        Dim loD_T2 As DataTable
        Dim loD_R2 As DataRow

        Dim lo_NewID As New Guid

        Dim lo_SG As New security_group

        Dim lo_SG_P As New security_group_privilege
        Dim lo_SG_R As New security_group_report

        lo_NewID = System.Guid.NewGuid

        lo_SG.security_group_id = lo_NewID

        lo_SG.sort_order = 0
        lo_SG.ol_client_id = Session("gs_ol_client")
        lo_SG.is_default = 0

        lo_SG.name = ""
        lo_SG.shuffle = 0

        lo_SG.Insert_security_group()


        SQL = ""
        ' Each report whose IsCustom is not 2 gets a row for the new group with is_allowed 0. The
        ' same object is reused, with a new row ID each pass.
        SQL = "SELECT report_id FROM report WHERE ISNULL(IsCustom,0) <> 2;"
        loD_T = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQL)

        For Each loD_R In loD_T.Rows
            lo_SG_R.security_group_report_id = System.Guid.NewGuid

            lo_SG_R.security_group_id = lo_NewID

            lo_SG_R.ol_client_id = Session("gs_ol_client")
            lo_SG_R.report_id = loD_R("report_id")
            lo_SG_R.is_allowed = 0

            lo_SG_R.Insert_security_group_report()
        Next


        SQL = ""
        ' Each security privilege likewise gets a denied row for the new group.
        SQL = "SELECT security_privilege_id FROM security_privilege;"
        loD_T2 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), SQL)

        For Each loD_R2 In loD_T2.Rows
            lo_SG_P.security_group_privilege_id = System.Guid.NewGuid

            lo_SG_P.security_group_id = lo_NewID

            lo_SG_P.ol_client_id = Session("gs_ol_client")
            lo_SG_P.security_privilege_id = loD_R2("security_privilege_id")
            lo_SG_P.is_allowed = 0

            lo_SG_P.Insert_security_group_privilege()
        Next

        ' Set before rebinding so that gridGroup_ItemDataBound can swap the ID for the matching
        ' row's index.
        lsAddedRecord = lo_SG.security_group_id.ToString

        bindGridGroup()
        If gridGroup.Items.Count > 0 Then
            ' If binding found the new row, lsAddedRecord is now its index, for example "3", and
            ' that row is selected. If it still holds the GUID text, IsNumeric fails and row 0 is
            ' selected instead.
            gridGroup.SelectedIndex = If(IsNumeric(lsAddedRecord) = True, lsAddedRecord, 0)
            bindReportGrid(gridGroup.SelectedItem.Cells(0).Text)

            gridGroup.SelectedItem.FindControl("txtname").Focus()
        End If

        lsAddedRecord = ""

    End Sub

    Private Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        With e

            ' Header, footer and other row types are skipped, because only data rows have these
            ' controls.
            If .Item.ItemType = ListItemType.Item Or .Item.ItemType = ListItemType.AlternatingItem Or .Item.ItemType = ListItemType.SelectedItem Then

                ' Cell 6 is USG_ID from the left join. It is blank or "&nbsp;" only when no
                ' non-deleted user of this client belongs to the group. Otherwise the delete click
                ' shows an alert and returns false, so no postback happens.
                If .Item.Cells(6).Text <> "" And .Item.Cells(6).Text <> "&nbsp;" Then
                    CType(.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: alert('This workgroup is in use.\nYou need to assign users from this workgroup to other workgroup before attempting to delete this workgroup.'); return false;")
                Else
                    CType(.Item.FindControl("lnkDelete"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this item?');")
                End If

                'TO run client script for row changes
                .Item.Cells(3).Attributes.Add("onclick", "fpSetRowChangedState(this)")
                ' Editing the name marks the row as changed, which fp_Save_security_report checks
                ' for through hdnRowChanged.
                CType(.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
                If lsAddedRecord & "" <> "" Then
                    If lsAddedRecord = .Item.Cells(0).Text Then
                        ' Replaces the new group's ID with this row's index, as btnAddRecord_Click
                        ' expects after bindGridGroup.
                        lsAddedRecord = .Item.ItemIndex
                    End If

                End If

            End If

        End With


    End Sub

    Private Sub gridGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridGroup.SelectedIndexChanged
        Dim lsGroupID As String
        lsGroupID = gridGroup.SelectedItem.Cells(0).Text

        bindReportGrid(lsGroupID)

    End Sub

    Private Sub WorkGroupSecurity_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    ''' <summary>
    ''' Clicking the same column again toggles its direction, while a new column starts ascending.
    ''' For example, two clicks on "name" give "name ASC" and then "name DESC".
    ''' </summary>
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression.ToString & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGridGroup()
    End Sub
#End Region

    ''' <summary>
    ''' Writes report checkboxes whose state differs from the stored value, then saves the workgroup
    ''' rows that client script flagged as changed.
    ''' </summary>
    Protected Sub fp_Save_security_report()
        Dim lo_SG As security_group
        Dim lo_SG_R As New security_group_report
        Dim lo_US_R As New user_security_report
        Dim li_Row As Integer

        For li_Row = 0 To gridReport.Items.Count - 1
            ' A checked box gives CInt(True) = -1, and -1 * -1 = 1, so "1" or "0" is compared with
            ' the stored text in Cells(1). Only rows that differ are written.
            If (gridReport.Items(li_Row).Cells(1).Text & "") <> CStr(CInt(CType(gridReport.Items(li_Row).FindControl("chkAllowed"), CheckBox).Checked) * -1) Then
                ' The same allowed value is written to the group's report row and, below, to the
                ' matching report of that group's users.
                lo_SG_R.is_allowed = If(CType(gridReport.Items(li_Row).FindControl("chkAllowed"), CheckBox).Checked, 1, 0)
                lo_SG_R.Update_security_group_report(Guid.Parse(gridReport.Items(li_Row).Cells(0).Text))

                lo_US_R.is_allowed = If(CType(gridReport.Items(li_Row).FindControl("chkAllowed"), CheckBox).Checked, 1, 0)
                lo_US_R.is_custom = 0
                ' The report (Cells(3)) for the users of the selected workgroup. User permissions set
                ' from here are marked not custom.
                lo_US_R.Update_by_security_report_id(Guid.Parse(gridReport.Items(li_Row).Cells(3).Text), Guid.Parse(gridGroup.SelectedItem.Cells(0).Text))

            End If
        Next

        lo_SG = New security_group
        For li_Row = 0 To gridGroup.Items.Count - 1
            ' Rows not flagged "RowChanged" by fpSetRowChangedState are skipped, so unchanged
            ' groups are not written.
            If (CType(gridGroup.Items(li_Row).FindControl("hdnRowChanged"), HiddenField).Value & "") <> "RowChanged" Then Continue For

            ' Clears the flag so that a later save in the same page does not write the row again.
            CType(gridGroup.Items(li_Row).FindControl("hdnRowChanged"), HiddenField).Value = ""

            lo_SG.name = CType(gridGroup.Items(li_Row).FindControl("txtname"), TextBox).Text
            lo_SG.is_default = If(CType(gridGroup.Items(li_Row).FindControl("chkDefault"), CheckBox).Checked = True, 1, 0)
            ' Called before each changed row is updated with its name and default flag.
            lo_SG.Reset_Default_Field_security_group()
            lo_SG.Update_security_group(Guid.Parse(gridGroup.Items(li_Row).Cells(0).Text))
        Next
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save_security_report()
    End Sub

    ''' <summary>
    ''' pFromCode is True only when btnAddRecord_Click calls this, and then the confirmation script
    ''' is not registered.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click
        fp_Save_security_report()

        If pFromCode = False Then
            ' Registers a startup script through ScriptManager, so the message is shown after the
            ' page or partial postback renders.
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: " & "gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub
End Class
