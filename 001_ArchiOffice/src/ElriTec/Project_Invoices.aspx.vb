Option Explicit On
Imports ArchiOffice
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Namespace Global.ElriTec
Partial Public Class ProjectInvoiceBase
    Inherits System.Web.UI.Page

    Dim _totalinvoiced As Decimal = 0
    Dim _totalpaid As Decimal = 0
    ''' <summary>
    ''' Set ten years inside the extremes of Date, so adding or subtracting up to ten years from
    ''' either bound stays within the Date range.
    ''' </summary>
    Public fdate As Date = Date.MinValue.AddYears(10)
    Public tdate As Date = Date.MaxValue.AddYears(-10)

#Region "Page Functions"
    ''' <summary>
    ''' Reassigned from Session("Pid") each time the grid or its footer is filled. New Guid throws
    ''' on an empty or malformed value, which sends control to the caller's catch, so HasValue is
    ''' True whenever the following code runs.
    ''' </summary>
    Private projectId As Guid?
    ''' <summary>
    ''' Steps run in this order: session check, hidden fields, saving the filter dates, first-load
    ''' setup or a partial-postback refresh, dispatch on the event source, and finally the totals.
    ''' The totals come last so that every path, including the named actions, ends with both text
    ''' boxes filled from Session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the ID stored in Session no longer matches the current session, the expiry message
        ' is written and Response.End stops the request, so nothing below runs for a stale
        ' session.
        If Session.Item("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False 'Disable Scroll to Previous Position
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Copied on every request, postbacks included, so the Session keys always hold the filter
        ' text the browser just posted.
        Session("invoicefromdate") = invoicefromdateTxt.Text
        Session("invoicetodate") = invoicetodateTxt.Text

        If Not Page.IsPostBack Then
            ' ProjectSec is indexed as a string of flags. A "0" at position 70 sets both invoice
            ' hidden fields to "0". Any other value sets only hdnInvoice to "1" and leaves
            ' hdnCanCreateInv at its markup value.
            If Session("ProjectSec")(70) = "0" Then
                hdnInvoice.Value = "0"
                hdnCanCreateInv.Value = "0"
            Else
                hdnInvoice.Value = "1"
            End If

            ' The first of positions 75, 77 and 79 that holds "0" decides the value, written as
            ' "0&" followed by a label. If none of them is "0", hdnInvoiceEdit keeps its markup
            ' value.
            If Session("ProjectSec")(75) = "0" Then
                hdnInvoiceEdit.Value = "0&Edit Invoices"
            ElseIf Session("ProjectSec")(77) = "0" Then
                hdnInvoiceEdit.Value = "0&Preview and Print Invoices"
            ElseIf Session("ProjectSec")(79) = "0" Then
                hdnInvoiceEdit.Value = "0&View Invoices"
            End If
            billingclientTxt.Text = Session("clientname").ToString()
            If Session("clientid").ToString() <> String.Empty Then
                hdnClientId.Value = Session("clientid").ToString()
            End If
            ' Appending "" turns a missing Session value into an empty string, so both totals stay
            ' 0 when no project is selected.
            If (Session("Pid") & "") <> "" Then
                _totalinvoiced = Project.gf_ProjectTotalInvoiced(New Guid(Session("Pid").ToString), CShort(Session("gs_ol_client")), True)
            End If
            If (Session("Pid") & "") <> "" Then
                _totalpaid = Project.gf_ProjectTotalPaid(New Guid(Session("Pid").ToString), CShort(Session("gs_ol_client")))
            End If
            ' Saved because postbacks skip this block. The end of Page_Load reloads both totals
            ' from these keys on every request.
            Session("ProjectTotalInvoice") = _totalinvoiced
            Session("ProjectTotalPaid") = _totalpaid
            ' Must run before lf_FillInvoiceGrid, which builds its ORDER BY from
            ' ViewState("sortBy"). Otherwise the first bind would ignore the user's saved sort.
            fp_getGridSortOrder()
            lf_FillInvoiceGrid()
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectBilling&BillingTab=InvoiceBtn", Session("pid"))
            ' A result of "0" means the project has no draft invoice, so only the create link is
            ' usable. Any other result shows the delete and finalize links instead, so only one
            ' draft path is offered at a time.
            If Invoice.HasDraftInvoice(Guid.Parse(Session("pid")).ToString, "1") = "0" Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkCreateInv.Disabled = False
                lnkFinDraft.Visible = False
            Else
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkCreateInv.Disabled = True
                lnkFinDraft.Visible = True
            End If

            '=================Following code has added to facilitate Get Date Format from DB. (Multicurrency)================================
            '03-11-2014
            fp_fillDates()
            '03-11-2014
            hdnHelper.Value = mdlData.gf_ExecuteQueryScalar("SELECT project_type_display FROM project WHERE project_id = '" & Context.Session("pid") & "'", Context.Session("cnGlobal"))

        Else ' partial post back
            ' On partial postbacks, only the two date filter boxes cause a requery here. Other
            ' sources are handled below or by their own control events.
            Select Case Me.Page.Request.Params.Get(postEventSourceID)
                Case "invoicetodateTxt", "invoicefromdateTxt"
                    lf_FillInvoiceGrid()
                Case Else
                    ' do nothing
            End Select
        End If
        ' This second dispatch runs on every postback. The named targets are raised from client
        ' script and have no server control event, so they are routed to their methods by name.
        If Me.Page.IsPostBack AndAlso Not (IsNothing(Request.Form(postEventSourceID))) Then
            Select Case Request.Form(postEventSourceID).Trim()
                Case "rptPrintStatement"
                    RunPrintStatement()
                Case "rptPrintSummary"
                    RunPrintSummary()
                Case "sendEmails"
                    fp_EmailInvoices(True, "Client", "EMAIL")
                Case "fp_FinalizeDraft"
                    fp_FinalizeDraft()
                Case "fp_deleteDraft"
                    fp_deleteDraft()
                Case Else
            End Select
        End If
        ' On a postback the fields start at 0, so they must be reloaded before the balance is
        ' computed. Example: invoiced 1500 and paid 400 show 400 paid and a balance of 1100.
        _totalinvoiced = Session("ProjectTotalInvoice")
        _totalpaid = Session("ProjectTotalPaid")
        totalpaidTxt.Text = (_totalpaid).ToString
        projectbalanceTxt.Text = (_totalinvoiced - _totalpaid).ToString
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    ''' <summary>
    ''' Looks up the project number, then asks report.PrintReport for the "Invoice Statement" report
    ''' with PROJNO as the selection option. An empty string is treated as success. The popup opens
    ''' only if the report was stored in Session under "ReportDocument_" plus the title. Exceptions
    ''' are swallowed, so a failure leaves the page unchanged.
    ''' </summary>
    Private Sub RunPrintStatement()
        Try
            Dim PrintSelection As Integer = 0
            Dim ReportTitle As String = "Invoice Statement"
            Dim ReportOption As String
            Dim ReportFormula As String
            Dim sReport As String
            Dim tSQLQuery As String = "select project_number from project where project_id='" & Session("pid").ToString & "'"
            Dim project_number As String = mdlData.gf_ExecuteQueryScalar(tSQLQuery, System.Web.HttpContext.Current.Session("cnGlobal"))
            ReportOption = "PROJNO = '" & project_number & "'"
            sReport = "ReportDocument_" & ReportTitle
            If report.PrintReport(ReportTitle, PrintSelection, ReportFormula, Nothing, Nothing, Nothing, False, ReportOption, "") = String.Empty Then
                If Session(sReport) IsNot Nothing Then
                    ' The Session key is URL-encoded because the report title contains a space.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(sReport) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from the database on every call, applying the current date filter and the
    ''' sort saved in ViewState. Paging, sorting, the date boxes and the clear buttons all call it
    ''' because grid data is not kept between postbacks.
    ''' </summary>
    Private Sub lf_FillInvoiceGrid()
        ' this function should be called only if the project is allowed, or client is allowed. 

        Try
            projectId = New Guid(Session("Pid").ToString)
            If projectId.HasValue Then
                Dim invoicefromdate As Date? = Nothing
                Dim invoicetodate As Date? = Nothing
                ' An empty box leaves its bound as Nothing, so that side of the range adds no
                ' predicate. Text is parsed in the user's culture date format.
                If invoicefromdateTxt.Text <> "" Then
                    invoicefromdate = AOCulture.gf_ConvertToSystemDate(invoicefromdateTxt.Text)
                End If
                If invoicetodateTxt.Text <> "" Then
                    invoicetodate = AOCulture.gf_ConvertToSystemDate(invoicetodateTxt.Text)
                End If


                ' Returns one row per non-draft invoice of the project with ol_client_id 1.
                ' Payments are summed per invoice in a derived table and left-joined, so an unpaid
                ' invoice gets a Balance equal to its amount. Example: amount 1000 with payments
                ' of 250 and 150 gives Balance 600. 'Lock Icon' is '1' only for exported invoices
                ' and NULL otherwise.
                Dim sSQL As String = "SELECT  I.invoice_id, CAST(COALESCE (flag_fully_paid, 0) AS bit) AS " & "FLAG, I.invoice_date, I.invoice_number, I.invoice_method, " & "COALESCE(I.cap_amount,0) AS CAP, COALESCE(I.no_cap_amount,0) AS NOCAP, " & "COALESCE(I.expense_amount,0) + COALESCE(I.expense_markup_amount,0) AS EXP, " & "COALESCE(I.clc_total_adjustment,0) AS ADJUST, COALESCE(I.interest,0) AS INTEREST, " & "ISNULL(tax_amount1, 0) + ISNULL(tax_amount2, 0)  AS TAX, COALESCE(I.invoice_amount,0) AS " & "TOTAL, CASE WHEN I.flag_accounting_export = 1 THEN '1' END AS 'Lock Icon', COALESCE(I.invoice_amount,0) - COALESCE(Payments, 0) As " & "Balance FROM invoice I " & "LEFT JOIN (SELECT invoice_id, SUM(amount) AS Payments FROM transaction_items " & "GROUP BY invoice_id) T ON I.invoice_id = T.invoice_id WHERE I.project_id = " & "'" & projectId.ToString() & "'" & " AND  I.ol_client_id = 1 AND  (I.flag_draft IS NULL OR I.flag_draft = 0) "

                If invoicefromdate.HasValue Then
                    ' Formatted with the invariant culture in a year-first pattern, so the
                    ' database reads the literal the same way whatever the user's culture. Both
                    ' bounds are inclusive.
                    sSQL += "AND I.invoice_date >= '" & invoicefromdate.Value.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "
                End If
                If invoicetodate.HasValue Then
                    sSQL += "AND I.invoice_date <= '" & invoicetodate.Value.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "
                End If

                ' A saved sort is appended only when lf_GetOrderByClause accepts it. Otherwise the
                ' query carries no ORDER BY clause.
                If Me.ViewState("sortBy") IsNot Nothing Then
                    Dim orderBy As String = lf_GetOrderByClause(CStr(ViewState("sortBy")))
                    If orderBy <> "" Then
                        sSQL += "ORDER By " & orderBy & ""
                    End If
                End If

                Dim dtProjectInvoices As New DataTable
                dtProjectInvoices = TypeHelper.gf_GetDataTable(sSQL)

                ' The grid is bound to a DataTable, not a DataView. projectinvoicesGrd_Sorting
                ' depends on this when it casts DataSource.
                projectinvoicesGrd.DataSource = dtProjectInvoices
                projectinvoicesGrd.DataBind()

            End If
        Catch ex As Exception
            ' Errors are only traced, so the grid keeps whatever it was last bound to in this
            ' request.
            Trace.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Splits an optional trailing ASC or DESC off the text and accepts the field only if it is
    ''' invoice_date or matches a grid column's SortExpression. Anything else returns "". Examples:
    ''' "invoice_number desc" gives "invoice_number DESC", "invoice_number" gives "invoice_number
    ''' ASC", and an unknown field gives "".
    ''' </summary>
    Private Function lf_GetOrderByClause(ByVal sortBy As String) As String
        If sortBy Is Nothing Then Return ""
        Dim field As String = sortBy.Trim()
        Dim direction As String = "ASC"
        Dim pos As Integer = field.LastIndexOf(" "c)
        ' pos > 0 requires at least one character before the last space. A bare "DESC" is
        ' therefore kept as the field name and is then checked against the columns like any other
        ' field.
        If pos > 0 Then
            Dim suffix As String = field.Substring(pos + 1).ToUpperInvariant()
            If suffix = "ASC" OrElse suffix = "DESC" Then
                direction = suffix
                field = field.Substring(0, pos).Trim()
            End If
        End If
        If field = "" Then Return ""
        If field = "invoice_date" Then Return field & " " & direction
        For Each col As DataControlField In projectinvoicesGrd.Columns
            If col.SortExpression <> "" AndAlso col.SortExpression = field Then
                Return field & " " & direction
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Fills the footer with totals from a separate query using the same date filter. Open ends are
    ''' widened to Date.MinValue and Date.MaxValue rather than left out.
    ''' </summary>
    Private Sub lf_FillInvoiceGridTotalDetail(ByRef footerrow As GridViewRow)
        Try
            projectId = New Guid(Session("Pid").ToString)
            If projectId.HasValue Then
                Dim invoicefromdate As Date
                Dim invoicetodate As Date
                If invoicefromdateTxt.Text <> "" Then
                    invoicefromdate = AOCulture.gf_ConvertToSystemDate(invoicefromdateTxt.Text)
                Else
                    invoicefromdate = Date.MinValue
                End If
                If invoicetodateTxt.Text <> "" Then
                    invoicetodate = AOCulture.gf_ConvertToSystemDate(invoicetodateTxt.Text)
                Else
                    invoicetodate = Date.MaxValue
                End If

                Dim dtProjectInvoicesDetail As DataTable = Invoice.gf_GetProjectInvoicesTotalDetail(projectId.Value, 1, invoicefromdate, invoicetodate)

                ' When the query returns no rows, the footer cells keep their bound text.
                If Not (dtProjectInvoicesDetail Is Nothing OrElse dtProjectInvoicesDetail.Rows.Count <= 0) Then
                    ' Cells 6 to 10 are fixed positions. Adding, removing or reordering grid
                    ' columns means changing these indexes.
                    footerrow.Cells(6).Text = AOCulture.gf_ApplyCurrencyFormat(dtProjectInvoicesDetail(0).Item("Cap"), 2)
                    footerrow.Cells(7).Text = AOCulture.gf_ApplyCurrencyFormat(dtProjectInvoicesDetail(0).Item("noCap"), 2)
                    footerrow.Cells(8).Text = AOCulture.gf_ApplyCurrencyFormat(dtProjectInvoicesDetail(0).Item("expenseAmount"), 2)
                    footerrow.Cells(9).Text = AOCulture.gf_ApplyCurrencyFormat(dtProjectInvoicesDetail(0).Item("total"), 2)
                    footerrow.Cells(10).Text = AOCulture.gf_ApplyCurrencyFormat(dtProjectInvoicesDetail(0).Item("Balance"), 2)
                End If
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try
    End Sub
#End Region

#Region " Page Events"

    ''' <summary>
    ''' Switches the session's project context to the project that owns the clicked invoice. The
    ''' five keys are saved first so that any failure restores them, and Session never points at a
    ''' half-loaded project.
    ''' </summary>
    Private Sub projectinvoicesGrd_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles projectinvoicesGrd.RowCommand
        Dim dtInvoiceDetail As New DataTable
        Dim prevSession() As Object = {Session("pid"), Session("pnum"), Session("pnumber"), Session("pname"), Session("clientname")}
        Try

            ' The command source is late-bound. The invoice id comes from the hidden field in the
            ' same row as the control that raised the command.
            Dim strRecordId As String = CType(e.CommandSource.FindControl("invoiceid"), HiddenField).Value

            Dim invoiceDetail As Invoice = Invoice.gf_GetInvoiceDetail(Guid.Parse(strRecordId))

            Session("pid") = invoiceDetail.project_id.ToString

            Dim strSQL As String = "select project_number, project_name, clc_contact_name " & _
                                "from project PRJ where PRJ.project_id = '" & Session("pid").ToString & "'"
            dtInvoiceDetail = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strSQL)
            ' Indexing row 0 throws when the project query returns nothing, which triggers the
            ' restore in the catch.
            Session("pnum") = dtInvoiceDetail(0).Item("project_number").ToString
            Session("pnumber") = dtInvoiceDetail(0).Item("project_number").ToString
            Session("pname") = dtInvoiceDetail(0).Item("project_name").ToString
            Session("clientname") = dtInvoiceDetail(0).Item("clc_contact_name").ToString

        Catch msg As Exception
            Session("pid") = prevSession(0)
            Session("pnum") = prevSession(1)
            Session("pnumber") = prevSession(2)
            Session("pname") = prevSession(3)
            Session("clientname") = prevSession(4)
            Trace.Warn(msg.Message)


        End Try
    End Sub
    Private Sub projectinvoicesGrd_RowEditing(sender As Object, e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles projectinvoicesGrd.RowEditing

    End Sub

    ''' <summary>
    ''' Header rows get sort tooltips, data rows get a shortened method label and a lock image, and
    ''' the footer gets totals. The footer event is raised after the data rows.
    ''' </summary>
    Protected Sub projectinvoiceslistHeader_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles projectinvoicesGrd.RowDataBound
        Dim i As Integer
        Dim uCtrlLabel As Label
        If e.Row.RowType = DataControlRowType.Header Then
            For i = 0 To projectinvoicesGrd.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & projectinvoicesGrd.Columns(i).HeaderText
                ' Column 8 overrides the header-derived tooltip with its own text.
                If i = 8 Then
                    e.Row.Cells(i).ToolTip = "Sort by Reimbursable Expense"
                End If
            Next
        End If
        'this procedure will resize memo fields

        On Error Resume Next
        ' From the On Error Resume Next above onward, a missing label or image skips only the
        ' failing statement instead of aborting the bind.
        If e.Row.RowType = DataControlRowType.DataRow Then
            uCtrlLabel = TryCast(e.Row.FindControl("invoicemethod"), Label)
            ' Spaces become hyphens, then text longer than 15 characters is cut to 14 characters
            ' plus "...". Example: "Time and Materials Plus" becomes "Time-and-Mater...". Text of
            ' exactly 15 characters is left as is.
            uCtrlLabel.Text = uCtrlLabel.Text.Replace(" ", "-")
            uCtrlLabel.Text = If(uCtrlLabel.Text.Length > 15, uCtrlLabel.Text.Substring(0, 14) + "...", uCtrlLabel.Text)

            uCtrlLabel = TryCast(e.Row.FindControl("islock"), Label)
            ' The image in cell 12 stays visible only when the row's islock label holds "1", which
            ' the query sets for exported invoices.
            If Not uCtrlLabel.Text = "1" Then
                Dim Img = TryCast(e.Row.Cells(12).Controls(1), Image)
                Img.Visible = False
            End If
        ElseIf e.Row.RowType = DataControlRowType.Footer Then
            ' Totals are read again from the database rather than summed from the bound rows.
            lf_FillInvoiceGridTotalDetail(e.Row)
        End If

    End Sub

    Protected Sub projectinvoicesGrd_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles projectinvoicesGrd.SelectedIndexChanged
        ' get the key for the selected row
        Dim selKey As Object = projectinvoicesGrd.SelectedDataKey.Value
    End Sub
    ''' <summary>
    ''' The new page index must be set before rebinding. Rebinding is needed because the grid's data
    ''' source does not survive the postback.
    ''' </summary>
    Protected Sub projectinvoicesGrd_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles projectinvoicesGrd.PageIndexChanging
        projectinvoicesGrd.PageIndex = e.NewPageIndex
        lf_FillInvoiceGrid()
    End Sub

    ''' <summary>
    ''' Runs in PreRender, after Page_Load and all event handlers, so it formats the final totals
    ''' text as currency.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.CURRENCY_TYPE, totalpaidTxt, projectbalanceTxt)
    End Sub

    ''' <summary>
    ''' First toggles the sort using the last field and order kept in ViewState, with a new field
    ''' starting at DESC. The column loop then rewrites the header CSS classes, and the clicked
    ''' column's current class overrides sortBy: NoSort or ASC becomes DESC, and DESC becomes ASC.
    ''' Column 0 is never examined.
    ''' </summary>
    Private Sub projectinvoicesGrd_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles projectinvoicesGrd.Sorting
        Dim sortcolumn As String
        If ViewState("fs_LastSortField") = e.SortExpression Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("sortBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("sortBy") = e.SortExpression & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("sortBy") = e.SortExpression & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression
            ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim grdColumnCount As Int32 = projectinvoicesGrd.Columns.Count - 1
        For ictr As Int32 = 1 To grdColumnCount
            'skip for select
            If projectinvoicesGrd.Columns(ictr).SortExpression = "" Then Continue For
            ' Example: clicking a column at index 3 whose header holds gridHeaderSortDESC sets its
            ' class to gridHeaderSortASC, sortcolumn to "3|gridHeaderSortASC" and sortBy to the
            ' expression plus " ASC".
            If e.SortExpression = projectinvoicesGrd.Columns(ictr).SortExpression Then
                If projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                    sortcolumn = ictr & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                    sortcolumn = ictr & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                    sortcolumn = ictr & "|gridHeaderSortASC"
                    ViewState("sortBy") = e.SortExpression & " ASC"
                ElseIf projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Contains("textalignright") Then
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If

            Else
                If projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass.Contains("textalignright") Then
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    projectinvoicesGrd.Columns(ictr).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next

        ' Saved per user as "index|class|sortBy", which fp_getGridSortOrder splits back on the
        ' next first load. If no column matched, the index segment is empty and the later CInt
        ' throws into that method's catch.
        Dim settingKey As String = "ProjectInvoiceSortOrder|" & Session("gs_user_Id").ToString
        Dim value As String = sortcolumn & "|" & ViewState("sortBy")
        gf_WriteSettings("", settingKey, value)
        ' DataSource is not kept across postbacks, so this refills the grid. The query uses the
        ' sortBy just written, which applies the new order.
        If projectinvoicesGrd.DataSource Is Nothing Then
            lf_FillInvoiceGrid()
        End If
        ' The grid is bound to a DataTable by lf_FillInvoiceGrid, so this cast gives Nothing and
        ' the method returns here. The ORDER BY in the query supplies the ordering.
        Dim dv As DataView = TryCast(projectinvoicesGrd.DataSource, DataView)
        If dv Is Nothing Then Return
        Dim dt As DataTable = dv.ToTable()
        If dt IsNot Nothing Then
            Dim dtv As New DataView(dt)
            dtv.Sort = ViewState("sortBy")
            projectinvoicesGrd.DataSource = dtv.ToTable
            projectinvoicesGrd.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Both clear buttons share this handler, and the sender's ID picks the box to empty. Page_Load
    ''' already copied the old text into Session earlier in this request, so Session shows the
    ''' cleared value only from the next request.
    ''' </summary>
    Protected Sub cmdcleardateFilter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            If DirectCast(sender, ImageButton).ID = "cmdclearfromdate" Then
                invoicefromdateTxt.Text = ""
            Else
                invoicetodateTxt.Text = ""
            End If

            lf_FillInvoiceGrid()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Script navigates the outermost window two frames up to the invoice list. The project id is
    ''' appended when Session holds one, and the closing quote is added on both paths.
    ''' </summary>
    Protected Sub lnkList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkList.Click
        Dim jScript As String = "javascript: parent.parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Project_Invoices"
        If (Session("pid") IsNot Nothing) And (Session("pid") <> String.Empty) Then
            jScript &= "&pid=" & Session("pid").ToString.Trim & "';"
        Else
            jScript &= "';"
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "redirct", jScript, True)
    End Sub
    ''' <summary>
    ''' Previews the invoice whose id the client stored in hdnSelInvId. If the preview sets
    ''' AbortTemplateLoad, the flag is cleared and no report window is opened.
    ''' </summary>
    Private Sub btnPreviewInvoice_Click(sender As Object, e As System.EventArgs) Handles btnPreviewInvoice.Click

        Invoice.gf_PreviewInvoice(hdnSelInvId.Value, False, "", False, False)
        If Session("AbortTemplateLoad") = True Then
            Session("AbortTemplateLoad") = False
            Exit Sub
        End If

        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
    End Sub
    ''' <summary>
    ''' Same flow as RunPrintStatement for the "Print Summary" report, which is looked up in Session
    ''' under "ReportDocument_Print Summary" before the popup opens.
    ''' </summary>
    Private Sub RunPrintSummary()
        Try
            Dim PrintSelection As Integer = 0
            Dim ReportTitle As String = "Print Summary"
            Dim ReportOption As String
            Dim ReportFormula As String
            Dim sReport As String
            Dim tSQLQuery As String = "select project_number from project where project_id='" & Session("pid").ToString & "'"
            Dim project_number As String = mdlData.gf_ExecuteQueryScalar(tSQLQuery, System.Web.HttpContext.Current.Session("cnGlobal"))
            ReportOption = "PROJNO = '" & project_number & "'"
            sReport = "ReportDocument_" & ReportTitle
            If report.PrintReport(ReportTitle, PrintSelection, ReportFormula, Nothing, Nothing, Nothing, False, ReportOption, "") = String.Empty Then
                If Session(sReport) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(sReport) & "','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ' needed for dynamic sorting on page, Disabling can't support dynamic sort
    Private Sub fp_getGridSortOrder()
        ' Reads the "index|class|sortBy" value written by projectinvoicesGrd_Sorting. With no
        ' saved value the default is invoice_date ascending. Right-aligned columns keep
        ' textalignright ahead of the restored class. A malformed value or an out-of-range index
        ' falls into the empty catch, leaving sortBy as it was when the failure occurred.
        Try
            Dim appName As String = ""
            Dim settingKey As String = "ProjectInvoiceSortOrder|" + Session("gs_user_Id")
            Dim strSortBy As String = gf_GetSettings(appName, settingKey, "", "String")
            If strSortBy = "" Then
                ViewState("sortBy") = "invoice_date ASC"
                Exit Sub
            Else
                ViewState("sortBy") = strSortBy.Split("|")(2)
                Dim valcol As Integer = CInt(strSortBy.Split("|")(0))
                If projectinvoicesGrd.Columns(valcol).HeaderStyle.CssClass.Contains("textalignright") Then
                    projectinvoicesGrd.Columns(valcol).HeaderStyle.CssClass = "textalignright " & strSortBy.Split("|")(1)
                Else
                    projectinvoicesGrd.Columns(valcol).HeaderStyle.CssClass = strSortBy.Split("|")(1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Selects the statement by the session's client id (CONID) rather than the project number. The
    ''' report window opens with the "_Blank" target name.
    ''' </summary>
    Private Sub rptPrintClientStatement_Click(sender As Object, e As EventArgs) Handles rptPrintClientStatement.Click
        Try
            Dim ReportTitle As String = "Invoice Statement by Client"
            Dim ReportOption As String
            Dim ReportFormula As String
            ReportOption = "CONID  = '" & Session("clientid").ToString & "'"
            Dim sReport As String

            sReport = "ReportDocument_" & ReportTitle
            If report.PrintReport(ReportTitle, 0, ReportFormula, Nothing, Nothing, Nothing, False, ReportOption, "") = String.Empty Then
                If Session(sReport) IsNot Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" + Server.UrlEncode(sReport) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region " Page Methods"


    ''' <summary>
    ''' Saves the dialog's dates as user settings, then reloads them through fp_fillDates so the
    ''' boxes show them in the user's format. It then calls Invoice.gf_GenerateInvoice. The results
    ''' "4" to "7" only set the client variable sDialog and keep the create link shown. Any other
    ''' non-empty result is a draft number, which is previewed and swaps in the draft links. An
    ''' empty result changes nothing.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Try
            gf_WriteSettings("", "INVOICEDATE", AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value))
            gf_WriteSettings("", "CUTOFENDDATE", AOCulture.gf_ConvertToSystemDate(hdncutofenddate.Value))
            If Not hdncutofstartdate.Value = "" Then
                gf_WriteSettings("", "CUTOFSTARTDATE", AOCulture.gf_ConvertToSystemDate(hdncutofstartdate.Value))
            Else
                ' An empty start date is stored as an empty string, so fp_fillDates later formats
                ' an empty value back into the box.
                gf_WriteSettings("", "CUTOFSTARTDATE", hdncutofstartdate.Value)
            End If
            '=================Following code has added to facilitate Get Date Format from DB. (Multicurrency)================================
            '03-11-2014
            fp_fillDates()
            Dim fcstartdate As Date
            Dim fcenddate As Date
            If Not cutofstartdateTxt.Text = "" Then
                fcstartdate = AOCulture.gf_ConvertToSystemDate(cutofstartdateTxt.Text)
            Else
                ' Day and month are both 1, so the implicit conversion gives 1 January 2000
                ' whether the culture reads day or month first.
                fcstartdate = "01/01/2000"
            End If
            If Not cutofenddateTxt.Text = "" Then
                fcenddate = AOCulture.gf_ConvertToSystemDate(cutofenddateTxt.Text)
            Else
                ' Without a cutoff end date, items up to today are included.
                fcenddate = Today.Date
            End If
            Dim strDraftNumber As String
            strDraftNumber = Invoice.gf_GenerateInvoice(Session("Pid").ToString, Me, AOCulture.gf_ConvertToSystemDate(hdninvoicedate.Value), fcstartdate, fcenddate, False, True, hdnPermitted.Value, hdnCustInvNo.Value)
            If strDraftNumber = "4" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 4;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf strDraftNumber = "5" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 5;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf strDraftNumber = "6" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 6;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf strDraftNumber = "7" Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "sDialog = 7;", True)
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
                lnkCreateInv.Visible = True
                Return
            ElseIf Not strDraftNumber = String.Empty Then
                lnkCreateInv.Visible = False
                lnkDeleteDraft.Visible = True
                lnkFinDraft.Visible = True
                Invoice.gf_PreviewInvoice(strDraftNumber, False, "", False, False)
                ' hdnChkPreview is cleared and hdnPermitted reset to "False" after a successful
                ' draft.
                hdnChkPreview.Value = ""
                hdnPermitted.Value = "False"
            End If

        Catch ex As Exception
            Trace.Warn(ex.Message)
            ' Any failure in saving settings or generating is traced and reported to the user with
            ' a single generic message.
            Alert.Show("The invoice could not be generated.")

        End Try

    End Sub

    ''' <summary>
    ''' Finalizes the project's draft through Invoice.finalizeInvoice. On success it refreshes the
    ''' stored project balances, recomputes the client's billing color and restores the create link.
    ''' On failure both draft links stay visible so the user can retry or delete.
    ''' </summary>
    Private Function fp_FinalizeDraft() As Boolean
        Dim success As Boolean
        Dim projGUID As Guid = Guid.Parse(Session("pid"))
        Dim sProjectId = projGUID.ToString()
        Dim sInvoiceNumber As String = ""
        If Invoice.finalizeInvoice(sProjectId, sInvoiceNumber) = True Then
            ' successfully created invoice
            Dim clientProjects As DataTable 'get client's allowable projects
            clientProjects = New DataTable
            ' Gets the client's project rows for ol_client 1 and the current project id. Only row
            ' 0 is used below.
            clientProjects = Project.gf_GetClientProjects(Guid.Parse(Session("clientid").ToString), 1, Session("pid").ToString())
            If Not (clientProjects Is Nothing OrElse clientProjects.Rows.Count <= 0) Then
                'Update project balance
                Dim _project As New Project
                ' Balances are parsed as Decimal and stored as Double. Update_project is then
                ' called for the project in row 0 and again for the session project.
                _project.clc_project_retainer_balance = CDbl(Decimal.Parse(clientProjects.Rows(0).Item("clc_project_retainer_balance")))
                _project.clc_t_project_balance = CDbl(Decimal.Parse(clientProjects.Rows(0).Item("clc_t_project_balance")))
                _project.Update_project((Guid.Parse(clientProjects.Rows(0).Item("project_id").ToString())), False)

                _project.Update_project((Guid.Parse(Session("pid"))), False)
            End If

            Contact.gf_BillingColor(Session("clientid").ToString())

            lnkCreateInv.Visible = True
            lnkDeleteDraft.Visible = False
            lnkFinDraft.Visible = False
        Else
            lnkDeleteDraft.Visible = True
            lnkFinDraft.Visible = True
        End If
        '=================Following code has added to facilitate Get Date Format from DB. (Multicurrency)================================
        '03-11-2014
        fp_fillDates()
        '03-11-2014
        Return success
    End Function

    ''' <summary>
    ''' Finds the project's draft invoice and deletes it through Invoice.deleteAnyInvoice. Only the
    ''' first row read is deleted. With no draft, success stays True, so the links are still reset
    ''' to the create state.
    ''' </summary>
    Private Sub fp_deleteDraft()
        ' will delete the draft invoice in the invoice table
        ' and then will clear all the references to the associated TimeCards and Expenses
        ' polled from the find draft invoice routine
        Dim sdr As SqlDataReader = Nothing
        Dim sqlNtv As New SQLNative
        Dim success As Boolean = True
        Try
            Dim sSQL As String = "SELECT invoice_id, alt_invoice_number from invoice " & _
                "WHERE project_id = '" & Session("pid") & "' AND flag_draft = 1"
            sdr = sqlNtv.ExecuteSqlReader(sSQL)
            If sdr.HasRows Then
                sdr.Read()
                success = Invoice.deleteAnyInvoice(sdr(0).ToString(), Session("pid").ToString(), Session("gs_ol_client").ToString(), True)
                ' should be clear of all time card and expense references
            End If
            If success Then
                lnkCreateInv.Visible = True
                lnkDeleteDraft.Visible = False
                lnkFinDraft.Visible = False
            End If
        Catch ex As Exception
            Trace.Warn(ex.Message)
            Alert.Show("The draft invoice could not be deleted.")
        Finally
            ' The reader is closed in Finally so it is released even when the delete throws.
            If sdr IsNot Nothing Then sdr.Close()
        End Try
        '=================Following code has added to facilitate Get Date Format from DB. (Multicurrency)================================
        '03-11-2014
        fp_fillDates()
        '03-11-2014
    End Sub


    ''' <summary>
    ''' Called from Page_Load as "sendEmails" with the flag check skipped and EMAIL mode. For each
    ''' checked row it looks up the invoice's client, project and number, then the project contact's
    ''' billing email. Invoice numbers and subject segments are accumulated, and one
    ''' gf_PreviewInvoice call at the end covers all selected invoices.
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, Optional ByVal strOption As String = "Client", Optional ByVal pToEmailOrToPDF As String = "EMAIL")
        Dim strToEmail As String = ""
        Dim strSubject As String = ""
        Dim strclientFlagStr As String = String.Empty
        Dim strClientID As String = ""
        Dim strConEmail As String = ""
        Dim strConFName As String = ""
        Dim strConLName As String = ""
        Dim strFullName As String = ""
        Dim strProjMgrFullName As String = ""

        Dim strSQL As String = ""
        Dim strProjId As String = ""
        Dim strCCEmail As String = ""
        Dim strClientEmail As String = ""
        Dim strClientName As String = ""
        Dim strProjectNumber As String = ""
        Dim strOwnerEmail As String = ""
        Dim strMailAttachementName() As String
        Dim strMailAttachementPath() As String
        Dim strMsgBody As String = ""
        Dim strUserFullName As String = ""

        Dim strProjectName As String = ""
        Dim objHshTable As Hashtable
        Dim blnInvoiceFlag As Boolean = False

        Dim strInvoiceID As String = ""
        Dim rptDocument As report
        Dim ReportName As String = ""
        Dim ReportFullName As String = ""
        Dim ReportTitle As String = ""
        Dim ReportPath As String = ""

        Dim strInvoiceNumbers As String = ""

        ReDim strMailAttachementName(0)
        ReDim strMailAttachementPath(0)

        Dim cmd As New SqlCommand
        Dim objReaderGetInfo As SqlDataReader = Nothing
        Dim invoice_number As String = ""

        Dim i As Integer
        Dim intTotalRecCount As Integer

        Dim blnShowPreview As Boolean
        Dim tempString As String = ""
        intTotalRecCount = fp_getGridSelectedItemsCount()
        objHshTable = New Hashtable
        ' The limit is checked before any lookup. With nothing selected the method still reaches
        ' the final preview call, passing empty lists.
        If intTotalRecCount > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
            Exit Sub
        End If

        Session("UniqueKeyInvoice") = 0
        ' Records in Session whether all selected invoices go into a single email. The flag is
        ' also passed to the final preview call.
        If intTotalRecCount > 1 Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If

        For i = 0 To projectinvoicesGrd.Rows.Count - 1
            If Not (CType(projectinvoicesGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked) Then
                Continue For
            End If

            strInvoiceID = CType(projectinvoicesGrd.Rows(i).FindControl("invoiceid"), HiddenField).Value
            If pToEmailOrToPDF = "EMAIL" Then
                If skipEmailFlagCheck = False Then
                    If Not strclientFlagStr = "-1" Then
                        Continue For
                    End If
                End If
                ' Check for Email setup information at the time of viewing Invoice from the Billing Tab of project
                'This code is involved for sending Email, But it starts processing for PDF also.

                strSQL = "SELECT  p.contact_id AS ClientID, " & _
                    "P.project_id AS ProjectID, I.Invoice_number FROM project P " & _
                    "INNER JOIN invoice I ON P.project_id = I.project_id " & _
                    "WHERE I.invoice_id = @invoiceId;"

                ' The same SqlCommand is reused for both queries, so its parameters are cleared
                ' per row before the invoice id is bound.
                cmd.CommandText = strSQL
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@invoiceId", strInvoiceID)
                cmd.Connection = Session("cnGlobal")
                objReaderGetInfo = cmd.ExecuteReader
                strClientEmail = ""

                If (objReaderGetInfo.Read()) Then
                    Try
                        strClientID = objReaderGetInfo("ClientID").ToString() & ""
                        strProjId = objReaderGetInfo("ProjectID").ToString() & ""
                        invoice_number = objReaderGetInfo("invoice_number").ToString() & ""
                        ' Numbers end with a comma, e.g. "1001,1002," for two invoices.
                        strInvoiceNumbers = strInvoiceNumbers & objReaderGetInfo("invoice_number").ToString() & ","
                    Catch e As Exception
                    Finally
                        objReaderGetInfo.Close()
                    End Try
                    ' Takes the first communication of the given type on a billing-flagged address
                    ' of the project's contact. With no match, strClientEmail stays empty for this
                    ' row.
                    strSQL = "SELECT P.contact_id, CC.description AS ClientEmail " & _
                 "FROM project P INNER JOIN contact C ON P.contact_id = C.contact_id " & _
                 "INNER JOIN address A On C.contact_id = A.contact_id " & _
                 "INNER JOIN communications CC ON A.address_id = CC.address_id " & _
                 "WHERE P.project_id = '" & strProjId & "' AND " & _
                "communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"
                    Try
                        cmd.CommandText = strSQL
                        cmd.Connection = Session("cnGlobal")
                        objReaderGetInfo = cmd.ExecuteReader
                        If (objReaderGetInfo.Read()) Then
                            strClientEmail = objReaderGetInfo("ClientEmail") & ""
                        End If
                    Catch e As Exception
                    Finally
                        objReaderGetInfo.Close()
                    End Try
                End If
            End If

            'Added invoice_number to ToEmail Subject
            If pToEmailOrToPDF = "EMAIL" Then
                ' Also closes a reader left open when the invoice lookup returned no row. Calling
                ' Close on an already closed SqlDataReader has no effect.
                objReaderGetInfo.Close()
                Dim strCompanyShortName As String = Session("gs_CoName")
                ' Each selected invoice adds one segment shaped "email|. Invoice No. 1001 from
                ' CompanyName for ProjectName.|" to tempString, so segments are separated by the
                ' ".|" and "|." markers.
                strClientEmail = strClientEmail + "|."

                strSQL = "SELECT Project_Name FROM Project WHERE Project_ID='" & strProjId & "';"
                strClientEmail = strClientEmail & " Invoice No. " & invoice_number & " from " & strCompanyShortName & " for " & mdlData.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                tempString = tempString & strClientEmail & ".|"
            End If
            If strOption = "No Preview" Then
                blnShowPreview = True
            Else
                blnShowPreview = False
            End If

            ' In PDF mode only the first selected invoice is processed.
            If pToEmailOrToPDF = "PDF" Then
                Exit For
            End If

        Next
        ' A single call hands over the comma-separated invoice numbers, the accumulated subject
        ' segments and the single-email flag.
        Invoice.gf_PreviewInvoice(strInvoiceNumbers, True, tempString, Session("gbAttachInvtoSingleEmail"), False)
    End Sub

    ''' <summary>
    ''' Counts the checked select boxes in the rows of the current page. Any exception returns 0.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Dim i As Integer
        Dim count As Integer = 0
        Try
            For i = 0 To projectinvoicesGrd.Rows.Count - 1
                If CType(projectinvoicesGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                    count = count + 1
                End If
            Next
            Return count
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads the last saved invoice, cutoff end and cutoff start dates from user settings and
    ''' formats them in the user's date format. It writes each into both its hidden field and its
    ''' text box, so a later btnGenerateInvoice_Click reads back the same values. It also shows the
    ''' next invoice number without incrementing it.
    ''' </summary>
    Private Sub fp_fillDates()
        Dim strFdate As String
        Dim strETDate As String
        Dim strSTDate As String
        strFdate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "INVOICEDATE", "", "String"))
        strETDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFENDDATE", "", "String"))
        strSTDate = AOCulture.gf_ApplyDateFormat(gf_GetSettings("", "CUTOFSTARTDATE", "", "String"))
        hdncutofenddate.Value = strETDate
        hdninvoicedate.Value = strFdate
        invoicedateTxt.Text = strFdate
        txtInvNum.Text = Invoice.invoiceNumber_increment(False)
        cutofenddateTxt.Text = strETDate
        hdncutofstartdate.Value = strSTDate
        cutofstartdateTxt.Text = strSTDate
    End Sub

End Class
End Namespace
