Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UsersQuickView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Any request whose Session("ID") differs from the current SessionID gets the timeout message
    ''' and Response.End, so none of the code below runs for it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Exposes the product flavor name and product mode to client-side script as hidden form
        ' fields.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Only a postback raised by lnkRefresh reloads the settings and grid here, and a missing
        ' event source is skipped before Trim is called. Other postbacks leave the data to their
        ' own handlers.
        If Page.IsPostBack = True AndAlso IsNothing(Request.Form(postEventSourceID)) = False Then
            If Request.Form(postEventSourceID).Trim = "lnkRefresh" Then
                fp_Refresh()
            End If
        End If
        If IsPostBack = False Then                          ' Page load
            ' If Quickview Loads first time 
            fp_Refresh()
            ' Users without AccessPreferences cannot edit the firm settings.
            ' bindgridEmployeeQuickView also limits them to their own row.
            If Session("AccessPreferences") = False Then
                UpperControls.Visible = False
                cmdSave.Visible = False
                lnkSave.Visible = False
            End If

            Call AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Performance:UsersQuickView", "")

        End If
    End Sub

    ''' <summary>
    ''' Order matters: fp_fillControls guarantees hdnRange holds "range,from,to" before
    ''' bindgridEmployeeQuickView splits it and reads indexes 1 and 2.
    ''' </summary>
    Protected Sub fp_Refresh()
        fp_fillControls()
        bindgridEmployeeQuickView()
    End Sub

    Protected Sub bindgridEmployeeQuickView()
        Dim dtEfficiency As DataTable
        Dim Sdate As String
        Dim edate As String
        Dim strSQL As String = ""
        ' hdnRange is "range name,from date,to date". A date that does not convert to a valid date
        ' is treated as not given.
        If hdnRange.Value.Split(",")(1) <> "" Then
            Sdate = AOCulture.gf_ConvertToSystemDate(hdnRange.Value.Split(",")(1))
            If Not IsDate(Sdate) Then
                Sdate = ""
            End If
        End If
        If hdnRange.Value.Split(",")(2) <> "" Then
            edate = AOCulture.gf_ConvertToSystemDate(hdnRange.Value.Split(",")(2))
            If Not IsDate(edate) Then
                edate = ""
            End If
        End If

        ' With no usable dates, the range spans all time entries, from the earliest slip_date to
        ' the latest. edate is always empty at this point, so the MAX query always runs. If that
        ' query returns no date, the end is set ten years ahead, and an empty minimum becomes
        ' today.
        If Sdate = "" AndAlso edate = "" Then
            Sdate = mdlData.gf_ExecuteQueryScalar("Select MIN(slip_date) FROM time_expense", Session("cnGlobal"))
            If Not IsDate(edate) Then
                edate = mdlData.gf_ExecuteQueryScalar("Select MAX(slip_date) FROM time_expense", Session("cnGlobal"))
            End If
            If Not IsDate(edate) Then
                edate = DateAdd(DateInterval.Year, 10, Today.Date)
            End If
            If Sdate = "" Then
                Sdate = Today.Date
            End If
        End If

        ' Builds one row per user from three hour buckets, all with slip_type_id = 1: CHrs
        ' (charge_status_id 1, non-internal project), NCHrs (charge_status_id 0, non-internal) and
        ' IHrs (internal project). RequiredHrs multiplies each weekday's count in the range by
        ' that day's req_hours column. In SQL Server day 0 is Monday 1900-01-01. So
        ' datediff(day,-7,e)/7 - datediff(day,-6,s)/7 counts the Mondays from s to e: for s = day
        ' 0 and e = day 6 it gives 13/7 - 6/7 = 1. Each later pair moves one weekday on, so
        ' req_hours2..7 cover Monday..Saturday and req_hours1 covers Sunday.
        strSQL = "SELECT user_id, status, TBL.UserName, CHrs, NCHrs, IHrs, THrs, RequiredHrs, CASE WHEN RequiredHrs > 0 THEN CHrs / RequiredHrs ELSE 0 END As Efficiency FROM " &
                                    "(select U.USER_ID, MAX(status) AS status, MAX(clc_user_name) AS UserName, SUM(ISNULL(CHrs,0)) AS CHrs, SUM(ISNULL(NCHrs,0)) AS NCHrs, " &
                                    "SUM(ISNULL(IHrs,0)) AS IHrs, SUM(ISNULL(CHrs,0)) + SUM(ISNULL(NCHrs,0)) + SUM(ISNULL(IHrs,0)) AS THrs, " &
                                    "MAX((datediff(day, -7, '" & edate & " ')/7-datediff(day, -6, '" & Sdate & " ')/7)  * ISNULL(req_hours2, 0) + (datediff(day, -6, '" & edate & " ')/7-datediff(day, -5, '" & Sdate & " ')/7) * ISNULL(req_hours3, 0)" &
                                    " + (datediff(day, -5, '" & edate & " ')/7-datediff(day, -4, '" & Sdate & " ')/7) * ISNULL(req_hours4, 0) + (datediff(day, -4, '" & edate & " ')/7-datediff(day, -3, '" & Sdate & " ')/7) * ISNULL(req_hours5, 0) + " &
                                    "(datediff(day, -3, '" & edate & " ')/7-datediff(day, -2, '" & Sdate & " ')/7) * ISNULL(req_hours6, 0) + (datediff(day, -2, '" & edate & " ')/7-datediff(day, -1, '" & Sdate & " ')/7) * ISNULL(req_hours7, 0) + " &
                                    "(datediff(day, -1, '" & edate & " ')/7-datediff(day, 0, '" & Sdate & " ')/7) * ISNULL(req_hours1, 0)) AS RequiredHrs " &
                                    "FROM user_table U INNER JOIN user_hr UH ON U.user_id=UH.user_id " &
                                    "Left Join " &
                                    "(SELECT user_id, CASE WHEN charge_status_id = 1 AND project_type_display <> 'Internal' AND slip_type_id = 1 THEN hours END AS CHrs, " &
                                    "CASE WHEN charge_status_id = 0 AND project_type_display <> 'Internal' AND slip_type_id = 1 THEN hours END AS NCHrs, " &
                                    "CASE WHEN project_type_display = 'Internal' AND slip_type_id = 1 THEN hours END As IHrs FROM time_expense TE INNER JOIN project P ON TE.project_id = P.project_id "

        ' The slip_date filter sits inside the joined subquery, so the LEFT JOIN still returns
        ' users who have no slips in the range, with zero hours.
        If Sdate <> "" And edate <> "" Then
            strSQL &= "WHERE TE.slip_date BETWEEN '" & Sdate & "' AND '" & edate & "' "
        End If

        strSQL &= ") TBL ON U.user_id = TBL.user_id "

        ' Without AccessPreferences only the signed-in user's row is returned; otherwise every
        ' active user is.
        If Session("AccessPreferences") = False Then
            strSQL &= " WHERE U.user_id = '" & Session("gs_user_id").ToString() & "' "
        Else
            strSQL &= " WHERE U.status = 'Active'"
        End If

        ' Deleted and overhead-tagged users are excluded. GROUP BY collapses each user's time
        ' entries into a single row.
        strSQL &= " AND ISNULL(U.is_deleted, 0) <> 1 AND ISNULL(overhead_tag,0) <> 1 GROUP BY U.user_id) TBL"

        dtEfficiency = gf_GetDataTable2(Web.HttpContext.Current.Session("cnGlobal"), strSQL)
        gridEmployeeQuickView.DataSource = dtEfficiency
        gridEmployeeQuickView.DataBind()
        If Not dtEfficiency Is Nothing AndAlso dtEfficiency.Rows.Count > 0 Then

            ' The strSQL variable is reused to hold the summed Efficiency. The sum comes back as
            ' an empty string when every value is null, and the code then uses 0.
            strSQL = dtEfficiency.Compute("Sum(Efficiency)", "").ToString()

            ' Average efficiency across all rows, as a percentage. For example, rows of 0.8 and
            ' 0.6 sum to 1.4, and 140 / 2 gives 70 before FormatNumber.
            txtWeekEfficiency.Text = FormatNumber(IIf(strSQL <> "", Val(strSQL) * 100, 0) / dtEfficiency.Rows.Count) & "%"
        End If
    End Sub

    Protected Sub fp_fillControls()
        Dim dtEfficiency As DataTable
        Dim strSQL As String = ""

        ' Loads the firm-level efficiency settings for the session's client. ViewState("id") keeps
        ' that row's id so that cmdSave_Click can update the same record.
        strSQL = "SELECT eff_emp_avg_last_wk,eff_emp_avg_last_yr, eff_control_hrs,eff_threshold,id FROM [ol_client] WHERE ol_client_id=" & Session("gs_ol_client") & ";"

        dtEfficiency = gf_GetDataTable2(Web.HttpContext.Current.Session("cnGlobal"), strSQL)
        If Not dtEfficiency Is Nothing AndAlso dtEfficiency.Rows.Count > 0 Then
            txtControlHours.Text = dtEfficiency.Rows(0)("eff_control_hrs") & ""

            If (dtEfficiency.Rows(0)("eff_threshold") & "") <> "" Then
                txtEfficiencyThreshold.Text = FormatPercent(dtEfficiency.Rows(0)("eff_threshold") & "")
            End If
            ViewState("id") = dtEfficiency.Rows(0)("id")
        End If

        ' Set Week Text
        If hdnRange.Value = String.Empty Then
            ' On an empty hdnRange the user's saved QUICKVIEW_RANGE setting is loaded. Otherwise
            ' the current selection is saved back, with its dates converted to system format.
            hdnRange.Value = gf_GetSettings(Session("gs_user_id"), "QUICKVIEW_RANGE", "", "String")
        Else
            Dim Sdate = AOCulture.gf_ConvertToSystemDate(hdnRange.Value.Split(",")(1))
            Dim edate = AOCulture.gf_ConvertToSystemDate(hdnRange.Value.Split(",")(2))
            gf_WriteSettings(Session("gs_user_id"), "QUICKVIEW_RANGE", drsslip_date.ddRange & "," & Sdate & "," & edate)
        End If

        If hdnRange.Value = "" Then
            ' Weekday with Sunday as day 1 gives 1 to 7, and moving back that many days lands on
            ' the previous Saturday. For a Wednesday (4), that is four days back; subtracting six
            ' more gives the Sunday, so "Last Week" runs Sunday to Saturday.
            strSQL = Weekday(Now.Date, FirstDayOfWeek.Sunday) * -1     ' For finding the sunday of the current week
            hdnRange.Value = "Last Week"
            Dim dtWeekEnd As Date = DateAdd(DateInterval.Day, CInt(strSQL), Now.Date)   ' Adding that much days to the today's date
            hdnRange.Value &= "," & DateAdd(DateInterval.Day, -6, dtWeekEnd)
            hdnRange.Value &= "," & dtWeekEnd
        End If

        drsslip_date.ddRange = hdnRange.Value.Split(",")(0)
        ' Only on first load are the selector text boxes filled. hdnRange is rewritten in display
        ' format there so that later postbacks convert it consistently.
        If Not Me.Page.IsPostBack Then
            drsslip_date.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.FromDate, AOCulture.gf_ApplyDateFormat(hdnRange.Value.Split(",")(1)))
            drsslip_date.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.ToDate, AOCulture.gf_ApplyDateFormat(hdnRange.Value.Split(",")(2)))
            hdnRange.Value = drsslip_date.ddRange & "," & AOCulture.gf_ApplyDateFormat(hdnRange.Value.Split(",")(1)) & "," & AOCulture.gf_ApplyDateFormat(hdnRange.Value.Split(",")(2))
        End If

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        Dim myOlclientObj As New ol_client
        ' An empty control-hours box assigns no value; instead the field name is added to
        ' ParamList. Non-integer text makes CInt throw.
        If txtControlHours.Text.Trim <> "" Then
            myOlclientObj.eff_control_hrs = CInt(txtControlHours.Text)
        Else
            myOlclientObj.ParamList = New ArrayList
            myOlclientObj.ParamList.Add("eff_control_hrs")
        End If
        If txtEfficiencyThreshold.Text.Trim <> "" Then

            ' Threshold text such as "85%" is stored as 0.85, and non-numeric text is stored as 0.
            myOlclientObj.eff_threshold = If(IsNumeric(txtEfficiencyThreshold.Text.Replace("%", "").Trim) = True, (txtEfficiencyThreshold.Text.Replace("%", "").Trim) / 100, 0)
        Else
            myOlclientObj.eff_threshold = 0
        End If

        myOlclientObj.Update_ol_Client(ViewState("id"))
        txtEfficiencyThreshold.Text = FormatPercent(myOlclientObj.eff_threshold & "")
        Page.ClientScript.RegisterClientScriptBlock(GetType(Company), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Details Updated successfully.'); </script>")
        ' Reloads the settings so the page shows the saved values and the range selection is
        ' written back again.
        fp_fillControls()
    End Sub

    Private Sub gridEmployeeQuickView_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmployeeQuickView.ItemDataBound
        Dim strToolTipString As String
        Dim strEfficiency As String
        ' Both this threshold and the row's efficiency label are compared in percent units, with
        ' the "%" removed.
        Dim strThreshold As String = txtEfficiencyThreshold.Text.Replace("%", "").Trim

        ' Runs for every item, including the header, so each header cell carries a "Sort by"
        ' tooltip.
        For intColumn = 0 To gridEmployeeQuickView.Columns.Count - 1
            strToolTipString = "Sort by " & gridEmployeeQuickView.Columns(intColumn).HeaderText
            e.Item.Cells(intColumn).ToolTip = strToolTipString
        Next

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or _
                e.Item.ItemType = ListItemType.SelectedItem Then
            strEfficiency = CType(e.Item.FindControl("lblWKEfficiency"), Label).Text.ToString.Replace("%", "").Trim

            If IsNumeric(strEfficiency) = True AndAlso IsNumeric(strThreshold) = True Then
                ' Rows below the firm threshold show their efficiency label and their second cell
                ' in red; non-numeric values are left uncoloured.
                If Decimal.Parse(strEfficiency) < Decimal.Parse(strThreshold) Then
                    CType(e.Item.FindControl("lblWKEfficiency"), Label).ForeColor = System.Drawing.Color.Red
                    e.Item.Cells(1).ForeColor = System.Drawing.Color.Red
                End If
            End If

        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' cmdSave_Click ignores its arguments, so passing Nothing is enough to run the same save
        ' path.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Private Sub gridEmployeeQuickView_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmployeeQuickView.SortCommand
        Dim dtEfficiency As DataTable
        ' Rebinding first refreshes the data from the database and leaves a DataTable as the
        ' grid's DataSource, which the TryCast below depends on.
        bindgridEmployeeQuickView()
        ' The direction toggles on every sort command, whichever column is clicked, and the first
        ' sort is ascending.
        If Not (Me.ViewState("sSortDir") Is Nothing) AndAlso (Me.ViewState("sSortDir").ToString() = "Asc") Then
            Me.ViewState("sSortDir") = "Desc"
        Else
            Me.ViewState("sSortDir") = "Asc"
        End If

        dtEfficiency = TryCast(gridEmployeeQuickView.DataSource, DataTable)
        If Not (dtEfficiency Is Nothing) Then
            Dim dtev As DataView = New DataView(dtEfficiency)
            dtev.Sort = e.SortExpression & " " & Me.ViewState("sSortDir").ToString()
            gridEmployeeQuickView.DataSource = dtev
            gridEmployeeQuickView.DataBind()
        End If
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Dim sReportName As String = "Employee Performance"
        Dim sTitle As String
        Dim iReportType As Int16 = 0
        ' Five named parameters (indexes 0 to 4) are passed to the report, each value wrapped in
        ' double quotes.
        Dim asParamNames As String() = New String(4) {}
        Dim asParamValues As String() = New String(4) {}
        Dim sWindowName As String = "ReportDocument_" & sReportName
        Dim bResult As Boolean = False
        Try
            asParamNames(0) = "ControlHrs"
            asParamValues(0) = """" & txtControlHours.Text & """"
            asParamNames(1) = "firmThreshold"
            asParamValues(1) = """" & txtEfficiencyThreshold.Text & """"
            asParamNames(2) = "AverageEfficiency"
            asParamValues(2) = """" & txtWeekEfficiency.Text & """"
            iReportType = 5
            Dim dtFromDate, dtToDate As Date

            If Not IsNothing(drsslip_date.FromDate) Then
                dtFromDate = drsslip_date.FromDate
            Else
                dtFromDate = "#01/01/1990#"
            End If
            If Not IsNothing(drsslip_date.ToDate) Then
                dtToDate = drsslip_date.ToDate
            Else
                dtToDate = "#01/01/2050#"
            End If

            asParamNames(3) = "FromDate"
            asParamValues(3) = """" & drsslip_date.FromDate.ToString() & """"
            asParamNames(4) = "ToDate"
            asParamValues(4) = """" & drsslip_date.ToDate.ToString() & """"
            sTitle = sReportName
            'Launch the Report
            If report.PrintReport(sReportName, iReportType, Nothing, Nothing,
                                  asParamNames, asParamValues, False) = String.Empty Then
                If Session(sWindowName) Is Nothing = False Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(sWindowName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
            ' Any exception ends the handler without opening the report window.
            Exit Sub
        Finally

        End Try

    End Sub

End Class
