' Maintains the descriptions of one value list, the one picked in ddList, through an editable
' DataGrid on an ASP.NET page that adds, edits, deletes and sorts its rows. bindGrid is the single
' read path, querying by the selected list and the sort clause kept in ViewState("orderby"), and
' every change handler ends by calling it. Edited rows are marked on the client through a hidden
' field, and lnkSave_Click writes only those rows. Adding a row first saves pending edits, then
' uses lsAddedRecord across the rebind to find and focus the new row.
Imports Microsoft.VisualBasic
Imports LorleNia.Security
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports Jayrock.Json

Partial Public Class ProjectRoles
    Inherits System.Web.UI.Page
    Dim lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A Session("ID") that differs from the current session id is treated as an expired
        ' session, so the timeout message is written and the response ends before any grid work.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' Binding only on the first request keeps user edits in the grid's text boxes across
        ' postbacks; the default sort is by description ascending.
        If Not IsPostBack Then
            ViewState("orderby") = "description ASC"
            bindGrid()
        End If

        'Save page view for audit log
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Roles:ProjectRoles", "")

    End Sub


    Private Sub ProjectRoles_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridRoles_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRoles.ItemDataBound

        ' Header, footer and pager rows hold no description box, so only data rows get the change
        ' handler and the new-row check.
        If (e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem) Then
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            'code for default focus on last (-1)entry after Add button
            Dim IsAddedRecrod As Integer
            ' While lsAddedRecord still holds the new row's Guid, the row whose first cell matches
            ' swaps it for its ItemIndex, e.g. "3", which btnAddRecord_Click then reads as the row
            ' to select.
            If lsAddedRecord & "" = "" OrElse lsAddedRecord <> e.Item.Cells(0).Text Then
                IsAddedRecrod = 0
            Else : IsAddedRecrod = 1
            End If
            If IsAddedRecrod Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If
    End Sub

    Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Pending grid edits are saved before the rebind would discard them; True suppresses that
        ' save's own rebind and success message.
        lnkSave_Click(lnkSave, New EventArgs, True)

        'Add new role
        Dim lObj_RL As New value_lists_values

        ' A new row starts with a fresh Guid, sort order 0 and an empty description, in the list
        ' chosen in ddList.
        lObj_RL.vl_values_id = Guid.NewGuid
        lObj_RL.sort_order = 0
        lObj_RL.description = ""
        lObj_RL.ol_client_id = Session("gs_ol_client")
        lObj_RL.vl_id = ddList.SelectedItem.Value
        lObj_RL.Insert_value_lists_values()

        'code for default focus on last (-1)entry after Add button
        lsAddedRecord = lObj_RL.vl_values_id.ToString

        bindGrid()
        'code for default focus on last(-1) entry after Add button
        If gridRoles.Items.Count > 0 Then

            ' If no bound row matched the new Guid, lsAddedRecord is still that Guid, not a
            ' number, and the first row is selected instead.
            gridRoles.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
            gridRoles.SelectedItem.FindControl("txtDescription").Focus()
        End If
        ' Cleared so later bindings do not search for this row again.
        lsAddedRecord = ""
    End Sub

    Private Sub gridRoles_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridRoles.DeleteCommand
        Dim lObj_RL As New value_lists_values

        ' The first cell of each row carries the vl_values_id Guid returned by bindGrid's query.
        lObj_RL.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridRoles_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridRoles.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub ddList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddList.SelectedIndexChanged
        bindGrid()
    End Sub

    Protected Sub bindGrid()
        Dim lsSQL As String

        ' The list id goes through CInt, so a non-numeric dropdown value throws before the query
        ' is built.
        lsSQL = "Select [vl_values_id], [description] " & _
            "FROM [value_lists_values] " & _
            "WHERE vl_id= " & CInt(ddList.SelectedItem.Value) & " ORDER BY " & ViewState("orderby") & ";"

        gridRoles.DataSource = gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), lsSQL)
        gridRoles.DataBind()
    End Sub


    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' Clicking the current sort column flips its direction; any other column starts ascending.
        ' Starting from no recorded field, a first click on description gives "description ASC"
        ' and a second click gives "description DESC".
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("orderby") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        bindGrid()
    End Sub


    ''' <summary>
    ''' Only the page index is updated in this handler.
    ''' </summary>
    Private Sub gridRoles_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridRoles.PageIndexChanged
        'Set current page index to the new page being requested
        gridRoles.CurrentPageIndex = e.NewPageIndex
    End Sub


    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click

        Dim lObj_RL As New value_lists_values

        For li_index = 0 To gridRoles.Items.Count - 1
            ' Rows the client never marked with "RowChanged" are skipped, so untouched rows cost
            ' no queries.
            If CType(gridRoles.Items(li_index).FindControl("hdnRowChanged"), HiddenField).Value & "" <> "RowChanged" Then
                Continue For
            End If
            ' The mark is cleared first so that a row is not written again on a later save.
            CType(gridRoles.Items(li_index).FindControl("hdnRowChanged"), HiddenField).Value = ""

            lObj_RL.description = CType(gridRoles.Items(li_index).FindControl("txtDescription"), TextBox).Text.Trim

            Dim str As String
            ' Counts rows in the same list that already have the trimmed description; quotes are
            ' doubled for the SQL literal.
            str = "SELECT count(description) from value_lists_values WHERE description='" & Replace(lObj_RL.description, "'", "''") & "' and vl_id = " & CInt(ddList.SelectedItem.Value)
            str = mdlData.gf_ExecuteQueryScalar(str, clsEvents.Connection)
            ' An empty scalar result is treated as zero matches.
            If str = "" Then str = "0"
            ' A duplicate stops the whole save. Rows before this one are already updated, rows
            ' after it are not, and there is no rebind; only the alert tells of it.
            If CInt(str) > 0 Then
                ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "alert('Project role already exists!');", True)
                CType(gridRoles.Items(li_index).FindControl("txtDescription"), TextBox).Text = ""
                Exit Sub
            End If

            lObj_RL.Update_value_lists_values(Guid.Parse(gridRoles.Items(li_index).Cells(0).Text))
        Next li_index

        ' When called from btnAddRecord_Click the caller rebinds and focuses the new row itself,
        ' so both the rebind and the message are left to it.
        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub


End Class
