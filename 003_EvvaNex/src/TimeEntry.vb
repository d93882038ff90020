Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Holds one time entry's fields in memory. The shared GetTimeEntry returns a DataTable instead of
''' filling instances, and its column aliases TEID, EmployeeID, TEHours, TEDescription and TEDate
''' match these property names.
''' </summary>
Public Class TimeEntry
    ''' <summary>
    ''' Stays Guid.Empty until it is set through the Guid constructor or through TEID.
    ''' </summary>
    Private _teid As Guid = Guid.Empty
    Private _employeeid As String = String.Empty
    Private _projectid As String = String.Empty
    Private _activityid As String = String.Empty
    Private _tehours As Decimal = 0
    Private _tedescription As String = String.Empty
    ''' <summary>
    ''' Date.MinValue marks a date that has not been assigned yet.
    ''' </summary>
    Private _tedate As Date = Date.MinValue
    ''' <summary>
    ''' A flag kept for the caller to set and read; nothing in this class acts on it.
    ''' </summary>
    Private _tobedeleted As Boolean = False

    Sub New()

    End Sub
    Sub New(ByVal teid As Guid)
        _teid = teid
    End Sub
    Public Property TEID() As Guid
        Get
            Return _teid
        End Get
        Set(ByVal value As Guid)
            _teid = value
        End Set
    End Property
    Public Property EmployeeID() As String
        Get
            Return _employeeid
        End Get
        Set(ByVal value As String)
            _employeeid = value
        End Set
    End Property
    Public Property ProjectID() As String
        Get
            Return _projectid
        End Get
        Set(ByVal value As String)
            _projectid = value
        End Set
    End Property
    Public Property ActivityID() As String
        Get
            Return _activityid
        End Get
        Set(ByVal value As String)
            _activityid = value
        End Set
    End Property
    Public Property TEHours() As Decimal
        Get
            Return _tehours
        End Get
        Set(ByVal value As Decimal)
            _tehours = value
        End Set
    End Property
    Public Property TEDate() As Date
        Get
            Return _tedate
        End Get
        Set(ByVal value As Date)
            _tedate = value
        End Set
    End Property

    Public Property TEDescription() As String
        Get
            Return _tedescription
        End Get
        Set(ByVal value As String)
            _tedescription = value
        End Set
    End Property
    Public Property ToBeDeleted() As Boolean
        Get
            Return _tobedeleted
        End Get
        Set(ByVal value As Boolean)
            _tobedeleted = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the SQL text and runs it with GlobalProc.gf_GetDataTableSQL on the given connection.
    ''' The result is capped at GlobalProc.maxNumberOfRecords rows and holds only this employee's
    ''' slips whose slip_type_id is 1 or null. Rows come newest modify_date first. An empty
    ''' pLastUpdated or pWhereClause adds no extra filter.
    ''' </summary>
    Public Shared Function GetTimeEntry(ByVal cnGlobal As SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Try
            Dim strSQL As String
            ' The EmployeeID alias carries clc_user_name and ProjectID carries project_name, while
            ' the raw ids come back as Employee_ID and Project_ID. The LEFT JOINs keep a slip even
            ' when its project, phase, job code, user or task row is missing, with those columns
            ' left null. The CASE picks the first match, so an image containing "incomplete"
            ' yields INCOMPLETE and not COMPLETE. No match gives NULL.
            strSQL = "SELECT TOP " & GlobalProc.maxNumberOfRecords & " time_expense_id AS TEID, clc_user_name AS EmployeeID, time_expense.user_id AS Employee_ID, " & _
                     " time_expense.project_id AS Project_ID, project_name AS ProjectID," & _
                     " time_expense.job_code_id, job_code_name, hours AS TEHours, description AS TEDescription, " & _
                     " slip_date AS TEDate, charge_status_id, TEBillStatus = " & _
                     " CASE WHEN completion_image LIKE '%hold%' THEN 'HOLD' " & _
                     " WHEN completion_image LIKE '%incomplete%' THEN 'INCOMPLETE' " & _
                     " WHEN completion_image LIKE '%complete%' THEN 'COMPLETE' " & _
                     " WHEN completion_image LIKE '%nocharge%' THEN 'NOCHARGE' " & _
                     " WHEN completion_image LIKE '%draft%' THEN 'DRAFT' " & _
                     " WHEN completion_image LIKE '%approved%' THEN 'APPROVED' " & _
                     " WHEN completion_image LIKE '%billed%' THEN 'BILLED' END, " & _
                     " ISNULL(flag_approved, 0) AS ApprovalStatus, notes AS TEMemo, approved_by_id AS ApprovedBy, " & _
                     " time_expense.phase_id, phase_name, time_expense.task_id, task, " & _
                     "ISNULL(flag_slip_approval, 0) AS flag_slip_approval, " & _
                     " ISNULL(flag_slip_approval, 0) AS flag_slip_approval, ISNULL(flag_use_tasks_for_time, 0) AS flag_use_tasks_for_time" & _
                     " FROM time_expense  LEFT JOIN project ON time_expense.project_id = project.project_id" & _
                     " LEFT JOIN project_phase ON time_expense.phase_id = project_phase.project_phase_id" & _
                     " LEFT JOIN project_job_code ON time_expense.job_code_id = project_job_code.project_job_code_id" & _
                     " LEFT JOIN user_table ON time_expense.user_id = user_table.user_id" & _
                     " LEFT JOIN project_task ON time_expense.task_id = project_task.project_task_id" & _
                     " WHERE (time_expense.user_id = '" & Replace(pEmployeeID, "'", "''") & "' AND ISNULL(slip_type_id, 1) = 1) "

            ' Incremental fetch: returns rows modified after the given value plus rows with a null
            ' modify_date, so those rows come back on every call. Single quotes are doubled so the
            ' value stays one string literal.
            If pLastUpdated <> "" Then
                strSQL += "AND " & _
                        " ((time_expense.modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (time_expense.modify_date IS NULL) )"
            End If

            ' The caller's condition is appended unchanged and wrapped in parentheses, so an OR
            ' inside it cannot widen the employee filter. For example, "a=1 OR b=2" becomes "AND
            ' (a=1 OR b=2)".
            If pWhereClause <> "" Then
                strSQL += "AND "
                strSQL += "(" & pWhereClause & ")"
            End If
            ' Every added fragment starts with "AND " after a closing parenthesis, so the pieces
            ' join in any combination.
            strSQL += " ORDER BY time_expense.modify_date DESC;"

            GetTimeEntry = GlobalProc.gf_GetDataTableSQL(strSQL, cnGlobal)
        Catch ex As Exception

            ' Rethrows with the original stack trace, which leaves error handling to the caller.
            Throw

        End Try
    End Function
End Class
