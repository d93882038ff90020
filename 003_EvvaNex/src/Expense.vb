''' <summary>
''' Holds one expense type's ID, description and billable flag, plus two shared security settings
''' whose single values apply across all instances. The shared GetExpense reads expense-type rows
''' from account_code through GlobalProc.gf_GetDataTableSQL on the caller's connection. The rows are
''' capped at GlobalProc.maxNumberOfRecords, can be limited to those modified after a timestamp, and
''' are returned as a DataTable.
''' </summary>
Public Class Expense

#Region " Global Variables "
    Private _expid As String = String.Empty
    Private _expDesc As String = String.Empty
    Private _expBillable As Int16 = 0

    'Security variables
    Private Shared _isSecurityOn As Boolean
    ''' <summary>
    ''' Shared fields keep one value for the whole application domain, so a change made anywhere is
    ''' seen by every reader.
    ''' </summary>
    Private Shared _ELSecurity As String = String.Empty

#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
    Public Sub New(ByVal expid As String)
        _expid = expid
    End Sub
#End Region

#Region " Public Properties "
    Public Property ExpID() As String
        Get
            Return _expid
        End Get
        Set(ByVal Value As String)
            _expid = Value
        End Set
    End Property

    Public Property ExpDesc() As String
        Get
            Return _expDesc
        End Get
        Set(ByVal Value As String)
            _expDesc = Value
        End Set
    End Property

    Public Property ExpBillable() As Int16
        Get
            Return _expBillable
        End Get
        Set(ByVal Value As Int16)
            _expBillable = Value
        End Set
    End Property

    Public Shared Property isSecurityOn() As Boolean

        Get
            Return _isSecurityOn
        End Get

        Set(ByVal Value As Boolean)
            _isSecurityOn = Value
        End Set

    End Property

    Public Shared Property ELSecurity() As String
        Get
            Return _ELSecurity
        End Get
        Set(ByVal Value As String)
            _ELSecurity = Value
        End Set
    End Property


#End Region

#Region " Public Methods "

    ''' -----------------------<summary>
    ''' Return a list of expense
    ''' </summary>
    ''' <param name="cnGlobal"></param>
    ''' <param name="pLastUpdated"></param>
    ''' <param name="pWhereClause"></param>
    ''' <returns>datatable</returns>
    ''' -----------------------------------------------------------------------------
    Public Shared Function GetExpense(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Dim SQL As String
        Dim dt As DataTable
        Try

            ' account_code_id is returned as Exp_ID and the code column as ExpID, so ExpID in the
            ' result is the account code, not the key. The trailing space lets the optional
            ' filters be appended with AND.
            SQL = "SELECT TOP " & GlobalProc.maxNumberOfRecords & " account_code_id AS Exp_ID, code AS ExpID, name AS ExpDesc FROM account_code WHERE account_type='expense' "

            'Add filters
            'LastUpdated
            If pLastUpdated <> "" Then
                ' Quotes are doubled so the timestamp stays a literal. Rows with a NULL
                ' modify_date are kept in every incremental pull.
                SQL = SQL & " AND ( (modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (modify_date IS NULL) )"
            End If

            'Where Clause
            If pWhereClause <> "" Then
                SQL = SQL & " AND (" & pWhereClause & ")"
            End If

            dt = GlobalProc.gf_GetDataTableSQL(SQL, cnGlobal)

        Catch ex As Exception

            Throw

        End Try

        Return dt
    End Function


#End Region


End Class
