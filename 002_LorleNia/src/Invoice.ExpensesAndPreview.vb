Imports System.Web.UI
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Invoice

    Private Shared Function getUnbilledExpenseSlips(ByRef objInv As Invoice, ByVal pCutOffDateStart As String, ByVal pCutOffDateEnd As String)
        Dim dtExpenses As New DataTable
        Dim strSQL As String = ""
        Dim dr As DataRow
        Dim sSQL As String
        Dim flag_slip_approval As Int16

        strSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C " _
            & "WHERE TE.ol_client_id = 1 " _
            & "AND TE.project_id = '" & objInv.project_id.ToString & "' " _
            & "AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%slip_nocharge%') " _
            & "AND (TE.charge_status_id <>-1 AND TE.charge_status_id IS NOT NULL) " _
            & "AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " _
            & "AND TE.slip_type_id = 2 "

        ' ISNULL makes a project with no flag_slip_approval value read as 0, so approval is then
        ' not required.
        sSQL = "SELECT ISNULL(flag_slip_approval,0) From project " _
        & "WHERE project_id='" & objInv.project_id.ToString & "'"

        flag_slip_approval = gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))

        ' When the project requires slip approval, only slips with flag_approved = 1 are listed.
        If flag_slip_approval = 1 Then
            strSQL = strSQL & "AND TE.flag_approved =1 "
        End If

        ' A start date that does not parse, such as an empty string, leaves only the upper bound,
        ' so every qualifying slip up to the end date is included. The end date is used as given
        ' in both branches.
        If IsDate(pCutOffDateStart) Then
            strSQL = strSQL & "AND TE.slip_date >= '" & Replace(pCutOffDateStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        Else
            strSQL = strSQL & " AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        End If

        'ADD 12/8/2010
        strSQL = strSQL & " ORDER BY TE.slip_date ASC "

        ' The ORDER BY puts the ids in the list oldest slip first.
        dtExpenses = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        ' Each id is wrapped in single quotes and followed by ", " so that later methods can
        ' splice the list straight into an IN (...) clause. The text is appended to whatever
        ' expenseSQLQuery already holds.
        If dtExpenses IsNot Nothing AndAlso dtExpenses.Rows.Count > 0 Then
            For Each dr In dtExpenses.Rows
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= dr(0).ToString
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= ", "
            Next
        End If

        If Not objInv.expenseSQLQuery = "" Then
            ' Remove from the last comma drops the trailing ", ". For ids A and B, "'A', 'B', "
            ' becomes "'A', 'B'". If no rows were found and the field started empty, it stays
            ' empty.
            objInv.expenseSQLQuery = objInv.expenseSQLQuery.Remove(objInv.expenseSQLQuery.LastIndexOf(","))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Zeroes invoiced_amount on every listed slip whose flag_reimbursable is 1. Percentage markup
    ''' in applyExpMarkup is computed from invoiced_amount, so a slip zeroed here before that call
    ''' ends up with a markup of 0. Returns True in all cases.
    ''' </summary>
    Private Shared Function setNonReimbExpenses(ByVal objInv As Invoice)
        'Flag all non reimbursable expenses
        Dim dtExp As New DataTable
        Dim nsql As New SQLNative
        Dim strSQL As String
        Dim r As Integer



        strSQL = "SELECT time_expense_id, flag_reimbursable FROM time_expense" _
            & " WHERE time_expense_id IN (" & objInv.expenseSQLQuery & ")"

        dtExp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        ' A query that yields no table leaves every slip unchanged.
        If dtExp Is Nothing Then
            Return True
        End If


        For r = 0 To dtExp.Rows.Count - 1

            ' flag_reimbursable = 1 marks a non-reimbursable slip (the slip page's "Client NR" box,
            ' the list's Non Reimbursable link), so those slips are billed at 0.
            If dtExp.Rows(r)("flag_reimbursable") & "" = "1" Then

                strSQL = "UPDATE time_expense SET invoiced_amount = 0" _
                           & " WHERE time_expense_id = '" & dtExp.Rows(r)("time_expense_id").ToString & "'"

                ' One UPDATE is issued per flagged slip, keyed by its time_expense_id.
                nsql.ExecuteSql(strSQL, False)

            End If

        Next


        Return True

    End Function

    ''' <summary>
    ''' Works out a markup for each listed slip, stores it in that slip's markup column, and adds
    ''' the sum to expense_markup_amount. With expense_markup_by 0 and flag_markup 1, markup =
    ''' invoiced_amount × expenseMarkup; for example, 200 × 0.1 = 20. With expense_markup_by 1,
    ''' flag_markup 1 and a non-zero amount, the flat expenseMarkup is applied per slip. In any
    ''' other case the markup is 0.
    ''' </summary>
    Private Shared Function applyExpMarkup(ByRef objInv As Invoice)
        Dim decMarkup As Decimal
        Dim dtExpense As New DataTable
        Dim nsql As New SQLNative

        Dim strsql As String

        Dim s As Integer
        Dim decTotalExpMarkup As Decimal = 0


        strsql = "SELECT time_expense_id, flag_markup, invoiced_amount FROM time_expense " _
            & "WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        dtExpense = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)

        If dtExpense IsNot Nothing Then
            For s = 0 To dtExpense.Rows.Count - 1
                ' Appending "" turns a DBNull flag into an empty string, so a null flag_markup
                ' counts as not marked up.
                If objInv.expense_markup_by = 0 And dtExpense.Rows(s)("flag_markup") & "" = "1" Then
                    ' A null invoiced_amount gives a percentage markup of 0 rather than an
                    ' exception.
                    decMarkup = If(IsDBNull(dtExpense.Rows(s)("invoiced_amount")), 0D, CDec(dtExpense.Rows(s)("invoiced_amount")) * objInv.expenseMarkup)
                Else
                    If objInv.expense_markup_by = 1 And dtExpense.Rows(s)("flag_markup") & "" = "1" And dtExpense.Rows(s)("invoiced_amount") & "" <> "0" Then
                        decMarkup = objInv.expenseMarkup
                    Else
                        decMarkup = 0
                    End If
                End If

                decTotalExpMarkup += decMarkup

                ' The markup is written even when it is 0, which overwrites any value stored by an
                ' earlier run.
                strsql = "UPDATE time_expense SET markup = " & decMarkup & " WHERE time_expense_id = '" & dtExpense.Rows(s)("time_expense_id").ToString & "'"
                nsql.ExecuteSql(strsql, False)


            Next

        End If


        ' The total is held as Decimal while summing and converted to Double once.
        objInv.expense_markup_amount = CDbl(decTotalExpMarkup)


        Return True

    End Function

    ''' <summary>
    ''' Passes each listed slip row to applyTax and reads objInv.tax1 and objInv.tax2 right after
    ''' each call, so those two fields hold only the last row's values once the loop ends. The
    ''' per-row values are summed into expenseTax1, expenseTax2 and their total.
    ''' </summary>
    Private Shared Function applyTax_expense(ByRef objInv As Invoice)

        Dim t1 As Double
        Dim t2 As Double
        Dim dtExpensetax As New DataTable

        Dim strsql As String

        Dim s As Integer
        Dim totalTax1Expense As Double = 0
        Dim totalTax2Expense As Double = 0

        ' Added Invoice Amount 21-05-2014
        strsql = "SELECT  time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"
        ' The row handed to applyTax carries markup, with nulls read as 0. Running applyExpMarkup
        ' first therefore makes its stored markup visible to applyTax.
        dtExpensetax = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)

        If dtExpensetax IsNot Nothing Then
            For s = 0 To dtExpensetax.Rows.Count - 1
                applyTax(dtExpensetax.Rows(s), objInv)
                t1 = objInv.tax1
                t2 = objInv.tax2
                totalTax1Expense = totalTax1Expense + t1
                totalTax2Expense = totalTax2Expense + t2
            Next
        End If

        objInv.expenseTax1 = totalTax1Expense
        objInv.expenseTax2 = totalTax2Expense
        ' getTotal_expense adds this total into expenseTotal_withTax, so this method must run
        ' before it.
        objInv.expenseTaxTotal = totalTax1Expense + totalTax2Expense

        Return True

    End Function

    ''' <summary>
    ''' Folds each slip's stored markup into its invoiced_amount, writes the new amount back, and
    ''' sums the amounts into expenseTotal. For example, invoiced 200 plus markup 20 is saved and
    ''' counted as 220. The stored invoiced_amount now includes markup, which
    ''' completeNewInvoiceRecord offsets by subtracting expense_markup_amount.
    ''' </summary>
    Private Shared Function getTotal_expense(ByRef objInv As Invoice)
        Dim nsql As New SQLNative

        Dim dtExpense As New DataTable
        Dim strsql As String

        strsql = "SELECT time_expense_id, ISNULL(invoiced_amount,0) As invoiced_amount, ISNULL(markup,0) As markup FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"

        dtExpense = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)

        Dim s As Integer
        Dim TotalExpense As Decimal

        If dtExpense IsNot Nothing Then
            For s = 0 To dtExpense.Rows.Count - 1
                strsql = "UPDATE time_expense SET invoiced_amount = "
                ' The sum is computed on the in-memory row first, so both the running total and
                ' the UPDATE use the marked-up value.
                dtExpense.Rows(s)("invoiced_amount") = dtExpense.Rows(s)("invoiced_amount") + dtExpense.Rows(s)("markup")
                TotalExpense += dtExpense.Rows(s)("invoiced_amount")

                ' Because the SELECT applies ISNULL, markup is never DBNull here, so every row is
                ' written back.
                If Not dtExpense.Rows(s)("markup") Is DBNull.Value Then
                    strsql = strsql & dtExpense.Rows(s)("invoiced_amount").ToString
                    strsql = strsql & " WHERE time_expense_id = '" & dtExpense.Rows(s)("time_expense_id").ToString & "'"
                    nsql.ExecuteSql(strsql, False)
                End If
            Next

        End If

        objInv.expenseTotal = CDbl(TotalExpense)
        ' Uses expenseTaxTotal as left by applyTax_expense.
        objInv.expenseTotal_withTax = objInv.expenseTotal + objInv.expenseTaxTotal

        Return True
    End Function

    ''' <summary>
    ''' If the invoice is a legacy one with a stored file that exists, that file is downloaded and
    ''' True is returned. Otherwise it picks the report template and output format from
    ''' invoice_options, loads the report, and keeps the rendered result in Session("InvoicePDF").
    ''' When the options ask for a statement, it also prepares the statement report and a viewer URL
    ''' in session. It returns False only when no invoice_options row is found.
    ''' </summary>
    Public Shared Function gf_PreviewInvoice(ByVal pInvNo As String, Optional ByVal pIsEmail As Boolean = False, Optional ByVal pEmailString As String = "") As Boolean

        ' 04/06/2011 New VErsion

        Dim dtInvFile As New DataTable
        Dim sInvFilename As String
        Dim dt1 As DataTable
        Dim sSQL As String

        Dim is_legacy_invoice As String
        Dim is_draft As Boolean
        Dim is_DetailedDraft As Boolean
        Dim ireport As New report
        Dim dt As DataTable

        Dim newpage As New Page
        ' The current handler is used as the page for the file download below.
        newpage = HttpContext.Current.Handler

        With HttpContext.Current
            .Session("Temp_InvNum") = pInvNo
            .Session("IR_InvNum") = pInvNo
            .Session("ViewOption") = "VIEWER"
            .Session("CalledFrom") = "Invoices"
        End With

        ' Doubling single quotes lets the invoice number sit inside the quoted SQL literals used
        ' by every query below.
        Dim sInvNoSql As String = Replace(pInvNo, "'", "''")

        ' 06/06/2011 First check if there is existing invoices
        sSQL = "select invoice_filename, is_legacy_invoice, project_number,flag_finalized,flag_draft from invoice WHERE "
        sSQL = sSQL & "invoice_number='" & sInvNoSql & "'"


        dtInvFile = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

        If Not dtInvFile Is Nothing AndAlso dtInvFile.Rows.Count <> 0 Then
            is_legacy_invoice = dtInvFile.Rows(0)("is_legacy_invoice").ToString
            If is_legacy_invoice = "1" Then
                Dim sFilePath As String
                Dim dr_sFilePath As String
                sInvFilename = dtInvFile.Rows(0)("invoice_filename").ToString
                If dtInvFile.Rows(0)("flag_finalized").ToString = "1" Then
                    ' A finalized invoice is looked for under Finalized\<project number>\. A draft
                    ' is looked for under Drafts\; because that test runs second, it wins when
                    ' both flags are 1. With neither flag set, the subfolder is Nothing, which
                    ' concatenates as empty.
                    dr_sFilePath = "\Finalized\" & dtInvFile.Rows(0)("project_number").ToString & "\"
                End If
                If dtInvFile.Rows(0)("flag_draft").ToString = "1" Then
                    dr_sFilePath = "\Drafts\"
                End If


                sSQL = "SELECT invoices_path_pc, invoices_path_mac FROM invoice_defaults"

                dtInvFile = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)


                If Not dtInvFile Is Nothing AndAlso dtInvFile.Rows.Count > 0 Then
                    ' The PC base path is tried first, with the Finalized or Drafts subfolder
                    ' appended.
                    sFilePath = dtInvFile.Rows(0)("invoices_path_pc").ToString & dr_sFilePath & sInvFilename
                    If Not sFilePath = "" Then
                        Dim fi As New FileInfo(sFilePath)

                        If fi.Exists Then
                            sInvFilename = sFilePath
                        Else
                            ' The fallback takes the Mac base path, turns "/" into "\", and joins
                            ' the file name directly, without the subfolder.
                            sFilePath = dtInvFile.Rows(0)("invoices_path_mac").ToString.Replace("/", "\") & "\" & sInvFilename
                            fi = New FileInfo(sFilePath)

                            If fi.Exists Then
                                sInvFilename = sFilePath
                            Else
                                ' An empty name means neither file exists, so the invoice is
                                ' rendered from its template below.
                                sInvFilename = ""
                            End If

                        End If
                    End If

                    If Not sInvFilename = "" Then
                        Document.gf_DownloadFile(newpage, sInvFilename, "")
                        Return True
                    End If
                End If
            End If
        End If
        ' END  06/06/2011 First check if there is existing invoices


        sSQL = "select PB.invoice_output, file_name, is_invoice, flag_include_statement, P.project_number, P.project_id, " _
            & "(SELECT TOP 1 [file_name] FROM pref_document_template WHERE " _
            & "ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " " _
            & "AND (is_invoice = 1 OR is_invoice = 2) AND ISNULL([is_system_folder],0) <> 1) As alt_file_name from " _
            & "invoice_options PB LEFT JOIN pref_document_template PDT " _
            & "ON PB.invoice_report=PDT.pref_document_template_id INNER JOIN project P ON PB.project_id=P.project_id " _
            & "where PB.project_id=(select top(1) project_id from invoice where invoice_number='" & sInvNoSql & "') " _
            & "AND PB.invoice_id = (SELECT invoice_id FROM invoice WHERE invoice_number = '" & sInvNoSql & "')"

        ' Joins this invoice's invoice_options row to its template and project. alt_file_name is
        ' the first non-system template of this client with is_invoice 1 or 2, and it is used
        ' later when the options name no template.
        dt1 = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        If dt1 Is Nothing OrElse dt1.Rows.Count = 0 Then
            Return False
        End If

        ' Check for invoice options:
        If dt1.Rows(0)("invoice_output").ToString = "" Then
            ' When no output is set, the client's first non-system is_invoice = 1 template is
            ' written to project_bill. dt1 was already read, so this preview still uses the values
            ' loaded above.
            sSQL = "SELECT TOP 1 pref_document_template_id FROM pref_document_template WHERE ol_client_id = " _
            & HttpContext.Current.Session("gs_ol_client") & " AND (is_invoice = 1) AND ISNULL([is_system_folder],0) <> 1"
            Dim return_doc_template_id As String = gf_ExecuteQueryScalar(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If Not return_doc_template_id = "" Then
                'update project bill table for this invoice with defualt invoice report
                sSQL = "UPDATE project_bill SET invoice_report = '" & return_doc_template_id & "' WHERE project_id = '" _
                    & dt1.Rows(0)("project_id").ToString & "'"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

            End If
        End If

        ' Output code 0 selects PDF and 1 selects RTF; any other number selects VIEWER. A
        ' non-numeric value leaves sViewOption as the report object set it.
        If IsNumeric(dt1.Rows(0)("invoice_output").ToString) Then
            Select Case dt1.Rows(0)("invoice_output").ToString
                Case Is = "0"
                    ireport.sViewOption = "PDF"
                    HttpContext.Current.Session("ViewOption") = "PDF"
                Case Is = "1"
                    ireport.sViewOption = "RTF"
                    HttpContext.Current.Session("ViewOption") = "RTF"
                Case Else
                    ireport.sViewOption = "VIEWER"
                    HttpContext.Current.Session("ViewOption") = "VIEWER"
            End Select
        End If

        ' VIEWER and empty both become PDF, so in practice every code other than 1 renders as PDF.
        If ireport.sViewOption = "VIEWER" OrElse ireport.sViewOption = "" Then ' Changing VIEW option to VIEWER 04/28/2011
            ireport.sViewOption = "PDF"
            HttpContext.Current.Session("ViewOption") = "PDF"
        End If

        ' An e-mail request overrides whatever format was chosen above.
        If pIsEmail Then
            ireport.sViewOption = "EMAIL"
            HttpContext.Current.Session("ViewOption") = "EMAIL"
        End If

        Dim IsInvoice As String = dt1.Rows(0).Item("is_invoice").ToString

        HttpContext.Current.Session("isCustomInvoice") = False
        HttpContext.Current.Session("isCustomReport") = "False"


        ' Templates with is_invoice 2 are resolved as custom .rpc files. In HOST mode they come
        ' from the upload path plus DBID; otherwise they come from the relative Custom folder.
        If IsInvoice = "2" Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                HttpContext.Current.Session("isCustomInvoice") = True
                ireport.ReportPath = CStr(HttpContext.Current.Session("UPLOADPATH") _
                                    + HttpContext.Current.Session("DBID") + "\" _
                                    + "Custom Reports\" _
                                    & dt1.Rows(0).Item("file_name").ToString & ".rpc")
            Else
                ireport.ReportPath = "..\ReportCenter\Reports\Custom\" & dt1.Rows(0).Item("file_name").ToString() & ".rpc"
            End If

        Else
            ' 07/21/2010 Change: if custom report is not rtf
            Try

                ' For other templates, an .RTF or .RPC extension is removed, both in
                ' pref_document_template and in dt1, so that ".rpc" is appended only once further
                ' down. For example, "myinv.rtf" becomes "MYINV". Any error here is ignored and
                ' the name is used as read.
                Dim type_inv As Byte = 0
                Dim file_name_upper As String
                If dt1.Rows(0).Item("file_name").ToString.ToUpper().Contains(".RTF") Then
                    type_inv = 1
                ElseIf dt1.Rows(0).Item("file_name").ToString().ToUpper().Contains(".RPC") Then
                    type_inv = 2
                End If

                If type_inv <> 0 Then
                    file_name_upper = dt1.Rows(0).Item("file_name").ToString().ToUpper()

                    Dim replace As String
                    If type_inv = 1 Then
                        replace = ".RTF"
                    ElseIf type_inv = 2 Then
                        replace = ".RPC"
                    End If


                    ' The match ignores case, and the stored name is upper-cased as a side effect.
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), "update pref_document_template set file_name=REPLACE(upper(file_name),'" & replace & "','') where UPPER(file_name) ='" & file_name_upper.Replace("'", "''") & "'")
                    dt1.Rows(0).Item("file_name") = file_name_upper.Replace(replace, "")
                End If
            Catch ex As Exception

            End Try

        End If
        ' 02/06/2012 added flag_DetailedDraft

        dt = New DataTable
        ' ISNULL makes missing flags "0". The conversion of "0" or "1" to Boolean gives False or
        ' True.
        sSQL = "select ISNULL(flag_draft,0) AS flag_draft, ISNULL(flag_DetailedDraft,0) AS flag_DetailedDraft from invoice WHERE invoice_number='" & sInvNoSql & "'"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)

        If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
            is_draft = (dt.Rows(0)("flag_draft").ToString)
            is_DetailedDraft = (dt.Rows(0)("flag_DetailedDraft").ToString)
        End If


        ' A detailed draft built on template Type A or Type B uses the matching Detailed report
        ' instead of the path chosen above.
        If is_draft And is_DetailedDraft And (dt1.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE A" Or dt1.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE B") Then
            ' 02/06/2012 added flag_DetailedDraft 
            If dt1.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE A" Then
                ireport.ReportPath = "..\ReportCenter\Reports\Invoice Type A Detailed.rpc"
            ElseIf dt1.Rows(0)("file_name").ToString.ToUpper = "INVOICE TYPE B" Then
                ireport.ReportPath = "..\ReportCenter\Reports\Invoice Type B Detailed.rpc"
            End If
        Else
            ' The path is rebuilt here in every other case, including is_invoice 2, where it
            ' repeats the formula used above. When the options name no template, alt_file_name is
            ' used instead.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If dt1.Rows(0)("file_name").ToString = String.Empty Then
                    If IsInvoice = "2" Then
                        ireport.ReportPath = CStr(HttpContext.Current.Session("UPLOADPATH") _
                                            + HttpContext.Current.Session("DBID") + "\" _
                                             + "Custom Reports\" _
                                            & dt1.Rows(0).Item("alt_file_name").ToString & ".rpc")
                    Else
                        ireport.ReportPath = "..\ReportCenter\Reports\" & dt1.Rows(0).Item("alt_file_name").ToString & ".rpc"
                    End If
                Else
                    If IsInvoice = "2" Then
                        ireport.ReportPath = CStr(HttpContext.Current.Session("UPLOADPATH") _
                                            + HttpContext.Current.Session("DBID") + "\" _
                                            + "Custom Reports\" _
                                            & dt1.Rows(0).Item("file_name").ToString & ".rpc")
                    Else
                        ireport.ReportPath = "..\ReportCenter\Reports\" & dt1.Rows(0).Item("file_name").ToString & ".rpc"
                    End If
                End If
            Else
                If dt1.Rows(0)("file_name").ToString = String.Empty Then
                    If IsInvoice = "2" Then
                        ireport.ReportPath = "..\ReportCenter\Reports\Custom\" & dt1.Rows(0).Item("alt_file_name").ToString() & ".rpc"
                    Else
                        ireport.ReportPath = "..\ReportCenter\Reports\" & dt1.Rows(0).Item("alt_file_name").ToString() & ".rpc"
                    End If
                Else
                    If IsInvoice = "2" Then
                        ireport.ReportPath = "..\ReportCenter\Reports\Custom\" & dt1.Rows(0).Item("file_name").ToString() & ".rpc"
                    Else
                        ireport.ReportPath = "..\ReportCenter\Reports\" & dt1.Rows(0).Item("file_name").ToString() & ".rpc"
                    End If
                End If


                ' 02/06/2012 end of flag_detaileddraft
            End If
        End If


        HttpContext.Current.Session("CalledFrom") = "Invoices"
        ' The report is loaded with the e-mail string passed through.
        ireport.Load_report(Nothing, False, Nothing, Nothing, False, Nothing, True, "", "", pEmailString, "")

        ' The rendered report is kept in session for the page that displays or sends it.
        HttpContext.Current.Session("InvoicePDF") = ireport.RptDoc_view_report

        If dt1.Rows(0)("flag_include_statement") & "" = "1" Then
            Dim selectionFormula As String
            Dim sessionName As String

            Dim RptName As String = "Invoice Statement"
            Dim selection_oper As String = "0"
            ' The statement covers the project's other invoices. For project "P100" and invoice
            ' "INV7" the formula is {Report_DataTable.PROJNO}="P100" And {Report_DataTable.INVNO}
            ' <> "INV7".
            selectionFormula = "{Report_DataTable.PROJNO}=" & Chr(34) & dt1.Rows(0)("project_number").ToString & Chr(34) & " And {Report_DataTable.INVNO} <> " & Chr(34) & pInvNo & Chr(34)
            sessionName = "ReportDocument_" & RptName

            newpage = New Page
            newpage = HttpContext.Current.Handler
            ' An empty string returned by PrintReport is treated as success. Anything else skips
            ' the statement, but the invoice preview still returns True.
            If report.PrintReport(RptName, CType(selection_oper, Int16), selectionFormula, Nothing, Nothing, Nothing, False, "", "") = String.Empty Then

                HttpContext.Current.Session("CalledFrom") = "Invoices"
                HttpContext.Current.Session("ViewOption") = ireport.sViewOption

                ' The statement is used only if PrintReport left a document under
                ' "ReportDocument_Invoice Statement". The viewer URL and its query string are kept
                ' in session for the caller to open.
                If Not HttpContext.Current.Session(sessionName) Is Nothing Then

                    Dim query1 As String = "CalledFrom=REPORTS^"
                    query1 += "ViewOption=PDF"

                    Dim InvoiceStatement As String = "../ReportCenter/ReportCenter/ReportView.aspx?SessionName=" & HttpUtility.UrlEncode(sessionName) & "*Test2*status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1*width=1000"

                    HttpContext.Current.Session("isInvoiceStatement") = InvoiceStatement
                    HttpContext.Current.Session("isInvoiceStatementSession") = query1
                End If
            End If

        End If

        Return True

    End Function

End Class
