#Region " Imports "

Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.IO

#End Region

Partial Public Class report

#Region " Class Level Variables "

#End Region

#Region " Public Properties "

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(ByVal value As Guid)
            _report_id = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

#End Region

#Region ".:Private Methods:."

    ''' <summary>
    ''' Exports the report document to the sanitized export path.
    ''' </summary>
    ''' <param name="sPath">To get the report path.</param>
    ''' <param name="ls_PNumber">To get the project number for the export filename.</param>
    ''' <param name="ExportOption">To get the report extension name.</param>
    Private Sub fp_SantizeReportInvoicePath(ByVal sPath As String, ByVal ls_PNumber As String, ByVal ls_InvNum As String, ByVal iLocation As String, ByVal ExportDirectory As DirectoryInfo, Optional ByVal ExportOption As String = "pdf")
        Dim sReportPathStringBuilder As String
        Dim strFileName As String
        Dim strVirtualPath As String
        Dim myDiskFileDestinationOptions As CrystalDecisions.Shared.DiskFileDestinationOptions
        Dim myExportOptions As CrystalDecisions.Shared.ExportOptions
        Try
            ' A path that is null, empty or only whitespace ends the method quietly, so no file is
            ' written and no error is raised.
            If String.IsNullOrEmpty(sPath) Or String.IsNullOrWhiteSpace(sPath) Then
                Exit Sub
            End If
            ' Callers may pass "pdf" or ".pdf". Both become ".pdf", which the ".rpt" and ".rpc"
            ' replacements and the Select Case at the end depend on.
            If Not ExportOption.StartsWith(".") Then ExportOption = "." & ExportOption
            ' A ".rpt" report gets today's short date with "/" turned into "_", plus the export
            ' extension. For example "...\Reports\Sales.rpt" becomes
            ' "...\Reports\Sales_<date>.pdf". The match ignores case, and a ".rpc" path passes
            ' through unchanged here.
            sPath = Replace(sPath, ".rpt", "_" & Date.Today.ToShortDateString.Replace("/", "_") & ExportOption, Compare:=CompareMethod.Text)
            strFileName = Path.GetFileName(sPath)
            ' Cuts the text after the last dot and turns spaces into underscores. For a ".rpc"
            ' file named "Invoice.rpc" this leaves "Invoice", which the later Replace calls strip
            ' out of the exported name.
            strFileName = strFileName.Remove(strFileName.LastIndexOf(".")).Replace(" ", "_")
            ' A null invoice number becomes "" so the Replace below and the string joins cannot
            ' fail on Nothing.
            If ls_InvNum Is Nothing Then ls_InvNum = ""
            ls_InvNum = ls_InvNum.Replace(" ", "_")
            ' With no project number, ".rpc" is replaced by the invoice number alone. For example
            ' "Inv.rpc" with invoice "A 12" becomes "InvA_12.pdf".
            If IsNothing(ls_PNumber) Or ls_PNumber = "" Then
                sPath = Replace(sPath, ".rpc", ls_InvNum & ExportOption, Compare:=CompareMethod.Text)
            ElseIf sPath.ToUpper.Contains("\REPORTS\CUSTOM\") Then
                sPath = Replace(sPath, ".rpc", "_" & ls_PNumber.Replace(" ", "_") & "_Inv" & ls_InvNum & ExportOption, Compare:=CompareMethod.Text)
                sPath = Replace(sPath, strFileName & "_", "", Compare:=CompareMethod.Text)
                sPath = Replace(sPath, strFileName, "", Compare:=CompareMethod.Text)
            Else
                sPath = Replace(sPath, ".rpc", ls_PNumber.Replace(" ", "_") & "_Inv" & ls_InvNum & ExportOption, Compare:=CompareMethod.Text)
                ' The stem is removed only when the loaded report document itself comes from a
                ' ".rpc" file. Otherwise the stem stays in front of the project number.
                If _rptDoc_view_report.FileName.ToUpper.EndsWith(".RPC") Then
                    sPath = Replace(sPath, strFileName & "_", "", Compare:=CompareMethod.Text)
                    sPath = Replace(sPath, strFileName, "", Compare:=CompareMethod.Text)
                End If
            End If
            'To sanitize RPT path on View particular Invoice.
            sReportPathStringBuilder = "..\ReportCenter\ReportExport\"
            ' When the mapped parent folder already lies inside ReportCenter, that segment is
            ' dropped so the relative export path does not point to ReportCenter twice. The path
            ' then becomes "..\ReportExport\".
            If HttpContext.Current.Server.MapPath("..").Contains("ReportCenter") Then
                sReportPathStringBuilder = sReportPathStringBuilder.Replace("\ReportCenter", String.Empty)
            End If
            ' A custom report is exported beside its source, with the folder "\Reports\Custom\"
            ' swapped for "\ReportExport\". The match ignores case.
            If sPath.ToUpper.Contains("\REPORTS\CUSTOM\") Then
                sPath = Replace(sPath, "\REPORTS\CUSTOM\", "\REPORTEXPORT\", Compare:=CompareMethod.Text)
            Else
                ' Custom reports and invoices in HOST mode go to a per-database folder under the
                ' export path, named by Session("DBID"). That folder is created on first use.
                If sPath.ToUpper.Contains("\CUSTOM REPORTS\") AndAlso HttpContext.Current.Session("Mode") = "HOST" AndAlso (HttpContext.Current.Session("isCustomReport") = True Or HttpContext.Current.Session("isCustomInvoice") = True) Then
                    ' The position of the last backslash in ReportPath marks where its folder part
                    ' ends. That folder part is the text replaced in sPath below.
                    iLocation = ReportPath.LastIndexOf("\")
                    If Not Directory.Exists(HttpContext.Current.Server.MapPath(sReportPathStringBuilder) & HttpContext.Current.Session("DBID")) Then
                        Directory.CreateDirectory(HttpContext.Current.Server.MapPath(sReportPathStringBuilder) & HttpContext.Current.Session("DBID"))
                    End If
                    strVirtualPath = ReportPath.Remove(iLocation)
                    ExportDirectory = New DirectoryInfo(HttpContext.Current.Server.MapPath(sReportPathStringBuilder) & HttpContext.Current.Session("DBID"))
                    ' The source folder of the report is replaced by the physical per-database
                    ' export folder. The file name built above is kept.
                    sPath = Replace(sPath, strVirtualPath, HttpContext.Current.Server.MapPath(sReportPathStringBuilder) & HttpContext.Current.Session("DBID"), Compare:=CompareMethod.Text)
                    ' The custom-invoice flag is cleared after one use, so the next export in this
                    ' session does not take this branch unless the flag is set again.
                    HttpContext.Current.Session("isCustomInvoice") = False
                Else
                    If HttpContext.Current.Session("Mode") = "HOST" Then
                        ' HOST mode keeps exports from different databases apart by putting
                        ' "\ReportExport\<DBID>\" in place of "\Reports\".
                        sPath = Replace(sPath, "\REPORTS\", "\REPORTEXPORT\" & HttpContext.Current.Session("DBID") & "\", Compare:=CompareMethod.Text)
                    Else
                        sPath = Replace(sPath, "\REPORTS\", "\REPORTEXPORT\", Compare:=CompareMethod.Text)
                    End If
                End If
            End If
            'To add Folder permissions & To  Default delete Report from Report export folder.
            gp_ApplyFolderPermission(ExportDirectory)
            ' Permissions are applied and any earlier file of the same name is deleted before
            ' exporting, so the export writes a fresh file.
            gp_ApplyFolderFilePermission(sPath)
            If File.Exists(sPath) Then
                File.Delete(sPath)
            End If
            ' Only ".PDF", ".RTF" and ".CSV" are exported. Any other extension leaves the path
            ' prepared but writes nothing.
            Select Case ExportOption.ToUpper()
                Case ".PDF"
                    _rptDoc_view_report.ExportToDisk(ExportFormatType.PortableDocFormat, sPath)
                Case ".RTF"
                    _rptDoc_view_report.ExportToDisk(ExportFormatType.RichText, sPath)
                Case ".CSV"
                    myExportOptions = New ExportOptions()
                    myDiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions()
                    myExportOptions.FormatOptions = CType(1, CsvExportSectionsOption)
                    myExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.CharacterSeparatedValues
                    myExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    myDiskFileDestinationOptions.DiskFileName = sPath
                    myExportOptions.ExportDestinationOptions = myDiskFileDestinationOptions
                    gp_ApplyFolderPermission(ExportDirectory)
                    gp_ApplyFolderFilePermission(sPath)
                    If File.Exists(sPath) Then
                        File.Delete(sPath)
                    End If
                    ' CSV export goes through an ExportOptions object with a disk-file
                    ' destination, not through ExportToDisk.
                    _rptDoc_view_report.Export(myExportOptions)
            End Select
        Catch ex As Exception
            ' The exception is rethrown as it is, so callers see the original exception and stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gets the custom label value from the billing label preferences.
    ''' </summary>
    ''' <param name="pDisplayLabel">Display label without spaces.</param>
    ''' <param name="pSectionName">Report section name.</param>
    ''' <returns>Returns the label value</returns>
    Private Function fp_GetPrefCustomLabel(ByRef pDisplayLabel As String, Optional ByRef pSectionName As String = "") As String
        Dim ls_sql As String
        Dim ls_Result As String
        Try
            If Not pSectionName = "" Then
                ' Spaces are stripped from display_label in SQL, so pDisplayLabel must be given
                ' without spaces. Single quotes are doubled so labels such as "Client's" stay
                ' inside the SQL literal.
                ls_sql = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & Replace(pDisplayLabel, "'", "''") & "' AND rep_section='" & Replace(pSectionName, "'", "''") & "';"
            Else
                ls_sql = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & Replace(pDisplayLabel, "'", "''") & "';"
            End If

            ' The first column of the first row is returned. Any exception is caught, and the
            ' function then returns Nothing.
            ls_Result = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
            Return ls_Result
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Gets the logo path of the company.
    ''' </summary>
    ''' <param name="pFieldName">Field name for the pass logo id.</param>
    ''' <returns>Returns the company logo location</returns>
    Private Function fp_GetLogoPath(ByRef pFieldName As String) As String
        Dim ls_sql As String
        Dim ls_logoPath As String
        Try
            ' pFieldName is prefixed to "_Path" to pick the column. For example "Logo" gives
            ' "SELECT TOP 1 Logo_Path FROM [ol_client];".
            ls_sql = "SELECT TOP 1 " & pFieldName & "_Path  FROM [ol_client];"
            ls_logoPath = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
            Return ls_logoPath
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Display search criteria.
    ''' </summary>
    ''' <param name="pCurrentTableName">Current table name.</param>
    ''' <returns>Returns the Search criteria.</returns>
    Private Function fp_DisplayReportFilters(Optional ByVal pCurrentTableName As String = "") As String
        Dim sFindCriteria As String

        ' An empty table name returns "" at once, before Search.currentTable is read.
        If pCurrentTableName = "" Then
            Return ""
        End If

        sFindCriteria = Nothing
        ' Each search screen keeps its find control under its own session key. Tables not listed
        ' here give "".
        Select Case Search.currentTable
            Case "contact"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("ContactSearchFindControl"))

            Case "note"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("NotesSearchFindControl"))

            Case "time_expense"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TimeSearchFindControl"))

            Case "Project"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("ProjectSearchFindControl"))

            Case "submittal"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("SubmittalsSearchFindControl"))

            Case "Invoice"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("BillingSearchControl"))

            Case "transaction_table"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TransactionSearchFindControl"))

            Case "Document"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("DocumentSearchControl"))

            Case "event"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("CalendarSearchFindControl"))

            Case "project_task"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("TaskSearchFindControl"))

            Case "rfi"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("RFISearchFindControl"))

            Case "DRAWING"
                sFindCriteria = Search.gf_GetSearchControlCaption(Search.currentTable, HttpContext.Current.Session("DrawingSearchFindControl"))

            Case Else
                Return ""
        End Select

        sFindCriteria = sFindCriteria.Replace("ToDate", " To ")
        sFindCriteria = sFindCriteria.Replace("FromDate", " From ")
        sFindCriteria = sFindCriteria.Replace("|.", ": ")
        ' Each "|~" separator becomes a closing quote, " + chr(10) + " and an opening quote. This
        ' splits the caption into lines within a quoted Crystal formula string.
        sFindCriteria = sFindCriteria.Replace("|~", ControlChars.Quote + " + chr(10) + " + ControlChars.Quote)
        ' The separator inserted for "|~" is exactly 15 characters long. So this drops one
        ' trailing separator when the caption ended with "|~". Captions shorter than 15 characters
        ' are kept whole.
        If sFindCriteria.Length >= 15 Then sFindCriteria = sFindCriteria.Remove(sFindCriteria.Length - 15)
        ' For example "Status|.Open|~" becomes `Search Criteria:" + Chr(10) + "Status: Open`. The
        ' result only forms a valid formula when it is placed between double quotes.
        sFindCriteria = "Search Criteria:" + ControlChars.Quote + " + Chr(10) + " + ControlChars.Quote + sFindCriteria

        Return sFindCriteria
    End Function
#End Region

#Region ".:Shared Methods:."

    ''' <summary>
    ''' Prepare a report to view, based on pReportName, and store its report document in the session.
    ''' </summary>
    ''' <param name="pReportName">ReportName that needs to be viewed.</param>
    ''' <param name="pFormulaCount">FormulaCount controls formula appendage.</param>
    ''' <param name="pReportSelection">Name of the report.</param>
    ''' <param name="ls_WhereClause">Filter clause.</param>
    ''' <param name="ls_formulaName">DateRange.</param>
    ''' <param name="ls_formulaValue">DateRange value</param>
    ''' <param name="lb_AppendFormula">AppendFormula status.</param>
    ''' <returns>Returns the error message of the query, or an empty string</returns>
    Public Shared Function PrintReport(ByVal pReportName As String, ByVal pFormulaCount As Int16, ByVal pReportSelection As String, ByVal ls_WhereClause As String, ByRef ls_formulaName As String(), ByRef ls_formulaValue As String(), ByRef lb_AppendFormula As Boolean, Optional ByRef ls_rowFilter As String = "", Optional ByRef ls_sortField As String = "") As String
        Dim rptObj As New report
        Dim rDr As DataRow
        Dim rDt As DataTable
        Dim ReportDS As DataSet
        Dim ls_ReportSQLQuery As String
        Dim ls_ReportID As String
        Dim ls_ViewRptPath As String
        Dim ls_today_day_no As String
        rDr = Nothing

        'Get the Report Query and Report Name to View
        ls_ReportID = GetReportID(pReportName).ToString
        ' The report row is looked up by the ID that GetReportID returns for pReportName. The name
        ' column then builds the .rpt path under ReportCenter/Reports.
        rDt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "SELECT report_id, sql_query, name, SPExeCommand FROM report WHERE report_id = '" & ls_ReportID & "';")

        If Not rDt Is Nothing AndAlso rDt.Rows.Count > 0 Then
            rDr = rDt.Rows(0)
            ls_ViewRptPath = "../ReportCenter/Reports/" & rDr("name") & ".rpt"
        Else
            ' An unknown report returns this message, before any query runs or any session value
            ' is set.
            Return "Report not found."
        End If

        ' When a filter clause is given, or for these two report IDs, the query is taken from
        ' SPExeCommand starting at its first "SELECT" (case ignored). For example "EXEC x; SELECT
        ' a FROM t" gives "SELECT a FROM t". Text without SELECT leaves sql_query as stored.
        If Not ls_WhereClause Is Nothing OrElse ls_ReportID = "00000119-0000-0000-0000-000000000000" OrElse ls_ReportID = "00000028-0000-0000-0000-000000000000" Then
            Dim ls_Cmd As String = rDr("SPExeCommand").ToString.TrimStart
            Dim li_SelectPos As Integer = ls_Cmd.IndexOf("SELECT", StringComparison.OrdinalIgnoreCase)
            If li_SelectPos <> -1 Then
                rDr("sql_query") = ls_Cmd.Remove(0, li_SelectPos)
            End If
        End If

        'fp_OverrideDayOfWeek - to set DATEFIRST from the start of week day number, so that the date ranges follow it.
        If fp_OverrideDayOfWeek(ls_ReportID) = True Then
            ls_today_day_no = "select start_of_week_day_number from invoice_defaults"
            ls_today_day_no = gf_ExecuteQueryScalar(ls_today_day_no, HttpContext.Current.Session("cnGlobal"))
            ' The stored start-of-week number is shifted down by one, with 1 wrapping to 7. So 1
            ' gives "7", 2 gives "1" and so on up to 7 giving "6". Any other value also gives "7".
            Select Case ls_today_day_no
                Case 1
                    ls_today_day_no = "7"
                Case 2
                    ls_today_day_no = "1"
                Case 3
                    ls_today_day_no = "2"
                Case 4
                    ls_today_day_no = "3"
                Case 5
                    ls_today_day_no = "4"
                Case 6
                    ls_today_day_no = "5"
                Case 7
                    ls_today_day_no = "6"
                Case Else
                    ls_today_day_no = "7"
            End Select
            ls_ReportSQLQuery = "SET DATEFIRST " & ls_today_day_no & "; " & rDr("sql_query")
        Else
            ls_ReportSQLQuery = fp_ReplaceSQLParameters(rDr("sql_query"), ls_ReportID, ls_formulaValue)
        End If

        'To append the selected checkbox condition list into SQL query where clause. 
        If Not IsNothing(ls_WhereClause) AndAlso Not String.IsNullOrEmpty(ls_ReportSQLQuery) Then
            ls_WhereClause = " " & ls_WhereClause
            ' The clause is inserted right after the last "WHERE" in the query, so it must read
            ' correctly before the existing condition. For example "SELECT * FROM x WHERE a=1" and
            ' "b=2 AND" give "SELECT * FROM x WHERE B=2 AND a=1".
            Dim li_WherePos As Integer = ls_ReportSQLQuery.LastIndexOf("WHERE", StringComparison.OrdinalIgnoreCase)
            If li_WherePos = -1 Then
                ' A filter with nowhere to go stops here with a message, rather than running the
                ' report unfiltered.
                Return "Report query has no WHERE clause."
            End If
            ' The clause is upper-cased before insertion, so any string literals in it are
            ' compared in upper case.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Insert(li_WherePos + 5, ls_WhereClause.ToUpper)
        End If

        rptObj.ReportPath = ls_ViewRptPath
        ' View option "PDF" makes Load_report export the loaded report to the ReportExport folder
        ' as a PDF.
        rptObj.sViewOption = "PDF"
        HttpContext.Current.Session("ViewOption") = rptObj.sViewOption

        Dim ls_sortFieldValue As String

        Try
            Dim sqlbr As New SQLNative
            ReportDS = New DataSet
            ' The result set is also kept in Session("ReportDS"). A failing query returns its
            ' exception message as the function result.
            ReportDS = sqlbr.ExecuteSqlDataSet(ls_ReportSQLQuery, "ReportDS")
            sqlbr = Nothing
            HttpContext.Current.Session("ReportDS") = ReportDS
        Catch ex As Exception
            ls_sortFieldValue = ex.Message
            Return ls_sortFieldValue
        End Try

        ' The file check comes after the query, so a missing .rpt file still leaves the result set
        ' in the session.
        If File.Exists(HttpContext.Current.Server.MapPath(ls_ViewRptPath)) Then
            ' Only the first result table is bound. The row filter and sort use DataView syntax,
            ' not SQL.
            Dim ReportDV As New DataView(ReportDS.Tables(0))
            If Not ls_rowFilter = "" Then
                ReportDV.RowFilter = ls_rowFilter
            End If
            If Not ls_sortField = "" Then
                ReportDV.Sort = ls_sortField
            End If
            rptObj.dsViewReport = ReportDV
            rptObj.Load_report(pReportSelection, pFormulaCount, ls_formulaName, ls_formulaValue, lb_AppendFormula, Nothing, False, "", "", "", "")
            Dim _ReportDocument As String
            _ReportDocument = "ReportDocument_" & pReportName
            ' The loaded document is stored per report under "ReportDocument_" plus pReportName.
            ' Callers read it back from the session under that key.
            HttpContext.Current.Session(_ReportDocument) = rptObj.RptDoc_view_report

            Try
                rDt.Dispose()
                rDr = Nothing
            Catch ex As Exception

            End Try
            ls_sortFieldValue = String.Empty
        Else
            Return "Report file not found."
        End If
        ' An empty string means success. Every failure path returns a message instead.
        Return ls_sortFieldValue
    End Function

    ''' <summary>
    ''' Override DAY_OF_WEEK date range in SQL
    ''' </summary>
    ''' <returns>Boolean value</returns>
    Public Shared Function fp_OverrideDayOfWeek(ByRef ReportID As String)
        ' True only for these two report IDs. PrintReport then prefixes SET DATEFIRST instead of
        ' replacing parameters.
        If ReportID = "00000095-0000-0000-0000-000000000000" Or ReportID = "00000096-0000-0000-0000-000000000000" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' To replace the values for Prametrized reports
    ''' </summary>
    Public Shared Function fp_ReplaceSQLParameters(ByVal ls_ReportSQLQuery As String, ByVal ls_ReportID As String, ByVal ls_formulaValue As String())
        Dim ls_Parent_report_id As String

        ' When Session("Reports_Parent_report_id") is set, it stands in as the parent, so reports
        ' derived from these IDs get the same substitution.
        If Not HttpContext.Current.Session("Reports_Parent_report_id") Is Nothing Then
            ls_Parent_report_id = HttpContext.Current.Session("Reports_Parent_report_id").ToString
        Else
            ls_Parent_report_id = ls_ReportID
        End If
        If ls_ReportID = "00000028-0000-0000-0000-000000000000" Or ls_ReportID = "00000092-0000-0000-0000-000000000000" Or ls_Parent_report_id = "00000028-0000-0000-0000-000000000000" Or ls_Parent_report_id = "00000092-0000-0000-0000-000000000000" Then
            ' The date values are read from ls_formulaValue(3) and (4), so the array needs at
            ' least five entries. Double quotes are removed, single quotes are doubled, and each
            ' date is quoted in SQL as year-month-day.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@FromDate", "'" + gf_GetUniversalSQLDateFormat(ls_formulaValue(3).Replace(ControlChars.Quote, "").Replace("'", "''")) + "'").Replace("@ToDate", "'" + gf_GetUniversalSQLDateFormat(ls_formulaValue(4).Replace(ControlChars.Quote, "").Replace("'", "''")) + "'")
        ElseIf ls_ReportID = "00000119-0000-0000-0000-000000000000" Then
            ' @PROJID is taken from ls_formulaValue(0) and quoted as a SQL string with single
            ' quotes doubled.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@PROJID", "'" + ls_formulaValue(0).Replace("'", "''") + "'")
            ls_formulaValue = Nothing
        End If

        Return ls_ReportSQLQuery
    End Function

    ''' <summary>
    ''' To create the date
    ''' </summary>
    Public Shared Function gf_GetUniversalSQLDateFormat(ByVal ls_Date As String)
        Dim ldt_Date As Date
        ' TryParse uses the current culture. Text that does not parse is returned unchanged, so it
        ' reaches the SQL as typed.
        If Date.TryParse(ls_Date, ldt_Date) Then
            ' The parts are not zero-padded. A date on the fifth of March gives "<year>-3-5".
            Return ldt_Date.Year & "-" & ldt_Date.Month & "-" & ldt_Date.Day
        Else
            Return ls_Date
        End If
    End Function

    ''' <summary>
    ''' Method to check Parametrized report.
    ''' </summary>
    ''' <param name="prpt">ReportDocument object.</param>
    ''' <returns>Integer value.</returns>
    Public Function fp_CheckParametrizedReport(ByRef prpt As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Int16
        Dim li_pCount As Integer
        Dim li_pFlag As Int16
        Dim oReportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Try
            li_pFlag = 0
            oReportClientDoc = prpt.ReportClientDocument
            For li_pCount = 0 To oReportClientDoc.DataDefController.DataDefinition.ParameterFields.Count - 1
                ' A parameter counts when it appears among the result fields or its Usage is not
                ' 2. Parameters described as "BRINOMEX_RUNTIME_PARAMETER" never count.
                If oReportClientDoc.DataDefController.DataDefinition.ResultFields.FindIndexOf(oReportClientDoc.DataDefController.DataDefinition.ParameterFields(li_pCount)) <> -1 OrElse oReportClientDoc.DataDefController.DataDefinition.ParameterFields(li_pCount).Usage <> 2 Then
                    If oReportClientDoc.DataDefController.DataDefinition.ParameterFields(li_pCount).Description <> "BRINOMEX_RUNTIME_PARAMETER" Then
                        li_pFlag = 1
                        Exit For
                    End If
                End If
            Next
            ' The result is 1 as soon as one parameter counts and 0 otherwise. Any exception, such
            ' as a missing ReportClientDocument, also gives 0.
            Return li_pFlag
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

#Region ".:Load Report:."

    ''' <summary>
    ''' Loads the report file at ReportPath (a path under the site, e.g. "../ReportCenter/Reports/X.rpt",
    ''' or a physical path) into RptDoc_view_report, with the data of dsViewReport, pSelectionFormula as
    ''' its record selection (appended to the file's own when pAppendFormula is set), the first
    ''' pFormulaCount names of pFormulaNames set to pFormulaValues (the callers sort dsViewReport
    ''' themselves). Returns the report's name, or "False" when it cannot be loaded.
    ''' </summary>
    Public Function Load_report(ByVal pSelectionFormula As String, ByVal pFormulaCount As Integer, ByVal pFormulaNames As String(), ByVal pFormulaValues As String(),
                                ByVal pAppendFormula As Boolean, ByVal pSortField As String, ByVal pIsInvoice As Boolean, ByVal pReportCenterSession As String,
                                ByVal pReportTitle As String, ByVal pEmailString As String, ByVal pInvoiceNumbers As String) As String
        Try
            Dim lPath As String = ReportPath
            ' Paths starting with "." or "~" are site-relative, so backslashes become slashes
            ' before MapPath. Physical paths are used as given.
            If lPath.StartsWith(".") OrElse lPath.StartsWith("~") Then
                lPath = HttpContext.Current.Server.MapPath(lPath.Replace("\", "/"))
            End If
            RptDoc_view_report = New ReportDocument
            RptDoc_view_report.Load(lPath)
            ' One invoice (gf_PreviewInvoice) is the one in Session("IR_InvNum"); frmEmail reads its
            ' number back from the formula.
            If pIsInvoice AndAlso String.IsNullOrEmpty(pSelectionFormula) Then pSelectionFormula = "{invoice.invoice_number} = """ & (HttpContext.Current.Session("IR_InvNum") & "") & """"
            If Not String.IsNullOrEmpty(pSelectionFormula) Then
                If pAppendFormula AndAlso RptDoc_view_report.RecordSelectionFormula <> "" Then
                    ' Both formulas are wrapped in parentheses so an OR inside either does not
                    ' change precedence. For example "{a}=1 OR {b}=2" and "{c}=3" give "({a}=1 OR
                    ' {b}=2) AND ({c}=3)".
                    RptDoc_view_report.RecordSelectionFormula = "(" & RptDoc_view_report.RecordSelectionFormula & ") AND (" & pSelectionFormula & ")"
                Else
                    RptDoc_view_report.RecordSelectionFormula = pSelectionFormula
                End If
            End If
            If pFormulaNames IsNot Nothing AndAlso pFormulaValues IsNot Nothing Then
                ' The loop stops at the smallest of pFormulaCount and the two array lengths. For
                ' example a count of 5 with 3 names and 4 values sets only entries 0 to 2.
                For i As Integer = 0 To Math.Min(pFormulaCount, Math.Min(pFormulaNames.Length, pFormulaValues.Length)) - 1
                    If Not String.IsNullOrEmpty(pFormulaNames(i)) Then RptDoc_view_report.SetParameterValue(pFormulaNames(i), pFormulaValues(i))
                Next
            End If
            ' ToTable builds a new table from the view's filtered and sorted rows, so the report
            ' sees only those rows in that order.
            If dsViewReport IsNot Nothing Then RptDoc_view_report.SetDataSource(dsViewReport.ToTable())
            ' ReportView keeps and closes the current report under this key.
            HttpContext.Current.Session("currentReport") = RptDoc_view_report
            ' Invoices to e-mail: frmEmail attaches every report of g_ReportObject. One invoice mailed on
            ' its own opens frmEmail here, with the address and subject of pEmailString ("to|.subject.|").
            If sViewOption = "EMAIL" Then
                ' The session flag is compared as text, so only a value that turns into "True"
                ' batches the report.
                If HttpContext.Current.Session("gbAttachInvtoSingleEmail") & "" = "True" Then
                    g_ReportObject.Add(RptDoc_view_report)
                Else
                    HttpContext.Current.Session("RptInEmail") = RptDoc_view_report
                    ' "to|.subject.|" splits on "|." into "to" and "subject.|", and ".|" is then
                    ' removed from the subject. A missing subject part gives an empty subject.
                    Dim lMail As String() = (pEmailString & "").Split(New String() {"|."}, StringSplitOptions.None)
                    ' Passing False to Redirect lets the rest of this method run, so the report
                    ' name is still returned.
                    HttpContext.Current.Response.Redirect("../ReportCenter/ReportCenter/frmEmail.aspx?ReportDoc=RptInEmail&EmailType=0&EmailTo=" & HttpUtility.UrlEncode(lMail(0).Trim()) &
                        "&pSubject=" & HttpUtility.UrlEncode(If(lMail.Length > 1, lMail(1).Replace(".|", "").Trim(), "")) & "&pInvNumber=" & HttpUtility.UrlEncode(HttpContext.Current.Session("UniqueKeyInvoice") & ""), False)
                End If
            End If
            ' PDF, RTF and EXPORT (CSV) go to ReportExport under the name ReportView sends the browser
            ' to: "<report>_<date>.<ext>" for a report, "<project number>_Inv<invoice number>.<ext>"
            ' for an invoice (spaces as "_"); the viewer shows the document itself.
            If sViewOption = "PDF" OrElse sViewOption = "RTF" OrElse sViewOption = "EXPORT" Then
                ' The EXPORT option writes an ExcelRecord file named with a ".CSV" extension. PDF
                ' and RTF keep their own extension, in upper case.
                Dim lExt As String = If(sViewOption = "EXPORT", "CSV", sViewOption)
                Dim lExportDir As String = HttpContext.Current.Server.MapPath("~/ReportExport")
                If HttpContext.Current.Session("Mode") = "HOST" Then lExportDir = Path.Combine(lExportDir, HttpContext.Current.Session("DBID") & "")
                ' CreateDirectory does nothing when the folder already exists, so it is safe to
                ' call on every export.
                Directory.CreateDirectory(lExportDir)
                Dim lFile As String
                If pIsInvoice Then
                    Dim lInvNum As String = (HttpContext.Current.Session("IR_InvNum") & "").Replace("<", "").Replace(">", "")
                    Dim lData As New SQLNative
                    lData.AddParameter("@invoice_number", SqlDbType.NVarChar, HttpContext.Current.Session("IR_InvNum") & "")
                    Dim lProjectNumber As String = lData.ExecuteScalar("SELECT project_number FROM project WHERE project_id = (SELECT TOP 1 project_id FROM invoice WHERE invoice_number = @invoice_number)") & ""
                    ' The project of the first invoice with this number sets the prefix. For
                    ' example project "P 7" and invoice "12" give "P 7_Inv12.PDF", which becomes
                    ' "P_7_Inv12.PDF" below.
                    lFile = If(lProjectNumber <> "", lProjectNumber & "_Inv", "") & lInvNum & "." & lExt
                Else
                    ' Only a lower-case ".rpt" is replaced. Slashes and spaces from today's date
                    ' become "_" when the file is written below.
                    lFile = Path.GetFileName(lPath).Replace(".rpt", "_" & Date.Today & "." & lExt)
                End If
                RptDoc_view_report.ExportToDisk(If(lExt = "PDF", ExportFormatType.PortableDocFormat, If(lExt = "RTF", ExportFormatType.RichText, ExportFormatType.ExcelRecord)), Path.Combine(lExportDir, lFile.Replace(" ", "_").Replace("/", "_")))
            End If
            ' For example "../ReportCenter/Reports/Sales.rpt" returns "Sales". Any exception,
            ' whether on load, export or redirect, returns "False" instead.
            Return Path.GetFileNameWithoutExtension(lPath.Replace("\", "/"))
        Catch ex As Exception
            Return "False"
        End Try
    End Function

#End Region

#Region ".:Instructor Method:."

    Public Sub New()
        ' Each new report object starts with its state reset by fpSetVariableToNothing.
        Me.fpSetVariableToNothing()
    End Sub

#End Region

End Class
