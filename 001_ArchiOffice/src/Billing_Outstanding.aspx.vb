Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Public Class Billing_Outstanding
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every request first checks that the session still holds its own session id under "ID". If
    ''' the value is missing or different, the request gets the timeout message and Response.End
    ''' stops it, so nothing below runs for an expired session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If


        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' The project security value is fetched once and cached in the session, so later loads
            ' reuse it. Position 79 of that value set to "0" clears hdnViewInv, which passes the
            ' no-view-invoice rule to the client side.
            If (Session("ProjectSec") Is Nothing) Then
                Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)
            End If
            If Session("ProjectSec")(79) = "0" Then
                hdnViewInv.Value = "0"
            End If
            ' On first load the order matters. The filter lists must be bound before fillGrid
            ' reads their selected values. fp_getGridSortOrder must put the saved "sortBy" in
            ' ViewState and restore the header arrow before fillGrid sorts by it.
            fpFillFilters()
            fp_getGridSortOrder()
            fillGrid()
        Else
            ' On postback, the control named as the event source picks the action.
            ' "generateInvoice" previews the invoice named in the event argument, and "sendEmails"
            ' emails the checked rows.
            Dim controlName As String = Page.Request.Params.Get(postEventSourceID)
            If controlName = "generateInvoice" Then
                Invoice.gf_PreviewInvoice(Page.Request.Params.Get(postEventArgumentID), False, "", False, False)

                ' AbortTemplateLoad is a one-shot flag. It is cleared and the report window is not
                ' opened; when it is not set, a popup opens the report center to show the
                ' generated preview.
                If Session("AbortTemplateLoad") = True Then
                    Session("AbortTemplateLoad") = False
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectOptions), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=""','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If

            End If


            '***************Send emails
            If Request.Form(postEventSourceID).Trim = "sendEmails" Then
                ' The event argument must read as a Boolean, because a value that can't be
                ' converted throws here. It becomes openMultiWindow, which decides whether the
                ' selected invoices go into one email or separate windows.
                Dim pblnLoadFromSearchClicked As Boolean = CType(Request.Form(postEventArgumentID).Trim(), Boolean)
                fp_EmailInvoices(True, "Client", "EMAIL", pblnLoadFromSearchClicked)

            End If
            If controlName = "startTxt" Then
                fillGrid()
            End If
        End If
        ' The display format is stripped from the date boxes during Load, so the change handlers
        ' that run after Load give fillGrid raw dates to parse. Page_PreRender puts the format
        ' back before the page is rendered.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.Date_Long, startTxt, toTxt)
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.BillingPayments, "Outstanding", "")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the current filters and sort, then fills the count and totals labels.
    ''' Every filter-change handler, paging, sorting and the clear-date buttons call it. Any
    ''' exception, such as a malformed GUID in a list value, is only written to the trace, and the
    ''' grid keeps its previous state.
    ''' </summary>
    Private Sub fillGrid()
        Try
            ' The page size comes from the rows-per-page list on every refresh, so a change there
            ' takes effect on the next bind.
            outstandingGrd.PageSize = CType(ddlrowsno.SelectedValue, Integer)

            Dim projID As Guid?

            ' An empty value or Guid.Empty leaves the filter as Nothing, meaning no restriction.
            ' The blank first item that fpFillFilters adds to each list carries Guid.Empty, so
            ' picking it clears that filter.
            If Not String.IsNullOrEmpty(ddlprojects.SelectedValue) Then
                If Guid.Parse(ddlprojects.SelectedValue) <> Guid.Empty Then
                    Dim tID As New Guid(ddlprojects.SelectedValue)
                    projID = tID
                End If
            End If
            Dim clientID As Guid?
            If Not String.IsNullOrEmpty(ddlclients.SelectedValue) Then
                If Guid.Parse(ddlclients.SelectedValue) <> Guid.Empty Then
                    Dim tID As New Guid(ddlclients.SelectedValue)
                    clientID = tID
                End If
            End If
            Dim principalID As Guid?
            If Not String.IsNullOrEmpty(ddlprincipal.SelectedValue) Then
                If Guid.Parse(ddlprincipal.SelectedValue) <> Guid.Empty Then
                    Dim tID As New Guid(ddlprincipal.SelectedValue)
                    principalID = tID
                End If
            End If
            ' With no usable start date, the lower bound is today minus 200 years. In practice
            ' this includes every invoice, and the same fallback applies whether the box is empty
            ' or unparsable.
            Dim fromDate As Date
            If Not String.IsNullOrEmpty(startTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), fromDate) Then
                    fromDate = DateTime.Now.AddYears(-200).Date
                End If
            Else
                fromDate = DateTime.Now.AddYears(-200).Date
            End If
            ' The upper bound has two fallbacks. Unparsable text gives DateTime.MaxValue minus 500
            ' years, which is 31 Dec 9499. An empty box gives today plus 100 years. Either one
            ' leaves the range effectively open.
            Dim toDate As Date
            If Not String.IsNullOrEmpty(toTxt.Text) Then
                If Not Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), toDate) Then
                    toDate = DateTime.MaxValue.AddYears(-500).Date
                End If
            Else
                toDate = DateTime.Now.AddYears(100).Date
            End If
            Dim invmethod As String
            If Not String.IsNullOrEmpty(ddlinvmethod.SelectedValue) Then
                invmethod = ddlinvmethod.SelectedValue
            Else
                invmethod = String.Empty
            End If
            ' An aging value of "0" means no aging filter. Any other value must parse as a Short,
            ' or the exception ends the refresh.
            Dim aging As Short = 0
            If ddlaging.SelectedValue <> "0" Then
                aging = Short.Parse(ddlaging.SelectedValue)
            End If
            Dim dt As DataTable = Invoice.gf_GetBillingOutstandings(projID, fromDate, toDate, clientID, principalID, invmethod, aging)
            If dt IsNot Nothing Then
                Dim dv As New DataView(dt)
                ' The sort expression kept in ViewState, such as "invoice_date ASC", orders the
                ' rows before binding. Sorting in ViewState lets the order survive paging and
                ' filter postbacks.
                dv.Sort = CType(ViewState("sortBy"), String)

                outstandingGrd.DataSource = dv.ToTable()
                outstandingGrd.DataBind()

            End If
            ' The totals use Compute over the whole result table, not the visible page. For
            ' example, 25 invoices shown 10 per page still report the count and sums of all 25. An
            ' empty table gives DBNull sums, which show as empty text.
            lblNo.Text = dt.Rows.Count
            lblInvTotals.Text = dt.Compute("Sum(AMT)", "").ToString
            lblBalanceDue.Text = dt.Compute("Sum(REMAINING)", "").ToString
            lblTotalPaid.Text = dt.Compute("Sum(PAID)", "").ToString
        Catch ex As Exception
            Trace.Write(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The new page index must be set before rebinding, because fillGrid binds whatever page the
    ''' grid is set to.
    ''' </summary>
    Protected Sub outstandingGrd_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs) Handles outstandingGrd.PageIndexChanging
        outstandingGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    ''' <summary>
    ''' Toggles the sort on a header click. Clicking the same column flips between ASC and DESC, and
    ''' clicking a new column starts at DESC. The grid is rebound, the header arrows are updated,
    ''' and the choice is saved per user so fp_getGridSortOrder can restore it on the next visit.
    ''' </summary>
    Protected Sub outstandingGrd_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles outstandingGrd.Sorting

        Dim i As Integer
        Dim result As String

        If CType(Me.ViewState("fs_LastSortField"), String) = e.SortExpression Then
            If CType(Me.ViewState("fs_LastSortOrder"), String) = "ASC" Then
                Me.ViewState("sortBy") = e.SortExpression + " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBy") = e.SortExpression + " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBy") = e.SortExpression + " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If
        ' fillGrid binds with the value set above. The loop below then works out "sortBy" again
        ' from the column's current header class, and that second value is the one saved and used
        ' by later fillGrid calls.
        fillGrid()
        Me.ViewState("sortBy") = e.SortExpression
        ' The loop starts at column 1, so column 0 never takes part in the arrows. Columns without
        ' a sort expression keep their header class.
        For i = 1 To outstandingGrd.Columns.Count - 1
            If outstandingGrd.Columns(i).SortExpression = "" Then Continue For
            If e.SortExpression = outstandingGrd.Columns(i).SortExpression Then
                ' The header class holds the arrow state: NoSort goes to DESC, ASC goes to DESC,
                ' and DESC goes to ASC. Any other class is reset to NoSort. A "textalignright"
                ' class is kept when resetting, so alignment is not lost.
                If outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then
                    'this is the sort by column and the arrow was not set to UP so change it
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                    result = i & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortBy") = e.SortExpression + " DESC"
                ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then
                    'this is the sort by column and the arrow was set to UP so change it to down
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                    result = i & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortBy") = e.SortExpression + " DESC"
                ElseIf outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then
                    'this is the sort by column and the arrow was set to DOWN so change it to UP
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = outstandingGrd.Columns(i).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                    result = i & "|" & "gridHeaderSortASC"
                    Me.ViewState("sortBy") = e.SortExpression + " ASC"
                Else
                    If outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        outstandingGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If

                End If
            Else
                If outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        ' The saved value has the form "columnIndex|headerClass|sortBy", for example
        ' "4|gridHeaderSortASC|invoice_date ASC". fp_getGridSortOrder splits it into those three
        ' parts by position.
        Dim key As String = "BillingOutstandingSortOrder|" + Session("gs_user_Id").ToString()
        Dim value As String = result & "|" & Me.ViewState("sortBy")
        gf_WriteSettings("", key, value)
        Dim dv As DataView = TryCast(outstandingGrd.DataSource, DataView)
        If dv Is Nothing Then
            Return
        Else

            Dim dt As DataTable = dv.ToTable()
            If dt Is Nothing Then
                Return
            End If

            Dim dataView As New DataView(dt)
            dataView.Sort = CType(ViewState("sortBy"), String)

            outstandingGrd.DataSource = dataView.ToTable()
            outstandingGrd.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Prepares each rendered row. Header cells get a sort tooltip, and data cells get their own
    ''' text as tooltip so truncated values can still be read in full. Long billing method names are
    ''' abbreviated, long text in cells 5 and 6 is cut, and the payment button is wired to match the
    ''' user's rights. Any error is swallowed, so one bad row doesn't stop the grid from rendering.
    ''' </summary>
    Protected Sub outstandingGrd_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles outstandingGrd.RowDataBound
        Try

            If e.Row.RowType = DataControlRowType.Header Then
                For i As Integer = 0 To outstandingGrd.Columns.Count - 1
                    If Not String.IsNullOrEmpty(outstandingGrd.Columns(i).HeaderText) Then
                        e.Row.Cells(i).ToolTip = "Sort by " + outstandingGrd.Columns(i).HeaderText
                    End If
                Next
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then
                For i As Integer = 0 To outstandingGrd.Columns.Count - 1
                    ' Tooltips are set before the abbreviation and truncation below, so they keep
                    ' the full original text.
                    e.Row.Cells(i).ToolTip = e.Row.Cells(i).Text
                Next
            End If

            If e.Row.RowType = DataControlRowType.DataRow Then

                If e.Row.Cells(3).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                    e.Row.Cells(3).Text = "DSE/DPE"
                ElseIf e.Row.Cells(3).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                    e.Row.Cells(3).Text = "POC"
                End If
                ' Text longer than 18 characters is cut to its first 15 plus "...", giving 18
                ' characters. For example, a 25-character client name shows as 15 characters and
                ' "...".
                If e.Row.Cells(5).Text.Length > 18 Then
                    e.Row.Cells(5).Text = e.Row.Cells(5).Text.Substring(0, 15) + "..."
                End If
                If e.Row.Cells(6).Text.Length > 18 Then
                    e.Row.Cells(6).Text = e.Row.Cells(6).Text.Substring(0, 15) + "..."
                End If

                ' Position 3 of the billing security value set to "1" allows creating a
                ' transaction. The button then opens a new transaction for the project id in cell
                ' 0; otherwise it shows the security message and cancels the click.
                If Not Session("BillingSec") Is Nothing AndAlso Session("BillingSec")(3) = "1" Then

                    CType(e.Row.FindControl("cmd_MakePayments"), Image).Attributes.Add("onclick", "window.open('TransactionDetail.aspx?ProjectID=" _
                                    + e.Row.Cells(0).Text + "&TransID=New','TransactionDetail','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=765,width=965,left=150,top=40');")
                Else
                    CType(e.Row.FindControl("cmd_MakePayments"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Create Transaction', 'Billing & Payments');return false;")
                End If


            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub ddlprojects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlprojects.SelectedIndexChanged
        fillGrid()
    End Sub

    Protected Sub ddlclients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlclients.SelectedIndexChanged
        fillGrid()
    End Sub

    Protected Sub ddlprincipal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlprincipal.SelectedIndexChanged
        fillGrid()
    End Sub

    Protected Sub ddlaging_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlaging.SelectedIndexChanged
        fillGrid()
    End Sub

    Protected Sub startTxt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles startTxt.TextChanged
        fillGrid()
    End Sub

    Protected Sub toTxt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles toTxt.TextChanged
        fillGrid()
    End Sub

    Protected Sub ddlinvmethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlinvmethod.SelectedIndexChanged
        fillGrid()
    End Sub

    ''' <summary>
    ''' Binds the principal, client and project filter lists. Each list holds only values that
    ''' appear on invoices of the session's organization that are not fully paid. Each list starts
    ''' with a blank item whose value is Guid.Empty, which fillGrid reads as no filter.
    ''' </summary>
    Private Sub fpFillFilters()

        Dim dr As DataRow
        Dim dt As DataTable
        ' The organization id from the session is embedded with its single quotes doubled. A NULL
        ' fully-paid flag counts as unpaid.
        Dim strSQL As String = " SELECT DISTINCT C.contact_name, I.principle_id" & _
            " FROM invoice I" & _
            " INNER JOIN user_table U ON I.principle_id = U.user_id " & _
            " INNER JOIN contact C ON U.contact_id = C.contact_id" & _
            " WHERE I.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client").ToString.Replace("'", "''") & "' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) " & _
            " ORDER BY C.contact_name ASC"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        ' The blank row is inserted at position 0 after the query's ORDER BY, so it stays at the
        ' top of the sorted names.
        dr = dt.NewRow
        dr(0) = ""
        dr(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlprincipal.DataSource = dt
        ddlprincipal.DataTextField = "contact_name"
        ddlprincipal.DataValueField = "principle_id"
        ddlprincipal.DataBind()
        dt.Dispose()

        strSQL = " SELECT DISTINCT C.contact_name, I.contact_id" & _
            " FROM invoice I" & _
            " INNER JOIN contact C ON I.contact_id = C.contact_id " & _
            " WHERE I.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client").ToString.Replace("'", "''") & "' AND (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0) " & _
            " ORDER BY C.contact_name ASC "

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr(0) = ""
        dr(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlclients.DataSource = dt
        ddlclients.DataTextField = "contact_name"
        ddlclients.DataValueField = "contact_id"
        ddlclients.DataBind()
        dt.Dispose()

        strSQL = "SELECT DISTINCT P.project_number + ' : ' + P.project_name as projectNameFull, " & _
            " I.project_id" & _
            " FROM invoice I" & _
            " INNER JOIN project  P ON I.project_id = P.project_id" & _
            " WHERE I.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client").ToString.Replace("'", "''") & "' " & _
            " AND  (I.flag_fully_paid IS NULL OR I.flag_fully_paid = 0)" & _
            " ORDER BY projectNameFull ASC "

        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        dr = dt.NewRow
        dr(0) = ""
        dr(1) = Guid.Empty
        dt.Rows.InsertAt(dr, 0)
        ddlprojects.DataSource = dt
        ddlprojects.DataTextField = "projectNameFull"
        ddlprojects.DataValueField = "project_id"
        ddlprojects.DataBind()
        dt.Dispose()

    End Sub
    ''' <summary>
    ''' Loads every non-draft invoice with the invoice list's shared SQL and stores it as the
    ''' searched result set. It then sends the parent window to the invoice list, with a return page
    ''' pointing back here.
    ''' </summary>
    Protected Sub lnkList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkList.Click
        Dim dt As New DataTable
        Dim strSQL As String = InvoiceList.gs_SQL + " invoice " + InvoiceList.gs_JoinClaus + " WHERE ISNULL(invoice.flag_draft, 0) = 0"
        dt = gf_GetDataTable2(CType(Context.Session("cnGlobal"), SqlConnection), strSQL)
        If dt IsNot Nothing Then
            SearchedResultSet.FillSearchedResultSet(Me, "Invoice", dt)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript: parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&requestFromSearch=true&ReturnPage=Billing_Outstanding';", True)
        End If
    End Sub
    ''' <summary>
    ''' One handler serves both clear buttons and tells them apart by the sender's ID. Whichever
    ''' date was cleared, the grid is refreshed, and an empty box falls back to the open bounds in
    ''' fillGrid.
    ''' </summary>
    Protected Sub cmdcleardate_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles _
        cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            If CType(sender, ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""
            ElseIf CType(sender, ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If
            fillGrid()
        Catch ex As Exception


        End Try

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date_Long, startTxt, toTxt)

        AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyAbbreviated, lblBalanceDue, lblInvTotals, lblTotalPaid)

    End Sub

    ''' <summary>
    ''' Restores the per-user sort saved by outstandingGrd_Sorting. With no saved setting, it
    ''' defaults to invoice_date ascending. Otherwise the saved sort expression goes into ViewState
    ''' and the saved column's header class is restored, keeping right alignment. A malformed
    ''' setting or an out-of-range column index throws and is silently ignored.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim appName As String = ""
            Dim key As String = "BillingOutstandingSortOrder|" + Session("gs_user_Id")
            Dim result As String = gf_GetSettings(appName, key, "", "String")
            If result = "" Then
                Me.ViewState("sortBy") = "invoice_date ASC"
            Else
                Me.ViewState("sortBy") = result.Split("|")(2)
                Dim i As Integer = CInt(result.Split("|")(0))

                If outstandingGrd.Columns(i).HeaderStyle.CssClass.Contains("textalignright") Then
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = "textalignright " & result.Split("|")(1)
                Else
                    outstandingGrd.Columns(i).HeaderStyle.CssClass = result.Split("|")(1)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlrowsno.SelectedIndexChanged
        fillGrid()
    End Sub
    ''' <summary>
    ''' Gathers the checked invoices on the current grid page, looks up each one's project and
    ''' billing email, and builds the invoice number list and attachment descriptors. It then hands
    ''' them to Invoice.gf_PreviewInvoice in one call. The shared SqlCommand is reused for every
    ''' query, with its parameters cleared each time.
    ''' </summary>
    Private Sub fp_EmailInvoices(ByVal skipEmailFlagCheck As Boolean, _
                           Optional ByVal strOption As String = "Client", _
                           Optional ByVal pToEmailOrToPDF As String = "EMAIL", _
                           Optional ByVal openMultiWindow As Boolean = False)
        Dim s As String = "" 'used for firstname

        Dim cmd As SqlCommand
        Dim dbReader As SqlDataReader = Nothing

        Dim sql As String

        Dim gsAttachments As String = ""
        Dim strMessage As String = ""
        Dim strPrincipal As String = ""
        Dim strConsultant As String = ""
        Dim strClient As String = ""
        Dim strProject As String = ""
        Dim strInvoiceNum As String = ""
        Dim strInvoiceNumListPrinted As String = ""
        Dim strProjectId As String = ""
        Dim _lngTotalInvoices = 0
        Dim _objList As Hashtable

        Dim attachArray(), subjectArray() As String
        Dim strEmailList As String
        Dim strToEmail As String = ""
        Dim strEmailSub As String = ""
        attachArray = New String(0) {}
        subjectArray = New String(0) {}
        Dim strFirstName As String = ""
        Dim strExtra As String = ""
        Dim rowIndex As Integer = 0
        Dim invoice_id As String = ""
        Dim templateName As String = ""
        Dim projectNumber As String = ""

        Dim objReportOptions As report
        Dim lngTotalSelectedInvoices As Integer
        Dim projectName As String = ""

        '****************************

        Dim selectedItemsCount As Integer = 0
        Dim ii As Integer = 0
        Dim invCount = 0
        cmd = New SqlCommand
        Dim _blnIsBlankInvoiceGenerated As Boolean = False
        lngTotalSelectedInvoices = fp_getGridSelectedItemsCount()

        _objList = New Hashtable

        ' Past 10 selected invoices, the user is warned and nothing is sent. Exactly 10 is still
        ' allowed.
        If lngTotalSelectedInvoices > 10 Then
            Alert.Show("You can email only 10 invoices at a time.")
            Return
        End If
        Session("UniqueKeyInvoice") = 0

        ' More than one invoice with openMultiWindow False means all invoices are attached to a
        ' single email. The flag is kept in the session and also passed to gf_PreviewInvoice at
        ' the end.
        If lngTotalSelectedInvoices > 1 And openMultiWindow = False Then
            Session("gbAttachInvtoSingleEmail") = True
        Else
            Session("gbAttachInvtoSingleEmail") = False
        End If

        ' Only the rows of the page now shown can be read here, so checked boxes on other grid
        ' pages are not included.
        For i As Integer = 0 To outstandingGrd.Rows.Count - 1
            If Not CType(outstandingGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                Continue For
            End If
            invoice_id = CType(outstandingGrd.Rows(i).FindControl("invoiceid"), HiddenField).Value
            If pToEmailOrToPDF = "EMAIL" Then



                '*************get email
                If Not (skipEmailFlagCheck) Then
                    ' When the flag check is not skipped, a row goes on only if templateName is
                    ' "-1".
                    If templateName <> "-1" Then
                        Continue For
                    End If

                End If

                sql = "SELECT  p.contact_id AS ClientID, " & _
                      "P.project_id AS ProjectID, I.Invoice_number FROM project P" & _
                      " INNER JOIN invoice I ON P.project_id = I.project_id WHERE I.invoice_id = @invoiceId;"
                cmd.CommandText = sql
                cmd.Connection = CType(Session("cnGlobal"), Data.SqlClient.SqlConnection)
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@invoiceId", invoice_id)
                dbReader = cmd.ExecuteReader
                strToEmail = ""
                If dbReader.Read Then
                    Try
                        strClient = dbReader("ClientID").ToString & ""
                        strProjectId = dbReader("ProjectID").ToString & ""
                        strInvoiceNum = dbReader("invoice_number").ToString & ""
                        ' Each invoice number is added with a trailing comma, so two invoices give
                        ' a list such as "1001,1002,". That list names the invoices for
                        ' gf_PreviewInvoice.
                        strInvoiceNumListPrinted = strInvoiceNumListPrinted + dbReader("invoice_number").ToString & ","
                    Catch ex As Exception

                    Finally
                        dbReader.Close()
                    End Try

                    ' Looks up the client's email through the project's contact, using only
                    ' billing addresses and the fixed communication type id. If several match, the
                    ' first row read is taken. If none match, strToEmail stays empty.
                    sql = "SELECT P.contact_id," & _
                            " CC.description AS ClientEmail" & _
                            " FROM project P" & _
                            " INNER JOIN contact C ON P.contact_id = C.contact_id" & _
                            " INNER JOIN address A On C.contact_id = A.contact_id" & _
                            " INNER JOIN communications CC ON A.address_id = CC.address_id" & _
                            " WHERE P.project_id = @projectId AND communication_type_id='00000002-0000-0000-0000-000000000000' AND A.billing_flag = 1;"
                    Try
                        cmd.CommandText = sql
                        cmd.Connection = CType(Session("cnGlobal"), Data.SqlClient.SqlConnection)
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@projectId", strProjectId)

                        dbReader = cmd.ExecuteReader
                        If dbReader.Read Then
                            strToEmail = dbReader("ClientEmail") & ""
                        End If
                    Catch ex As Exception

                    Finally
                        dbReader.Close()
                    End Try
                End If
            End If


            If pToEmailOrToPDF = "EMAIL" Then
                dbReader.Close()

                Dim defaultCompanyName As String = CType(Session("gs_CoName"), String)

                ' Each descriptor has the form "email|. Invoice No. N from Company for
                ' ProjectName.|". For example, email X, invoice 1001, company Co and project Tower
                ' give "X|. Invoice No. 1001 from Co for Tower.|". Descriptors are appended in
                ' selection order.
                strEmailList = strToEmail & "|."
                sql = "SELECT Project_Name FROM Project WHERE Project_ID='" & strProjectId.Replace("'", "''") & "';"

                strPrincipal = strEmailList + " Invoice No. " + strInvoiceNum + " from " + defaultCompanyName + " for " + mdlData.gf_ExecuteQueryScalar(sql, CType(Session("cnGlobal"), Data.SqlClient.SqlConnection))
                gsAttachments = gsAttachments + strPrincipal + ".|"
            End If

            If strOption = "No Preview" Then
                _blnIsBlankInvoiceGenerated = True
            Else
                _blnIsBlankInvoiceGenerated = False
            End If
            ' In PDF mode only the first checked row is processed before the loop ends.
            If pToEmailOrToPDF = "PDF" Then

                Exit For

            End If
        Next


        Invoice.gf_PreviewInvoice(strInvoiceNumListPrinted, True, gsAttachments, CType(Session("gbAttachInvtoSingleEmail"), Boolean), openMultiWindow)

    End Sub
    ''' <summary>
    ''' Counts the checked select boxes among the grid's current page rows. A row without the
    ''' checkbox, or any other error, makes the whole count 0, which lets the email path go ahead
    ''' without the 10-invoice warning.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Try
            Dim selectedItemsCount As Integer = 0
            For i As Integer = 0 To outstandingGrd.Rows.Count - 1
                If CType(outstandingGrd.Rows(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                    selectedItemsCount = selectedItemsCount + 1
                End If

            Next
            Return selectedItemsCount
        Catch ex As Exception
            Return 0
        End Try
    End Function


End Class
