' Lists a project's non-draft invoices in a paged grid, optionally limited to a date range.
' Page_Load checks the session and the current project, then on the first request builds a SQL
' query from the session's project id, client id and date bounds and binds the result to the grid.
' During binding, each data row gets a shortened invoice method and a lock image that shows only
' for exported invoices, and the footer row gets currency totals from
' Invoice.gf_GetProjectInvoicesTotalDetail. Paging sets the new page index and runs the query
' again. Errors while filling the grid or footer go to the trace and are not raised.
Imports ArchiOffice.mdlGlobalProcs
Imports ArchiOffice.mdlGlobalDeclarations
Imports LorleNia.mdlData
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient

Public Class projectInvoicesList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Date.TryParse writes into these fields and sets DateTime.MinValue when parsing fails, so
    ''' these starting values last only until the first parse attempt.
    ''' </summary>
    Public fdate As DateTime = DateTime.MinValue.AddYears(10)
    Public tdate As DateTime = DateTime.MaxValue.AddYears(-10)
    Private projectId As Guid?
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current session ID is treated as an expired session:
        ' the timeout message is written and Response.End stops the page.
        If (Session("ID") <> Session.SessionID) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' Without a project in the session there is nothing to list, so the user is sent back to
        ' the project list.
        If (Session("pid") Is Nothing) Then
            Response.Redirect("ProjectList.asp")
        End If

        ' Only the first request binds here; paging rebinds in its own handler.
        If Not Page.IsPostBack Then
            lf_FillInvoiceGrid()
        End If

    End Sub

    Private Sub lf_FillInvoiceGrid()
        Try
            projectId = New Guid(Session("Pid").ToString)
           
            If projectId.HasValue Then
                Dim fromdate As Date? = Nothing

                ' A from date in the query string wins over the one saved in the session.
                If Date.TryParse(Page.Request.QueryString("fromdate"), fdate) Then
                    fromdate = fdate
                ElseIf (Session("invoicefromdate") IsNot Nothing AndAlso Session("invoicefromdate").ToString <> "") Then
                    ' The session holds the text typed on the invoices tab, in the user's date format.
                    fromdate = AOCulture.gf_ConvertToSystemDate(Session("invoicefromdate").ToString)
                End If
                Dim todate As Date? = Nothing


                ' The to date is read by position, not by name, so it is used only when at least
                ' two query-string values exist. The second value must be the date.
                If (Page.Request.QueryString.Count > 1 AndAlso Date.TryParse(Page.Request.QueryString(1), tdate)) Then
                    todate = tdate
                ElseIf (Session("invoicetodate") IsNot Nothing AndAlso Session("invoicetodate").ToString <> "") Then
                    todate = AOCulture.gf_ConvertToSystemDate(Session("invoicetodate").ToString)
                End If
                ' Null amounts are turned into 0, and EXP adds the expense amount to its markup.
                ' 'Lock Icon' is '1' only for invoices flagged as exported, otherwise NULL.
                Dim strSQL = "SELECT  I.invoice_id, " + _
                                "CAST(COALESCE (flag_fully_paid, 0) AS bit) AS FLAG, " + _
                                "I.invoice_date, " + _
                                "I.invoice_number, " + _
                                "I.invoice_method, " + _
                                " COALESCE(I.cap_amount,0) AS CAP, " + _
                                "COALESCE(I.no_cap_amount,0) AS NOCAP, " + _
                                "COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP, " + _
                                "COALESCE(I.clc_total_adjustment,0) AS ADJUST, " + _
                                "COALESCE(I.interest,0) AS INTEREST, " + _
                                "COALESCE(I.clc_total_tax,0) AS TAX, " + _
                                "COALESCE(I.invoice_amount,0) AS TOTAL, " + _
                                "CASE WHEN I.flag_accounting_export = 1 THEN '1'  END AS 'Lock Icon' " + _
                               " FROM invoice I WHERE " + _
                                " I.project_id = '" + projectId.ToString + "' AND " + _
                                " I.ol_client_id = " + ol_GetClientID.ToString() + " AND  " + _
                                " (I.flag_draft IS NULL OR I.flag_draft = 0) "
                If fromdate.HasValue Then
                    ' The lower bound is inclusive. The unseparated yyyyMMdd form with the
                    ' invariant culture keeps SQL Server from misreading the day and month.
                    strSQL += " AND I.invoice_date >= '" + fromdate.Value.Date.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) + "' "
                End If
                If todate.HasValue Then
                    ' The bound is the day after the to date, and the test is strictly less than.
                    ' A to date of day D becomes "< D+1", so invoices stamped with any time on D
                    ' are still included.
                    strSQL += " AND I.invoice_date < '" + todate.Value.Date.AddDays(1).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) + "' "
                End If

                Dim dt As New DataTable

                ' The open connection is kept in the session and shared with the data helper.
                Dim cnGlobal = DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection)
                dt = gf_GetDataTable2(cnGlobal, strSQL)

                projectinvoicesGrd.DataSource = dt
                projectinvoicesGrd.DataBind()


            End If
        Catch ex As Exception
           
            ' The grid keeps its previous binding, or stays empty, and the user sees no error.
            Trace.Warn(ex.Message)
        End Try
   

    End Sub

    ''' <summary>
    ''' Footer totals come from a separate call that gets only the project id and 1, not the date
    ''' bounds used for the rows. Cells 5 to 11 must stay in the grid's CAP, NOCAP, EXP, ADJUST,
    ''' INTEREST, TAX, TOTAL column order.
    ''' </summary>
    Private Sub lf_FillInvoiceGridTotalDetail(ByRef footerrow As GridViewRow)
        Try
            projectId = New Guid(Session("Pid").ToString)
            If projectId.HasValue Then

                Dim dt = Invoice.gf_GetProjectInvoicesTotalDetail(projectId.Value, 1)


                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    footerrow.Cells(5).Text = CDec(dt(0)("Cap")).ToString("C")
                    footerrow.Cells(6).Text = CDec(dt(0)("noCap")).ToString("C")
                    footerrow.Cells(7).Text = CDec(dt(0)("expenseAmount")).ToString("C")
                    footerrow.Cells(8).Text = CDec(dt(0)("Adjustment")).ToString("C")
                    footerrow.Cells(9).Text = CDec(dt(0)("Intrest")).ToString("C")
                    footerrow.Cells(10).Text = CDec(dt(0)("Tax")).ToString("C")
                    footerrow.Cells(11).Text = CDec(dt(0)("total")).ToString("C")

                End If
            End If
        Catch ex As Exception
            
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Protected Sub projectinvoiceslistHeader_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles projectinvoicesGrd.RowDataBound
        ' A missing control or a failed cast skips to the next statement, so one bad row does not
        ' stop binding.
        On Error Resume Next
        If (e.Row.RowType = DataControlRowType.DataRow) Then
            CType(e.Row.FindControl("selectinvoice"), ImageButton).Attributes.Add("onclick", "SelectRow()")

            Dim invoicemethod = DirectCast(e.Row.FindControl("invoicemethod"), Label)
            invoicemethod.Text = invoicemethod.Text.Replace(" ", "-")
            ' Spaces become hyphens first. Text longer than 15 characters is cut to 14 plus "...",
            ' so a 20-character method shows as 17 characters.
            invoicemethod.Text = If(invoicemethod.Text.Length > 15, invoicemethod.Text.Substring(0, 14) + "...", invoicemethod.Text)


            Dim islockStr = DirectCast(e.Row.FindControl("islock"), Label)
            If (islockStr.Text <> "1") Then
                ' The lock image is expected as the second control of cell 12.
                Dim lockimg = CType(e.Row.Cells(12).Controls(1), Image)
                lockimg.Visible = False

            End If

        Else
            If (e.Row.RowType = DataControlRowType.Footer) Then
                lf_FillInvoiceGridTotalDetail(e.Row)
            End If
        End If
    End Sub
    Protected Sub projectinvoicesGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles projectinvoicesGrd.SelectedIndexChanged
        Dim dtlid = projectinvoicesGrd.SelectedDataKey.Value
    End Sub
    Protected Sub projectinvoicesGrd_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles projectinvoicesGrd.PageIndexChanging
        ' The new page index must be set before the query runs again, because the grid's data
        ' source is not kept across postbacks.
        projectinvoicesGrd.PageIndex = e.NewPageIndex
        Call lf_FillInvoiceGrid()
    End Sub

    ''' <summary>The company (ol_client) of the logged-in user.</summary>
    Private ReadOnly Property ol_GetClientID As Integer
        Get
            ' The client id from the session is put directly into the invoice query's WHERE
            ' clause.
            Return CInt(Session("gs_ol_client"))
        End Get
    End Property
End Class
