Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Code-behind for a page that lists the projects of the current ol_client in projectsGrd, with
''' filter lists, sorting, paging, page and grand totals, a link to the project search list and a
''' button that makes invoices for the ticked rows.
''' </summary>
Public Class Billing_Projects
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' GUIDs of every project left after filtering, not only those on the current grid page;
    ''' fillGrid rebuilds it and stores it in both ViewState and Session, where fpFillFilters and
    ''' lnkList_Click read it back on later requests.
    ''' </summary>
    Dim lst_PID As List(Of Guid)
    ''' <summary>
    ''' Running sums that projectsGrd_RowDataBound adds to once per data row; callers zero them
    ''' before DataBind and copy them to the lblP labels afterwards, so they cover only the rows
    ''' bound in that pass, that is the current grid page.
    ''' </summary>
    Dim iINvTot, iPbal, iInvd, iPaid As Decimal

    ''' <summary>
    ''' Order matters on first load: fp_getGridSortOrder must set ViewState("sortBy") before
    ''' fillGrid binds, and fpFillFilters must run after fillGrid because it reads the
    ''' Session("lst_PID") that fillGrid stores.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored "ID" and the current SessionID ends the request with the
        ' expiry message; nothing after Response.End runs.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot) : Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' Refilled from Session("ClientDate") whenever the box is empty, on postbacks too, so a
        ' cleared invoice date comes back on the next request.
        If txtInvoiceDate.Text = "" Then
            txtInvoiceDate.Text = AOCulture.gf_ApplyDateFormat(Session.Item("ClientDate").ToString)
        End If

        If Not IsPostBack Then
            ' Dropping the cached table makes fillGrid query the projects afresh on each new visit
            ' rather than reuse a table from an earlier visit in the same session.
            Session.Item("Billing_Projects") = Nothing

            fp_getGridSortOrder()

            fillGrid()
            ' With no Session("lst_PID") this returns at once and the filter lists stay empty.
            fpFillFilters()
            ' Set only on first load; the hidden field carries the create_invoice right for
            ' BillingPayments across postbacks in the posted form.
            hdnCanCreateInv.Value = LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.BillingPayments, "create_invoice")
        End If

        ' The date boxes are unformatted here and formatted again in Page_PreRender, so the event
        ' handlers between the two work on the unformatted text.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.DateFormat, startTxt, toTxt, txtInvoiceDate)

        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.BillingPayments, "projectsTab", "")
        End If
    End Sub
    ''' <summary>
    ''' Header cells get a "Sort by" tooltip from the column's HeaderText; each data row is tidied
    ''' for display and its four amount labels are added to the page running totals.
    ''' </summary>
    Protected Sub projectsGrd_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles projectsGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To e.Row.Cells.Count() - 1
                e.Row.Cells(i).ToolTip = "Sort by " & projectsGrd.Columns(i).HeaderText
            Next

        End If
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            For icnt As Integer = 0 To projectsGrd.Columns.Count - 1
                ' GridView renders an empty bound field as "&nbsp;", so empty cells get no
                ' tooltip.
                If e.Row.Cells(icnt).Text = "&nbsp;" Then
                Else
                    e.Row.Cells(icnt).ToolTip = e.Row.Cells(icnt).Text
                End If
            Next
            ' Truncation runs after the tooltip loop, so the tooltip keeps the full text; e.g. a
            ' 25-character name shows its first 20 characters followed by "...".
            If e.Row.Cells(1).Text.Length > 20 Then
                e.Row.Cells(1).Text = e.Row.Cells(1).Text.Substring(0, 20) & "..."
            End If
            If e.Row.Cells(2).Text.Length > 20 Then
                e.Row.Cells(2).Text = e.Row.Cells(2).Text.Substring(0, 20) & "..."
            End If
            If e.Row.Cells(3).Text.Length > 20 Then
                e.Row.Cells(3).Text = e.Row.Cells(3).Text.Substring(0, 20) & "..."
            End If
            ' The comparison ignores case through ToUpper; any other invoice method is shown
            ' unchanged.
            If e.Row.Cells(9).Text.ToUpper = "STIPULATED SUM" Then
                e.Row.Cells(9).Text = "Stipulated"
            ElseIf e.Row.Cells(9).Text.ToUpper = "PERCENT OF CONSTRUCTION" Then
                e.Row.Cells(9).Text = "POC"
            ElseIf e.Row.Cells(9).Text.ToUpper = "MULTIPLE OF DSE/DPE" Then
                e.Row.Cells(9).Text = "DSE/DPE"
            End If

            ' When cell 13 is "1", the chkSelect box in cell 7 is disabled and cannot be ticked.
            If e.Row.Cells(13).Text = "1" Then
                CType(e.Row.Cells(7).FindControl("chkSelect"), CheckBox).Enabled = False
            End If

            ' The labels hold text in the user's currency format, so each is converted back to
            ' Decimal before it is added.
            iPbal = iPbal + AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Row.FindControl("lblTotalPaidAmt"), Label).Text)
            iINvTot = iINvTot + AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Row.FindControl("lblLastInvAmt"), Label).Text)
            iInvd = iInvd + AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Row.FindControl("lblTotalInvAmt"), Label).Text)
            iPaid = iPaid + AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Row.FindControl("lblPaidAmt"), Label).Text)

        End If
    End Sub

    ''' <summary>
    ''' fillGrid reuses Session("Billing_Projects") when present, so changing pages normally runs no
    ''' query.
    ''' </summary>
    Protected Sub projectsGrd_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles projectsGrd.PageIndexChanging
        projectsGrd.PageIndex = e.NewPageIndex
        fillGrid()
    End Sub

    ''' <summary>
    ''' The direction finally stored in ViewState("sortBy") comes from the clicked column's header
    ''' class: gridHeaderNoSort or gridHeaderSortASC becomes DESC, and gridHeaderSortDESC becomes
    ''' ASC. A header with none of the three keeps the bare expression set just above, which
    ''' DataView sorts ascending, and is reset to gridHeaderNoSort.
    ''' </summary>
    Protected Sub projectsGrd_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles projectsGrd.Sorting
        Dim sHeaderinfo As String

        ' This bind uses the sort that was stored before the click, since the new one is worked
        ' out below.
        fillGrid()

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
        ViewState("sortBy") = e.SortExpression

        ' Column 0 is never restyled; columns without a SortExpression keep their classes, and
        ' every other unclicked column goes back to gridHeaderNoSort, keeping textalignright if it
        ' had it.
        For Index As Integer = 1 To projectsGrd.Columns.Count - 1
            If projectsGrd.Columns(Index).SortExpression = "" Then
                Continue For
            ElseIf e.SortExpression = projectsGrd.Columns(Index).SortExpression Then
                If projectsGrd.Columns(Index).HeaderStyle.CssClass.Contains("gridHeaderNoSort") Then
                    projectsGrd.Columns(Index).HeaderStyle.CssClass = projectsGrd.Columns(Index).HeaderStyle.CssClass.Replace("gridHeaderNoSort", "gridHeaderSortDESC")
                    sHeaderinfo = Index & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf projectsGrd.Columns(Index).HeaderStyle.CssClass.Contains("gridHeaderSortASC") Then
                    projectsGrd.Columns(Index).HeaderStyle.CssClass = projectsGrd.Columns(Index).HeaderStyle.CssClass.Replace("gridHeaderSortASC", "gridHeaderSortDESC")
                    sHeaderinfo = Index & "|gridHeaderSortDESC"
                    ViewState("sortBy") = e.SortExpression & " DESC"
                ElseIf projectsGrd.Columns(Index).HeaderStyle.CssClass.Contains("gridHeaderSortDESC") Then
                    projectsGrd.Columns(Index).HeaderStyle.CssClass = projectsGrd.Columns(Index).HeaderStyle.CssClass.Replace("gridHeaderSortDESC", "gridHeaderSortASC")
                    sHeaderinfo = Index & "|gridHeaderSortASC"
                    ViewState("sortBy") = e.SortExpression & " ASC"
                Else
                    If projectsGrd.Columns(Index).HeaderStyle.CssClass.Contains("textalignright") Then
                        projectsGrd.Columns(Index).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                    Else
                        projectsGrd.Columns(Index).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                End If
            Else
                If projectsGrd.Columns(Index).HeaderStyle.CssClass.Contains("textalignright") Then
                    projectsGrd.Columns(Index).HeaderStyle.CssClass = "textalignright gridHeaderNoSort"
                Else
                    projectsGrd.Columns(Index).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next ' column index

        ' Stored per user as "index|class|sort", the layout fp_getGridSortOrder splits; e.g.
        ' "4|gridHeaderSortDESC|contact_name DESC".
        gf_WriteSettings("", "BillingProjectSortOrder|" & Session("gs_user_Id").ToString, sHeaderinfo & "|" & ViewState("sortBy"))

        'fill gridview
        Dim dv As DataView = TryCast(projectsGrd.DataSource, DataView)
        ' Only a DataView data source is re-sorted here; for any other source the method stops
        ' with the new sort already in ViewState and settings, ready for the next fillGrid.
        If dv Is Nothing Then
            Return
        End If

        Dim dtData As DataTable = dv.ToTable()
        If dtData Is Nothing Then
            Return
        End If
        ' Zeroed because RowDataBound adds to these during the DataBind below.
        iINvTot = 0
        iPbal = 0
        iInvd = 0
        iPaid = 0
        Dim dvSource As New DataView(dtData)
        dvSource.Sort = ViewState("sortBy")

        projectsGrd.DataSource = dvSource.ToTable
        projectsGrd.DataBind()
        lblPInvTotals.Text = iINvTot
        lblPBalanceDue.Text = iPbal
        lblPinvoicedTodate.Text = iInvd
        lblPTotalPaid.Text = iPaid
    End Sub
    ''' <summary>
    ''' Fills the client, principal and leader lists with distinct contact names drawn from the
    ''' projects in Session("lst_PID") for the current ol_client. Each list gets a blank first entry
    ''' valued Guid.Empty, which lf_SelectedGuid treats as no filter. An exception at any step ends
    ''' the method quietly, leaving the lists it had not reached yet unbound.
    ''' </summary>
    Private Sub fpFillFilters()
        Try
            Dim sSQL As String
            Dim dtbData As DataTable
            Dim drowblank As DataRow
            lst_PID = Session.Item("lst_PID")
            If lst_PID Is Nothing Then
                Exit Sub
            End If

            ' For an empty list the array has no elements and the IN clause below is skipped, so
            ' every project of the ol_client counts.
            Dim sListpID(lst_PID.Count - 1) As String
            For iIndex As Integer = 0 To lst_PID.Count - 1
                ' Each GUID becomes a quoted SQL string literal; Guid.ToString yields only hex
                ' digits and hyphens.
                sListpID(iIndex) = "'" & lst_PID(iIndex).ToString & "'"
            Next ' icnt
            sSQL = " SELECT DISTINCT C.contact_name, C.contact_id " & _
                        "FROM project P" & _
                        "	INNER JOIN contact C" & _
                        "	ON P.contact_id = C.contact_id  " & _
                        "WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'"

            If lst_PID.Count > 0 Then
                sSQL = sSQL & " AND P.project_id IN (" & String.Join(", ", sListpID) & ")"
            End If


            sSQL = sSQL & " ORDER BY C.contact_name ASC"

            dtbData = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSQL)
            ' The blank row is inserted at index 0 so that the default selection applies no
            ' filter.
            drowblank = dtbData.NewRow
            drowblank.Item(0) = ""
            drowblank.Item(1) = Guid.Empty
            dtbData.Rows.InsertAt(drowblank, 0)
            ddlclients.DataSource = dtbData
            ddlclients.DataTextField = "contact_name"
            ddlclients.DataValueField = "contact_id"
            ddlclients.DataBind()
            dtbData.Dispose()

            ' Principal names come from project.principle_id, joined through user_table to the
            ' contact name; the list values are user_id.
            sSQL = "SELECT DISTINCT C.contact_name," & _
                        "	U.user_id " & _
                        "FROM project P INNER JOIN user_table U ON P.principle_id = U.user_id " & _
                        "INNER JOIN contact C ON U.contact_id = C.contact_id " & _
                        "WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'"

            If lst_PID.Count > 0 Then
                sSQL = sSQL & " AND P.project_id IN (" & String.Join(", ", sListpID) & ")"
            End If

            sSQL = sSQL & " ORDER BY C.contact_name ASC"

            dtbData = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSQL)
            drowblank = dtbData.NewRow
            drowblank.Item(0) = ""
            drowblank.Item(1) = Guid.Empty
            dtbData.Rows.InsertAt(drowblank, 0)
            ddlprincipal.DataSource = dtbData
            ddlprincipal.DataTextField = "contact_name"
            ddlprincipal.DataValueField = "user_id"
            ddlprincipal.DataBind()
            dtbData.Dispose()

            ' Same as the principal list, but joined on project_leader_id.
            sSQL = "SELECT DISTINCT C.contact_name," & _
                        "	U.user_id " & _
                        "FROM project P INNER JOIN user_table U ON P.project_leader_id = U.user_id " & _
                        "INNER JOIN contact C ON U.contact_id = C.contact_id " & _
                        "WHERE P.ol_client_id = '" & Session("gs_ol_client").ToString.Replace("'", "''") & "'"

            If lst_PID.Count > 0 Then
                sSQL = sSQL & " AND P.project_id IN (" & String.Join(", ", sListpID) & ")"
            End If
            sSQL = sSQL & " ORDER BY C.contact_name ASC"

            dtbData = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), sSQL)

            drowblank = dtbData.NewRow
            drowblank.Item(0) = ""
            drowblank.Item(1) = Guid.Empty
            dtbData.Rows.InsertAt(drowblank, 0)
            ddlleader.DataSource = dtbData
            ddlleader.DataTextField = "contact_name"
            ddlleader.DataValueField = "user_id"
            ddlleader.DataBind()
            dtbData.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each filter change only rebinds: fillGrid reapplies every filter to the cached table, and
    ''' the filter lists themselves are not refilled.
    ''' </summary>
    Protected Sub ddlProjectStatus_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlProjectStatus.SelectedIndexChanged
        fillGrid()
    End Sub
    Protected Sub ddlslipStatus_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlslipStatus.SelectedIndexChanged
        fillGrid()
    End Sub
    Protected Sub startTxt_TextChanged(sender As Object, e As System.EventArgs) Handles startTxt.TextChanged
        fillGrid()
    End Sub
    Protected Sub toTxt_TextChanged(sender As Object, e As System.EventArgs) Handles toTxt.TextChanged
        fillGrid()
    End Sub
    ''' <summary>
    ''' This one handler serves both ddlclients and ddlleader.
    ''' </summary>
    Protected Sub ddlclients_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlclients.SelectedIndexChanged, ddlleader.SelectedIndexChanged
        fillGrid()
    End Sub
    Protected Sub ddlprincipal_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlprincipal.SelectedIndexChanged
        fillGrid()
    End Sub
    Protected Sub ddlinvmethod_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlinvmethod.SelectedIndexChanged
        fillGrid()
    End Sub
    ''' <summary>
    ''' Loads every filtered project, not only the current page, into Search.SearchedDataTable with
    ''' the highest project_number first, then sends the parent window to the project list in search
    ''' mode. It does nothing when the list is empty.
    ''' </summary>
    Protected Sub lnkList_Click(sender As Object, e As System.EventArgs) Handles lnkList.Click
        Try
            Dim lst As List(Of Guid) = TryCast(Me.ViewState("lst_PID"), List(Of Guid))
            If lst.Count = 0 Then
                Exit Sub
            End If
            Dim sSQL As String
            Dim sListpID(lst.Count - 1) As String
            For iIndex As Integer = 0 To lst.Count - 1
                sListpID(iIndex) = "'" & lst(iIndex).ToString & "'"
            Next ' icnt
            sSQL = ProjectList.sSQLALL + " Project " + ProjectList.sJOINSTR
            sSQL = sSQL & " where project_id IN (" & String.Join(", ", sListpID) & ") ORDER BY project_number DESC"
            Search.SearchedDataTable = TypeHelper.gf_GetDataTable(sSQL)
            Search.currentTable = "Project"

            ' The redirect runs as a startup script once this postback renders, and it moves the
            ' parent window instead of this page.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "redirct", "javascript: parent.window.location = '../Project/ProjectList.aspx?Page=Project&requestFromSearch=true';", True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Makes one invoice per ticked row through Invoice.gf_GenerateInvoice and collects the
    ''' returned paths. When Preview is checked it previews them together, then clears the cache so
    ''' the grid is queried again.
    ''' </summary>
    Protected Sub btnGenerateInvoice_Click(sender As Object, e As System.EventArgs) Handles btnGenerateInvoice.Click
        Try

            Dim sRowsData(), sPID, sSTDate, sEnddate, sSelctd As String
            Dim icnt As Integer
            Dim bFound As Boolean
            bFound = False
            ' Any text that IsDate rejects, empty included, falls back to today's date.
            If Not IsDate(txtInvoiceDate.Text) Then
                hdninvoicedate.Value = Now.Date
            Else
                hdninvoicedate.Value = txtInvoiceDate.Text
            End If

            Dim cnt As Integer
            Dim item As Boolean
            Dim sPath As String
            ' Only projectsGrd.Rows is visited, so only ticked rows on the current grid page are
            ' invoiced.
            For cnt = 0 To projectsGrd.Rows.Count - 1
                ' An empty value means the row was never touched and is skipped; otherwise CBool
                ' decides.
                sSelctd = CType(projectsGrd.Rows(cnt).FindControl("hdnSltd"), HiddenField).Value
                If sSelctd = "" Then
                    Continue For
                Else
                    item = CBool(sSelctd)
                    If item Then
                        sPID = CType(projectsGrd.Rows(cnt).FindControl("hdnpid"), Label).Text
                        ' With no start date the range begins at 01/01/2000, and with no end date
                        ' it ends at the invoice date; e.g. both boxes empty and an invoice date
                        ' of today give 01/01/2000 to today.
                        If startTxt.Text = "" Then
                            sSTDate = "01/01/2000"
                        Else
                            sSTDate = startTxt.Text
                        End If
                        If toTxt.Text = "" Then
                            sEnddate = hdninvoicedate.Value
                        Else
                            sEnddate = toTxt.Text
                        End If
                        sPath = Invoice.gf_GenerateInvoice(sPID, Me, hdninvoicedate.Value, sSTDate, sEnddate, False, False, False, "")
                        bFound = True
                        ' ReDim Preserve sRowsData(icnt) makes icnt+1 slots and the path goes in
                        ' slot icnt-1, so the last slot stays Nothing; e.g. after two paths the
                        ' length is 3.
                        If sPath <> String.Empty Then
                            icnt += 1
                            ReDim Preserve sRowsData(icnt)
                            sRowsData(icnt - 1) = sPath

                        End If
                    End If
                End If
            Next

            If chkPreview.Checked AndAlso sRowsData.Length > 0 Then
                Invoice.gf_BulkPreviewInvoice(sRowsData)
            End If

            ' bFound is set for every ticked row, even one that returned no path, so any ticked
            ' row clears the cache.
            If bFound Then
                Session.Item("Billing_Projects") = Nothing
                fillGrid()
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Runs after all handlers, so every date box and currency label, page totals included, is
    ''' shown formatted whatever a handler wrote into it.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.DateFormat, startTxt, toTxt, txtInvoiceDate)
        AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyFormat, lblBalanceDue, lblinvoicedTodate, lblInvTotals, lblTotalPaid, lblPBalanceDue, lblPinvoicedTodate, lblPInvTotals, lblPTotalPaid)
    End Sub

    ''' <summary>
    ''' One handler serves both clear buttons, told apart by the sender's ID.
    ''' </summary>
    Protected Sub cmdcleardate_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdclearfromdate.Click, cmdcleartodate.Click
        Try
            If CType(sender, System.Web.UI.WebControls.ImageButton).ID = "cmdclearfromdate" Then
                startTxt.Text = ""
            ElseIf CType(sender, System.Web.UI.WebControls.ImageButton).ID = "cmdcleartodate" Then
                toTxt.Text = ""
            End If


            fillGrid()
        Catch ex As Exception

        End Try

    End Sub
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddlrowsno.SelectedIndexChanged
        fillGrid()
    End Sub
    ''' <summary>
    ''' Reads the "index|class|sort" string saved by projectsGrd_Sorting and defaults to
    ''' "contact_name ASC" when none is stored; only the saved column's header is restyled. A
    ''' malformed value raises an exception, which is caught and ignored.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim iCol As Integer
            Dim sResult As String = gf_GetSettings("", "BillingProjectSortOrder|" + Session("gs_user_Id"), "", "String")

            If sResult = String.Empty Then
                ViewState("sortBy") = "contact_name ASC"
            Else
                ViewState("sortBy") = sResult.Split("|"c)(2)
                iCol = sResult.Split("|"c)(0)
                ' A right-aligned header keeps textalignright alongside the restored sort class.
                If projectsGrd.Columns(iCol).HeaderStyle.CssClass.Contains("textalignright") Then
                    projectsGrd.Columns(iCol).HeaderStyle.CssClass = "textalignright " & sResult.Split("|"c)(1)
                Else
                    projectsGrd.Columns(iCol).HeaderStyle.CssClass = sResult.Split("|"c)(1)

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds the billable projects (kept in Session("Billing_Projects") until an invoice is made)
    ''' through the filters, sorted as chosen, and shows the totals; the projects shown are what
    ''' the filter lists and lnkList use.
    ''' </summary>
    Private Sub fillGrid()
        Try
            ' The database is queried only when Session holds no table; the filter values at that
            ' moment go to gf_GetBillingProjects, and later binds reuse that table and narrow it
            ' with RowFilter below.
            Dim dt As DataTable = TryCast(Session.Item("Billing_Projects"), DataTable)
            If dt Is Nothing Then
                Dim fromDate, toDate As Date?
                Dim d As Date
                ' A date is passed only when the box is non-empty and converts; otherwise the
                ' bound stays Nothing.
                If Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), d) AndAlso startTxt.Text <> "" Then fromDate = d
                If Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), d) AndAlso toTxt.Text <> "" Then toDate = d
                dt = Invoice.gf_GetBillingProjects(ddlProjectStatus.SelectedValue, Val(ddlslipStatus.SelectedValue), fromDate, toDate,
                                                   lf_SelectedGuid(ddlclients), lf_SelectedGuid(ddlprincipal), ddlinvmethod.SelectedValue)
                Session.Item("Billing_Projects") = dt
            End If

            ' Each chosen filter adds one clause and the clauses are joined with AND; e.g. a
            ' status S with slip status "1" gives "status = 'S' AND Unbilled > 0", while no
            ' filters give an empty RowFilter, which keeps every row.
            Dim filters As New List(Of String)
            If ddlProjectStatus.SelectedValue <> "" Then filters.Add("status = '" & ddlProjectStatus.SelectedValue.Replace("'", "''") & "'")
            If ddlinvmethod.SelectedValue <> "" Then filters.Add("invoice_method = '" & ddlinvmethod.SelectedValue.Replace("'", "''") & "'")
            If lf_SelectedGuid(ddlclients).HasValue Then filters.Add("contact_id = '" & ddlclients.SelectedValue & "'")
            If lf_SelectedGuid(ddlprincipal).HasValue Then filters.Add("principle_id = '" & ddlprincipal.SelectedValue & "'")
            If lf_SelectedGuid(ddlleader).HasValue Then filters.Add("project_leader_id = '" & ddlleader.SelectedValue & "'")
            Select Case ddlslipStatus.SelectedValue
                Case "1" : filters.Add("Unbilled > 0")
                Case "2" : filters.Add("UnApproved > 0")
                Case "3" : filters.Add("hold > 0")
            End Select
            Dim d2 As Date
            ' DataView filters take dates as #MM/dd/yyyy#, hence the invariant format. A project
            ' stays when its slip dates overlap the range: its latest slip is on or after the
            ' start, and its earliest slip is on or before the end.
            If startTxt.Text <> "" AndAlso Date.TryParse(AOCulture.gf_ConvertToSystemDate(startTxt.Text), d2) Then filters.Add("max_slip_date >= #" & d2.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#")
            If toTxt.Text <> "" AndAlso Date.TryParse(AOCulture.gf_ConvertToSystemDate(toTxt.Text), d2) Then filters.Add("min_slip_date <= #" & d2.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#")

            Dim dv As New DataView(dt)
            dv.RowFilter = String.Join(" AND ", filters)
            If ViewState("sortBy") IsNot Nothing Then dv.Sort = ViewState("sortBy").ToString
            Dim shown As DataTable = dv.ToTable

            ' Built from every filtered row, so lnkList_Click and fpFillFilters see all shown
            ' projects, not only one page.
            lst_PID = New List(Of Guid)
            For Each row As DataRow In shown.Rows
                lst_PID.Add(New Guid(row("PROJID").ToString))
            Next
            ViewState("lst_PID") = lst_PID
            Session.Item("lst_PID") = lst_PID

            ' Page size changes only for a positive choice; otherwise the grid keeps its current
            ' size.
            If Val(ddlrowsno.SelectedValue) > 0 Then projectsGrd.PageSize = Val(ddlrowsno.SelectedValue)
            iINvTot = 0 : iPbal = 0 : iInvd = 0 : iPaid = 0
            projectsGrd.DataSource = shown
            projectsGrd.DataBind()

            ' Counts every filtered row, not just those on this page.
            lblNoPro.Text = shown.Rows.Count
            lblPInvTotals.Text = iINvTot
            lblPBalanceDue.Text = iPbal
            lblPinvoicedTodate.Text = iInvd
            lblPTotalPaid.Text = iPaid
            ' These grand totals are summed from table columns over all filtered rows, so they
            ' differ from the lblP page totals whenever the grid has more than one page.
            lblInvTotals.Text = shown.AsEnumerable.Sum(Function(r) Val(r("LASTINVAMNT").ToString))
            lblinvoicedTodate.Text = shown.AsEnumerable.Sum(Function(r) Val(r("TINV").ToString))
            lblTotalPaid.Text = shown.AsEnumerable.Sum(Function(r) Val(r("TPAID").ToString))
            lblBalanceDue.Text = shown.AsEnumerable.Sum(Function(r) Val(r("BAL").ToString))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The picked GUID of a filter list; the blank first entry means no filter.</summary>
    Private Shared Function lf_SelectedGuid(ByVal ddl As DropDownList) As Guid?
        Dim g As Guid
        ' Guid.Empty from the blank entry and any value that does not parse both return Nothing.
        If Guid.TryParse(ddl.SelectedValue, g) AndAlso g <> Guid.Empty Then Return g
        Return Nothing
    End Function
End Class
