Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TEFilter
    Inherits Page
#Region "Declarations"
    ''' <summary>
    ''' Page numbers in the pager are compared with StartPage (value 0) in PopulatePager; a request
    ''' for page 0 means the first window of page links, starting at page 1.
    ''' </summary>
    Enum PagerRequest
        StartPage
        EndPage
        Other
    End Enum
    ''' <summary>
    ''' The three totals are set only by fp_FillGrid and read in Page_PreRender. Fields live for one
    ''' request, so on a postback that does not refill the grid they stay Nothing and the boxes show
    ''' 0.00.
    ''' </summary>
    Dim time_agg_time_hours As Decimal?
    Dim time_agg_time_total As Decimal?
    Dim time_agg_exp_total As Decimal?
    ''' <summary>
    ''' Row count of the last fill, before paging. It drives the pager and is copied to the hidden
    ''' field hndslipCount.
    ''' </summary>
    Dim totalSlips As Integer
    'Here Set the number of paging buttons on left and right side of current page index button so that it popuates in display
    Dim gPageCount As Integer = 10
    Dim gPagerRequest As Short = PagerRequest.Other
    ''' <summary>
    ''' Position of the clicked pager item inside the pager list, taken from the second part of its
    ''' CommandArgument by Page_Changed. 0 is the leading "..", gPageCount + 2 is the trailing "..",
    ''' and other values are page links. PopulatePager reads it later in the same request to decide
    ''' where the window of links starts.
    ''' </summary>
    Dim iOriginalIndex As Integer
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Load;
    ''' - Populate all dropdown list in the criteria section
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Every exception in the load is swallowed, but the Finally block still applies user
        ' security to the page, even when the request stops at Response.End.
        Try
            'If page opened in session of second window then show warning message, do not allow to use this page
            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                ' A session whose stored ID differs from the current session ID gets only the
                ' time-out message; Response.End stops the rest of the page.
                Response.End()
            End If

            ' Edition and mode are exposed to client script through hidden fields. The BASIC
            ' edition only gets a message written out, and the page continues to load.
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)
            If TimeLockRegLic.gs_ProdFlavorFullName = "BASIC" Then
                Response.Write("Feature not available in this edition")
            End If
            ' First load only: fill the dropdowns, restore the saved criteria, load the sort
            ' order, then fill the grid. Restoring needs the items already bound, and fp_FillGrid
            ' needs ViewState("OrderBy") set by fp_getGridSortOrder, so this order must stay.
            If Me.Page.IsPostBack = False Then
                fp_FillEmployeeDD()
                fp_FillProjectDD()
                fp_FillProjectPhase()
                fp_FillProjectJobCode()
                fp_FillProjectStatus()
                fp_FillType()

                ' Criteria saved by fp_FillGrid on an earlier visit are put back here; any failure
                ' leaves the defaults as they are.
                Try
                    'Restore the filter values stored in the session
                    If Not Session("TEFilter_txtFromDate") Is Nothing Then
                        ' The session holds dates in system format, and gf_ApplyDateFormat turns
                        ' them back into the user's display format for the text boxes.
                        CType(drSlipsDate.FindControl("txtfromdate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(CStr(Session("TEFilter_txtFromDate")))
                    End If

                    If Not Session("TEFilter_txtdateto") Is Nothing Then
                        CType(drSlipsDate.FindControl("txttodate"), TextBox).Text = AOCulture.gf_ApplyDateFormat(CStr(Session("TEFilter_txtdateto")))
                    End If

                    ' An unset or empty session value skips the restore. A stored value no longer
                    ' in the list makes FindByValue return Nothing, so IndexOf gives -1 and the
                    ' selection is cleared.
                    If Session("TEFilter_ddlStatus") <> "" Then
                        ddStatus.SelectedIndex = ddStatus.Items.IndexOf(ddStatus.Items.FindByValue(CStr(Session("TEFilter_ddlStatus"))))
                    End If
                    If Session("TEFilter_ddEmployee") <> "" Then
                        ddEmployee.SelectedIndex = ddEmployee.Items.IndexOf(ddEmployee.Items.FindByValue(CStr(Session("TEFilter_ddEmployee"))))
                    End If
                    If Session("TEFilter_ddlType") <> "" Then
                        ddType.SelectedIndex = ddType.Items.IndexOf(ddType.Items.FindByValue(CStr(Session("TEFilter_ddlType"))))
                    End If
                    If Session("TEFilter_ddlProjectNo") <> "" Then
                        ' Both project dropdowns use project_id as their value, so one stored id
                        ' selects the same project in the number list and the name list.
                        ddProject.SelectedIndex = ddProject.Items.IndexOf(ddProject.Items.FindByValue(Session("TEFilter_ddlProjectNo").ToString))
                        ddProjectName.SelectedIndex = ddProjectName.Items.IndexOf(ddProjectName.Items.FindByValue(Session("TEFilter_ddlProjectNo").ToString))
                    End If
                    If Session("TEFilter_ddlProjectPhase") <> "" Then
                        ddProjectPhase.SelectedIndex = ddProjectPhase.Items.IndexOf(ddProjectPhase.Items.FindByValue(Session("TEFilter_ddlProjectPhase").ToString))

                    End If
                    If Session("TEFilter_ddlProjectJobcode") <> "" Then
                        ddProjectJobcode.SelectedIndex = ddProjectJobcode.Items.IndexOf(ddProjectJobcode.Items.FindByValue(Session("TEFilter_ddlProjectJobcode").ToString))

                    End If
                Catch ex As Exception

                End Try

                ' Sort order comes from the user's saved setting, and the first fill shows page 1.
                fp_getGridSortOrder()
                fp_FillGrid(0)
                Session("IMAGE_PATH") = "../AO_Images/"
            Else
                Dim sEventSource As String
                ' A postback whose event source is named RefreshGrid reloads the grid from page 1
                ' with the current criteria. Other postbacks leave the refill to their own
                ' handlers.
                sEventSource = Me.Page.Request.Params.Get(postEventSourceID)
                If sEventSource = "RefreshGrid" Then
                    fp_FillGrid(0)
                End If

            End If

            drSlipsDate.PostBackRequired = True


            AOCulture.gf_AddDateFormatInfo(Me)

            If IsPostBack = False Then
                ' The page view is recorded once, on the first load.
                AOCulture.gf_SaveUserPageView(Me, SecModules.TimeExpense, "TEFilter", "")
            End If
        Catch ex As Exception
        Finally
            ' Runs in Finally, so security is applied even when loading fails or the response is
            ' ended.
            Time_Expense.SetUserSecurity(Me)
        End Try
    End Sub
    ''' <summary>
    ''' Binds the table to the grid. With a Nothing table the data source is cleared but DataBind is
    ''' not called.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As GridView, ByRef pTable As DataTable)

        'bind the Grid
        grid.DataSource = Nothing
        grid.DataSource = pTable
        If grid.PageCount <= 1 Then
            If grid.PageCount <= grid.PageCount And grid.SelectedIndex > 0 Then
                grid.SelectedIndex = grid.SelectedIndex - 1
            End If
        End If
        ' Binding happens only when there is a table to show.
        If Not pTable Is Nothing Then
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' PreRender
    ''' - Format the numbers and populate totals
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try

            Const nonBreakingSpace As Char = ChrW(160)

            ' Values are shown raw here and formatted as currency below. Hours keep the plain
            ' number.
            If time_agg_time_hours.HasValue = True Then
                txthours.Text = CStr(time_agg_time_hours.Value)
            Else
                txthours.Text = "0.00"
            End If
            If time_agg_time_total.HasValue = True Then
                txttime.Text = CStr(time_agg_time_total.Value)
            Else
                txttime.Text = "0.00"
            End If
            If time_agg_exp_total.HasValue = True Then
                txtexpense.Text = CStr(time_agg_exp_total.Value)
            Else
                txtexpense.Text = "0.00"
            End If

            ' Users without the view_values right still see hours, but the time and expense
            ' amounts and their labels are hidden with display:none.
            If gf_GetOneSecurity(SecModules.TimeExpense, "view_values") = False Then
                lblTime.Style.Add("display", "none")
                lblExpense.Style.Add("display", "none")
                txttime.Style.Add("display", "none")
                txtexpense.Style.Add("display", "none")
            End If
            ' Currency formatting runs after the values are set, so it applies to either the
            ' totals or the 0.00 defaults.
            AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, txttime, txtexpense)

        Catch ex As Exception

        End Try

    End Sub
    Private Sub gridTimeExpense_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) _
                                 Handles gridTimeExpense.PageIndexChanging
        Try

            ' The new page index is kept in ViewState and set on the grid before the refill.
            ViewState("GridCurrentPageIndex") = e.NewPageIndex
            gridTimeExpense.PageIndex = e.NewPageIndex
            fp_FillGrid(0)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub gridTimeExpense_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTimeExpense.RowDataBound
        ' Each header cell gets a tooltip such as "Sort by Date", built from the header text of
        ' the column at the same index.
        If e.Row.RowType = DataControlRowType.Header Then ' Fires only for the header:
            For i As Integer = 0 To gridTimeExpense.Columns.Count - 1
                Dim currentColumn As String = gridTimeExpense.Columns(i).HeaderText
                Dim tooltip As String = "Sort by " + currentColumn

                Dim h As TableCell = e.Row.Cells(i)
                h.ToolTip = tooltip
            Next
        End If

        Try
            If e.Row.RowType = DataControlRowType.DataRow Then

                Dim lnkImage As Image = CType(e.Row.FindControl("ImgAttach"), Image)
                ' GridView renders an empty cell as "&nbsp;". A first cell with any other text
                ' shows the attachment icon; an empty one hides it.
                If e.Row.Cells(0).Text <> "&nbsp;" Then
                    lnkImage.ImageUrl = "../AO_Images/" & "attach16_d.gif"
                Else
                    lnkImage.Visible = False
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub
    Private Sub gridTimeExpense_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles gridTimeExpense.SelectedIndexChanging

    End Sub
    Private Sub gridTimeExpense_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) _
      Handles gridTimeExpense.Sorting
        ' Clicking the same field again flips the direction, and a new field starts at DESC. The
        ' header loop below can still override ViewState("OrderBy") for sortable columns.
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression.ToString() + " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString()
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        Dim sLastSortedColumn As String
        ' Column 0 is skipped, and so is any column without a SortExpression. For the clicked
        ' column the header class sets the direction: NoSort or ASC becomes DESC, and DESC becomes
        ' ASC. Every other sortable column is reset to gridHeaderNoSort.
        For i As Integer = 1 To gridTimeExpense.Columns.Count - 1

            If gridTimeExpense.Columns(i).SortExpression = "" Then ' current Column contains no data then donot implement sorting
                ' Do Nothing
            Else
                ' Toggle the sort order of the sorted column and high light the column name
                If e.SortExpression = gridTimeExpense.Columns(i).SortExpression Then

                    ' sLastSortedColumn records "index|class", for example "3|gridHeaderSortDESC",
                    ' so the highlighted header can be restored on the next visit.
                    If gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sLastSortedColumn = CStr(i) & "|gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        sLastSortedColumn = CStr(i) & "|gridHeaderSortDESC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString() + " DESC"
                    ElseIf gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                        sLastSortedColumn = CStr(i) & "|gridHeaderSortASC"
                        Me.ViewState("OrderBy") = e.SortExpression.ToString() + " ASC"
                    Else
                        gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"

                    End If

                Else
                    gridTimeExpense.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"

                End If
            End If
        Next i
        'Save sort order in users setting
        Dim settingName As String = "TEFilterSortOrder|" & Session("gs_user_Id").ToString
        ' The saved value is "index|class|order by", for example "3|gridHeaderSortDESC|slip_date
        ' DESC". fp_getGridSortOrder splits it back on "|".
        Dim settingValue As String = sLastSortedColumn & "|" & CStr(Me.ViewState("OrderBy"))
        gf_WriteSettings("", settingName, settingValue)

        ' The grid is refilled at the page number stored by Page_Changed, which is Nothing (0) if
        ' no page link has been clicked.
        If Me.ViewState("griddatasource") Is Nothing Then
            fp_FillGrid(ViewState("pageIndex"))
        End If

    End Sub
    ''' <summary>
    ''' Open the modal window to update the billed status of TE
    ''' </summary>
    Protected Sub lnkBill_Click(sender As Object, e As EventArgs) Handles lnkBill.Click
        Try
            ' The invoice list belongs to the project in hdnProjectID. An empty or malformed id
            ' makes Guid.Parse throw, the Catch swallows it, and the dialog does not open.
            ddlInvoices.DataSource = Time_Expense.gf_GetProjectInvoicesForTEUpdate(Guid.Parse(hdnProjectID.Value))
            ddlInvoices.DataTextField = "InvoiceDtl"
            ddlInvoices.DataValueField = "Invoice_id"
            ddlInvoices.DataBind()
            ' With no invoices to pick, the dialog only shows the message: the list and the mark
            ' button are hidden, and Cancel is relabelled Okay.
            If ddlInvoices.Items.Count = 0 Then
                lbInvoiceMsg.Text = "The list of slip(s) cannot be marked as billed because the selected project has no finalized invoice."
                ddlInvoices.Visible = False
                btnMarkBilled.Visible = False
                btnCancelBilled.Text = "Okay"
            Else
                ddlInvoices.Visible = True
                btnMarkBilled.Visible = True
                btnCancelBilled.Text = "Cancel"
            End If
            ' The startup script opens the client dialog once the page has rendered after this
            ' postback.
            ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>lf_showDialog('divbilled');</script>")
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Update TE records as billed based on selected invoice number
    ''' </summary>
    Protected Sub btnMarkBilled_Click(sender As Object, e As EventArgs) Handles btnMarkBilled.Click
        Try

            Dim newValue As Time_Expense.UpdateParamValue = Nothing
            ' Only a valid invoice GUID leads to an update. The invoice number is looked up and
            ' passed with the id, and slips are marked billed only if their completion_image
            ' contains SLIP_COMPLETE, APPROVED or DRAFT.
            If Guid.TryParse(ddlInvoices.SelectedValue, newValue.NewID) Then
                newValue.NewValue = gf_ExecuteQueryScalar("select Invoice_Number from invoice where invoice_id='" & ddlInvoices.SelectedValue.Trim() & "'", Session("cnGlobal"))
                ' The last argument of gf_Update is True in this page exactly when the string
                ' passed is a whole UPDATE statement. False means the string is a condition only.
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.BILL, newValue, " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image) like '%APPROVED%'  or upper(completion_image) like '%DRAFT%')", False)
                fp_FillGrid(0)
            End If
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "billerror", "<script>alert('The selected slip(s) could not be marked as billed.');</script>")

        End Try
    End Sub
    ''' <summary>
    ''' Open modal window to change the project of TE
    ''' </summary>
    Protected Sub lnkProject_Click(sender As Object, e As EventArgs) Handles lnkProject.Click
        Try
            ddlProject.DataSource = Time_Expense.gf_GetProjectForTEUpdate()
            ddlProject.DataTextField = "project_name"
            ddlProject.DataValueField = "project_id"
            ddlProject.DataBind()
            ClientScript.RegisterStartupScript(Page.GetType(), "close", "<script>lf_showDialog('divChangeProject');</script>")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Update charge status of TE record
    ''' </summary>
    Protected Sub btnUpdateUpdateChrgStatus_Click(sender As Object, e As EventArgs) Handles btnUpdateUpdateChrgStatus.Click
        Try
            Dim newValue As Time_Expense.UpdateParamValue = Nothing
            newValue.NewValue = ddlchargestatus.SelectedValue
            ' The charge status update covers slips whose completion_image contains COMPLETE,
            ' HOLD, APPROVED or charge, compared after upper-casing.
            Time_Expense.gf_Update(Me, Time_Expense.UpdateType.CHARGESTATUS, newValue, " (upper(completion_image) like '%COMPLETE%' or upper(completion_image) like '%HOLD%' or upper(completion_image) like '%APPROVED%'  or upper(completion_image) like '%charge%' ) ", False)
            fp_FillGrid(0)
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub
    ''' <summary>
    ''' Update cost rate of TE record
    ''' </summary>
    Protected Sub btnUpdateCoseRate_Click(sender As Object, e As EventArgs) Handles btnUpdateCoseRate.Click

        Try
            Dim newValue As Time_Expense.UpdateParamValue = Nothing
            Dim s As String = txtCostRate.Text
            Dim temp As Decimal = 0.0
            ' The text is parsed in the current culture and written into SQL with the invariant
            ' culture, so 12,5 typed in a comma-decimal culture reaches the statement as 12.5.
            If Decimal.TryParse(s, temp) Then
                newValue.NewValue = txtCostRate.Text
                Dim sqlstr As String = "Update Time_Expense set Cost_Rate=" & temp.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where 1=1 "
                ' Rights decide the scope. With both cost rights every slip is updated; with only
                ' the time right, slip_type_id 1; with only the expense right, slip_type_id 2;
                ' with neither, the method exits without updating.
                If gf_GetOneSecurity(SecModules.TimeExpense, "edit_time_cost") AndAlso gf_GetOneSecurity(SecModules.TimeExpense, "edit_expense_cost") Then
                    sqlstr = "Update Time_Expense set Cost_Rate=" & temp.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where 1=1 "
                ElseIf CBool(gf_GetOneSecurity(SecModules.TimeExpense, "edit_time_cost")) Then
                    sqlstr = "Update Time_Expense set Cost_Rate=" & temp.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where slip_type_id=1 "
                ElseIf CBool(gf_GetOneSecurity(SecModules.TimeExpense, "edit_expense_cost")) Then
                    sqlstr = "Update Time_Expense set Cost_Rate=" & temp.ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where slip_type_id=2 "
                Else
                    Exit Sub
                End If
                ' True marks sqlstr as a full UPDATE statement rather than a condition.
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.COSTRATE, newValue, sqlstr, True)
                fp_FillGrid(0)
            End If
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try


    End Sub
    ''' <summary>
    ''' Update Phase Name and Job Code name
    ''' </summary>
    Protected Sub btnUpdatePhJb_Click(sender As Object, e As EventArgs) Handles btnUpdatePhJb.Click

        Dim strValue As String
        Try
            ' The hidden option selects the change: "0" sets phase and job code, "1" sets the
            ' phase only, and "2" sets the job code only. Empty means no choice was made.
            strValue = hdnoptionChose.Value
            If String.IsNullOrEmpty(strValue) Then
                Exit Sub
            End If

            Dim newValue As Time_Expense.UpdateParamValue = Nothing
            ' Billed and draft slips are never moved to another phase or job code.
            Dim whereclause As String = " (upper(completion_image) not like '%BILLED%' and upper(completion_image) not like '%DRAFT%' ) "
            If strValue = "0" Then
                newValue.NewPhaseName = txtPhase.Text
                newValue.NewJobCodeName = txtjobCode.Text
                If Guid.TryParse(newPhaseID.Value, newValue.NewPhaseID) AndAlso Guid.TryParse(newJobCode.Value, newValue.NewJobCodeID) Then

                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.BOTHPHJB, newValue, whereclause, False)
                Else

                    ' "-1" marks a hidden id that is not a valid GUID. No update runs and the grid
                    ' is not refilled.
                    strValue = "-1"
                End If
            ElseIf strValue = "1" Then
                If Guid.TryParse(newPhaseID.Value, newValue.NewPhaseID) Then
                    newValue.NewPhaseName = txtPhase.Text
                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.PHASE, newValue, whereclause, False)

                Else
                    strValue = "-1"
                End If
            ElseIf strValue = "2" Then
                newValue.NewJobCodeName = txtjobCode.Text
                If Guid.TryParse(newJobCode.Value, newValue.NewJobCodeID) Then
                    Time_Expense.gf_Update(Me, Time_Expense.UpdateType.JOBCODE, newValue, whereclause, False)
                Else
                    strValue = "-1"
                End If
            End If
            ' The grid is refilled only after an update has run.
            If strValue = "0" OrElse strValue = "1" OrElse strValue = "2" Then

                fp_FillGrid(0)
            End If
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Update the selected project of TE record
    ''' </summary>
    Protected Sub btnUpdateProject_Click(sender As Object, e As EventArgs) Handles btnUpdateProject.Click
        Try
            ' Nothing happens when no project is picked or the pick is the slips' current project.
            ' The update passes an empty condition.
            If Not String.IsNullOrEmpty(ddlProject.SelectedValue) AndAlso Not hdnProjectID.Value = ddlProject.SelectedValue Then
                Dim newValue As Time_Expense.UpdateParamValue = Nothing
                newValue.NewProjectID = Guid.Parse(ddlProject.SelectedValue)
                Time_Expense.gf_Update(Me, Time_Expense.UpdateType.PROJECT, newValue, "", False)
                fp_FillGrid(0)
            End If
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try
    End Sub
    ''' <summary>
    ''' Update the approval status of selected time expense slips
    ''' </summary>
    Private Sub lnkUpdte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnBill.Click, _
                    lnkApprove.Click, lnkUnApprove.Click, lnkBillRate.Click, _
                    lnkCostRate.Click, lnkChrgStatus.Click, lnkReimb.Click, lnkNonReimb.Click, _
                      lnkEmpReimb.Click, lnkEmpNonReimb.Click, lnkEmpPaidOut.Click, lnkEmpNotPaidOut.Click, _
                      lnkApplyMarkUP.Click, lnkRemoveMarkUp.Click

        Try
            Dim lnkbtn As LinkButton = CType(sender, LinkButton)
            Dim whereCondition As String = ""
            Dim updateparamvalue As Time_Expense.UpdateParamValue
            Dim updateType As Time_Expense.UpdateType
            Dim isExectureQueryUpdate As Boolean = False

            whereCondition = " (upper(completion_image)  like '%COMPLETE%' or upper(completion_image)  like '%APPROVED%' or upper(completion_image)  like '%HOLD%'  EMP_RMB_PAIDOUT )  "
            ' The clicked link's ID picks the update type and the condition. Cases that set
            ' isExectureQueryUpdate build a complete UPDATE on expense slips (slip_type_id 2) and
            ' wrap the condition after "and".
            Select Case lnkbtn.ID
                Case "lnkUnBill"
                    updateType = Time_Expense.UpdateType.UNBILL
                    ' Un-billing covers only billed slips, approving only completed or no-charge
                    ' slips, and un-approving only approved slips.
                    whereCondition = " upper(completion_image) like '%BILLED%'"
                Case "lnkApprove"
                    updateType = Time_Expense.UpdateType.APPROVE
                    whereCondition = " (upper(completion_image) like '%SLIP_COMPLETE%' or upper(completion_image)  like '%SLIP_NOCHARGE%') "
                Case "lnkUnApprove"
                    updateType = Time_Expense.UpdateType.UNAPPROVE
                    whereCondition = " upper(completion_image) like '%SLIP_APPROVED%'"
                Case "lnkBillRate"
                    updateType = Time_Expense.UpdateType.BILLRATE
                Case "lnkChrgStatus"
                    updateType = Time_Expense.UpdateType.CHARGESTATUS

                Case "lnkReimb"
                    updateType = Time_Expense.UpdateType.REIMBURSABLE
                    ' Reimbursable and markup changes match SLIP_NOCHARGE where the default
                    ' matches APPROVED.
                    whereCondition = whereCondition.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereCondition = "Update Time_Expense set flag_reimbursable=0 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkNonReimb"
                    updateType = Time_Expense.UpdateType.NONREIMBURSABLE
                    whereCondition = whereCondition.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereCondition = "Update Time_Expense set flag_reimbursable=1 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkEmpReimb"
                    updateType = Time_Expense.UpdateType.EMP_REIMBURSABLE
                    whereCondition = whereCondition.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereCondition = "Update Time_Expense set flag_employee_reimbursable=1 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkEmpNonReimb"
                    updateType = Time_Expense.UpdateType.EMP_NONRREIMBURSABLE
                    whereCondition = whereCondition.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereCondition = "Update Time_Expense set flag_employee_reimbursable=0 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkEmpPaidOut"
                    updateType = Time_Expense.UpdateType.EMP_PAIDOUT
                    whereCondition = whereCondition.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%' or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    ' Example: lnkEmpPaidOut gives "Update Time_Expense set
                    ' flag_employee_paid_out=1 Where slip_type_id=2 and
                    ' flag_employee_reimbursable=1 and (... like '%HOLD%' or ... like '%BILLED%'
                    ' or ... like '%DRAFT%' or ... like '%SLIP_NOCHARGE%')". Only reimbursable
                    ' expense slips can be marked paid out.
                    whereCondition = "Update Time_Expense set flag_employee_paid_out=1 Where slip_type_id=2 and flag_employee_reimbursable=1 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkEmpNotPaidOut"
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereCondition = whereCondition.Replace("EMP_RMB_PAIDOUT", "or upper(completion_image)  like '%BILLED%'   or upper(completion_image)  like '%DRAFT%'  or upper(completion_image)  like '%SLIP_NOCHARGE%' ")
                    whereCondition = "Update Time_Expense set flag_employee_paid_out=0 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkApplyMarkUP"
                    updateType = Time_Expense.UpdateType.APPLYMARKUP
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereCondition = whereCondition.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereCondition = "Update Time_Expense set flag_markup=1 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
                Case "lnkRemoveMarkUp"
                    updateType = Time_Expense.UpdateType.REMOVEMARKUP
                    updateType = Time_Expense.UpdateType.EMP_NOTPAIDOUT
                    whereCondition = whereCondition.Replace("%APPROVED%", "%SLIP_NOCHARGE%")
                    whereCondition = "Update Time_Expense set flag_markup=0 Where slip_type_id=2 and " & whereCondition
                    isExectureQueryUpdate = True
            End Select
            ' Any token left in the condition is removed before the call, so it never reaches SQL.
            whereCondition = whereCondition.Replace("EMP_RMB_PAIDOUT", "")
            ' After the update the grid is refilled from page 1 so the new statuses and totals
            ' show.
            Time_Expense.gf_Update(Me, updateType, updateparamvalue, whereCondition, isExectureQueryUpdate)
            fp_FillGrid(0)

        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "updateerror", "<script>alert('The selected slip(s) could not be updated.');</script>")

        End Try

    End Sub
    ''' <summary>
    ''' Call FillGrid
    ''' </summary>
    Protected Sub ddlrowsno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlrowsno.SelectedIndexChanged
        fp_FillGrid(0)
    End Sub

    ''' <summary>
    ''' Reads the user's saved "index|class|order by" setting. With no setting, slips are ordered by
    ''' project_name and no header is highlighted.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim sSettings As String
        Dim slastSortedColumnIndex As Integer
        Try
            Dim settingName As String = ""
            Dim settingValue As String = "TEFilterSortOrder|" + Session("gs_user_Id")

            'get sort order from database
            sSettings = gf_GetSettings(settingName, settingValue, "", "String")

            If sSettings = "" Then
                Me.ViewState("OrderBy") = "project_name"
            Else
                ' The last part becomes the ORDER BY text, the first part is the column index, and
                ' the second part is that column's header class. A malformed value throws and is
                ' swallowed, leaving whatever OrderBy was set before the failure.
                Me.ViewState("OrderBy") = sSettings.Split("|"c)(sSettings.Split("|"c).Length - 1)
                slastSortedColumnIndex = CInt(sSettings.Split("|"c)(0))
                gridTimeExpense.Columns(slastSortedColumnIndex).HeaderStyle.CssClass = sSettings.Split("|"c)(1)
            End If
        Catch Exp As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shared click handler for the pager's link buttons. Each CommandArgument is "page:position",
    ''' as built in PopulatePager.
    ''' </summary>
    Protected Sub Page_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Dim LnkPage As LinkButton = CType(sender, LinkButton)
        ' Example: "12:12" means page 12 chosen from the trailing "..", and "14:3" means page 14
        ' from the third item.
        Dim iValue As Integer = Int32.Parse(sender.CommandArgument.ToString.Split(":"c)(0))
        'iOriginalIndex del server. En client es fijo
        iOriginalIndex = Int32.Parse(sender.CommandArgument.ToString.Split(":"c)(1))

        ' The page is kept for the refill after sorting, and iOriginalIndex must be set before
        ' fp_FillGrid because PopulatePager reads it.
        Me.ViewState("pageIndex") = iValue
        fp_FillGrid(iValue)

    End Sub
    ''' <summary>
    ''' Builds the repeater's list of page links as "page:position" items: a leading ".." or blank
    ''' item, a run of page numbers, then a trailing ".." or blank item. currentPage is the
    ''' requested page number and becomes the highlighted one.
    ''' </summary>
    Private Sub PopulatePager(ByVal recordCount As Integer, ByVal currentPage As Integer)
        Dim blnPrinted As Boolean, blnLast As Boolean
        Dim first As Integer
        Dim iStart As Integer
        ' Holds the repeater's item count from before this rebuild.
        Dim iMorePages As Integer = rptPager.Items.Count    ' to keep in mind more pages (have to be placed after last)
        Dim last As Integer, i As Integer, dblPageCount As Integer = 0
        Dim pagerList As New List(Of ListItem)

        With Me
            first = currentPage

            ' When all records fit on one page of ddlrowsno rows, the list stays empty and the
            ' repeater binds no links.
            If recordCount > CDbl(ddlrowsno.SelectedValue) Then
                ' Choosing the window start: page 0 starts at 1; the trailing ".." starts the
                ' window at the clicked page; the leading ".." goes back by gPageCount + 1 pages.
                If currentPage = PagerRequest.StartPage Then
                    iStart = 1
                ElseIf iOriginalIndex = gPageCount + 2 Then
                    iStart = currentPage
                ElseIf iOriginalIndex = 0 Then
                    iStart = currentPage - gPageCount - 1
                Else
                    ' A page number inside the window keeps the window's start by stepping back
                    ' one page per position. Example: page 14 clicked at position 3 gives 14 - 2 =
                    ' 12, so the window still starts at 12.
                    While iOriginalIndex > 1
                        currentPage -= 1
                        iOriginalIndex -= 1
                    End While
                    iStart = currentPage
                End If

                ' A window that does not start at page 1 gets a leading ".." for going back.
                ' Otherwise a blank item holds position 0.
                If iStart > 1 Then
                    blnPrinted = True
                End If

                last = iStart

                'Add Dots if necessary
                If blnPrinted Then
                    ' The leading item carries the window start and position 0. Page_Changed then
                    ' moves back from that start.
                    pagerList.Add(New ListItem("..", last & ":" & i))
                Else
                    pagerList.Add(New ListItem(" ", last & ":" & i))
                End If

                'Calculate iCount
                dblPageCount = gPageCount
                ' With fewer records than gPageCount full pages, the loop range shrinks to
                ' floor(recordCount / gPageCount) - 1. Example: 45 records gives 3, so the loop
                ' runs from iStart to iStart + 3.
                If recordCount < gPageCount * CDbl(ddlrowsno.SelectedValue) Then
                    dblPageCount = CInt(Math.Floor(recordCount / gPageCount) - 1)
                End If
                ' Normally this gives gPageCount + 1 page links, positions 1 to gPageCount + 1.
                ' Example: 500 records at 10 a page from start 1 gives links 1 to 11.
                For last = iStart To dblPageCount + iStart
                    i += 1
                    Dim li = New ListItem(CStr(last), last & ":" & i)
                    pagerList.Add(li)

                    'To decide last page (more Pages) is required to display ""Next .."" link or not
                    If last * CDbl(ddlrowsno.SelectedValue) > recordCount Then
                        ' Stops after the link whose page would go past the last record. The
                        ' trailing item then stays blank.
                        blnLast = True
                        Exit For
                    End If
                Next
                ' After a full loop, last is one past the end value, so the trailing ".." carries
                ' the next page. Example: after links 1 to 11 it is "12:12", and position 12 =
                ' gPageCount + 2 is what PopulatePager tests on the next click.
                i += 1
                'To decide last page is required to display ""Next .."" link or not
                If (dblPageCount - gPageCount) < 0 OrElse blnLast Then
                    ' A shortened range or a reached last page gives a blank trailing item instead
                    ' of "..".
                    Dim liLast = New ListItem("", last & ":" & i)
                    pagerList.Add(liLast)
                Else
                    Dim li = New ListItem("..", last & ":" & i)
                    pagerList.Add(li)

                End If
            End If

            'bind Pager data
            rptPager.DataSource = pagerList
            rptPager.DataBind()


            ' Marks the link whose page number equals the requested page with the VisitedLink
            ' class; only the first match is marked.
            For Each itmInner As RepeaterItem In rptPager.Items
                If CDbl(CType(itmInner.FindControl("LnkPage"), LinkButton).CommandArgument.Split(":"c)(0)) = first Then
                    CType(itmInner.FindControl("LnkPage"), LinkButton).CssClass = "VisitedLink"
                    Exit For
                End If
            Next itmInner

        End With

    End Sub

    ''' <summary>
    ''' Lists the slips that match the criteria (dates, project, phase, job code, status, type and
    ''' employee) in ViewState("OrderBy") order, ddlrowsno rows a page (pageIndex: the pager's page
    ''' number, 0 for the first), with the totals of all of them. The matching slips are the ones the
    ''' list actions change (Session("SLISPIDLIST")), and the criteria stay in the session for the
    ''' next visit.
    ''' </summary>
    Private Sub fp_FillGrid(ByVal pageIndex As Integer)
        ' Any failure, for example a date that cannot be converted or a bad sort text, is
        ' swallowed and leaves the grid and totals as they were.
        Try
            Dim fromDate As String = CType(drSlipsDate.FindControl("txtfromdate"), TextBox).Text.Trim
            Dim toDate As String = CType(drSlipsDate.FindControl("txttodate"), TextBox).Text.Trim
            ' The command runs on the connection stored in Session("cnGlobal"). All criteria
            ' values go in as parameters; only the ORDER BY text is appended as it is.
            Dim cmd As SqlClient.SqlCommand = CType(Session("cnGlobal"), SqlClient.SqlConnection).CreateCommand()
            Dim sSQL As String = "SELECT t.time_expense_id, t.clc_display_receipt_attached, t.slip_date, p.project_number, p.project_name, pp.phase_name, pjc.job_code_name, t.description, u.clc_user_name AS user_name, t.hours, t.bill_rate, t.total, t.completion_image, t.slip_type_id, t.project_id, t.phase_id " &
                "FROM time_expense t LEFT JOIN project p ON p.project_id = t.project_id LEFT JOIN project_phase pp ON pp.project_phase_id = t.phase_id " &
                "LEFT JOIN project_job_code pjc ON pjc.project_job_code_id = t.job_code_id LEFT JOIN user_table u ON u.user_id = t.user_id WHERE 1 = 1"
            ' Each call adds one "AND condition" to the SQL and its parameter to the command, so
            ' the text and the parameters stay in step.
            Dim addCriterion = Sub(condition As String, name As String, value As Object)
                                   sSQL &= " AND " & condition
                                   cmd.Parameters.AddWithValue(name, value)
                               End Sub
            ' Date values are cleared first, so an empty date box also clears the saved date for
            ' the next visit.
            Session("TEFilter_txtFromDate") = Nothing
            Session("TEFilter_txtdateto") = Nothing
            If fromDate <> "" Then
                Session("TEFilter_txtFromDate") = AOCulture.gf_ConvertToSystemDate(fromDate)
                addCriterion("t.slip_date >= @from", "@from", CDate(Session("TEFilter_txtFromDate")).Date)
            End If
            If toDate <> "" Then
                Session("TEFilter_txtdateto") = AOCulture.gf_ConvertToSystemDate(toDate)
                ' The end date is moved one day forward and compared with <, so every slip on the
                ' end day is included whatever its time. Example: to 15 March gives slip_date < 16
                ' March 00:00.
                addCriterion("t.slip_date < @to", "@to", CDate(Session("TEFilter_txtdateto")).Date.AddDays(1))
            End If
            ' Project and employee values are GUIDs, while phase and job code match on names
            ' because those dropdowns hold names.
            If ddProject.SelectedValue <> "" Then addCriterion("t.project_id = @project", "@project", New Guid(ddProject.SelectedValue))
            If ddProjectPhase.SelectedValue <> "" Then addCriterion("pp.phase_name = @phase", "@phase", ddProjectPhase.SelectedValue)
            If ddProjectJobcode.SelectedValue <> "" Then addCriterion("pjc.job_code_name = @jobcode", "@jobcode", ddProjectJobcode.SelectedValue)
            ' Status values are image name stems. Example: slip_hold gives LIKE '%slip_hold.png%'
            ' on completion_image.
            If ddStatus.SelectedValue <> "" Then addCriterion("t.completion_image LIKE @status", "@status", "%" & ddStatus.SelectedValue & ".png%")
            If ddType.SelectedValue <> "" Then addCriterion("t.slip_type_id = @type", "@type", CInt(ddType.SelectedValue))
            If ddEmployee.SelectedValue <> "" Then addCriterion("t.user_id = @user", "@user", New Guid(ddEmployee.SelectedValue))
            ' Dropdown values are saved every time; Page_Load restores them on a later first load.
            Session("TEFilter_ddlProjectNo") = ddProject.SelectedValue
            Session("TEFilter_ddlProjectPhase") = ddProjectPhase.SelectedValue
            Session("TEFilter_ddlProjectJobcode") = ddProjectJobcode.SelectedValue
            Session("TEFilter_ddlStatus") = ddStatus.SelectedValue
            Session("TEFilter_ddlType") = ddType.SelectedValue
            Session("TEFilter_ddEmployee") = ddEmployee.SelectedValue
            ' ViewState("OrderBy") has to be set beforehand; fp_getGridSortOrder or the sorting
            ' handler sets it.
            cmd.CommandText = sSQL & " ORDER BY " & CStr(ViewState("OrderBy"))

            Dim slips As New DataTable
            ' All matching rows are loaded; the GridView pages them in memory, so the totals and
            ' the slip list cover every match, not just the shown page.
            Call New SqlClient.SqlDataAdapter(cmd).Fill(slips)
            ' A null amount counts as 0, so a slip without hours or total does not break the sum.
            Dim amount = Function(r As DataRow, column As String) If(IsDBNull(r(column)), 0D, CDec(r(column)))
            ' Type 1 slips add to hours and time total, type 2 to the expense total, and slips
            ' with a null type add to neither.
            Dim times = slips.AsEnumerable().Where(Function(r) Not IsDBNull(r("slip_type_id")) AndAlso CInt(r("slip_type_id")) = 1)
            time_agg_time_hours = times.Sum(Function(r) amount(r, "hours"))
            time_agg_time_total = times.Sum(Function(r) amount(r, "total"))
            time_agg_exp_total = slips.AsEnumerable().Where(Function(r) Not IsDBNull(r("slip_type_id")) AndAlso CInt(r("slip_type_id")) = 2).Sum(Function(r) amount(r, "total"))
            totalSlips = slips.Rows.Count
            hndslipCount.Value = totalSlips
            ' Ids are quoted and joined with commas, for example 'id1','id2'. With zero rows the
            ' value is one quoted Guid.Empty instead of an empty string.
            Session("SLISPIDLIST") = If(totalSlips = 0, "'" & Guid.Empty.ToString & "'", String.Join(",", slips.AsEnumerable().Select(Function(r) "'" & r("time_expense_id").ToString & "'").ToArray()))
            ' The same slip ids are handed to Time_Expense for the list actions.
            Time_Expense.gf_SetSessionSlipsID(Me, slips, "time_expense_id", False, Nothing, Nothing)

            ' Page size comes from the rows dropdown, whose value must be a whole number.
            gridTimeExpense.PageSize = CInt(ddlrowsno.SelectedValue)
            ' Pager pages are numbered from 1 and the grid's PageIndex from 0, so page 0 and page
            ' 1 both show the first page.
            gridTimeExpense.PageIndex = Math.Max(pageIndex - 1, 0)
            BindGrid(gridTimeExpense, slips)
            ' The pager is rebuilt from the full row count and the requested page number.
            PopulatePager(totalSlips, pageIndex)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Lists only phase names used by at least one slip, with duplicates removed. The name is both
    ''' text and value, matching the phase_name filter in fp_FillGrid.
    ''' </summary>
    Private Sub fp_FillProjectPhase()
        Try
            Dim sSQL As String

            'Fill project phase
            Dim T_Data As New DataTable

            sSQL = "SELECT DISTINCT  P.phase_name FROM project_phase P INNER JOIN time_expense T ON P.project_phase_id = T.phase_id " & _
                         " ORDER BY P.phase_name"
            T_Data = TypeHelper.gf_GetDataTable(sSQL)

            ddProjectPhase.DataSource = T_Data
            ddProjectPhase.DataTextField = "phase_name"
            ddProjectPhase.DataValueField = "phase_name"
            ddProjectPhase.DataBind()

            ' A blank first item means no phase filter.
            Dim l_li As New ListItem("", "")
            ddProjectPhase.Items.Insert(0, l_li)

        Catch Exp As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Same approach as the phase list: distinct job code names that appear on slips, with a blank
    ''' first item for no filter.
    ''' </summary>
    Private Sub fp_FillProjectJobCode()
        Try
            Dim sSQL As String

            'Fill project job code
            Dim T_Data As New DataTable
            sSQL = "SELECT DISTINCT PJ.job_code_name FROM project_job_code PJ INNER JOIN time_expense T ON PJ.project_job_code_id = T.job_code_id " & _
                        " ORDER BY PJ.job_code_name"
            T_Data = TypeHelper.gf_GetDataTable(sSQL)

            ddProjectJobcode.DataSource = T_Data
            ddProjectJobcode.DataTextField = "job_code_name"
            ddProjectJobcode.DataValueField = "job_code_name"
            ddProjectJobcode.DataBind()

            Dim l_li As New ListItem("", "")
            ddProjectJobcode.Items.Insert(0, l_li)

        Catch Exp As Exception
        End Try
    End Sub


#End Region

#Region "Subroutines"
    ''' <summary>
    ''' The employee list comes from TEDetail.gf_GetTEEmployees for the logged-in user, with logon
    ''' as text and User_ID as value.
    ''' </summary>
    Private Sub fp_FillEmployeeDD()
        Try
            'Fill employees
            Dim T_Data As New DataTable
            Dim sSQL As String = "SELECT distinct User_Logon,User_Table.User_ID,Initials FROM User_Table " & _
                         " INNER JOIN Project_Member ON User_Table.user_id=Project_Member.user_id " & _
                         " order by User_Logon"
            T_Data = TEDetail.gf_GetTEEmployees(Session("gs_user_id").ToString())

            ddEmployee.DataSource = T_Data
            ddEmployee.DataTextField = "User_Logon"
            ddEmployee.DataValueField = "User_ID"
            ddEmployee.DataBind()

            ' A user lacking either view_all or view_hours_all gets no blank entry, so the first
            ' employee is always selected and the grid shows only that employee. Users with both
            ' rights get a blank first entry meaning all employees.
            If (Not gf_GetOneSecurity(SecModules.TimeExpense, "view_all") = True OrElse Not gf_GetOneSecurity(SecModules.TimeExpense, "view_hours_all") = True) Then
                ddEmployee.SelectedIndex = -1
                ddEmployee.SelectedIndex = 0
            Else
                Dim li2 As ListItem = New ListItem("", "")
                ddEmployee.Items.Insert(0, li2)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_FillProjectDD()
        Try
            'Fill project numbers
            Dim T_Data As New DataTable
            ' Template projects are left out. One query feeds both project dropdowns.
            Dim sSQL As String = "SELECT DISTINCT project_name, project_number, project.project_id " & _
                " FROM project WHERE UPPER(status) <> 'TEMPLATE' ORDER BY project_name, project_number"

            T_Data = TypeHelper.gf_GetDataTable(sSQL)

            'Fill the project name dropdown as well

            ddProjectName.DataSource = T_Data
            ddProjectName.DataTextField = "project_name"
            ddProjectName.DataValueField = "project_id"
            ddProjectName.DataBind()
            Dim l_li As New ListItem("", "")
            ddProjectName.Items.Insert(0, l_li)


            ' The name list keeps the query's name order. The number list is bound to a copy
            ' sorted by project_number, and both use project_id as value so their selections can
            ' be kept in step.
            Dim dtView As DataView = T_Data.DefaultView
            dtView.Sort = "project_number asc"
            T_Data = dtView.ToTable
            ddProject.DataSource = T_Data.DefaultView
            ddProject.DataTextField = "project_number"
            ddProject.DataValueField = "project_id"
            ddProject.DataBind()
            Dim li3 As New ListItem("", "")
            ddProject.Items.Insert(0, li3)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_FillProjectnameDD()
        Try
            'Fill project numbers
            Dim T_Data As New DataTable
            Dim sSQL As String = "SELECT project_name,Project.Project_ID From Project;"
            Dim cnGlobal As System.Data.SqlClient.SqlConnection = CType(Session("cnGlobal"), System.Data.SqlClient.SqlConnection)
            T_Data = gf_GetDataTable2(cnGlobal, sSQL)

            ddProjectName.DataSource = T_Data
            ddProjectName.DataTextField = "project_name"
            ddProjectName.DataValueField = "Project_ID"
            ddProjectName.DataBind()
            Dim li4 As New ListItem("", "")
            ddProjectName.Items.Insert(0, li4)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fixed status list. Each ID is the stem of a completion image name, used by the LIKE filter
    ''' in fp_FillGrid.
    ''' </summary>
    Private Sub fp_FillProjectStatus()
        Try
            Dim dr As DataRow
            Dim T_Status As New DataTable
            T_Status.Columns.Add("ID")
            T_Status.Columns.Add("Status")

            dr = T_Status.NewRow
            dr(0) = "slip_Approved"
            dr(1) = "Approved"
            T_Status.Rows.Add(dr)
            dr = T_Status.NewRow
            dr(0) = "slip_incomplete"
            dr(1) = "Incomplete"
            T_Status.Rows.Add(dr)
            dr = T_Status.NewRow
            dr(0) = "slip_complete"
            dr(1) = "Complete"
            T_Status.Rows.Add(dr)
            dr = T_Status.NewRow
            dr(0) = "slip_draft"
            dr(1) = "Draft"
            T_Status.Rows.Add(dr)
            dr = T_Status.NewRow
            dr(0) = "slip_billed"
            dr(1) = "Billed"
            T_Status.Rows.Add(dr)
            dr = T_Status.NewRow
            dr(0) = "slip_hold"
            dr(1) = "Hold"
            T_Status.Rows.Add(dr)
            ddStatus.DataSource = T_Status
            ddStatus.DataTextField = "Status"
            ddStatus.DataValueField = "ID"
            ddStatus.DataBind()
            Dim l_li As New ListItem("", "")
            ddStatus.Items.Insert(0, l_li) ' there is no All option in status dropdown list
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fixed type list. 1 is Time and 2 is Expense, the same slip_type_id values the totals and the
    ''' update statements use.
    ''' </summary>
    Private Sub fp_FillType()
        Try
            Dim dr As DataRow
            Dim T_Type As New DataTable
            T_Type.Columns.Add("ID")
            T_Type.Columns.Add("Type")
            dr = T_Type.NewRow
            dr(0) = 1
            dr(1) = "Time"
            T_Type.Rows.Add(dr)
            dr = T_Type.NewRow
            dr(0) = 2
            dr(1) = "Expense"
            T_Type.Rows.Add(dr)

            ddType.DataSource = T_Type
            ddType.DataTextField = "Type"
            ddType.DataValueField = "ID"
            ddType.DataBind()

            Dim l_li As New ListItem("", "")
            ddType.Items.Insert(0, l_li)
        Catch ex As Exception

        End Try
    End Sub
#End Region


    Private Sub ddProject_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProject.SelectedIndexChanged
        Try
            ' Both lists hold the same project ids plus a blank item, so the other list can take
            ' the same value. The grid is then refilled from page 1.
            ddProjectName.SelectedValue = ddProject.SelectedValue
            fp_FillGrid(0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ddProjectName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProjectName.SelectedIndexChanged
        Try
            ddProject.SelectedValue = ddProjectName.SelectedValue
            fp_FillGrid(0)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' One handler for the employee, job code, phase, status and type dropdowns: any change refills
    ''' the grid from page 1, which also saves the new criteria.
    ''' </summary>
    Private Sub ddEmployee_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddEmployee.SelectedIndexChanged, ddProjectJobcode.SelectedIndexChanged, ddProjectPhase.SelectedIndexChanged, ddStatus.SelectedIndexChanged, ddType.SelectedIndexChanged

        Try
            fp_FillGrid(0)
        Catch ex As Exception

        End Try
    End Sub

End Class
