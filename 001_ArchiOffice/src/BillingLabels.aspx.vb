' Shows the billing labels for the category picked in a dropdown in a sortable grid and lets the
' user edit and save their text. Each rebind goes through bindGrid, which reads the category, the
' session's client id and the sort order kept in ViewState. Edited text boxes flag their row on
' the client, and saving writes only flagged rows, keyed by the id in the row's second cell.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class BillingLabels
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored session ID that differs from the current one counts as expired, and
        ' Response.End stops the request so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False 'Dont Display Page hences forth
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not (IsPostBack) Then
            ' This default order holds until a header click replaces it, and ViewState carries it
            ' across postbacks.
            ViewState("orderby") = "display_label ASC"
            bindGrid()
        End If
        If Not (IsPostBack) Then Call AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Labels:BillingLabels", "")
    End Sub

    Protected Sub ddCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddCategory.SelectedIndexChanged
        bindGrid()


    End Sub


    Private Sub gridLabels_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLabels.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            ' Tooltips are set only on the first three columns, so the grid must have at least
            ' three.
            For i As Integer = 0 To 2
                e.Item.Cells(i).ToolTip = "Sort by " & gridLabels.Columns(i).HeaderText
            Next
        ElseIf e.Item.ItemType = ListItemType.Item Or _
               e.Item.ItemType = ListItemType.AlternatingItem Or _
               e.Item.ItemType = ListItemType.SelectedItem Then
            ' The client handler marks the row so lnkSave_Click can skip rows that were not
            ' edited.
            CType(e.Item.FindControl("txtLabel"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
        End If
    End Sub

    Private Sub gridLabels_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLabels.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub fp_Sort(e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        ' The same column again flips the direction, and a new column starts ascending. The first
        ' click on display_label stays ascending because no last field is recorded yet.
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("orderby") = e.SortExpression & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGrid()

    End Sub
    Protected Sub bindGrid()
        Dim strSql As String = "Select [pref_bill_label_id], [paramvalue], [display_label] FROM [pref_bill_label] WHERE [rep_section] = '" & Replace(Me.ddCategory.SelectedValue, "'", "''") & "' "
        If Me.ddCategory.SelectedValue = "InvoiceSlips" Then
            ' For invoice slips, rows with this paramvalue are left out.
            strSql += " AND paramvalue <> 'internal do not display' "
        End If
        strSql += " AND ol_client_id = " & Session("gs_ol_client") & " ORDER BY " & ViewState("orderby") & ";"

        gridLabels.DataSource = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), strSql)
        gridLabels.DataBind()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        Dim prefLabel As New pref_bill_label

        For i As Integer = 0 To gridLabels.Items.Count - 1
            ' Appending an empty string turns a missing value into an empty one, so unflagged rows
            ' are skipped.
            If (CStr(CType(gridLabels.Items(i).FindControl("hdnRowChanged"), HiddenField).Value) & "") <> "RowChanged" Then Continue For

            CType(gridLabels.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
            ' One object is reused for every row, and only paramvalue is set before each update.
            prefLabel.paramvalue = CStr(CType(gridLabels.Items(i).FindControl("txtLabel"), TextBox).Text)

            Dim guidId As Guid
            ' Rows whose second cell does not parse as a GUID are not saved.
            If Guid.TryParse(gridLabels.Items(i).Cells(1).Text, guidId) Then
                prefLabel.Update_pref_bill_label(guidId)
            End If
        Next

        ' Rebinding reloads the stored values into the grid.
        bindGrid()
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub
End Class
