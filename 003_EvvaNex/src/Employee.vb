''' <summary>
''' Holds one employee's ID, first and last name, bill rate and cost rate, each defaulting to an
''' empty string or zero until set. The shared GetEmployee builds one SQL Server query for active
''' employees, optionally limited to rows changed after a timestamp and capped at
''' GlobalProc.maxNumberOfRecords rows. It passes the query and the caller's open connection to
''' GlobalProc.gf_GetDataTableSQL and returns the resulting DataTable rather than Employee objects.
''' </summary>
Public Class Employee

#Region " Global Variables "

    Private _empid As String = String.Empty
    Private _empFName As String = String.Empty
    Private _empLName As String = String.Empty
    Private _empBillRate As Decimal = 0
    Private _empCostRate As Decimal = 0

#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
    Public Sub New(ByVal empid As String)
        _empid = empid
    End Sub
#End Region

#Region " Public Properties "
    Public Property EMPID() As String
        Get
            Return _empid
        End Get
        Set(ByVal Value As String)
            _empid = Value
        End Set
    End Property
    Public Property EmpFName() As String
        Get
            Return _empFName
        End Get
        Set(ByVal Value As String)
            _empFName = Value
        End Set
    End Property
    Public Property EmpLName() As String
        Get
            Return _empLName
        End Get
        Set(ByVal Value As String)
            _empLName = Value
        End Set
    End Property
    Public Property EmpBillRate() As Decimal
        Get
            Return _empBillRate
        End Get
        Set(ByVal Value As Decimal)
            _empBillRate = Value
        End Set
    End Property
    Public Property EmpCostRate() As Decimal
        Get
            Return _empCostRate
        End Get
        Set(ByVal Value As Decimal)
            _empCostRate = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' -----------------------<summary>
    ''' Return a list of employee
    ''' </summary>
    ''' <param name="cnGlobal"></param>
    ''' <param name="pLastUpdated"></param>
    ''' <param name="pWhereClause"></param>
    ''' <returns>datatable</returns>
    ''' -----------------------------------------------------------------------------
    Public Shared Function GetEmployee(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Dim SQL As String
        Dim dt As DataTable
        Dim IsLastUpdateColumnExists As Boolean = True
        Try

            ' The TOP query runs as a derived table, aliased EmpTemp below, so the capped set is
            ' picked by newest LastUpdated and then re-sorted by EmployeeID. SQL Server accepts
            ' ORDER BY inside a derived table only together with TOP. With a cap of 100 and 250
            ' active rows, the 100 most recently updated rows come back in ID order.
            SQL = "SELECT * FROM ("

            SQL = SQL & "SELECT  TOP " & GlobalProc.maxNumberOfRecords & " EmployeeID, EmpLName, EmpFName,EmpBillRate,EmpCostRate "

            SQL = SQL & "FROM Employee "
            SQL = SQL & "WHERE Status = 'Active'"

            'LastUpdated
            If pLastUpdated <> "" Then
                ' Doubling single quotes keeps the timestamp a string literal. Rows whose
                ' LastUpdated is NULL are always included, so employees that were never stamped
                ' still appear in incremental pulls.
                SQL = SQL & " AND ( (LastUpdated > '" & Replace(pLastUpdated, "'", "''") & "') OR (LastUpdated IS NULL) ) "
            End If

            'Where Clause
            If pWhereClause <> "" Then
                SQL = SQL & " AND (" & pWhereClause & ")"
            End If

            SQL = SQL & " ORDER BY LastUpdated DESC)"

            SQL = SQL & " EmpTemp ORDER BY EmployeeID ASC;"

            dt = GlobalProc.gf_GetDataTableSQL(SQL, cnGlobal)

        Catch ex As Exception

            Throw

        End Try

        Return dt
    End Function


#End Region


End Class
