' Lists transactions in a paged grid, built from the shared select text followed by a table name
' and join clause. Every bind goes through lf_BindGrid, which picks a data source from view-state
' flags (find-all, quick search) and the requestFromSearch query value, re-sorts it by
' ViewState("sortBy") and sends the row count to client script. Sorting toggles the direction,
' restyles the header and saves the choice per user; fp_getGridSortOrder reads it back on first
' load before the first bind. Each data binding stores the bound trans_id values in session, and
' the print link later reads them for its selection formula.
Imports System.web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.UserControl
Imports System.Data
Imports System.Web.UI.Page
Imports System.Web

Public Class TransactionListf
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Ends with "from " so callers append the table name and then gs_JoinClaus. DISTINCT only
    ''' merges joined rows whose selected columns all match, so a transaction whose items have
    ''' different notes still shows once per distinct note.
    ''' </summary>
    Public Shared gs_SQL = "  select distinct transaction_table.trans_id,transaction_table.trans_no,transaction_date,transaction_table.clc_contact_name," & _
    "transaction_items.notes,clc_transaction_type,transaction_table.amount from "

    ''' <summary>
    ''' Left outer joins keep transactions that have no items; their notes column comes back null.
    ''' </summary>
    Public Shared gs_JoinClaus = " left outer join transaction_items on transaction_table.trans_id=transaction_items.trans_id" & _
         " left outer join project on project.project_id=transaction_items.project_id"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Detect Session Timeout
        Try
            ' A stored ID that differs from the current session ID means the session was renewed,
            ' and Response.End stops all further processing of the request.
            If Session("ID") <> Session.SessionID Then

                'Dont try to maintain scroll position - since screen will have been cleared.
                '------------------------------------------------------------------------------------------
                Me.MaintainScrollPositionOnPostBack = False

                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()

            End If
            JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            ' The sort order is read before the first bind so that lf_BindGrid already has
            ' ViewState("sortBy") when it sorts.
            If Not Page.IsPostBack Then
                fp_getGridSortOrder()
                lf_BindGrid()
                ' Positions 76, 78 and 80 of the project security value are checked in that order,
                ' and the first "0" decides the hidden value. For example, if 76 is "1" and 78 is
                ' "0", the value becomes "0&Preview and Print Transaction"; if none is "0", it
                ' keeps its markup value.
                Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
                If Session("ProjectSec")(76) = "0" Then
                    hdntransactionEdit.Value = "0&Edit Transaction"

                ElseIf Session("ProjectSec")(78) = "0" Then
                    hdntransactionEdit.Value = "0&Preview and Print Transaction"

                ElseIf Session("ProjectSec")(80) = "0" Then
                    hdntransactionEdit.Value = "0&View Transaction"
                End If
            Else

                ' A client postback whose event source is "Reload" rebinds through the loadtable
                ' branch, which respects requestFromSearch, or through the quick search while one
                ' is active.
                If IsNothing(Request.Form(postEventSourceID)) = False AndAlso Request.Form(postEventSourceID).Trim = "Reload" Then
                    ' CBool of an unset view-state entry gives False, so the reload uses the
                    ' loadtable branch unless a quick search was started.
                    lf_BindGrid(, True, CBool(ViewState("_pFind")))
                End If

            End If

            ' An exception anywhere above is caught and ignored, so the page renders with whatever
            ' was bound before it.
            Page.MaintainScrollPositionOnPostBack = True
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Branch order matters: a stored find-all flag overrides the argument and wins over every
    ''' other branch, including quick search and reload. On a first load with no query string,
    ''' _findAll and pFind are False and requestFromSearch is Nothing, so the second branch binds
    ''' the full list.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal loadtable As Boolean = False, Optional ByVal pFind As Boolean = False)
        Try
            If Not ViewState("_findALL") Is Nothing Then
                _findAll = ViewState("_findALL")
            End If

            If _findAll = True Then

                gf_BindGrid(Me, projecttransactionGrd, "transaction_table", True, gs_SQL + " transaction_table " + gs_JoinClaus, 15)
                ViewState("_findALL") = True
            ElseIf Page.Request.QueryString("requestFromSearch") Is Nothing And Not pFind Then
                gf_BindGrid(Me, projecttransactionGrd, "transaction_table", True, gs_SQL + " transaction_table " + gs_JoinClaus, 15)
            ElseIf pFind Then
                Dim foundColumns() As String
                foundColumns = New String() {"transaction_table.trans_no", "transaction_table.clc_contact_name", "transaction_items.notes", "clc_transaction_type", "transaction_table.amount"}
                ' The quick search gets the five searchable column names and the trimmed find
                ' text. It binds directly, then is bound again below after sorting.
                projecttransactionGrd.DataSource = gf_QuickSearchTable(gs_SQL + " transaction_table " + gs_JoinClaus, " transaction_table", foundColumns, txtFind.Text.Trim)
                projecttransactionGrd.DataBind()

            ElseIf loadtable Then
                If Not Page.Request.QueryString("requestFromSearch") Is Nothing AndAlso _
                    currentTable.ToUpper = "TRANSACTION_TABLE" Then
                    ' Builds a quoted, comma-separated ID list from the searched rows. For
                    ' example, rows with IDs g1 and g2 give "'g1','g2'", and the clause becomes
                    ' "in('g1','g2')".
                    Dim whereCondition As String = String.Join(",", _
                    SearchedDataTable.AsEnumerable.Select(Function(d) "'" & _
                    Convert.ToString(d.Field(Of Guid?)("trans_id")) & "'").ToArray())
                    gf_BindGrid(Me, projecttransactionGrd, "transaction_table", True, gs_SQL + _
                     " transaction_table " + gs_JoinClaus + " where transaction_table.trans_id in(" _
                    + whereCondition + ") ", 15)


                Else
                    gf_BindGrid(Me, projecttransactionGrd, "transaction_table", True, gs_SQL + _
                    " transaction_table " + gs_JoinClaus, 15)

                End If

            Else
                ' Reached when requestFromSearch is present without quick search or a reload, for
                ' example on a first load arriving from the search page.
                gf_BindGrid(Me, projecttransactionGrd, "transaction_table", False, String.Empty, 15)
            End If

            ' Stays 0 when no data source was set, so the client total then shows zero records.
            Dim _rowCount As Single

            If Not projecttransactionGrd.DataSource Is Nothing Then
                Dim dataTabletransactions As New DataTable

                dataTabletransactions = projecttransactionGrd.DataSource

                Dim dv As DataView = New DataView(dataTabletransactions)
                ' Sorting goes through a DataView copy. _rowCount is taken from the unsorted
                ' table, which has the same number of rows. An empty table without columns (no
                ' search result) is left unsorted.
                If dataTabletransactions.Columns.Count > 0 Then dv.Sort = Me.ViewState("sortBy")
                ' Rebinding to the sorted copy raises DataBinding again, so the session ID list
                ' follows the sorted order.
                projecttransactionGrd.DataSource = dv.ToTable()

                projecttransactionGrd.DataBind()

                _rowCount = dataTabletransactions.Rows.Count

            End If

            ' The fixed key "Tot" lets only one such script register per request.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('projecttransactionGrd', " & _rowCount & ", 25)", True)

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "BindErr", "alert('The transaction list could not be loaded.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every DataBind and records the trans_id values of the current source in
    ''' Session("TransactionIDs"), comma-separated, for lnkPrintTransactionslist_Click.
    ''' </summary>
    Private Sub projecttransactionGrd_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles projecttransactionGrd.DataBinding
        With projecttransactionGrd
            TypeHelper.gf_SetSessionListID(.DataSource, "trans_id", "TransactionIDs", ",")
        End With
    End Sub

    ''' <summary>
    ''' Passing the stored quick-search flag keeps paging inside the search result.
    ''' </summary>
    Protected Sub grdtransactions_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles projecttransactionGrd.PageIndexChanging
        Try
            projecttransactionGrd.PageIndex = e.NewPageIndex
            lf_BindGrid(, , CBool(ViewState("_pFind")))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        lf_BindGrid(True)
    End Sub

    ''' <summary>
    ''' Binds first so that DataSource holds the table to sort. The first block flips the direction
    ''' for the same field and starts a new field at DESC. The header loop can then override that
    ''' from the column's CSS class. For example, a header carrying "gridHeaderSortDESC" becomes
    ''' ASC, with sortBy "field ASC".
    ''' </summary>
    Protected Sub projecttransactionGrd_Sorting(sender As Object, e As GridViewSortEventArgs) Handles projecttransactionGrd.Sorting
        Try
            lf_BindGrid(, , CBool(ViewState("_pFind")))
            Dim _tempNewSortExpression As String

            If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If

            Else
                ViewState("sortBy") = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortField") = e.SortExpression.ToString
                ViewState("fs_LastSortOrder") = "DESC"

            End If

            ' Starts at 1, so column 0 never takes part in sort styling.
            For i As Integer = 1 To projecttransactionGrd.Columns.Count - 1

                If projecttransactionGrd.Columns(i).SortExpression = "" Then

                ElseIf e.SortExpression = projecttransactionGrd.Columns(i).SortExpression Then
                    If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderNoSort") Then
                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                        _tempNewSortExpression = i & "|" & "gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"

                    ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortASC") Then

                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                        _tempNewSortExpression = i & "|" & "gridHeaderSortDESC"
                        ViewState("sortBy") = e.SortExpression.ToString & " DESC"

                    ElseIf projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("gridHeaderSortDESC") Then

                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = projecttransactionGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                        _tempNewSortExpression = i & "|" & "gridHeaderSortASC"
                        ViewState("sortBy") = e.SortExpression.ToString & " ASC"
                    Else
                        ' A matched column with none of the three sort classes is reset to
                        ' no-sort, keeping right alignment if it had it.
                        If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("AlignRH") Then
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "AlignRH gridHeaderNoSort"
                        Else
                            projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                Else
                    If projecttransactionGrd.Columns(i).HeaderStyle.CssClass.ToString.Contains("AlignRH") Then
                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "AlignRH gridHeaderNoSort"
                    Else
                        projecttransactionGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If


            Next

            'Local Grid Sort order
            Dim _rowId As String = "ListTransactionListSortOrder|" & Session("gs_user_Id").ToString
            ' Saved as "index|class|sortBy", e.g. "3|gridHeaderSortASC|amount ASC". The sort text
            ' uses a space, not a pipe, so fp_getGridSortOrder finds exactly three parts.
            Dim _newSort As String = _tempNewSortExpression & "|" & Me.ViewState("sortBy")
            gf_WriteSettings("", _rowId, _newSort)

            ' Sort the transactions list
            Dim dataTableTransactionsList As DataTable = TryCast(projecttransactionGrd.DataSource, DataTable)
            Dim view As DataView = New DataView(dataTableTransactionsList)
            view.Sort = Me.ViewState("sortBy")
            projecttransactionGrd.DataSource = view
            projecttransactionGrd.DataBind()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnk_return_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_return.Click


        ' Query values are tested in priority order: contact invoices, contact transactions,
        ' project invoice detail, project billing list, search page, then plain project.
        If Not Request.QueryString("Contact_id") Is Nothing AndAlso Request.QueryString("ReturnPage") = "Contact_Invoices" Then

            'Re-direct (from contact invoices tab)
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("Contact_id") & "&Page=Contact" & "&PanelToShow=Contact_Invoice.aspx")

        Else
            If Not Request.QueryString("Contact_id") Is Nothing Then
                Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Request.QueryString("Contact_id") & "&Page=Contact" & "&PanelToShow=Contact_Transaction.aspx")
            Else

                If Not Request.QueryString("PTList") Is Nothing AndAlso Not Request.QueryString("pid") Is Nothing AndAlso Not Request.QueryString("requestFromInvoiceDetail") Is Nothing Then
                    Response.Redirect("../Project/ProjectDetailView.aspx?Page=Project" & "&pid=" & Request.QueryString("pid") & "&_setTab=ProjectBilling" & " &BillingTab=InvoiceBtn")
                Else

                    If Not Request.QueryString("PTList") Is Nothing AndAlso Not Request.QueryString("pid") Is Nothing Then
                        Response.Redirect("../Project/ProjectDetailView.aspx?Page=Project" & "&pid=" & Request.QueryString("pid") & "&_setTab=ProjectBilling" & " &BillingTab=TransactionBtn")
                    Else

                        If Not Request.QueryString("requestFromSearch") Is Nothing Then
                            Response.Redirect("../Search/TransactionSearch.aspx?Page=" + Request.QueryString("Page"))
                        Else

                            ' If none of the checked query values is present, no redirect happens
                            ' and the postback simply re-renders.
                            If Not Request.QueryString("pid") Is Nothing Then
                                Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Request.QueryString("pid") & "&Page=Project&PanelToShow=ProjectBilling.aspx&InnerLink=Transactions")

                            End If
                        End If

                    End If

                End If

            End If
        End If

    End Sub

    Protected Sub projecttransactionGrd_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projecttransactionGrd.RowDataBound

        ' Tooltips start at column 1, which matches the columns the sort loop handles.
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 1 To projecttransactionGrd.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & projecttransactionGrd.Columns(i).HeaderText
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the saved per-user sort. With no saved value, it defaults to "notes ASC".
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim tempSortExpression As String = ""
            Dim _rowId As String = "ListTransactionListSortOrder|" + Session("gs_user_Id")
            Dim _TempSortOrder = gf_GetSettings(tempSortExpression, _rowId, "", "String")


            If _TempSortOrder = "" Then
                ViewState("sortBy") = "notes ASC"

            Else
                ' Part 2 is the sort expression, part 0 the column index and part 1 that column's
                ' header class. A value with fewer than three parts throws before any assignment,
                ' and because the error is swallowed, sortBy stays unset.
                ViewState("sortBy") = _TempSortOrder.Split("|")(2)
                Dim _tempColumnIndex As Integer = CInt(_TempSortOrder.Split("|")(0))
                projecttransactionGrd.Columns(_tempColumnIndex).HeaderStyle.CssClass = _TempSortOrder.Split("|")(1)

            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' The flag is kept in view state so that later paging, sorting and reloads stay within the
        ' quick-search result.
        ViewState("_pFind") = True
        lf_BindGrid(, , True)
    End Sub

    Private Sub lnkPrintTransactionslist_Click(sender As Object, e As EventArgs) Handles lnkPrintTransactionslist.Click
        Try

            Dim strReportName = "Transaction List"
            Dim strSelectionFormula As String
            Dim strReportPath As String
            Dim strSessionName As String
            ' Wraps the IDs stored by the last data binding. For example, a session list "a,b"
            ' gives "TRANSID IN (a,b)", so the report follows the rows last bound to the grid.
            strSelectionFormula = "TRANSID IN (" & Session("TransactionIDs") & ")"
            strSessionName = "ReportDocument_" & strReportName
            ' The report window opens only when PrintReport returns an empty string and a report
            ' document exists in session under "ReportDocument_Transaction List".
            If report.PrintReport(strReportName, 0, strReportPath, Nothing, Nothing, Nothing, False, strSelectionFormula) = String.Empty Then


                If Not Session(strSessionName) Is Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", _
                                                                   "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(strSessionName) + "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

End Class
