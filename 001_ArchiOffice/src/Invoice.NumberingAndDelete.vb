Imports System.Guid
Imports System.Web.HttpContext
Imports Jayrock.Json
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.Mail
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Security
Imports System.Security.Cryptography
Imports System.Math

Partial Public Class Invoice

#Region "Check Invoice Data"
    ''' <summary>
    ''' Counts the project's slips that are on hold, meaning the image path is exactly slip_hold.png
    ''' and charge_status_id is -1. The result tells the caller whether held slips fall inside the
    ''' billing period. Unlike the two checks below, the project id is compared without braces. Any
    ''' failure is rethrown to the caller.
    ''' </summary>
    Public Shared Function checkSlipsOnHold(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer

        Dim liSlipOnHold As Integer
        Dim lsSQL As String
        Try
            ' Val reads leading digits only, so "12" gives 12, "12abc" gives 12 and "" gives 0,
            ' and the client filter is always a number.
            lsSQL = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=" & Val(ol_client_id)
            lsSQL = lsSQL & " AND TE.project_id='" & Replace(ls_ProjectID, "'", "''") & "'"

            lsSQL = lsSQL & " AND TE.completion_image = '../AO_Images/slip_hold.png' AND TE.charge_status_id=-1 "
            ' With a start cut-off, both bounds are inclusive. Without one, only the end bound is
            ' added, and only when it is not empty, so an empty end date means no date filter at
            ' all.
            If bCutOffStart = True Then
                lsSQL = lsSQL & " AND TE.slip_date >= '" & Replace(ls_cutOffStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
            Else
                If ls_cutOffEnd <> "" Then
                    lsSQL = lsSQL & " AND TE.slip_date <=  '" & Replace(ls_cutOffEnd, "'", "''") & "'"
                End If
            End If

            ' The scalar COUNT is converted to Integer when it is assigned.
            liSlipOnHold = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))


        Catch oErr As Exception
            ' Throw keeps the original stack trace, so the caller sees the real database error
            ' rather than a 0 count.
            Throw
        End Try

        Return liSlipOnHold

    End Function

    'Check if slip approval is required
    Private Shared Function fnSlipApprovalRequird(ByVal ls_ProjectID As String) As Boolean
        ' The project's flag_slip_approval becomes the Boolean result, so any nonzero flag means
        ' approval is required. Any exception gives False, and slips are then treated as not
        ' needing approval.
        Try
            Dim strSQL As String
            Dim ls_Connectionstring As String
            Dim cnSQLNative As New LorleNia.SQLNative
            strSQL = "SELECT flag_slip_approval FROM PROJECT WHERE project_id='" & Replace(ls_ProjectID, "'", "''") & "'"
            Return gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        Catch oErr As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Counts draft invoices (flag_draft = 1) for the project and client. The id is wrapped in
    ''' braces, a GUID literal form that SQL Server accepts for a uniqueidentifier. Any exception
    ''' returns 0, which callers read the same as "no draft".
    ''' </summary>
    Public Shared Function HasDraftInvoice(ByVal ls_ProjectID As String, ByVal ol_client_id As String) As Integer
        Try
            Dim strSQL As String
            Dim ls_Connectionstring As String
            Dim cnSQLNative As New LorleNia.SQLNative
            strSQL = " SELECT count(invoice_id) FROM invoice "
            strSQL = strSQL & " WHERE project_id='{" & Replace(ls_ProjectID, "'", "''") & "}'"
            strSQL = strSQL & " AND ol_client_id=" & Val(ol_client_id)
            strSQL = strSQL & " AND flag_draft=1"
            Return gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        Catch oErr As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts slips that are marked complete but not approved, where flag_approved is null or 0.
    ''' The date filtering is the same as in the on-hold check, and exceptions are rethrown.
    ''' </summary>
    Public Shared Function checkSlipsUnapproved(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Dim strSQL As String
        Dim liSlipUnapproved As Integer

        Try
            strSQL = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=" & Val(ol_client_id)
            strSQL = strSQL & " AND TE.project_id='{" & Replace(ls_ProjectID, "'", "''") & "}'"
            strSQL = strSQL & " AND TE.completion_image LIKE '%slip_complete%'"
            strSQL = strSQL & " AND (flag_approved IS null OR flag_approved=0)"
            If bCutOffStart = True Then
                strSQL = strSQL & " AND TE.slip_date >= '" & Replace(ls_cutOffStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
            Else
                If ls_cutOffEnd <> "" Then
                    strSQL = strSQL & " AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
                End If
            End If
            Dim cnSQLNative As New LorleNia.SQLNative

            liSlipUnapproved = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

        Catch oErr As Exception
            Throw
        End Try

        Return liSlipUnapproved
    End Function

    ''' <summary>
    ''' Counts slips whose image marks them incomplete, using the same client, project and date
    ''' filtering as the unapproved check.
    ''' </summary>
    Public Shared Function checkSlipsIncomplete(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Dim strSQL As String
        Dim liSlipIncomplete As Integer

        Try
            strSQL = "SELECT COUNT(TE.time_expense_id) FROM time_expense TE WHERE TE.ol_client_id=" & Val(ol_client_id)
            strSQL = strSQL & " AND TE.project_id='{" & Replace(ls_ProjectID, "'", "''") & "}'"
            strSQL = strSQL & " AND TE.completion_image LIKE '%slip_incomplete%'"
            If bCutOffStart = True Then
                strSQL = strSQL & " AND TE.slip_date >= '" & Replace(ls_cutOffStart, "'", "''") & "' AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
            Else
                If ls_cutOffEnd <> "" Then
                    strSQL = strSQL & " AND TE.slip_date <=  '" & Replace(ls_cutOffEnd, "'", "''") & "'"
                End If
            End If

            Dim cnSQLNative As New LorleNia.SQLNative

            liSlipIncomplete = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))


        Catch oErr As Exception
            Throw
        End Try

        Return liSlipIncomplete
    End Function

#End Region

#Region "Invoice Procedures"
    ' Keeps the leading 0's of the invoice #
    Public Shared Function invoiceNumber_increment(Optional ByVal IncReq As Boolean = True) As String
        Dim cnSQLNative As New LorleNia.SQLNative
        Dim strSQL As String
        Dim invNum As String
        Dim newInvNum As String
        Dim invNumStamp As Long
        Dim invStartString As String
        Dim oldInvNumStamp As String
        Dim iCount As Integer

        ' Invoice_defaults holds the next invoice number as text. Only the first row returned is
        ' read.
        strSQL = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        invNum = cnSQLNative.ExecuteScalar(strSQL)
        Dim zeros As Integer
        Dim zeroPad As String
        Dim zeroDifference As Integer

        ' A String compared with Nothing in VB is also equal to "", so an empty stored number also
        ' falls back to a random TEMP number.
        If invNum = Nothing Then
            invNum = "TEMP - " & CStr(New Random().Next())
        End If

        iCount = 0
        Dim seperatorArray As String() = {"-", " ", "."}
        Dim seperatorItem As String = ""
        Dim myregex As System.Text.RegularExpressions.Regex
        Dim LastIndex As Object

        ' The separators are tried in order and the first one found is used. The number is then
        ' split at its last occurrence into a prefix and a numeric tail.
        For Each seperatorItem In seperatorArray
            myregex = New System.Text.RegularExpressions.Regex(seperatorItem)
            iCount = myregex.Matches(invNum).Count
            If iCount > 0 Then
                Exit For
            End If
        Next
        If iCount > 0 Then
            LastIndex = invNum.LastIndexOf(seperatorItem)
        Else
            LastIndex = 0
        End If
        If LastIndex >= invNum.Length Then
            LastIndex = invNum.Length - 1
        End If
        ' Worked example with "INV-0042": LastIndex is 3, so the tail is "0042". zeroDifference is
        ' 8 - 3 = 5, and the prefix is the first 8 - 5 + 1 = 4 characters, "INV-".
        oldInvNumStamp = invNum.Substring(LastIndex + 1)
        zeroDifference = invNum.Length - LastIndex
        invStartString = invNum.Substring(0, invNum.Length - zeroDifference + 1)

        ' A tail that is not numeric leaves invNumStamp at its default of 0. For example, "INV-AB"
        ' becomes "INV-00".
        If IsNumeric(oldInvNumStamp) Then
            invNumStamp = CDbl(oldInvNumStamp) + 1
        End If

        zeroPad = ""
        ' Padding restores the old tail's width. For "INV-0042" the new stamp 43 gets 5 - 2 - 1 =
        ' 2 zeros, giving "INV-0043". A longer stamp gets none, so "INV-99" becomes "INV-100".
        For zeros = 1 To zeroDifference - invNumStamp.ToString().Length - 1
            zeroPad = zeroPad & "0"
        Next
        newInvNum = invStartString & zeroPad & invNumStamp.ToString()

        ' With IncReq False nothing is written, and the call only returns the stored number.
        If IncReq = True Then
            ' When the candidate is already used as an invoice number, it is stored first. Each
            ' recursive call then returns the value it read and stores a later one, so the loop
            ' stops at the first returned number that is not in use.
            If fp_checkInvoiceNumberInUse(newInvNum) = True Then
                strSQL = "UPDATE invoice_defaults SET invoice_number='" & Replace(newInvNum, "'", "''") & "'"
                cnSQLNative.ExecuteScalar(strSQL)
                While fp_checkInvoiceNumberInUse(newInvNum) = True
                    newInvNum = invoiceNumber_increment()
                End While
            End If
            ' Repeats the same skipping for numbers already used as alternate invoice numbers.
            ' This check runs after the main-number check, so a number can pass the first loop and
            ' still be skipped here.
            If fp_checkAltInvoiceNumberInUse(newInvNum) = True Then
                strSQL = "UPDATE invoice_defaults SET invoice_number='" & Replace(newInvNum, "'", "''") & "'"
                cnSQLNative.ExecuteScalar(strSQL)
                While fp_checkAltInvoiceNumberInUse(newInvNum) = True
                    newInvNum = invoiceNumber_increment()
                End While
            End If
            ' The unused candidate is stored as the next number, whether or not any collision was
            ' found.
            strSQL = "UPDATE invoice_defaults SET invoice_number='" & Replace(newInvNum, "'", "''") & "'"
            cnSQLNative.ExecuteScalar(strSQL)
        End If

        ' The number read at the start is returned, not the incremented one, so the caller gets
        ' the number to use now.
        Return invNum
    End Function

    ''' <summary>
    ''' With sOldNum given, the stored next number is moved back to sOldNum only when sOldNum is
    ''' exactly one below it. With an empty sOldNum, the stored number is instead advanced by one,
    ''' as in invoiceNumber_increment.
    ''' </summary>
    Public Shared Function invoiceNumber_decrement(ByVal sOldNum As String)
        Dim cnSQLNative As New LorleNia.SQLNative
        Dim invNum As String
        strSQL = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        Dim zeros As Integer
        Dim zeroDifference As Integer, invNumStamp As String, oldInvNumStamp, invStartString As String, iCount As Integer, invNumberParts() As String, sepItem As String
        Dim myregex As System.Text.RegularExpressions.Regex
        Dim LastIndex As Integer
        Dim seperatorArray As String() = {"-", " ", "."}
        Dim seperatorItem As String = ""


        invNum = CType(cnSQLNative.ExecuteScalar(strSQL), String)
        If invNum = Nothing Then
            invNum = "TEMP - " & CStr(New Random().Next())
        End If

        If invNum <> "" Then
            ' Contains compares literally, so the first of "-", " " and "." that is present
            ' decides the split. A number with none of them splits on vbNullChar, which leaves the
            ' whole number as its one part.
            If invNum.Contains("-") Then
                invNumberParts = invNum.Split("-")
            ElseIf invNum.Contains(" ") Then
                invNumberParts = invNum.Split(" ")
            ElseIf invNum.Contains(".") Then
                invNumberParts = invNum.Split(".")
            Else
                invNumberParts = invNum.Split(vbNullChar)
            End If
        End If
        invNumStamp = invNumberParts(invNumberParts.Length - 1)

        'make invoice unavailable in order to save invoice # to db
        If sOldNum <> "" Then
            If sOldNum.Contains("-") Then
                invNumberParts = sOldNum.Split("-")
            ElseIf sOldNum.Contains(" ") Then
                invNumberParts = sOldNum.Split(" ")
            ElseIf sOldNum.Contains(".") Then
                invNumberParts = sOldNum.Split(".")
            Else
                invNumberParts = sOldNum.Split(vbNullChar)
            End If
            oldInvNumStamp = invNumberParts(invNumberParts.Length - 1)


            'Check if new number is less than old number
            If oldInvNumStamp = CDbl(invNumStamp) - 1 Then
                invNum = sOldNum
            Else
                ' Any other gap returns "" and leaves invoice_defaults unchanged, because the
                ' update below is skipped.
                Return ""
            End If
        Else
            sOldNum = invNum
            iCount = 0
            For Each sepItem In seperatorArray
                myregex = New System.Text.RegularExpressions.Regex(sepItem)
                iCount = myregex.Matches(sOldNum).Count
                If iCount > 0 Then
                    Exit For
                End If
            Next
            If iCount > 0 Then
                LastIndex = sOldNum.LastIndexOf(sepItem)
            Else
                LastIndex = 0
            End If
            ' Same split and zero padding as in invoiceNumber_increment. Stored "INV-0042" becomes
            ' "INV-0043" in this branch.
            oldInvNumStamp = sOldNum.Substring(LastIndex + 1)
            zeroDifference = sOldNum.Length - LastIndex
            invStartString = sOldNum.Substring(0, sOldNum.Length - zeroDifference + 1)
            invNumStamp = CDbl(oldInvNumStamp) + 1
            invNum = ""
            For zeros = 1 To zeroDifference - invNumStamp.ToString().Length - 1
                invNum = invNum & "0"
            Next
            invNum = invStartString & invNum & invNumStamp.ToString()
        End If

        ' Stores the result, either the restored old number or the advanced one, and returns it.
        strSQL = "UPDATE invoice_defaults SET invoice_number='" & Replace(invNum, "'", "''") & "'"
        cnSQLNative.ExecuteSql(strSQL, False)

        Return invNum
    End Function

    Private Shared Function finalizeSlips(ByVal pInvID As String) As Boolean
        Dim lsSQL As String

        Try
            ' Every slip attached to the invoice for the session's client gets both the full-size
            ' and the small billed image.
            lsSQL = "UPDATE time_expense SET completion_image = '../AO_Images/slip_billed.png', clc_completion_image = '../AO_Images/slip_billed_sm.png' WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " " & _
                    "AND invoice_id = '" & Replace(pInvID, "'", "''") & "'"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

            ' Errors are not rethrown here. The Boolean result is the only sign of failure.
            finalizeSlips = True
        Catch oErr As Exception
            finalizeSlips = False
        End Try
    End Function

    Private Shared Function clearProjectInvoicedAmounts(ByVal iProjectID As String) As Boolean
        Dim cnSQLNative As New LorleNia.SQLNative

        Try
            Dim strSQL As String
            ' Clears the invoiced fee and percent columns on every phase of the project, and then
            ' on the project row. The two updates run separately, so if the second one fails the
            ' first stays applied, and the function returns False.
            strSQL = "UPDATE project_phase SET " & _
                     "clc_invoice_bill_fees = NULL, clc_invoice_bill_percent = NULL, " & _
                     "invoice_bill_fees = NULL, invoice_bill_percent = NULL WHERE project_id = '" & Replace(iProjectID, "'", "''") & "'"
            cnSQLNative.ExecuteSql(strSQL, False)

            strSQL = "UPDATE project SET invoice_bill_fees = NULL, invoice_bill_percent = NULL, clc_inv_t_bill_fees = NULL, clc_inv_t_bill_prcnt = NULL WHERE project_id = '" & Replace(iProjectID, "'", "''") & "'"
            cnSQLNative.ExecuteSql(strSQL, False)

            clearProjectInvoicedAmounts = True
        Catch oErr As Exception
            clearProjectInvoicedAmounts = False
        End Try
    End Function

    ''' <summary>
    ''' Reverts the slips of a draft or billed invoice to their pre-billing state. For a billed
    ''' invoice it also gives the fees back to the phases and the project balance. It then deletes
    ''' the invoice rows and recalculates previous balances. There is no Try, so any failure
    ''' propagates, and changes made before it remain.
    ''' </summary>
    Public Shared Function deleteAnyInvoice(ByVal iInvoiceID As String, ByVal iProjectID As String, ByVal ol_client_id As String, Optional ByVal isDraft As Boolean = True) As Boolean
        Dim lsSQL As String
        Dim tmp_dt As New System.Data.DataTable
        Dim lUpdates As New ArrayList
        Dim loSlip As New Time_Expense
        Dim iRow As Integer
        Dim ldrRow As System.Data.DataRow
        Dim FlagSlipApproval As Boolean
        Dim ls_Connectionstring As String
        Dim ddAdapter As System.Data.SqlClient.SqlDataAdapter
        Dim ccCommand As System.Data.SqlClient.SqlCommand
        Dim ctCommand As System.Data.SqlClient.SqlTransaction

        ' A draft delete picks up every slip on the project marked draft, whatever its invoice_id.
        ' A billed delete picks up only the billed slips linked to this invoice.
        If isDraft Then
            lsSQL = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_draft%' AND project_id = '" & Replace(iProjectID, "'", "''") & "'"
        Else
            lsSQL = "SELECT * From Time_Expense WHERE completion_image LIKE '%slip_billed%' AND project_id = '" & Replace(iProjectID, "'", "''") & "' AND invoice_id = '" & Replace(iInvoiceID, "'", "''") & "'"
        End If
        tmp_dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)

        If Not tmp_dt Is Nothing Then
            For iRow = 0 To tmp_dt.Rows.Count - 1
                loSlip = New Time_Expense
                ' lUpdates lists the names of the fields set on loSlip for this row, and it is
                ' cleared for each slip.
                lUpdates.Clear()

                'Determine the state of the slip once reverted.
                If fnSlipApprovalRequird(iProjectID) Then
                    ' A flag_approved that is non-empty and not "0" makes the slip approved. A
                    ' null or 0 flag makes it complete.
                    If Not tmp_dt.Rows(iRow).Item("flag_approved") & "" = "" AndAlso Not tmp_dt.Rows(iRow).Item("flag_approved") & "" = "0" Then
                        loSlip.completion_image = "../AO_Images/slip_approved.png"
                    Else
                        loSlip.completion_image = "../AO_Images/slip_complete.png"
                    End If
                Else
                    If tmp_dt.Rows(iRow).Item("charge_status_id") = 0 Then
                        loSlip.completion_image = "../AO_Images/slip_nocharge.png"
                    Else
                        loSlip.completion_image = "../AO_Images/slip_complete.png"
                    End If
                End If
                lUpdates.Add("completion_image")
                loSlip.markup = 0
                lUpdates.Add("markup")
                loSlip.invoiced_amount = 0
                lUpdates.Add("invoiced_amount")

                ' Hourly slips (rate type 1) and no-charge slips get hours × bill_rate, so 2.5 ×
                ' 120 gives 300. Rate type 2 uses bill_rate as a flat total. Other slips do not
                ' get "total" added to the field list.
                If ((tmp_dt.Rows(iRow).Item("rate_type_id") & "" = "1" Or tmp_dt.Rows(iRow).Item("charge_status_id") & "" = "0") And IsNumeric(tmp_dt.Rows(iRow).Item("hours") & "")) And IsNumeric(tmp_dt.Rows(iRow).Item("bill_rate") & "") Then
                    loSlip.total = tmp_dt.Rows(iRow).Item("hours") * tmp_dt.Rows(iRow).Item("bill_rate")
                    lUpdates.Add("total")
                ElseIf tmp_dt.Rows(iRow).Item("rate_type_id") & "" = "2" And IsNumeric(tmp_dt.Rows(iRow).Item("bill_rate")) Then
                    loSlip.total = tmp_dt.Rows(iRow).Item("bill_rate")
                    lUpdates.Add("total")
                End If

                ' Tax 1 applies unless the method is "no_tax", and tax 2 applies only with
                ' "two_rates". For a total of 300 with rates 0.05 and 0.08, the tax is 15 + 24 =
                ' 39, and total_with_tax becomes 339.
                If tmp_dt.Rows(iRow).Item("flag_tax1") & "" <> "" AndAlso (tmp_dt.Rows(iRow).Item("flag_tax1") & "" = True And IsNumeric(tmp_dt.Rows(iRow).Item("tax1") & "") And tmp_dt.Rows(iRow).Item("tax_method") & "" <> "no_tax") Then loSlip.total_with_tax = tmp_dt.Rows(iRow).Item("tax1") * loSlip.total
                If tmp_dt.Rows(iRow).Item("flag_tax2") & "" <> "" AndAlso (tmp_dt.Rows(iRow).Item("flag_tax2") & "" = "True" And IsNumeric((tmp_dt.Rows(iRow).Item("tax2") & "")) And tmp_dt.Rows(iRow).Item("tax_method") & "" = "two_rates") Then loSlip.total_with_tax += tmp_dt.Rows(iRow).Item("tax2") * loSlip.total
                loSlip.total_with_tax = loSlip.total + loSlip.total_with_tax
                lUpdates.Add("total_with_tax")

                loSlip.invoice_id = Nothing
                lUpdates.Add("invoice_id")

                ' time_expense_id is set and listed so that the update applies to this slip.
                loSlip.time_expense_id = tmp_dt.Rows(iRow).Item("time_expense_id")
                lUpdates.Add("time_expense_id")

                loSlip.ParamList = lUpdates

                loSlip.CreateUpdateTimeExpense(True, False)
            Next
        End If

        'update lineitem amounts, delete lineitems for invoice
        lsSQL = "SELECT SUM(ISNULL(amount,0)) AS amount, project_phase_id " & _
                "FROM invoice_lineitems WHERE invoice_id = '" & Replace(iInvoiceID, "'", "''") & "' " & _
                "GROUP BY project_phase_id"
        tmp_dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)

        lsSQL = "DELETE From invoice_lineitems WHERE invoice_id = '" & Replace(iInvoiceID, "'", "''") & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

        ' Phase fees are restored only for a billed invoice. A phase with 2000 fixed fees and a
        ' 500 line-item sum drops to 1500 fixed fees, and its remaining fees rise by 500. This
        ' happens only when the fixed fees are above 0.
        If Not (tmp_dt Is Nothing OrElse tmp_dt.Rows.Count <= 0) And Not isDraft Then

            For Each drRow As System.Data.DataRow In tmp_dt.Rows
                If drRow.Item("amount") <> 0 Then
                    lsSQL = "UPDATE project_phase SET "
                    lsSQL = lsSQL & "clc_invoiced_fees_fixed = ISNULL(clc_invoiced_fees_fixed, 0) - " & drRow.Item("amount")
                    lsSQL = lsSQL & ", clc_invoiced_fees_remaining = ISNULL(clc_invoiced_fees_remaining, 0) + " & drRow.Item("amount")
                    lsSQL = lsSQL & " WHERE project_phase_id = '" & drRow.Item("project_phase_id").ToString & "' "
                    lsSQL = lsSQL & "AND ISNULL(clc_invoiced_fees_fixed, 0) > 0"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

                    ' Percent is fixed fees over the fixed budget, with a null budget counted as
                    ' 1. For example, 1500 over 5000 gives 0.3.
                    lsSQL = "UPDATE project_phase SET clc_invoiced_percent = clc_invoiced_fees_fixed / ISNULL(budget_fees_fixed, 1) WHERE project_phase_id = '" & drRow.Item("project_phase_id").ToString & "'"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
                End If
            Next
        End If
        If isDraft = False Then
            ' This must run before the invoice row is deleted, because it joins invoice to read
            ' invoice_amount.
            lsSQL = "UPDATE project SET clc_t_project_balance = ISNULL(clc_t_project_balance, 0) - ISNULL(invoice_amount, 0) from invoice WHERE "
            lsSQL = lsSQL & "project.project_id=invoice.project_id AND invoice.invoice_id= '" & Replace(iInvoiceID, "'", "''") & "'"
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
        End If
        ' Options are deleted before the invoice row itself.
        lsSQL = "DELETE From invoice_options WHERE invoice_id = '" & Replace(iInvoiceID, "'", "''") & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
        lsSQL = "DELETE From invoice WHERE invoice_id = '" & Replace(iInvoiceID, "'", "''") & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

        ' Transaction items that pointed to this invoice are unlinked rather than deleted.
        lsSQL = "UPDATE transaction_items SET invoice_id_on = null WHERE invoice_id_on = '" & Replace(iInvoiceID, "'", "''") & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

        'Recalculate NEW balance due
        ls_Connectionstring = New SQLNative().ConnectionString
        ' The stored procedure runs on a new connection in its own transaction. The statements
        ' above it ran on the session connection outside that transaction. Guid.Parse throws on a
        ' non-GUID project id, but by then every deletion has already happened.
        Using cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(ls_Connectionstring)
            ccCommand = New System.Data.SqlClient.SqlCommand
            If cn.State <> ConnectionState.Open Then cn.Open()
            ctCommand = cn.BeginTransaction() 'start Tran
            With ccCommand
                ccCommand = cn.CreateCommand ' add command with connection
                ccCommand.Connection = cn
                ccCommand.Transaction = ctCommand
                ccCommand.CommandType = CommandType.StoredProcedure
                ccCommand.CommandText = "Recal_Inv_Previous_Balance"
                ccCommand.Parameters.Add(New SqlClient.SqlParameter("@in_proj", SqlDbType.UniqueIdentifier))
                ccCommand.Parameters("@in_proj").Value = Guid.Parse(iProjectID)

                ccCommand.ExecuteNonQuery()

                ctCommand.Commit()
                cn.Close()

            End With
        End Using

        'BillingColor
        Dim billingID As String
        Dim strSQL As String
        ' Appending "" turns a null contact id into an empty string before it is passed to
        ' gf_BillingColor.
        strSQL = "SELECT Contact_ID FROM Project WHERE Project_ID='" & Replace(iProjectID, "'", "''") & "'"
        billingID = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal")) & ""
        Contact.gf_BillingColor(billingID)

        ' True is returned whenever the method reaches this point. Failures surface only as
        ' exceptions.
        deleteAnyInvoice = True
    End Function

#End Region

End Class
