''' <summary>
''' Holds one transaction item's column values, and uses State to decide whether gf_Save inserts or
''' updates the row.
''' </summary>
Public Class TransactionItem
    Public Property _tProjectName As String
    Public Property _tProjectnumber As String
    Public Property transaction_item_id As Guid
    Public Property account_code As String
    Public Property account_text As String
    Public Property amount As Nullable(Of Double)
    Public Property contact_id As Nullable(Of Guid)
    Public Property project_id As Nullable(Of Guid)
    Public Property ol_client_id As Nullable(Of Integer)
    Public Property invoice_id As Nullable(Of Guid)
    Public Property invoice_id_last As Nullable(Of Guid)
    Public Property invoice_id_on As Nullable(Of Guid)
    Public Property tInvoice_id_on As Nullable(Of Guid)
    Public Property flag_retainer As Nullable(Of Integer)
    Public Property flag_retainer_payment_to As Nullable(Of Integer)
    Public Property flag_payment As Nullable(Of Integer)
    Public Property flag_refund As Nullable(Of Integer)
    Public Property flag_credit As Nullable(Of Integer)

    ''' <summary>
    ''' The backing field is nullable so an unassigned value can be told apart from a real 0, while
    ''' the public property reads an unset value as 0.
    ''' </summary>
    Private _flagexported_for_accounting As Nullable(Of Integer)
    Public Property flag_exported_for_accounting As Integer
        Get
            Return If(_flagexported_for_accounting, 0)
        End Get
        Set(ByVal value As Integer)
            ' With no stored value the assignment always happens; otherwise only a different value
            ' is stored. Example: stored 0, set 1 gives stored 1 and Old becomes Dirty; setting 1
            ' again changes nothing.
            If If(_flagexported_for_accounting.HasValue, Not value = _flagexported_for_accounting, True) Then
                _flagexported_for_accounting = value
                ' Only Old moves to Dirty, so a New item stays New and is still inserted. The
                ' other properties are plain auto-properties and never change State.
                If State = BoState.Old Then
                    State = BoState.Dirty
                End If
            End If
        End Set
    End Property
   
    Public Property flag_export_overpaid As Nullable(Of Integer)
    Public Property tran_item_date As Nullable(Of DateTime)
    Public Property created_by_id As Nullable(Of Guid)
    Public Property modified_by_id As Nullable(Of Guid)
    Public Property create_date As Nullable(Of DateTime)
    Public Property modify_date As Nullable(Of DateTime)
    Public Property flag_retainer_refund As Nullable(Of Double)
    Public Property trans_type As String
    Public Property trans_id As Nullable(Of Guid)
    Public Property flag_adjustment As Nullable(Of Integer)


    ' Met toevoeging mag max 300 karakters zijn
    Private snote As String

    Public Property notes As String
        Get
            ' The getter returns at most 298 characters while the setter keeps the full text, so a
            ' 350-character note reads back as its first 298 characters.
            Return Left(snote, 300 - 2)
        End Get
        Set(ByVal value As String)
            snote = value
        End Set
    End Property
    Public Property refund_id As Nullable(Of Guid)
    Public Property amount_refund As Nullable(Of Double)
    Public Property amount_refund_retainer As Nullable(Of Double)
    Public Property temp_project_number As String
    Public Property clc_credit As Nullable(Of Double)
    Public Property clc_payment As Nullable(Of Double)
    Public Property clc_retainer As Nullable(Of Double)
    Public Property clc_refund As Nullable(Of Double)
    Public Property clc_retainerrefund As Nullable(Of Double)

    Public Property qblinkid As String
    Public Property State As BoState

    Public Property TInvoice_Number As String

    ''' <summary>
    ''' Each new instance gets its own fresh id and a creation time of the moment it is constructed.
    ''' </summary>
    Public Sub New()
        Me.create_date = Date.Now
        Me.transaction_item_id = Guid.NewGuid

    End Sub
    ''' <summary>
    ''' Opens its own connection and transaction, hands both to the data-access call chosen by
    ''' State, then commits and returns 1. Errors are rethrown to the caller before any commit. The
    ''' shown code does not change State after saving.
    ''' </summary>
    Public Function gf_Save() As Integer

        Try
            Using db_a As New Data.SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If db_a.State <> ConnectionState.Open Then db_a.Open()
                Dim db_t As Data.SqlClient.SqlTransaction
                db_t = db_a.BeginTransaction

                ' A State other than New, Old or Dirty makes no data-access call, but the commit
                ' still runs and 1 is returned.
                If Me.State = BoState.New Then
                    TransactionItemDALC.gf_CreateNewTransactionItem(Me, db_a, db_t)
                ElseIf Me.State = BoState.Old OrElse Me.State = BoState.Dirty Then
                    TransactionItemDALC.gf_UpdateTransactionItem(Me, db_a, db_t)
                End If
                If db_t IsNot Nothing Then
                    db_t.Commit()

                    Return 1
                End If
            End Using
        Catch sqlEx As Data.SqlClient.SqlException
            Throw sqlEx
        Catch ex As Exception
            Throw ex
        End Try

    End Function
End Class
