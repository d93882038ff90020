' Checks whether a project's time and expense slips are ready to invoice, hands out invoice
' numbers, and marks slips and project totals once an invoice is made. The slip checks each build
' a count query over time_expense for one client and project, with the same optional date window,
' and run it on the session's "cnGlobal" connection. The invoice-number routines share one stored
' value in invoice_defaults: the increment routine returns that value and stores its successor,
' and the decrement routine can put the stored value back by one step. The closing helpers stamp
' an invoice's slips as billed and null the invoiced fee and percent columns of a project and its
' phases.
Imports LorleNia.mdlData
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Text.RegularExpressions
Partial Public Class Invoice

    ''' <summary>
    ''' Counts slips on hold: the hold image and charge_status_id -1. Any failure is passed on.
    ''' </summary>
    Public Shared Function checkSlipsOnHold(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try
            Dim strSQL As String = "SELECT COUNT(TE.time_expense_id)"
            strSQL += " FROM time_expense TE"
            ' CInt throws on a non-numeric client id, and the Catch below passes that on, so
            ' callers get the conversion error rather than a zero count.
            strSQL += " WHERE TE.ol_client_id=" + CInt(ol_client_id).ToString()
            ' Here the project id is compared exactly as given, while the other queries in this
            ' file wrap it in braces.
            strSQL += " AND TE.project_id='" + Replace(ls_ProjectID, "'", "''") + "'"
            strSQL += " AND TE.completion_image = '../AO_Images/slip_hold.png'"
            strSQL += " AND TE.charge_status_id=-1 "
            ' With bCutOffStart both bounds apply, inclusive; otherwise only the end bound
            ' applies, and only if it is non-empty; with neither, slips of every date are counted.
            If bCutOffStart Then
                strSQL += " AND TE.slip_date >= '" + Replace(ls_cutOffStart, "'", "''") + "' AND TE.slip_date <= '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            ElseIf (Not ls_cutOffEnd = "") Then
                strSQL += " AND TE.slip_date <=  '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            End If

            Return CInt(gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal")))

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reads the project's slip-approval flag; any failure, including a conversion failure from
    ''' CBool, ends in Return 0, which becomes False.
    ''' </summary>
    Private Shared Function fnSlipApprovalRequird(ByVal ls_ProjectID As String) As Boolean
        Try
            Dim newSQLNative As SQLNative = New SQLNative

            Dim strSQL As String = "SELECT flag_slip_approval"
            strSQL += " FROM PROJECT"
            strSQL += " WHERE project_id='" + Replace(ls_ProjectID, "'", "''") + "'"

            Return CBool(gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal")))

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts the draft invoices of a project and client; because errors return 0, a failed query
    ''' reads the same as having no drafts.
    ''' </summary>
    Public Shared Function HasDraftInvoice(ByVal ls_ProjectID As String, ByVal ol_client_id As String) As Integer
        Try
            Dim strSQL As String = " SELECT count(invoice_id)"
            strSQL += " FROM invoice "
            strSQL += " WHERE project_id='{" + Replace(ls_ProjectID, "'", "''") + "}'"
            strSQL += " AND ol_client_id=" + CInt(ol_client_id).ToString()
            strSQL += " AND flag_draft=1"

            Dim newSQLNative As SQLNative = New SQLNative

            Return gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Counts slips marked complete whose approval flag is NULL or 0, within the same date rules as
    ''' the hold count. Failures are passed on.
    ''' </summary>
    Public Shared Function checkSlipsUnapproved(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try
            Dim strSQL As String = "SELECT COUNT(TE.time_expense_id)"
            strSQL += " FROM time_expense TE"
            strSQL += " WHERE TE.ol_client_id=" + CInt(ol_client_id).ToString()
            strSQL += " AND TE.project_id='{" + Replace(ls_ProjectID, "'", "''") + "}'"
            ' LIKE with wildcards on both sides matches any image path containing slip_complete,
            ' whatever folder or extension it has.
            strSQL += " AND TE.completion_image LIKE '%slip_complete%'"
            ' Both NULL and 0 count as not approved, so slips created before the flag was set are
            ' included.
            strSQL += " AND (flag_approved IS null OR flag_approved=0)"
            If bCutOffStart Then
                strSQL += " AND TE.slip_date >= '" + Replace(ls_cutOffStart, "'", "''") + "' AND TE.slip_date <= '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            ElseIf (Not ls_cutOffEnd = "") Then
                strSQL += " AND TE.slip_date <= '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            End If
            Dim newSQLNative As SQLNative = New SQLNative

            Return gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Counts slips whose image path contains slip_incomplete, within the same date rules. Failures
    ''' are passed on.
    ''' </summary>
    Public Shared Function checkSlipsIncomplete(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal bCutOffStart As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String) As Integer
        Try
            Dim strSQL As String = "SELECT COUNT(TE.time_expense_id)"
            strSQL += " FROM time_expense TE"
            strSQL += " WHERE TE.ol_client_id=" + CInt(ol_client_id).ToString()
            strSQL += " AND TE.project_id='{" + Replace(ls_ProjectID, "'", "''") + "}'"
            strSQL += " AND TE.completion_image LIKE '%slip_incomplete%'"
            If bCutOffStart Then
                strSQL += " AND TE.slip_date >= '" + Replace(ls_cutOffStart, "'", "''") + "' AND TE.slip_date <= '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            ElseIf (Not ls_cutOffEnd = "") Then
                strSQL += " AND TE.slip_date <=  '" + Replace(ls_cutOffEnd, "'", "''") + "'"
            End If
            Dim newSQLNative As SQLNative = New SQLNative

            Return gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

        Catch ex As Exception
            Throw
        End Try
    End Function

    ' One request at a time reads and advances the stored number, so two requests cannot be
    ' handed the same one.
    Private Shared ReadOnly invoiceNumberLock As New Object

    ''' <summary>
    ''' Returns the invoice number that was stored and stores the one after it, skipping numbers
    ''' that either in-use check reports; with IncReq False it only reads and returns the stored
    ''' number.
    ''' </summary>
    Public Shared Function invoiceNumber_increment(Optional IncReq As Boolean = True) As String
        Dim sNewNum, sDelimeter, sCurrNum, sNewnumIncr, sChar, sCurrNumIncr As String
        Dim iHyphens, iLenNumIncr, x As Integer
        Dim rhyphens As Regex
        Dim delimArray As String()
        Dim newSqlNative As New SQLNative

        ' The lock is per thread and re-entrant, so the recursive calls made below from inside it
        ' do not block.
        SyncLock invoiceNumberLock
        Dim strSQL As String = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        sCurrNum = newSqlNative.ExecuteScalar(strSQL)

        ' In Visual Basic an empty string compares equal to Nothing, so both a NULL and an empty
        ' stored value get the TEMP placeholder.
        If sCurrNum = Nothing Then
            sCurrNum = "TEMP - " + New System.Random().Next().ToString
        End If

        delimArray = New String() {"-", " ", "."}
        sDelimeter = ""
        ' The delimiters are tried in order and the first one found wins. The pattern "." matches
        ' any character, so for any non-empty value the loop stops by then; if there is no literal
        ' period, LastIndexOf returns -1 and the whole value is treated as the number part.
        For Each s As String In delimArray
            sDelimeter = s
            rhyphens = New Regex(sDelimeter)
            iHyphens = rhyphens.Matches(sCurrNum).Count
            If iHyphens > 0 Then
                Exit For
            End If
        Next

        Dim indexOfHyphen
        If iHyphens > 0 Then
            indexOfHyphen = sCurrNum.LastIndexOf(sDelimeter)
        Else
            indexOfHyphen = 0
        End If
        If indexOfHyphen >= sCurrNum.Length Then
            indexOfHyphen = sCurrNum.Length - 1
        End If
        ' For "INV-0042" the index is 3, the suffix is "0042", iLenNumIncr is 5 and sChar is
        ' "INV-".
        sCurrNumIncr = sCurrNum.Substring(indexOfHyphen + 1)
        iLenNumIncr = sCurrNum.Length - indexOfHyphen
        sChar = sCurrNum.Substring(0, sCurrNum.Length - iLenNumIncr + 1)
        ' A suffix that is not numeric leaves x at 0. Because x is an Integer, the suffix plus one
        ' must fit in Int32.
        If IsNumeric(sCurrNumIncr) Then
            x = CDbl(sCurrNumIncr) + 1
        End If

        sNewnumIncr = ""
        ' Zeros are added so the number part keeps its width: "0042" becomes "0043" with two zeros
        ' added. For "INV-99" the loop runs no times and the result is "INV-100".
        For z As Integer = 1 To iLenNumIncr - (x.ToString().Length) - 1
            sNewnumIncr += "0"
        Next

        sNewNum = sChar + sNewnumIncr + x.ToString()

        ' Returns before anything is written, so a peek never changes the stored value.
        If (Not IncReq) Then
            Return sCurrNum
        End If

        ' Storing sNewNum first makes each recursive call start from it. Each call returns the
        ' value it read and stores the next one, so the loop ends with sNewNum on the first free
        ' number. For example, if N1 is in use, the first call returns N1 and the second returns
        ' N2.
        If fp_checkInvoiceNumberInUse(sNewNum) Then
            strSQL = "UPDATE invoice_defaults SET invoice_number='" + Replace(sNewNum, "'", "''") + "'"
            newSqlNative.ExecuteScalar(strSQL)
            Do While fp_checkInvoiceNumberInUse(sNewNum)
                sNewNum = invoiceNumber_increment()
            Loop
        End If
        If fp_checkAltInvoiceNumberInUse(sNewNum) Then
            strSQL = "UPDATE invoice_defaults SET invoice_number='" + Replace(sNewNum, "'", "''") + "'"
            newSqlNative.ExecuteScalar(strSQL)
            Do While fp_checkAltInvoiceNumberInUse(sNewNum)
                sNewNum = invoiceNumber_increment()
            Loop
        End If

        ' This overwrites whatever the recursive calls stored, leaving the first free number as
        ' the next one to hand out.
        strSQL = "UPDATE invoice_defaults SET invoice_number='" + Replace(sNewNum, "'", "''") + "'"
        newSqlNative.ExecuteScalar(strSQL)


        ' The caller gets the number read at the start, not sNewNum.
        Return sCurrNum
        End SyncLock

    End Function

    ''' <summary>
    ''' With an old number, this puts the stored value back to that number only when its last part
    ''' is exactly one below the stored value's last part, and otherwise returns "" without writing.
    ''' With an empty old number, it advances the stored value by one instead.
    ''' </summary>
    Public Shared Function invoiceNumber_decrement(ByVal sOldNum As String)
        Dim sDelimeter, sCurrNum, sNewnumIncr, sChar As String
        Dim iHyphens, iLenNumIncr As Integer
        Dim rhyphens As Regex
        Dim y, sDbNumIncr As String

        'determine the increment correlation
        '----------------------------------------
        Dim delimArray() As String
        Dim newSqlNative As New SQLNative

        strSQL = "SELECT Top 1 invoice_number FROM Invoice_defaults"
        sCurrNum = newSqlNative.ExecuteScalar(strSQL)

        'some databases will have NULL value in the invoice_number column, from the start
        If sCurrNum = Nothing Then
            sCurrNum = "TEMP - " + New System.Random().Next().ToString
        End If

        If sCurrNum <> "" Then
            ' Splits on the first of hyphen, space or period that occurs and takes the last
            ' segment as the stored number part.
            If sCurrNum.Contains("-") Then
                delimArray = sCurrNum.Split("-")
            ElseIf sCurrNum.Contains(" ") Then
                delimArray = sCurrNum.Split(" ")
            ElseIf sCurrNum.Contains(".") Then
                delimArray = sCurrNum.Split(".")
            Else
                delimArray = sCurrNum.Split("")
            End If
        End If
        y = delimArray(delimArray.Length - 1)

        If sOldNum <> "" Then
            If sOldNum.Contains("-") Then
                delimArray = sOldNum.Split("-")
            ElseIf sOldNum.Contains(" ") Then
                delimArray = sOldNum.Split(" ")
            ElseIf sOldNum.Contains(".") Then
                delimArray = sOldNum.Split(".")
            Else
                delimArray = sOldNum.Split("")
            End If
            'as a "safety feature", truncation is unlikely for up to 999999999999, as I'll just convert the remaining "string" back to number
            sDbNumIncr = delimArray(delimArray.Length - 1)
            ' For a stored "INV-0043" and an old "INV-0042", 42 = 43 - 1, so "INV-0042" becomes
            ' the stored value again. A non-numeric segment makes CDbl throw out of this function,
            ' since there is no Try here.
            If CDbl(sDbNumIncr) = CDbl(y) - 1 Then
                sCurrNum = sOldNum
            Else : Return ""
            End If
        Else
            ' This branch parses the stored value the same way as the increment routine and adds
            ' one, with no IsNumeric guard, so a non-numeric suffix throws.
            sOldNum = sCurrNum

            '----------------------------------------
            delimArray = New String() {"-", " ", "."}
            sDelimeter = ""
            For Each s As String In delimArray
                sDelimeter = s
                rhyphens = New Regex(sDelimeter)
                iHyphens = rhyphens.Matches(sOldNum).Count
                If iHyphens > 0 Then
                    Exit For
                End If
            Next

            Dim indexOfHyphen As Integer
            If iHyphens > 0 Then
                indexOfHyphen = sOldNum.LastIndexOf(sDelimeter)
            Else
                indexOfHyphen = 0
            End If
            sDbNumIncr = sOldNum.Substring(indexOfHyphen + 1)
            iLenNumIncr = sOldNum.Length - indexOfHyphen
            sChar = sOldNum.Substring(0, sOldNum.Length - iLenNumIncr + 1)

            y = CDbl(sDbNumIncr) + 1

            sNewnumIncr = ""
            ' The padding keeps the width of the number part: "0042" is written back as "0043".
            For z As Integer = 1 To iLenNumIncr - (y.ToString().Length) - 1
                sNewnumIncr += "0"
            Next

            sCurrNum = sChar + sNewnumIncr + y.ToString()
        End If

        strSQL = "UPDATE invoice_defaults SET invoice_number='" + Replace(sCurrNum, "'", "''") + "'"
        newSqlNative.ExecuteSql(strSQL, False)

        Return sCurrNum

    End Function

    Private Shared Function finalizeSlips(ByVal pInvID As String) As Boolean
        Try

            ' Stamps every slip of the invoice for the session's client with the billed images,
            ' both the full size and the small one.
            Dim strSQL As String = "UPDATE time_expense" _
                                   & " SET completion_image = '../AO_Images/slip_billed.png'" _
                                   & ", clc_completion_image = '../AO_Images/slip_billed_sm.png'" _
                                   & " WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " " _
                                   & "AND invoice_id = '" & Replace(pInvID, "'", "''") & "'"

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

            Return True
        Catch ex As Exception
            ' Any failure is reported only as False; the exception itself is discarded.
            Return False
        End Try
    End Function

    Private Shared Function clearProjectInvoicedAmounts(iProjectID As String) As Boolean
        Dim SQLNative As New SQLNative
        Try
            Dim sqlStr As String
            ' Phases are cleared first and the project row second, as two separate statements. If
            ' the second fails, the phase rows stay cleared and False is returned.
            sqlStr = "UPDATE project_phase SET clc_invoice_bill_fees = NULL, clc_invoice_bill_percent = NULL, invoice_bill_fees = NULL, invoice_bill_percent = NULL" _
            + " WHERE project_id = '" + Replace(iProjectID, "'", "''") + "'"
            SQLNative.ExecuteSql(sqlStr, False)
            sqlStr = "UPDATE project SET invoice_bill_fees = NULL" _
            + ", invoice_bill_percent = NULL, clc_inv_t_bill_fees = NULL, clc_inv_t_bill_prcnt = NULL" _
            + " WHERE project_id = '" + Replace(iProjectID, "'", "''") + "'"
            SQLNative.ExecuteSql(sqlStr, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
