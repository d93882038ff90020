' Maps one row of the report table onto properties and writes it back, and also holds shared
' helpers that launch and parameterize reports. Each setter gives its backing field a value.
' Insert_report and Update_report copy only the fields that hold a value into a DataRow, then let
' a SqlCommandBuilder issue the INSERT or UPDATE. The constructor clears every field, so a new
' instance writes nothing until properties are set. PrintReport saves the caller's filter or
' formula values as a numbered per-user setting and registers a script that opens
' ReportCenter.aspx with that setting's name. The other helpers read names, IDs, labels and logo
' paths through the session's cnGlobal connection.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Collections.Generic

Public Class report
    ''' <summary>
    ''' Of these auto-properties, only dsViewReport and ReportPath are reset by
    ''' fpSetVariableToNothing, through their implicit backing fields; the others keep their type
    ''' defaults.
    ''' </summary>
    Property sViewOption As String
    Public Property dsViewReport As System.Data.DataView
    Public Property Type As Boolean
    Public Property PageBreak As Boolean
    Public Property Totals As String
    Public Property ReportPath As String
    Public Property ShowHideAdditional As Boolean
    Public Property EmployeeORRoleGroup As String
    Public Property ServiceTypeGroup As String
    Public Property ProjectNameORNumberGroup As String
    Public Property PhaseGroup As String
    Public Property JobCodeGroup As String
    Public Property ExpenseTypeGroup As String
    ''' <summary>
    ''' Looks up a custom label in pref_bill_label by comparing pDisplayLabel with the stored
    ''' display_label after spaces are stripped from the stored side only. A stored "Invoice Total"
    ''' therefore matches "InvoiceTotal", but not an input that still contains the space.
    ''' </summary>
    Private Function fp_GetPrefCustomLabel(ByRef pDisplayLabel As String, Optional ByRef pSectionName As String = "") As String
        Try
            Dim lsSQL As String
            ' When a section name is given, the row must also match rep_section; an empty section
            ' searches every section. Single quotes are doubled in both values before they go into
            ' the SQL text.
            If pSectionName <> "" Then
                lsSQL = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & Replace(pDisplayLabel, "'", "''") & "' AND rep_section='" & Replace(pSectionName, "'", "''") & "';"
            Else
                lsSQL = "SELECT [paramvalue] FROM [pref_bill_label] WHERE REPLACE([display_label],' ','') = '" & Replace(pDisplayLabel, "'", "''") & "';"
            End If

            ' Any exception is caught and the function ends without a Return, so a failed lookup
            ' yields Nothing rather than an error.
            Return gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Reads a path column from ol_client whose name is built from the argument: "Header" reads
    ''' column [Header_Path].
    ''' </summary>
    Private Function fp_GetLogoPath(ByRef pFieldName As String) As String
        Try
            Dim lsSQL As String
            ' Doubling "]" keeps the built column name inside one pair of brackets. TOP 1 reads
            ' the first row the query returns.
            lsSQL = "SELECT TOP 1 [" & Replace(pFieldName & "_Path", "]", "]]") & "]  FROM [ol_client];"
            Return gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Builds a readable "Search Criteria" text from the caption of the current search control. The
    ''' argument only decides between empty and non-empty; the table actually used comes from
    ''' Search.currentTable.
    ''' </summary>
    Private Function fp_DisplayReportFilters(Optional ByVal pCurrentTableName As String = "") As String
        ' An empty or omitted table name returns "" before any session state is touched.
        If pCurrentTableName = "" Then
            Return ""
        Else
            Dim lsSearchFilter As String = Nothing


            ' Each table name is paired with the session key that holds that screen's find
            ' control, and the caption for that control is fetched. Case matters, since Select
            ' Case compares strings exactly, so "Project" and "project" are different tables here.
            Select Case Search.currentTable
                Case "contact"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("ContactSearchFindControl"))
                Case "note"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("NotesSearchFindControl"))
                Case "time_expense"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("TimeSearchFindControl"))
                Case "Project"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("ProjectSearchFindControl"))
                Case "submittal"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("SubmittalsSearchFindControl"))
                Case "Invoice"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("BillingSearchControl"))
                Case "transaction_table"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("TransactionSearchFindControl"))
                Case "Document"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("DocumentSearchControl"))
                Case "event"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("CalendarSearchFindControl"))
                Case "project_task"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("TaskSearchFindControl"))
                Case "rfi"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("RFISearchFindControl"))
                Case "DRAWING"
                    lsSearchFilter = Search.gf_GetSearchControlCaption(Search.currentTable, Current.Session("DrawingSearchFindControl"))
            End Select
            ' The caption uses markers that are turned into display text: "ToDate"/"FromDate"
            ' become words, "|." separates a field from its value, and "|~" separates entries.
            lsSearchFilter = lsSearchFilter.Replace("ToDate", " To ")
            lsSearchFilter = lsSearchFilter.Replace("FromDate", " From ")
            lsSearchFilter = lsSearchFilter.Replace("|.", ": ")
            ' Entries are joined with the text " + chr(10) + " (quotes included), so the result
            ' reads as pieces of a double-quoted formula string with line breaks between them. For
            ' example, "Name|.Smith|~City|.Rome" becomes Name: Smith" + chr(10) + "City: Rome.
            lsSearchFilter = lsSearchFilter.Replace("|~", """ + chr(10) + """)
            ' Drops the last 15 characters of the caption, so a 40-character caption keeps 25. A
            ' caption shorter than 15 characters makes Remove throw ArgumentOutOfRangeException.
            lsSearchFilter = lsSearchFilter.Remove(lsSearchFilter.Length - 15)
            ' The prefix closes and reopens the quoted formula string in the same way, so the
            ' heading sits on its own line above the entries.
            lsSearchFilter = "Search Criteria:"" + Chr(10) + """ & lsSearchFilter
            Return lsSearchFilter
        End If
    End Function
    ''' <summary>
    ''' Opens a report in a new browser window. When any filter, where clause or formula data is
    ''' passed, it is first saved as a per-user setting, and only that setting's name travels in the
    ''' URL. ls_rowFilter is ByRef and comes back holding the setting name. The function always
    ''' returns "DONE".
    ''' </summary>
    Public Shared Function PrintReport(ByVal pReportName As String, ByVal pFormulaCount As Short, ByVal pReportSelection As String, ByVal ls_WhereClause As String, ByRef ls_formulaName() As String, ByRef ls_formulaValue() As String, ByRef lb_AppendFormula As Boolean, Optional ByRef ls_rowFilter As String = "", Optional ByRef ls_sortField As String = "") As String

        ' Any one of these inputs is enough to store a setting: a row filter, a positive formula
        ' count, a non-empty formula value array, or a where clause.
        If (ls_rowFilter <> String.Empty Or pFormulaCount > 0 Or (ls_formulaValue IsNot Nothing AndAlso ls_formulaValue.Length > 0) Or ls_WhereClause <> String.Empty) Then
            Dim lsQuery As String
            ' Finds the user's existing CR_SELFOR_<user>_ names and picks the one whose ParamValue
            ' sorts highest as text, to derive the next slot number.
            lsQuery = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'CR_SELFOR_" & Current.Session("gs_UserID") & "_%' ORDER BY CAST(ParamValue AS NVARCHAR(MAX)) DESC"

            lsQuery = gf_ExecuteQueryScalar(lsQuery, Current.Session("cnGlobal"))

            ' With no earlier setting, numbering starts at 1. The integer is converted implicitly
            ' to the string "1".
            If lsQuery = String.Empty Then
                lsQuery = 1
            Else
                ' Only the final character of the found name is used. From "CR_SELFOR_U1_3", "3"
                ' becomes Val 3 + 1 = 4, giving "CR_SELFOR_U1_4". From a name ending in "12", the
                ' "2" gives 3. A non-digit final character restarts at 1.
                lsQuery = lsQuery.Substring(lsQuery.Length - 1)
                If IsNumeric(lsQuery) Then
                    lsQuery = Val(lsQuery) + 1
                Else
                    lsQuery = 1
                End If
            End If

            ' lsQuery now holds the full setting name, which is used below as both the storage key
            ' and the value returned through ls_rowFilter.
            lsQuery = "CR_SELFOR_" & Current.Session("gs_UserID") & "_" & lsQuery

            ' The inputs are checked in this order: where clause first, then row filter, then
            ' formula values alone, then names with values. Only one of them is stored.
            If ls_WhereClause <> String.Empty Then
                ' The where-clause key wraps the name already built, so user U1 at slot 4 gives
                ' "CR_SELFOR_WHERE_U1_CR_SELFOR_U1_4".
                lsQuery = "CR_SELFOR_WHERE_" & Current.Session("gs_UserID") & "_" & lsQuery

                gf_WriteSettings("", lsQuery, ls_WhereClause)
            ElseIf ls_rowFilter <> String.Empty Then
                gf_WriteSettings("", lsQuery, ls_rowFilter)
            ElseIf ls_formulaName Is Nothing And ls_formulaValue.Length > 0 Then
                gf_WriteSettings("", lsQuery, "|." + String.Join(",", ls_formulaValue))
            Else
                ' Stored as names and values joined by commas around "|.". Names {a,b} with values
                ' {1,2} give "a,b|.1,2".
                gf_WriteSettings("", lsQuery, String.Join(",", ls_formulaName) + "|." + String.Join(",", ls_formulaValue))
            End If

            ' The caller's row filter is replaced by the setting name. With no filter input at
            ' all, it keeps its passed value and goes to the URL unchanged.
            ls_rowFilter = lsQuery
        End If

        ' Current.Handler must be a Page, because the script is registered through that page's
        ' ClientScriptManager.
        Dim l_Page As Page = Current.Handler
        Dim cs As ClientScriptManager = l_Page.ClientScript
        Dim cstype As System.Type = l_Page.GetType()
        Dim cskey As String = "MyWin"
        ' The script is registered under the fixed key "MyWin" for the page type; a second
        ' registration with the same type and key in one request is ignored by
        ' ClientScriptManager. The report name is prefixed with "ReportDocument_" to form the
        ' SessionName parameter, and every value is encoded for both the URL and the single-quoted
        ' JavaScript literal.
        cs.RegisterClientScriptBlock(cstype, cskey, "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=ReportDocument_" & fp_ScriptUrlValue(pReportName) & "&sort=" & fp_ScriptUrlValue(ls_sortField) & "&SelectionFormula=" & fp_ScriptUrlValue(ls_rowFilter) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
        Return "DONE"
    End Function
    ''' <summary>
    ''' URL-encodes first and then escapes for a JavaScript string, so the value is a valid
    ''' query-string part inside a quoted script literal. "a b&amp;c" becomes "a+b%26c", which needs
    ''' no further JavaScript escaping.
    ''' </summary>
    Private Shared Function fp_ScriptUrlValue(ByVal pValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(pValue))
    End Function
    ''' <summary>
    ''' Returns True only for these two fixed report IDs, compared as exact strings, and False for
    ''' every other ID. The return type is undeclared, so callers receive an Object holding a
    ''' Boolean.
    ''' </summary>
    Public Shared Function fp_OverrideDayOfWeek(ByRef ReportID As String)
        If ReportID = "00000095-0000-0000-0000-000000000000" Or ReportID = "00000096-0000-0000-0000-000000000000" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces named placeholders in a report's SQL for specific report IDs and returns the SQL
    ''' text. For any other ID, the query comes back unchanged.
    ''' </summary>
    Public Shared Function fp_ReplaceSQLParameters(ByVal ls_ReportSQLQuery As String, ByVal ls_ReportID As String, ByVal ls_formulaValue() As String)

        Dim lsParentRptID As String
        ' A parent report ID stored in the session takes part in the match, so a child report of
        ' one of the date reports also gets its dates filled.
        If Not Current.Session("Reports_Parent_report_id") Is Nothing Then
            lsParentRptID = Current.Session("Reports_Parent_report_id").ToString()
        Else
            lsParentRptID = ls_ReportID
        End If

        ' For these two IDs, on the report or its session parent, formula values 3 and 4 are read
        ' as the from and to dates, so the array needs at least five elements.
        If ls_ReportID = "00000028-0000-0000-0000-000000000000" Or ls_ReportID = "00000092-0000-0000-0000-000000000000" Or lsParentRptID = "00000028-0000-0000-0000-000000000000" Or lsParentRptID = "00000092-0000-0000-0000-000000000000" Then
            ' Each date has its double quotes removed, is normalized by
            ' gf_GetUniversalSQLDateFormat, has single quotes doubled, and is wrapped in single
            ' quotes. Every "@FromDate" and "@ToDate" in the text is replaced.
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@FromDate", "'" + Replace(gf_GetUniversalSQLDateFormat(ls_formulaValue(3).Replace("""", "")), "'", "''") + "'").Replace("@ToDate", "'" + Replace(gf_GetUniversalSQLDateFormat(ls_formulaValue(4).Replace("""", "")), "'", "''") + "'")
        ElseIf ls_ReportID = "00000119-0000-0000-0000-000000000000" Then
            ' Only the report's own ID is checked here, not the parent. The first formula value,
            ' with single quotes doubled, becomes a quoted literal in place of "@PROJID".
            ls_ReportSQLQuery = ls_ReportSQLQuery.Replace("@PROJID", "'" + ls_formulaValue(0).ToString.Replace("'", "''") + "'")
            ls_formulaValue = Nothing
        End If
        Return ls_ReportSQLQuery
    End Function
    ''' <summary>
    ''' Parses with the current culture and rebuilds the date as year-month-day without zero
    ''' padding, so a day in March gives month "3", not "03". Any time part is dropped. Text that
    ''' does not parse is returned as given.
    ''' </summary>
    Public Shared Function gf_GetUniversalSQLDateFormat(ByVal ls_Date As String)
        Dim dateResult As Date
        If Date.TryParse(ls_Date, dateResult) Then
            Return dateResult.Year & "-" & dateResult.Month & "-" & dateResult.Day
        Else
            Return ls_Date
        End If
    End Function

    ''' <summary>
    ''' Starts every backing field empty, so nothing is written by Insert_report or Update_report
    ''' until a property is set.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' The Integer properties here wrap Nullable(Of Integer) fields. Setting one gives the field a
    ''' value, and that is what makes the insert and update methods write the column. A getter on a
    ''' field that was never set has no value to convert to Integer.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property
    ''' <summary>
    ''' The Guid properties are written by Insert_report and Update_report only when they differ
    ''' from Guid.Empty, so assigning Guid.Empty leaves the column alone.
    ''' </summary>
    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(ByVal value As Guid)
            _report_id = value
        End Set
    End Property
    ''' <summary>
    ''' The String properties are skipped only when Nothing. An empty string is still written, which
    ''' allows a column to be set to "".
    ''' </summary>
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal value As String)
            _code = value
        End Set
    End Property
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property
    Public Property report_type() As String
        Get
            Return _report_type
        End Get
        Set(ByVal value As String)
            _report_type = value
        End Set
    End Property
    Public Property flag_default() As Integer
        Get
            Return _flag_default
        End Get
        Set(ByVal value As Integer)
            _flag_default = value
        End Set
    End Property
    Public Property query_select() As String
        Get
            Return _query_select
        End Get
        Set(ByVal value As String)
            _query_select = value
        End Set
    End Property
    Public Property query_from() As String
        Get
            Return _query_from
        End Get
        Set(ByVal value As String)
            _query_from = value
        End Set
    End Property
    Public Property query_where() As String
        Get
            Return _query_where
        End Get
        Set(ByVal value As String)
            _query_where = value
        End Set
    End Property
    Public Property query_order() As String
        Get
            Return _query_order
        End Get
        Set(ByVal value As String)
            _query_order = value
        End Set
    End Property
    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal value As Guid)
            _parent_id = value
        End Set
    End Property
    Public Property query_order_display() As String
        Get
            Return _query_order_display
        End Get
        Set(ByVal value As String)
            _query_order_display = value
        End Set
    End Property
    Public Property base_table_name() As String
        Get
            Return _base_table_name
        End Get
        Set(ByVal value As String)
            _base_table_name = value
        End Set
    End Property
    Public Property flag_system() As Integer
        Get
            Return _flag_system
        End Get
        Set(ByVal value As Integer)
            _flag_system = value
        End Set
    End Property
    Public Property output_format() As String
        Get
            Return _output_format
        End Get
        Set(ByVal value As String)
            _output_format = value
        End Set
    End Property
    Public Property preview_image() As String
        Get
            Return _preview_image
        End Get
        Set(ByVal value As String)
            _preview_image = value
        End Set
    End Property
    Public Property report_category_id() As String
        Get
            Return _report_category_id
        End Get
        Set(ByVal value As String)
            _report_category_id = value
        End Set
    End Property
    Public Property header_path() As String
        Get
            Return _header_path
        End Get
        Set(ByVal value As String)
            _header_path = value
        End Set
    End Property
    Public Property footer_path() As String
        Get
            Return _footer_path
        End Get
        Set(ByVal value As String)
            _footer_path = value
        End Set
    End Property
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property sql_query() As String
        Get
            Return _sql_query
        End Get
        Set(ByVal value As String)
            _sql_query = value
        End Set
    End Property
    Public Property tab_id() As Guid
        Get
            Return _tab_id
        End Get
        Set(ByVal value As Guid)
            _tab_id = value
        End Set
    End Property
    Public Property tab_msg() As String
        Get
            Return _tab_msg
        End Get
        Set(ByVal value As String)
            _tab_msg = value
        End Set
    End Property
    Public Property mreports_param01() As String
        Get
            Return _mreports_param01
        End Get
        Set(ByVal value As String)
            _mreports_param01 = value
        End Set
    End Property
    Public Property mreports_param02() As String
        Get
            Return _mreports_param02
        End Get
        Set(ByVal value As String)
            _mreports_param02 = value
        End Set
    End Property
    Public Property mreports_param03() As String
        Get
            Return _mreports_param03
        End Get
        Set(ByVal value As String)
            _mreports_param03 = value
        End Set
    End Property
    Public Property mreports_param04() As String
        Get
            Return _mreports_param04
        End Get
        Set(ByVal value As String)
            _mreports_param04 = value
        End Set
    End Property
    Public Property mreports_param05() As String
        Get
            Return _mreports_param05
        End Get
        Set(ByVal value As String)
            _mreports_param05 = value
        End Set
    End Property
    Public Property mreports_param06() As String
        Get
            Return _mreports_param06
        End Get
        Set(ByVal value As String)
            _mreports_param06 = value
        End Set
    End Property
    Public Property mreports_param07() As String
        Get
            Return _mreports_param07
        End Get
        Set(ByVal value As String)
            _mreports_param07 = value
        End Set
    End Property
    Public Property mreports_param08() As String
        Get
            Return _mreports_param08
        End Get
        Set(ByVal value As String)
            _mreports_param08 = value
        End Set
    End Property
    Public Property mreports_param09() As String
        Get
            Return _mreports_param09
        End Get
        Set(ByVal value As String)
            _mreports_param09 = value
        End Set
    End Property
    Public Property embedded_eval() As String
        Get
            Return _embedded_eval
        End Get
        Set(ByVal value As String)
            _embedded_eval = value
        End Set
    End Property
    Public Property find_array_nrelements() As Integer
        Get
            Return _find_array_nrelements
        End Get
        Set(ByVal value As Integer)
            _find_array_nrelements = value
        End Set
    End Property
    Public Property find_array_nrrecords() As Integer
        Get
            Return _find_array_nrrecords
        End Get
        Set(ByVal value As Integer)
            _find_array_nrrecords = value
        End Set
    End Property
    Public Property foundset_size() As Integer
        Get
            Return _foundset_size
        End Get
        Set(ByVal value As Integer)
            _foundset_size = value
        End Set
    End Property
    Public Property foundset_pks() As String
        Get
            Return _foundset_pks
        End Get
        Set(ByVal value As String)
            _foundset_pks = value
        End Set
    End Property
    Public Property foundset_use() As Integer
        Get
            Return _foundset_use
        End Get
        Set(ByVal value As Integer)
            _foundset_use = value
        End Set
    End Property
    Public Property report_file_join_id() As Guid
        Get
            Return _report_file_join_id
        End Get
        Set(ByVal value As Guid)
            _report_file_join_id = value
        End Set
    End Property
    Public Property flag_public() As Integer
        Get
            Return _flag_public
        End Get
        Set(ByVal value As Integer)
            _flag_public = value
        End Set
    End Property
    Public Property find_array() As String
        Get
            Return _find_array
        End Get
        Set(ByVal value As String)
            _find_array = value
        End Set
    End Property
    Public Property find_array_dataproviders() As String
        Get
            Return _find_array_dataproviders
        End Get
        Set(ByVal value As String)
            _find_array_dataproviders = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property
    Public Property flag_active() As Integer
        Get
            Return _flag_active
        End Get
        Set(ByVal value As Integer)
            _flag_active = value
        End Set
    End Property
    Public Property IsCustom() As Integer
        Get
            Return _IsCustom
        End Get
        Set(ByVal value As Integer)
            _IsCustom = value
        End Set
    End Property
    Public Property mreports_param10() As String
        Get
            Return _mreports_param10
        End Get
        Set(ByVal value As String)
            _mreports_param10 = value
        End Set
    End Property
    Public Property mreports_param11() As String
        Get
            Return _mreports_param11
        End Get
        Set(ByVal value As String)
            _mreports_param11 = value
        End Set
    End Property
    Public Property mreports_param12() As String
        Get
            Return _mreports_param12
        End Get
        Set(ByVal value As String)
            _mreports_param12 = value
        End Set
    End Property
#End Region

#Region "Local Datasets & Adapater"
    'dim the datasets and data adapter
    Dim _ds_report As DataSet
    ''' <summary>
    ''' The adapter and the DataSet are replaced on each Insert_report or Update_report call, so
    ''' they hold only the last operation's data.
    ''' </summary>
    Dim _da_report As SqlDataAdapter
    ''' <summary>
    ''' Built on the adapter so that Update can generate INSERT and UPDATE commands from the
    ''' adapter's SELECT * query. It must be created after the adapter's select command is set.
    ''' </summary>
    Dim _cmdBuilder As SqlCommandBuilder
#End Region

#Region "Field Level Variables"

    ''' <summary>
    ''' These fields back the Region properties. Nullable and Guid fields keep "never set" apart
    ''' from a real value, and the database methods depend on that distinction.
    ''' </summary>
    Dim _ol_client_id As Nullable(Of Integer)
    Dim _report_id As Guid
    Dim _name As String
    Dim _description As String
    Dim _sort_order As Nullable(Of Integer)
    Dim _code As String
    Dim _user_id As Guid
    Dim _report_type As String
    Dim _flag_default As Nullable(Of Integer)
    Dim _query_select As String
    Dim _query_from As String
    Dim _query_where As String
    Dim _query_order As String
    Dim _parent_id As Guid
    Dim _query_order_display As String
    Dim _base_table_name As String
    Dim _flag_system As Nullable(Of Integer)
    Dim _output_format As String
    Dim _preview_image As String
    Dim _report_category_id As String
    Dim _header_path As String
    Dim _footer_path As String
    Dim _title As String
    Dim _sql_query As String
    Dim _tab_id As Guid
    Dim _tab_msg As String
    Dim _mreports_param01 As String
    Dim _mreports_param02 As String
    Dim _mreports_param03 As String
    Dim _mreports_param04 As String
    Dim _mreports_param05 As String
    Dim _mreports_param06 As String
    Dim _mreports_param07 As String
    Dim _mreports_param08 As String
    Dim _mreports_param09 As String
    Dim _embedded_eval As String
    Dim _find_array_nrelements As Nullable(Of Integer)
    Dim _find_array_nrrecords As Nullable(Of Integer)
    Dim _foundset_size As Nullable(Of Integer)
    Dim _foundset_pks As String
    Dim _foundset_use As Nullable(Of Integer)
    Dim _report_file_join_id As Guid
    Dim _flag_public As Nullable(Of Integer)
    Dim _find_array As String
    Dim _find_array_dataproviders As String
    Dim _shuffle As Nullable(Of Integer)
    Dim _flag_active As Nullable(Of Integer)
    Dim _IsCustom As Nullable(Of Integer)
    Dim _mreports_param10 As String
    Dim _mreports_param11 As String
    Dim _mreports_param12 As String

#End Region

    ''' <summary>
    ''' Returns every field to its unset state: Nullable fields have no value, Guids are Guid.Empty,
    ''' and strings are Nothing.
    ''' </summary>
    Private Sub fpSetVariableToNothing()

        _ol_client_id = Nothing
        _report_id = Nothing
        _name = Nothing
        _description = Nothing
        _sort_order = Nothing
        _code = Nothing
        _user_id = Nothing
        _report_type = Nothing
        _flag_default = Nothing
        _query_select = Nothing
        _query_from = Nothing
        _query_where = Nothing
        _query_order = Nothing
        _parent_id = Nothing
        _query_order_display = Nothing
        _base_table_name = Nothing
        _flag_system = Nothing
        _output_format = Nothing
        _preview_image = Nothing
        _report_category_id = Nothing
        _header_path = Nothing
        _footer_path = Nothing
        _title = Nothing
        _sql_query = Nothing
        _tab_id = Nothing
        _tab_msg = Nothing
        _mreports_param01 = Nothing
        _mreports_param02 = Nothing
        _mreports_param03 = Nothing
        _mreports_param04 = Nothing
        _mreports_param05 = Nothing
        _mreports_param06 = Nothing
        _mreports_param07 = Nothing
        _mreports_param08 = Nothing
        _mreports_param09 = Nothing
        _embedded_eval = Nothing
        _find_array_nrelements = Nothing
        _find_array_nrrecords = Nothing
        _foundset_size = Nothing
        _foundset_pks = Nothing
        _foundset_use = Nothing
        _report_file_join_id = Nothing
        _flag_public = Nothing
        _find_array = Nothing
        _find_array_dataproviders = Nothing
        _shuffle = Nothing
        _flag_active = Nothing
        _IsCustom = Nothing
        _mreports_param10 = Nothing
        _mreports_param11 = Nothing
        _mreports_param12 = Nothing
        ' _dsViewReport and _ReportPath are the implicit backing fields of the dsViewReport and
        ' ReportPath auto-properties.
        _dsViewReport = Nothing
        _ReportPath = Nothing
    End Sub

#Region "Database Integration"

    ''' <summary>
    ''' Adds one report row holding only the fields that were set and returns True. Exceptions from
    ''' Fill or Update propagate to the caller.
    ''' </summary>
    Public Function Insert_report() As Boolean

        'get the data
        _da_report = New SqlDataAdapter("SELECT * FROM report WHERE 1=2;", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet()

        ' The WHERE 1=2 query returns no rows, so Fill only builds an empty table with the report
        ' columns. That gives NewRow the right schema and gives the command builder its source
        ' query.
        _da_report.Fill(_ds_report)
        _cmdBuilder = New SqlCommandBuilder(_da_report)

        Dim NewRow_report As DataRow
        ' NewRow only creates the row; it is not part of the table until Rows.Add below.
        NewRow_report = _ds_report.Tables(0).NewRow()
        NewRow_report.BeginEdit()

        ' Each column is assigned only when its field was set. Columns left out are not given a
        ' value in the row.
        If _ol_client_id.HasValue Then NewRow_report("ol_client_id") = _ol_client_id
        If _report_id <> Nothing Then NewRow_report("report_id") = _report_id
        If Not _name Is Nothing Then NewRow_report("name") = _name
        If Not _description Is Nothing Then NewRow_report("description") = _description
        If _sort_order.HasValue Then NewRow_report("sort_order") = _sort_order
        If Not _code Is Nothing Then NewRow_report("code") = _code
        If _user_id <> Nothing Then NewRow_report("user_id") = _user_id
        If Not _report_type Is Nothing Then NewRow_report("report_type") = _report_type
        If _flag_default.HasValue Then NewRow_report("flag_default") = _flag_default
        If Not _query_select Is Nothing Then NewRow_report("query_select") = _query_select
        If Not _query_from Is Nothing Then NewRow_report("query_from") = _query_from
        If Not _query_where Is Nothing Then NewRow_report("query_where") = _query_where
        If Not _query_order Is Nothing Then NewRow_report("query_order") = _query_order
        If _parent_id <> Nothing Then NewRow_report("parent_id") = _parent_id
        If Not _query_order_display Is Nothing Then NewRow_report("query_order_display") = _query_order_display
        If Not _base_table_name Is Nothing Then NewRow_report("base_table_name") = _base_table_name
        If _flag_system.HasValue Then NewRow_report("flag_system") = _flag_system
        If Not _output_format Is Nothing Then NewRow_report("output_format") = _output_format
        If Not _preview_image Is Nothing Then NewRow_report("preview_image") = _preview_image
        If Not _report_category_id Is Nothing Then NewRow_report("report_category_id") = _report_category_id
        If Not _header_path Is Nothing Then NewRow_report("header_path") = _header_path
        If Not _footer_path Is Nothing Then NewRow_report("footer_path") = _footer_path
        If Not _title Is Nothing Then NewRow_report("title") = _title
        If Not _sql_query Is Nothing Then NewRow_report("sql_query") = _sql_query
        If _tab_id <> Nothing Then NewRow_report("tab_id") = _tab_id
        If Not _tab_msg Is Nothing Then NewRow_report("tab_msg") = _tab_msg
        If Not _mreports_param01 Is Nothing Then NewRow_report("mreports_param01") = _mreports_param01
        If Not _mreports_param02 Is Nothing Then NewRow_report("mreports_param02") = _mreports_param02
        If Not _mreports_param03 Is Nothing Then NewRow_report("mreports_param03") = _mreports_param03
        If Not _mreports_param04 Is Nothing Then NewRow_report("mreports_param04") = _mreports_param04
        If Not _mreports_param05 Is Nothing Then NewRow_report("mreports_param05") = _mreports_param05
        If Not _mreports_param06 Is Nothing Then NewRow_report("mreports_param06") = _mreports_param06
        If Not _mreports_param07 Is Nothing Then NewRow_report("mreports_param07") = _mreports_param07
        If Not _mreports_param08 Is Nothing Then NewRow_report("mreports_param08") = _mreports_param08
        If Not _mreports_param09 Is Nothing Then NewRow_report("mreports_param09") = _mreports_param09
        If Not _embedded_eval Is Nothing Then NewRow_report("embedded_eval") = _embedded_eval
        If _find_array_nrelements.HasValue Then NewRow_report("find_array_nrelements") = _find_array_nrelements
        If _find_array_nrrecords.HasValue Then NewRow_report("find_array_nrrecords") = _find_array_nrrecords
        If _foundset_size.HasValue Then NewRow_report("foundset_size") = _foundset_size
        If Not _foundset_pks Is Nothing Then NewRow_report("foundset_pks") = _foundset_pks
        If _foundset_use.HasValue Then NewRow_report("foundset_use") = _foundset_use
        If _report_file_join_id <> Nothing Then NewRow_report("report_file_join_id") = _report_file_join_id
        If _flag_public.HasValue Then NewRow_report("flag_public") = _flag_public
        If Not _find_array Is Nothing Then NewRow_report("find_array") = _find_array
        If Not _find_array_dataproviders Is Nothing Then NewRow_report("find_array_dataproviders") = _find_array_dataproviders
        If _shuffle.HasValue Then NewRow_report("shuffle") = _shuffle
        If _flag_active.HasValue Then NewRow_report("flag_active") = _flag_active
        If _IsCustom.HasValue Then NewRow_report("IsCustom") = _IsCustom
        If Not _mreports_param10 Is Nothing Then NewRow_report("mreports_param10") = _mreports_param10
        If Not _mreports_param11 Is Nothing Then NewRow_report("mreports_param11") = _mreports_param11
        If Not _mreports_param12 Is Nothing Then NewRow_report("mreports_param12") = _mreports_param12

        NewRow_report.EndEdit()

        'add the row
        _ds_report.Tables(0).Rows.Add(NewRow_report)

        'update the data
        _da_report.Update(_ds_report)
        ' Update sends the added row as an INSERT through the command builder. Reaching this line
        ' means the insert succeeded, since any failure throws first.
        Return True

    End Function

    ''' <summary>
    ''' Overwrites the columns of an existing report, selected by p_id, with the fields that were
    ''' set. It returns False when no row has that ID.
    ''' </summary>
    Public Function Update_report(ByVal p_id As Guid) As Boolean

        'get the data
        _da_report = New SqlDataAdapter("SELECT * FROM report WHERE report_id = '" & p_id.ToString() & "';", CType(Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet()

        ' The Guid's ToString output contains only hex digits and dashes, so the quoted literal
        ' stays well formed.
        _da_report.Fill(_ds_report)
        _cmdBuilder = New SqlCommandBuilder(_da_report)

        ' An empty result means no report has this ID. Nothing is written, and the method returns
        ' False.
        If _ds_report.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Dim MyRow_report As DataRow
            MyRow_report = _ds_report.Tables(0).Rows(0)
            MyRow_report.BeginEdit()

            If _ol_client_id.HasValue Then MyRow_report("ol_client_id") = _ol_client_id
            ' If report_id was set to a value other than p_id, the row's key itself is
            ' overwritten.
            If _report_id <> Nothing Then MyRow_report("report_id") = _report_id
            If Not _name Is Nothing Then MyRow_report("name") = _name
            If Not _description Is Nothing Then MyRow_report("description") = _description
            If _sort_order.HasValue Then MyRow_report("sort_order") = _sort_order
            If Not _code Is Nothing Then MyRow_report("code") = _code
            If _user_id <> Nothing Then MyRow_report("user_id") = _user_id
            If Not _report_type Is Nothing Then MyRow_report("report_type") = _report_type
            If _flag_default.HasValue Then MyRow_report("flag_default") = _flag_default
            If Not _query_select Is Nothing Then MyRow_report("query_select") = _query_select
            If Not _query_from Is Nothing Then MyRow_report("query_from") = _query_from
            If Not _query_where Is Nothing Then MyRow_report("query_where") = _query_where
            If Not _query_order Is Nothing Then MyRow_report("query_order") = _query_order
            If _parent_id <> Nothing Then MyRow_report("parent_id") = _parent_id
            If Not _query_order_display Is Nothing Then MyRow_report("query_order_display") = _query_order_display
            If Not _base_table_name Is Nothing Then MyRow_report("base_table_name") = _base_table_name
            If _flag_system.HasValue Then MyRow_report("flag_system") = _flag_system
            If Not _output_format Is Nothing Then MyRow_report("output_format") = _output_format
            If Not _preview_image Is Nothing Then MyRow_report("preview_image") = _preview_image
            If Not _report_category_id Is Nothing Then MyRow_report("report_category_id") = _report_category_id
            If Not _header_path Is Nothing Then MyRow_report("header_path") = _header_path
            If Not _footer_path Is Nothing Then MyRow_report("footer_path") = _footer_path
            If Not _title Is Nothing Then MyRow_report("title") = _title
            If Not _sql_query Is Nothing Then MyRow_report("sql_query") = _sql_query
            If _tab_id <> Nothing Then MyRow_report("tab_id") = _tab_id
            If Not _tab_msg Is Nothing Then MyRow_report("tab_msg") = _tab_msg
            If Not _mreports_param01 Is Nothing Then MyRow_report("mreports_param01") = _mreports_param01
            If Not _mreports_param02 Is Nothing Then MyRow_report("mreports_param02") = _mreports_param02
            If Not _mreports_param03 Is Nothing Then MyRow_report("mreports_param03") = _mreports_param03
            If Not _mreports_param04 Is Nothing Then MyRow_report("mreports_param04") = _mreports_param04
            If Not _mreports_param05 Is Nothing Then MyRow_report("mreports_param05") = _mreports_param05
            If Not _mreports_param06 Is Nothing Then MyRow_report("mreports_param06") = _mreports_param06
            If Not _mreports_param07 Is Nothing Then MyRow_report("mreports_param07") = _mreports_param07
            If Not _mreports_param08 Is Nothing Then MyRow_report("mreports_param08") = _mreports_param08
            If Not _mreports_param09 Is Nothing Then MyRow_report("mreports_param09") = _mreports_param09
            If Not _embedded_eval Is Nothing Then MyRow_report("embedded_eval") = _embedded_eval
            If _find_array_nrelements.HasValue Then MyRow_report("find_array_nrelements") = _find_array_nrelements
            If _find_array_nrrecords.HasValue Then MyRow_report("find_array_nrrecords") = _find_array_nrrecords
            If _foundset_size.HasValue Then MyRow_report("foundset_size") = _foundset_size
            If Not _foundset_pks Is Nothing Then MyRow_report("foundset_pks") = _foundset_pks
            If _foundset_use.HasValue Then MyRow_report("foundset_use") = _foundset_use
            If _report_file_join_id <> Nothing Then MyRow_report("report_file_join_id") = _report_file_join_id
            If _flag_public.HasValue Then MyRow_report("flag_public") = _flag_public
            If Not _find_array Is Nothing Then MyRow_report("find_array") = _find_array
            If Not _find_array_dataproviders Is Nothing Then MyRow_report("find_array_dataproviders") = _find_array_dataproviders
            If _shuffle.HasValue Then MyRow_report("shuffle") = _shuffle
            If _flag_active.HasValue Then MyRow_report("flag_active") = _flag_active
            If _IsCustom.HasValue Then MyRow_report("IsCustom") = _IsCustom
            If Not _mreports_param10 Is Nothing Then MyRow_report("mreports_param10") = _mreports_param10
            If Not _mreports_param11 Is Nothing Then MyRow_report("mreports_param11") = _mreports_param11
            If Not _mreports_param12 Is Nothing Then MyRow_report("mreports_param12") = _mreports_param12

            MyRow_report.EndEdit()

            'update the data
            _da_report.Update(_ds_report)
            ' The UPDATE sent by Update covers only this row and is derived from the SELECT *
            ' columns, which must include the table's primary key for the command builder to build
            ' it.
            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes the report with the given ID. The result is True when ExecuteSql returns a nonzero
    ''' value.
    ''' </summary>
    Public Function Delete_report(ByVal p_id As Guid) As Boolean

        Dim SQL As String = "DELETE FROM report WHERE report_id = '" & p_id.ToString() & "';"
        Dim cmdSQL As New SQLNative
        Return cmdSQL.ExecuteSql(SQL, False) <> 0

    End Function

#End Region

    Public Shared Function GetReportName(ByVal rpID As String) As String
        Dim cmdSql As New SQLNative
        ' A report with flag_system 0 and IsCustom 1 is shown by its title; every other report is
        ' shown by its name.
        Dim SQL As String = "select Case WHEN flag_system=0 AND IsCustom =1 THEN title else name END AS name from report where report_id='" + Replace(rpID, "'", "''") + "';"
        Return cmdSql.ExecuteScalar(SQL)
    End Function

    ''' <summary>
    ''' Looks up a report's ID by exact name. When nothing matches, the result is Guid.Empty.
    ''' </summary>
    Public Shared Function GetReportID(ByVal ReportName As String) As Guid
        Dim cmdSql As New SQLNative
        Dim SQL As String = "select report_id from report where name='" + Replace(ReportName, "'", "''") + "';"
        Dim ResultObject As Object = cmdSql.ExecuteScalar(SQL)

        ' Returning Nothing from a function typed As Guid gives Guid.Empty, which callers can test
        ' for.
        If ResultObject Is Nothing Then
            Return Nothing
        Else
            Return ResultObject
        End If
    End Function

    ''' <summary>
    ''' True when the ID belongs to a report that has a name, has no sql_query, and is the parent_id
    ''' of at least one other report. Such a report serves as a grouping node rather than a runnable
    ''' query.
    ''' </summary>
    Public Shared Function fp_IsCategory(ByVal pRptID As String) As Boolean
        Dim sSQL As String
        ' The subquery counts the report's children. A report with three children and a NULL
        ' sql_query counts as 1, so the result is True.
        sSQL = "SELECT count(report_id) FROM report R WHERE (name is not null) AND sql_query IS NULL AND"
        sSQL &= "(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) > 0 AND report_id = '" & Replace(pRptID, "'", "''") & "';"

        sSQL = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"))

        ' A missing or non-numeric result is treated as 0, so an unknown ID returns False instead
        ' of failing the comparison.
        If Not IsNumeric(sSQL) Then
            sSQL = 0
        End If

        If sSQL > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
