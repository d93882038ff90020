' Lets the session's client maintain its expense account codes in an editable DataGrid. Page_Load
' checks the session and binds the grid through fp_fillExpenseGrid, whose query also flags codes
' already used in time_expense. ItemDataBound wires each row's inputs to mark the row as changed
' on the client and chooses the delete prompt. lnkSave_Click writes back only flagged rows, and
' adding a record saves pending edits first so the rebind does not lose them. Delete, add, save
' and sort each rebind the grid, and sort direction alternates through ViewState.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class BillingAccounting
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A stored ID that differs from the current session ID counts as an expired session;
        ' Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID() Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End() 'stop processing this page
        End If

        ' Hidden fields pass the product flavor and mode to the browser on every request,
        ' postbacks included.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            ' The decimal separator and the first grid bind are set only on the first request; on
            ' postbacks the grid is rebuilt from ViewState and the handlers rebind it themselves.
            hdnDecimalSeparator.Value = AOCulture.gf_getDecimalSeparator()
            fp_fillExpenseGrid()

            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End If

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, _
                                LorleNia.Security.SecModules.Preferances, _
                                "Billing:BillingAccounting", "")
        End If
    End Sub
#End Region

    Private Sub BillingAccounting_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Cell 0 holds account_code_id as text, so Guid.Parse needs that column to stay first;
    ''' rebinding afterwards removes the deleted row from the display.
    ''' </summary>
    Private Sub gridExpense_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridExpense.DeleteCommand
        Dim oAccountingCodes As New account_code
        oAccountingCodes.Delete(Guid.Parse(e.Item.Cells(0).Text))

        fp_fillExpenseGrid()
    End Sub

    Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click
        ' Passing pFromCode True saves typed edits without the refill or success message, since
        ' the refill after the insert would otherwise overwrite unsaved input.
        Call lnkSave_Click(lnkSave, New System.EventArgs(), True)

        ' The new row gets empty text, zero amounts and account_type 'expense' under the session
        ' client, which is exactly what the grid query selects, so it shows on rebind.
        Dim oAccountCode As New account_code()
        oAccountCode.account_code_id = Guid.NewGuid()
        oAccountCode.name = ""
        oAccountCode.code = ""
        oAccountCode.default_amount = 0.0
        oAccountCode.cost_rate = 0.0
        oAccountCode.default_quantity = 0
        oAccountCode.emp_reimbursable = 0
        oAccountCode.mark_up = 0
        oAccountCode.account_type = "expense"
        oAccountCode.ol_client_id = CInt(Session("gs_ol_client"))
        oAccountCode.Insert()

        ' During the rebind ItemDataBound replaces this GUID with the matching row's item index,
        ' e.g. a new row bound fourth gives "3", so SelectedIndex 3 is selected and its name box
        ' focused; if no row matched, the GUID is not numeric and row 0 is used.
        lsAddedRecord = oAccountCode.account_code_id.ToString()
        fp_fillExpenseGrid()
        If gridExpense.Items.Count > 0 Then
            gridExpense.SelectedIndex = CType(If(IsNumeric(lsAddedRecord), lsAddedRecord, 0), Integer)
            gridExpense.SelectedItem.FindControl("txtname").Focus()
        End If
        ' Cleared so later binds in the same request do not match the new row again.
        lsAddedRecord = ""
    End Sub

    Private Sub gridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        Dim lsToolTipText As String
        Dim li_ColIdx As Integer
        Dim oCell As TableCell
        If e.Item.ItemType = ListItemType.Header Then
            For li_ColIdx = 0 To gridExpense.Columns.Count - 1
                ' Column 5 gets a fixed tooltip; every other header reads "Sort by " plus its
                ' HeaderText.
                If li_ColIdx = 5 Then
                    lsToolTipText = "Sort by Employee Reimbursable"
                Else
                    lsToolTipText = "Sort by " & gridExpense.Columns(li_ColIdx).HeaderText
                End If
                oCell = e.Item.Cells(li_ColIdx)
                oCell.ToolTip = lsToolTipText
            Next
        End If

        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem Then
            ' Each editable control calls fpSetRowChangedState when edited; lnkSave_Click saves
            ' only rows whose hdnRowChanged holds "RowChanged", so an input without this handler
            ' would not be saved.
            CType(e.Item.FindControl("txtname"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtPrice"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtCostRate"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtQuantity"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkEmpReimb"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkMarkup"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            ' Only the row whose id cell equals the GUID just inserted records its item index.
            If lsAddedRecord & "" = "" OrElse lsAddedRecord <> e.Item.Cells(0).Text Then
            Else
                lsAddedRecord = CStr(e.Item.ItemIndex)
            End If
            ' Cell 10 is IsUsed from the LEFT JOIN. A code with no time_expense rows binds as
            ' NULL, which the grid renders as "&nbsp;". Only such rows get a delete confirmation;
            ' used rows have the click cancelled on the client.
            If Not (e.Item.Cells(10).Text <> "" AndAlso e.Item.Cells(10).Text <> "&nbsp;") Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this item?');")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "alert('The item is in use and therefore cannot be deleted.'); return false;")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The subquery lists distinct account codes used in time_expense, so IsUsed is non-null only
    ''' for codes in use; ISNULL turns missing flags into 0, and both halves filter by the session
    ''' client.
    ''' </summary>
    Public Sub fp_fillExpenseGrid()
        Dim sSql As String = "SELECT account_code_id, name, code, default_amount, default_quantity, ISNULL(mark_up,0) AS mark_up" & _
        ", ISNULL(emp_reimbursable,0) AS emp_reimbursable, cost_rate, TE.acid AS IsUsed FROM account_code " & _
        "LEFT JOIN (SELECT DISTINCT account_code_id acid FROM time_expense WHERE ol_client_id = " & _
        CInt(Session("gs_ol_client")) & ") TE ON account_code_id = TE.acid WHERE account_type = 'expense' AND ol_client_id = " & _
        CInt(Session("gs_ol_client")) & " order by name ASC;"
        Dim dt As DataTable
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSql)
        gridExpense.DataSource = dt
        gridExpense.DataBind()
    End Sub
    ''' <summary>
    ''' fp_fillExpenseGrid leaves a DataTable in DataSource, which is re-sorted through a DataView;
    ''' the direction flips on every click whatever column is clicked, so the first sort is
    ''' ascending.
    ''' </summary>
    Private Sub gridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExpense.SortCommand
        Dim dt As DataTable
        Dim dv As DataView

        ' Repopuate
        fp_fillExpenseGrid()

        If Not ViewState("sSortDir") Is Nothing AndAlso ViewState("sSortDir").ToString = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ' Any later call to fp_fillExpenseGrid, such as after a save or delete, returns the grid
        ' to name order.
        dt = TryCast(gridExpense.DataSource, DataTable)
        If dt IsNot Nothing Then
            dv = New DataView(dt)
            dv.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString()
            gridExpense.DataSource = dv
            gridExpense.DataBind()
        End If

    End Sub

#Region "Storage"
    ''' <summary>
    ''' A new page object is created per request, so this value only carries from btnAddRecord_Click
    ''' through its own rebind.
    ''' </summary>
    Private lsAddedRecord As String
    ''' <summary>
    ''' With pFromCode True the grid is not refilled and no message is shown, leaving both to the
    ''' caller.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        If gridExpense.Visible = True Then
            For i As Integer = 0 To gridExpense.Items.Count - 1
                ' Rows without the client-set flag are skipped, so untouched rows cost no update.
                If CStr(CType(gridExpense.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "") <> "RowChanged" Then
                    'Do nothing
                Else
                    ' reset changed flag
                    CType(gridExpense.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""
                    Dim oAccountingCodes As New account_code()
                    oAccountingCodes.name = CType(gridExpense.Items(i).FindControl("txtName"), TextBox).Text
                    ' An empty price or a non-numeric quantity leaves that property as the new
                    ' object holds it, while an empty cost rate is written explicitly as 0.
                    If Not String.IsNullOrEmpty(CType(gridExpense.Items(i).FindControl("txtPrice"), TextBox).Text) Then
                        oAccountingCodes.default_amount = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(gridExpense.Items(i).FindControl("txtPrice"), TextBox).Text))
                    End If
                    If Not String.IsNullOrEmpty(CType(gridExpense.Items(i).FindControl("txtCostRate"), TextBox).Text) Then
                        oAccountingCodes.cost_rate = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(gridExpense.Items(i).FindControl("txtCostRate"), TextBox).Text))
                    Else
                        oAccountingCodes.cost_rate = 0.0
                    End If
                    If IsNumeric(CType(gridExpense.Items(i).FindControl("txtQuantity"), TextBox).Text) Then
                        oAccountingCodes.default_quantity = CInt(CType(gridExpense.Items(i).FindControl("txtQuantity"), TextBox).Text)
                    End If
                    ' Checked boxes store 1 and unchecked ones store 0.
                    oAccountingCodes.emp_reimbursable = Math.Abs(If(CType(gridExpense.Items(i).FindControl("chkEmpReimb"), CheckBox).Checked, 1, 0))
                    oAccountingCodes.mark_up = Math.Abs(If(CType(gridExpense.Items(i).FindControl("chkMarkup"), CheckBox).Checked, 1, 0))
                    ' The update is keyed by the GUID in cell 0, the same id the delete uses.
                    oAccountingCodes.Update(Guid.Parse(gridExpense.Items(i).Cells(0).Text))

                End If
            Next

            If Not pFromCode Then
                fp_fillExpenseGrid()
            End If
        Else

        End If

        If Not pFromCode Then
            ' The confirmation is queued as startup script, so it runs after the page, full or
            ' partial postback, reaches the browser.
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub

#End Region
End Class
