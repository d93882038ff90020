' A page that lets a user edit the rows of value_lists_values for the list chosen in ddList, using
' an editable DataGrid. Every handler that changes data or the view ends by calling bindGrid,
' which reloads rows for the list id returned by fp_GetSelectedIndex, in the sort order kept in
' ViewState. For list value 13, the opt1995 and opt2004 radio buttons choose between list ids 13
' and 26, and saving stores that choice in the preferences table. Changed rows are marked through
' a hidden field per row, and lnkSave_Click updates only those rows.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ProjectSubmittals
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the new row's Guid text from insert until rebind; gridSubmittals_ItemDataBound
    ''' replaces it with that row's item index, and btnAddRecord_Click clears it once the row is
    ''' selected.
    ''' </summary>
    Dim lsAddedRecord As String

#Region "Constructor & Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session check fails, Response.End stops the request here, so none of the
        ' binding below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The default sort and the saved CSI format are set only on first load; on later postbacks
        ' the orderby kept in ViewState is reused.
        If Not IsPostBack Then
            Me.ViewState("orderby") = "description ASC"
            fp_SetOption()
            bindGrid()
        End If
    End Sub

    Private Sub ProjectRoles_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub

    Private Sub gridSubmittals_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridSubmittals.ItemDataBound
        ' Header, footer and pager items have no text boxes, so only data rows get the change
        ' hooks.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' The onchange hook calls a client-side function; lnkSave_Click later updates only
            ' rows whose hdnRowChanged value reads RowChanged.
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtCode"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            ' Cells(0) holds the row's vl_values_id. On a match the Guid text is replaced by the
            ' index, for example "3", which IsNumeric accepts in btnAddRecord_Click; a hyphenated
            ' Guid string is not numeric.
            If String.Concat(lsAddedRecord, "") <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = e.Item.ItemIndex
            End If
        End If

    End Sub

    Private Sub btnAddRecord_Click(sender As Object, e As ImageClickEventArgs) Handles btnAddRecord.Click
        ' Saving first with pFromCode True writes pending edits without a rebind or message, so
        ' typed changes are not lost when the grid rebinds below.
        Call lnkSave_Click(lnkSave, New System.EventArgs(), True)

        Dim laSub As New value_lists_values

        laSub.vl_values_id = Guid.NewGuid
        laSub.sort_order = 0
        laSub.description = ""
        laSub.code = ""
        laSub.ol_client_id = CInt(Session("gs_ol_client"))
        laSub.vl_id = fp_GetSelectedIndex()
        laSub.Insert_value_lists_values()
        lsAddedRecord = laSub.vl_values_id.ToString()

        bindGrid()

        If gridSubmittals.Items.Count > 0 Then
            ' If the new row was not among the bound items, lsAddedRecord still holds the Guid and
            ' the first row is selected instead.
            gridSubmittals.SelectedIndex = If(IsNumeric(lsAddedRecord), CInt(lsAddedRecord), 0)
            gridSubmittals.SelectedItem.FindControl("txtDescription").Focus()
        End If
        lsAddedRecord = ""
    End Sub

    Private Sub gridSubmittals_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridSubmittals.DeleteCommand
        Dim vlValue As New value_lists_values
        ' Cells(0) must contain a valid Guid string, or Guid.Parse throws.
        vlValue.Delete_value_lists_values(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()
    End Sub
#End Region

    Private Sub gridSubmittals_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridSubmittals.SortCommand
        fp_Sort(e)
    End Sub

    Private Sub ddList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddList.SelectedIndexChanged
        ' Paging is switched off by default and turned back on only for CSI Codes; the code column
        ' (index 1) is shown only for that list.
        gridSubmittals.AllowPaging = False

        If ddList.SelectedItem.Text = "CSI Codes" Then
            gridSubmittals.Columns(2).HeaderText = "Description"
            gridSubmittals.Columns(1).Visible = True
            gridSubmittals.AllowPaging = True
        End If

        If ddList.SelectedItem.Text = "Submittal Status" Then
            gridSubmittals.Columns(2).HeaderText = "Status"
            gridSubmittals.Columns(1).Visible = False
        End If

        If ddList.SelectedItem.Text = "Submittal Types" Then
            gridSubmittals.Columns(2).HeaderText = "Type"
            gridSubmittals.Columns(1).Visible = False
        End If

        If ddList.SelectedItem.Text = "Submitted By" Then
            gridSubmittals.Columns(2).HeaderText = "By"
            gridSubmittals.Columns(1).Visible = False
        End If

        ' The value is compared as a Double; choosing list 13 shows the format panel and reloads
        ' the saved 1995/2004 choice.
        If CType(ddList.SelectedItem.Value, Double) = 13 Then
            pnlCSI.Visible = True
            fp_SetOption()
        Else
            pnlCSI.Visible = False
        End If

        bindGrid()
    End Sub

    Private Sub opt2004_CheckedChanged(sender As Object, e As EventArgs) Handles opt2004.CheckedChanged
        If opt2004.Checked Then
            bindGrid()
        End If
    End Sub

    Private Sub opt1995_CheckedChanged(sender As Object, e As EventArgs) Handles opt1995.CheckedChanged
        If opt1995.Checked Then
            bindGrid()
        End If
    End Sub

    Private Sub gridSubmittals_PageIndexChanged(source As Object, e As DataGridPageChangedEventArgs) Handles gridSubmittals.PageIndexChanged
        gridSubmittals.CurrentPageIndex = e.NewPageIndex
        ' Passing True keeps the new page index unless bindGrid finds fewer than 100 rows.
        bindGrid(True)
    End Sub

#Region "Grid Events"

    Protected Sub bindGrid(Optional pPageIndexChanged As Boolean = False)
        Dim lsSQLString As String = ""
        Dim liRowCount As String
        Dim liOrder As Integer

        liOrder = fp_GetSelectedIndex()

        ' ORDER BY comes from ViewState, set on first load or by fp_Sort; liOrder is the list id,
        ' for example 26 when list 13 is in 2004 format.
        lsSQLString = "Select [vl_values_id], [description], code FROM [value_lists_values] WHERE vl_id= " & liOrder & " ORDER BY " & Me.ViewState("orderby") & ";"
        liRowCount = ""
        liRowCount = mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [value_lists_values] WHERE vl_id= " & liOrder & ";", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""

        ' Column 1 is hidden for every list except CSI Codes, matching
        ' ddList_SelectedIndexChanged.
        If ddList.SelectedItem.Text <> "CSI Codes" Then gridSubmittals.Columns(1).Visible = False

        Dim ldt As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQLString)
        gridSubmittals.DataSource = ldt
        ' The page resets to 0 on every bind except a page change. Even then it resets when fewer
        ' than 100 rows come back, for example 80 rows after a click on page 2 still shows page 0.
        If Not pPageIndexChanged Or ldt.Rows.Count < 100 Then
            gridSubmittals.CurrentPageIndex = 0
        End If
        gridSubmittals.DataBind()
    End Sub

    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' Clicking the same column flips ASC and DESC; a new column starts at ASC. After first
        ' load fs_LastSortField is empty, so a first click on description gives "description ASC"
        ' again and a second gives "description DESC".
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("orderby") = e.SortExpression.ToString() & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("orderby") = e.SortExpression.ToString() & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("orderby") = e.SortExpression.ToString() & " ASC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString()
            Me.ViewState("fs_LastSortOrder") = "ASC"
        End If

        Call bindGrid()
    End Sub

#End Region

#Region "CSI Options"

    Private Sub fp_SetOption()
        Dim lsQuery As String = ""
        Dim lsFlag As String

        lsQuery = "SELECT flag_csi_format FROM preferences WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        lsFlag = mdlData.gf_ExecuteQueryScalar(lsQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        ' An empty or "0" flag means the 1995 format, and any other value means 2004; exactly one
        ' radio button ends up checked.
        If lsFlag = "" Or lsFlag = "0" Then
            opt1995.Checked = True
            opt2004.Checked = False
        Else
            opt2004.Checked = True
            opt1995.Checked = False
        End If
    End Sub

    Private Function fp_GetSelectedIndex() As Integer
        ' List 13 maps to list id 26 when the 2004 format is checked, so the two formats keep
        ' separate rows.
        If CType(ddList.SelectedItem.Value, Double) = 13 Then
            If opt2004.Checked Then
                Return 26
            Else
                Return 13
            End If
        Else
            Return CInt(ddList.SelectedItem.Value)
        End If
    End Function

#End Region

    Protected Sub btnDefaults_Click(sender As Object, e As EventArgs) Handles btnDefaults.Click
        Dim pref As New preferences
        Dim lsQuery As String
        Dim liRET As Integer

        liRET = fp_GetSelectedIndex()

        ' Every row for the current list id is removed before gp_LoadSystemDefaults reloads that
        ' list.
        lsQuery = "DELETE FROM value_lists_values WHERE vl_id = '" & liRET & "'"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), lsQuery)

        pref.gp_LoadSystemDefaults("value_lists_values", "WHERE vl_id=" & liRET & "")
        bindGrid()

    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        Dim pref As New preferences
        Dim laSub As value_lists_values
        Dim lsQuery As String
        Dim liIndex As Integer

        ' The format flag comes from the radio buttons: 0 for 1995, 1 for 2004.
        If opt1995.Checked Then
            pref.flag_csi_format = 0
        Else
            pref.flag_csi_format = 1
        End If

        lsQuery = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ' lsQuery is reused to hold the pref_id that comes back. An empty result means the client
        ' has no preferences row yet.
        lsQuery = mdlData.gf_ExecuteQueryScalar(lsQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If lsQuery = "" Then
            pref.ol_client_id = CInt(Session("gs_ol_client"))
            pref.pref_id = Guid.NewGuid
            pref.Insert_preferences()
        Else
            pref.Update_preferences(Guid.Parse(lsQuery))
        End If

        ' One instance is reused for every changed row; description and code are overwritten
        ' before each update, keyed by the row's Guid in Cells(0).
        laSub = New value_lists_values

        For liIndex = 0 To gridSubmittals.Items.Count - 1
            If String.Concat(CType(gridSubmittals.Items(liIndex).FindControl("hdnRowChanged"), HiddenField).Value, "") = "RowChanged" Then
                ' Clearing the flag stops the row from being updated again on a later save from
                ' the same page state.
                CType(gridSubmittals.Items(liIndex).FindControl("hdnRowChanged"), HiddenField).Value = ""
                laSub.description = CType(gridSubmittals.Items(liIndex).FindControl("txtDescription"), TextBox).Text
                laSub.code = CType(gridSubmittals.Items(liIndex).FindControl("txtCode"), TextBox).Text
                laSub.Update_value_lists_values(Guid.Parse(gridSubmittals.Items(liIndex).Cells(0).Text))
            End If
        Next

        ' Only a user click rebinds and shows the message; btnAddRecord_Click passes True and
        ' rebinds itself after its insert.
        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

End Class
