' Runs the selected report when the Run button is clicked and opens the result in a new browser
' window. The handler fetches the report's SQL into a DataSet and keeps it in Session("ReportDS").
' It then turns the page's grouping, sort, address and found-set choices into settings on a report
' object. It narrows the data with a DataView filter or with chunked IN queries, and builds the
' parameter arrays and selection formula for the chosen report id. Finally it calls Load_report,
' stores the resulting document in session under a per-report key, and has the browser open
' ReportView.aspx with that key.
#Region " Imports "
Imports System.Security
Imports System.Web
Imports System.IO
Imports System.Data.SqlClient
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.HttpContext
Imports System.Data.DataSet

Imports System.Linq
Imports System.Collections
#End Region

Partial Class Reports
    Inherits System.Web.UI.Page


    Private Sub btnRunReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRunReport.Click
        ' Stops before touching session or data when fp_EditionCheck returns True, so nothing
        ' below runs in that case.
        If fp_EditionCheck() Then
            Return
        End If

        ' These session values are set before any query runs, so the viewer page sees them even if
        ' the report later fails to load.
        Session("isCustomReport") = ViewState("isCustomReport")
        Session("CalledFrom") = "Reports"
        Session("ViewOption") = "VIEWER"

        Dim sFirstSort As String
        Dim sSortSllcted As String = ""
        Dim sAddressToUse As String = ""

        ' Stores the current filter choices before the query runs, so they are kept even if the
        ' query throws below.
        fp_RememberLastUsedFilters()
        Try
            Dim SQLDb As New SQLNative
            Dim ads As New DataSet
            ' Starts from the query already kept in session; the block below replaces it only for
            ' filter-ready reports or the two listed report ids.
            Dim sSQL As String = Me.Context.Session("Report_sql_query")
            If fp_IsSQLFliterReady() = True OrElse Session("Reports_report_id") = "00000028-0000-0000-0000-000000000000" OrElse Session("Reports_report_id") = "00000092-0000-0000-0000-000000000000" Then

                ' The report id is quoted by doubling single quotes, so an id containing ' cannot
                ' end the string literal early.
                sSQL = "SELECT SPExeCommand FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

                sSQL = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
                ' Cuts everything before the first SELECT, case-insensitive. For example, "EXEC x;
                ' SELECT a FROM t" becomes "SELECT a FROM t". If no SELECT is present, IndexOf
                ' returns -1 and Remove throws, which lands in the Catch below.
                sSQL = sSQL.Remove(0, sSQL.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase))

                If fp_IsSQLFliterReady() Then
                    ' Drops the first six characters (the word SELECT) and prefixes SELECT TOP 1.
                    ' The query above then fetches one row, which is enough for the column caption
                    ' read later; the full data is fetched in the filter-ready block further down.
                    sSQL = "SELECT TOP 1 " & sSQL.TrimStart.Remove(0, 6)
                End If

            End If
            ' The date range is pushed into the SQL only when the date control is shown; otherwise
            ' the query runs with its parameters untouched.
            If drsstart_date_ft.Visible = True Then
                'As ReportCenter by default consider the current date as Date Range value, so we need to consider this as a date range parameter value into sql
                Dim sStartDate As String
                Dim sEndDate As String
                If Not IsNothing(drsstart_date_ft.FromDate) Then
                    sStartDate = (drsstart_date_ft.FromDate).ToString
                    sEndDate = (drsstart_date_ft.ToDate).ToString
                Else
                    ' With no From date, this fixed pair of dates is used as the range.
                    sStartDate = "2004-01-01" : sEndDate = "2024-01-01"
                End If
                ' Five slots are passed to fp_ReplaceSQLParameters; only slots 3 and 4 carry
                ' values, each wrapped in double quotes.
                Dim aReplaceParameters(4) As String
                aReplaceParameters(0) = ""
                aReplaceParameters(1) = ""
                aReplaceParameters(2) = ""
                aReplaceParameters(3) = """" & sStartDate & """"
                aReplaceParameters(4) = """" & sEndDate & """"

                sSQL = report.fp_ReplaceSQLParameters(sSQL, Session("Reports_report_id"), aReplaceParameters)

            End If


            ' Any failure from here back to the query fetch sets ReportDS to Nothing in the Catch,
            ' which skips the whole second stage.
            ads = SQLDb.ExecuteSqlDataSet(sSQL, "ReportDS")
            SQLDb = Nothing
            Session("ReportDS") = ads
            ' Caption of the first column is kept for building the "column IN (...)" found-set
            ' filter later. A result with no columns throws here and is handled by the Catch.
            ViewState("sColumnName") = ads.Tables(0).Columns(0).Caption
            ' The DataSet was already put in session, so disposing the local reference here does
            ' not remove the cached copy.
            ads.Dispose()
        Catch ex As Exception
            Session("ReportDS") = Nothing
            Alert.Show(ex.Message)
        End Try

        ' The second stage runs only when the query stage left a DataSet in session.
        If Not Session("ReportDS") Is Nothing Then
            Try

                Dim RP As New report

                ' If the sort list is empty, sFirstSort stays Nothing when passed to
                ' Load_report.
                If firstSortDD.Items.Count > 0 Then

                    ' Each chosen grouping or sort field is appended with a trailing comma. For
                    ' example, a sort field plus an employee group gives "Name,Role,", which
                    ' fp_CreateSortBy later turns into the DataView sort.
                    sFirstSort = firstSortDD.SelectedItem.ToString
                    sSortSllcted = sSortSllcted & firstSortDD.SelectedItem.ToString & ","

                End If


                ' Grouping choices are read only when the employee checkbox is visible. Each
                ' checked option both sets a group field on RP and adds that field to the sort
                ' list.
                If chkEmployee.Visible = True Then
                    If chkEmployee.Checked Then
                        sSortSllcted = sSortSllcted & ddEmpRole.SelectedItem.ToString & ","
                        RP.EmployeeORRoleGroup = ddEmpRole.SelectedItem.ToString
                    End If
                    If chkPageBreak.Checked Then RP.PageBreak = True
                    If chkServiceType.Checked Then
                        sSortSllcted = sSortSllcted & lblServiceType.Text & ","
                        RP.ServiceTypeGroup = lblServiceType.Text
                    End If

                    If chkProject.Checked Then
                        sSortSllcted = sSortSllcted & ddProject.SelectedItem.ToString & ","
                        RP.ProjectNameORNumberGroup = ddProject.SelectedItem.ToString
                    End If
                    ' Phase and job code grouping are used only when project grouping is also
                    ' checked.
                    If chkProject.Checked Then
                        If chkPhase.Checked Then
                            sSortSllcted = sSortSllcted & lblPhase.Text & ","
                            RP.PhaseGroup = lblPhase.Text
                        End If
                    End If
                    If chkProject.Checked Then
                        If chkJobCode.Checked Then
                            sSortSllcted = sSortSllcted & lblJobCode.Text & ","
                            RP.JobCodeGroup = lblJobCode.Text
                        End If
                    End If
                    ' Expense type sets a group field on RP but is not added to the sort list.
                    If chkExpenseType.Checked Then RP.ExpenseTypeGroup = lblExpenseType.Text

                End If

                Dim x As Integer
                Dim sfirst As Integer = 0
                Dim iRowChecked As Integer

                ' Collects the label text of every ticked row in the address grid as a
                ' comma-terminated list; sfirst counts the ticked rows.
                If chkAddressToUse.Checked Then
                    For x = 0 To gridAddressToUse.Rows.Count - 1
                        ' CInt of a Boolean gives -1 for True and 0 for False. The comparison with
                        ' True below converts True to -1, so it matches exactly the ticked rows.
                        iRowChecked = CInt(CType(gridAddressToUse.Rows(x).FindControl("chked"), CheckBox).Checked)

                        If iRowChecked = True Then

                            sAddressToUse = sAddressToUse + CType(gridAddressToUse.Rows(x).FindControl("lblAddressToUse"), Label).Text + ","

                            sfirst = sfirst + 1
                        End If
                    Next
                End If

                Dim MustDistinct As String = ""

                ' RP.Type is True only when the first dropdown shows "Detail". It is left unset
                ' when that dropdown is empty.
                If ddOne.Items.Count > 0 Then
                    If ddOne.SelectedItem.Text = "Detail" Then
                        RP.Type = True
                    Else
                        RP.Type = False
                    End If
                End If
                If ddTwo.Items.Count > 0 Then RP.Totals = ddTwo.SelectedItem.Text.ToUpper
                If chkShowHide.Visible = True Then
                    If chkShowHide.Checked = True Then
                        RP.ShowHideAdditional = True
                    Else
                        RP.ShowHideAdditional = False
                    End If
                End If
                Dim bFileExists As Boolean = False
                ' In HOST mode a custom report's path is checked as a file path directly; every
                ' other path is first mapped from a virtual path with Server.MapPath.
                If HttpContext.Current.Session("Mode") = "HOST" AndAlso HttpContext.Current.Session("isCustomReport") = True Then
                    bFileExists = File.Exists(CType(ViewState("ReportPath"), String))
                Else
                    bFileExists = File.Exists(Server.MapPath(CType(ViewState("ReportPath"), String)))
                End If
                If bFileExists Then
                    ' RP.sViewOption stays unset if none of the four radio buttons is checked.
                    If rdbPDF.Checked Then
                        RP.sViewOption = "PDF"
                    ElseIf rdbViewer.Checked Then
                        RP.sViewOption = "VIEWER"
                    ElseIf rdbRTF.Checked Then
                        RP.sViewOption = "RTF"
                    ElseIf rdbExport.Checked Then
                        RP.sViewOption = "EXPORT"
                    End If

                    RP.ReportPath = CType(ViewState("ReportPath"), String)

                    Try
                        ' When no search table is in memory, the found-set value stored on the
                        ' report row is handed to gf_GetDataTable2 with the session connection to
                        ' rebuild it. Errors here only raise an alert, and the run continues
                        ' without a found set.
                        If dt_CurrentSearchtable Is Nothing OrElse dt_CurrentSearchtable.Rows.Count < 1 Then
                            'it already have a default grid Viewer.. so we will get the current foundset from report table 
                            'specially from Search Report option
                            Dim sqlQuery As String = "SELECT foundset_pks FROM report WHERE report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "';"
                            Dim sFoundSetPks As String = gf_ExecuteQueryScalar(sqlQuery, HttpContext.Current.Session("cnGlobal"))
                            If Not String.IsNullOrEmpty(sFoundSetPks) Then
                                dt_CurrentSearchtable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sFoundSetPks)
                            End If
                        End If

                    Catch ex As Exception
                        Alert.Show(ex.Message)
                    End Try


                    Dim sCurrentfoundSetIDs As String = ""
                    Dim sCurrentFoundSetType As String = ""

                    ' The found-set filter is built only when the user asked for the current found
                    ' set and the search table has rows.
                    If chkUseCurrentFoundSet.Checked = True AndAlso Not dt_CurrentSearchtable Is Nothing AndAlso dt_CurrentSearchtable.Rows.Count > 0 Then

                        Dim myColumn As myDataColumnsClass = New myDataColumnsClass

                        ' The found-set type comes from element 2 of the session array when one
                        ' exists. Otherwise it comes from the report row's base_table_name.
                        If Not Session("CurrentReportCenterSession") Is Nothing Then
                            Dim aryCurrentSession As New ArrayList
                            aryCurrentSession = Session("CurrentReportCenterSession")
                            If aryCurrentSession.Count > 1 Then
                                'Current foundset record type iesel.e. My selected Tasks Or All Tasks In This project
                                'theses are "event" if the foundSet type is  "All Tasks In This project" 
                                sCurrentFoundSetType = aryCurrentSession(2)
                            End If
                        Else
                            ' when user has not opened any grid and directly click on reportcenter link
                            Dim sSQLGetBaseTable As String = "SELECT base_table_name FROM report WHERE report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'"
                            sCurrentFoundSetType = gf_ExecuteQueryScalar(sSQLGetBaseTable, HttpContext.Current.Session("cnGlobal"))

                        End If

                        ' Each known type reads its own id column. Only the "event" type reads the
                        ' values through the integer reader; the other types use the string
                        ' reader.
                        If sCurrentFoundSetType = "event" Then
                            Dim iColumnindex As Integer
                            iColumnindex = dt_CurrentSearchtable.Columns.IndexOf("event_id")
                            ' The IndexOf result is used without a check, so a table missing the
                            ' named column makes Columns(-1) throw. The outer Catch reports that
                            ' error.
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(iColumnindex).Caption
                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_int).ToArray)

                        ElseIf sCurrentFoundSetType = "Document" Then
                            Dim iColumnindex As Integer
                            iColumnindex = dt_CurrentSearchtable.Columns.IndexOf("document_id")
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(iColumnindex).Caption
                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_string).ToArray)

                        ElseIf sCurrentFoundSetType = "submittal" Then
                            Dim iColumnindex As Integer
                            iColumnindex = dt_CurrentSearchtable.Columns.IndexOf("submittal_id")
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(iColumnindex).Caption
                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_string).ToArray)


                        ElseIf sCurrentFoundSetType = "rfi" Then
                            Dim iColumnindex As Integer
                            iColumnindex = dt_CurrentSearchtable.Columns.IndexOf("rfi_id")
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(iColumnindex).Caption
                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_string).ToArray)

                        ElseIf sCurrentFoundSetType = "note" Then
                            Dim iColumnindex As Integer
                            iColumnindex = dt_CurrentSearchtable.Columns.IndexOf("note_id")
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(iColumnindex).Caption
                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_string).ToArray)

                        Else
                            '21112013 departure date column displayed wrongly in guicenter nd reports/tims&expsense page.
                            myColumn.ColumnName = dt_CurrentSearchtable.Columns(0).Caption


                            sCurrentfoundSetIDs = String.Join(",", dt_CurrentSearchtable.AsEnumerable.Select(AddressOf myColumn.GetColumnValues_string).ToArray)

                        End If

                        'sCurrentfoundSetIDs has IN("1","2","3") format so we are removing this and replace with "id only.
                        If sCurrentfoundSetIDs <> "" Then

                            Dim sCurrentFoundColumnName As String = ViewState("sColumnName")
                            ' Wraps the joined ids in an IN clause on the first column of the
                            ' report query. For example, caption "TEID" with ids 5 and 7 gives
                            ' "TEID IN (5,7)".
                            sCurrentfoundSetIDs = sCurrentFoundColumnName & " IN (" & sCurrentfoundSetIDs & ")"

                        End If
                    End If

                    If sCurrentfoundSetIDs <> "" Then
                        ' The record count is the number of comma-separated pieces, so 250,001 ids
                        ' stops the run with the alert below.
                        If sCurrentfoundSetIDs.Split(",").Count <= 250000 Then
                            'if flase then report is processed 
                        Else
                            If sCurrentfoundSetIDs.Split(",").Count > 250000 Then
                                Alert.Show("You Search criteria contains more than 250,000 records. Report cannot be processed. Please modify your search criteria.")
                                Exit Sub
                            End If
                        End If
                    Else
                        ' If we are here: the system did not detect any selected row or any search criteria

                        ' 28022011 if user opens a report without making any search, we will show all records without condition
                        'In this scenario lets pass all data record from table and procedure and view the report.
                        sCurrentFoundSetType = gf_ExecuteQueryScalar("SELECT base_table_name FROM report WHERE report_id = '" & Replace(CStr(Session("Reports_report_id")), "'", "''") & "'", HttpContext.Current.Session("cnGlobal"))
                        Dim iDataCount As Integer = 0
                        sCurrentFoundSetType = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM " & sCurrentFoundSetType, HttpContext.Current.Session("cnGlobal"))
                        ' An empty count result is treated as 0; otherwise the text is converted
                        ' to Integer on assignment.
                        iDataCount = If(sCurrentFoundSetType <> String.Empty, sCurrentFoundSetType, 0)
                        If iDataCount > 250000 Then

                            Alert.Show("Report cannot be processed as you have not applied any search criteria.Please select some search criteria to run this report.")
                            Exit Sub
                        End If

                    End If

                    ' For filter-ready reports the full query is re-run here, replacing the
                    ' one-row result cached earlier. When there is a found set, its ids are sent
                    ' to SQL in chunks rather than applied as a DataView filter.
                    If fp_IsSQLFliterReady() = True Then
                        Try
                            Dim SQLDb As New SQLNative
                            Dim ds As New DataSet
                            Dim sSQL As String = Me.Context.Session("Report_sql_query")
                            If sCurrentfoundSetIDs <> "" Then
                                'we are passing only 20000 value for "IN" the remaing value will be append dynamically...
                                'because of Microsoft SQL syntex error.
                                Dim EventIDs As String = sCurrentfoundSetIDs.Replace("TEID", "").Replace("(", "").Replace(")", "").Replace("IN", "")

                                Dim arryfoundSet As String
                                Dim iEventCOunt As Integer
                                ' The first 20,000 ids are sent in one IN list. Each later pass of
                                ' the loop sends the next 20,000 and merges the rows into table 0.
                                ' For example, 45,000 ids run as queries of 20,000, 20,000 and
                                ' 5,000.
                                arryfoundSet = String.Join(",", EventIDs.Split(",").Take(20000))
                                ds = SQLDb.ExecuteSqlDataSet(sSQL & " AND  te.time_expense_id IN (" & arryfoundSet & ")", "ReportDS")
                                ' The sent chunk is cut out of the remaining text. This can leave
                                ' a leading comma, which the loop strips before taking the next
                                ' chunk.
                                EventIDs = EventIDs.Replace(arryfoundSet, "")
                                iEventCOunt = EventIDs.Split(",").Count
                                ' A split count of 1 means only an empty remainder is left, so the
                                ' loop ends.
                                Do While iEventCOunt > 1
                                    If EventIDs.StartsWith(",") Then
                                        EventIDs = EventIDs.Remove(0, 1)
                                    End If
                                    arryfoundSet = String.Join(",", EventIDs.Split(",").Take(20000))
                                    Dim dt_exp As DataTable = TypeHelper.gf_GetDataTable(sSQL & " AND  te.time_expense_id IN (" & arryfoundSet & ")")
                                    ' Later chunks are fetched through TypeHelper and merged into
                                    ' the first chunk's table, so all rows end up in one
                                    ' DataTable.
                                    ds.Tables(0).Merge(dt_exp)
                                    EventIDs = EventIDs.Replace(arryfoundSet, "")
                                    iEventCOunt = EventIDs.Split(",").Count
                                Loop

                            Else
                                ds = SQLDb.ExecuteSqlDataSet(sSQL, "ReportDS")
                            End If
                            SQLDb = Nothing
                            Session("ReportDS") = ds
                            ds.Dispose()
                        Catch ex As Exception
                            Alert.Show(ex.Message)
                            ' A failed refetch leaves the one-row ReportDS in session, so the run
                            ' stops here instead of building a report from it.
                            Exit Sub
                        End Try
                    End If

                    ' The view wraps table 0 of the cached DataSet, and its Sort and RowFilter
                    ' decide which rows the report receives.
                    Dim dv As New DataView(CType(Session("ReportDS"), DataSet).Tables(0))
                    If sSortSllcted <> "" Then
                        dv.Sort = fp_CreateSortBy(sSortSllcted)
                    End If
                    If sAddressToUse <> "" Then
                        If sCurrentfoundSetIDs <> "" Then
                            ' With both an address selection and a found set, rows must match the
                            ' found-set IN clause and the address condition.
                            dv.RowFilter = sCurrentfoundSetIDs & " AND (" & fp_CreateAddressToUse(sAddressToUse) & ")"
                        ElseIf sCurrentfoundSetIDs = "" AndAlso chkUseCurrentFoundSet.Checked = True Then

                            ' here if the sCurrentfoundSetIDs is blank and we are using current foundset.
                            Dim sColumnName As String = dv.Table.Columns(0).Caption
                            ' An empty found set while "use current found set" is checked becomes
                            ' IN (''), so the view keeps no rows instead of all rows.
                            sCurrentfoundSetIDs = sColumnName & " IN ('')"
                            dv.RowFilter = sCurrentfoundSetIDs & " AND (" & fp_CreateAddressToUse(sAddressToUse) & ")"

                        Else

                            dv.RowFilter = fp_CreateAddressToUse(sAddressToUse)

                        End If

                    Else

                        If sCurrentfoundSetIDs <> "" Then
                            ' Filter-ready reports already applied the ids in SQL, so no RowFilter
                            ' is set for them.
                            If fp_IsSQLFliterReady() = False Then
                                dv.RowFilter = sCurrentfoundSetIDs

                            End If

                        ElseIf sCurrentfoundSetIDs = "" AndAlso chkUseCurrentFoundSet.Checked = True Then
                            ' here if the sCurrentfoundSetIDs is blank and we are using current foundset.
                            Dim sColumnName As String = dv.Table.Columns(0).Caption

                            'Here datacolumn is interger we need to pass the numbers as well.
                            If dv.Table.Columns(0).DataType = Type.GetType("System.Int32") Then
                                sCurrentfoundSetIDs = sColumnName & " IN ('" & 0 & "')"
                            Else
                                sCurrentfoundSetIDs = sColumnName & " IN ('')"
                            End If
                            dv.RowFilter = sCurrentfoundSetIDs
                        End If
                    End If


                    ' The report is handed the filtered, sorted view, not the raw DataSet.
                    RP.dsViewReport = dv

                    Dim sCurrentReportCenterSession As String = ""

                    If chkUseCurrentFoundSet.Checked = True AndAlso Not Session("CurrentReportCenterSession") Is Nothing Then
                        Dim aryCurrentSession As New ArrayList
                        aryCurrentSession = Session("CurrentReportCenterSession")
                        If aryCurrentSession.Count > 1 Then
                            ' The found-set type from the session array is passed to Load_report
                            ' only when the current found set is used.
                            sCurrentReportCenterSession = aryCurrentSession(2)
                        End If
                    End If

                    ' Two slots hold parameter names and values. iCount tells Load_report how many
                    ' of them are filled; it stays 0 when a date-range report has no From date.
                    Dim aReplaceParameters(1) As String, aReplaceFields(1) As String
                    Dim iCount As Int16 = 0

                    ' This match is case-sensitive, while the selection-formula Select Case below
                    ' compares the upper-cased id.
                    Select Case tvStandardReports.SelectedNode.Value
                        Case "00000001-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000", "00000105-0000-0000-0000-000000000000"
                            'Replace ASOFDAte parameter
                            Dim dDA As String
                            ' dDA is a String, so the parsed date is stored as text and then
                            ' quoted as the parameter value. With no date entered, today's date is
                            ' used.
                            If Not txtASOFDate.Text = "" Then dDA = DateTime.Parse(txtASOFDate.Text) Else dDA = DateTime.Parse(DateTime.Now.Date) 'the very first incident.
                            aReplaceFields(0) = "ASOFDate"
                            aReplaceParameters(0) = """" & dDA & """"

                            aReplaceFields(1) = "SHOWADDITIONAL"
                            ' The Boolean checkbox state is stored as its text form ("True" or
                            ' "False").
                            aReplaceParameters(1) = chkShowHide.Checked 'show in the RDLC file..

                            iCount = 2
                            'END replace
                        Case "00000008-0000-0000-0000-000000000000", "00000017-0000-0000-0000-000000000000", "00000016-0000-0000-0000-000000000000"
                            aReplaceFields(0) = "SHOWADDITIONAL"
                            aReplaceParameters(0) = chkShowHide.Checked 'show in the RDLC file..

                            iCount = 1
                        Case "00000122-0000-0000-0000-000000000000"
                            aReplaceFields(0) = "SHOWQUARTERLY"
                            aReplaceParameters(0) = chkShowHide.Checked 'show in the RDLC file..

                            iCount = 1
                        Case "00000078-0000-0000-0000-000000000000", "00000116-0000-0000-0000-000000000000" 'TIME & EXPENSE REPORT BY DATE RANGE date 030910
                            If Not drsstart_date_ft.FromDate Is Nothing Then
                                Dim dValSDate As DateTime = CType(drsstart_date_ft.FromDate, DateTime)    'NOTE: cast to need to be DATETIME
                                Dim dValEDate As DateTime = CType(drsstart_date_ft.ToDate, DateTime)
                                ' Dates are written as Date(year, month, day) expressions. For
                                ' example, 5 March 2023 becomes Date(2023, 3, 5).
                                aReplaceFields(0) = "TranDateFrom" : aReplaceParameters(0) = "Date(" & dValSDate.Year & ", " & dValSDate.Month & ", " & dValSDate.Day & ")" 'the very first incident.
                                aReplaceFields(1) = "TranDateTo" : aReplaceParameters(1) = "Date(" & dValEDate.Year & ", " & dValEDate.Month & ", " & dValEDate.Day & ")"
                                iCount = 2
                            End If
                            'END replace
                        Case "00000092-0000-0000-0000-000000000000" 'warning for the formal parameters
                            If Not drsstart_date_ft.FromDate Is Nothing Then
                                Dim dValSDate As DateTime = CType(drsstart_date_ft.FromDate, DateTime)  '   NOTE: cast to need to be DATETIME
                                Dim dValEDate As DateTime = CType(drsstart_date_ft.ToDate, DateTime)
                                aReplaceFields(0) = "StartDate" : aReplaceParameters(0) = "Date(" & dValSDate.Year & ", " & dValSDate.Month & ", " & dValSDate.Day & ")" 'the very first incident.
                                aReplaceFields(1) = "EndDate" : aReplaceParameters(1) = "Date(" & dValEDate.Year & ", " & dValEDate.Month & ", " & dValEDate.Day & ")"
                                iCount = 2
                            End If
                            'END replace
                        Case Else
                            ' Reports outside the listed ids pass Nothing for both arrays with
                            ' iCount 0.
                            aReplaceParameters = Nothing : aReplaceFields = Nothing
                    End Select

                    Dim bConstraint As Boolean = False : Dim sConstraint As String

                    ' bConstraint tells Load_report whether to apply sConstraint. Ids that reach
                    ' Case Else leave sConstraint as Nothing.
                    Select Case tvStandardReports.SelectedNode.Value.ToUpper
                        Case "00000001-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000"
                            '----------------------------   Debtor Aging Report
                            Dim dDA As Date
                            If Not txtASOFDate.Text = "" Then dDA = DateTime.Parse(txtASOFDate.Text) Else dDA = DateTime.Parse(DateTime.Now.Date) 'the very first incident.
                            bConstraint = True
                            ' For any status other than Active or InActive, only the
                            ' invoice/payment date rule is applied. For those two statuses, a
                            ' STATUS match on the Report_DataTable is added.
                            If Not Trim(ddProjectStatus.SelectedItem.ToString) = "Active" And Not Trim(ddProjectStatus.SelectedItem.ToString) = "InActive" Then
                                sConstraint = "((({Report_DataTable.INVDATE} <=Date(" & dDA.Year & ", " & dDA.Month & ", " & dDA.Day & ") AND IsNUll({Report_DataTable.PAYDATE})) OR  (({Report_DataTable.PAYDATE} <=Date(" & dDA.Year & ", " & dDA.Month & ", " & dDA.Day & ")))))"
                            Else
                                sConstraint = "((({Report_DataTable.INVDATE} <=Date(" & dDA.Year & ", " & dDA.Month & ", " & dDA.Day & ") AND IsNUll({Report_DataTable.PAYDATE})) OR  (({Report_DataTable.PAYDATE} <=Date(" & dDA.Year & ", " & dDA.Month & ", " & dDA.Day & "))))"
                                sConstraint = sConstraint & " AND ({Report_DataTable.STATUS} = """ & Trim(ddProjectStatus.SelectedItem.ToString) & """))"
                            End If
                            'END Month changed..
                        Case "00000105-0000-0000-0000-000000000000"
                            '-----------------------------------------------------------By Project
                            Dim dDateStart As DateTime
                            If Not txtASOFDate.Text = "" Then dDateStart = DateTime.Parse(txtASOFDate.Text) Else dDateStart = DateTime.Parse(DateTime.Now.Date)
                            bConstraint = True

                            sConstraint = "({Report_DataTable.SLIPDATE} <=Date(" & dDateStart.Year & ", " & dDateStart.Month & ", " & dDateStart.Day & "))"
                        Case "00000002-0000-0000-0000-000000000000", "00000003-0000-0000-0000-000000000000", _
                        "00000004-0000-0000-0000-000000000000", "00000005-0000-0000-0000-000000000000", _
                        "00000006-0000-0000-0000-000000000000", "00000008-0000-0000-0000-000000000000", _
                        "00000009-0000-0000-0000-000000000000", "00000088-0000-0000-0000-000000000000", _
                        "00000007-0000-0000-0000-000000000000", "00000089-0000-0000-0000-000000000000", _
                        "00000090-0000-0000-0000-000000000000", "00000091-0000-0000-0000-000000000000", _
                        "00000092-0000-0000-0000-000000000000", "00000118-0000-0000-0000-000000000000"
                            ' These reports get a selection formula only when a status of Active
                            ' or InActive is chosen; otherwise bConstraint stays False.
                            If Trim(ddProjectStatus.SelectedItem.ToString) = "Active" Or Trim(ddProjectStatus.SelectedItem.ToString) = "InActive" Then
                                sConstraint = "({Report_DataTable.STATUS}=""" & Trim(ddProjectStatus.SelectedItem.ToString) & """)"
                                bConstraint = True
                            End If
                        Case "0000001D-0000-0000-0000-000000000000", "00000115-0000-0000-0000-000000000000"
                            If Not drsstart_date_ft.FromDate Is Nothing Then
                                Dim dValSDate As DateTime = CType(drsstart_date_ft.FromDate, DateTime)    'NOTE: cast to need to be DATETIME
                                Dim dValEDate As DateTime = CType(drsstart_date_ft.ToDate, DateTime)

                                ' Invoice date must fall within the chosen From and To dates, both
                                ' inclusive.
                                sConstraint = "({Report_DataTable.INVDATE} >= Date(" & dValSDate.Year & ", " & dValSDate.Month & ", " & dValSDate.Day & ")" & " AND {Report_DataTable.INVDATE} <= Date(" & dValEDate.Year & ", " & dValEDate.Month & ", " & dValEDate.Day & "))"
                            Else
                                sConstraint = Nothing
                            End If
                        Case Else
                            sConstraint = Nothing
                    End Select
                    'END selectCase

                    Dim sReportName As String = ""
                    ' Load_report returns the text "False" on failure, and that result blocks the
                    ' viewer window below.
                    sReportName = RP.Load_report(sConstraint, iCount, aReplaceFields, aReplaceParameters, bConstraint, sFirstSort, False, sCurrentReportCenterSession, "", "", "")
                    Dim sSessionViewName As String = "ReportDocument_"
                    If ViewState("CustomReportSelected") = True Then
                        ' The session key takes the text of cell 5 of the selected custom report
                        ' row, or the tree node text for standard reports. Running the same report
                        ' again reuses and replaces its entry.
                        sSessionViewName = sSessionViewName & gridCustomReports.SelectedItem.Cells(5).Text
                    Else
                        sSessionViewName = sSessionViewName & tvStandardReports.SelectedNode.Text
                    End If

                    Session.Item(sSessionViewName) = RP.RptDoc_view_report
                    Session("ViewOption") = RP.sViewOption
                    If Not Session(sSessionViewName) Is Nothing AndAlso sReportName <> "False" Then
                        ' The viewer page receives only the session key, URL-encoded, and reads
                        ' the report document from session itself.
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin", "<script language=Javascript>window.open('ReportView.aspx?SessionName=" + Server.UrlEncode(sSessionViewName) + "','_blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                    End If
                Else
                    ' A report whose file is missing still reaches the settings write below, which
                    ' stores whatever view option RP holds.
                    Alert.Show("Could not locate the report file ")
                End If

                ' The view option is saved under a key made of the report id and the user id, so
                ' each user keeps a separate choice per report.
                gf_WriteSettings(tvStandardReports.SelectedNode.Value & "_" & Session("gs_user_id"), "REPORTVIEWOPTION", RP.sViewOption)

            Catch ex As Exception
                Alert.Show(ex.Message)
            End Try
        End If
    End Sub

End Class
