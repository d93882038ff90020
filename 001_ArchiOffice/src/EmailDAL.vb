' Inserts and updates rows of the email table, always on a connection and transaction that the
' caller supplies. gf_save builds a parameterised INSERT. In it, blank strings and unset nullable
' ids or dates become database NULLs. gf_Update passes a column list, the table name and the
' email_id key to TypeHelper, which prepares the update command. Both methods create a fresh
' command from the caller's connection, enlist it in the given transaction and return the
' affected-row count. Neither one opens, commits or rolls back, so the caller owns those steps and
' must open the connection first.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Public Class EmailDAL

    ''' <summary>
    ''' Not used by the methods below; each one declares its own local command.
    ''' </summary>
    Private Shared _cmd As SqlCommand

    ''' <summary>
    ''' Inserts one email row and returns ExecuteNonQuery's count of affected rows, which is 1 when
    ''' the insert lands. Nothing here catches errors, so any database error reaches the caller as
    ''' an exception.
    ''' </summary>
    Public Shared Function gf_save(ByVal _email As EmailBLL, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        ' The command is created from the caller's connection, so it runs on that connection's
        ' session and pending transaction. The method never opens or closes the connection.
        Dim _cmd As SqlCommand = _con.CreateCommand()
        With _cmd
            ' Placeholders are matched by name, so the order in which parameters are added below
            ' need not follow this column list. To add a column, it must be added here, in Values,
            ' and as a parameter.
            .CommandText = "insert into email(" & _
                            " email_id, " & _
                            "category, " & _
                            "created_by_id, " & _
                            "create_date, " & _
                            "document_id, " & _
                            "email_bcc, " & _
                            "email_cc, " & _
                            "email_date, " & _
                            "email_format_type, " & _
                            "email_from, " & _
                            "email_html_body, " & _
                            " email_sent_on, " & _
                            "email_status, " & _
                            "email_subject, " & _
                            "email_text_body, " & _
                            "email_to, " & _
                            "modify_date, " & _
                            "modified_by_id, " & _
                            " receive_date, " & _
                            "ol_client_id, " & _
                            "email_path, " & _
                            "clc_project_name" & _
                            ") " & _
                            " Values(@email_id, @category, @created_by_id, @create_date, @document_id, @email_bcc, @email_cc, @email_date, @email_format_type, @email_from, @email_html_body, " & _
                            " @email_sent_on, @email_status, @email_subject, @email_text_body, @email_to, @modify_date, @modified_by_id, " & _
                            " @receive_date, @ol_client_id, @email_path, @clc_project_name)"
            .CommandType = CommandType.Text
            ' SqlClient refuses to run a command on a connection with a pending transaction unless
            ' the command is enlisted in that same transaction. So this must be set before
            ' ExecuteNonQuery, and Nothing works only when no transaction is open.
            .Transaction = _trn
            .Parameters.Clear()

            ' email_id and ol_client_id are passed as they stand, with no NULL mapping, so the
            ' caller must set both before saving.
            .Parameters.Add(New SqlParameter("@email_id", SqlDbType.UniqueIdentifier)).Value = _email.email_id

            ' Every string column follows one rule: whatever String.IsNullOrEmpty reports as empty
            ' is sent as DBNull. A blank category is therefore stored as NULL and reads back as
            ' NULL, not as text.
            .Parameters.Add(New SqlParameter("@category", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.category), DBNull.Value, _email.category)

            ' Nullable ids and dates follow the same rule through HasValue: an unset value goes as
            ' DBNull. A set value is boxed by IIf as its underlying Guid or DateTime, which is
            ' what the typed parameter expects.
            .Parameters.Add(New SqlParameter("@created_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(_email.created_by_id.HasValue, _email.created_by_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@modified_by_id", SqlDbType.UniqueIdentifier)).Value = IIf(_email.modified_by_id.HasValue, _email.modified_by_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@document_id", SqlDbType.UniqueIdentifier)).Value = IIf(_email.document_id.HasValue, _email.document_id, DBNull.Value)

            .Parameters.Add(New SqlParameter("@email_bcc", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_bcc), DBNull.Value, _email.email_bcc)

            .Parameters.Add(New SqlParameter("@email_cc", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_cc), DBNull.Value, _email.email_cc)

            .Parameters.Add(New SqlParameter("@email_format_type", SqlDbType.VarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_format_type), DBNull.Value, _email.email_format_type)

            .Parameters.Add(New SqlParameter("@email_from", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_from), DBNull.Value, _email.email_from)

            .Parameters.Add(New SqlParameter("@email_html_body", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_html_body), DBNull.Value, _email.email_html_body)

            .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = _email.ol_client_id

            .Parameters.Add(New SqlParameter("@create_date", SqlDbType.DateTime)).Value = IIf(_email.create_date.HasValue, _email.create_date, DBNull.Value)

            .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = IIf(_email.modify_date.HasValue, _email.modify_date, DBNull.Value)

            .Parameters.Add(New SqlParameter("@email_sent_on", SqlDbType.DateTime)).Value = IIf(_email.email_sent_on.HasValue, _email.email_sent_on, DBNull.Value)

            .Parameters.Add(New SqlParameter("@email_status", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_status), DBNull.Value, _email.email_status)

            .Parameters.Add(New SqlParameter("@email_subject", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_subject), DBNull.Value, _email.email_subject)

            ' email_text_body is sent as NText while the other text fields use NVarChar, so the
            ' plain-text body travels as the legacy large-text type.
            .Parameters.Add(New SqlParameter("@email_text_body", SqlDbType.NText)).Value = IIf(String.IsNullOrEmpty(_email.email_text_body), DBNull.Value, _email.email_text_body)

            .Parameters.Add(New SqlParameter("@email_to", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_to), DBNull.Value, _email.email_to)

            .Parameters.Add(New SqlParameter("@email_path", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.email_path), DBNull.Value, _email.email_path)

            .Parameters.Add(New SqlParameter("@clc_project_name", SqlDbType.NVarChar)).Value = IIf(String.IsNullOrEmpty(_email.clc_project_name), DBNull.Value, _email.clc_project_name)

            .Parameters.Add(New SqlParameter("@email_date", SqlDbType.DateTime)).Value = IIf(_email.email_date.HasValue, _email.email_date, DBNull.Value)

            .Parameters.Add(New SqlParameter("@receive_date", SqlDbType.DateTime)).Value = IIf(_email.receive_date.HasValue, _email.receive_date, DBNull.Value)

            Return .ExecuteNonQuery

        End With

    End Function

    ''' <summary>
    ''' Updates an existing email row keyed on email_id, inside the caller's transaction, and
    ''' returns ExecuteNonQuery's affected-row count.
    ''' </summary>
    Public Shared Function gf_Update(ByVal _email As EmailBLL, ByVal _con As SqlConnection, ByVal _trn As SqlTransaction) As Integer

        Dim _cmd As SqlCommand = _con.CreateCommand()

        ' This list is handed to the helper. It also names not_in_email, which gf_save leaves out
        ' of its insert.
        Dim _fields = "email_id, " & _
                            "category, " & _
                            "created_by_id, " & _
                            "create_date, " & _
                            "document_id, " & _
                            "email_bcc, " & _
                            "email_cc, " & _
                            "email_date, " & _
                            "email_format_type, " & _
                            "email_from, " & _
                            "email_html_body, " & _
                            " email_sent_on, " & _
                            "email_status, " & _
                            "email_subject, " & _
                            "email_text_body, " & _
                            "email_to, " & _
                            "modify_date, " & _
                            "modified_by_id, " & _
                            "not_in_email, " & _
                            "receive_date, " & _
                            "ol_client_id, " & _
                            "email_path, " & _
                            "clc_project_name "
        ' Whatever command text and parameters the helper places on _cmd are what runs next. The
        ' helper is given the table name, this list, the key column and the _email values.
        TypeHelper.gf_InitilizeUpdateCommand(_cmd, " EMAIL", _fields, "email_id", _email)

        ' The transaction is enlisted after the helper call but before execution, which is the
        ' order SqlClient needs when _trn is pending on _con.
        _cmd.Transaction = _trn
        Return _cmd.ExecuteNonQuery
    End Function
End Class
