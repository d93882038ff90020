Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Partial Public Class Invoice

    ''' <summary>
    ''' Collects the IDs of time slips (slip_type_id = 1) for one project that are marked complete,
    ''' approved or no-charge, have a charge status other than NULL or -1, and sit on a job code
    ''' with flag_cap = 1. The inner joins to user_table and contact also drop slips whose user has
    ''' no matching contact row. The rows go to objInv.ds_HourlyBasicSvc and the IDs to
    ''' objInv.hourlyBasicSvcSQLQuery. Returns True on success and False on any exception, in which
    ''' case those fields may be unchanged.
    ''' </summary>
    Public Shared Function getHourlyBasicSrvcs_hourly(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean

        Try

            ' The outer filter uses the ol_client_id argument, but the job-code subquery uses
            ' objInv.ol_client_id through @inv_client_id, so both values must name the same client
            ' for any row to match.
            Dim ls_Sql As String = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C " &
                                      "WHERE TE.ol_client_id = @ol_client_id" &
                                       " AND TE.project_id = @project_id " &
                                         "AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%' ) AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " &
                                     " AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = @inv_client_id AND j.project_id = @project_id AND j.flag_cap = 1) "

            Dim cmd As New SqlClient.SqlCommand()
            ' The connection comes from session state under "cnGlobal", so this only runs inside a
            ' web request whose session holds that connection.
            cmd.Connection = CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", ls_ProjectID)
            cmd.Parameters.AddWithValue("@inv_client_id", objInv.ol_client_id)

            ' With approval required, only slips with flag_approved = 1 qualify; otherwise
            ' unapproved complete slips are included too.
            If lb_SlipRequireApproval = True Then ' chosen in invocie options
                ls_Sql &= " AND TE.flag_approved = 1 "
            End If


            ' A start-and-end range is applied only when both strings convert to dates; otherwise
            ' only the upper bound is used, so an empty start with a valid end selects every
            ' qualifying slip up to the end. The raw strings, not the converted values, are bound
            ' as parameters.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                ls_Sql &= " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end "
                cmd.Parameters.AddWithValue("@cutoff_start", ls_cutOffStart)
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            Else
                ls_Sql &= " AND TE.slip_date <= @cutoff_end"
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            End If


            ' Ordering by job code keeps each job code's slips together in the stored DataSet.
            ls_Sql &= " ORDER BY TE.job_code_id asc "

            cmd.CommandText = ls_Sql
            Dim ds As New DataSet
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(ds)
            ' Replacing the DataSet and clearing the ID list discards anything an earlier call,
            ' from this method or getBasicSer_FixFee_HourlyPhases, left in these fields.
            objInv.ds_HourlyBasicSvc = ds
            objInv.hourlyBasicSvcSQLQuery = ""
            With objInv.ds_HourlyBasicSvc
                Dim idr As DataRow
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    ' Each ID is quoted and followed by ", ", so rows with IDs A and B build "'A',
                    ' 'B', ".
                    For Each idr In .Tables(0).Rows
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= idr(0).ToString
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "
                    Next
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                ' Cutting at the last comma removes the trailing ", ", turning "'A', 'B', " into
                ' "'A', 'B'"; with no rows the string stays empty and is left alone.
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same selection as getHourlyBasicSrvcs_hourly, narrowed to slips whose phase in project_phase
    ''' has flag_hourly_fee = 1; slips with no matching phase row are excluded by the join. It
    ''' writes the same two Invoice fields, so whichever of the two methods runs last decides their
    ''' contents.
    ''' </summary>
    Public Shared Function getBasicSer_FixFee_HourlyPhases(ByVal ls_ProjectID As String, ByVal ol_client_id As String, ByVal lb_SlipRequireApproval As Boolean, ByVal ls_cutOffStart As String, ByVal ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean

        Try

            Dim ls_Sql As String = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP " &
                                      "WHERE PP.project_phase_id = TE.phase_id AND TE.ol_client_id = @ol_client_id" &
                                       " AND TE.project_id = @project_id " &
                                         "AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%') AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 AND U.contact_id = C.contact_id AND TE.user_id = U.user_id " &
                                     " AND TE.job_code_id IN (SELECT j.project_job_code_id FROM project_job_code j WHERE j.ol_client_id = @inv_client_id AND j.project_id = @project_id AND j.flag_cap = 1) AND PP.flag_hourly_fee =1"

            Dim cmd As New SqlClient.SqlCommand()
            cmd.Connection = CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            cmd.Parameters.AddWithValue("@project_id", ls_ProjectID)
            cmd.Parameters.AddWithValue("@inv_client_id", objInv.ol_client_id)

            If lb_SlipRequireApproval = True Then ' chosen in invocie options
                ls_Sql &= " AND TE.flag_approved = 1 "
            End If


            ' As in the hourly method, both bounds apply only when both strings convert to dates;
            ' otherwise only slips up to the end are taken.
            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                ls_Sql &= " AND TE.slip_date >= @cutoff_start AND TE.slip_date <= @cutoff_end "
                cmd.Parameters.AddWithValue("@cutoff_start", ls_cutOffStart)
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            Else
                ls_Sql &= " AND TE.slip_date <= @cutoff_end"
                cmd.Parameters.AddWithValue("@cutoff_end", ls_cutOffEnd)
            End If

            ls_Sql &= " ORDER BY TE.job_code_id asc "

            cmd.CommandText = ls_Sql
            Dim ds As New DataSet
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(ds)
            ' This overwrites the DataSet and ID list set by getHourlyBasicSrvcs_hourly if that
            ' ran first.
            objInv.ds_HourlyBasicSvc = ds
            objInv.hourlyBasicSvcSQLQuery = ""
            With objInv.ds_HourlyBasicSvc
                Dim idr As DataRow
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    For Each idr In .Tables(0).Rows
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= idr(0).ToString
                        objInv.hourlyBasicSvcSQLQuery &= "'"
                        objInv.hourlyBasicSvcSQLQuery &= ", "
                    Next
                End If
            End With

            ' Drops the trailing ", " left by the loop; an empty list stays empty.
            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Completes a draft invoice: checks that the invoice row exists, copies the project's contact
    ''' and principal, turns the totals already computed on objInv into the stored invoice fields,
    ''' saves it, flags the project as having a draft invoice and copies the project billing
    ''' options. Returns False if the invoice row is missing or any step throws; a failure after
    ''' gf_Save still returns False although the invoice is already saved.
    ''' </summary>
    Public Shared Function completeNewInvoiceRecord(ByVal ls_ProjectID As String, ByRef objInv As Invoice, ByVal ls_UserID As Guid) As Boolean
        Try

            Dim clsG As New SQLNative
            Dim ls_Sql As String = "SELECT i.invoice_id FROM invoice i WHERE i.ol_client_id = " & objInv.ol_client_id.ToString & " AND i.invoice_id = '" & objInv.invoice_id.ToString & "' ORDER BY i.invoice_id "

            ' Appending "" turns a Nothing result into an empty string, so a missing invoice row
            ' returns False before objInv is changed.
            If (clsG.ExecuteScalar(ls_Sql) & "") = String.Empty Then
                Return False
            End If

            Dim objReader As SqlClient.SqlDataReader
            ls_Sql = "SELECT contact_id, principle_id FROM PROJECT WHERE project_id=@project_id"
            Dim projectCmd As New SqlClient.SqlCommand(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            ' The project ID is wrapped in braces before binding.
            projectCmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            objReader = projectCmd.ExecuteReader()
            ' With no project row, contact_id and principle_id keep their previous values;
            ' principle_id is also skipped when the column is NULL, since DBNull converts to an
            ' empty string.
            If objReader.HasRows Then
                objReader.Read()
                objInv.contact_id = objReader.Item("contact_id")
                If objReader.Item("principle_id").ToString <> "" Then
                    objInv.principle_id = objReader.Item("principle_id")
                End If
            End If
            objReader.Close()

            objInv.create_date = DateTime.Now
            ' Session "gs_user_id" must hold a GUID string; otherwise Guid.Parse throws and the
            ' method returns False.
            objInv.created_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.cutoff_date = gf_GetMeDate(objInv.cutOffEnd)
            objInv.flag_draft = 1

            ' Capped amount is hourly basic plus fixed fee minus the basic slip adjustment, e.g.
            ' 1000 + 500 - 100 = 1400.
            objInv.cap_amount = objInv.hourlyBasicSvcTotal + objInv.fixedFeeTotal - objInv.slipAdjustmentBasic  ''us on aging report for invoice grid

            objInv.account_balance = objInv.projectBalance
            objInv.credit_payment = objInv.credits + objInv.creditsForInvoice
            ' The stored expense amount excludes markup: an expense total of 220 with 20 markup
            ' stores 200.
            objInv.expense_amount = objInv.expenseTotal - objInv.expense_markup_amount

            objInv.interest = objInv.interest
            objInv.invoice_amount = objInv.total

            ' Credits and payments carry negative signs here (see the comment below), so a result
            ' at or below zero means earlier payments cover the previous balance with a surplus of
            ' -ld_PortBal; e.g. previous balance 300, payments -500, no refunds gives -200, a
            ' surplus of 200.
            Dim ld_PortBal As Double = objInv.previousBalance + objInv.payments - objInv.refunds

            If ld_PortBal <= 0 Then 'client has overpayed or paidsit status.. the we flag as paid.
                ' Compares what this invoice still needs after its own credits and retainer (both
                ' negative) with the surplus. E.g. total 1000, credits -100, retainer -200 gives
                ' 700, which is more than 200, so it is not fully paid.
                If objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice > ld_PortBal * -1 Then
                    ' invoice is not really paid as there is more to be paid on it. ie more invoic or remaining retainer amount to be paid on it.
                    If objInv.showRetainer = "show" Then ' and there is paymennts or credits to effect the paid
                        ' With the retainer shown, the surplus also counts: paid = -(-100 - 200 -
                        ' 200) = 500 and remaining = 1000 - 100 - 200 - 200 = 500, so paid plus
                        ' remaining equals the total.
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice + ld_PortBal) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice + ld_PortBal
                    Else
                        ' With the retainer hidden, the surplus is ignored: paid = 300, remaining
                        ' = 700.
                        objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1
                        objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
                    End If

                Else
                    ' The surplus covers the whole invoice, e.g. total 100 against surplus 200, so
                    ' it is stored as fully paid with nothing remaining.
                    objInv.invoice_paid = objInv.total
                    objInv.invoice_remaining = 0
                    objInv.flag_fully_paid = 1
                End If
            Else
                ' With an outstanding prior balance, only this invoice's credits and retainer
                ' count as paid, using the same formulas as the hidden-retainer case.
                objInv.invoice_paid = (objInv.creditsForInvoice + objInv.retainerFromForInvoice) * -1 'the amount the client wants to use in the retianer to pay this amount

                objInv.invoice_remaining = objInv.total + objInv.creditsForInvoice + objInv.retainerFromForInvoice
            End If
            ' Rounds to cents with halves away from zero, e.g. 12.125 becomes 12.13 rather than
            ' the banker's 12.12.
            If objInv.invoice_remaining IsNot Nothing Then
                objInv.invoice_remaining = Round(objInv.invoice_remaining, 2, MidpointRounding.AwayFromZero)
            End If
            ' Appending "" stores an empty string instead of Nothing when there is no message.
            objInv.invoice_system_message = objInv.invoice_message & ""
            objInv.modified_by_id = Guid.Parse(HttpContext.Current.Session("gs_user_id"))
            objInv.modify_date = DateTime.Now


            ''''' Moving Had to be moved
            objInv.no_cap_amount = objInv.additionalTotal - objInv.slipAdjustmentAdditional
            ' With the retainer hidden, retainer amounts are taken out of payments before the sign
            ' flip: payments -500, retainer for invoice -200 and retainer -50 give (-500 + 200 +
            ' 50) * -1 = 250; when shown, the same payments store 500.
            If objInv.showRetainer = "hide" Then

                objInv.payment_received = (objInv.payments - objInv.retainerFromForInvoice - objInv.retainerFrom) * -1 '-1 is needed because the model used throughout is that -ve values are just that, a credit, if 
            Else
                objInv.payment_received = objInv.payments * -1 '-1 is needed because the model used throughout is that -ve values are just that, a credit, if 
            End If

            objInv.previous_balance = objInv.previousBalance
            objInv.refund_amount = objInv.refunds
            objInv.remit_date = objInv.dueDate
            objInv.retainer_balance = objInv.retainerBalance
            ' Both retainer amounts are negative, so -200 and -50 store 250.
            objInv.retainer_payment_from = (objInv.retainerFromForInvoice + objInv.retainerFrom) * -1
            objInv.retainer_payment_to = objInv.retainerTo
            objInv.retainer_refund = objInv.retainerRefund
            objInv.tax_amount1 = objInv.tax1Total
            objInv.tax_amount2 = objInv.tax2Total
            objInv.time_amount = objInv.timeTotal

            ' When both additional and hourly basic totals are positive, the time adjustment is
            ' counted twice: total 10, time 5, expense 2 and slip 1 give 23 instead of 18.
            If objInv.additionalTotal > 0 And objInv.hourlyBasicSvcTotal > 0 Then
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment * 2 + objInv.expenseAdjustment + objInv.slipAdjustment
            Else
                objInv.clc_total_adjustment = objInv.totalAdjustment + objInv.timeAdjustment + objInv.expenseAdjustment + objInv.slipAdjustment
            End If

            objInv.expense_tax_percent = 0
            objInv.service_tax_percent = 0


            ' New default settings for these attributes
            objInv.adjust_credit_payments = 0
            ' The adjust_* fields start at zero except total charges, which takes the computed
            ' total adjustment.
            objInv.adjust_payments_received = 0
            objInv.adjust_previous_balance = 0
            objInv.adjust_refund_amount = 0
            objInv.adjust_total_charges = objInv.clc_total_adjustment

            ' The invoice is persisted here, before the project flag and options copy, so later
            ' failures leave it saved.
            objInv.gf_Save()

            ' Uses objInv.project_id rather than the ls_ProjectID argument to mark the project.
            ls_Sql = "UPDATE project SET clc_flag_draft_invoice_exists = 1 WHERE project_id='" & objInv.project_id.ToString & "'"
            clsG.ExecuteSql(ls_Sql, False)

            ''''' Daily Changes
            fp_FillInvoiceOptions(objInv.project_id.ToString, objInv.invoice_id.ToString, CDate(objInv.cutOffStart), CDate(objInv.cutOffEnd))


            ' The Boolean from fp_FillInvoiceOptions is not checked, so a failed options copy
            ' still returns True; a cutoff that CDate cannot convert throws and returns False
            ' after the save.
            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' get the old invoice option values into the new report table
    ''' <summary>
    ''' </summary>
    Private Shared Function fp_FillInvoiceOptions(ByVal pPId As String, ByVal pInvId As String, ByVal pFromDate As Date, ByVal pToDate As Date)
        ' Copies the first project_bill row of the project into a new invoice_options row tied to
        ' the invoice, with the given date range. Returns True without inserting when the project
        ' has no billing row, and False on any exception.
        Dim dv As DataTable = New DataTable
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As DataRow
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            Dim da As SqlClient.SqlDataAdapter
            Dim cb As SqlClient.SqlCommandBuilder

            ' The SqlCommandBuilder derives the INSERT used by da.Update from this SELECT, so the
            ' new row's columns must match invoice_options.
            da = New SqlClient.SqlDataAdapter("SELECT * FROM invoice_options", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            cb = New SqlClient.SqlCommandBuilder(da)
            ' Every invoice_options row is loaded; the table serves as the schema and holder for
            ' the single new row.
            da.Fill(dv)


            With cmd
                .Connection = HttpContext.Current.Session("cnGlobal")
                .CommandText = "SELECT TOP 1 * FROM project_bill WHERE project_id = @project_id"
                .Parameters.AddWithValue("@project_id", pPId)
                reader = cmd.ExecuteReader
            End With

            ' TOP 1 has no ORDER BY, so with several billing rows for the project the server picks
            ' which one is copied.
            If reader.HasRows Then
                dr = dv.NewRow()
                reader.Read()
                ' A fresh GUID each call means repeated calls add further options rows for the
                ' same invoice.
                dr.Item("invoice_options_id") = Guid.NewGuid
                dr.Item("invoice_id") = pInvId
                dr.Item("project_id") = pPId
                dr.Item("ol_client_id") = 1
                dr.Item("charge_status") = reader.Item("charge_status")
                dr.Item("flag_compound_interest") = reader.Item("flag_compound_interest")
                dr.Item("interest_rate") = reader.Item("interest_rate")
                dr.Item("interest_terms") = reader.Item("interest_terms")
                dr.Item("last_invoice_amount") = reader.Item("last_invoice_amount")
                dr.Item("last_invoice_date") = reader.Item("last_invoice_date")
                dr.Item("last_invoice_no") = reader.Item("last_invoice_no")
                dr.Item("payment_terms") = reader.Item("payment_terms")
                dr.Item("previous_balance") = reader.Item("previous_balance")
                dr.Item("project_balance_adjustment") = reader.Item("project_balance_adjustment")
                dr.Item("invoice_method") = reader.Item("invoice_method")
                dr.Item("flag_cap") = reader.Item("flag_cap")
                dr.Item("hourly_cap_amount") = reader.Item("hourly_cap_amount")
                dr.Item("adjustment_type") = reader.Item("adjustment_type")
                dr.Item("adjustment_by") = reader.Item("adjustment_by")
                dr.Item("adjustment_amount") = reader.Item("adjustment_amount")
                dr.Item("adjustment_apply_to") = reader.Item("adjustment_apply_to")
                dr.Item("adjustment_description") = reader.Item("adjustment_description")
                dr.Item("expense_markup_by") = reader.Item("expense_markup_by")
                dr.Item("expense_markup_amount") = reader.Item("expense_markup_amount")
                dr.Item("show_optional_report") = reader.Item("show_optional_report")
                dr.Item("flag_include_statement") = reader.Item("flag_include_statement")
                dr.Item("flag_show_retainer") = reader.Item("flag_show_retainer")
                dr.Item("invoice_report") = reader.Item("invoice_report")
                dr.Item("flag_invoice_msg_top") = reader.Item("flag_invoice_msg_top")
                dr.Item("tax_rate1") = reader.Item("tax_rate1")
                dr.Item("tax_rate2") = reader.Item("tax_rate2")
                dr.Item("unit_cost_size") = reader.Item("unit_cost_size")
                dr.Item("unit_cost_rate") = reader.Item("unit_cost_rate")
                dr.Item("unit_cost_units") = reader.Item("unit_cost_units")
                dr.Item("tax_method") = reader.Item("tax_method")
                dr.Item("tax_rate_time") = reader.Item("tax_rate_time")
                dr.Item("tax_rate_exp") = reader.Item("tax_rate_exp")
                dr.Item("flag_invoice_time") = reader.Item("flag_invoice_time")
                dr.Item("flag_invoice_time_showrate") = reader.Item("flag_invoice_time_showrate")
                dr.Item("flag_invoice_exp") = reader.Item("flag_invoice_exp")
                dr.Item("flag_invoice_time_showhrs") = reader.Item("flag_invoice_time_showhrs")
                dr.Item("invoice_time_method") = reader.Item("invoice_time_method")
                dr.Item("invoice_exp_method") = reader.Item("invoice_exp_method")
                dr.Item("invoice_summarize_by") = reader.Item("invoice_summarize_by")
                dr.Item("flag_invoice_exp_qtyrate") = reader.Item("flag_invoice_exp_qtyrate")
                dr.Item("flag_show_fee_calc") = reader.Item("flag_show_fee_calc")
                dr.Item("invoice_balance_due") = reader.Item("invoice_balance_due")
                dr.Item("dsedpe_rate") = reader.Item("dsedpe_rate")
                dr.Item("dsedpe_type") = reader.Item("dsedpe_type")
                dr.Item("poc_value") = reader.Item("poc_value")
                dr.Item("poc_percent") = reader.Item("poc_percent")
                dr.Item("poc_fees_clc") = reader.Item("poc_fees_clc")
                dr.Item("invoice_output") = reader.Item("invoice_output")
                ' The date range comes from the caller's cutoffs, not from project_bill.
                dr.Item("date_range_from") = pFromDate
                dr.Item("date_range_to") = pToDate
                dr.Item("Flag_Show_Task") = reader.Item("Flag_Show_Task")
                ' The reader must be closed before da.Update, because the same connection cannot
                ' run the INSERT while a reader is open on it.
                reader.Close()
                dv.Rows.Add(dr)
                ' Update inserts the one Added row; AcceptChanges then marks it unchanged.
                da.Update(dv)
                dv.AcceptChanges()
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Runs on every path; closing a reader already closed on the success path has no
            ' effect.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' True when any invoice row, for any client, already has this invoice number; the value passes
    ''' through gf_CleanString before being placed in the quoted literal.
    ''' </summary>
    Public Shared Function fp_checkInvoiceNumberInUse(ByVal ls_InvoiceNumber As String) As Boolean
        Dim sqlCmd As String = "SELECT COUNT(*) FROM invoice WHERE invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim clsG As New SQLNative
        If clsG.ExecuteScalar(sqlCmd) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same check against alt_invoice_number, again across all clients.
    ''' </summary>
    Public Shared Function fp_checkAltInvoiceNumberInUse(ByVal ls_InvoiceNumber As String) As Boolean
        Dim sqlCmd As String = "SELECT COUNT(*) FROM invoice WHERE alt_invoice_number ='" & gf_CleanString(ls_InvoiceNumber) & "'"
        Dim clsG As New SQLNative
        If clsG.ExecuteScalar(sqlCmd) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' checks for a report for this invoice/project
    ''' </summary>
    Private Shared Function fnCheckForInvTemplate(ByVal ol_client_id As String, ByVal ls_ProjectID As String) As Integer

        ' Returns 1 when the project's billing row has a non-empty invoice_report, and 0 when it
        ' is empty, NULL, missing or the query fails; Convert.ToString maps both Nothing and
        ' DBNull to an empty string.
        Try

            Dim _report As String
            Dim ls_Sql As String = "SELECT invoice_report FROM project_bill WHERE ol_client_id=@ol_client_id AND  project_id=@project_id"

            Dim clsG As New SQLNative
            Dim cmd As New SqlClient.SqlCommand(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            cmd.Parameters.AddWithValue("@ol_client_id", ol_client_id)
            ' The project ID is braced before binding.
            cmd.Parameters.AddWithValue("@project_id", "{" & ls_ProjectID & "}")
            _report = Convert.ToString(cmd.ExecuteScalar())
            If String.IsNullOrEmpty(_report) Then
                Return 0
            Else
                Return 1
            End If

        Catch ex As Exception

            Return 0
        End Try

    End Function


End Class
