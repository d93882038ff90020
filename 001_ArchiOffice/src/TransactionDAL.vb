Imports System.Data.SqlClient
''' <summary>
''' Shared data access for the transaction ledger tables. Every method runs on the caller's open
''' connection and inside the caller's transaction. Commit, rollback and closing the connection stay
''' with the caller.
''' </summary>
Public Class TransactionDAL
    ''' <summary>
    ''' Not used by the methods below; each one declares its own local command.
    ''' </summary>
    Private Shared _cmd As SqlCommand

    Public Shared gs_newtransactionSQL = "INSERT INTO transaction_table(trans_id,trans_no, project_id, contact_id, ol_client_id, create_date, modify_date, account_code, account_name, amount, flag_credit, flag_exported_to_accounting, project_number, notes, flag_payment, flag_payment_to_retainer, flag_refund, flag_refund_retainer, transaction_date, flag_retainer, last_bill_id, clc_refund, clc_retainer, clc_payment, clc_credit, modified_by_id, created_by_id, clc_contact_name, clc_project_number, clc_project_name, credit_amount, retainer_amount, temp_project_number, clc_transaction_type, flag_payment_from_retainer, clc_amount_remaining, clc_account_balance, clc_retainer_balance, qblinkid, transfer_trans_id, reference_no) VALUES (@trans_id,@trans_no, @project_id, @contact_id, @ol_client_id, @create_date, @modify_date, @account_code, @account_name, @amount, @flag_credit, @flag_exported_to_accounting, @project_number, @notes, @flag_payment,@flag_payment_to_retainer, @flag_refund, @flag_refund_retainer, @transaction_date, @flag_retainer, @last_bill_id, @clc_refund, @clc_retainer, @clc_payment, @clc_credit, @modified_by_id, @created_by_id, @clc_contact_name, @clc_project_number, @clc_project_name, @credit_amount, @retainer_amount, @temp_project_number, @clc_transaction_type, @flag_payment_from_retainer, @clc_amount_remaining, @clc_account_balance, @clc_retainer_balance, @qblinkid, @transfer_trans_id, @reference_no)"

    ''' <summary>
    ''' Inserts one ledger row from a Transaction object and returns the number of rows affected.
    ''' Nullable members that have no value are stored as NULL.
    ''' </summary>
    Public Shared Function gf_AddTransaction(transObj As Transaction, _con As SqlConnection, _trn As SqlTransaction) As Integer
        ' A local that shadows the shared _cmd field, so each call builds and runs its own command
        ' and the field is never touched.
        Dim _cmd As SqlCommand
        Try
            ' The command is bound to the caller's connection, which must already be open when
            ' ExecuteNonQuery runs; nothing in this method opens or closes it.
            _cmd = _con.CreateCommand()
            With _cmd
                .CommandText = gs_newtransactionSQL
                .CommandType = CommandType.Text
                ' SqlClient requires a command to carry the pending local transaction of its
                ' connection, or execution throws. This applies to every command in this class.
                .Transaction = _trn
                .Parameters.Clear()
                ' trans_id and trans_no are written as they stand, with no NULL fallback, so the
                ' caller must set both first.
                .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transObj.trans_id
                .Parameters.Add(New SqlParameter("@trans_no", SqlDbType.Int)).Value = transObj.trans_no
                ' An unset project_id becomes NULL, not Guid.Empty, and a set one is written as
                ' its Guid; the same HasValue test repeats for every Nullable member below.
                .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = If(transObj.project_id.HasValue, transObj.project_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = If(transObj.contact_id.HasValue, transObj.contact_id, DBNull.Value)
                ' The object's cl_client_id member supplies the ol_client_id column.
                .Parameters.Add(New SqlParameter("@ol_client_id", Data.SqlDbType.Int)).Value = If(transObj.cl_client_id.HasValue, transObj.cl_client_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = If(transObj.create_date.HasValue, transObj.create_date, DBNull.Value)
                .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = If(transObj.Modify_date.HasValue, transObj.Modify_date, DBNull.Value)
                ' Both Nothing and an empty string are stored as NULL, so a blank text field never
                ' reaches the table as ''.
                .Parameters.Add(New SqlParameter("@account_code", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.account_code), transObj.account_code, DBNull.Value)
                .Parameters.Add(New SqlParameter("@account_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.account_name), transObj.account_name, DBNull.Value)
                ' amount keeps the sign and value it is given, so an amount of 0 is written as 0;
                ' only a missing value becomes NULL.
                .Parameters.Add(New SqlParameter("@amount", SqlDbType.Decimal)).Value = If(transObj.amount.HasValue, transObj.amount, DBNull.Value)
                ' Flags are written as the integers they hold and are not forced to 0 or 1. A NULL
                ' flag is not the same as 0 in SQL tests such as the t1.flag_payment_* checks in
                ' gf_GetProjectTransactions, where NULL matches no WHEN.
                .Parameters.Add(New SqlParameter("@flag_credit", SqlDbType.Int)).Value = If(transObj.flag_credit.HasValue, transObj.flag_credit, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_exported_to_accounting", SqlDbType.Int)).Value = If(transObj.flag_exported_to_accounting.HasValue, transObj.flag_exported_to_accounting, DBNull.Value)
                .Parameters.Add(New SqlParameter("@project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.project_number), transObj.project_number, DBNull.Value)
                ' notes follow the same empty-to-NULL rule, so a blank note read back from the
                ' table comes as DBNull, not as an empty string.
                .Parameters.Add(New SqlParameter("@notes", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.notes), transObj.notes, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_payment", SqlDbType.Int)).Value = If(transObj.flag_payment.HasValue, transObj.flag_payment, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_payment_to_retainer", SqlDbType.Int)).Value = If(transObj.flag_payment_to_retainer.HasValue, transObj.flag_payment_to_retainer, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_refund", SqlDbType.Int)).Value = If(transObj.flag_refund.HasValue, transObj.flag_refund, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_refund_retainer", SqlDbType.Int)).Value = If(transObj.flag_refund_retainer.HasValue, transObj.flag_refund_retainer, DBNull.Value)
                ' gf_GetProjectTransactions takes transaction_date from this parent row, so a NULL
                ' here shows as a NULL date on every item linked to this transaction.
                .Parameters.Add(New SqlParameter("@transaction_date", SqlDbType.DateTime)).Value = If(transObj.transaction_date.HasValue, transObj.transaction_date, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_retainer", SqlDbType.Int)).Value = If(transObj.flag_retainer.HasValue, transObj.flag_retainer, DBNull.Value)
                .Parameters.Add(New SqlParameter("@last_bill_id", SqlDbType.Int)).Value = If(transObj.last_bill_id.HasValue, transObj.last_bill_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_refund", SqlDbType.Decimal)).Value = If(transObj.clc_refund.HasValue, transObj.clc_refund, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_retainer", SqlDbType.Decimal)).Value = If(transObj.clc_retainer.HasValue, transObj.clc_retainer, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_payment", SqlDbType.Decimal)).Value = If(transObj.clc_payment.HasValue, transObj.clc_payment, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_credit", SqlDbType.Decimal)).Value = If(transObj.clc_credit.HasValue, transObj.clc_credit, DBNull.Value)
                ' Here modified_by_id and created_by_id come separately from the object, unlike
                ' the other overload, which copies the creator into both.
                .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = If(transObj.modified_by_id.HasValue, transObj.modified_by_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = If(transObj.created_by_id.HasValue, transObj.created_by_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_contact_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.clc_contact_name), transObj.clc_contact_name, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.project_number), transObj.project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.project_number), transObj.project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@credit_amount", SqlDbType.Decimal)).Value = If(transObj.credit_amount.HasValue, transObj.credit_amount, DBNull.Value)
                .Parameters.Add(New SqlParameter("@retainer_amount", SqlDbType.Decimal)).Value = If(transObj.retainer_amount.HasValue, transObj.retainer_amount, DBNull.Value)
                .Parameters.Add(New SqlParameter("@temp_project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.temp_project_number), transObj.temp_project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_transaction_type", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(transObj.clc_transaction_type), transObj.clc_transaction_type, DBNull.Value)
                ' Values 2 and 3 pass through unchanged; the Retainer column of
                ' gf_GetProjectTransactions counts a RETAINER item under such a parent as a
                ' positive amount, while its Payment column then gives 0.
                .Parameters.Add(New SqlParameter("@flag_payment_from_retainer", SqlDbType.Int)).Value = If(transObj.flag_payment_from_retainer.HasValue, transObj.flag_payment_from_retainer, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_amount_remaining", SqlDbType.Decimal)).Value = If(transObj.clc_amount_remaining.HasValue, transObj.clc_amount_remaining, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_account_balance", SqlDbType.Decimal)).Value = If(transObj.clc_account_balance.HasValue, transObj.clc_account_balance, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_retainer_balance", SqlDbType.Decimal)).Value = If(transObj.clc_retainer_balance.HasValue, transObj.clc_retainer_balance, DBNull.Value)
                .Parameters.Add(New SqlParameter("@qblinkid", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(transObj.qblinkid), transObj.qblinkid, DBNull.Value)
                ' In this class only this overload can give transfer_trans_id a value: the other
                ' overload always writes NULL and the update's column list leaves it out.
                .Parameters.Add(New SqlParameter("@transfer_trans_id", SqlDbType.UniqueIdentifier)).Value = If(transObj.transfer_trans_id.HasValue, transObj.transfer_trans_id, DBNull.Value)
                .Parameters.Add(New SqlParameter("@reference_no", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(transObj.reference_no), transObj.reference_no, DBNull.Value)

            End With

            ' Returns the affected-row count SQL Server reports for the insert; a constraint or
            ' conversion error surfaces as an exception instead.
            Return _cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Both handlers hand the exception on to the caller, which owns the transaction and
            ' decides whether to roll it back.
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            ' Clears only the local variable; the shared _cmd field is a separate variable and
            ' stays as it was.
            _cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This function creates a new transaction record in the transaction table.
    ''' </summary>
    ''' <returns>Integer Value</returns>
    Public Shared Function gf_AddTransaction(ByVal trans_id As Guid, ByVal project_id As Guid, ByVal contact_id As Guid, ByVal ol_client_id As String, ByVal create_date As DateTime, ByVal account_code As String, ByVal account_name As String, ByVal amount As Decimal, ByVal flag_credit As Boolean, ByVal flag_exported_to_accounting As Boolean, ByVal project_number As String, ByVal notes As String, ByVal flag_payment As Boolean, flag_payment_to_retainer As Boolean, ByVal flag_refund As Boolean, ByVal flag_refund_retainer As Boolean, ByVal transaction_date As DateTime, ByVal flag_retainer As Boolean, ByVal last_bill_id As Integer, ByVal clc_refund As Decimal?, ByVal clc_retainer As Decimal?, ByVal clc_payment As Decimal?, ByVal clc_credit As Decimal?, ByVal created_by_id As Guid, ByVal clc_contact_name As String, ByVal clc_project_number As String, ByVal clc_project_name As String, ByVal credit_amount As Decimal?, ByVal retainer_amount As Decimal?, ByVal temp_project_number As String, ByVal clc_transaction_type As String, ByVal flag_payment_from_retainer As Boolean, ByVal clc_amount_remaining As Decimal?, ByVal clc_account_balance As Decimal?, ByVal clc_retainer_balance As Decimal?, ByVal qblinkid As String, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        Dim _cmd As SqlCommand
        Try
            _cmd = _con.CreateCommand()
            With _cmd
                .CommandText = gs_newtransactionSQL
                .CommandType = CommandType.Text
                .Transaction = _trn
                .Parameters.Clear()
                ' Non-nullable arguments such as trans_id, project_id and contact_id are written
                ' exactly as given, so Guid.Empty is stored as that value and never as NULL.
                .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = trans_id
                ' The new row takes the next transaction number, as the Transaction object's saves do.
                .Parameters.Add(New SqlParameter("@trans_no", SqlDbType.Int)).Value = gf_GetNewTransactionNumber(_con, _trn)
                .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id
                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
                ' ol_client_id arrives as a String but is bound as Int, so SqlClient converts it
                ' when the command runs: "12" is stored as 12, while blank or non-numeric text
                ' fails at ExecuteNonQuery.
                .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = ol_client_id
                ' create_date and transaction_date are non-nullable DateTime values. SQL datetime
                ' starts in 1753, so an unset DateTime (year 1) fails when the command runs.
                .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = create_date
                ' A new row gets the same value for modify_date and create_date.
                .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = create_date
                .Parameters.Add(New SqlParameter("@account_code", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(account_code), account_code, DBNull.Value)
                .Parameters.Add(New SqlParameter("@account_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(account_name), account_name, DBNull.Value)
                .Parameters.Add(New SqlParameter("@amount", SqlDbType.Decimal)).Value = amount
                ' Each Boolean flag becomes 1 for True and 0 for False, so this overload never
                ' stores NULL or any other integer in a flag column.
                .Parameters.Add(New SqlParameter("@flag_credit", SqlDbType.Int)).Value = If(flag_credit, 1, 0)
                .Parameters.Add(New SqlParameter("@flag_exported_to_accounting", SqlDbType.Int)).Value = If(flag_exported_to_accounting, 1, 0)
                .Parameters.Add(New SqlParameter("@project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(project_number), project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@notes", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(notes), notes, DBNull.Value)
                .Parameters.Add(New SqlParameter("@flag_payment", SqlDbType.Int)).Value = If(flag_payment, 1, 0)
                .Parameters.Add(New SqlParameter("@flag_payment_to_retainer", SqlDbType.Int)).Value = If(flag_payment_to_retainer, 1, 0)
                .Parameters.Add(New SqlParameter("@flag_refund", SqlDbType.Int)).Value = If(flag_refund, 1, 0)
                .Parameters.Add(New SqlParameter("@flag_refund_retainer", SqlDbType.Int)).Value = If(flag_refund_retainer, 1, 0)
                .Parameters.Add(New SqlParameter("@transaction_date", SqlDbType.DateTime)).Value = transaction_date
                .Parameters.Add(New SqlParameter("@flag_retainer", SqlDbType.Int)).Value = If(flag_retainer, 1, 0)
                ' last_bill_id is a non-nullable Integer, so it is always written, including 0.
                .Parameters.Add(New SqlParameter("@last_bill_id", SqlDbType.Int)).Value = last_bill_id
                ' The creator is also recorded as the last modifier.
                .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = created_by_id
                .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = created_by_id
                ' Parameters bind by name, so their order here, which differs from the VALUES
                ' list, has no effect on the statement.
                .Parameters.Add(New SqlParameter("@qblinkid", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(qblinkid), qblinkid, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_contact_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(clc_contact_name), clc_contact_name, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(project_number), project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(project_number), project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@temp_project_number", SqlDbType.NVarChar)).Value = If(Not String.IsNullOrEmpty(temp_project_number), temp_project_number, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_transaction_type", SqlDbType.VarChar)).Value = If(Not String.IsNullOrEmpty(clc_transaction_type), clc_transaction_type, DBNull.Value)
                ' As a Boolean, this flag can only be 0 or 1 here. Among this class's methods,
                ' only the object overload can store the 2 and 3 values that the Retainer column
                ' of gf_GetProjectTransactions tests for.
                .Parameters.Add(New SqlParameter("@flag_payment_from_retainer", SqlDbType.Int)).Value = If(flag_payment_from_retainer, 1, 0)
                ' Only the Decimal? amounts fall back to NULL here. amount itself is always
                ' written.
                .Parameters.Add(New SqlParameter("@clc_amount_remaining", SqlDbType.Decimal)).Value = If(clc_amount_remaining.HasValue, clc_amount_remaining, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_account_balance", SqlDbType.Decimal)).Value = If(clc_account_balance.HasValue, clc_account_balance, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_retainer_balance", SqlDbType.Decimal)).Value = If(clc_retainer_balance.HasValue, clc_retainer_balance, DBNull.Value)

                .Parameters.Add(New SqlParameter("@clc_refund", SqlDbType.Decimal)).Value = If(clc_refund.HasValue, clc_refund, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_retainer", SqlDbType.Decimal)).Value = If(clc_retainer.HasValue, clc_retainer, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_payment", SqlDbType.Decimal)).Value = If(clc_payment.HasValue, clc_payment, DBNull.Value)
                .Parameters.Add(New SqlParameter("@clc_credit", SqlDbType.Decimal)).Value = If(clc_credit.HasValue, clc_credit, DBNull.Value)
                .Parameters.Add(New SqlParameter("@credit_amount", SqlDbType.Decimal)).Value = If(credit_amount.HasValue, credit_amount, DBNull.Value)
                .Parameters.Add(New SqlParameter("@retainer_amount", SqlDbType.Decimal)).Value = If(retainer_amount.HasValue, retainer_amount, DBNull.Value)
                ' A new transaction here is no transfer and has no reference number.
                .Parameters.Add(New SqlParameter("@transfer_trans_id", SqlDbType.UniqueIdentifier)).Value = DBNull.Value
                .Parameters.Add(New SqlParameter("@reference_no", SqlDbType.NVarChar)).Value = DBNull.Value

            End With

            ' Returns only the affected-row count. The trans_no given to the row is not returned,
            ' so a caller that needs it must read the row back, for example with
            ' gf_GetTransactionByID.
            Return _cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            _cmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This Function gets all non invoiced transactions between fromdate and todate.
    ''' </summary>
    ''' <returns>DataTable</returns>
    Public Shared Function gf_GetProjectTransactions(projectId As Guid, olclientID As Integer, invoiceFromDate As DateTime, invoiceToDate As DateTime, _con As SqlConnection, _trn As SqlTransaction) As DataTable
        Dim da As SqlDataAdapter
        Dim dt As DataTable

        ' This method has no Try block, so any SqlException from Fill reaches the caller directly.
        Dim _cmd As SqlCommand = _con.CreateCommand()

        With _cmd

            ' Each row is split into Payment, Credit, Retainer and Refund columns by trans_type
            ' and the parent transaction's flags, and the first matching WHEN wins. For example, a
            ' RETAINER item of 250 whose parent has flag_payment_from_retainer = 1 and no retainer
            ' refund flag shows Payment 250 and Retainer -250.
            .CommandText = "SELECT T.trans_id, T.transaction_item_id, T1.transaction_date, I.invoice_number, T.notes, CASE WHEN upper(T.trans_type) = 'RETAINER' AND t1.flag_payment_from_retainer = 1 AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount WHEN upper(T.trans_type) = 'OVERPAYMENT' OR upper(T.trans_type) = 'PAYMENT' THEN T.amount ELSE 0 END AS 'Payment', CASE WHEN T.trans_type = 'CREDIT' THEN T.amount ELSE 0 END AS 'Credit',  CASE WHEN upper(T.trans_type) = 'RETAINER' AND t1.flag_payment_to_retainer = 1 THEN T.amount WHEN upper(T.trans_type) = 'RETAINER' AND t1.flag_payment_from_retainer = 1 THEN T.amount * -1 WHEN upper(T.trans_type) = 'RETAINER' AND (t1.flag_payment_from_retainer = 2 OR t1.flag_payment_from_retainer = 3) THEN T.amount  ELSE 0 END AS 'Retainer', CASE WHEN upper(T.trans_type) = 'REFUND' THEN T.amount WHEN upper(T.trans_type) = 'RETAINER' AND T.flag_retainer_refund = 1 THEN T.amount ELSE 0 END AS 'Refund',  T.flag_exported_for_accounting  as  'Lock' FROM transaction_items AS T LEFT OUTER JOIN [transaction_table] AS t1 ON T.trans_id = t1.trans_id LEFT OUTER JOIN invoice AS I ON T.invoice_id = I.invoice_id      WHERE           T.project_id = @project_id AND           T.ol_client_id = @ol_client_id   AND     T.tran_item_date  BETWEEN @fromdate AND @todate order by t.create_date desc "

            ' Items come from transaction_items and are LEFT joined to their parent row and to
            ' invoice, so an item with no parent or no invoice still appears, with a NULL
            ' transaction_date or invoice_number. With no parent, every t1 flag test is false, so
            ' a RETAINER item shows 0 under Payment and Retainer. The WHERE clause does not test
            ' invoice_id, so invoiced items are returned too. Credit compares trans_type without
            ' upper(), so whether a lower-case 'credit' counts depends on the column's collation.
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = projectId
            ' Items are matched on their own project_id and ol_client_id, not on those of the
            ' parent transaction.
            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
            ' BETWEEN includes both ends and compares full date-times, so a @todate of midnight
            ' keeps items stamped at exactly midnight that day but drops any later ones.
            .Parameters.Add(New SqlParameter("@fromdate", SqlDbType.DateTime)).Value = invoiceFromDate
            .Parameters.Add(New SqlParameter("@todate", SqlDbType.DateTime)).Value = invoiceToDate
        End With
        ' Columns come out under the SELECT aliases, such as Payment, Credit, Retainer, Refund and
        ' Lock, and rows are newest first by the item's create_date. An empty result still gives a
        ' table with those columns and no rows.
        dt = New DataTable("project invoices")
        ' The adapter runs _cmd as its SelectCommand, so the transaction set above goes with the
        ' query.
        da = New SqlDataAdapter(_cmd)
        ' Fill leaves an already open connection open, which the caller's pending transaction
        ' requires.
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' This function gets the transaction by transaction id
    ''' </summary>
    ''' <returns>DataTable</returns>
    Public Shared Function gf_GetTransactionByID(transactionid As Guid, _con As SqlConnection, _trn As SqlTransaction) As DataTable
        Dim da As SqlDataAdapter
        Dim dt As DataTable

        Dim _cmd As SqlCommand = _con.CreateCommand()

        With _cmd

            ' SELECT * returns whatever columns transaction_table has when the query runs, so
            ' reading fields by column name keeps callers independent of column order.
            .CommandText = "SELECT * from  transaction_table      WHERE trans_id=@transid  "

            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@transid", SqlDbType.UniqueIdentifier)).Value = transactionid
        End With
        dt = New DataTable("Transaction")
        da = New SqlDataAdapter(_cmd)
        ' An unknown id fills no rows and raises no error, so a caller must check Rows.Count
        ' before reading Rows(0).
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' This function updates a Transaction from given object of transaction.
    ''' </summary>
    ''' <returns>Integer Value</returns>
    Public Shared Function gf_UpdateTransaction(trans As Transaction, _con As SqlConnection, _trn As SqlTransaction) As Int16


        ' The transaction is attached before the helper fills in the command, and the command runs
        ' on the caller's connection like every other method here.
        Dim _cmd As SqlCommand = _con.CreateCommand()
        _cmd.Transaction = _trn
        ' Unlike the insert statement, trans_no and transfer_trans_id are not in this list.
        Dim s As String = "trans_id, project_id, contact_id, ol_client_id, create_date, modify_date, account_code, account_name, amount, flag_credit, flag_exported_to_accounting, project_number, notes, flag_payment," & _
                          " flag_payment_to_retainer, flag_refund, flag_refund_retainer, transaction_date, flag_retainer, last_bill_id, clc_refund, clc_retainer, clc_payment, clc_credit," & _
                          " modified_by_id, created_by_id, clc_contact_name, clc_project_number, clc_project_name, credit_amount, retainer_amount, temp_project_number, clc_transaction_type," & _
                          " flag_payment_from_retainer, clc_amount_remaining, clc_account_balance, clc_retainer_balance, qblinkid, reference_no"
        ' The helper receives the command, the table name, the column list, trans_id as the key
        ' column and the object. The text and parameters it leaves on _cmd are what runs on the
        ' next line. trans_id appears both in the list and as the key.
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, "transaction_table", s, "trans_id", trans)

        ' ExecuteNonQuery's Integer count is narrowed to the Int16 return type, and exceptions are
        ' not caught here.
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' This function delete the transaction from the system
    ''' </summary>
    ''' <returns>Integer Value</returns>
    Public Shared Function gf_Delete(trans_id As Guid, _con As SqlConnection, _trn As SqlTransaction) As Int16
        ' The statement removes rows from transaction_table only and touches no other table
        ' itself.
        Dim _cmd As SqlCommand = _con.CreateCommand()
        _cmd.Transaction = _trn
        _cmd.CommandType = CommandType.Text
        _cmd.CommandText = "delete from transaction_table where trans_id=@trans_id"
        _cmd.Transaction = _trn
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = trans_id

        ' A trans_id with no matching row deletes nothing and returns 0 instead of throwing.
        Return _cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' This function returns the generated transaction_no.
    ''' </summary>
    ''' <returns>Integer Value</returns>
    Public Shared Function gf_GetNewTransactionNumber(_con As SqlConnection, _trn As SqlTransaction) As Int16
        ' The MAX is read inside the caller's transaction, so it sees rows that transaction has
        ' inserted but not yet committed. For example, after inserting trans_no 42, a second call
        ' in the same transaction returns 43.
        Dim _cmd As SqlCommand = _con.CreateCommand()
        _cmd.Transaction = _trn
        _cmd.CommandType = CommandType.Text
        ' An empty table gives ISNULL(NULL,0)+1 = 1. If the highest trans_no is 41, the result is
        ' 42.
        _cmd.CommandText = "select isnull(max(trans_no),0)+1 from transaction_table"
        _cmd.Transaction = _trn
        _cmd.Parameters.Clear()
        ' ExecuteScalar's result is read through a string into Int16, so this throws
        ' OverflowException once the next number would exceed 32767.
        Return Int16.Parse(CStr(_cmd.ExecuteScalar()))
    End Function
End Class
