' Saves one time slip or expense slip to the time_expense table, deletes one, and keeps the owning
' phase's hour and expense totals in step. A caller sets the ID, hours, date, rate and charge
' properties, then calls CreateUpdateTimeExpense or DeleteTE. CreateUpdateTimeExpense builds one
' parameterized INSERT or UPDATE. It fills the display columns from lookup queries on the same
' connection, derives the totals from hours times bill rate, and picks a completion image that
' encodes the slip's status. When no rate is supplied, gf_GetBillRate walks a chain of rate
' sources; on updates, SetTotals reapplies the tax settings stored on the row. Both public entry
' points finish by calling gf_SetPhaseActualHours, which recomputes the phase's summed columns on
' a separate connection.
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Web
Imports System.IO


Public Class Time_Expense

#Region " Variables "

    Private _connectionString As String
    ''' <summary>
    ''' Fixed at construction, this flag switches every step between expense behaviour (slip_type_id
    ''' 2, account code, reimbursable flags) and time behaviour (slip_type_id 1, employee cost
    ''' rate).
    ''' </summary>
    Private _isExpSlip As Boolean
    Private _taskrequired As String
    Private _approvalrequired As String
    Private _teid As Guid
    Private _emp_id As Guid
    Private _proj_id As Guid
    Private _jobcode_id As Guid
    Private _phase_id As Guid
    Private _task_id As Guid
    ''' <summary>
    ''' Backs TEHours, so the Decimal value is kept as text and converted on each read and write.
    ''' </summary>
    Private _hours As String
    Private _desc As String
    Private _date As String
    ''' <summary>
    ''' Nothing means "not supplied": CreateUpdateTimeExpense then resolves the rate through
    ''' gf_GetBillRate and stores the result back here.
    ''' </summary>
    Private _billrate As Decimal?
    Private _acodeid As Guid
    Private _note As String
    ''' <summary>
    ''' Written to flag_employee_reimbursable only for expense slips; time slips write null there on
    ''' both insert and update.
    ''' </summary>
    Private _empreim As Integer
    ''' <summary>
    ''' Written to flag_reimbursable only for expense slips; time slips write null there.
    ''' </summary>
    Private _clientreim As Integer
    ''' <summary>
    ''' Set only by DeleteTE, which describes the outcome of the last delete attempt.
    ''' </summary>
    Private _ReturnMessage As String
    ''' <summary>
    ''' Becomes charge_status_id. The value 0 selects the no-charge image, and -1, or 0 on a slip
    ''' already on hold, selects the hold image.
    ''' </summary>
    Private _techarge As Integer?
    ''' <summary>
    ''' Joined to ELReceipt by plain string concatenation in DeleteELReceipt, so it must already end
    ''' with a directory separator.
    ''' </summary>
    Private _receiptuploadpath As String
    Private _elreceipt As String

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Initializes a new instance of the <see cref="Time_Expense" /> class.
    ''' </summary>
    ''' <param name="connectionString">The connection string.</param>
    ''' <param name="isExpSlip">if set to <c>true</c> [is exp slip].</param>
    Public Sub New(connectionString As String, isExpSlip As Boolean)
        _connectionString = connectionString
        _isExpSlip = isExpSlip
        ' The default charge status of 1 gives new slips charge_status_id 1 and the complete
        ' image. It also means the stored status is looked up on update only when a caller
        ' explicitly sets TECharge to Nothing.
        TECharge = 1
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Gets or sets the Time Expense records ID.
    ''' </summary>
    ''' <value>The Time Expense records id.</value>
    Public Property TEID() As Guid
        Get
            Return _teid
        End Get
        Set(value As Guid)
            _teid = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Employee's ID.
    ''' </summary>
    ''' <value>The employee's ID.</value>
    Public Property Employee_ID() As Guid
        Get
            Return _emp_id
        End Get
        Set(value As Guid)
            _emp_id = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Project's ID.
    ''' </summary>
    ''' <value>The project's ID.</value>
    Public Property Project_ID() As Guid
        Get
            Return _proj_id
        End Get
        Set(value As Guid)
            _proj_id = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID of the job code on the project.
    ''' </summary>
    ''' <value>The project's job code's ID.</value>
    Public Property ProjectJobCode_ID() As Guid
        Get
            Return _jobcode_id
        End Get
        Set(value As Guid)
            _jobcode_id = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID of the phase on the project.
    ''' </summary>
    ''' <value>The project's phase's ID.</value>
    Public Property Phase_ID() As Guid
        Get
            Return _phase_id
        End Get
        Set(value As Guid)
            _phase_id = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID of the task on the project.
    ''' </summary>
    ''' <value>The project's task's ID.</value>
    Public Property Task_ID() As Guid
        Get
            Return _task_id
        End Get
        Set(value As Guid)
            _task_id = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of hours expended.
    ''' </summary>
    ''' <value>The number of hours.</value>
    Public Property TEHours() As Decimal
        Get
            Return _hours
        End Get
        Set(value As Decimal)
            _hours = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description of the task performed.
    ''' </summary>
    ''' <value>The description of the task performed.</value>
    Public Property TEDescription() As String
        Get
            Return _desc
        End Get
        Set(value As String)
            _desc = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date the task was performed.
    ''' </summary>
    ''' <value>The date the task was performed.</value>
    Public Property TEDate() As Date
        Get
            Return _date
        End Get
        Set(value As Date)
            _date = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the bill rate.
    ''' </summary>
    ''' <value>The bill rate.</value>
    Public Property TEBillRate() As Decimal?
        Get
            Return _billrate
        End Get
        Set(value As Decimal?)
            _billrate = value
        End Set
    End Property

    ''' <summary>
    ''' For expense slips this selects the cost rate, the default amount used as a bill rate, and
    ''' the clc_slip_code name. Guid.Empty on an expense slip marks it incomplete.
    ''' </summary>
    Public Property account_code_id() As Guid
        Get
            Return _acodeid
        End Get
        Set(value As Guid)
            _acodeid = value
        End Set
    End Property

    ''' <summary>
    ''' Saved to the notes column on both insert and update.
    ''' </summary>
    Public Property note() As String
        Get
            Return _note
        End Get
        Set(value As String)
            _note = value
        End Set
    End Property

    Public Property EmpReimbursable() As Integer
        Get
            Return _empreim
        End Get
        Set(value As Integer)
            _empreim = value
        End Set
    End Property

    Public Property ClientReimbursable() As Integer
        Get
            Return _clientreim
        End Get
        Set(value As Integer)
            _clientreim = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the message from the last DeleteTE call; CreateUpdateTimeExpense reports through its
    ''' return value and slipStatus instead.
    ''' </summary>
    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _ReturnMessage
        End Get
    End Property

    ''' <summary>
    ''' Nullable so that an update can set it to Nothing and make CreateUpdateTimeExpense read the
    ''' stored charge_status_id.
    ''' </summary>
    Public Property TECharge() As Integer?
        Get
            Return _techarge
        End Get
        Set(value As Integer?)
            _techarge = value
        End Set
    End Property

    Public Property ReceiptUploadPath() As String
        Get
            Return _receiptuploadpath
        End Get
        Set(value As String)
            _receiptuploadpath = value
        End Set
    End Property
    ''' <summary>
    ''' DeleteTE overwrites this with the row's clc_display_receipt_attached value before deciding
    ''' whether to delete the receipt file.
    ''' </summary>
    Public Property ELReceipt() As String
        Get
            Return _elreceipt
        End Get
        Set(value As String)
            _elreceipt = value
        End Set
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates or Updates a Time slip or Expenses slip in AO
    ''' </summary>
    ''' <returns>Returns 1 in case of success and 0 in case of Failure</returns>
    Public Function CreateUpdateTimeExpense(ByVal pIsUpdate As Boolean, Optional ByRef slipStatus As String = "") As Int16

        ' Returns 1 after the command runs and 0 if any step throws. The Finally block runs in
        ' both cases, so the phase totals are recomputed even when the save fails.
        Dim objSecurity As New Security(_connectionString, Employee_ID)
        Dim pCmd As New SqlCommand
        Dim dt As New DataTable
        Dim conn2 As New SqlConnection(_connectionString)
        Dim dtProject As New DataTable
        ' Set when an employee, project, phase or job code ID is missing, hours or rate is zero,
        ' or an expense slip lacks an account code. It forces the incomplete image whatever the
        ' other state is.
        Dim slipIncomplete As Boolean

        ' On update, this receives the phase the row held before the save, so Finally can also
        ' recompute the phase the slip was moved away from.
        Dim fromPhaseId As Guid
        Dim toPhaseId As Guid
        Try
            ' The UPDATE leaves out creation-only columns (creator, user, slip type, role, rate
            ' type, taxes, cost rate, receipt fields), so those keep their stored values. Their
            ' parameters are added only on the insert path.
            If pIsUpdate Then
                pCmd.CommandText = "UPDATE time_expense " & _
                                    "SET  modified_by_id=@modified_by_id, phase_id=@phase_id, slip_date=@slip_date, " & _
                                    "hours=@hours, bill_rate=@bill_rate, " & _
                                    " description=@description, " & _
                                    "notes=@notes, " & _
                                    "flag_reimbursable=@flag_reimbursable, flag_employee_reimbursable=@flag_employee_reimbursable, " & _
                                    "task_id=@task_id, project_id=@project_id, job_code_id=@job_code_id, " & _
                                    "modify_date=@modify_date, " & _
                                    "completion_image=@completion_image, " & _
                                    "total=@total, total_with_tax=@total_with_tax, account_code_id=@account_code_id, " & _
                                    "charge_status_id=@charge_status_id, " & _
                                    " clc_project_name=@clc_project_name, clc_project_number=@clc_project_number, clc_total=@clc_total," & _
                                    " clc_slip_code=@clc_slip_code, clc_time_hours=@clc_time_hours, clc_time_total=@clc_time_total, clc_exp_total=@clc_exp_total," & _
                                    " clc_display_phasename=@clc_display_phasename, " & _
                                    " clc_display_jobcodename=@clc_display_jobcodename, clc_display_taskname=@clc_display_taskname " & _
                                    " WHERE time_expense_id = @time_expense_id"
            Else
                pCmd.CommandText = "INSERT INTO time_expense " & _
                 "( time_expense_id, ol_client_id, modified_by_id, created_by_id, " & _
                 "user_id, phase_id, slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
                 " charge_status_id, description, notes, tax1, tax2, " & _
                 "flag_markup, flag_reimbursable, flag_employee_reimbursable, task_id, project_id, " & _
                 "job_code_id, create_date, modify_date, completion_image, bill_rate, " & _
                 "total, total_with_tax, account_code_id, cost_rate, " & _
                 " clc_project_name, clc_project_number, clc_project_requires_approval, " & _
                 "clc_total, clc_slip_code, " & _
                 "flag_tax1, flag_tax2, clc_time_hours, clc_time_total, clc_exp_total, " & _
                 "clc_display_phasename, clc_display_jobcodename, clc_display_taskname, tax_method, " & _
                 "clc_display_user_name, flag_receipt, document_id, " & _
                 "clc_display_receipt_attached, flag_employee_paid_out, employee_role) " & _
                 "VALUES ( @time_expense_id, @ol_client_id, @modified_by_id, @created_by_id, " & _
                 "@user_id, @phase_id, @slip_date, @slip_type_id, @role_id, @hours, @rate_type_id, " & _
                 " @charge_status_id, @description, @notes, @tax1, @tax2, " & _
                 " @flag_markup, @flag_reimbursable, @flag_employee_reimbursable, @task_id, @project_id, " & _
                 "@job_code_id, @create_date, @modify_date, @completion_image, @bill_rate, " & _
                 "@total, @total_with_tax, @account_code_id, @cost_rate, @clc_project_name, @clc_project_number, @clc_project_requires_approval, " & _
                  "@clc_total, @clc_slip_code, @flag_tax1, @flag_tax2, @clc_time_hours, @clc_time_total, @clc_exp_total, @clc_display_phasename, @clc_display_jobcodename, " & _
                 "@clc_display_taskname, @tax_method, @clc_display_user_name, @flag_receipt, " & _
                 "@document_id, @clc_display_receipt_attached, @flag_employee_paid_out, @employee_role)"
            End If

            ' The caller must set TEID in both modes: it is the new row's key on insert and
            ' selects the row on update. No ID is generated here.
            pCmd.Parameters.Add("@time_expense_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@time_expense_id").Value = TEID

            If Not pIsUpdate Then
                ' A placeholder that is overwritten with TECharge further down the insert path.
                ' Update adds @charge_status_id later, so each path adds it exactly once.
                pCmd.Parameters.Add("@charge_status_id", SqlDbType.Int)
                pCmd.Parameters("@charge_status_id").Value = 1
            End If

            If Not pIsUpdate Then
                ' New slips start with no document or receipt attached; DeleteTE later reads
                ' clc_display_receipt_attached to find a receipt file.
                pCmd.Parameters.Add("@document_id", SqlDbType.UniqueIdentifier)
                pCmd.Parameters("@document_id").Value = DBNull.Value

                pCmd.Parameters.Add("@flag_receipt", SqlDbType.Int)
                pCmd.Parameters("@flag_receipt").Value = DBNull.Value

                pCmd.Parameters.Add("@clc_display_receipt_attached", SqlDbType.NVarChar)
                pCmd.Parameters("@clc_display_receipt_attached").Value = DBNull.Value

                pCmd.Parameters.Add("@ol_client_id", SqlDbType.Int)
                pCmd.Parameters("@ol_client_id").Value = 1

                pCmd.Parameters.Add("@slip_type_id", SqlDbType.Int)
                ' Type 1 is a time slip and type 2 an expense slip; gf_SetPhaseActualHours sums by
                ' these same values.
                pCmd.Parameters("@slip_type_id").Value = If(_isExpSlip = False, 1, 2)

                pCmd.Parameters.Add("@create_date", SqlDbType.DateTime)

                ' create_date keeps only the date, while modify_date stores the full current
                ' timestamp.
                pCmd.Parameters("@create_date").Value = Now.Date

                pCmd.Parameters.Add("@created_by_id", SqlDbType.UniqueIdentifier)
                pCmd.Parameters("@created_by_id").Value = Employee_ID

                pCmd.Parameters.Add("@user_id", SqlDbType.UniqueIdentifier)
                ' user_id becomes null when no employee is set, whereas created_by_id and
                ' modified_by_id still receive Guid.Empty.
                pCmd.Parameters("@user_id").Value = If(Not Employee_ID = Guid.Empty, Employee_ID, DBNull.Value)

                ' Fetches the employee's membership on the project to copy its role onto the new
                ' slip; without a membership row, both role columns stay null.
                Dim query As String = "SELECT role_id, member_role FROM project_member " & _
                                      "WHERE user_id = '" & Employee_ID.ToString() & "' " & _
                                      "AND project_id = '" & Project_ID.ToString() & "'"
                dtProject = gf_GetDataTable(query, conn2)

                pCmd.Parameters.Add("@role_id", SqlDbType.UniqueIdentifier)
                pCmd.Parameters("@role_id").Value = DBNull.Value

                pCmd.Parameters.Add("@employee_role", SqlDbType.NVarChar)
                pCmd.Parameters("@employee_role").Value = DBNull.Value

                If (Not dtProject Is Nothing AndAlso dtProject.Rows.Count > 0) Then
                    ' An empty role_id text, which a database null produces, is stored as null
                    ' instead of being passed to Guid.Parse.
                    pCmd.Parameters("@role_id").Value = If(dtProject.Rows(0)("role_id").ToString = "", DBNull.Value, Guid.Parse(dtProject.Rows(0)("role_id").ToString))
                    pCmd.Parameters("@employee_role").Value = dtProject.Rows(0)("member_role").ToString()
                End If

                pCmd.Parameters.Add("@rate_type_id", SqlDbType.Int)
                pCmd.Parameters("@rate_type_id").Value = 1

                ' Replaces the placeholder with the caller's charge status, which is 1 unless the
                ' caller changed it.
                pCmd.Parameters("@charge_status_id").Value = TECharge
                pCmd.Parameters.Add("@tax1", SqlDbType.Float)
                pCmd.Parameters("@tax1").Value = 0
                pCmd.Parameters.Add("@tax2", SqlDbType.Float)
                pCmd.Parameters("@tax2").Value = 0
                pCmd.Parameters.Add("@flag_markup", SqlDbType.Int)
                pCmd.Parameters("@flag_markup").Value = DBNull.Value
                pCmd.Parameters.Add("@flag_employee_paid_out", SqlDbType.Int)
                pCmd.Parameters("@flag_employee_paid_out").Value = 0
                pCmd.Parameters.Add("@flag_tax1", SqlDbType.Int)
                pCmd.Parameters("@flag_tax1").Value = 0
                pCmd.Parameters.Add("@flag_tax2", SqlDbType.Int)
                pCmd.Parameters("@flag_tax2").Value = 0
                pCmd.Parameters.Add("@tax_method", SqlDbType.NVarChar)
                pCmd.Parameters("@tax_method").Value = "no_tax"

                ' The employee's logon name is copied into clc_display_user_name; it stays null
                ' when there is no employee.
                Dim varResult As Object = DBNull.Value

                If Not Employee_ID = Guid.Empty Then
                    varResult = gf_ExecuteQueryScalar("SELECT user_logon FROM user_table WHERE user_id = '" & Employee_ID.ToString() & "'", conn2)
                End If

                pCmd.Parameters.Add("@clc_display_user_name", SqlDbType.NVarChar)
                pCmd.Parameters("@clc_display_user_name").Value = varResult

                ' Expense slips invert the time-slip defaults: markup becomes 0 and the
                ' employee-paid-out flag becomes null.
                If (_isExpSlip = True) Then
                    pCmd.Parameters("@flag_markup").Value = 0
                    pCmd.Parameters("@flag_employee_paid_out").Value = DBNull.Value
                End If
                pCmd.Parameters.Add("@clc_project_requires_approval", SqlDbType.Int)
                pCmd.Parameters("@clc_project_requires_approval").Value = DBNull.Value
                ' The cost rate comes from the account code's cost_rate for expense slips (0
                ' without an account code) and from the employee's User_Hr cost rate for time
                ' slips.
                If _isExpSlip Then
                    If account_code_id = Guid.Empty Then
                        varResult = 0
                    Else
                        varResult = gf_ExecuteQueryScalar("SELECT isnull(cost_rate,0) as cost_rate From account_code WHERE account_code_id = '" & account_code_id.ToString() & "'", conn2)
                    End If
                Else
                    varResult = gf_ExecuteQueryScalar("SELECT isnull(Cost_rate,0) FROM User_Hr WHERE User_ID='" & Employee_ID.ToString() & "'", conn2)
                End If

                ' Leaves varResult holding a Decimal: the parsed cost rate, or 0 when the text
                ' does not parse. Math.Round then keeps three places, so 12.34567 is stored as
                ' 12.346.
                Decimal.TryParse(varResult.ToString(), varResult)

                pCmd.Parameters.Add("@cost_rate", SqlDbType.Float)

                pCmd.Parameters("@cost_rate").Value = Math.Round(varResult, 3)

            End If
            ' These four parameters apply to both insert and update. They start null and are
            ' filled only for expense slips, so saving a time slip writes null to all of them.
            pCmd.Parameters.Add("@flag_reimbursable", SqlDbType.Int)
            pCmd.Parameters("@flag_reimbursable").Value = DBNull.Value
            pCmd.Parameters.Add("@flag_employee_reimbursable", SqlDbType.Int)
            pCmd.Parameters("@flag_employee_reimbursable").Value = DBNull.Value
            pCmd.Parameters.Add("@account_code_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@account_code_id").Value = DBNull.Value
            pCmd.Parameters.Add("@clc_slip_code", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_slip_code").Value = DBNull.Value

            If _isExpSlip Then
                pCmd.Parameters("@flag_reimbursable").Value = ClientReimbursable
                pCmd.Parameters("@flag_employee_reimbursable").Value = EmpReimbursable
                pCmd.Parameters("@account_code_id").Value = If(Not account_code_id = Guid.Empty, account_code_id, DBNull.Value)
                Dim varResult As Object
                If account_code_id = Guid.Empty Then
                    ' With no account code, clc_slip_code becomes an empty string rather than
                    ' null.
                    varResult = String.Empty
                Else
                    varResult = gf_ExecuteQueryScalar("SELECT name FROM account_code WHERE account_code_id = '" & account_code_id.ToString() & "'", conn2)
                End If
                pCmd.Parameters("@clc_slip_code").Value = varResult
            End If

            ' The three per-type totals start null and only the one matching the slip type is
            ' filled later. Each save therefore writes null to the other type's columns.
            pCmd.Parameters.Add("@clc_exp_total", SqlDbType.Float)
            pCmd.Parameters("@clc_exp_total").Value = DBNull.Value

            pCmd.Parameters.Add("@clc_time_hours", SqlDbType.Float)
            pCmd.Parameters("@clc_time_hours").Value = DBNull.Value

            pCmd.Parameters.Add("@clc_time_total", SqlDbType.Float)
            pCmd.Parameters("@clc_time_total").Value = DBNull.Value

            pCmd.Parameters.Add("@project_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@project_id").Value = If(Not Project_ID = Guid.Empty, Project_ID, DBNull.Value)


            pCmd.Parameters.Add("@clc_project_name", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_project_name").Value = DBNull.Value

            pCmd.Parameters.Add("@clc_project_number", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_project_number").Value = DBNull.Value

            ' Copies the project's name and number into the display columns; if the project row is
            ' not found, both stay null.
            Dim strQuery As String = "SELECT project_name, project_number FROM project WHERE project_id = '" & Project_ID.ToString() & "'"
            dtProject = gf_GetDataTable(strQuery, conn2)

            If (Not dtProject Is Nothing AndAlso dtProject.Rows.Count > 0) Then
                pCmd.Parameters("@clc_project_name").Value = dtProject.Rows(0)("project_name").ToString()
                pCmd.Parameters("@clc_project_number").Value = dtProject.Rows(0)("project_number").ToString()
            End If

            pCmd.Parameters.Add("@slip_date", SqlDbType.DateTime)

            pCmd.Parameters("@slip_date").Value = TEDate

            pCmd.Parameters.Add("@modified_by_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@modified_by_id").Value = Employee_ID
            pCmd.Parameters.Add("@phase_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@phase_id").Value = If(Not Phase_ID = Guid.Empty, Phase_ID, DBNull.Value)

            ' Each display name mirrors its ID: null when the ID is Guid.Empty, otherwise the name
            ' looked up for that ID.
            Dim varPhaseResult As Object = DBNull.Value
            If Not Phase_ID = Guid.Empty Then
                varPhaseResult = gf_ExecuteQueryScalar("SELECT phase_name FROM project_phase WHERE project_phase_id = '" & Phase_ID.ToString() & "'", conn2)
            End If

            pCmd.Parameters.Add("@clc_display_phasename", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_display_phasename").Value = varPhaseResult

            pCmd.Parameters.Add("@job_code_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@job_code_id").Value = If(Not ProjectJobCode_ID = Guid.Empty, ProjectJobCode_ID, DBNull.Value)

            Dim varJobCodeResult As Object = DBNull.Value
            If Not ProjectJobCode_ID = Guid.Empty Then
                varJobCodeResult = gf_ExecuteQueryScalar("SELECT job_code_name FROM project_job_code WHERE project_job_code_id = '" & ProjectJobCode_ID.ToString() & "'", conn2)
            End If

            pCmd.Parameters.Add("@clc_display_jobcodename", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_display_jobcodename").Value = varJobCodeResult

            pCmd.Parameters.Add("@task_id", SqlDbType.UniqueIdentifier)
            pCmd.Parameters("@task_id").Value = If(Not Task_ID = Guid.Empty, Task_ID, DBNull.Value)

            Dim varTaskResult As Object = DBNull.Value
            If Not Task_ID = Guid.Empty Then
                varTaskResult = gf_ExecuteQueryScalar("SELECT task FROM project_task WHERE project_task_id = '" & Task_ID.ToString() & "'", conn2)
            End If

            pCmd.Parameters.Add("@clc_display_taskname", SqlDbType.NVarChar)
            pCmd.Parameters("@clc_display_taskname").Value = varTaskResult

            Dim varThisResult As Object = DBNull.Value

            pCmd.Parameters.Add("@hours", SqlDbType.Float)
            ' Hours are stored to two places, but the totals below multiply the unrounded TEHours.
            pCmd.Parameters("@hours").Value = Math.Round(TEHours, 2)

            pCmd.Parameters.Add("@description", SqlDbType.NText)
            pCmd.Parameters("@description").Value = TEDescription

            pCmd.Parameters.Add("@notes", SqlDbType.NVarChar)
            pCmd.Parameters("@notes").Value = note

            ' The resolved rate is written back to TEBillRate, so the zero-rate check further down
            ' sees the rate actually stored.
            If Not TEBillRate.HasValue Then
                TEBillRate = gf_GetBillRate(pIsUpdate, _isExpSlip)
            End If

            pCmd.Parameters.Add("@bill_rate", SqlDbType.Float)
            pCmd.Parameters("@bill_rate").Value = Math.Round(TEBillRate.Value, 3)

            pCmd.Parameters.Add("@total", SqlDbType.Float)
            ' Total is hours times rate to three places. For example, 7.5 hours at 120.125 gives
            ' 900.9375, which Math.Round's default half-to-even rounding turns into 900.938. On
            ' insert, total_with_tax gets the same value because both taxes are 0.
            pCmd.Parameters("@total").Value = Math.Round(TEHours * TEBillRate.Value, 3)

            pCmd.Parameters.Add("@clc_total", SqlDbType.Float)
            pCmd.Parameters("@clc_total").Value = Math.Round(TEHours * TEBillRate.Value, 3)

            pCmd.Parameters.Add("@total_with_tax", SqlDbType.Float)
            pCmd.Parameters("@total_with_tax").Value = Math.Round((TEHours) * (TEBillRate.Value), 3)
            If _isExpSlip Then
                ' Expense slips copy the total into clc_exp_total. Time slips copy rounded hours
                ' and the total into the time columns.
                pCmd.Parameters("@clc_exp_total").Value = pCmd.Parameters("@total").Value
            Else
                pCmd.Parameters("@clc_time_hours").Value = pCmd.Parameters("@hours").Value
                pCmd.Parameters("@clc_time_total").Value = pCmd.Parameters("@total").Value
            End If

            pCmd.Parameters.Add("@modify_date", SqlDbType.DateTime)
            pCmd.Parameters("@modify_date").Value = Now()

            If pIsUpdate Then
                ' On update, SetTotals recomputes total and total_with_tax from the row's stored
                ' rate type and taxes, and the per-type total columns are then re-synced to that
                ' result.
                SetTotals(pCmd, conn2)
                pCmd.Parameters("@clc_total").Value = pCmd.Parameters("@total").Value
                If _isExpSlip Then
                    pCmd.Parameters("@clc_exp_total").Value = pCmd.Parameters("@total").Value
                Else
                    pCmd.Parameters("@clc_time_total").Value = pCmd.Parameters("@total").Value
                End If
                If Not TECharge.HasValue Then
                    ' Runs only when a caller cleared TECharge; ISNULL makes a stored null read as
                    ' status 1.
                    TECharge = Integer.Parse(gf_ExecuteQueryScalar("SELECT ISNULL(charge_status_id, 1) FROM time_expense WHERE time_expense_id = '" & TEID.ToString() & "'", conn2))
                End If
            End If

            ' A slip missing any of the four key IDs is only flagged incomplete. When all four are
            ' present, the project must exist, or the Throw sends control to Catch and the method
            ' returns 0 without saving.
            If Employee_ID = Guid.Empty OrElse Project_ID = Guid.Empty OrElse Phase_ID = Guid.Empty OrElse ProjectJobCode_ID = Guid.Empty Then

                slipIncomplete = True
            Else
                dtProject = gf_GetDataTable("select ISNULL(flag_use_tasks_for_time, 0) AS flag_use_tasks_for_time, isnull(flag_slip_approval,0) as flag_slip_approval, project_Name,Project_Number from project where project_id='" & Project_ID.ToString() & "'", conn2)
                If dtProject Is Nothing OrElse dtProject.Rows.Count = 0 Then
                    Throw New Exception()
                End If
            End If

            If TEHours = 0 Then
                slipIncomplete = True
            End If

            ' A resolved rate of zero marks the slip incomplete, even though the row is still
            ' saved.
            If TEBillRate = 0 Then
                slipIncomplete = True
            End If

            If _isExpSlip AndAlso account_code_id = Guid.Empty Then
                slipIncomplete = True
            End If

            ' On update this is the row's current image, and it decides whether the status is
            ' recomputed or carried over.
            Dim oldCompletionsImage As String = gf_ExecuteQueryScalar("SELECT completion_image FROM time_expense WHERE time_expense_id = '" & TEID.ToString() & "'", conn2)

            Dim varChargeHold As Object
            varChargeHold = gf_ExecuteQueryScalar("SELECT ISNULL(charge_status_id, 1) FROM time_expense WHERE time_expense_id = '" & TEID.ToString() & "'", conn2)
            ' A slip stored with status -1 stays on hold when the caller passes 0 or -1. TECharge
            ' is forced to -1, and the old image is replaced with the hold image so the update
            ' branch below keeps it.
            If varChargeHold = "-1" And (TECharge = 0 Or TECharge = -1) Then
                TECharge = -1
                oldCompletionsImage = "../AO_Images/slip_hold.png"
            End If

            ' Image choice: incomplete overrides everything. On insert, TECharge 0 gives nocharge
            ' and anything else gives complete. On update, an empty old image gives complete, and
            ' other images follow the rules below.
            If slipIncomplete Then

                pCmd.Parameters.Add("@completion_image", SqlDbType.NVarChar)
                pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_incomplete.png"
            Else

                If (pIsUpdate = False) Then

                    pCmd.Parameters.Add("@completion_image", SqlDbType.NVarChar)
                    pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_complete.png"

                    If (TECharge = 0) Then
                        pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_nocharge.png"
                    End If

                Else

                    If (oldCompletionsImage = "") Then

                        pCmd.Parameters.Add("@completion_image", SqlDbType.NVarChar)
                        pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_complete.png"

                    Else

                        pCmd.Parameters.Add("@completion_image", SqlDbType.NVarChar)

                        ' Only images in the incomplete, complete, no-charge or hold states are
                        ' recomputed from TECharge. For example, an old complete image with
                        ' TECharge 0 becomes no-charge.
                        If (oldCompletionsImage.Contains("incomplete") Or oldCompletionsImage.Contains("slip_complete") Or oldCompletionsImage.Contains("slip_nocharge") Or oldCompletionsImage.Contains("hold")) Then

                            If (TECharge = 0 Or TECharge = -1) Then

                                If (oldCompletionsImage.Contains("hold")) Then
                                    pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_hold.png"
                                Else
                                    pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_nocharge.png"
                                End If


                            Else

                                pCmd.Parameters("@completion_image").Value = "../AO_Images/slip_complete.png"
                            End If

                        Else

                            ' Any other stored image, such as draft, billed or approved, is kept
                            ' unchanged.
                            pCmd.Parameters("@completion_image").Value = oldCompletionsImage
                        End If
                    End If
                End If

            End If

            If pIsUpdate Then
                ' Reads the phase stored before this update so the Finally block can recompute it
                ' if the slip changed phase.
                Dim varFromPhaseId As Object = gf_ExecuteQueryScalar("SELECT phase_id FROM time_expense WHERE time_expense_id = '" & TEID.ToString() & "'", conn2)
                Guid.TryParse(varFromPhaseId, fromPhaseId)
                If oldCompletionsImage.Contains("incomplete") Then
                    Dim varchargeStatus As Object
                    varchargeStatus = gf_ExecuteQueryScalar("SELECT ISNULL(charge_status_id, 1) FROM time_expense WHERE time_expense_id = '" & TEID.ToString() & "'", conn2)
                    pCmd.Parameters.Add("@charge_status_id", SqlDbType.Int)
                    ' Both branches bind the same TECharge value; this is where the update path
                    ' adds @charge_status_id.
                    pCmd.Parameters("@charge_status_id").Value = TECharge
                Else
                    pCmd.Parameters.Add("@charge_status_id", SqlDbType.Int)
                    pCmd.Parameters("@charge_status_id").Value = TECharge
                End If

            End If

            pCmd.Connection = conn2
            pCmd.ExecuteNonQuery()

            ' The stored image path is mapped to a status word, and an unmatched path is returned
            ' as is. Incomplete is tested before complete because "incomplete" also contains
            ' "complete".
            slipStatus = pCmd.Parameters("@completion_image").Value
            If (slipStatus.Contains("incomplete")) Then
                slipStatus = "INCOMPLETE"
            ElseIf (slipStatus.Contains("hold")) Then

                slipStatus = "HOLD"
            ElseIf (slipStatus.Contains("billed")) Then

                slipStatus = "BILLED"
            ElseIf (slipStatus.Contains("nocharge")) Then

                slipStatus = "NOCHARGE"
            ElseIf (slipStatus.Contains("complete")) Then

                slipStatus = "COMPLETE"
            ElseIf (slipStatus.Contains("draft")) Then

                slipStatus = "DRAFT"
            ElseIf (slipStatus.Contains("approve")) Then

                slipStatus = "APPROVED"
            End If

        Catch ex As Exception
            ' Any failure, including the project check above, returns 0 and leaves slipStatus
            ' unchanged.
            Return 0
        Finally
            conn2.Dispose()
            ' The old phase is recomputed only when the slip moved to a different phase.
            If (fromPhaseId <> Guid.Empty) Then
                If fromPhaseId <> Me.Phase_ID Then
                    gf_SetPhaseActualHours(fromPhaseId)
                End If
            End If
            ' toPhaseId is never assigned, so it stays Guid.Empty and this reduces to recomputing
            ' the current phase whenever one is set.
            If toPhaseId <> Me.Phase_ID Then
                If Me.Phase_ID <> Guid.Empty Then
                    gf_SetPhaseActualHours(Me.Phase_ID)
                End If
            End If
        End Try

        Return 1

    End Function

    ''' <summary>
    ''' Deletes a Time slip or Expenses slip in AO
    ''' </summary>
    ''' <returns>Boolean Returns True in case of success and False in case of Failure</returns>
    Public Function DeleteTE() As Boolean
        ' Returns False with a reason in ReturnMessage when the ID is empty, the row is missing,
        ' the slip is draft, billed or approved, or an error occurs. Finally recomputes Phase_ID's
        ' totals on every path.
        Dim pCmd As New SqlCommand
        Dim dt As New DataTable
        Dim conn2 As New SqlConnection(_connectionString)
        Dim Result As Object = ""
        Try
            ' For a Guid, Nothing equals Guid.Empty, so both tests reject the same value.
            If TEID = Nothing OrElse TEID = Guid.Empty Then

                _ReturnMessage = "Not a valid time expense id"

                Return False

            Else

                pCmd.Parameters.Add("@time_expense_id", SqlDbType.UniqueIdentifier)
                pCmd.Parameters("@time_expense_id").Value = TEID

                Result = gf_ExecuteQueryScalar("SELECT COUNT(time_expense_id) FROM time_expense WHERE time_expense_id='" & TEID.ToString() & "'", conn2)
                If Result = "0" Then

                    _ReturnMessage = "This Entry does not exist"

                    Return False
                End If

                ' Deletion is blocked by the stored completion image, whose file name encodes the
                ' slip status written by CreateUpdateTimeExpense.
                Result = gf_ExecuteQueryScalar("SELECT completion_image FROM time_expense WHERE time_expense_id='" & TEID.ToString() & "'", conn2)
                If Result.Contains("slip_draft") Then

                    _ReturnMessage = "Cannot delete a draft slip"

                    Return False
                End If
                If Result.Contains("slip_billed") Then

                    _ReturnMessage = "Cannot delete a billed slip"

                    Return False
                End If
                If Result.Contains("slip_approved") Then

                    _ReturnMessage = "Cannot delete an approved slip"

                    Return False
                End If

                ' Overwrites the caller's Project_ID and Phase_ID with the row's own values, so
                ' the Finally block recomputes the phase the slip actually belonged to.
                Dim SlipDet As DataTable = gf_GetDataTable("SELECT project_id, phase_id, clc_display_receipt_attached from time_expense where time_expense_id='" & TEID.ToString() & "'", conn2)

                For Each row In SlipDet.Rows
                    Guid.TryParse(row("project_id").ToString(), Project_ID)
                    Guid.TryParse(row("phase_id").ToString(), Phase_ID)
                    ELReceipt = row("clc_display_receipt_attached").ToString()

                    ' For expense slips with a receipt name, the file is removed before the row.
                    ' The result of DeleteELReceipt is ignored, so a missing file does not stop
                    ' the delete.
                    If _isExpSlip = True And Not ELReceipt = String.Empty Then
                        DeleteELReceipt()
                    End If
                Next

                pCmd.CommandText = "Delete FROM time_expense Where time_expense_id = @time_expense_id"
                pCmd.Connection = conn2
                pCmd.ExecuteNonQuery()

            End If
        Catch ex As Exception
            _ReturnMessage = "Error in Deletion"

            Return False
        Finally
            conn2.Dispose()
            gf_SetPhaseActualHours(Phase_ID)
        End Try

        ' Reached only when none of the returns above ran, after the row was deleted.
        _ReturnMessage = "Data deleted successfully"

        Return True

    End Function

    ''' <summary>
    ''' Updates only phase Expense and Hours for AO projects
    ''' </summary>
    Public Sub gf_SetPhaseActualHours(ByVal phaseid As Guid)
        ' Opens its own connection, which lets it run from Finally blocks after the caller's
        ' connection is disposed.
        Dim sSQL As String
        Using connection As New SqlConnection(_connectionString)
            If (connection.State <> ConnectionState.Open) Then
                connection.Open()

            End If
            Dim command As SqlCommand = connection.CreateCommand()
            With command
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid
                ' clc_actual_hours is the sum of time-slip hours in the phase; for example, slips
                ' of 2.5 and 4 hours give 6.5. With no matching slips, SUM yields null.
                sSQL = _
                "update project_phase set clc_actual_hours= (select sum(hours) from time_expense where slip_type_id = 1 AND time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"
                .CommandText = sSQL
                command.ExecuteNonQuery()
                ' clc_expenses is the sum of bill_rate times hours over expense slips; an expense
                ' of rate 30 with 2 hours adds 60.
                sSQL = _
                "update project_phase set clc_expenses= (select sum(bill_rate * hours) from time_expense where slip_type_id = 2 AND time_expense.phase_id=@phase_id) where project_phase_id= @phase_id"
                .CommandText = sSQL
                command.ExecuteNonQuery()
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Returns the bill rate for associated task.
    ''' </summary>
    ''' <param name="pIsUpdate">Specify if the task is added to an existing time expense slip.</param>
    ''' <param name="isExpSlip">Specify if slip is an expense slip.</param>
    ''' <returns>Decimal.</returns>
    Public Function gf_GetBillRate(ByVal pIsUpdate As Boolean, ByVal isExpSlip As Boolean) As Decimal


        Dim cmd As SqlClient.SqlCommand

        ' The rate is held as text so that each step can test for "0" or "" before trying the next
        ' source.
        Dim Rate As Object = "0"

        Try
            Using connection As New SqlConnection(_connectionString)
                If (connection.State <> ConnectionState.Open) Then
                    connection.Open()
                End If
                cmd = connection.CreateCommand()
                With cmd
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                    ' The first source on update is the rate already stored on the slip.
                    If pIsUpdate Then
                        .CommandText = " SELECT isnull(bill_rate,0) as bill_rate FROM time_expense WHERE time_expense_id = @time_expense_id"
                        .Parameters.Add(New SqlParameter("@time_expense_id", SqlDbType.UniqueIdentifier)).Value = TEID
                        Rate = cmd.ExecuteScalar.ToString
                    End If

                    ' For expense slips, the account code's default amount is tried next.
                    If (Rate = "0" Or Rate = "") And isExpSlip Then
                        .CommandText = " SELECT isnull(default_amount,0) as bill_rate FROM account_code WHERE account_code_id = @account_code_id "
                        .Parameters.Add(New SqlParameter("@account_code_id", SqlDbType.UniqueIdentifier)).Value = account_code_id
                        Rate = Convert.ToString(cmd.ExecuteScalar)
                    End If

                    ' Next comes the employee's rate as a member of the project. ExecuteScalar
                    ' takes the first column of the first row; the earlier parameters are still
                    ' attached at this point.
                    If Rate = "0" Or Rate = "" Then
                        .CommandText = " SELECT isnull(project_member.bill_rate,0) as bill_rate, member_role, role_id FROM project_member WHERE project_member.project_id = @project_id " & _
                                       " AND project_member.user_id = @user_id"
                        .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = Employee_ID
                        .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = Project_ID
                        Rate = Convert.ToString(cmd.ExecuteScalar)
                    End If

                    ' The last source is the job code's rate; the parameters are cleared first.
                    If Rate = "0" Or Rate = "" Then
                        .CommandText = "SELECT isnull(pjc.bill_rate, 0) FROM project_job_code pjc WHERE pjc.project_job_code_id = @project_job_code_id"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@project_job_code_id", SqlDbType.UniqueIdentifier)).Value = ProjectJobCode_ID
                        ' If the job code row is missing, ExecuteScalar returns Nothing, ToString
                        ' throws, and the Catch sets the rate to 0.
                        Rate = cmd.ExecuteScalar.ToString
                    End If
                End With

                If connection.State <> ConnectionState.Closed Then
                    connection.Close()
                End If
            End Using

        Catch ex As Exception
            Rate = 0
        Finally

        End Try

        ' For example, a new time slip with no member rate and a job code rate of 85 returns 85.
        Return Decimal.Parse(Rate)

    End Function

    ''' <summary>
    ''' Returns False when there is no receipt name, the upload directory is missing or deletion
    ''' throws. It returns True both when the file was deleted and when it was not there.
    ''' </summary>
    Public Function DeleteELReceipt() As Boolean
        Try
            Dim conn As New SqlConnection(_connectionString)
            Dim Filepath As String = ReceiptUploadPath + ELReceipt

            If String.IsNullOrEmpty(ELReceipt) Or String.IsNullOrEmpty(Project_ID.ToString()) Then
                Return False
            End If
            If Not Directory.Exists(ReceiptUploadPath) Then
                Return False
            End If
            If File.Exists(Filepath) Then

                File.Delete(Filepath)

            End If
            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Changes the total 
    ''' </summary>
    ''' <param name="pCmd"></param>
    ''' <param name="pConn"></param>
    ''' <remarks></remarks>
    Private Shared Sub SetTotals(ByRef pCmd As SqlClient.SqlCommand, ByVal pConn As SqlClient.SqlConnection)
        ' Runs only on update, and any exception leaves the totals as computed so far. Because the
        ' UPDATE never changes them, tax1, tax2, rate type and tax method are the row's stored
        ' values.
        Try
            Dim dtSlip As New DataTable
            Dim RateType As Int16
            Dim DBTax1, DBTax2, taxAmount As Decimal

            Dim TaxMethod As String = String.Empty

            'set default values if blank
            If pCmd.Parameters("@total").Value.ToString = "" Then pCmd.Parameters("@total").Value = 0
            ' Blank values become 0 so the arithmetic below does not fail on empty parameters.
            If pCmd.Parameters("@hours").Value.ToString = "" Then pCmd.Parameters("@hours").Value = 0
            If pCmd.Parameters("@bill_rate").Value.ToString = "" Then pCmd.Parameters("@bill_rate").Value = 0
            If pCmd.Parameters("@total_with_tax").Value.ToString = "" Then pCmd.Parameters("@total_with_tax").Value = 0


            ' When no row is found, the rate type stays 0 and the total is unchanged. The tax
            ' method is then empty, and with tax1 at 0 the tax is zero.
            dtSlip = gf_GetDataTable("SELECT ISNULL(tax1, 0) AS tax1, ISNULL(tax2, 0) AS tax2, ISNULL(rate_type_id, 0) AS rate_type_id, ISNULL(tax_method, 'no_tax') AS tax_method FROM time_expense WHERE time_expense_id = '" & pCmd.Parameters("@time_expense_id").Value.ToString & "'", pConn)

            If Not dtSlip Is Nothing AndAlso dtSlip.Rows.Count > 0 Then
                DBTax1 = dtSlip.Rows(0).Item("tax1")
                DBTax2 = dtSlip.Rows(0).Item("tax2")
                RateType = dtSlip.Rows(0).Item("rate_type_id")
                TaxMethod = dtSlip.Rows(0).Item("tax_method")
            End If

            ' Rate type 1 charges hours times rate, and rate type 2 charges the rate as a flat
            ' amount. Any other type keeps the total passed in.
            If RateType = "1" Then
                pCmd.Parameters("@total").Value = pCmd.Parameters("@hours").Value * pCmd.Parameters("@bill_rate").Value
            ElseIf RateType = 2 Then
                pCmd.Parameters("@total").Value = pCmd.Parameters("@bill_rate").Value
            End If

            ' tax1 applies under every method except no_tax, and tax2 is added only under
            ' two_rates. For example, a total of 100 with tax1 0.05 and tax2 0.08 under two_rates
            ' gives 113.
            If (Not TaxMethod.ToUpper = "NO_TAX") Then
                taxAmount = DBTax1 * pCmd.Parameters("@total").Value
            End If
            If TaxMethod.ToUpper = "TWO_RATES" Then
                taxAmount += (DBTax2 * pCmd.Parameters("@total").Value)
            End If

            pCmd.Parameters("@total_with_tax").Value = pCmd.Parameters("@total").Value + taxAmount
            pCmd.Parameters("@total").Value = Math.Round(pCmd.Parameters("@total").Value, 3)
            pCmd.Parameters("@total_with_tax").Value = Math.Round(pCmd.Parameters("@total_with_tax").Value, 3)

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
