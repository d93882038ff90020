Imports System.Data.SqlClient

Partial Public Class Invoice

    Private Shared Function GetSessionDataSet(strQuery As String, ParamArray nameValues() As Object) As DataSet
        Dim ds As New DataSet
        Using cmd As New SqlCommand(strQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            For i As Integer = 0 To nameValues.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), If(nameValues(i + 1), CObj(String.Empty)))
            Next
            Using da As New SqlDataAdapter(cmd)
                da.Fill(ds)
            End Using
        End Using
        Return ds
    End Function

    '*******************************************************************************************
    'applyHourlyBasicSvcCap()
    '
    'Purpose:   Apply caps for non-lumpsum items (Hourly Basic only for now)
    'Inputs:    ol_client_id, pProjectID, objinv
    'Outputs:   n/a
    '
    'Assumptions: This is being run after a fee proposal.  We do not care what is
    '             on the proposal, and cap based upon the phases.  Now, there
    '             could be logic to cap based upon what is on a proposal rather
    '             than what is on the phase, especially if T&M slips being billed
    '             by more than one client on a project.
    '
    'Revision History
    '   Date     Revised
    '   4/4/11   applied logic from Invoice to handle slipAdjustmentBasic and slipAdjustmentAdditional
    '
    '*******************************************************************************************
    Public Shared Sub applyHourlyBasicSvcCap(ol_client_id As Integer, pProjectID As String, objinv As Invoice)

        Dim dtCaps As New DataTable
        Dim dtTE As New DataTable
        Dim dCap As Double
        Dim dCapRem As Double
        Dim bExceed As Boolean
        Dim dUsed As Double
        Dim gidTemp As New Guid
        Dim dAmt As Double
        Dim aryColClientMaint As ArrayList
        Dim cTE As Time_Expense

        Dim strCapSQL As String = "SELECT PP.project_phase_id, MAX(COALESCE(PP.budget_fees_hourly,0)), SUM(COALESCE(IL.amount,0))" & _
                                " FROM project_phase PP LEFT JOIN invoice_lineitems IL ON PP.project_phase_id = IL.project_phase_id WHERE PP.ol_client_id = @ClientID" & _
                                " AND PP.project_id = '{' + @ProjectID + '}' AND PP.flag_hourly_cap = 1 GROUP BY PP.project_phase_id"

        dtCaps = GetSessionDataSet(strCapSQL, "@ClientID", ol_client_id, "@ProjectID", pProjectID).Tables(0)

        strCapSQL = "SELECT time_expense_id, phase_id, invoiced_amount from time_expense where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ")"
        dtTE = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strCapSQL)

        If dtCaps IsNot Nothing AndAlso dtCaps.Rows.Count > 0 Then

            For i = 0 To dtCaps.Rows.Count - 1

                dCap = dtCaps.Rows(i).Item(1)
                gidTemp = dtCaps.Rows(i).Item(0)
                dCapRem = dtCaps.Rows(i).Item(2)
                dUsed = 0
                bExceed = False

                If dCapRem >= dCap Then
                    bExceed = True
                End If

                For j = 0 To dtTE.Rows.Count - 1
                    aryColClientMaint = New ArrayList
                    If dtTE.Rows(j).Item("phase_id") = gidTemp Then

                        cTE = New Time_Expense

                        If bExceed Then
                            'The cap has already been met for this line item OR by other line items and should not have a dollar amount in it anymore.
                            cTE.invoiced_amount = 0
                            aryColClientMaint.Add("invoiced_amount")
                        Else
                            If dCap - dCapRem - dUsed - dtTE.Rows(j).Item("invoiced_amount") < 0 Then
                                'This new time amount goes over the cap, therefore we must fix it.
                                dAmt = dCap - dCapRem - dUsed
                                cTE.invoiced_amount = dAmt
                                aryColClientMaint.Add("invoiced_amount")
                                bExceed = True
                            End If
                            dUsed += dtTE.Rows(j).Item("invoiced_amount")
                        End If

                        cTE.time_expense_id = dtTE.Rows(j).Item("time_expense_id")
                        aryColClientMaint.Add("time_expense_id")
                        cTE.ParamList = aryColClientMaint
                        cTE.CreateUpdateTimeExpense(True, False)
                        cTE = Nothing

                    End If
                Next

            Next
        End If

    End Sub

    '*******************************************************************************************
    'applyTotalTimeCap()
    '
    'Inputs:    ol_client_id, pProjectID, objinv
    'Outputs:   n/a
    'Revision History
    '   Date      Revised
    '   6/3/09    Added retainer cap logic
    '*******************************************************************************************
    Public Shared Sub applyTotalTimeCap(ol_client_id As Integer, pProjectID As String, objinv As Invoice)

        Dim dtCaps As DataTable = New DataTable
        Dim dtTE As DataTable = New DataTable
        Dim bExceed As Boolean
        Dim dUsed As Double
        Dim dAmt As Double
        Dim clsSQL As New SQLNative
        Dim strQuery As String
        Dim iTotal As Double

        'Get the cap information for the project
        strQuery = "SELECT SUM(TE.invoiced_amount) As invoiced_amount FROM time_expense TE " & _
                    "WHERE TE.ol_client_id = @ClientID AND TE.project_id = '{' + @ProjectID + '}' " & _
                    "AND TE.slip_type_id = 1 AND TE.completion_image LIKE '%billed%' " & _
                    "AND TE.job_code_id NOT IN (SELECT pjc.project_job_code_id FROM project_job_code pjc " & _
                    "WHERE pjc.project_id = TE.project_id AND (pjc.flag_cap IS NULL OR pjc.flag_cap = 0))"
        dtCaps = GetSessionDataSet(strQuery, "@ClientID", ol_client_id, "@ProjectID", pProjectID).Tables(0)

        'Need to grab all the time where the invoice total flag is set in the time expense table
        strQuery = "SELECT time_expense_id, invoiced_amount from time_expense TE INNER JOIN project_phase PP ON TE.phase_id=PP.project_phase_id where time_expense_id IN (" & objinv.hourlyBasicSvcSQLQuery & ") ORDER BY flag_hourly_cap DESC, invoiced_amount"
        dtTE = clsSQL.ExecuteSqlDatatable(strQuery)

        iTotal = 0

        If dtCaps IsNot Nothing AndAlso dtCaps.Rows.Count > 0 AndAlso (dtCaps.Rows(0).Item(0) & "") <> String.Empty Then
            iTotal = dtCaps.Rows(0).Item(0)
        End If

        If iTotal >= objinv.capAmount Then
            bExceed = True
        Else
            bExceed = False
        End If

        For j As Integer = 0 To dtTE.Rows.Count - 1

            Dim sqlstr As String = "UPDATE time_expense SET invoiced_amount = "
            dUsed += dtTE.Rows(j).Item("invoiced_amount")

            If bExceed Then
                sqlstr &= "0"
            ElseIf objinv.capAmount - iTotal - dUsed <= 0 Then
                dAmt = dtTE.Rows(j).Item("invoiced_amount")
                sqlstr &= dtTE.Rows(j).Item("invoiced_amount") - (iTotal + dUsed - objinv.capAmount)
                bExceed = True
            Else
                sqlstr = ""
            End If

            If sqlstr <> "" Then
                sqlstr &= " WHERE time_expense_id = '" & dtTE.Rows(j).Item("time_expense_id").ToString & "'"
                clsSQL.ExecuteSql(sqlstr, False)
            End If

        Next
        iTotal = 0
    End Sub

    '*******************************************************************************************
    ' applyAdjustment()
    '
    'Purpose: applies adjustment percent or amount to time, expense, or basic slips
    '         'Time', 'Expense', or 'ProjectdLevelAdjustment' is passed in as a parameter and 
    '         changes all the accompanying fields.
    '
    'Made From: Invoice.vb on 3/30/2011, other changes will not be reflected here
    '
    'Inputs: Invoice Object, Adjustment Type constant,ProjectLevelAdjustment type 
    '
    'Revision History
    '   Date  Revised
    '   3/30/11 copied from Invoice.vb, changed slip billed to invoiced
    '   4/4/11 - added slipAdjustmentBasic and slipAdjustmentAdjustment to capture amount of adjustment for report generation
    '   4/4/11 - Added logic to determine Additional or Basic
    '   02/13/2012 - fixed se rules by converting dollar amount from adjust to decimal before updating total field on slip
    '*******************************************************************************************
    Public Shared Sub applyAdjustment(objinv As Invoice, Type As String, pQType As String)
        '02/13/2012
        'new: variable to depict decimal amount to which a percentage is applied
        Dim decAmount As Decimal
        Dim numPercentage As Double

        Try

            Dim clsSQL As New SQLNative
            Dim dtPercentage As New DataTable
            Dim lngAdjustment As Long
            Dim clsSQLAdjust As New SQLNative 'to track successful updates to adjustment value
            Dim cTE As New Time_Expense
            Dim aryColClientMaint As New ArrayList
            Dim strSQL As String


            If objinv.adjustmentMethod = 1 And objinv.adjustmentValue <> 0 Then

                strSQL = "SELECT time_expense_id, ISNULL(invoiced_amount, 0) AS invoiced_amount " &
                    "FROM time_expense WHERE time_expense_id IN "

                If Type = "Time" Then
                    If pQType = "Basic" Then
                        strSQL = strSQL & "(" & objinv.hourlyBasicSvcSQLQuery & ")"
                    Else
                        strSQL = strSQL & "(" & objinv.timeSQLQuery & ")"
                    End If
                Else
                    strSQL = strSQL & "(" & objinv.expenseSQLQuery & ")"
                End If

                dtPercentage = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

                If dtPercentage Is Nothing Then
                    Exit Sub
                End If

                For i As Integer = 0 To dtPercentage.Rows.Count - 1

                    If objinv.adjustmentBy = "%" Then
                        '02/13/2012
                        'new: assign to decAmount variable percent of invoiced amount to which the discount or premium will be applied. Format two decimal point digits 
                        decAmount = (dtPercentage.Rows(i).Item("invoiced_amount") * objinv.adjustmentValue) / 100
                    Else 'added if statement to capture amount of adjustment for report generation
                        decAmount = objinv.adjustmentValue
                    End If

                    If dtPercentage.Rows(i).Item("invoiced_amount").ToString() = "0" Then
                        Continue For
                    Else
                        '02/13/2012
                        'rule: convert decimal adjustment value to decimal number written on the adjustment option on the invoice case.
                        cTE.invoiced_amount = dtPercentage.Rows(i).Item("invoiced_amount") + decAmount
                        aryColClientMaint.Add("invoiced_amount")
                        cTE.time_expense_id = dtPercentage.Rows(i).Item("time_expense_id")
                        aryColClientMaint.Add("time_expense_id")
                        cTE.ParamList = aryColClientMaint
                        cTE.CreateUpdateTimeExpense(True, False)

                        If Type = "Time" Then
                            If pQType = "Basic" Then
                                objinv.slipAdjustmentBasic += decAmount
                            Else
                                objinv.slipAdjustmentAdditional += decAmount
                            End If
                            objinv.slipAdjustment += decAmount
                        Else
                            objinv.expenseAdjustment += decAmount
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets the Hourly Rate on each individual employee unique to the project staff rate if the PD is marked Standard or Expert depending on value set for DPEsType
    ''' </summary>
    ''' <remarks>Course of action if a project has DSE/Multiple/Expert: Insert Multiplier, update billing setup, and update standard rate sheet</remarks>
    Public Shared Sub applyDseDpeRate(objInv As Invoice, qType As String)
        Dim SQLNative As New SQLNative

        Try
            If objInv.dpesType = "DSE" Then
                '12/18/2018
                strSQL = "Update T set T.invoiced_amount = U.dse_salary * " & objInv.dpesMult.ToString() & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            Else
                strSQL = "Update T set T.invoiced_amount = U.dpe_salary * " & objInv.dpesMult.ToString() & " * hours From time_expense T Inner Join user_hr U on U.user_id=T.user_id "
            End If
            strSQL = strSQL & "WHERE project_id = '{" & objInv.project_id.ToString() & "}' " &
                " AND time_expense_id IN ("
            If qType = "Basic" Then
                strSQL = strSQL & objInv.hourlyBasicSvcSQLQuery
            ElseIf qType = "Time" Then
                strSQL = strSQL & objInv.timeSQLQuery
            Else
                strSQL = strSQL & objInv.expenseSQLQuery
            End If

            strSQL = strSQL & ")"

            SQLNative.ExecuteSql(strSQL, False)

        Catch ex As Exception
        End Try
    End Sub

    '*******************************************************************************************
    'fp_SetBillDefaults()
    '
    'Purpose: Set the default values for invoicing from the project_bill table
    '
    '   Modification History
    '   Date      Revised
    '   7.8.13    Removed capAmountSum, cHrsSum, Comments: InvoiceSetup always sets the capAmount
    '   07.25.14  Added pb.invoice_message
    '   07.15.15  ADDED invoice_title. 
    '*******************************************************************************************
    Public Shared Sub fp_SetBillDefaults(ls_ProjectID As String, ol_client_id As String)

        Dim clsSQLNat As New SQLNative
        Dim strSQL As String
        strSQL = "SELECT pb.invoice_method, pb.flag_cap, pb.hourly_cap_amount, pb.payment_terms, pb.invoice_summarize_by, pb.flag_compound_interest, "
        strSQL = strSQL & "pb.interest_terms, pb.interest_rate, pb.tax_rate1, pb.tax_rate2, pb.tax_method, pb.tax_rate_exp, pb.tax_rate_time, pb.flag_invoice_time, "
        strSQL = strSQL & "pb.invoice_time_method, pb.flag_invoice_time_showhrs, pb.flag_invoice_time_showrate, pb.flag_invoice_exp, pb.invoice_exp_method, "
        strSQL = strSQL & "pb.flag_invoice_exp_qtyrate, pb.invoice_report, pb.invoice_title, pb.invoice_message, pb.flag_invoice_msg_top, pb.adjustment_description, "
        strSQL = strSQL & "pb.adjustment_type, pb.adjustment_apply_to, pb.adjustment_amount, pb.adjustment_by, pb.flag_show_fee_calc, pb.show_optional_report, "
        strSQL = strSQL & "pb.flag_show_retainer, pb.flag_include_statement, pb.flag_invoice_msg_top FROM project_bill pb "
        strSQL = strSQL & "WHERE pb.ol_client_id = @ClientID AND pb.project_id = '{' + @ProjectID + '}'"

        dtBillDefaults = GetSessionDataSet(strSQL, "@ClientID", ol_client_id, "@ProjectID", ls_ProjectID).Tables(0)

    End Sub


    '*******************************************************************************************
    'getFixedFees()
    '
    'Purpose: This gets all the info for the fixed fees for an invoice.  The fixed fee is
    '         everything on the project_phase table including lump sum expenses.
    '
    'Inputs: Invoice object, ls_ProjectID, ol_client_id
    'Outputs: True/False
    '
    'Revision History
    '   Date  Revised
    '    6/21/12  Changed Budget Amount from cur_Budget_Amt field to clc_budget_fees_fixed field
    '    11/5/2015  switch over to use new display field
    '    10/24/2018 -- Include invoice_bill_fees 
    '*******************************************************************************************
    Public Shared Function getFixedFees(ByRef objInv As Invoice, ls_ProjectID As String, ol_client_id As String) As Boolean
        Dim sqlRdrFF As SqlDataReader = Nothing
        Try
            Dim clsSQL As New SQLNative
            Dim strSQL As String

            objInv.fixedFeeTotal = 0
            objInv.fixedFeeTotalBudget = 0
            objInv.fixedFeeTotalPrevious = 0
            objInv.fixedFeeTotalBill = 0
            objInv.fixedFeeTotalRemain = 0

            objInv.fixedFeeTotalBudgetPer = 0
            objInv.fixedFeeTotalPreviousPer = 0
            objInv.fixedFeeTotalBillPer = 0

            strSQL = "SELECT PP.project_phase_id,PP.clc_display_phasename as phase_name,PP.clc_budget_percent as clc_budget_percent, "
            strSQL = strSQL & " COALESCE(PP.clc_budget_fees_fixed,0) AS clc_budget_fees_fixed,CASE WHEN clc_budget_fees_fixed > 0 "
            strSQL = strSQL & " THEN PP.clc_invoiced_fees_fixed / PP.clc_budget_fees_fixed  ELSE 0   END  AS PreviousInvoicedPercent,"
            strSQL = strSQL & " COALESCE(PP.clc_invoiced_fees_fixed,0) AS PreviousInvoiced,PP.clc_invoice_bill_percent,"
            strSQL = strSQL & " COALESCE(PP.invoice_bill_fees,0) as clc_invoice_bill_fees,"
            strSQL = strSQL & " COALESCE(PP.clc_invoiced_fees_remaining,0) AS Remaining,"
            strSQL = strSQL & ("  PP.project_id, PP.parent_id FROM project_phase PP  WHERE " & vbTab)
            strSQL = strSQL & "  PP.ol_client_id = " & ol_client_id
            strSQL = strSQL & "  AND  PP.project_id ='{" & ls_ProjectID & "}'"
            strSQL = strSQL & "  AND (PP.flag_hourly_fee = 0 OR PP.flag_hourly_fee IS NULL) "
            strSQL = strSQL & "  AND ((PP.flag_show_on_invoice = 1 AND (PP.parent_id IS NULL))"
            strSQL = strSQL & "  OR (PP.flag_show_on_invoice = 1 AND PP.parent_id IS NOT NULL AND PP.parent_id IN "
            strSQL = strSQL & " (SELECT PP2.project_phase_id FROM project_phase PP2 "
            strSQL = strSQL & " WHERE PP2.node_expanded_for_billing = 1 and PP2.project_id = '{" & ls_ProjectID & "}'"
            strSQL = strSQL & " AND PP2.ol_client_id = " & ol_client_id & "))) ORDER BY PP.sort_order ASC "

            objInv.ds_fixedFees = clsSQL.ExecuteSqlDataSet(strSQL)
            objInv.fixedFeeSQLQuery = strSQL

            objInv.fixedFeeTotal = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalBudget = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_budget_fees_fixed)", "parent_id IS NULL")
            objInv.fixedFeeTotalPrevious = objInv.ds_fixedFees.Tables(0).Compute("SUM(PreviousInvoiced)", "parent_id IS NULL")
            objInv.fixedFeeTotalBill = objInv.ds_fixedFees.Tables(0).Compute("SUM(clc_invoice_bill_fees)", "parent_id IS NULL")
            objInv.fixedFeeTotalRemain = objInv.ds_fixedFees.Tables(0).Compute("SUM(Remaining)", "parent_id IS NULL")

            strSQL = "SELECT SUM(ISNULL(budget_percent,0)) As BudPer, SUM(ISNULL(invoice_bill_percent, 0)) As InvBillPer, SUM(ISNULL(clc_invoiced_percent,0)) "
            strSQL = strSQL & "As PrevInvdAmt FROM project_phase WHERE ol_client_id = " & ol_client_id & " AND project_id = '{" & ls_ProjectID & "}'"
            sqlRdrFF = clsSQL.ExecuteSqlReader(strSQL)

            If sqlRdrFF.HasRows Then
                sqlRdrFF.Read()
                objInv.fixedFeeTotalBudgetPer = sqlRdrFF.Item("BudPer")
                objInv.fixedFeeTotalPreviousPer = sqlRdrFF.Item("PrevInvdAmt")
                objInv.fixedFeeTotalBillPer = sqlRdrFF.Item("InvBillPer")
            End If

            'Get the tax amount
            objInv.projectTaxModel = dtBillDefaults.Rows(0).Item("tax_method")

            If objInv.projectTaxModel = "flat_rate" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * (dtBillDefaults.Rows(0).Item("tax_rate1"))
                objInv.fixedFeeTax2 = 0
            ElseIf objInv.projectTaxModel = "two_rates" Then
                objInv.fixedFeeTax1 = objInv.fixedFeeTotal * (dtBillDefaults.Rows(0).Item("tax_rate1"))
                objInv.fixedFeeTax2 = objInv.fixedFeeTotal * (dtBillDefaults.Rows(0).Item("tax_rate2"))
            Else
                objInv.fixedFeeTax1 = 0
                objInv.fixedFeeTax2 = 0
                objInv.fixedFeeTotal_withTax = CStr(CDbl(objInv.fixedFeeTotal) + CDbl(objInv.fixedFeeTax1) + CDbl(objInv.fixedFeeTax2))
            End If

            sqlRdrFF.Close()

            Return True
        Catch objException As Exception
            Return False
        Finally
            If sqlRdrFF IsNot Nothing AndAlso Not sqlRdrFF.IsClosed Then sqlRdrFF.Close()
        End Try
    End Function

    '*******************************************************************************************
    'setDraftStatus_time_expense
    '
    'Purpose: update draft status for Fix Fee, T&M or Expense coming from Invoice
    '
    'Inputs: Invoice object
    'Outputs: True/False
    '
    'Revision History
    '    4/5/12  Added for the ShowDraft button
    '*******************************************************************************************
    Public Shared Function setDraftStatus_time_expense(ByRef objInv As Invoice, Type As String, pQType As String) As Boolean
        Try
            Dim clsSQL As SQLNative
            Dim sql As String


            sql = "UPDATE time_expense SET completion_image= '../AO_Images/slip_draft.png', "
            sql &= "clc_completion_image = '../AO_Images/slip_draft_sm.png', invoice_id='" & objInv.invoice_id.ToString() & "', clc_invoice_number = '" & objInv.invoice_number.ToString()
            sql &= "' WHERE time_expense.time_expense_id IN "
            If Type = "Time" Then
                If pQType = "Basic" Then
                    sql = sql & "(" & objInv.hourlyBasicSvcSQLQuery & ")"
                Else
                    sql = sql & "(" & objInv.timeSQLQuery & ")"
                End If
            Else
                sql = sql & "(" & objInv.expenseSQLQuery & ")"
            End If

            clsSQL = New SQLNative
            clsSQL.ExecuteSql(sql, False)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '*******************************************************************************************
    'getHourlyBasicSrvcs()
    '
    'Purpose: Get the hourly basic info for the project for this invoice
    '
    'Description: Need to include Hourly Basic Fully Billed fees (not just %complete fees)
    '             on the primary Fixed Fee formset, but those items should not appear on
    '             the secondary Hourly Basic formset.
    '             Fully Billed fees are identified by having a NULL value in the S/C slip.
    '
    'Inputs: ls_ProjectID as String, ol_client_id as Integer, objInv as Invoice
    'Outputs: Invoice object populated, True/False
    '
    'Revision History
    '    3/20/12 added ' ', removed !, !=, <>, and changed = <> to != <> for T-Sql 
    '            to avoid potential "&gt" problem 
    '   8/4/2017 Changed time to PST
    '*******************************************************************************************
    Public Shared Function getHourlyBasicSrvcs(ls_ProjectID As String, ol_client_id As String, lb_SlipRequireApproval As Boolean, ls_cutOffStart As String, ls_cutOffEnd As String, ByRef objInv As Invoice) As Boolean

        Try
            Dim strSQL As String

            strSQL = "SELECT TE.time_expense_id FROM time_expense TE, [user_table] U, contact C, project_phase PP, project_job_code PJC " & _
                            "WHERE TE.job_code_id = PJC.project_job_code_id AND PJC.flag_cap = 1 AND " & _
                            "PP.project_phase_id = TE.phase_id AND TE.ol_client_id = @ClientID AND TE.project_id = @ProjectID " & _
                            "AND (TE.completion_image LIKE '%slip_complete%' OR TE.completion_image LIKE '%slip_approved%' OR TE.completion_image LIKE '%nocharge%')  " & _
                            "AND (TE.charge_status_id <> -1 AND TE.charge_status_id IS NOT NULL) AND TE.slip_type_id = 1 " & _
                            "AND U.contact_id = C.contact_id AND TE.user_id = U.user_id  AND PP.flag_hourly_fee <> 1"

            If lb_SlipRequireApproval Then
                strSQL = strSQL & " AND TE.flag_approved = 1 "
            End If

            If IsDate(gf_GetMeDate(ls_cutOffStart)) And IsDate(gf_GetMeDate(ls_cutOffEnd)) Then
                strSQL = strSQL & " AND TE.slip_date >= @CutOffStart AND TE.slip_date <= @CutOffEnd"
            Else
                strSQL = strSQL & " AND TE.slip_date <= @CutOffEnd"
            End If

            strSQL = strSQL & " ORDER BY TE.phase_id asc, TE.job_code_id asc "

            objInv.ds_HourlyBasicSvc = GetSessionDataSet(strSQL, "@ClientID", ol_client_id, "@ProjectID", ls_ProjectID, _
                                                         "@CutOffStart", ls_cutOffStart, "@CutOffEnd", ls_cutOffEnd)
            objInv.hourlyBasicSvcSQLQuery = ""

            With objInv.ds_HourlyBasicSvc
                'Now populate the string
                If Not .Tables(0) Is Nothing AndAlso .Tables(0).Rows.Count > 0 Then
                    For Each objRow As DataRow In .Tables(0).Rows
                        'This is a string and needs the ' to process correctly
                        objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery & "'"
                        objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery & objRow(0).ToString
                        objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery & "'"
                        objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery & ", "
                    Next
                End If
            End With

            If objInv.hourlyBasicSvcSQLQuery <> "" Then
                objInv.hourlyBasicSvcSQLQuery = objInv.hourlyBasicSvcSQLQuery.Remove(objInv.hourlyBasicSvcSQLQuery.LastIndexOf(","))
            End If

            Return True
        Catch objException As Exception
            Return False
        End Try

    End Function

End Class
