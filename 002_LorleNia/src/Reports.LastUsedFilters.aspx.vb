' Restores and saves the filter choices a user last made for a report, using the report table row
' whose report_id is taken from Session("Reports_report_id"). fp_ProjectStatus and
' fp_SelectGeneralDateRange read that row and show or hide the project status dropdown and the
' date range control depending on the report's name, or on the parent report's name when
' ViewState("CustomReportSelected") is True. fp_RememberLastUsedFilters does the reverse: it
' collects the visible controls' values into a report object and writes them back with
' Update_report. The columns mreports_param10 to param12 are shared, so the format one side writes
' must match what the other side parses.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Linq
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Reports
    Inherits System.Web.UI.Page


#Region "    VARIABLE DECLARATION"

#End Region


#Region "   FUNCTIONS"

    ''' <summary>
    ''' Returns True only for the eleven report ids listed and False for any other id, so callers
    ''' get a Boolean despite the Object return type. The session value must be present, because
    ''' ToString on a missing entry throws before any match is tried.
    ''' </summary>
    Private Function fp_IsSQLFliterReady() As Object

        ' Upper-casing lets a lower-case GUID string from the session match the upper-case
        ' literals below.
        Select Case Session("Reports_report_id").ToString.ToUpper()
            Case "00000105-0000-0000-0000-000000000000", _
                "00000107-0000-0000-0000-000000000000", _
                "00000029-0000-0000-0000-000000000000", _
                "0000002C-0000-0000-0000-000000000000", _
                "0000002D-0000-0000-0000-000000000000", _
                "0000002E-0000-0000-0000-000000000000", _
                "0000002F-0000-0000-0000-000000000000", _
                "00000030-0000-0000-0000-000000000000", _
                "00000079-0000-0000-0000-000000000000", _
                "00000085-0000-0000-0000-000000000000", _
                "00000093-0000-0000-0000-000000000000"
                Return True
            Case Else
                Return False
        End Select

    End Function

    '   LOADS AND SHOWS THE VALUES SAVED INTO THE PROJECT STATUS HIDDEN TO THEIR ASP VARIABLES WE CAN SEE BEFORE LAUNCH REPORT BUTTON IS HIT
    Private Sub fp_ProjectStatus()

        '   DATA MEMBERS FOR SQL OPERATION
        Dim idr As SqlDataReader
        Dim report_name As String = ""
        ' Guid.Parse turns the session value into canonical GUID text before it goes into the
        ' query, and throws FormatException if the value is not a GUID, so no query is sent in
        ' that case.
        Dim SQLString As String = "SELECT mreports_param10 FROM report WHERE report_id = '" + Guid.Parse(Session("Reports_report_id").ToString()).ToString() + "'"
        Dim obj As New SQLNative
        ' The reader is opened before the Try, so the Finally below only has to close a reader
        ' that exists.
        idr = obj.ExecuteSqlReader(SQLString)
        Try
        ' The result of Read is ignored; a missing row is handled later through HasRows.
        idr.Read()

        ' A custom report takes its controls from its parent report's name, so a custom copy of a
        ' listed report shows the same project status filter.
        If Me.ViewState("CustomReportSelected") = True Then
            report_name = report.GetReportName(Session("Reports_Parent_report_id").ToString())
        Else
            report_name = report.GetReportName(Session("Reports_report_id").ToString())
        End If

        ' Names are matched exactly and case-sensitively, so a renamed report falls to Case Else
        ' and hides the dropdown.
        Select Case report_name
            Case "Accounts Receivable Report", "Bill Statement", "Billing Summary", "Contact Bills List", _
                "Contact Transactions List", "Detail Bill Report", "Payments", "Retainer Report", "Transactions", _
                    "Accounts Receivable 8 Steps", "Accounts Receivable Detail", "Work In Hand", "Billing Analysis", "Cash Receipts YTD Comparison", "WIP with AR Aging", "WIP Reconciliation", "Credit Memo"
                If idr.HasRows() = True Then
                    If idr.Item("mreports_param10") IsNot DBNull.Value Then
                        ' param10 holds the dropdown index as text, written from SelectedIndex by
                        ' fp_RememberLastUsedFilters. For example "2" selects the third item. A
                        ' NULL column leaves the current selection as it is.
                        ddProjectStatus.SelectedIndex = idr.Item("mreports_param10").ToString()
                    End If
                Else
                    ' With no saved row the first item is selected.
                    ddProjectStatus.SelectedIndex = 0
                End If
                ddProjectStatus.Visible = True
                lblProjectStatus.Visible = True
            Case Else
                ddProjectStatus.Visible = False
                lblProjectStatus.Visible = False
        End Select

        Finally
        If idr.IsClosed = False Then
            idr.Close()
        End If
        End Try

    End Sub

    '   THIS FUNCTION PULLS FROM THE SQL DB AND FINDS THE TIME RANGE SAVED FOR A REPORT IN THE REPORT TABLE, AND SETS THE SELECTED TIME RANGE ON THE GENERAL REPORTS PAGE ONLY
    Private Sub fp_SelectGeneralDateRange()

        Dim idr As SqlDataReader
        Dim report_name As String = ""
        ' param11 holds "start|end" and param12 holds the range name, both written by
        ' fp_RememberLastUsedFilters.
        Dim SQLString As String = "SELECT mreports_param11, mreports_param12 FROM report WHERE report_id = '" + Guid.Parse(Session("Reports_report_id").ToString()).ToString() + "'"
        Dim obj As New SQLNative
        idr = obj.ExecuteSqlReader(SQLString)
        Try
        idr.Read()
        Dim dateStart As String
        Dim dateEnd As String
        Dim TimeFrame As String

        If Me.ViewState("CustomReportSelected") = True Then
            report_name = report.GetReportName(Session("Reports_Parent_report_id").ToString())
        Else
            report_name = report.GetReportName(Session("Reports_report_id").ToString())
        End If

        Select Case report_name
            Case "Profitability - Accrued", "Profitability - Accrued With Expenses", _
                "Profitability - Cash", "Profitability - Cash With Expenses", _
                "Employee Performance", "WIP Reconciliation"

                ' Only values that contain a pipe are split. For example "A|B" gives dateStart "A"
                ' and dateEnd "B".
                If idr.HasRows = True AndAlso idr.Item("mreports_param11").ToString.Contains("|") Then
                    dateStart = idr.Item("mreports_param11").ToString.Split("|")(0)
                    dateEnd = idr.Item("mreports_param11").ToString.Split("|")(1)
                    ' Appending "" turns a DBNull column into an empty string instead of failing.
                    TimeFrame = ((idr.Item("mreports_param12")) & "")
                End If

                ' Only "-None-" and "Custom" carry explicit From and To dates; any other range
                ' name sets only ddRange and leaves the dates to the control.
                If (TimeFrame = "-None-" Or TimeFrame = "Custom") Then
                    drsstart_date_ft.FromDate = dateStart
                    drsstart_date_ft.ToDate = dateEnd
                    drsstart_date_ft.ddRange = TimeFrame
                Else
                    drsstart_date_ft.ddRange = TimeFrame
                End If

                ' The date range control is shown only for the report names listed above.
                lblDateRange.Visible = True
                drsstart_date_ft.Visible = True
            Case Else
                lblDateRange.Visible = False
                drsstart_date_ft.Visible = False
        End Select

        Finally
        If idr.IsClosed = False Then
            idr.Close()
        End If
        End Try

    End Sub

    '   THIS BLOCK OF CODE STORES USED FILTER HISTORY IN THE REPORT TABLE ON THE SQL DB SO WHEN AN END USER GOES BACK TO GENERATE THAT SAME REPORT THEY CAN SEE PREVIOS PARAMS
    Private Sub fp_RememberLastUsedFilters()

        Dim idr As SqlDataReader
        ' IsCustom and base_table_name decide below whether a found-set key list is captured, and
        ' from which session entry.
        Dim SQLString As String = "SELECT report_id, IsCustom, base_table_name FROM report WHERE report_id = '" + Guid.Parse(Session("Reports_report_id").ToString()).ToString() + "'"
        Dim obj As New SQLNative
        ' Only the properties set on this object in the steps below are passed to Update_report.
        Dim rdo As New report
        idr = obj.ExecuteSqlReader(SQLString)
        ' Every filter is collected only when the report row exists, but Update_report further
        ' down runs either way.
        If idr.HasRows = True Then
            idr.Read()
            ' The first checked radio button sets the output format; if none is checked the format
            ' is left unset.
            If rdbPDF.Checked = True Then
                rdo.output_format = "PDF"
            ElseIf rdbViewer.Checked = True Then
                rdo.output_format = "VIEWER"
            ElseIf rdbRTF.Checked = True Then
                rdo.output_format = "RTF"
            ElseIf rdbExport.Checked = True Then
                rdo.output_format = "EXPORT"
            End If

            If firstSortDD.Visible = True Then
                rdo.mreports_param01 = firstSortDD.SelectedValue
            End If

            ' param02 to param06 are saved only while the employee group is visible; nested checks
            ' add their own visibility tests.
            If chkEmployee.Visible = True Then

                If chkEmployee.Checked = True Then
                    rdo.mreports_param02 = ddEmpRole.SelectedValue
                End If
                If chkServiceType.Visible = True Then
                    If chkServiceType.Checked = True Then
                        rdo.mreports_param03 = 1
                    Else
                        rdo.mreports_param03 = 0
                    End If
                End If
                ' param05 combines two flags as "phase|jobcode". For example, phase checked and
                ' job code unchecked gives "1|0".
                If chkProject.Checked = True Then
                    rdo.mreports_param04 = ddProject.SelectedValue
                    If chkPhase.Checked = True Then
                        rdo.mreports_param05 = 1
                    Else
                        rdo.mreports_param05 = 0
                    End If
                    If chkJobCode.Checked = True Then
                        rdo.mreports_param05 = rdo.mreports_param05 & "|" & 1
                    Else
                        rdo.mreports_param05 = rdo.mreports_param05 & "|" & 0
                    End If
                End If

                If chkExpenseType.Visible = True Then
                    If chkExpenseType.Checked = True Then
                        rdo.mreports_param06 = 1
                    Else
                        rdo.mreports_param06 = 0
                    End If
                End If
            End If

            If ddOne.Visible = True Then
                rdo.mreports_param07 = ddOne.SelectedValue
            End If
            If ddTwo.Visible = True Then
                rdo.mreports_param08 = ddTwo.SelectedValue
            End If

            ' param09 gets one flag per grid row, each followed by a comma. For example, rows
            ' checked, unchecked, checked give "1,0,1,", so the order matches the grid's row
            ' order.
            If chkAddressToUse.Checked = True Then
                Dim iValue As Integer
                Dim iNum As Integer = 0
                Dim iCount As Integer = 0
                Dim iNumChecked As Integer = gridAddressToUse.Rows.Count - 1
                '--for-loop to read from first field to last
                For iCount = 0 To iNumChecked
                    ' CInt(True) is -1 in Visual Basic, which is why the test below compares with
                    ' -1.
                    iValue = CInt(DirectCast(gridAddressToUse.Rows(iCount).FindControl("chked"), CheckBox).Checked)
                    If iValue = -1 Then
                        rdo.mreports_param09 = rdo.mreports_param09 & "1,"
                        iNum = iNum + 1
                    Else
                        rdo.mreports_param09 = rdo.mreports_param09 & "0,"
                        iNum = iNum + 1
                    End If
                Next
            End If

            ' The as-of date is stored as the raw text of the box, in whatever format it was shown
            ' in.
            rdo.embedded_eval = txtASOFDate.Text
            ' The label reads like "42 Records found". Stripping the suffix leaves "42", which is
            ' stored as 42; non-numeric text leaves foundset_size unset.
            If IsNumeric(lblRecordCount.Text.Replace(" Records found", "")) Then
                rdo.foundset_size = Integer.Parse(lblRecordCount.Text.Replace(" Records found", ""))
            End If
            ' Unless IsCustom holds the Integer 3, the key list of the user's last search is
            ' captured for the report's base table.
            If idr.Item("IsCustom").Equals(3) = False Then
                ' The table name and each literal are both upper-cased, so the match ignores case;
                ' each table reads its own session key.
                Select Case idr.Item("base_table_name").ToString().ToUpper()


                    Case "project".ToUpper()
                        ' Checked with a saved search stores it. Unchecked clears foundset_pks to
                        ' "". Checked with an empty session entry leaves foundset_pks unset. The
                        ' same three cases apply to every table below.
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryProject") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryProject") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "contact".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryContact") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryContact") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "drawing".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryDrawing") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryDrawing") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "event".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryCal") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryCal") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "invoice".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryBill") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryBill") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "note".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryNotes") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryNotes") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "submittal".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQuerySubmittal") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQuerySubmittal") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "time_expense".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTime") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryTime") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "transaction".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTransaction") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryTransaction") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "document".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryDoc") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryDoc") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "task".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryTask") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryTask") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                    Case "rfi".ToUpper()
                        If chkUseCurrentFoundSet.Checked = True And (Session("PreviousSearchQueryRFI") & "") <> "" Then
                            rdo.foundset_pks = Session("PreviousSearchQueryRFI") & ""
                        ElseIf chkUseCurrentFoundSet.Checked = False Then
                            rdo.foundset_pks = ""
                        End If

                End Select
            End If

            ' CInt(True) is -1, so Abs stores 1 for checked and 0 for unchecked.
            rdo.foundset_use = Math.Abs(CInt(chkUseCurrentFoundSet.Checked))

            '========================
            '   Thrid Bar
            '========================
            ' /Second Selection
            If ddProjectStatus.Visible = True Then
                ' The index, not the value, is saved, because fp_ProjectStatus restores it through
                ' SelectedIndex.
                rdo.mreports_param10 = ddProjectStatus.SelectedIndex
            End If

            '   Date Range
            If drsstart_date_ft.Visible = True And Not IsNothing(drsstart_date_ft.FromDate) Then
                rdo.mreports_param11 = drsstart_date_ft.FromDate & "|" & drsstart_date_ft.ToDate
                rdo.mreports_param12 = drsstart_date_ft.ddRange
            End If

        End If
        ' The row is updated by the same session report id used in the SELECT above, whether or
        ' not that SELECT found a row.
        rdo.Update_report(System.Guid.Parse(HttpContext.Current.Session("Reports_report_id")))

        ' The reader is closed only after the update, and only when it is still open.
        If idr.IsClosed = False Then
            idr.Close()
        End If

    End Sub

#End Region


    ''' <summary>
    ''' PreRender runs after the postback event handlers, so the date format is applied to the as-of
    ''' box last, whatever earlier code put there.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        AOCulture.gf_ApplyFormat(AOCulture.Format.AODate, txtASOFDate)

    End Sub


End Class
