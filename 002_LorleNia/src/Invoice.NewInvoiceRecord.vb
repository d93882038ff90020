Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.VisualBasic
Imports SharedFunctions

Partial Public Class Invoice

#Region "Main methods "

    ''' <summary>
    ''' Collects the ids of completed, approved or no-charge slips with slip_type_id 1 whose job
    ''' code is a capped job code (flag_cap = 1) of the project. The dataset goes into
    ''' ds_HourlyBasicSvc and the quoted, comma-separated id list into hourlyBasicSvcSQLQuery. A
    ''' non-numeric client id makes CLng throw, and any exception returns False.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs_hourly(ByVal ls_ProjectID As String, ByVal ol_client_id As String, _
                                                      ByVal lb_SlipRequireApproval As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, _
                                                      ByRef objInv As Invoice) As Boolean


        Try
            ' Slips are filtered by the ol_client_id parameter, while the job code subquery uses
            ' objInv.ol_client_id. The "%nocharge%" pattern matches any completion_image
            ' containing that text.
            Dim ls_SQLQuery As String = "SELECT TE.time_expense_id " _
                & "FROM time_expense TE, [user_table] U, contact C " _
                & "WHERE TE.ol_client_id = " & CLng(ol_client_id) _
                & " AND TE.project_id = '" & Replace(ls_ProjectID, "'", "''") _
                  & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%' ) " _
                & "AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " _
                & "AND U.contact_id = C.contact_id AND TE.user_id = U.user_id  " _
                  & "AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & CLng(objInv.ol_client_id) & " AND j.project_id = '" & Replace(ls_ProjectID, "'", "''") & "' AND j.flag_cap = 1) "


            If lb_SlipRequireApproval Then
                ls_SQLQuery += " AND TE.flag_approved = 1 "
            End If

            ' Both dates must parse through gf_GetMeDate to apply a range; otherwise only the end
            ' date bounds the slips. The raw strings, not the parsed dates, go into the SQL.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                ls_SQLQuery = ls_SQLQuery & " AND TE.slip_date >= '" & Replace(ls_cutOffStart, "'", "''") & "' " & "AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "' "

            Else
                ls_SQLQuery = ls_SQLQuery & " AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
            End If

            ls_SQLQuery &= " ORDER BY TE.job_code_id asc "

            Dim o_data As New SQLNative
            objInv.ds_HourlyBasicSvc = o_data.ExecuteSqlDataSet(ls_SQLQuery)

            ' The list is cleared before filling, unlike the expense list, so earlier ids never
            ' carry over.
            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                ' A Nothing dataset makes this line throw, and the Catch then returns False.
                If .Tables(0) IsNot Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    '### Start Iterating through all selected Hourly Basic Services Rows
                    For Each row As DataRow In .Tables(0).Rows

                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= row(0).ToString
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "

                    Next

                End If
            End With

            If Not (objInv.hourlyBasicSvcSQLQuery = "") Then

                ' Cutting at the last comma drops the trailing ", ". For example, "'A', 'B', "
                ' becomes "'A', 'B'".
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Same selection as getHourlyBasicSrvcs_hourly, but joined to project_phase and limited to
    ''' phases with flag_hourly_fee = 1. It writes the same two fields, so whichever of the two runs
    ''' last decides their contents.
    ''' </summary>
    Public Shared Function getBasicSer_FixFee_HourlyPhases(ByVal ls_ProjectID As String, ByVal ol_client_id As String, _
                                                       ByVal lb_SlipRequireApproval As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, _
                                                       ByRef objInv As Invoice) As Boolean

        Try

            ' The inner join on phase_id drops slips with no matching project_phase row.
            Dim ls_SQLQuery As String = "SELECT TE.time_expense_id " _
                & "FROM time_expense TE, [user_table] U, contact C, project_phase PP " _
                & "WHERE PP.project_phase_id = TE.phase_id AND TE.ol_client_id = " & CLng(ol_client_id) _
                & " AND TE.project_id = '" & Replace(ls_ProjectID, "'", "''") _
                  & "' AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') " _
                & "AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " _
                & "AND U.contact_id = C.contact_id AND TE.user_id = U.user_id  " _
                  & "AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = " & CLng(objInv.ol_client_id) & " AND j.project_id = '" & Replace(ls_ProjectID, "'", "''") & "' AND j.flag_cap = 1) AND PP.flag_hourly_fee =1"


            If lb_SlipRequireApproval Then
                ls_SQLQuery += " AND TE.flag_approved = 1 "
            End If

            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                ls_SQLQuery = ls_SQLQuery & " AND TE.slip_date >= '" & Replace(ls_cutOffStart, "'", "''") & "' " & "AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "' "

            Else
                ls_SQLQuery = ls_SQLQuery & " AND TE.slip_date <= '" & Replace(ls_cutOffEnd, "'", "''") & "'"
            End If

            ls_SQLQuery &= " ORDER BY TE.job_code_id asc "

            Dim o_data As New SQLNative
            objInv.ds_HourlyBasicSvc = o_data.ExecuteSqlDataSet(ls_SQLQuery)

            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                If .Tables(0) IsNot Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    '### Start Iterating through all selected Hourly Basic Services Rows
                    For Each row As DataRow In .Tables(0).Rows

                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= row(0).ToString
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "

                    Next

                End If
            End With

            If Not (objInv.hourlyBasicSvcSQLQuery = "") Then

                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns the totals already computed on objInv into the stored invoice fields, saves the
    ''' invoice as a draft, flags the project as having a draft invoice, and copies the project's
    ''' billing options into invoice_options. It returns False without saving when the invoice id
    ''' already exists, and returns False on any exception.
    ''' </summary>
    Public Shared Function completeNewInvoiceRecord(ByVal ls_ProjectID As String, ByRef objInv As Invoice, ByVal ls_UserID As Guid) As Boolean
        Try

            Dim ls_SQLQuery As String

            Dim o_data As New SQLNative
            ls_SQLQuery = "SELECT i.invoice_id FROM invoice i WHERE i.ol_client_id = " & CLng(objInv.ol_client_id) _
                & " AND i.invoice_id = '" _
                & objInv.invoice_id.ToString _
                & "' ORDER BY i.invoice_id "

            ' Appending "" turns a Nothing or DBNull result into an empty string, so only an
            ' existing row stops the save.
            If Not (o_data.ExecuteScalar(ls_SQLQuery) & "" = String.Empty) Then
                Return False
            End If

            '---Set the required Email Name
            ls_SQLQuery = "SELECT contact_id, principle_id FROM PROJECT WHERE project_id='{" & Replace(ls_ProjectID, "'", "''") & "}'"
            Dim o_dataReader As SqlDataReader = o_data.ExecuteSqlReader(ls_SQLQuery)
            Try
                ' Only the first project row is read, and the reader is closed whatever happens.
                If o_dataReader.HasRows = True Then
                    o_dataReader.Read()
                    objInv.contact_id = o_dataReader("contact_id")
                    ' principle_id is assigned only when it is not empty, so a null value leaves
                    ' the field as it was.
                    If o_dataReader("principle_id").ToString <> "" Then
                        objInv.principle_id = o_dataReader("principle_id")
                    End If
                End If
            Finally
                o_dataReader.Close()
            End Try

            objInv.create_date = Date.Now
            ' Guid.Parse throws when the session holds no valid user id, which ends in the Catch
            ' and a return of False.
            objInv.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.cutoff_date = gf_GetMeDate(objInv.cutOffEnd)
            objInv.flag_draft = 1
            ' For example, hourly 1000 plus fixed fee 500 minus basic adjustment 100 gives a cap
            ' amount of 1400.
            objInv.cap_amount = objInv.hourlyBasicSvcTotal + objInv.fixedFeeTotal - objInv.slipAdjustmentBasic

            'Calculate and set the Account Balance
            objInv.account_balance = objInv.projectBalance

            '#0 Calculate Credit Payments
            objInv.credit_payment = objInv.credits + objInv.creditsForInvoice

            '#1 calculate expense amount
            objInv.expense_amount = objInv.expenseTotal - objInv.expense_markup_amount

            '#2 calculate Interest
            objInv.interest = objInv.interest
            objInv.invoice_amount = objInv.total

            '#3 calculate invoice paid and invoice remaining
            ' If there's money left that hasn't already been paid, or for some reason the Invoice Total is 0 or less...
            '### Get the Account Balance (Aging Summary Control)
            Dim ld_CurrBalance As Double = objInv.previousBalance + objInv.payments - objInv.refunds

            ' With a balance of zero or below, the invoice is fully paid when the credit balance
            ' covers total plus creditsForInvoice plus retainerFromForInvoice. Take a balance of
            ' −300 with no invoice credits or retainer: a total of 200 gives paid 200 and
            ' remaining 0.
            If ld_CurrBalance <= 0 Then
                ' If there's a credit balance
                ' If we don't need to take remaining credits or retainers to pay this invoice off then
                If (objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice) > (ld_CurrBalance * -1) Then
                    'take any remaining credits and/or retainer from and pay this invoice off

                    'but also deduct the retainer payment from from invoice_paid i.e. do not document this payment in our records from the retainer account
                    'it is accounted for in the credit account
                    'fix bug with retainer balance... when hide retainer applied work, with show retainer report no change is required. this shd equals balance amount. 

                    If objInv.showRetainer = "show" Then
                        ' In show mode, continuing the example with a total of 500: paid = (0 + 0
                        ' − 300) × −1 = 300, and remaining = 500 − 300 = 200.
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice + ld_CurrBalance) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice + ld_CurrBalance
                    Else
                        ' In hide mode the prior credit balance is not applied. With the same
                        ' numbers, paid is 0 and remaining is 500.
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
                    End If


                Else
                    ' Mark the invoice as fully paid with nothing remaining.
                    objInv.invoice_paid = objInv.total
                    objInv.invoice_remaining = 0
                    objInv.flag_fully_paid = 1
                End If
            Else
                ' With a positive balance, only this invoice's credits and retainer reduce what
                ' remains.
                objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
            End If

            'Problem with written off accounts and negative value after posting invoice
            If objInv.invoice_remaining IsNot Nothing Then
                ' invoice_remaining is nullable, so a value is rounded only when present.
                ' Away-from-zero rounding turns 0.125 into 0.13.
                objInv.invoice_remaining = Math.Round(objInv.invoice_remaining.Value, 2, MidpointRounding.AwayFromZero)
            End If

            '#4 Build the invoice system message
            objInv.invoice_system_message = objInv.invoice_message & ""

            '#5 Formality set modify date and modified by
            objInv.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.modify_date = DateTime.Now

            ' Additional services are recorded outside the cap, less their own slip adjustment.
            objInv.no_cap_amount = objInv.additionalTotal - objInv.slipAdjustmentAdditional

            If objInv.showRetainer = "hide" Then
                ' In hide mode, retainer amounts are taken out of payments before the sign is
                ' flipped. For example, payments 1000, retainerFromForInvoice 200 and retainerFrom
                ' 100 give (1000 − 200 − 100) × −1 = −700.
                objInv.payment_received = (objInv.payments - objInv.retainerFromForInvoice - objInv.retainerFrom) * -1
            Else
                objInv.payment_received = objInv.payments * -1
            End If

            objInv.previous_balance = objInv.previousBalance
            objInv.refund_amount = objInv.refunds
            objInv.remit_date = objInv.dueDate
            objInv.retainer_balance = objInv.retainerBalance
            ' Both retainer-from amounts are stored with the sign flipped.
            objInv.retainer_payment_from = (objInv.retainerFromForInvoice + objInv.retainerFrom) * -1
            objInv.retainer_payment_to = objInv.retainerTo
            objInv.retainer_refund = objInv.retainerRefund

            objInv.tax_amount1 = objInv.tax1Total
            objInv.tax_amount2 = objInv.tax2Total
            objInv.time_amount = objInv.timeTotal

            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                ' When both additional and hourly totals are positive, the time adjustment is
                ' counted twice. For example, totalAdjustment 10 and timeAdjustment 5 give 20 here
                ' instead of 15.
                objInv.clc_total_adjustment = objInv.totalAdjustment + (objInv.timeAdjustment * 2) + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If

            'To prevent from lock out
            objInv.expense_tax_percent = 0
            objInv.service_tax_percent = 0

            'Save Adjusted fields
            objInv.adjust_credit_payments = 0
            objInv.adjust_payments_received = 0
            objInv.adjust_previous_balance = 0
            objInv.adjust_refund_amount = 0
            ' Of the adjust_ fields set here, only total charges carries a value; it copies the
            ' adjustment just computed.
            objInv.adjust_total_charges = objInv.clc_total_adjustment


            ' The invoice row is saved before the project flag and the options copy. A failure
            ' after this point returns False, but the saved invoice stays.
            objInv.gf_Save()
            ls_SQLQuery = "UPDATE project SET clc_flag_draft_invoice_exists = 1 WHERE project_id='" & objInv.project_id.ToString & "'"
            o_data.ExecuteSql(ls_SQLQuery, False)

            ' CDate throws on an empty or invalid cutoff, which returns False after the save. The
            ' Boolean result of fp_FillInvoiceOptions is not checked.
            fp_FillInvoiceOptions(objInv.project_id.ToString, objInv.invoice_id.ToString, CDate(objInv.cutOffStart), CDate(objInv.cutOffEnd))
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies the project's first project_bill row into a new invoice_options row for the invoice,
    ''' adding the date range. Fill loads the existing invoice_options rows, and only the added row
    ''' is inserted by Update. Returns True when project_bill has no row and nothing is written, and
    ''' False on any exception.
    ''' </summary>
    Private Shared Function fp_FillInvoiceOptions(ByVal pPId As String, ByVal pInvId As String, ByVal pFromDate As Date, ByVal pToDate As Date)

        Dim ReportInfoReader As SqlDataReader = Nothing
        Dim lo_cmd As SqlCommand
        Dim ld_Table As New DataTable
        lo_cmd = New SqlCommand

        Try
            'Fill the Invoice Option Table
            Dim lda As New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM invoice_options", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The command builder supplies the INSERT that lda.Update runs for the added row.
            Dim cb As New System.Data.SqlClient.SqlCommandBuilder(lda)
            lda.Fill(ld_Table)
            'Fill Values through project_bill
            With lo_cmd
                ' The session connection is shared by the reader and the adapter.
                .Connection = HttpContext.Current.Session("cnGlobal")
                .CommandText = "SELECT TOP 1 * FROM project_bill WHERE project_id = @project_id"
                .Parameters.AddWithValue("@project_id", pPId)
                ReportInfoReader = lo_cmd.ExecuteReader
            End With
            If ReportInfoReader.HasRows = True Then
                Dim ld_Row As DataRow = ld_Table.NewRow
                ReportInfoReader.Read()
                ld_Row("invoice_options_id") = Guid.NewGuid
                ld_Row("invoice_id") = pInvId
                ld_Row("project_id") = pPId
                ' The client id is written as 1 rather than copied from project_bill.
                ld_Row("ol_client_id") = 1
                ld_Row("charge_status") = ReportInfoReader("charge_status")
                ld_Row("flag_compound_interest") = ReportInfoReader("flag_compound_interest")
                ld_Row("interest_rate") = ReportInfoReader("interest_rate")
                ld_Row("interest_terms") = ReportInfoReader("interest_terms")
                ld_Row("last_invoice_amount") = ReportInfoReader("last_invoice_amount")
                ld_Row("last_invoice_date") = ReportInfoReader("last_invoice_date")
                ld_Row("last_invoice_no") = ReportInfoReader("last_invoice_no")
                ld_Row("payment_terms") = ReportInfoReader("payment_terms")
                ld_Row("previous_balance") = ReportInfoReader("previous_balance")
                ld_Row("project_balance_adjustment") = ReportInfoReader("project_balance_adjustment")
                ld_Row("invoice_method") = ReportInfoReader("invoice_method")
                ld_Row("flag_cap") = ReportInfoReader("flag_cap")
                ld_Row("hourly_cap_amount") = ReportInfoReader("hourly_cap_amount")
                ld_Row("adjustment_type") = ReportInfoReader("adjustment_type")
                ld_Row("adjustment_by") = ReportInfoReader("adjustment_by")
                ld_Row("adjustment_amount") = ReportInfoReader("adjustment_amount")
                ld_Row("adjustment_apply_to") = ReportInfoReader("adjustment_apply_to")
                ld_Row("adjustment_description") = ReportInfoReader("adjustment_description")
                ld_Row("expense_markup_by") = ReportInfoReader("expense_markup_by")
                ld_Row("expense_markup_amount") = ReportInfoReader("expense_markup_amount")
                ld_Row("show_optional_report") = ReportInfoReader("show_optional_report")
                ld_Row("flag_include_statement") = ReportInfoReader("flag_include_statement")
                ld_Row("flag_show_retainer") = ReportInfoReader("flag_show_retainer")
                ld_Row("invoice_report") = ReportInfoReader("invoice_report")
                ld_Row("flag_invoice_msg_top") = ReportInfoReader("flag_invoice_msg_top")
                ld_Row("tax_rate1") = ReportInfoReader("tax_rate1")
                ld_Row("tax_rate2") = ReportInfoReader("tax_rate2")
                ld_Row("unit_cost_size") = ReportInfoReader("unit_cost_size")
                ld_Row("unit_cost_rate") = ReportInfoReader("unit_cost_rate")
                ld_Row("unit_cost_units") = ReportInfoReader("unit_cost_units")
                ld_Row("tax_method") = ReportInfoReader("tax_method")
                ld_Row("tax_rate_time") = ReportInfoReader("tax_rate_time")
                ld_Row("tax_rate_exp") = ReportInfoReader("tax_rate_exp")
                ld_Row("flag_invoice_time") = ReportInfoReader("flag_invoice_time")
                ld_Row("flag_invoice_time_showrate") = ReportInfoReader("flag_invoice_time_showrate")
                ld_Row("flag_invoice_exp") = ReportInfoReader("flag_invoice_exp")
                ld_Row("flag_invoice_time_showhrs") = ReportInfoReader("flag_invoice_time_showhrs")
                ld_Row("invoice_time_method") = ReportInfoReader("invoice_time_method")
                ld_Row("invoice_exp_method") = ReportInfoReader("invoice_exp_method")
                ld_Row("invoice_summarize_by") = ReportInfoReader("invoice_summarize_by")
                ld_Row("flag_invoice_exp_qtyrate") = ReportInfoReader("flag_invoice_exp_qtyrate")
                ld_Row("flag_show_fee_calc") = ReportInfoReader("flag_show_fee_calc")
                ld_Row("invoice_balance_due") = ReportInfoReader("invoice_balance_due")
                ld_Row("dsedpe_rate") = ReportInfoReader("dsedpe_rate")
                ld_Row("dsedpe_type") = ReportInfoReader("dsedpe_type")
                ld_Row("poc_value") = ReportInfoReader("poc_value")
                ld_Row("poc_percent") = ReportInfoReader("poc_percent")
                ld_Row("poc_fees_clc") = ReportInfoReader("poc_fees_clc")
                ld_Row("invoice_output") = ReportInfoReader("invoice_output")
                ld_Row("date_range_from") = pFromDate
                ld_Row("date_range_to") = pToDate
                ld_Row("Flag_Show_Task") = ReportInfoReader("Flag_Show_Task")
                ' The reader is closed before Update so the same connection is free for the
                ' INSERT.
                ReportInfoReader.Close()
                ld_Table.Rows.Add(ld_Row)
                lda.Update(ld_Table)
                ld_Table.AcceptChanges()
            End If
            Return True

        Catch Ex As Exception

            Return False
        Finally
            ' Closing again here covers failures raised while the reader is still open.
            If ReportInfoReader IsNot Nothing Then
                ReportInfoReader.Close()
            End If
        End Try

    End Function
#End Region

    ''' <summary>
    ''' True when at least one invoice already uses the number, after gf_CleanString is applied to
    ''' it.
    ''' </summary>
    Public Shared Function fp_checkInvoiceNumberInUse(ls_InvoiceNumber As String) As Boolean
        
        Dim ls_SQLQuery As String = "SELECT COUNT(*) FROM invoice WHERE invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim o_data As New SQLNative
        If (o_data.ExecuteScalar(ls_SQLQuery) > 0) Then

            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Same check as fp_checkInvoiceNumberInUse, but against alt_invoice_number.
    ''' </summary>
    Public Shared Function fp_checkAltInvoiceNumberInUse(ls_InvoiceNumber As String) As Boolean

        Dim ls_SQLQuery As String = "SELECT COUNT(*) FROM invoice WHERE alt_invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim o_data As New SQLNative
        If (o_data.ExecuteScalar(ls_SQLQuery) > 0) Then

            Return True
        Else
            Return False
        End If


    End Function

   


    ''' <summary>
    ''' Returns 1 when the project's project_bill row names an invoice_report, and 0 when it is
    ''' empty, missing, or the lookup throws. A non-numeric client id makes CLng throw and so yields
    ''' 0.
    ''' </summary>
    Private Shared Function fnCheckForInvTemplate(ol_client_id As String, ls_ProjectID As String) As Integer
        Try
            Dim ls_SQLQuery As String
            Dim lstr_template As String
            Dim o_data As SQLNative

            ' The project id is wrapped in braces, a form SQL Server accepts for a
            ' uniqueidentifier literal.
            ls_SQLQuery = "SELECT invoice_report FROM project_bill" _
                        + " WHERE ol_client_id=" + CLng(ol_client_id).ToString() _
                        + " AND  project_id='{" + Replace(ls_ProjectID, "'", "''") + "}'"

            o_data = New SQLNative()

            lstr_template = mdlData.gf_ExecuteQueryScalar(ls_SQLQuery, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If String.IsNullOrEmpty(lstr_template) Then
                Return 0
            Else
                Return 1
            End If

        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class
