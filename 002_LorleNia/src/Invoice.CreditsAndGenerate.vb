' Applies a project's unused credits to an invoice, rolls invoice amounts into or out of the
' project's phase totals, finds a project's latest invoice number and date, builds a new invoice
' from the project's billing settings, and opens the Report Center on an invoice. Most routines
' read through the session's cnGlobal connection and build their SQL by concatenation, doubling
' single quotes in string IDs. gf_GenerateInvoice fills an Invoice from project_bill and hands it
' to gf_CreateInvoice. checkCredits and fp_UpdatePhaseCals take a project ID and an invoice ID and
' write back through InvoiceDAL.gf_UpdateInvoice, TransactionItem.gf_Save and
' project_phase.Update_project_phase.
Imports AOLib.Support
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Web

Partial Public Class Invoice


#Region "Invoice Life Cycle"

#Region "Functions and Subs"

    ''' <summary>
    ''' Spreads the project's Credit transaction items over invoice pInvID in row order until the
    ''' invoice is fully paid or the credit runs out. The result is the function-name variable,
    ''' which becomes True only on the two early returns or when available credit reaches zero
    ''' inside the loop; otherwise it keeps its default False.
    ''' </summary>
    Private Shared Function checkCredits(ByVal pProjID As String, ByVal pInvID As String) As Boolean

        Dim tmpCheckCreditBoolean As Boolean
        Dim dtCredit As New DataTable
        Dim dtInvoices As New DataTable
        Dim tmpTransactionItemCredit As New TransactionItem
        Dim tmpInvobj As New Invoice
        Dim tmptransaction As SqlTransaction

        Dim tmpNewAmount As Decimal
        Dim tmpAmount As Decimal
        Dim tmpRemainingCredit As Decimal
        Dim tmpCounter As Integer
        Dim tmpInvoiceRemaining As Decimal
        Dim tmpString As String
        Dim tmpTotalCreditAmount As Decimal
        Dim tmpAlreadyUsed As Decimal

        ' Credits already linked to an invoice count as used; when the scalar is not numeric,
        ' tmpAlreadyUsed stays 0.
        tmpString = "SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND flag_credit = 1 AND trans_type = 'Credit' AND invoice_id IS NOT NULL"

        tmpString = gf_ExecuteQueryScalar(tmpString, HttpContext.Current.Session("cnGlobal"))

        If IsNumeric(tmpString) Then
            tmpAlreadyUsed = CType(tmpString, Decimal)
        End If

        tmpString = "SELECT * FROM transaction_items WHERE project_id = '" & Replace(pProjID, "'", "''") & "' AND trans_type = 'Credit'"

        dtCredit = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), tmpString)

        ' With no credit rows there is nothing to apply, and the call reports success.
        If dtCredit Is Nothing OrElse dtCredit.Rows.Count = 0 Then
            Return True
        Else

            ' Available credit is the sum of every Credit row minus the part already used, e.g.
            ' rows of 500 and 300 with 500 used leaves 300.
            tmpTotalCreditAmount = dtCredit.Compute("SUM(amount)", "")

            tmpTotalCreditAmount = tmpTotalCreditAmount - tmpAlreadyUsed
            If tmpTotalCreditAmount <= 0 Then
                ' With nothing left over, credits net of refunds decide: a positive balance
                ' returns True, otherwise the total is restored to the full credit sum (e.g. 800
                ' minus 800 used gives 0, restored to 800) and the loop runs against that.
                tmpString = "SELECT SUM(ISNULL(CASE WHEN T.trans_type = 'Credit' THEN T.amount END,0)) - SUM(ISNULL(CASE WHEN T.trans_type = 'Refund' THEN T.amount END,0)) AS REM FROM [transaction_items] T WHERE T.project_id = '" & Replace(pProjID, "'", "''") & "'"
                tmpString = gf_ExecuteQueryScalar(tmpString, HttpContext.Current.Session("cnGlobal"))
                If CDbl(tmpString) > 0 Then
                    Return True
                Else
                    tmpTotalCreditAmount = tmpAlreadyUsed + tmpTotalCreditAmount
                End If
            End If

            ' A separate connection built from SQLNative carries the per-row transactions, apart
            ' from the session connection used for the reads.
            Dim tmpConn As New SqlConnection(New SQLNative().ConnectionString)

            If tmpConn.State <> ConnectionState.Open Then
                tmpConn.Open()
            End If

            tmpString = "SELECT * FROM invoice where invoice_id = '" & Replace(pInvID, "'", "''") & "'"

            dtInvoices = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), tmpString)

            If Not dtInvoices Is Nothing AndAlso dtInvoices.Rows.Count > 0 Then

                'get remaining
                tmpInvoiceRemaining = dtInvoices.Rows(0)("invoice_amount")
                'loop the credit for invoice creation
                For tmpCounter = 0 To dtCredit.Rows.Count - 1
                    'if new amount the credit is more
                    tmptransaction = tmpConn.BeginTransaction

                    ' Each credit row gets its own transaction, begun just above and committed
                    ' after the invoice update; the TransactionItem saves go through gf_Save, not
                    ' through that transaction.
                    With dtCredit.Rows(tmpCounter)

                        tmpAmount = CDec(.Item("amount"))

                        ' Caps the row at the credit still available, so the last row applied may
                        ' count only partly: with 900 available and 700 already applied, a 300 row
                        ' counts as 200.
                        If tmpAmount > tmpTotalCreditAmount - tmpNewAmount Then
                            tmpAmount = tmpTotalCreditAmount - tmpNewAmount
                        End If

                        ' One TransactionItem object is reused and refilled from each credit row.
                        TypeHelper.gf_FillObjectProperties(tmpTransactionItemCredit, dtCredit.Rows(tmpCounter))

                        ' The whole capped credit fits in the remaining balance, so the existing
                        ' row is linked to the invoice and saved as an existing record.
                        If tmpInvoiceRemaining >= tmpAmount Then
                            tmpInvoiceRemaining = tmpInvoiceRemaining - tmpAmount
                            tmpTransactionItemCredit.State = BoState.Old
                            tmpTransactionItemCredit.trans_type = "Credit"
                            tmpTransactionItemCredit.invoice_id = dtInvoices.Rows(0).Item("invoice_id")
                            tmpTransactionItemCredit.invoice_id_on = dtInvoices.Rows(0).Item("invoice_id")
                            tmpTransactionItemCredit.account_code = Nothing
                            tmpTransactionItemCredit.account_text = Nothing

                            tmpInvobj = New Invoice

                            ' flag_fully_paid is set only when this credit brings the balance to
                            ' exactly 0; otherwise the fresh Invoice leaves it at its default.
                            If tmpInvoiceRemaining = 0 Then
                                tmpCheckCreditBoolean = True
                                tmpInvobj.flag_fully_paid = 1
                            End If

                            tmpInvobj.invoice_id = Guid.Parse(pInvID)
                            tmpInvobj.invoice_paid = tmpNewAmount + tmpAmount
                            ' Paid and remaining count every credit applied in this call. With 1000
                            ' invoiced and credits of 300 then 200, invoice_paid is 500 and
                            ' invoice_remaining is 500.
                            tmpInvobj.invoice_remaining = dtInvoices.Rows(0).Item("invoice_amount") - (tmpNewAmount + tmpAmount)

                            InvoiceDAL.gf_UpdateInvoice(tmpInvobj, tmpConn, tmptransaction, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id,invoice_id_on")

                            If Not tmptransaction Is Nothing Then tmptransaction.Commit()

                            tmpTransactionItemCredit.gf_Save()


                            tmpNewAmount = tmpNewAmount + tmpAmount
                        Else
                            'clac new credit
                            tmpRemainingCredit = tmpAmount - tmpInvoiceRemaining
                            ' The credit exceeds the balance, so it is split: the original row
                            ' keeps the excess and is detached from any invoice, e.g. a 900 credit
                            ' against 700 remaining keeps 200 unlinked.
                            tmpTransactionItemCredit.amount = tmpRemainingCredit
                            tmpTransactionItemCredit.account_code = Nothing
                            tmpTransactionItemCredit.account_text = Nothing
                            tmpTransactionItemCredit.invoice_id = Nothing
                            tmpTransactionItemCredit.State = BoState.Old

                            tmpTransactionItemCredit.gf_Save()

                            'create the new one
                            tmpTransactionItemCredit.State = BoState.New
                            ' The same object is then saved as a new row with a fresh ID, linked
                            ' to the invoice, carrying exactly the remaining balance; in the
                            ' example, a 700 credit.
                            tmpTransactionItemCredit.transaction_item_id = Guid.NewGuid
                            tmpTransactionItemCredit.invoice_id = Guid.Parse(dtInvoices.Rows(0).Item("invoice_id").ToString)
                            tmpTransactionItemCredit.invoice_id_on = Guid.Parse(dtInvoices.Rows(0).Item("invoice_id").ToString)
                            tmpTransactionItemCredit.amount = tmpInvoiceRemaining
                            tmpTransactionItemCredit.trans_type = "Credit"

                            tmpTransactionItemCredit.gf_Save()

                            tmpCheckCreditBoolean = True

                            'mark invoice as full paid
                            tmpInvobj = New Invoice
                            tmpInvobj.invoice_id = Guid.Parse(pInvID)
                            tmpInvobj.flag_fully_paid = 1
                            ' Paid adds only the remaining balance, so invoice_remaining works out
                            ' to 0: with 1000 invoiced and 300 applied earlier, paid is 300 + 700
                            ' = 1000.
                            tmpInvobj.invoice_paid = tmpNewAmount + tmpInvoiceRemaining
                            tmpInvobj.invoice_remaining = dtInvoices.Rows(0).Item("invoice_amount") - tmpNewAmount - tmpInvoiceRemaining
                            InvoiceDAL.gf_UpdateInvoice(tmpInvobj, tmpConn, tmptransaction, "flag_fully_paid,invoice_paid,invoice_remaining,invoice_id")


                            If Not tmptransaction Is Nothing Then tmptransaction.Commit()

                            ' tmpNewAmount grows by the full capped amount, including the part
                            ' left on the detached row.
                            tmpNewAmount = tmpNewAmount + tmpAmount
                        End If

                        ' A fully paid invoice stops the loop; otherwise running out of credit
                        ' closes the connection and returns True.
                        If tmpCheckCreditBoolean Then Exit For
                        If (tmpTotalCreditAmount - tmpNewAmount) <= 0 Then
                            checkCredits = True
                            tmpConn.Close()
                            Exit Function
                        End If
                    End With

                Next

            End If
            tmpConn.Close()

        End If

        ' Reached when the invoice became fully paid, when every row was used without the credit
        ' reaching zero, or when the invoice row is missing; on these paths checkCredits still
        ' holds False.
        Return checkCredits

    End Function

    ''' <summary>
    ''' Adds the invoice's phase amounts into each phase of the project when pInvAction is
    ''' Action.Finalized, and subtracts them for any other action. It always returns True, including
    ''' when the phase query returns Nothing.
    ''' </summary>
    Public Shared Function fp_UpdatePhaseCals(ByVal pProjID As String, ByVal pInvID As String, ByVal pInvAction As Invoice.Action) As Boolean

        Dim dtPhases As New DataTable
        Dim tmpProjectPhase As New project_phase
        Dim tmpSqlStatement As String
        Dim tmpCounter As Integer
        Dim dr As DataRow
        Dim pp As project_phase

        ' The LEFT JOIN gives every project phase a row, with total being the sum of this
        ' invoice's time_expense totals for that phase, or 0 when it has none.
        tmpSqlStatement = "SELECT ISNULL(t.total, 0) as total, pp.* From project_phase pp LEFT JOIN (SELECT SUM(ISNULL(total,0)) as total, phase_id from time_expense where invoice_id = '" & Replace(pInvID, "'", "''") & "' group by phase_id) t ON pp.project_phase_id = t.phase_id where pp.project_id = '" & Replace(pProjID, "'", "''") & "'"
        dtPhases = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), tmpSqlStatement)

        If dtPhases Is Nothing Then
            Return True
        End If

        For tmpCounter = 0 To dtPhases.Rows.Count - 1
            dr = dtPhases.Rows(tmpCounter)

            ' One project_phase object serves all rows; thanks to the reset at the end of the
            ' loop, a non-numeric stored value leaves the phase starting at 0.
            If IsNumeric(dr("clc_invoiced_fees_fixed")) Then
                tmpProjectPhase.clc_invoiced_fees_fixed = dr("clc_invoiced_fees_fixed")
            End If

            If IsNumeric(dr("invoice_bill_fees")) Then
                If Not IsNumeric(tmpProjectPhase.clc_invoiced_fees_fixed) Then
                    tmpProjectPhase.clc_invoiced_fees_fixed = 0
                End If

                ' pp refers to the same object as tmpProjectPhase, so this changes the value
                ' written below: 1500 invoiced with 1000 billed gives 2500 on finalize, or 500
                ' otherwise.
                If pInvAction = Action.Finalized Then
                    pp = tmpProjectPhase
                    pp.clc_invoiced_fees_fixed = pp.clc_invoiced_fees_fixed + dr("invoice_bill_fees")
                Else
                    pp = tmpProjectPhase
                    pp.clc_invoiced_fees_fixed = pp.clc_invoiced_fees_fixed - dr("invoice_bill_fees")
                End If

            End If

            If IsNumeric(dr("budget_fees_fixed") & "") AndAlso dr("budget_fees_fixed") > 0 Then
                ' The percent is a fraction of the fixed budget, e.g. 2500 against a budget of
                ' 10000 gives 0.25; a phase without a positive budget keeps the 0 from the
                ' previous reset.
                tmpProjectPhase.clc_invoiced_percent = tmpProjectPhase.clc_invoiced_fees_fixed / dr("budget_fees_fixed")
            End If

            If IsNumeric(dr("total") & "") Then

                If pInvAction = Action.Finalized Then
                    ' Actual-to-cap starts from the stored value, read as 0 when it is not
                    ' numeric, and adds or removes this invoice's time and expense total for the
                    ' phase.
                    tmpProjectPhase.clc_actual_percent_cap = IIf(IsNumeric(dr("clc_actual_percent_cap") & ""), dr("clc_actual_percent_cap"), 0) + dr("total")
                Else
                    tmpProjectPhase.clc_actual_percent_cap = IIf(IsNumeric(dr("clc_actual_percent_cap") & ""), dr("clc_actual_percent_cap"), 0) - dr("total")
                End If
            End If

            ' The pending invoice_bill fields are zeroed in the same update that stores the
            ' recalculated values.
            tmpProjectPhase.invoice_bill_fees = 0.0
            tmpProjectPhase.invoice_bill_percent = 0.0
            tmpProjectPhase.Update_project_phase(dr("project_phase_id"), False)

            ' Clears the calculated fields so the next row does not inherit this phase's values.
            tmpProjectPhase.clc_invoiced_fees_fixed = 0.0
            tmpProjectPhase.clc_invoiced_percent = 0.0
            tmpProjectPhase.clc_actual_percent_cap = 0.0
            dr = Nothing
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns the invoice_number of the project's most recently created invoice for the session's
    ''' client, "" on any exception, and Nothing when no row matches.
    ''' </summary>
    Public Shared Function getLastInvoiceNumber(ByVal pProjectID As String) As String

        Dim dr As SqlDataReader
        Dim tmpSqlStatement As String
        Dim tmpInvoiceNumber As String
        Dim objNativeSql As New SQLNative

        Try
            tmpSqlStatement = "SELECT I.invoice_number FROM invoice I WHERE I.ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            tmpSqlStatement += "AND I.project_id = '" & Replace(pProjectID, "'", "''") & "' AND I.invoice_id = "
            tmpSqlStatement += "(SELECT TOP 1 invoice_id FROM invoice WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " "
            ' MAX(create_date) is taken across all of the project's invoices; TOP 1 without ORDER
            ' BY takes one of several invoices sharing that date.
            tmpSqlStatement += "AND project_id = '" & Replace(pProjectID, "'", "''") & "' AND create_date = (SELECT MAX(create_date) FROM invoice WHERE project_id = '" & Replace(pProjectID, "'", "''") & "'))"
            dr = objNativeSql.ExecuteSqlReader(tmpSqlStatement)

            If dr.HasRows() Then
                dr.Read()
                ' Appending "" turns a DBNull invoice_number into an empty string.
                tmpInvoiceNumber = dr.Item("invoice_number") & ""
            End If
            dr.Close()
            Return tmpInvoiceNumber
        Catch ex As Exception
            Return String.Empty
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the latest invoice_date among the project's other invoices, leaving out objinv
    ''' itself, with ol_client_id fixed at 1 and the IDs quoted as braced GUID strings. Any
    ''' exception, including a result that cannot convert to Date, returns Today.
    ''' </summary>
    Public Shared Function getLastInvoiceDate(ByVal objinv As Invoice) As DateTime
        Try
            Dim tmpSqlStatement As String
            Dim tmpInvoiceDate As Date
            tmpSqlStatement = "SELECT MAX(invoice_date) FROM invoice WHERE ol_client_id = 1 AND project_id = '{" & objinv.project_id.ToString & "}' AND invoice_id <> '{" & objinv.invoice_id.ToString & "}'"
            tmpInvoiceDate = gf_ExecuteQueryScalar(tmpSqlStatement, HttpContext.Current.Session("cnGlobal"))
            Return tmpInvoiceDate
        Catch ex As Exception
            Return Today
        End Try
    End Function

    ' Called from 001's pages, which pass the permission and custom invoice number. The
    ' launcher gf_PreviewInvoice below opens the Report Center on the invoice.
    ''' <summary>
    ''' Builds the Invoice from the project's project_bill row and passes it to gf_CreateInvoice.
    ''' Any exception, including a pProjId that is not a GUID or a missing session user, returns "".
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

            ' Without a project_bill row nothing is created and ReturnFlag stays 0, so a call with
            ' pShowMsg returns "0".
            If dtProjectInfo IsNot Nothing And dtProjectInfo.Rows.Count > 0 Then

                If dtProjectInfo.Rows(0)("invoice_balance_due") & "" <> "0" Then
                    baseOnAmount = "Invoice Total"
                End If

                ' Blank cap and markup amounts are overwritten with 0 in the row itself, so the
                ' later reads see a number.
                If Not IsNumeric(dtProjectInfo.Rows(0)("hourly_cap_amount").ToString) Then dtProjectInfo.Rows(0)("hourly_cap_amount") = 0
                If Not IsNumeric(dtProjectInfo.Rows(0)("expense_markup_amount").ToString) Then dtProjectInfo.Rows(0)("expense_markup_amount") = 0

                objInv.project_id = Guid.Parse(pProjId)
                objInv.ol_client_id = Web.HttpContext.Current.Session("gs_ol_client")

                ' An omitted cut-off arrives as Date.MinValue; only a given start date turns on
                ' blnCutOff, and the defaults span 01/01/2000 to today.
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
                    ' adjustment_by "0" means a percent; any other value, including an empty one,
                    ' means dollars.
                    objInv.adjustmentBy = "%"
                Else
                    objInv.adjustmentBy = "$"
                End If

                ' Non-numeric adjustment fields fall back to 0.
                objInv.adjustmentApplyTo = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_apply_to").ToString), dtProjectInfo.Rows(0)("adjustment_apply_to").ToString, 0)
                objInv.adjustmentValue = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_amount").ToString), dtProjectInfo.Rows(0)("adjustment_amount").ToString, 0)
                objInv.adjustmentMethod = IIf(IsNumeric(dtProjectInfo.Rows(0)("adjustment_type").ToString), dtProjectInfo.Rows(0)("adjustment_type").ToString, 0)

                objInv.cap = 0
                objInv.capAmount = 0
                ' Both branches set cap and capAmount the same way; only the DSE/DPE method adds
                ' the multiplier and its type.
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

                ' Any flag value other than "0", including an empty or null one, turns the option
                ' on; the balance-due flag below follows the same rule.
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

                objInv.flag_detaileddraft = If(dtProjectInfo.Rows(0)("flag_show_detailed_draft").ToString & "" = "1", 1, 0)

                ReturnFlag = gf_CreateInvoice(True, objInv, blnCutOff, showRetainer, showBalanceDue, pOutInvoiceNumber, pIsPermitted, pPreview)
                ' A result of 0 returns pOutInvoiceNumber; 1 shows an alert about an existing
                ' draft and returns an empty string; any other code falls through to the pShowMsg
                ' check.
                If ReturnFlag = 0 Then
                    Return pOutInvoiceNumber
                ElseIf ReturnFlag = 1 Then
                    Alert.Show("Draft Invoice already there")
                    Return ""
                End If

            End If
            If pShowMsg Then
                ' The numeric code comes back converted to a string, e.g. 2 becomes "2".
                Return ReturnFlag
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Opens the Report Center invoice view in a new browser window and always returns True. In
    ''' single-attachment or multi-window mode it first stores the invoice number and email string
    ''' under a per-user settings key and passes that key as InvoiceNo.
    ''' </summary>
    Public Shared Function gf_PreviewInvoice(ByVal pInvNo As String, Optional ByVal pIsEmail As Boolean = False, Optional ByVal pEmailString As String = "",
                                             Optional ByVal pAttachIntoSingle As Boolean = False, Optional pOpenMultiWindow As Boolean = False) As Boolean

        Dim pPage As Web.UI.Page
        Dim lSql As String
        Dim lSuffix, pIdentity, pValue As String

        If pAttachIntoSingle Or pOpenMultiWindow Then
            ' The key with the greatest ParamValue counts as the latest, and only its last
            ' character is read as a counter: a key ending "_3" gives suffix 4, one ending "_12"
            ' gives 3.
            lSql = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'MUL_INV_EMAIL_" & HttpContext.Current.Session("gs_UserID") & "_%' ORDER BY CAST(ParamValue AS NVARCHAR(MAX)) DESC"
            lSuffix = gf_ExecuteQueryScalar(lSql, HttpContext.Current.Session("cnGlobal"))
            ' An empty or Nothing result compares equal to String.Empty in VB, which starts the
            ' counter at 1.
            If lSuffix = String.Empty Then
                lSuffix = 1
            Else
                lSuffix = lSuffix.Substring(lSuffix.Length - 1)
                If IsNumeric(lSuffix) Then lSuffix = Val(lSuffix) + 1 Else lSuffix = 1
            End If
            pIdentity = "MUL_INV_EMAIL_" & HttpContext.Current.Session("gs_UserID") & "_" & lSuffix
            ' The stored value joins the invoice numbers and the cleaned email string with "||..".
            pValue = pInvNo & "||.." & gf_CleanString(pEmailString)
            gf_WriteSettings("", pIdentity, pValue)
        Else
            pIdentity = pInvNo
        End If

        pPage = HttpContext.Current.Handler
        ' The email string is URL-encoded, while pIdentity is inserted as is; ClientScript
        ' registers a block only once per type and key, so a second call on the same page with key
        ' "MyWin" adds no second window.
        pPage.ClientScript.RegisterClientScriptBlock(pPage.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=INVOICE&InvoiceNo=" & pIdentity & "&IsEmail=" & pIsEmail & "&EmailString=" & HttpUtility.UrlEncode(pEmailString) & "&AttachIntoSingle=" & pAttachIntoSingle & "&UniqueKeyInvoice=" & HttpContext.Current.Session("UniqueKeyInvoice") & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
        HttpContext.Current.Session("AbortTemplateLoad") = True
        Return True
    End Function

#End Region

#End Region

End Class
