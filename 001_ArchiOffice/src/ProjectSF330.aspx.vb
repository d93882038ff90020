' Lets the user edit the entries of the value list chosen in ddList through the editable DataGrid
' gridSF330. Page_Load ends the response when the session check fails; otherwise the first request
' binds the grid sorted by description, and the sort order is kept in ViewState for later binds.
' Client script marks edited rows in a hidden field, and lnkSave_Click writes back only those
' rows. Adding a record first saves pending edits, then inserts a blank row, rebinds and selects
' the new row. Deleting, sorting, paging and changing the list each rebind the grid from the
' database.
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlConnection

Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports ArchiOffice.AppUtilities
Imports Jayrock.Json
Imports Jayrock.JsonRpc
Imports Jayrock.JsonRpc.Web


Public Class ProjectSF330
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the new record's GUID string after an insert; during the rebind in the same request
    ''' ItemDataBound swaps it for that row's item index, and btnAddRecord_Click clears it at the
    ''' end.
    ''' </summary>
    Private lsAddedRecord As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored session ID does not match the current one, a timeout message is written
        ' and Response.End stops the page, so nothing below runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        If Not IsPostBack Then
            ' The default order lives in ViewState so paging, list changes and adds keep it;
            ' fp_Sort replaces it.
            ViewState("orderby") = "description ASC"
            bindGrid()
        End If
    End Sub

    Private Sub ProjectRoles_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridSF330_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridSF330.ItemDataBound
        ' Only data rows contain the text boxes; header, footer and pager rows are skipped.
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
            ' The save loop only writes rows whose hdnRowChanged holds "RowChanged", so an edit
            ' reaches the database only if this client handler sets that field.
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtCode"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            ' When the bound row's key cell equals the new GUID, the field becomes that row's
            ' index; for example, if the new row binds third on the page, it becomes "2".
            If (lsAddedRecord & "" <> "") AndAlso (lsAddedRecord = e.Item.Cells(0).Text) Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If
    End Sub

    Private Sub btnAddRecord_Click(sender As Object, e As ImageClickEventArgs) Handles btnAddRecord.Click

        ' Pending edits are saved before the rebind below discards them; pFromCode True skips the
        ' save's own rebind and success message.
        lnkSave_Click(lnkSave, New System.EventArgs, True)

        Dim lobjvalue_lists_values As New value_lists_values

        lobjvalue_lists_values.vl_values_id = System.Guid.NewGuid
        lobjvalue_lists_values.sort_order = 0
        lobjvalue_lists_values.description = ""
        lobjvalue_lists_values.code = ""
        ' The new row starts blank with sort_order 0, under the client ID from the session and the
        ' list chosen in ddList.
        lobjvalue_lists_values.ol_client_id = CInt(Session("gs_ol_client"))
        lobjvalue_lists_values.vl_id = CInt(ddList.SelectedItem.Value)
        lobjvalue_lists_values.Insert_value_lists_values()

        lsAddedRecord = lobjvalue_lists_values.vl_values_id.ToString

        ' The rebind runs ItemDataBound, which turns lsAddedRecord from a GUID into a row index.
        bindGrid()

        If gridSF330.Items.Count > 0 Then
            Dim li As Integer

            Dim lsIntToCheck As String

            lsIntToCheck = lsAddedRecord

            ' If no bound row matched, the value is still a GUID, so it is not numeric and the
            ' first row is selected.
            If IsNumeric(lsIntToCheck) Then
                li = CInt(lsIntToCheck)
            Else
                li = 0
            End If

            gridSF330.SelectedIndex = li
            gridSF330.SelectedItem.FindControl("txtDescription").Focus()
        End If

        ' Cleared so that a later bind in this request cannot match the GUID again.
        lsAddedRecord = ""
    End Sub

    Private Sub gridSF330_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridSF330.DeleteCommand
        Dim lobjvalue_lists_values As New value_lists_values
        ' Cell 0 holds the row's vl_values_id; Guid.Parse throws if the text is not a GUID.
        lobjvalue_lists_values.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub

    Private Sub gridSF330_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridSF330.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub gridSF330_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSF330.PageIndexChanged
        gridSF330.CurrentPageIndex = e.NewPageIndex
        bindGrid()
    End Sub

    Private Sub ddList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddList.SelectedIndexChanged
        bindGrid()
    End Sub

    Protected Sub bindGrid()
        Dim lsSQL As String = ""
        Dim lsCount As String
        Dim liListId As Integer = 0

        ' If the selected value is not an integer, liListId stays 0 and the queries filter on
        ' vl_id 0.
        Integer.TryParse(ddList.SelectedItem.Value, liListId)

        ' The ORDER BY clause comes straight from ViewState, for example "code DESC".
        lsSQL = "Select [vl_values_id], code, [description] FROM [value_lists_values] WHERE vl_id= " & liListId & " ORDER BY " & ViewState("orderby") & ";"

        lsCount = ""
        ' Appending "" turns a Nothing result into an empty string, so an empty or zero count both
        ' give VirtualItemCount 0.
        lsCount = mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [value_lists_values] WHERE vl_id= " & liListId & ";", HttpContext.Current.Session("cnGlobal")) & ""

        If lsCount <> "" And lsCount <> "0" Then
            gridSF330.VirtualItemCount = CInt(lsCount)
        Else
            gridSF330.VirtualItemCount = 0
        End If

        gridSF330.DataSource = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), lsSQL, gridSF330.CurrentPageIndex, 10000, 10000, False)
        gridSF330.DataBind()
    End Sub

    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' Clicking the same column again flips its direction, and a new column starts ascending;
        ' for example, with "description ASC", clicking description gives "description DESC".
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            ' descending/ascending sort
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            'set intial sort
            ViewState("orderby") = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        ' Sort uses Sql so the hdnBufferState value is going to contain no value change 
        ' record because it not been load from sql.
        bindGrid()
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        Dim lintGrowingID As Integer
        Dim lobjvalue_lists_values As New value_lists_values

        ' Only the items on the current grid page are examined.
        For lintGrowingID = 0 To gridSF330.Items.Count - 1

            If CType(gridSF330.Items(lintGrowingID).FindControl("hdnRowChanged"), System.Web.UI.WebControls.HiddenField).Value & "" = "RowChanged" Then
            Else
                Continue For
            End If

            'Reset the hidden field value
            CType(gridSF330.Items(lintGrowingID).FindControl("hdnRowChanged"), System.Web.UI.WebControls.HiddenField).Value = ""

            lobjvalue_lists_values.description = CType(gridSF330.Items(lintGrowingID).FindControl("txtDescription"), System.Web.UI.WebControls.TextBox).Text
            lobjvalue_lists_values.code = CType(gridSF330.Items(lintGrowingID).FindControl("txtCode"), System.Web.UI.WebControls.TextBox).Text

            ' One object is reused for every changed row; only description and code are set before
            ' each update, which is keyed by the row's GUID.
            lobjvalue_lists_values.Update_value_lists_values(Guid.Parse(gridSF330.Items(lintGrowingID).Cells(0).Text))
        Next

        ' When called from btnAddRecord_Click, the rebind and message are skipped because that
        ' handler rebinds the grid itself.
        If Not pFromCode Then
            bindGrid()

            ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If

    End Sub

End Class
