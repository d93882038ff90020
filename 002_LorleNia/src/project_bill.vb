' Reads and writes rows of the project_bill table through ADO.NET, using one nullable property per
' column. Insert_project_bill and Update_project_bill follow the same steps. Each fills a DataSet
' from a SqlDataAdapter on the SqlConnection stored in the session under "cnGlobal", and attaches
' a SqlCommandBuilder to generate the write command. It then copies every property that has a
' value into a DataRow and calls the adapter's Update. Delete_project_bill runs a built DELETE
' string through SQLNative, and the shared gf_GetProjectTaxDetail opens its own connection to read
' a project's rows.
Imports System.Web

''' <summary>
''' An unset property is skipped, so its column is not written. For nullable properties, unset means
''' Nothing. For the Guid properties project_bill_id, project_id and invoice_report, Guid.Empty
''' counts as unset, and for most strings an empty string does too.
''' </summary>
Public Class project_bill
    Public Property project_bill_id() As Guid
    Public Property project_id() As Guid
    Public Property ol_client_id() As Int16?
    ''' <summary>
    ''' Strings tested with &lt;&gt; Nothing are skipped when Nothing and also when "", because VB
    ''' compares a Nothing string as equal to "".
    ''' </summary>
    Public Property charge_status() As String
    Public Property flag_compound_interest() As Int16?
    Public Property interest_rate() As Double?
    Public Property interest_terms() As Guid?
    Public Property last_invoice_amount() As Double?
    Public Property last_invoice_date() As DateTime?
    Public Property last_invoice_no() As String
    Public Property payment_terms() As Guid?
    Public Property previous_balance() As Double?
    Public Property project_balance_adjustment() As Double?
    Public Property invoice_method() As String
    Public Property flag_cap() As Int16?
    Public Property hourly_cap_amount() As Double?
    Public Property adjustment_type() As Int16?
    Public Property adjustment_by() As Int16?
    Public Property adjustment_amount() As Double?
    Public Property adjustment_apply_to() As Int16?
    Public Property adjustment_description() As String
    Public Property expense_markup_by() As Int16?
    Public Property expense_markup_amount() As Double?
    Public Property show_optional_report() As Int16?
    Public Property flag_include_statement() As Int16?
    Public Property flag_show_retainer() As Int16?
    Public Property invoice_report() As Guid
    Public Property invoice_message() As String
    Public Property invoice_title() As String
    Public Property flag_invoice_msg_top() As Int16?
    Public Property tax_rate1() As Double?
    Public Property tax_rate2() As Double?
    Public Property unit_cost_size() As Double?
    Public Property unit_cost_rate() As Double?
    Public Property unit_cost_units() As String
    Public Property tax_method() As String
    Public Property tax_rate_time() As Double?
    Public Property tax_rate_exp() As Double?
    Public Property flag_invoice_time() As Int16?
    Public Property flag_invoice_time_showrate() As Int16?
    Public Property flag_invoice_exp() As Int16?
    Public Property flag_invoice_time_showhrs() As Int16?
    Public Property invoice_time_method() As Int16?
    Public Property invoice_exp_method() As Int16?
    Public Property invoice_summarize_by() As Int16?
    Public Property flag_invoice_exp_qtyrate() As Int16?
    Public Property flag_show_fee_calc() As Int16?
    Public Property invoice_balance_due() As Int16?
    Public Property dsedpe_rate() As Double?
    Public Property dsedpe_type() As String
    Public Property poc_value() As Double?
    Public Property poc_percent() As Double?
    Public Property poc_fees_clc() As Double?
    Public Property invoice_output() As Int16?
    Public Property Flag_Show_Task() As Int16?
    ''' <summary>
    ''' These three fields are replaced at the start of every Insert_project_bill and
    ''' Update_project_bill call. They only carry state from the most recent call and are not shared
    ''' between calls.
    ''' </summary>
    Private _ds_project_bill As DataSet
    Private _da_project_bill As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    ''' <summary>
    ''' Returns True once the adapter has sent the INSERT. Any exception along the way, including a
    ''' missing session connection or a database constraint failure, is caught and turned into False
    ''' with no detail kept.
    ''' </summary>
    Public Function Insert_project_bill() As Boolean
        Try
            ' The WHERE 1=2 filter returns no rows but still returns the column schema. That gives
            ' NewRow the table's columns, and it gives the command builder a SELECT from which to
            ' derive the INSERT.
            _da_project_bill = New SqlClient.SqlDataAdapter("SELECT * FROM project_bill WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            _ds_project_bill = New DataSet()

            ' Filling from the empty result creates Tables(0) with the columns but no rows, so the
            ' new row below is the only one the adapter will send.
            _da_project_bill.Fill(_ds_project_bill)
            ' The builder must be attached before Update is called. It listens to the adapter and
            ' supplies the INSERT command when Update finds an added row.
            _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_bill)

            Dim drTarget As DataRow = _ds_project_bill.Tables(0).NewRow()
            drTarget.BeginEdit()
            ' Columns whose property is unset are never assigned, so they stay DBNull in the new
            ' row and are sent as NULL in the generated INSERT.
            If project_bill_id <> Nothing Then drTarget("project_bill_id") = project_bill_id
            If project_id <> Nothing Then drTarget("project_id") = project_id
            If ol_client_id IsNot Nothing Then drTarget("ol_client_id") = ol_client_id
            If charge_status <> Nothing Then drTarget("charge_status") = charge_status
            If flag_compound_interest IsNot Nothing Then drTarget("flag_compound_interest") = flag_compound_interest
            If interest_rate IsNot Nothing Then drTarget("interest_rate") = interest_rate
            If interest_terms IsNot Nothing Then drTarget("interest_terms") = interest_terms
            If last_invoice_amount IsNot Nothing Then drTarget("last_invoice_amount") = last_invoice_amount
            If last_invoice_date IsNot Nothing Then drTarget("last_invoice_date") = last_invoice_date
            If last_invoice_no <> Nothing Then drTarget("last_invoice_no") = last_invoice_no
            If payment_terms IsNot Nothing Then drTarget("payment_terms") = payment_terms
            If previous_balance IsNot Nothing Then drTarget("previous_balance") = previous_balance
            If project_balance_adjustment IsNot Nothing Then drTarget("project_balance_adjustment") = project_balance_adjustment
            If invoice_method <> Nothing Then drTarget("invoice_method") = invoice_method
            If flag_cap IsNot Nothing Then drTarget("flag_cap") = flag_cap
            If hourly_cap_amount IsNot Nothing Then drTarget("hourly_cap_amount") = hourly_cap_amount
            If adjustment_type IsNot Nothing Then drTarget("adjustment_type") = adjustment_type
            If adjustment_by IsNot Nothing Then drTarget("adjustment_by") = adjustment_by
            If adjustment_amount IsNot Nothing Then drTarget("adjustment_amount") = adjustment_amount
            If adjustment_apply_to IsNot Nothing Then drTarget("adjustment_apply_to") = adjustment_apply_to
            If adjustment_description <> Nothing Then drTarget("adjustment_description") = adjustment_description
            If expense_markup_by IsNot Nothing Then drTarget("expense_markup_by") = expense_markup_by
            If expense_markup_amount IsNot Nothing Then drTarget("expense_markup_amount") = expense_markup_amount
            If show_optional_report IsNot Nothing Then drTarget("show_optional_report") = show_optional_report
            If flag_include_statement IsNot Nothing Then drTarget("flag_include_statement") = flag_include_statement
            If flag_show_retainer IsNot Nothing Then drTarget("flag_show_retainer") = flag_show_retainer
            If invoice_report <> Nothing Then drTarget("invoice_report") = invoice_report
            If invoice_message <> Nothing Then drTarget("invoice_message") = invoice_message
            If invoice_title <> Nothing Then drTarget("invoice_title") = invoice_title
            If flag_invoice_msg_top IsNot Nothing Then drTarget("flag_invoice_msg_top") = flag_invoice_msg_top
            If tax_rate1 IsNot Nothing Then drTarget("tax_rate1") = tax_rate1
            If tax_rate2 IsNot Nothing Then drTarget("tax_rate2") = tax_rate2
            If unit_cost_size IsNot Nothing Then drTarget("unit_cost_size") = unit_cost_size
            If unit_cost_rate IsNot Nothing Then drTarget("unit_cost_rate") = unit_cost_rate
            If unit_cost_units <> Nothing Then drTarget("unit_cost_units") = unit_cost_units
            If tax_method <> Nothing Then drTarget("tax_method") = tax_method
            If tax_rate_time IsNot Nothing Then drTarget("tax_rate_time") = tax_rate_time
            If tax_rate_exp IsNot Nothing Then drTarget("tax_rate_exp") = tax_rate_exp
            If flag_invoice_time IsNot Nothing Then drTarget("flag_invoice_time") = flag_invoice_time
            If flag_invoice_time_showrate IsNot Nothing Then drTarget("flag_invoice_time_showrate") = flag_invoice_time_showrate
            If flag_invoice_exp IsNot Nothing Then drTarget("flag_invoice_exp") = flag_invoice_exp
            If flag_invoice_time_showhrs IsNot Nothing Then drTarget("flag_invoice_time_showhrs") = flag_invoice_time_showhrs
            If invoice_time_method IsNot Nothing Then drTarget("invoice_time_method") = invoice_time_method
            If invoice_exp_method IsNot Nothing Then drTarget("invoice_exp_method") = invoice_exp_method
            If invoice_summarize_by IsNot Nothing Then drTarget("invoice_summarize_by") = invoice_summarize_by
            If flag_invoice_exp_qtyrate IsNot Nothing Then drTarget("flag_invoice_exp_qtyrate") = flag_invoice_exp_qtyrate
            If flag_show_fee_calc IsNot Nothing Then drTarget("flag_show_fee_calc") = flag_show_fee_calc
            If invoice_balance_due IsNot Nothing Then drTarget("invoice_balance_due") = invoice_balance_due
            If dsedpe_rate IsNot Nothing Then drTarget("dsedpe_rate") = dsedpe_rate
            If dsedpe_type <> Nothing Then drTarget("dsedpe_type") = dsedpe_type
            If poc_value IsNot Nothing Then drTarget("poc_value") = poc_value
            If poc_percent IsNot Nothing Then drTarget("poc_percent") = poc_percent
            If poc_fees_clc IsNot Nothing Then drTarget("poc_fees_clc") = poc_fees_clc
            If invoice_output IsNot Nothing Then drTarget("invoice_output") = invoice_output
            If Flag_Show_Task IsNot Nothing Then drTarget("Flag_Show_Task") = Flag_Show_Task
            ' EndEdit commits the proposed values to the row before it is added, so Rows.Add sees
            ' the final values.
            drTarget.EndEdit()

            ' Adding the row marks it as Added. That state is what makes Update issue an INSERT
            ' for it.
            _ds_project_bill.Tables(0).Rows.Add(drTarget)

            ' Only the single Added row is sent, so exactly one INSERT is attempted per call.
            _da_project_bill.Update(_ds_project_bill)

            Return (True)

        Catch e As Exception
            ' The exception is dropped. Callers only learn that the insert failed, not why.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike Insert_project_bill, this method has no Try block, so connection, SQL and concurrency
    ''' exceptions reach the caller. False is returned only when no row has the given id.
    ''' </summary>
    Public Function Update_project_bill(ByVal p_id As Guid) As Boolean
        ' The id goes in as a typed parameter. The command builder derives the UPDATE from this
        ' SELECT, and that derivation needs the result to carry the table's key column
        ' information.
        _da_project_bill = New SqlClient.SqlDataAdapter("SELECT * FROM project_bill WHERE project_bill_id = @project_bill_id;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _da_project_bill.SelectCommand.Parameters.Add("@project_bill_id", SqlDbType.UniqueIdentifier).Value = p_id
        _ds_project_bill = New DataSet()

        _da_project_bill.Fill(_ds_project_bill)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_bill)

        ' When the id matches nothing, the method returns before any edit, so nothing is written.
        If _ds_project_bill.Tables(0).Rows.Count = 0 Then Return (False)

        ' Only the first returned row is edited. Properties left unset keep the values just read
        ' from the database, which gives a partial update.
        Dim drTarget As DataRow = _ds_project_bill.Tables(0).Rows(0)
        drTarget.BeginEdit()
        ' A non-empty project_bill_id overwrites the key column. The generated UPDATE still
        ' locates the row by the values originally read.
        If project_bill_id <> Nothing Then drTarget("project_bill_id") = project_bill_id
        If project_id <> Nothing Then drTarget("project_id") = project_id
        If ol_client_id IsNot Nothing Then drTarget("ol_client_id") = ol_client_id
        If charge_status <> Nothing Then drTarget("charge_status") = charge_status
        If flag_compound_interest IsNot Nothing Then drTarget("flag_compound_interest") = flag_compound_interest
        If interest_rate IsNot Nothing Then drTarget("interest_rate") = interest_rate
        ' Unlike most columns, interest_terms is always written. A Nothing property stores
        ' Guid.Empty instead of keeping the old value, so calling Update without setting it clears
        ' the stored terms.
        If interest_terms IsNot Nothing Then
            drTarget("interest_terms") = interest_terms
        Else
            drTarget("interest_terms") = Guid.Empty
        End If
        If last_invoice_amount IsNot Nothing Then drTarget("last_invoice_amount") = last_invoice_amount
        If last_invoice_date IsNot Nothing Then drTarget("last_invoice_date") = last_invoice_date
        If last_invoice_no <> Nothing Then drTarget("last_invoice_no") = last_invoice_no
        ' payment_terms follows the same rule as interest_terms: Nothing writes Guid.Empty, never
        ' the previous value.
        If payment_terms IsNot Nothing Then
            drTarget("payment_terms") = payment_terms
        Else
            drTarget("payment_terms") = Guid.Empty
        End If
        If previous_balance IsNot Nothing Then drTarget("previous_balance") = previous_balance
        If project_balance_adjustment IsNot Nothing Then drTarget("project_balance_adjustment") = project_balance_adjustment
        If invoice_method <> Nothing Then drTarget("invoice_method") = invoice_method
        If flag_cap IsNot Nothing Then drTarget("flag_cap") = flag_cap
        If hourly_cap_amount IsNot Nothing Then drTarget("hourly_cap_amount") = hourly_cap_amount
        If adjustment_type IsNot Nothing Then drTarget("adjustment_type") = adjustment_type
        If adjustment_by IsNot Nothing Then drTarget("adjustment_by") = adjustment_by
        If adjustment_amount IsNot Nothing Then drTarget("adjustment_amount") = adjustment_amount
        If adjustment_apply_to IsNot Nothing Then drTarget("adjustment_apply_to") = adjustment_apply_to
        ' This test uses IsNot Nothing, while Insert_project_bill uses <> Nothing. Here an empty
        ' string overwrites the column with "", whereas Insert skips it.
        If adjustment_description IsNot Nothing Then drTarget("adjustment_description") = adjustment_description
        If expense_markup_by IsNot Nothing Then drTarget("expense_markup_by") = expense_markup_by
        If expense_markup_amount IsNot Nothing Then drTarget("expense_markup_amount") = expense_markup_amount
        If show_optional_report IsNot Nothing Then drTarget("show_optional_report") = show_optional_report
        If flag_include_statement IsNot Nothing Then drTarget("flag_include_statement") = flag_include_statement
        If flag_show_retainer IsNot Nothing Then drTarget("flag_show_retainer") = flag_show_retainer
        If invoice_report <> Nothing Then drTarget("invoice_report") = invoice_report
        ' For a non-Nothing string, appending "" leaves the value unchanged. As with invoice_title
        ' on the next line, an empty message is written through and replaces any stored text.
        If invoice_message IsNot Nothing Then drTarget("invoice_message") = invoice_message & ""
        If invoice_title IsNot Nothing Then drTarget("invoice_title") = invoice_title
        If flag_invoice_msg_top IsNot Nothing Then drTarget("flag_invoice_msg_top") = flag_invoice_msg_top
        If tax_rate1 IsNot Nothing Then drTarget("tax_rate1") = tax_rate1
        If tax_rate2 IsNot Nothing Then drTarget("tax_rate2") = tax_rate2
        If unit_cost_size IsNot Nothing Then drTarget("unit_cost_size") = unit_cost_size
        If unit_cost_rate IsNot Nothing Then drTarget("unit_cost_rate") = unit_cost_rate
        ' unit_cost_units, tax_method and dsedpe_type keep the <> Nothing test, so an empty string
        ' leaves these columns unchanged.
        If unit_cost_units <> Nothing Then drTarget("unit_cost_units") = unit_cost_units
        If tax_method <> Nothing Then drTarget("tax_method") = tax_method
        If tax_rate_time IsNot Nothing Then drTarget("tax_rate_time") = tax_rate_time
        If tax_rate_exp IsNot Nothing Then drTarget("tax_rate_exp") = tax_rate_exp

        If flag_invoice_time IsNot Nothing Then drTarget("flag_invoice_time") = flag_invoice_time
        If flag_invoice_time_showrate IsNot Nothing Then drTarget("flag_invoice_time_showrate") = flag_invoice_time_showrate
        If flag_invoice_exp IsNot Nothing Then drTarget("flag_invoice_exp") = flag_invoice_exp
        If flag_invoice_time_showhrs IsNot Nothing Then drTarget("flag_invoice_time_showhrs") = flag_invoice_time_showhrs
        If invoice_time_method IsNot Nothing Then drTarget("invoice_time_method") = invoice_time_method
        If invoice_exp_method IsNot Nothing Then drTarget("invoice_exp_method") = invoice_exp_method
        If invoice_summarize_by IsNot Nothing Then drTarget("invoice_summarize_by") = invoice_summarize_by
        If flag_invoice_exp_qtyrate IsNot Nothing Then drTarget("flag_invoice_exp_qtyrate") = flag_invoice_exp_qtyrate
        If flag_show_fee_calc IsNot Nothing Then drTarget("flag_show_fee_calc") = flag_show_fee_calc
        If invoice_balance_due IsNot Nothing Then drTarget("invoice_balance_due") = invoice_balance_due
        If dsedpe_rate IsNot Nothing Then drTarget("dsedpe_rate") = dsedpe_rate
        If dsedpe_type <> Nothing Then drTarget("dsedpe_type") = dsedpe_type
        If poc_value IsNot Nothing Then drTarget("poc_value") = poc_value
        If poc_percent IsNot Nothing Then drTarget("poc_percent") = poc_percent
        If poc_fees_clc IsNot Nothing Then drTarget("poc_fees_clc") = poc_fees_clc
        If invoice_output IsNot Nothing Then drTarget("invoice_output") = invoice_output
        If Flag_Show_Task IsNot Nothing Then drTarget("Flag_Show_Task") = Flag_Show_Task
        ' EndEdit commits the edits, which leaves the row Modified. Update then sends it as an
        ' UPDATE even if every assigned value equals what was read.
        drTarget.EndEdit()

        ' The builder's UPDATE matches on the values originally read. If another writer changed
        ' the row in between, zero rows are affected and the adapter raises
        ' DBConcurrencyException, which this method does not catch.
        _da_project_bill.Update(_ds_project_bill)

        ' Reaching this line means the adapter accepted the UPDATE without throwing.
        Return (True)
    End Function

    ''' <summary>
    ''' Returns True when SQLNative.ExecuteSql returns a nonzero value, and False otherwise.
    ''' </summary>
    Public Function Delete_project_bill(ByVal p_id As Guid) As Boolean
        ' Guid.ToString gives the hyphenated 36-character form, which SQL Server accepts as a
        ' uniqueidentifier literal inside the quotes.
        Dim strSql As String = "DELETE FROM project_bill WHERE project_bill_id = '" + p_id.ToString + "';"

        Dim aNative As New SQLNative
        Return (aNative.ExecuteSql(strSql, False) <> 0)
    End Function
    ''' <summary>
    ''' Shared and independent of instance state: it uses its own connection rather than the session
    ''' connection, and disposes it through Using on both return and exception. It returns every
    ''' project_bill column for every row with the given project_id. When there are none, it returns
    ''' a table with the columns but zero rows.
    ''' </summary>
    Public Shared Function gf_GetProjectTaxDetail(ByVal project_id As Guid) As DataTable
        Try
            ' The connection string comes from a new SQLNative instance, so this method does not
            ' depend on HttpContext or a session.
            Using conn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If conn.State <> ConnectionState.Open Then
                    conn.Open()
                End If
                Dim cmd As SqlClient.SqlCommand = conn.CreateCommand

                With cmd
                    .CommandText = "select * from project_bill where project_id=@project_id"
                    .CommandType = CommandType.Text
                    ' The command is not enlisted in any transaction and reads only committed or
                    ' current data under the connection's default isolation.
                    .Transaction = Nothing

                    .Parameters.Add(New SqlClient.SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id


                End With

                ' The DataTable name is set here, so callers receive a table named "project
                ' billing_TaxDetail".
                Dim dt As New DataTable("project billing_TaxDetail")
                Dim da As New SqlClient.SqlDataAdapter(cmd)
                ' Fill adds the columns from the result schema and then one DataRow per matching
                ' project_bill row.
                da.Fill(dt)

                Return dt
            End Using
        Catch ex As SqlClient.SqlException
            ' SQL errors are rethrown to the caller, so no failure is converted into an empty
            ' table.
            Throw ex
        Catch ex As Exception
            ' Any other exception is also rethrown, so the caller always sees the failure rather
            ' than a partial result.
            Throw ex
        End Try
    End Function
End Class
