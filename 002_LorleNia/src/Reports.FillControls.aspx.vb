' Sets up the report-selection page: choosing a report loads its row from the report table and
' resets the page's controls from it, and the search button opens the search page that matches the
' report. fp_fillControls stores the chosen id in Session("Reports_report_id"), and when
' ViewState("CustomReportSelected") is True it also stores Session("Reports_Parent_report_id").
' Only after that does it call the helpers fp_AsOfDate, fp_SelectddOne and fp_SelectddTwo, which
' read those session values to find the report name. btnSearch_Click also reads
' Session("Reports_report_id"), so it relies on a report having been filled first.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web
Imports System.Web.UI


Partial Public Class Reports
    Inherits System.Web.UI.Page

#Region "search"
    ''' <summary>
    ''' Maps the report's base table name, compared case-insensitively, to a search page and opens
    ''' it in a pop-up window; for example, a base table of "Invoice" becomes "INVOICE" and opens
    ''' BillingSearch.aspx. An unlisted name shows an alert and returns before any script is
    ''' registered.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        ' Doubling single quotes keeps the session id inside the SQL string literal.
        Dim strSelect As String = "SELECT base_table_name from report where report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'"
        Dim strReportBaseTableName As String = gf_ExecuteQueryScalar(strSelect, CType(HttpContext.Current.Session("cnGlobal"), Global.System.Data.SqlClient.SqlConnection))
        Dim strpath As String = ""
        Select Case strReportBaseTableName.ToUpper
            Case "CONTACT"
                strpath = "../Search/ContactSearch.aspx"
            Case "DOCUMENT"
                strpath = "../Search/DocumentsSearch.aspx"
            Case "DRAWING"
                strpath = "../Search/DrawingSearch.aspx"
            Case "EVENT"
                strpath = "../Search/CalendarEventSearch.aspx"
            Case "INVOICE"
                strpath = "../Search/BillingSearch.aspx"
            Case "NOTE"
                strpath = "../Search/NotesSearch.aspx"
            Case "PROJECT"
                strpath = "../Search/ProjectSearch.aspx"
            Case "SUBMITTAL"
                strpath = "../Search/SubmittalsSearch.aspx"
            Case "TIME_EXPENSE"
                strpath = "../Search/TimeSearch.aspx"
            Case "TRANSACTION"
                strpath = "../Search/TransactionSearch.aspx"
            Case "TASK"
                strpath = "../Search/ChecklistTaskSearch.aspx"
            Case "RFI"
                strpath = "../Search/RFISearch.aspx"
            Case Else
                Alert.Show("Search not available")
                Exit Sub
        End Select

        ' The shared flag on Search is set before the pop-up script is registered, so it is
        ' already set when the search page opens.
        Search.gb_RequestFromReportCenter = True
        ' The script is registered under the key "MyWin" for the Reports type, and ASP.NET emits
        ' only one block per key and type in a request; the window opens at a fixed 1050 by 850
        ' size.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin", "<script language=Javascript> window.open('" + strpath + "','Search','status=0,top=20,left=70,toolbar=0,height=850,scrollbars=1,resizable=1, width=1050');</script>")

    End Sub
#End Region

    ''' <summary>
    ''' Resets the form for the report id passed in: it clears earlier search state, loads the
    ''' report row, runs the helper methods, picks the output-format radio buttons and stores the
    ''' query that later pages use in Session("Report_sql_query").
    ''' </summary>
    Protected Sub fp_fillControls(ByVal pReportID As String)
        'session("CurrentReportCenterSession") is used to capture the current search and can be used by Reports page. It gets set in the search screen, on report button click.
        'As the submit button will be clicked again, the control will return to the page and we will want to reset the variable session("CurrentReportCenterSession")
        Session("CurrentReportCenterSession") = Nothing
        ' Clears the previous search table and its name so an earlier found set does not carry
        ' over to the new report.
        dt_CurrentSearchtable = Nothing
        fstrSearchTableName = String.Empty
        lblRecordCount.Text = "0 Records found"
        ' Category nodes hide the bottom panel; real reports show it.
        If report.fp_IsCategory(pReportID) Then
            divBottom.Style.Add("display", "none")
        Else
            divBottom.Style.Add("display", "block")
        End If

        ' Stored before the helper calls below, because each of them looks up the report name from
        ' this session value.
        Session("Reports_report_id") = pReportID

        'Added Parent_id - when custom report is selected.
        Dim SQL_ReportData = "SELECT report_id, description, parent_id, foundset_use, foundset_size, sql_query, IsCustom, name FROM report WHERE report_id = '" & Replace(pReportID, "'", "''") & "';"
        Dim tData As DataTable = Nothing

        Dim sqlConnection As System.Data.SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
        tData = gf_GetDataTable2(sqlConnection, SQL_ReportData)
        If tData IsNot Nothing AndAlso tData.Rows.Count > 0 Then

            Dim dr As DataRow = tData.Rows(0)
            ' Concatenating with "" turns a DBNull description into an empty string instead of
            ' throwing.
            txtDescription.Text = dr("description") & ""
            ' Replace occurances of "ArchiOffice" with the product mode
            txtDescription.Text = txtDescription.Text.Replace("ArchiOffice", Session("ProductMode"))
            ' The hidden field gets the same substituted text as txtDescription, so both start out
            ' equal.
            hiddenDescriptionOldValue.Value = dr("description") & ""
            hiddenDescriptionOldValue.Value = (hiddenDescriptionOldValue.Value).Replace("ArchiOffice", Session("ProductMode"))

            'Added Parent_id - when custom report is selected.
            If ViewState("CustomReportSelected") = True Then
                ' The parent id is saved only for custom selections; the helpers read it instead
                ' of the report id when CustomReportSelected is True.
                Session("Reports_Parent_report_id") = dr("parent_id")
            End If

            'The foundset use will be checked only when previously selected
            chkUseCurrentFoundSet.Checked = False

            lblReportName.Text = report.GetReportName(Session("Reports_report_id").ToString)

            'Re-sets the user interface based on report preferences
            fp_AsOfDate()
            fp_SelectSort()
            fp_SelectAddressToUse()
            fp_SelectddOne()
            fp_SelectddTwo()
            ' This helper receives the parent id directly from the row rather than from the
            ' session.
            fp_ChangeCheckBoxlbl(dr("parent_id").ToString)
            fp_ProjectStatus()
            fp_SelectGeneralDateRange()

            ' IsDBNull is checked first and AndAlso short-circuits, so the DBNull value is never
            ' compared with 0; any nonzero value checks the box.
            If IsDBNull(dr("foundset_use")) = False AndAlso dr("foundset_use") <> 0 Then
                chkUseCurrentFoundSet.Checked = True
            Else
                chkUseCurrentFoundSet.Checked = False
            End If


            ' A DBNull size concatenates as empty text, which gives " Records found".
            lblRecordCount.Text = dr("foundset_size") & " Records found"

            If dr("sql_query") IsNot Nothing Then

                ' The .rpt path is rebuilt only when no custom report is selected; otherwise the
                ' path already in ViewState is kept.
                If ViewState("CustomReportSelected") = False Then
                    'Generate Path - begin
                    If IsDBNull(dr("IsCustom")) = False AndAlso dr("IsCustom") = 1 Then

                        ' In HOST mode the path is a disk path under the upload folder and
                        ' database id; otherwise it is a relative URL, so a report named "Budget"
                        ' becomes "../Reports/Custom/Budget.rpt".
                        If HttpContext.Current.Session("Mode") = "HOST" Then
                            Session("isCustomReport") = True
                            ViewState("isCustomReport") = True
                            ViewState("ReportPath") = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports\" & dr("name") & ".rpt"
                        Else

                            Session("isCustomReport") = False
                            ViewState("isCustomReport") = False
                            ViewState("ReportPath") = "../Reports/Custom/" & dr("name") & ".rpt"
                        End If
                    Else

                        Session("isCustomReport") = False
                        ViewState("isCustomReport") = False
                        ViewState("ReportPath") = "../Reports/" & dr("name") & ".rpt"
                    End If
                    'Generate Path - End
                End If
                'Make sure when there is no WHERE clause the filter reports work - AND get transferred from session to the next page.
                If Not fp_IsSQLFliterReady() Then
                    Session("Report_sql_query") = dr("sql_query")
                Else
                    Dim strSelect As String = "SELECT SPExeCommand FROM report WHERE report_id = '" & Replace(pReportID.ToString, "'", "''") & "'"
                    Dim st As String = gf_ExecuteQueryScalar(strSelect, CType(HttpContext.Current.Session("cnGlobal"), Global.System.Data.SqlClient.SqlConnection))
                    ' Cuts the stored command down so it starts at its first SELECT, matched
                    ' case-insensitively on the trimmed text; for example, "  EXEC x; SELECT a
                    ' FROM b" becomes "SELECT a FROM b".
                    st = st.TrimStart().Remove(0, st.TrimStart().IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))
                    Session("Report_sql_query") = st
                End If

                'Disable export, report view option except for viewer for report Crypto Management.
                If tvStandardReports.SelectedNode.Value = "00000093-0000-0000-0000-000000000000" Or
                    tvStandardReports.SelectedNode.Value = "00000099-0000-0000-0000-000000000000" Or
                    tvStandardReports.SelectedNode.Value = "00000100-0000-0000-0000-000000000000" Or
                    tvStandardReports.SelectedNode.Value = "00000101-0000-0000-0000-000000000000" Then
                    'X - Crypto Management Report ('00000093-0000-0000-0000-000000000000')

                    rdbPDF.Enabled = False
                    ' For the four listed report nodes, PDF, RTF and export are disabled and only
                    ' the viewer option stays usable.
                    rdbRTF.Enabled = False
                    rdbExport.Enabled = False
                    rdbViewer.Visible = True

                Else

                    rdbPDF.Enabled = True
                    rdbRTF.Enabled = True
                    rdbExport.Enabled = True
                    ' Every other report hides the viewer, so PDF, RTF and export are the only
                    ' choices.
                    rdbViewer.Visible = False

                End If


                'Use the last saved user level selection for printing option.
                Dim sKey As String = tvStandardReports.SelectedNode.Value & "_" & Session("gs_user_id")
                ' The setting key joins the tree node value and the user id, so each user has a
                ' saved format for each report; with no saved value the default "" falls through
                ' to Case Else.
                Dim sSection As String = "REPORTVIEWOPTION"
                Dim sValue As String = gf_GetSettings(sKey, sSection, "", "String")

                Select Case sValue.ToUpper()
                    Case "PDF"
                        rdbPDF.Checked = True
                        rdbViewer.Checked = False
                        rdbRTF.Checked = False
                        rdbExport.Checked = False
                    Case "VIEWER"
                        ' A saved "VIEWER" choice falls back to PDF when the viewer radio is
                        ' hidden for this report.
                        rdbPDF.Checked = Not rdbViewer.Visible
                        rdbViewer.Checked = rdbViewer.Visible
                        rdbRTF.Checked = False
                        rdbExport.Checked = False
                    Case "RTF"
                        rdbPDF.Checked = False
                        rdbViewer.Checked = False
                        rdbRTF.Checked = True
                        rdbExport.Checked = False
                    Case "EXPORT"
                        rdbPDF.Checked = False
                        rdbViewer.Checked = False
                        rdbRTF.Checked = False
                        rdbExport.Checked = True
                    Case Else
                        ' With no recognised saved value, the viewer is checked where it is
                        ' visible and PDF is checked elsewhere.
                        rdbPDF.Checked = Not rdbViewer.Visible
                        rdbViewer.Checked = rdbViewer.Visible
                        rdbRTF.Checked = False
                        rdbExport.Checked = False

                End Select
            End If
        End If
        ' The table is disposed whether or not a row was found.
        If tData IsNot Nothing Then tData.Dispose()
        tData = Nothing

    End Sub

    ''' <summary>
    ''' Shows the As Of date box only for four named reports and fills it from the report's
    ''' embedded_eval value; every other report hides the box and its label.
    ''' </summary>
    Private Sub fp_AsOfDate()

        Dim dr As SqlDataReader
        Dim strConnection As SQLNative = Nothing
        Dim strSQL = ""
        strSQL = "SELECT embedded_eval FROM report WHERE report_id = '" & Replace(Session("Reports_report_id").ToString, "'", "''") & "'"

        strConnection = New SQLNative()
        ' Read moves to the first row if there is one; HasRows later guards the read of
        ' embedded_eval.
        dr = strConnection.ExecuteSqlReader(strSQL)
        dr.Read()


        ' Select Case True runs the first case whose condition is true, so custom selections use
        ' the parent report's name.
        Select Case True
            Case ViewState("CustomReportSelected") = True
                'Added Parent_id - when custom report is selected.
                strSQL = Report.GetReportName(Session("Reports_Parent_report_id").ToString)
            Case Else

                strSQL = Report.GetReportName(Session("Reports_report_id").ToString)
        End Select

        ' strSQL is reused here to hold the report name, not a query.
        Select Case strSQL
            Case "Accounts Receivable Report", "Accounts Receivable 8 Steps", "Accounts Receivable Detail", "Time Card Bi-Weekly"

                If dr.HasRows Then
                    'The As Of date control is a standard date control with double click option
                    txtASOFDate.Text = dr("embedded_eval").ToString()
                End If
                txtASOFDate.Visible = True
                lblAsOf.Visible = True
            Case Else
                txtASOFDate.Visible = False
                lblAsOf.Visible = False

        End Select
        ' The reader is closed on both branches before the method returns.
        If Not dr.IsClosed Then dr.Close()

    End Sub

    ''' <summary>
    ''' Gives the listed report names a Detail/Summary choice and passes Nothing and False to
    ''' fp_FillddOne for every other report; custom selections are matched by their parent report's
    ''' name.
    ''' </summary>
    Private Function fp_SelectddOne()

        Dim strReportName As String
        Select Case True
            Case ViewState("CustomReportSelected") = True
                'Added Parent_id - when custom report is selected.
                strReportName = Report.GetReportName(Session("Reports_Parent_report_id").ToString)
            Case Else

                strReportName = Report.GetReportName(Session("Reports_report_id").ToString)
        End Select

        Select Case strReportName
            Case "Expense Card Report", "Payroll", "Periodic Totals", "Project Slip Report", "Slip Report", "Slip Report with Cost", "Time Card Profitability Report", "Time Card Report",
                 "Budget Hours", "Budget vs Actual", "Budgeted vs Invoiced", "Profitability - Accrued",
                 "Billing Summary", "Project Billing Summary", "Retainer Report", "Events and To Do Items", "Profitability - Accrued With Expenses", "Profitability - Cash With Expenses", "Revenue Forecast"
                Dim ds() As String = {"Detail", "Summary"}
                fp_FillddOne(ds, True)
            Case Else
                fp_FillddOne(Nothing, False)
        End Select
    End Function

    ''' <summary>
    ''' Chooses the grouping options by report name: the slip and time-card group gets Daily,
    ''' Weekly, Monthly and summary-only; Payroll gets only Weekly and summary-only; billing and
    ''' transaction reports get None or Monthly; all other reports pass Nothing and False.
    ''' </summary>
    Private Function fp_SelectddTwo()

        Dim strReportName As String
        Select Case True
            Case ViewState("CustomReportSelected") = True
                'Added Parent_id - when custom report is selected.
                strReportName = Report.GetReportName(Session("Reports_Parent_report_id").ToString)
            Case Else

                strReportName = Report.GetReportName(Session("Reports_report_id").ToString)
        End Select

        Select Case strReportName
            Case "Expense Card Report", "Periodic Totals", "Project Slip Report", "Slip Report", "Slip Report with Cost", "Time Card Profitability Report", "Time Card Report", "Slip Report with Notes"
                Dim ds() As String = {"Daily", "Weekly", "Monthly", "Only Summary Totals"}
                fp_FillddTwo(ds, True)
            Case "Payroll"
                Dim ds() As String = {"Weekly", "Only Summary Totals"}
                fp_FillddTwo(ds, True)
            Case "Detail Bill Report", "Payments", "Transactions"
                Dim ds() As String = {"None", "Monthly"}
                fp_FillddTwo(ds, True)
            Case Else
                fp_FillddTwo(Nothing, False)
        End Select
    End Function


End Class
