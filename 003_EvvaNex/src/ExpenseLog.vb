''' <summary>
''' Holds one expense slip: the employee, project and expense type, units, date, description and
''' charge amount. GetExpenseLog selects one user's expense slips from time_expense, joining the
''' project, phase, job code, user, task and account code tables. It aliases columns to the property
''' names, can restrict to rows modified after a timestamp, and returns the newest first as a
''' DataTable through GlobalProc.gf_GetDataTableSQL.
''' </summary>
Public Class ExpenseLog

#Region " Global Variables "

    Private _elid As Guid = Guid.Empty
    Private _employeeid As String = String.Empty
    Private _projectid As String = String.Empty
    Private _expid As String = String.Empty
    ''' <summary>
    ''' A new entry counts as one unit until set.
    ''' </summary>
    Private _elunits As Decimal = 1
    Private _eldescription As String = String.Empty
    ''' <summary>
    ''' DateTime.MinValue stands for a date that has not been set.
    ''' </summary>
    Private _eldate As DateTime = DateTime.MinValue
    Private _elchgamt As Decimal

#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
    Public Sub New(ByVal elid As Guid)
        _elid = elid
    End Sub
#End Region

#Region " Public Properties "
    Public Property ELID() As Guid
        Get
            Return _elid
        End Get
        Set(ByVal Value As Guid)
            _elid = Value
        End Set
    End Property
    Public Property EmployeeID() As String
        Get
            Return _employeeid
        End Get
        Set(ByVal Value As String)
            _employeeid = Value
        End Set
    End Property
    Public Property ProjectID() As String
        Get
            Return _projectid
        End Get
        Set(ByVal Value As String)
            _projectid = Value
        End Set
    End Property
    Public Property ExpID() As String
        Get
            Return _expid
        End Get
        Set(ByVal Value As String)
            _expid = Value
        End Set
    End Property
    Public Property ELUnits() As Decimal
        Get
            Return _elunits
        End Get
        Set(ByVal Value As Decimal)
            _elunits = Value
        End Set
    End Property
    Public Property ELDate() As DateTime
        Get
            Return _eldate
        End Get
        Set(ByVal Value As DateTime)
            _eldate = Value
        End Set
    End Property
    Public Property ELDescription() As String
        Get
            Return _eldescription
        End Get
        Set(ByVal Value As String)
            _eldescription = Value
        End Set
    End Property
    Public Property ELChgAmt() As Decimal
        Get
            Return _elchgamt
        End Get
        Set(ByVal Value As Decimal)
            _elchgamt = Value
        End Set
    End Property


#End Region

#Region " Public Methods "

    Public Shared Function GetExpenseLog(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Dim SQL As String
        Dim dt As DataTable
        Dim IsLastUpdateColumnExists As Boolean = True
        Try

            ' Aliases match the property names, but EmployeeID carries clc_user_name and ProjectID
            ' the project name, while the ids are in Employee_ID and Project_ID. Ext is hours
            ' times bill rate, so 2 × 50 gives 100. ELChgAmt is total_with_tax until invoice_id is
            ' set, then invoiced_amount, with NULL read as 0. ELBilled takes the first matching
            ' word in completion_image, so 'incomplete' is tested before 'complete', which would
            ' also match it; no match gives NULL. Only slip type 2 passes, and a NULL type counts
            ' as 1.
            SQL = "SELECT TOP " & GlobalProc.maxNumberOfRecords & " time_expense_id AS ELID, clc_user_name AS EmployeeID, time_expense.user_id AS Employee_ID,  time_expense.project_id AS Project_ID, project_name AS ProjectID, time_expense.job_code_id, job_code_name, time_expense.account_code_id, " &
            " name AS ExpID, hours AS ELUnits, time_expense.cost_rate, time_expense.hours, time_expense.bill_rate, time_expense.hours * time_expense.bill_rate AS Ext, description AS ELDescription, " &
            " slip_date AS ELDate, charge_status_id, " &
            "CASE WHEN invoice_id IS NULL THEN ISNULL(total_with_tax, 0) ELSE " &
            " ISNULL(invoiced_amount, 0) END AS ELChgAmt, markup AS ELMarkup, flag_receipt AS HasLinkedFiles, ELBilled = " &
            " CASE " &
            "WHEN completion_image LIKE '%hold%' THEN 'HOLD' " &
            " WHEN completion_image LIKE '%incomplete%' THEN 'INCOMPLETE' " &
            " WHEN completion_image LIKE '%complete%' THEN 'COMPLETE' " &
            " WHEN completion_image LIKE '%nocharge%' THEN 'NOCHARGE' " &
            " WHEN completion_image LIKE '%draft%' THEN 'DRAFT' " &
            " WHEN completion_image LIKE '%approved%' THEN 'APPROVED' " &
            " WHEN completion_image LIKE '%billed%' THEN 'BILLED' END, " &
            " ISNULL(flag_approved, 0) AS ApprovalStatus, notes AS ELMemo, approved_by_id AS ApprovedBy, ISNULL(flag_employee_reimbursable, 0) AS Reimbursable, ISNULL(flag_reimbursable, 0) AS CReimbursable, time_expense.phase_id, phase_name, time_expense.task_id, task, " &
            "ISNULL(flag_slip_approval, 0) AS flag_slip_approval, " &
            " ISNULL(flag_slip_approval, 0) AS flag_slip_approval, ISNULL(flag_use_tasks_for_time, 0) AS flag_use_tasks_for_time" &
            " FROM time_expense " &
            " LEFT JOIN project ON time_expense.project_id = project.project_id" &
            " LEFT JOIN project_phase ON time_expense.phase_id = project_phase.project_phase_id" &
            " LEFT JOIN project_job_code ON time_expense.job_code_id = project_job_code.project_job_code_id" &
            " LEFT JOIN user_table ON time_expense.user_id = user_table.user_id" &
            " LEFT JOIN project_task ON time_expense.task_id = project_task.project_task_id" &
            " LEFT JOIN account_code ON time_expense.account_code_id = account_code.account_code_id" &
            " WHERE (time_expense.user_id = '" & Replace(pEmployeeID, "'", "''") & "' AND ISNULL(slip_type_id, 1) = 2) "


            'Add filters
            'LastUpdated
            If pLastUpdated <> "" Then
                ' The WHERE clause above ends in a space, and this text depends on it because it
                ' starts with AND. Quotes are doubled, and rows with a NULL modify_date always
                ' pass.
                SQL = SQL & "AND ( (time_expense.modifY_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (time_expense.modify_date IS NULL) )"
            End If

            'Where Clause
            If pWhereClause <> "" Then
                SQL = SQL & "AND "
                SQL = SQL & "(" & pWhereClause & ")"
            End If

            ' Newest changes come first. SQL Server sorts NULL lowest, so slips never modified
            ' come last and are the first dropped when TOP cuts the set. LEFT JOINs keep slips
            ' that lack a project, phase or task, with those columns NULL.
            SQL = SQL & " ORDER BY time_expense.modify_date DESC;"

            dt = GlobalProc.gf_GetDataTableSQL(SQL, cnGlobal)

        Catch ex As Exception

            Throw

        End Try

        Return dt

    End Function


#End Region

End Class
