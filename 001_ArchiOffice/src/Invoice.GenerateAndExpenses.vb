' Builds an invoice for one project from its stored billing settings, and provides the expense
' steps and preview launch used around invoice creation. gf_GenerateInvoice reads the project_bill
' row, replaces non-numeric settings with zero, fills an Invoice object with cut-off dates,
' display flags, adjustment and cap values, and then passes it to gf_CreateInvoice. The private
' expense helpers share state only through the Invoice object. getUnbilledExpenseSlips builds
' expenseSQLQuery, a comma-separated list of quoted slip ids, and setNonReimbExpenses,
' applyExpMarkup, applyTax_expense and getTotal_expense each place that list inside an IN clause
' and update the same time_expense rows. getTotal_expense folds stored markup into invoiced_amount
' and rounds the expense tax total, so markup and tax must already be computed. gf_PreviewInvoice
' opens the report page in a new browser window, and the web session supplies the connection and
' user context throughout.
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class Invoice

#Region "Functions"

    ''' <summary>
    ''' Returns the new invoice number when gf_CreateInvoice reports 0, and an empty string when it
    ''' reports 1, when an exception occurs, or when pShowMsg is False. With pShowMsg True, any
    ''' other flag comes back as text, and a project with no billing row gives "0" because
    ''' ReturnFlag keeps its default.
    ''' </summary>
    Public Shared Function gf_GenerateInvoice(ByVal pProjId As String, ByVal pPage As Web.UI.Page, ByVal sDate As DateTime, Optional ByVal pCutOffStart As Date = Nothing,
                                            Optional ByVal pCutOffEnd As Date = Nothing, Optional ByVal pPreview As Boolean = False,
                                            Optional ByVal pShowMsg As Boolean = False, Optional ByVal pIsPermitted As Boolean = False, Optional ByVal sCustInvNum As String = "") As String

        Dim baseOnAmount As String = "Project Balance"
        Dim blnCutOff As Boolean = False
        Dim showRetainer, showBalanceDue As Boolean
        Dim objInv As Invoice = New Invoice()
        Dim dtProjectInfo As DataTable = New DataTable
        Dim invNo As Integer
        Dim pOutInvoiceNumber As String
        Dim cnGlobal As SqlConnection
        Dim ReturnFlag As Integer

        Try

            cnGlobal = Web.HttpContext.Current.Session("cnGlobal")

            dtProjectInfo = gf_GetDataTable2(cnGlobal, "SELECT * FROM project_bill WHERE project_id = '" & Replace(pProjId, "'", "''") & "'")

            If dtProjectInfo IsNot Nothing And dtProjectInfo.Rows.Count > 0 Then

                ' Concatenating with "" turns a DBNull into "", which is not "0", so a null
                ' invoice_balance_due counts as set.
                If dtProjectInfo.Rows(0)("invoice_balance_due") & "" <> "0" Then
                    baseOnAmount = "Invoice Total"
                End If

                ' Only the in-memory row is changed, so later numeric reads of these two columns
                ' in this method see 0 instead of a blank or text value.
                If Not IsNumeric(dtProjectInfo.Rows(0)("hourly_cap_amount").ToString) Then dtProjectInfo.Rows(0)("hourly_cap_amount") = 0
                If Not IsNumeric(dtProjectInfo.Rows(0)("expense_markup_amount").ToString) Then dtProjectInfo.Rows(0)("expense_markup_amount") = 0

                objInv.project_id = Guid.Parse(pProjId)
                objInv.ol_client_id = Web.HttpContext.Current.Session("gs_ol_client")

                ' An omitted optional Date arrives as Date.MinValue, so a missing start falls back
                ' to 01/01/2000 and a missing end to today. blnCutOff becomes True only when a
                ' start date is supplied.
                If pCutOffStart <> Date.MinValue Then
                    objInv.cutOffStart = gf_GetMeDate(pCutOffStart)
                    blnCutOff = True
                Else
                    objInv.cutOffStart = CDate("01/01/2000")
                End If

                If pCutOffEnd <> Date.MinValue Then
                    objInv.cutOffEnd = gf_GetMeDate(pCutOffEnd)
                Else
                    objInv.cutOffEnd = Today.Date
                End If

                objInv.invoice_date = gf_GetMeDate(sDate.ToString)

                objInv.invoice_method = dtProjectInfo.Rows(0)("invoice_method").ToString()

                objInv.user_id = Guid.Parse(Web.HttpContext.Current.Session("gs_user_id").ToString)


                objInv.expense_markup_by = dtProjectInfo.Rows(0)("expense_markup_by").ToString()

                objInv.invoice_message = dtProjectInfo.Rows(0)("invoice_message").ToString()
                objInv.alt_invoice_number = sCustInvNum

                If IsNumeric(dtProjectInfo.Rows(0)("expense_markup_amount").ToString) Then
                    objInv.expenseMarkup = dtProjectInfo.Rows(0)("expense_markup_amount").ToString
                End If

                If dtProjectInfo.Rows(0)("flag_invoice_time").ToString() = "1" Then
                    objInv.timeShow = True
                End If

                If dtProjectInfo.Rows(0)("flag_invoice_exp").ToString = "1" Then
                    objInv.expenseShow = True
                End If

                'Adjustments
                If dtProjectInfo.Rows(0)("adjustment_by").ToString = "0" Then
                    ' Only the stored value "0" selects a percentage; any other value, including
                    ' blank or null, selects a dollar amount.
                    objInv.adjustmentBy = "%"
                Else
                    objInv.adjustmentBy = "$"
                End If

                ' IIf evaluates both branches, and any non-numeric column value becomes 0.
                objInv.adjustmentApplyTo = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_apply_to").ToString), dtProjectInfo.Rows(0)("adjustment_apply_to").ToString, 0)
                objInv.adjustmentValue = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_amount").ToString), dtProjectInfo.Rows(0)("adjustment_amount").ToString, 0)
                objInv.adjustmentMethod = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_type").ToString), dtProjectInfo.Rows(0)("adjustment_type").ToString, 0)

                objInv.cap = 0
                objInv.capAmount = 0
                ' Both branches set cap and capAmount in the same way, and only the DSE/DPE method
                ' also sets the multiplier and its type.
                Select Case objInv.invoice_method
                    Case "Multiple of DSE/DPE" 'Special Case
                        objInv.cap = IIf(IsNumeric(dtProjectInfo.Rows(0)("flag_cap").ToString), dtProjectInfo.Rows(0)("flag_cap").ToString, 0)
                        objInv.capAmount = IIf(IsNumeric(dtProjectInfo.Rows(0)("hourly_cap_amount")), dtProjectInfo.Rows(0)("hourly_cap_amount"), 0)

                        objInv.dpesMult = IIf(IsNumeric(dtProjectInfo.Rows(0)("dsedpe_rate").ToString), dtProjectInfo.Rows(0)("dsedpe_rate").ToString, 0)
                        objInv.dpesType = dtProjectInfo.Rows(0)("dsedpe_type").ToString()
                    Case Else
                        objInv.cap = IIf(IsNumeric(dtProjectInfo.Rows(0)("flag_cap").ToString), dtProjectInfo.Rows(0)("flag_cap").ToString, 0)
                        objInv.capAmount = IIf(IsNumeric(dtProjectInfo.Rows(0)("hourly_cap_amount")), dtProjectInfo.Rows(0)("hourly_cap_amount"), 0)
                End Select

                ' A null flag_show_retainer becomes "" and so turns the retainer display on; only
                ' an explicit "0" turns it off.
                If dtProjectInfo.Rows(0)("flag_show_retainer") & "" <> "0" Then
                    showRetainer = True
                Else
                    showRetainer = False
                End If

                If dtProjectInfo.Rows(0)("invoice_balance_due") & "" <> "0" Then
                    showBalanceDue = True
                Else
                    showBalanceDue = False
                End If

                ' Only the text "1" enables the detailed draft; null or any other value gives 0.
                objInv.flag_detaileddraft = If(dtProjectInfo.Rows(0)("flag_show_detailed_draft").ToString & "" = "1", 1, 0)

                ReturnFlag = gf_CreateInvoice(True, objInv, blnCutOff, showRetainer, showBalanceDue, pOutInvoiceNumber, pIsPermitted, pPreview)
                ' A flag of 1 shows an alert and returns nothing; flags other than 0 and 1 fall
                ' through to the pShowMsg check below.
                If ReturnFlag = 0 Then
                    Return pOutInvoiceNumber
                ElseIf ReturnFlag = 1 Then
                    Alert.Show("Draft Invoice already there")
                    Return ""
                End If

            End If
            If pShowMsg Then
                ' The integer flag is converted to text for the String return, so flag 2 returns
                ' "2".
                Return ReturnFlag
            Else
                Return ""
            End If

        Catch ex As Exception
            ' Every failure is swallowed, so callers cannot tell an error from a project that
            ' produced no invoice.
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Collects expense slips (slip_type_id 2) for the project whose completion_image holds one of
    ''' three status markers and whose charge status is set and not -1. The join to user_table and
    ''' contact keeps only slips whose user has a contact row. Ids are appended to the existing
    ''' expenseSQLQuery without clearing it first, and the method always returns True.
    ''' </summary>
    Private Shared Function getUnbilledExpenseSlips(ByRef objInv As Invoice, ByVal pCutOffDateStart As String, ByVal pCutOffDateEnd As String)
        Dim dtExpenseSlips As DataTable = New DataTable
        Dim flag_slip_approval As Short
        Dim sql As String = ""

        sql = "SELECT TE.time_expense_id" &
        " FROM time_expense TE, [user_table] U, contact C" &
        " WHERE TE.ol_client_id = 1" &
        " AND TE.project_id = '" & objInv.project_id.ToString & "'" &
        " AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%slip_nocharge%')" &
        " AND (TE.charge_status_id <>-1 AND TE.charge_status_id IS NOT NULL)" &
        " AND U.contact_id = C.contact_id" &
        " AND TE.user_id = U.user_id" &
        " AND TE.slip_type_id = 2 "


        Dim slApproval As String = ""

        slApproval = "SELECT ISNULL(flag_slip_approval,0) From project WHERE project_id='" & objInv.project_id.ToString & "'"


        flag_slip_approval = gf_ExecuteQueryScalar(slApproval, HttpContext.Current.Session("cnGlobal"))
        ' When the project requires slip approval, only approved slips are included.
        If flag_slip_approval = 1 Then
            sql = sql & "AND TE.flag_approved =1 "

        End If

        '#Date Range
        If IsDate(pCutOffDateStart) Then
            ' With a valid start date, both bounds are inclusive. The clause starts without a
            ' leading space and relies on the trailing space already in the query text.
            sql = sql & "AND TE.slip_date >= '" & Replace(pCutOffDateStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        Else
            ' Without a usable start date, every qualifying slip up to the end date is taken.
            sql = sql & " AND TE.slip_date <= '" & Replace(pCutOffDateEnd, "'", "''") & "'"
        End If


        sql = sql & " ORDER BY TE.slip_date ASC "

        dtExpenseSlips = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

        If dtExpenseSlips IsNot Nothing AndAlso dtExpenseSlips.Rows.Count > 0 Then
            For Each dr As DataRow In dtExpenseSlips.Rows
                ' Ids A and B build "'A', 'B', " here. The Remove below cuts from the last comma
                ' onward, leaving "'A', 'B'".
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= dr.Item(0).ToString
                objInv.expenseSQLQuery &= "'"
                objInv.expenseSQLQuery &= ", "
            Next
        End If

        ' In VB a Nothing string equals "", so an empty or unset list skips the trim.
        If Not objInv.expenseSQLQuery = "" Then
            objInv.expenseSQLQuery = objInv.expenseSQLQuery.Remove(objInv.expenseSQLQuery.LastIndexOf(","))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Client non-reimbursable slips (flag_reimbursable = 1, the slip's "Client NR" box) are set
    ''' to an invoiced_amount of 0. The flat markup in applyExpMarkup skips zero-amount slips, so
    ''' this only affects them if it runs first.
    ''' </summary>
    Private Shared Function setNonReimbExpenses(ByVal objInv As Invoice)
        Dim query As String
        Dim dtNonReimbExp As New DataTable
        Dim csql As New SQLNative
        ' Reads only the slips collected in expenseSQLQuery and issues one UPDATE for each slip
        ' flagged as non-reimbursable. A null flag concatenates to "" and leaves the slip
        ' unchanged.
        query = "SELECT time_expense_id, flag_reimbursable" &
            " FROM time_expense" &
            " WHERE time_expense_id IN (" & objInv.expenseSQLQuery & ")"

        dtNonReimbExp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

        If dtNonReimbExp IsNot Nothing Then
            For i As Integer = 0 To dtNonReimbExp.Rows.Count - 1
                If dtNonReimbExp.Rows(i)("flag_reimbursable") & "" = "1" Then
                    query = "UPDATE time_expense SET invoiced_amount = 0 WHERE time_expense_id = '" & dtNonReimbExp.Rows(i)("time_expense_id").ToString & "'"
                    csql.ExecuteSql(query, False)
                End If
            Next
        End If

        Return True

    End Function


    ''' <summary>
    ''' Computes markup for each collected slip, writes it to that slip's markup column, and stores
    ''' the sum on the invoice. Every row is updated, including those with markup 0, so any earlier
    ''' markup is overwritten.
    ''' </summary>
    Private Shared Function applyExpMarkup(ByRef objInv As Invoice)
        Dim markup As Decimal

        Dim totalMarkup As Decimal = 0
        Dim dtExp As New DataTable
        Dim csql As New SQLNative

        Dim query As String

        'Calculate total value of markup
        query = "SELECT time_expense_id, flag_markup, invoiced_amount FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"


        dtExp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

        If dtExp IsNot Nothing Then
            For i As Integer = 0 To dtExp.Rows.Count - 1
                ' When markup_by is 0, invoiced_amount is multiplied by expenseMarkup, so 200 ×
                ' 0.1 gives 20. When markup_by is 1, each marked slip with a non-zero amount gets
                ' the flat value, so 15 adds 15 per slip. Slips whose flag_markup is null or not
                ' "1" get 0.
                If objInv.expense_markup_by = 0 And dtExp.Rows(i)("flag_markup") & "" = "1" Then
                    markup = dtExp.Rows(i)("invoiced_amount") * objInv.expenseMarkup
                ElseIf objInv.expense_markup_by = 1 And dtExp.Rows(i)("flag_markup") & "" = "1" And dtExp.Rows(i)("invoiced_amount") & "" <> "0" Then
                    markup = objInv.expenseMarkup
                Else
                    markup = 0
                End If
                totalMarkup = totalMarkup + markup

                'Update markup amount
                query = "UPDATE time_expense SET markup = " & markup & " WHERE time_expense_id = '" & dtExp.Rows(i)("time_expense_id").ToString & "'"
                csql.ExecuteSql(query, False)
            Next
        End If
        ' The Decimal sum is stored as a Double on the invoice.
        objInv.expense_markup_amount = Convert.ToDouble(totalMarkup)
        Return True

    End Function

    Private Shared Function applyTax_expense(ByRef objInv As Invoice)
        Dim taxTotal_expense1 As Double = 0, taxTotal_expense2 As Double = 0
        Dim dtTaxInfo_expense As New DataTable
        Dim tax1_expense, tax2_expense As Double


        Dim query As String
        ' ISNULL turns missing amounts, taxes, markup and tax flags into 0 before applyTax sees
        ' the row.
        query = "SELECT  time_expense_id, isnull(invoiced_amount,0) as invoiced_amount, slip_type_id, isnull(tax1,0) as tax1, isnull(tax2,0) as tax2, isnull(markup,0) as markup, " &
                                      "isnull(flag_tax1,0) as flag_tax1, isnull(flag_tax2,0) as flag_tax2 FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"


        dtTaxInfo_expense = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

        If dtTaxInfo_expense IsNot Nothing Then
            For i As Integer = 0 To dtTaxInfo_expense.Rows.Count - 1
                ' applyTax writes its result onto objInv.tax1 and objInv.tax2, which are read
                ' straight after each call as that slip's contribution and summed.
                applyTax(dtTaxInfo_expense.Rows(i), objInv)
                tax1_expense = objInv.tax1
                tax2_expense = objInv.tax2

                taxTotal_expense1 = taxTotal_expense1 + tax1_expense
                taxTotal_expense2 = taxTotal_expense2 + tax2_expense
            Next
        End If

        objInv.expenseTax1 = taxTotal_expense1
        objInv.expenseTax2 = taxTotal_expense2

        objInv.expenseTaxTotal = taxTotal_expense1 + taxTotal_expense2

        Return True
    End Function

    ''' <summary>
    ''' For each slip, adds markup into invoiced_amount, writes the new amount back, and sums the
    ''' results. Slip amounts 100 and 50 with markups 10 and 0 store 110 and 50 and give a total of
    ''' 160. Because the stored amount now includes the markup, running this again on the same slips
    ''' would add the markup a second time.
    ''' </summary>
    Private Shared Function getTotal_expense(ByRef objInv As Invoice)
        Dim total_expense As Decimal
        Dim dtInfo_expense As DataTable
        Dim csql As New SQLNative
        dtInfo_expense = New DataTable


        Dim query As String = "SELECT time_expense_id, ISNULL(invoiced_amount,0) As invoiced_amount, ISNULL(markup,0) As markup FROM time_expense WHERE time_expense_id IN(" & objInv.expenseSQLQuery & ")"


        dtInfo_expense = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)

        If dtInfo_expense IsNot Nothing Then
            For i As Integer = 0 To dtInfo_expense.Rows.Count - 1
                query = "UPDATE time_expense SET invoiced_amount = "
                dtInfo_expense.Rows(i)("invoiced_amount") += dtInfo_expense.Rows(i)("markup")
                total_expense += dtInfo_expense.Rows(i)("invoiced_amount")

                If dtInfo_expense.Rows(i)("markup") Is DBNull.Value = False Then
                    query = query & dtInfo_expense.Rows(i)("invoiced_amount").ToString
                    query = query & " WHERE time_expense_id = '" & dtInfo_expense.Rows(i)("time_expense_id").ToString & "'"
                    csql.ExecuteSql(query, False)
                End If
            Next
        End If

        ' Rounding is to 2 places with midpoints away from zero, so 10.125 becomes 10.13.
        objInv.expenseTotal = Convert.ToDouble(Decimal.Round(total_expense, 2, MidpointRounding.AwayFromZero))

        ' The tax total from applyTax_expense is rounded the same way before it is added to the
        ' expense total.
        objInv.expenseTaxTotal = Decimal.Round(objInv.expenseTaxTotal, 2, MidpointRounding.AwayFromZero)
        objInv.expenseTotal_withTax = objInv.expenseTotal + objInv.expenseTaxTotal


        Return True
    End Function

    ''' <summary>
    ''' Registers a startup script that opens ReportCenter.aspx in a new window for the invoice, and
    ''' always returns True. For attach-into-single or multi-window runs, the invoice number and
    ''' cleaned email string are first saved as a per-user setting, and that setting's key is passed
    ''' in place of the invoice number.
    ''' </summary>
    Public Shared Function gf_PreviewInvoice(ByVal pInvNo As String, Optional ByVal pIsEmail As Boolean = False, Optional ByVal pEmailString As String = "",
                                             Optional ByVal pAttachIntoSingle As Boolean = False, Optional pOpenMultiWindow As Boolean = False) As Boolean

        Dim pPage As Web.UI.Page
        Dim lSql As String
        Dim lSuffix, pIdentity, pValue As String

        If pAttachIntoSingle Or pOpenMultiWindow Then
            ' Picks one existing per-user key, ordered by its stored value in descending order, to
            ' derive the next suffix.
            lSql = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'MUL_INV_EMAIL_" & HttpContext.Current.Session("gs_UserID") & "_%' ORDER BY CAST(ParamValue AS NVARCHAR(MAX)) DESC"
            lSuffix = gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal"))
            If lSuffix = String.Empty Then
                lSuffix = 1
            Else
                ' Only the key's last character is used: a key ending in 3 yields suffix 4, and a
                ' non-numeric last character restarts at 1.
                lSuffix = lSuffix.Substring(lSuffix.Length - 1)
                If IsNumeric(lSuffix) Then lSuffix = Val(lSuffix) + 1 Else lSuffix = 1
            End If
            pIdentity = "MUL_INV_EMAIL_" & HttpContext.Current.Session("gs_UserID") & "_" & lSuffix
            ' The stored value is the invoice number and the cleaned email string joined by
            ' "||..".
            pValue = pInvNo & "||.." & gf_CleanString(pEmailString)
            gf_WriteSettings("", pIdentity, pValue)
        Else
            pIdentity = pInvNo
        End If

        ' The current handler must be a Page for this assignment to work.
        pPage = HttpContext.Current.Handler
        ' ASP.NET keeps only the first script registered under the same type and key in one
        ' request, so repeated calls within a request open a single window. The email string is
        ' URL-encoded, and the Boolean values appear as True or False.
        pPage.ClientScript.RegisterClientScriptBlock(pPage.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & pIdentity & "&IsEmail=" & pIsEmail & "&EmailString=" & HttpUtility.UrlEncode(pEmailString) & "&AttachIntoSingle=" & pAttachIntoSingle & "&UniqueKeyInvoice=" & HttpContext.Current.Session("UniqueKeyInvoice") & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
        HttpContext.Current.Session("AbortTemplateLoad") = True
        Return True
    End Function

#End Region


End Class
