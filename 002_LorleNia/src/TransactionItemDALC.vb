' Inserts, updates, deletes and reads transaction_items rows using the connection and transaction
' the caller passes in. Insert pairs a fixed INSERT statement with lf_AddParameters, which uses
' reflection to match TransactionItem properties to the column list and lets TypeHelper pick each
' parameter's SQL type and value. Update passes the same column list to TypeHelper, which builds
' the command. The read joins project and invoice data into a DataTable. Each public method first
' replaces the shared per-thread command with a new one from the given connection.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text
''' <summary>
''' Data access for transaction_items rows. It has only shared members and runs every command on the
''' caller's connection and transaction. Its command field is per thread, so two requests running
''' at the same time each keep their own command.
''' </summary>
Public Class TransactionItemDALC

    <ThreadStatic()> Private Shared _cmd As SqlCommand
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the row count from ExecuteNonQuery, normally 1. A listed column whose property
    ''' TransactionItem lacks gets no parameter, so SQL Server rejects the INSERT with an
    ''' undeclared-variable error.
    ''' </summary>
    Public Shared Function gf_CreateNewTransactionItem(ByVal _transItem As TransactionItem, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        _cmd = _con.CreateCommand()
        With _cmd

            .CommandText = "INSERT INTO transaction_items (transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, invoice_id_on, flag_retainer, " & _
    " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
    " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
    " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid) " & _
    " VALUES( @transaction_item_id, @account_code, @account_text, @amount, @contact_id, @project_id, @ol_client_id, @invoice_id, @invoice_id_last, @invoice_id_on, @flag_retainer, " & _
    " @flag_retainer_payment_to, @flag_payment, @flag_refund, @flag_credit, @flag_exported_for_accounting, @flag_export_overpaid, @tran_item_date, @created_by_id, " & _
    " @modified_by_id, @create_date, @modify_date, @flag_retainer_refund, @trans_type, @trans_id, @flag_adjustment, @notes, @refund_id, @amount_refund, " & _
    " @amount_refund_retainer, @temp_project_number, @clc_credit, @clc_payment, @clc_retainer, @clc_refund, @clc_retainerrefund, @qblinkid)"
            .CommandType = CommandType.Text
            ' SqlClient requires a command on a connection with a pending local transaction to be
            ' enlisted in it. Without this, ExecuteNonQuery throws InvalidOperationException.
            .Transaction = _trn
            .Parameters.Clear()
            lf_AddParameters(_cmd, _transItem)
        End With
        Return _cmd.ExecuteNonQuery()
    End Function
    Private Shared Function lf_getUpdteString(ByVal basestr As String) As String
        Dim str() As String = basestr.Split(","c)
        Dim sbstr As New StringBuilder("")
        For Each s As String In str
            sbstr.Append(String.Concat(s, "= @", s, ","))
        Next
        ' Split always returns at least one element, so the loop always leaves a trailing comma,
        ' and this branch removes it.
        If (sbstr.ToString().LastIndexOf(",") = (sbstr.Length - 1)) Then
            Return sbstr.ToString().Substring(0, sbstr.Length - 1)
        Else
            Return sbstr.ToString()
        End If
    End Function
    ''' <summary>
    ''' TypeHelper builds the statement and parameters keyed on transaction_item_id. The result is
    ''' the number of rows affected, so 0 means no row had that id.
    ''' </summary>
    Public Shared Function gf_UpdateTransactionItem(ByVal _transItem As TransactionItem, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        _cmd = _con.CreateCommand()

        _cmd.Transaction = _trn
        Dim str As String = "transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, invoice_id_on, flag_retainer, " & _
     " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
     " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
     " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid"
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, "transaction_items", str, "transaction_item_id", _transItem)
        Return _cmd.ExecuteNonQuery()

    End Function
    ''' <summary>
    ''' Returns the number of rows deleted: 0 when the id is absent, and 1 when a single row
    ''' matches.
    ''' </summary>
    Public Shared Function gf_DeleteTransactionItem(ByVal transactionitemid As System.Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer
        _cmd = _con.CreateCommand()

        _cmd.Transaction = _trn
        _cmd.CommandText = " delete from transaction_items " & _
                            " where transaction_item_id=@transaction_item_id"
        _cmd.CommandType = CommandType.Text
        _cmd.Parameters.Clear()
        _cmd.Parameters.Add(New SqlParameter("@transaction_item_id", SqlDbType.UniqueIdentifier)).Value = transactionitemid
        Return _cmd.ExecuteNonQuery

    End Function

    ''' <summary>
    ''' The left joins keep items that have no project or invoice, with their project and invoice
    ''' columns null. tInvoice_id_on is null for retainer payments (flag_retainer_payment_to=1) and
    ''' otherwise equals invoice_id_on. When no items match, the result is an empty table.
    ''' </summary>
    Public Shared Function gf_GetTransactionItemsByTransID(ByVal transid As System.Guid, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As DataTable
        _cmd = _con.CreateCommand()
        With _cmd
            .CommandText = "select transaction_items.*,p.project_number as _tProjectnumber ,p.project_name as _tProjectName, i.invoice_number as TInvoice_Number," & _
                            "case when (invoice_id_on IS not null and flag_retainer_payment_to=1) then null else invoice_id_on end as tInvoice_id_on from " & _
                            " transaction_items left outer join project p on p.project_id= transaction_items.project_id left join invoice i on i.invoice_id=transaction_items.invoice_id where " & _
                             " trans_id=@trans_id"
            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@trans_id", SqlDbType.UniqueIdentifier)).Value = transid
        End With
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable("Transaction Items")
        _da = New SqlDataAdapter(_cmd)
        _da.Fill(_dt)
        Return _dt
    End Function

    ''' <summary>
    ''' The column list doubles as the list of property names to read from the item. Columns with no
    ''' matching property are skipped silently. The return value is always 1.
    ''' </summary>
    Public Shared Function lf_AddParameters(ByRef _cmd As SqlCommand, ByVal _trnItem As TransactionItem) As Integer
        Dim _objType As Type = _trnItem.GetType
        Dim str As String = "transaction_item_id, account_code, account_text, amount, contact_id, project_id, ol_client_id, invoice_id, invoice_id_last, invoice_id_on, flag_retainer, " & _
           " flag_retainer_payment_to, flag_payment, flag_refund, flag_credit, flag_exported_for_accounting, flag_export_overpaid, tran_item_date, created_by_id, " & _
           " modified_by_id, create_date, modify_date, flag_retainer_refund, trans_type, trans_id, flag_adjustment, notes, refund_id, amount_refund, " & _
           " amount_refund_retainer, temp_project_number, clc_credit, clc_payment, clc_retainer, clc_refund, clc_retainerrefund, qblinkid"
        Dim arrStr() As String = str.Split(","c)
        Dim _pr As PropertyInfo
        Dim _prmsqltype As SqlDbType = SqlDbType.Variant
        Dim _prmvalue As Object = DBNull.Value

        ' Clearing stops parameters from an earlier use of the command from being added twice
        ' under the same name.
        _cmd.Parameters.Clear()
        Dim _prm As New SqlParameter
        For Each s As String In arrStr

            ' Splitting leaves leading spaces, such as " account_code", so the name is trimmed
            ' before the property lookup and before building "@account_code".
            _pr = _objType.GetProperty(s.Trim)

            If (_pr IsNot Nothing) Then
                TypeHelper.gf_SetPrmSQlTypeAndValue(_trnItem, _pr, _prmsqltype, _prmvalue)
                ' A new SqlParameter is needed on each pass because one instance can belong to
                ' only one collection. Adding it again throws ArgumentException.
                _prm = New SqlParameter
                _prm.SqlDbType = _prmsqltype
                _prm.ParameterName = String.Concat("@", s.Trim)
                _prm.Value = _prmvalue
                _cmd.Parameters.Add(_prm)
            End If

        Next
        Return 1

    End Function
    ''' <summary>
    ''' Picks the SQL type by a substring match on the property type's FullName. A Nullable(Of
    ''' Int32) property therefore also maps to Int, because its FullName contains "System.Int32",
    ''' and a Double maps to Decimal.
    ''' </summary>
    Private Shared Sub lf_SetPrmSQlTypeAndValue(ByVal _trnItem As TransactionItem, ByVal _pr As PropertyInfo, ByRef _prmsqltype As SqlDbType, ByRef _prmvalue As Object)
        Dim _val As Object

        If (_pr.PropertyType.FullName.Contains("System.Int32")) Then
            _prmsqltype = SqlDbType.Int
            _val = _pr.GetValue(_trnItem, Nothing)

        ElseIf (_pr.PropertyType.FullName.Contains("System.Guid")) Then
            _prmsqltype = SqlDbType.UniqueIdentifier


        ElseIf (_pr.PropertyType.FullName.Contains("System.DateTime")) Then
            _prmsqltype = SqlDbType.DateTime


        ElseIf (_pr.PropertyType.FullName.Contains("System.Double")) Then
            _prmsqltype = SqlDbType.Decimal


        ElseIf (_pr.PropertyType.FullName.Contains("System.String")) Then
            _prmsqltype = SqlDbType.NVarChar


        End If
        _val = _pr.GetValue(_trnItem, Nothing)
        ' Null and empty strings are both stored as DBNull, so "" is written to the database as
        ' NULL.
        If _prmsqltype = SqlDbType.NVarChar Then
            If ((_val Is Nothing) OrElse (String.IsNullOrEmpty(_val.ToString))) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _val
            End If
        ElseIf _prmsqltype <> SqlDbType.Variant Then
            If (_val Is Nothing) Then
                _prmvalue = DBNull.Value
            Else
                _prmvalue = _val
            End If
        End If
    End Sub
End Class
