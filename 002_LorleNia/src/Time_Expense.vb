Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Jayrock.Json

''' <summary>
''' Business object for one row of the time_expense table, plus shared helpers that edit selected
''' slips in bulk, copy phases, job codes, tasks and team members between projects, compute slip
''' totals and completion images, and read slip data. An instance carries column values in its
''' properties, and CreateUpdateTimeExpense writes them back using ParamList to pick the columns.
''' gf_Update does not use instances: it edits DataRow objects and saves them through a data
''' adapter.
''' </summary>
Public Class Time_Expense

    ''' <summary>
    ''' Selects which branch of gf_Update runs for each selected slip. Each member changes one
    ''' aspect of the slip: its project, phase or job code, billing, approval, bill or cost rate,
    ''' charge status, reimbursement or paid-out flags, or markup.
    ''' </summary>
    Enum UpdateType
        PROJECT
        PHASE
        JOBCODE
        BOTHPHJB
        BILL
        UNBILL
        APPROVE
        UNAPPROVE
        BILLRATE
        COSTRATE
        CHARGESTATUS
        REIMBURSABLE
        NONREIMBURSABLE
        EMP_REIMBURSABLE
        EMP_NONRREIMBURSABLE
        EMP_PAIDOUT
        EMP_NOTPAIDOUT
        APPLYMARKUP
        REMOVEMARKUP
    End Enum
    ''' <summary>
    ''' Carries the new values for gf_Update, and each UpdateType reads only some fields. PROJECT
    ''' reads NewProjectID. PHASE reads NewPhaseID and NewPhaseName. JOBCODE reads NewJobCodeID and
    ''' NewJobCodeName, and BOTHPHJB reads all four. BILL reads NewID and NewValue as the invoice id
    ''' and number. CHARGESTATUS and COSTRATE read NewValue as text. updateBillRate also parses
    ''' NewValue as an account code id.
    ''' </summary>
    Public Structure UpdateParamValue
        Public NewProjectID As System.Guid
        Public NewPhaseID As System.Guid
        Public NewJobCodeID As System.Guid
        Public NewPhaseName As String
        Public NewJobCodeName As String
        ''' <summary>
        ''' Invoice id that a BILL update writes to each slip.
        ''' </summary>
        Public NewID As System.Guid
        ''' <summary>
        ''' Free text. Depending on the caller it is parsed as a charge status, a cost rate, an
        ''' invoice number or an account code id.
        ''' </summary>
        Public NewValue As String
    End Structure

    ''' <summary>
    ''' Backing fields, one per time_expense column plus several clc_ columns. The property names
    ''' match the column names, and the reflection lookup in the duplicate-insert path of
    ''' CreateUpdateTimeExpense relies on that match.
    ''' </summary>
    Private _time_expense_id As System.Guid
    Private _ol_client_id As Integer
    Private _modified_by_id As System.Guid
    Private _created_by_id As System.Guid
    Private _user_id As System.Guid
    Private _phase_id As System.Guid
    Private _slip_date As DateTime
    Private _slip_type_id As Integer
    Private _role_id As System.Guid
    Private _hours As Double
    Private _rate_type_id As Integer
    Private _charge_status_id As Integer
    Private _description As String
    Private _notes As String
    Private _tax1 As Double
    Private _tax2 As Double
    Private _tax_type_id As Integer
    ''' <summary>
    ''' Nullable, so a slip can have no start or end time. The other DateTime fields hold DateTime's
    ''' default value when unset.
    ''' </summary>
    Private _start_time As Nullable(Of DateTime)
    Private _end_time As Nullable(Of DateTime)
    Private _flag_markup As Integer
    Private _markup As Double
    ''' <summary>
    ''' Stored as Object and converted with CInt in the getter. An unset field therefore reads as 0,
    ''' because CInt of Nothing is 0.
    ''' </summary>
    Private _flag_reimbursable As Object
    Private _flag_employee_reimbursable As Object
    Private _task_id As System.Guid
    ''' <summary>
    ''' Same Object pattern as the reimbursement flags. CDbl of Nothing gives 0, so an unset value
    ''' reads as 0.
    ''' </summary>
    Private _task_percent_complete As Object
    Private _project_id As System.Guid
    Private _job_code_id As System.Guid
    Private _create_date As DateTime
    Private _modify_date As DateTime
    Private _completion_image As String
    Private _bill_rate As Double
    Private _total As Double
    Private _total_with_tax As Double
    Private _account_code_id As System.Guid
    Private _flag_approved As Integer
    Private _approved_by_id As System.Guid
    Private _approved_date As DateTime
    Private _cost_rate As Double
    ''' <summary>
    ''' The detail queries fill some clc_ fields from joined tables by aliasing columns, for example
    ''' clc_project_name and clc_display_phasename.
    ''' </summary>
    Private _clc_project_principle As Integer
    Private _clc_project_status As String
    Private _clc_project_type As Integer
    Private _clc_project_name As String
    Private _clc_project_number As String
    Private _clc_invoice_number As String
    Private _invoice_id As System.Guid
    Private _clc_project_requires_approval As Integer
    Private _clc_total As Double
    Private _clc_slip_code As String
    Private _flag_tax1 As Integer
    Private _flag_tax2 As Integer
    Private _clc_time_hours As Double
    Private _clc_time_total As Double
    Private _clc_exp_total As Double
    Private _clc_display_phasename As String
    Private _clc_display_jobcodename As String
    Private _clc_display_taskname As String
    Private _clc_completion_image As String
    Private _tax_method As String
    Private _clc_display_user_name As String
    Private _clc_display_role_name As String
    Private _clc_display_slip_value As String
    Private _flag_receipt As Integer
    Private _document_id As System.Guid
    Private _clc_display_receipt_attached As String
    Private _flag_employee_paid_out As Integer
    Private _clc_exp_qty As Double
    Private _invoiced_amount As Double
    Private _employee_role As String
    Private _qblinkid As String
    Private _end_time_entry As String
    Private _start_time_entry As String
    Private _start_datetime As DateTime
    Private _end_datetime As DateTime
    ''' <summary>
    ''' Phase the slip belonged to before an edit. When it is set and differs from phase_id,
    ''' CreateUpdateTimeExpense recalculates that phase's actual hours as well.
    ''' </summary>
    Private _old_phase_id As System.Guid
    ''' <summary>
    ''' Column names to write. CreateUpdateTimeExpense limits an update to these columns, and its
    ''' plain insert path requires this list to be set.
    ''' </summary>
    Private _ParamList As System.Collections.ArrayList

    ''' <summary>
    ''' Set to BoState.New by the constructor. It becomes Old after gf_GetUserLastTESlip loads a
    ''' slip, or after the plain insert path of CreateUpdateTimeExpense succeeds.
    ''' </summary>
    Property State As BoState
    ''' <summary>
    ''' Count of every row in time_expense, read through the connection kept in session under
    ''' "cnGlobal". It needs an active HTTP context with that session.
    ''' </summary>
    Public Shared ReadOnly Property TotalSlips() As Double
        Get
            Try
                ' The scalar comes back as text and is parsed as Decimal before the Double
                ' conversion; for example "1532" gives 1532.0.
                Return CDbl(Decimal.Parse(gf_ExecuteQueryScalar("select count(*) from time_expense", System.Web.HttpContext.Current.Session("cnGlobal"))))
            Catch ex As Exception
                ' Any failure, including a missing session or connection, reads as zero slips
                ' instead of raising.
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' ArrayList of column names. CreateUpdateTimeExpense matches them by exact, case-sensitive
    ''' name.
    ''' </summary>
    Public Property ParamList() As System.Collections.ArrayList
        Get
            Return _ParamList
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            _ParamList = value
        End Set
    End Property

    ''' <summary>
    ''' Key used by every UPDATE that CreateUpdateTimeExpense builds, and by the detail and delete
    ''' queries.
    ''' </summary>
    Public Property time_expense_id() As System.Guid
        Get
            Return _time_expense_id
        End Get
        Set(ByVal value As System.Guid)
            _time_expense_id = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property modified_by_id() As System.Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As System.Guid)
            _modified_by_id = value
        End Set
    End Property

    Public Property created_by_id() As System.Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As System.Guid)
            _created_by_id = value
        End Set
    End Property

    Public Property user_id() As System.Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As System.Guid)
            _user_id = value
        End Set
    End Property

    ''' <summary>
    ''' CreateUpdateTimeExpense recalculates this phase's actual hours after every write, including
    ''' failed ones.
    ''' </summary>
    Public Property phase_id() As System.Guid
        Get
            Return _phase_id
        End Get
        Set(ByVal value As System.Guid)
            _phase_id = value
        End Set
    End Property

    Public Property slip_date() As DateTime
        Get
            Return _slip_date
        End Get
        Set(ByVal value As DateTime)
            _slip_date = value
        End Set
    End Property

    Public Property role_id() As System.Guid
        Get
            Return _role_id
        End Get
        Set(ByVal value As System.Guid)
            _role_id = value
        End Set
    End Property

    Public Property hours() As Double
        Get
            Return _hours
        End Get
        Set(ByVal value As Double)
            _hours = value
        End Set
    End Property

    ''' <summary>
    ''' Elsewhere in this class "1" is handled as a time slip, which takes its rate from the job
    ''' code or project member. "2" is handled as an expense slip, which uses account codes and the
    ''' reimbursable and paid-out flags.
    ''' </summary>
    Public Property slip_type_id() As Integer
        Get
            Return _slip_type_id
        End Get
        Set(ByVal value As Integer)
            _slip_type_id = value
        End Set
    End Property

    ''' <summary>
    ''' gf_Update pairs -1 with the hold image and 0 with the no-charge image. Slips at -1 are never
    ''' billed or approved there.
    ''' </summary>
    Public Property charge_status_id() As Integer
        Get
            Return _charge_status_id
        End Get
        Set(ByVal value As Integer)
            _charge_status_id = value
        End Set
    End Property

    Public Property description() As String
        Get
            If _description IsNot Nothing Then
                ' Only the getter truncates; the field keeps the full text. A 600-character
                ' description reads back as its first 480 characters, and CreateUpdateTimeExpense
                ' writes through this getter, so at most 480 are saved.
                Return If(_description.Length > 480, _description.Substring(0, 480), _description)
            Else
                Return _description
            End If
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property notes() As String
        Get
            If _notes IsNot Nothing Then
                ' Same 480-character cap as description. Nothing is passed through unchanged.
                Return If(_notes.Length > 480, _notes.Substring(0, 480), _notes)
            Else
                Return _notes
            End If
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property

    Public Property tax1() As Double
        Get
            Return _tax1
        End Get
        Set(ByVal value As Double)
            _tax1 = value
        End Set
    End Property

    Public Property clc_slip_code() As String
        Get
            Return _clc_slip_code
        End Get
        Set(ByVal value As String)
            _clc_slip_code = value
        End Set
    End Property

    Public Property tax2() As Double
        Get
            Return _tax2
        End Get
        Set(ByVal value As Double)
            _tax2 = value
        End Set
    End Property

    Public Property tax_type_id() As Integer
        Get
            Return _tax_type_id
        End Get
        Set(ByVal value As Integer)
            _tax_type_id = value
        End Set
    End Property

    Public Property start_time() As Nullable(Of DateTime)
        Get
            Return _start_time
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _start_time = value
        End Set
    End Property

    Public Property end_time() As Nullable(Of DateTime)
        Get
            Return _end_time
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _end_time = value
        End Set
    End Property

    Public Property flag_markup() As Integer
        Get
            Return _flag_markup
        End Get
        Set(ByVal value As Integer)
            _flag_markup = value
        End Set
    End Property

    Public Property markup() As Double
        Get
            Return _markup
        End Get
        Set(ByVal value As Double)
            _markup = value
        End Set
    End Property

    Public Property flag_reimbursable() As Integer
        Get
            ' CInt turns the Object field into an Integer. The setter always stores an Integer, so
            ' only the unset case matters here.
            Return CInt(_flag_reimbursable)
        End Get
        Set(ByVal value As Integer)
            _flag_reimbursable = value
        End Set
    End Property

    Public Property flag_employee_reimbursable() As Integer
        Get
            Return CInt(_flag_employee_reimbursable)
        End Get
        Set(ByVal value As Integer)
            _flag_employee_reimbursable = value
        End Set
    End Property

    Public Property task_id() As System.Guid
        Get
            Return _task_id
        End Get
        Set(ByVal value As System.Guid)
            _task_id = value
        End Set
    End Property

    Public Property task_percent_complete() As Double
        Get
            ' Converts the stored Object to Double; an unset value reads as 0.
            Return CDbl(_task_percent_complete)
        End Get
        Set(ByVal value As Double)
            _task_percent_complete = value
        End Set
    End Property

    Public Property project_id() As System.Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As System.Guid)
            _project_id = value
        End Set
    End Property

    Public Property job_code_id() As System.Guid
        Get
            Return _job_code_id
        End Get
        Set(ByVal value As System.Guid)
            _job_code_id = value
        End Set
    End Property

    Public Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal value As DateTime)
            _create_date = value
        End Set
    End Property

    Public Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal value As DateTime)
            _modify_date = value
        End Set
    End Property

    ''' <summary>
    ''' The image path doubles as the slip's state. gf_Update reads and writes values ending in
    ''' slip_complete.png, slip_Incomplete.png, slip_approved.png, slip_billed.png,
    ''' slip_nocharge.png, slip_hold.png and slip_Draft.png.
    ''' </summary>
    Public Property completion_image() As String
        Get
            Return _completion_image
        End Get
        Set(ByVal value As String)
            _completion_image = value
        End Set
    End Property

    Public Property bill_rate() As Double
        Get
            Return _bill_rate
        End Get
        Set(ByVal value As Double)
            _bill_rate = value
        End Set
    End Property

    Public Property total() As Double
        Get
            Return _total
        End Get
        Set(ByVal value As Double)
            _total = value
        End Set
    End Property

    Public Property total_with_tax() As Double
        Get
            Return _total_with_tax
        End Get
        Set(ByVal value As Double)
            _total_with_tax = value
        End Set
    End Property

    Public Property account_code_id() As System.Guid
        Get
            Return _account_code_id
        End Get
        Set(ByVal value As System.Guid)
            _account_code_id = value
        End Set
    End Property

    ''' <summary>
    ''' 1 marks an approved slip. UNBILL uses this value to choose between the approved and complete
    ''' images.
    ''' </summary>
    Public Property flag_approved() As Integer
        Get
            Return _flag_approved
        End Get
        Set(ByVal value As Integer)
            _flag_approved = value
        End Set
    End Property

    Public Property approved_by_id() As System.Guid
        Get
            Return _approved_by_id
        End Get
        Set(ByVal value As System.Guid)
            _approved_by_id = value
        End Set
    End Property

    Public Property approved_date() As DateTime
        Get
            Return _approved_date
        End Get
        Set(ByVal value As DateTime)
            _approved_date = value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate
        End Get
        Set(ByVal value As Double)
            _cost_rate = value
        End Set
    End Property

    Public Property clc_project_principle() As Integer
        Get
            Return _clc_project_principle
        End Get
        Set(ByVal value As Integer)
            _clc_project_principle = value
        End Set
    End Property

    Public Property clc_project_status() As String
        Get
            Return _clc_project_status
        End Get
        Set(ByVal value As String)
            _clc_project_status = value
        End Set
    End Property

    Public Property clc_project_type() As Integer
        Get
            Return _clc_project_type
        End Get
        Set(ByVal value As Integer)
            _clc_project_type = value
        End Set
    End Property

    Public Property clc_project_name() As String
        Get
            Return _clc_project_name
        End Get
        Set(ByVal value As String)
            _clc_project_name = value
        End Set
    End Property

    Public Property clc_project_number() As String
        Get
            Return _clc_project_number
        End Get
        Set(ByVal value As String)
            _clc_project_number = value
        End Set
    End Property

    Public Property clc_invoice_number() As String
        Get
            Return _clc_invoice_number
        End Get
        Set(ByVal value As String)
            _clc_invoice_number = value
        End Set
    End Property

    ''' <summary>
    ''' Set by a BILL update and cleared to NULL by UNBILL.
    ''' </summary>
    Public Property invoice_id() As System.Guid
        Get
            Return _invoice_id
        End Get
        Set(ByVal value As System.Guid)
            _invoice_id = value
        End Set
    End Property

    Public Property clc_project_requires_approval() As Integer
        Get
            Return _clc_project_requires_approval
        End Get
        Set(ByVal value As Integer)
            _clc_project_requires_approval = value
        End Set
    End Property

    Public Property clc_total() As Double
        Get
            Return _clc_total
        End Get
        Set(ByVal value As Double)
            _clc_total = value
        End Set
    End Property

    Public Property flag_tax1() As Integer
        Get
            Return _flag_tax1
        End Get
        Set(ByVal value As Integer)
            _flag_tax1 = value
        End Set
    End Property

    Public Property flag_tax2() As Integer
        Get
            Return _flag_tax2
        End Get
        Set(ByVal value As Integer)
            _flag_tax2 = value
        End Set
    End Property

    Public Property clc_time_hours() As Double
        Get
            Return _clc_time_hours
        End Get
        Set(ByVal value As Double)
            _clc_time_hours = value
        End Set
    End Property

    Public Property clc_time_total() As Double
        Get
            Return _clc_time_total
        End Get
        Set(ByVal value As Double)
            _clc_time_total = value
        End Set
    End Property

    Public Property clc_exp_total() As Double
        Get
            Return _clc_exp_total
        End Get
        Set(ByVal value As Double)
            _clc_exp_total = value
        End Set
    End Property

    Public Property clc_display_phasename() As String
        Get
            Return _clc_display_phasename
        End Get
        Set(ByVal value As String)
            _clc_display_phasename = value
        End Set
    End Property

    Public Property clc_display_jobcodename() As String
        Get
            Return _clc_display_jobcodename
        End Get
        Set(ByVal value As String)
            _clc_display_jobcodename = value
        End Set
    End Property

    Public Property clc_display_taskname() As String
        Get
            Return _clc_display_taskname
        End Get
        Set(ByVal value As String)
            _clc_display_taskname = value
        End Set
    End Property

    Public Property clc_completion_image() As String
        Get
            Return _clc_completion_image
        End Get
        Set(ByVal value As String)
            _clc_completion_image = value
        End Set
    End Property

    ''' <summary>
    ''' SetTotals recognizes no_tax and two_rates in any case. Any other value applies tax1 only,
    ''' and an empty value is rewritten as no_tax.
    ''' </summary>
    Public Property tax_method() As String
        Get
            Return _tax_method
        End Get
        Set(ByVal value As String)
            _tax_method = value
        End Set
    End Property

    Public Property clc_display_user_name() As String
        Get
            Return _clc_display_user_name
        End Get
        Set(ByVal value As String)
            _clc_display_user_name = value
        End Set
    End Property

    Public Property clc_display_role_name() As String
        Get
            Return _clc_display_role_name
        End Get
        Set(ByVal value As String)
            _clc_display_role_name = value
        End Set
    End Property

    Public Property clc_display_slip_value() As String
        Get
            Return _clc_display_slip_value
        End Get
        Set(ByVal value As String)
            _clc_display_slip_value = value
        End Set
    End Property

    Public Property flag_receipt() As Integer
        Get
            Return _flag_receipt
        End Get
        Set(ByVal value As Integer)
            _flag_receipt = value
        End Set
    End Property

    Public Property document_id() As System.Guid
        Get
            Return _document_id
        End Get
        Set(ByVal value As System.Guid)
            _document_id = value
        End Set
    End Property

    Public Property clc_display_receipt_attached() As String
        Get
            Return _clc_display_receipt_attached
        End Get
        Set(ByVal value As String)
            _clc_display_receipt_attached = value
        End Set
    End Property

    Public Property flag_employee_paid_out() As Integer
        Get
            Return _flag_employee_paid_out
        End Get
        Set(ByVal value As Integer)
            _flag_employee_paid_out = value
        End Set
    End Property

    Public Property clc_exp_qty() As Double
        Get
            Return _clc_exp_qty
        End Get
        Set(ByVal value As Double)
            _clc_exp_qty = value
        End Set
    End Property

    ''' <summary>
    ''' UNBILL resets this to 0 together with the invoice link.
    ''' </summary>
    Public Property invoiced_amount() As Double
        Get
            Return _invoiced_amount
        End Get
        Set(ByVal value As Double)
            _invoiced_amount = value
        End Set
    End Property

    Public Property employee_role() As String
        Get
            Return _employee_role
        End Get
        Set(ByVal value As String)
            _employee_role = value
        End Set
    End Property

    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property

    Public Property end_time_entry() As String
        Get
            Return _end_time_entry
        End Get
        Set(ByVal value As String)
            _end_time_entry = value
        End Set
    End Property

    Public Property start_time_entry() As String
        Get
            Return _start_time_entry
        End Get
        Set(ByVal value As String)
            _start_time_entry = value
        End Set
    End Property

    Public Property start_datetime() As DateTime
        Get
            Return _start_datetime
        End Get
        Set(ByVal value As DateTime)
            _start_datetime = value
        End Set
    End Property

    Public Property end_datetime() As DateTime
        Get
            Return _end_datetime
        End Get
        Set(ByVal value As DateTime)
            _end_datetime = value
        End Set
    End Property

    ''' <summary>
    ''' In SetTotals, 1 makes the total hours times the bill rate, 2 makes the total equal the bill
    ''' rate, and other values leave the total as stored.
    ''' </summary>
    Public Property rate_type_id() As Integer
        Get
            Return _rate_type_id
        End Get
        Set(ByVal value As Integer)
            _rate_type_id = value
        End Set
    End Property

    Public Property old_phase_id() As System.Guid
        Get
            Return _old_phase_id
        End Get
        Set(ByVal value As System.Guid)
            _old_phase_id = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented and not in the column list of CreateUpdateTimeExpense, so it is never
    ''' written to the table.
    ''' </summary>
    Public Property ApprovedBy_Initials As String

    ''' <summary>
    ''' Overload that opens its own connection and calls the three-argument version with no
    ''' transaction.
    ''' </summary>
    Public Shared Function gf_GetTimeExpenseDetail(ByVal _slipID As Guid) As System.Data.DataTable
        ' Using disposes the connection when the method returns, including when the query throws.
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If Not _con.State = ConnectionState.Open Then _con.Open()
            ' The DataTable is fully filled before the connection is disposed, so the caller
            ' receives a detached table that no longer needs the connection.
            Return gf_GetTimeExpenseDetail(_slipID, _con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Same pattern for gf_GetHoursRemaining: its own connection, no transaction, disposed on
    ''' return.
    ''' </summary>
    Public Shared Function gf_GetHoursRemaining(ByVal phaseid As Guid, ByVal sliptypeid As Short) As System.Data.DataTable
        Using _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
            If Not _con.State = ConnectionState.Open Then _con.Open()
            Return gf_GetHoursRemaining(phaseid, sliptypeid, _con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' New objects start in BoState.New until loaded or inserted.
    ''' </summary>
    Public Sub New()
        State = BoState.[New]
    End Sub

    ''' <summary>
    ''' Applies one UpdateType to every slip whose id is in session "SLISPIDLIST". With
    ''' executeUpdateSQLDirect it runs the caller's SQL once against those ids. Otherwise it loads
    ''' the rows, edits each one in memory under permission and state rules, and saves them with a
    ''' command builder. It then flags the new project as using tasks when tasks were copied, and
    ''' recalculates actual hours of every touched phase. sSenderSQL is an UPDATE statement on the
    ''' direct path and an extra WHERE condition on the row path.
    ''' </summary>
    Public Shared Sub gf_Update(ByVal sender As System.Web.UI.Page, _
                                ByVal updatType As UpdateType, _
                                ByVal params As UpdateParamValue, _
                                Optional ByVal sSenderSQL As String = "", _
                                Optional ByVal executeUpdateSQLDirect As Boolean = False)

        ' Changing the charge status requires its own permission
        If updatType = UpdateType.CHARGESTATUS Then
            ' Without this right the whole call does nothing, for every selected slip.
            If Not (Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_charge_status")) Then Return
        End If

        Dim sSQL As String = String.Empty
        ' Spliced unchanged into IN(...), so the session value must already be a comma-separated
        ' list of quoted ids such as 'id1','id2'. A missing session value throws here, before
        ' anything runs.
        Dim sTEID As String = sender.Session("SLISPIDLIST").ToString

        ' ----------------------------------------------------------------------------------------
        ' SECTION:  Perform bulk SQL Update (if executeUpdateSQLDirect is specified)
        ' ----------------------------------------------------------------------------------------
        If executeUpdateSQLDirect Then
            ' PERFORM A BULK UPDATE on the user selected Time Expense items
            sSQL = sSenderSQL & " And time_expense_id in(" & sTEID & ")"
            ' One statement covers all ids. None of the per-row permission, state or
            ' completion-image rules below apply on this path, and no phase hours are
            ' recalculated.
            gf_ExecuteQuery(CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), sSQL)
        Else
            ' ----------------------------------------------------------------------------------------
            ' SECTION:  Perform Row by Row update (slower)
            ' ----------------------------------------------------------------------------------------
            sSQL = "SELECT * FROM time_expense WHERE time_expense_id in(" & sTEID & ")"

            ' add additional where clause if filter is provided
            If Not String.IsNullOrEmpty(sSenderSQL) Then sSQL = sSQL & " And " & sSenderSQL

            ' Uses the shared session connection. SELECT * gives the command builder every column,
            ' including the key it needs to generate UPDATE commands.
            Dim teAdapter As New System.Data.SqlClient.SqlDataAdapter(sSQL, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

            Dim arrCols As List(Of String) = Nothing
            Dim daTimeExpense As New DataSet
            ' Loads every selected slip, narrowed by the caller's extra condition when one was
            ' given.
            teAdapter.Fill(daTimeExpense)
            ' Derives the UPDATE command from the SELECT. It must exist before teAdapter.Update
            ' runs at the end of the method.
            Dim dabuilder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(teAdapter)
            ' OverwriteChanges makes the generated UPDATEs match rows by primary key only. A row
            ' changed by someone else since the load is overwritten instead of raising a
            ' concurrency error.
            dabuilder.ConflictOption = ConflictOption.OverwriteChanges

            ' Holds the scalar results of several different queries across the branches below.
            Dim oTE As Object = Nothing
            ' Phase ids, old and new, whose actual hours are recalculated after the save. The
            ' Contains checks keep each phase in the list once.
            Dim recalcactualhours As New List(Of Guid)
            ' Reset for every row. It becomes True when the image shows complete, approved,
            ' no-charge or hold, and it guards the image rebuilds in several branches.
            Dim checkapprovebool As Boolean = False
            ' Set when any slip's task was matched or copied into the new project. It triggers one
            ' project flag update after the loop.
            Dim useTasksForTime As Boolean = False
            ' Read once before the loop because the rights do not change per row; the BILLRATE
            ' branch uses them.
            Dim bFlagUserCanEditTimeRate As Boolean = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_time_rate")
            Dim bFlagUserCanEditExpRate As Boolean = Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_expense_rate")
            Dim originalPhaseId As Guid
            Dim taskTypeID As Guid

            ' begin updating the data
            Dim tDataRow As Object
            ' Each iteration edits one slip. A failure inside the Try cancels only that slip's
            ' edits.
            For Each tDataRow In daTimeExpense.Tables(0).Rows
                Try
                    checkapprovebool = False

                    ' billed or draft slips may only be billed or unbilled
                    If updatType = UpdateType.UNBILL OrElse updatType = UpdateType.BILL Then
                    ElseIf tDataRow("completion_image").ToString().ToUpper.Contains("slip_billed.png".ToUpper) OrElse tDataRow("completion_image").ToString().ToUpper.Contains("slip_Draft.png".ToUpper) Then
                        ' Billed and draft slips are frozen for every update type except BILL and
                        ' UNBILL, and the comparison ignores case. For example, an APPROVE on a
                        ' slip showing ../AO_Images/slip_billed.png skips it.
                        Continue For
                    End If

                    ' Case-sensitive match on the file names. A slip in any of these four states
                    ' counts as finished for approval and image purposes.
                    If tDataRow("completion_image").ToString().Contains("slip_complete.png") OrElse _
                    tDataRow("completion_image").ToString().Contains("slip_approved.png") OrElse _
                    tDataRow("completion_image").ToString().Contains("slip_nocharge.png") OrElse _
                    tDataRow("completion_image").ToString().Contains("slip_hold.png") Then
                        checkapprovebool = True
                    End If

                    ' originalPhaseId is reset per row, so a phase from the previous slip is never
                    ' reused for this one.
                    Dim tempID As Guid = Guid.Empty
                    originalPhaseId = Guid.Empty
                    Dim costrate As String = String.Empty
                    Dim jobcodelist As New List(Of Guid)
                    Dim newTaskID As Guid = Guid.Empty
                    ' The templates are declared inside the loop so each row starts with fresh
                    ' [USERID], [PROJECTID] and [ACCOUNTCODE] placeholders. A template already
                    ' filled by an earlier row would have nothing left to replace.
                    Dim sqlMemberBillRate As String = "SELECT isnull(project_member.bill_rate,0) as bill_rate " & _
                                               " FROM project_member WHERE project_member.user_id = '[USERID]'" & _
                                               "AND project_member.project_id = '[PROJECTID]'"

                    ' Default amount of an account code, with NULL read as 0; BILLRATE uses it for
                    ' expense slips.
                    Dim sqlAccountCodeAmount As String = "SELECT isnull( default_amount,0) as default_amount " & _
                                               "FROM account_code WHERE account_code_id ='[ACCOUNTCODE]'"

                    ' users without edit_all may only change their own slips
                    If Not Security.gf_GetOneSecurity(Security.SecModules.TimeExpense, "edit_all") Then
                        ' The user ids are compared as text. A slip with no user fails the match
                        ' and is skipped.
                        If sender.Session("gs_user_id").ToString <> tDataRow("user_id").ToString() Then Continue For
                    End If

                    ' Edits from here to EndEdit are grouped, so the Catch can roll back a partly
                    ' edited slip with CancelEdit.
                    tDataRow.BeginEdit()

                    ' Moves a slip to params.NewProjectID. It makes sure the slip's user, phase,
                    ' job codes, task, task type and task user exist in the target project,
                    ' copying them from the old project by name where missing.
                    If updatType = UpdateType.PROJECT Then
                        Dim pID As Guid
                        ' pID keeps the old project id for the member copy and the approval query.
                        ' A slip without a project is left unchanged by this branch.
                        Guid.TryParse(tDataRow("Project_ID").ToString, pID)

                        If Not pID = Guid.Empty Then
                            ' The project id is written first. If a later step throws, CancelEdit
                            ' restores the old value.
                            tDataRow("Project_ID") = params.NewProjectID

                            ' user check
                            Guid.TryParse(tDataRow("user_id").ToString, tempID)
                            ' The membership check runs only for slips that have a user.
                            If Not (tempID = Guid.Empty) Then
                                ' Copies the user's project_member row from the old project when
                                ' the user is not yet on the new project's team.
                                checkForUser(sender, tempID, params.NewProjectID, pID)
                            End If

                            'phase check
                            Guid.TryParse(tDataRow("Phase_id").ToString, tempID)
                            If Not (tempID = Guid.Empty) Then
                                ' Returns the id of a phase with the same name in the new project,
                                ' or of a newly copied one. When it copies, checkForPhase also
                                ' writes the copy into the row itself.
                                originalPhaseId = checkForPhase(sender, tempID, params.NewProjectID, tDataRow)
                                tDataRow("Phase_id") = originalPhaseId
                                If Not (recalcactualhours.Contains(originalPhaseId)) Then
                                    ' Queues the new phase for recalculation; this branch does not
                                    ' queue the old phase.
                                    recalcactualhours.Add(originalPhaseId)
                                End If
                            End If

                            'jobcode check
                            Guid.TryParse(tDataRow("job_code_id").ToString, tempID)
                            If Not (tempID = Guid.Empty) Then
                                ' Returns the matching or newly created job code in the new
                                ' project. It also fills jobcodelist with that code and any parent
                                ' codes found or created on the way.
                                tempID = checkForJobCode(sender, tempID, params.NewProjectID, tDataRow, jobcodelist)
                                tDataRow("job_code_id") = tempID
                                ' make sure the phase / job code relations exist in the new project
                                If Not (originalPhaseId = Guid.Empty) Then
                                    ' Each collected job code gets a project_phase_job_code link
                                    ' to the new phase, so the phase and its codes stay paired in
                                    ' the new project.
                                    For Each eachnewjobcode As Guid In jobcodelist
                                        If Not eachnewjobcode = Guid.Empty Then
                                            checkForPhaseCodeJoin(sender, originalPhaseId, eachnewjobcode)
                                        End If
                                    Next
                                End If
                            End If

                            'task check
                            If tDataRow("task_id").ToString <> "" Then
                                Guid.TryParse(tDataRow("task_id").ToString, tempID)
                                If Not (tempID = Guid.Empty) Then
                                    ' Finds or copies the task in the new project, filed under the
                                    ' new phase. taskTypeID comes back ByRef holding the source
                                    ' task's type.
                                    newTaskID = checkForTask(sender, tempID, params.NewProjectID, originalPhaseId, taskTypeID)
                                    ' Remembered so the project flag is set once after the loop,
                                    ' not once per slip.
                                    useTasksForTime = True
                                End If
                                ' add the task type to the phase if it is missing
                                If Not (originalPhaseId = Guid.Empty OrElse taskTypeID = Guid.Empty) Then
                                    ' Returns the matching task type under the new phase, copying
                                    ' it when absent, so the task can be repointed to it.
                                    tempID = checkForTaskType(sender, originalPhaseId, taskTypeID)
                                    If Not (tempID = Guid.Empty) Then
                                        ' Repoints the matched or copied task to the task type
                                        ' that exists under the new phase.
                                        gf_ExecuteQuery(CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), _
                                                        "update project_task set project_task_type_id='" & tempID.ToString() & _
                                                        "' where project_task_id='" & newTaskID.ToString() & "'")
                                    End If
                                End If

                                ' add the user to the task if missing
                                Guid.TryParse(tDataRow("user_id").ToString, tempID)
                                If Not (tempID = Guid.Empty OrElse newTaskID = Guid.Empty) Then
                                    ' Assigns the slip's user to the new task when that assignment
                                    ' is missing.
                                    checkForTaskUser(sender, tempID, newTaskID)
                                End If
                            End If

                            ' --------------------------------------------------------------
                            ' check the approval flag of the new project and rebuild the completion image
                            oTE = gf_ExecuteQueryScalar("select isnull(flag_slip_approval,0) as flag_slip_approval from project where project_id='" & params.NewProjectID.ToString & "'", CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                            ' A non-zero flag_slip_approval on the new project leaves the
                            ' completion image alone. The Else rebuilds the image only when that
                            ' project does not use slip approval.
                            If Not (oTE Is Nothing OrElse oTE.ToString = "0") Then

                            Else
                                ' Scalar query over the slips of the old project pID. Its first
                                ' column is 1 when user, phase, job code, hours and bill rate are
                                ' all set, and 0 otherwise. Only the first column of the first
                                ' returned row is used.
                                oTE = gf_ExecuteQueryScalar("SELECT CASE WHEN user_id IS NULL THEN 0 ELSE " & _
                                                                vbTab & vbTab & "CASE WHEN phase_id IS NULL THEN 0 ELSE " & _
                                                                vbTab & vbTab & vbTab & "CASE WHEN job_code_id IS NULL THEN 0 ELSE " & _
                                                                vbTab & vbTab & vbTab & vbTab & vbTab & "CASE WHEN ISNULL(hours,0)= 0 THEN 0 ELSE " & _
                                                                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "CASE WHEN ISNULL(bill_rate,0)= 0 THEN 0 ELSE " & _
                                                                vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "1 " & _
                                                                vbTab & vbTab & vbTab & vbTab & vbTab & "END " & _
                                                                vbTab & vbTab & vbTab & vbTab & "END " & _
                                                                vbTab & vbTab & vbTab & "END " & _
                                                                vbTab & vbTab & "END" & vbTab & " END, Te.[hours], te.bill_rate FROM time_expense TE INNER JOIN project P ON TE.project_id = P.project_id " & _
                                                                "WHERE TE.project_id = '" & pID.ToString() & "'  ", CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                                ' Because the target project needs no approval, an approved slip
                                ' becomes complete, and so does an incomplete one when the query
                                ' yields "1".
                                If tDataRow("completion_image") = "../AO_Images/slip_approved.png" Or (tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png" And oTE = "1") Then
                                    tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            End If

                        End If

                    ElseIf updatType = UpdateType.PHASE Then
                        'phase check
                        Guid.TryParse(tDataRow("phase_id").ToString, originalPhaseId)
                        ' The old phase is queued before the change and the new one after, so both
                        ' phases get their actual hours recalculated.
                        If Not (recalcactualhours.Contains(originalPhaseId)) Then
                            recalcactualhours.Add(originalPhaseId)
                        End If

                        ' Writes the new phase and its display name, adding the phase/job code
                        ' link first. The row is untouched when the phase already equals the
                        ' target.
                        UpdatePhases(sender, tDataRow, params)
                        ' Re-reads the phase after the update. If the phase did not change, the
                        ' Contains check keeps the id from being listed twice.
                        Guid.TryParse(tDataRow("phase_id").ToString, originalPhaseId)
                        If Not (recalcactualhours.Contains(originalPhaseId)) Then
                            recalcactualhours.Add(originalPhaseId)
                        End If
                        ' Slips already complete, approved, no-charge or on hold keep their image.
                        ' All others are re-evaluated with isSlipComplete.
                        If checkapprovebool = False Then
                            If isSlipComplete(tDataRow) Then
                                If tDataRow("completion_image").ToString().ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                ' Any missing field, zero hours or zero bill rate makes the slip
                                ' show as incomplete.
                                tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If

                    ElseIf updatType = UpdateType.BOTHPHJB Then
                        'phase check
                        Guid.TryParse(tDataRow("phase_id").ToString, originalPhaseId)
                        If Not (recalcactualhours.Contains(originalPhaseId)) Then
                            recalcactualhours.Add(originalPhaseId)
                        End If
                        ' Sets phase and job code together. When the job code changes and has a
                        ' single non-zero bill rate, that rate replaces the slip's rate and totals
                        ' are recomputed.
                        UpdatePhasesJobCode(tDataRow, params)
                        Guid.TryParse(tDataRow("phase_id").ToString, originalPhaseId)
                        If Not (recalcactualhours.Contains(originalPhaseId)) Then
                            recalcactualhours.Add(originalPhaseId)
                        End If
                        ' Fills a bill rate only when the slip still has none after the change. It
                        ' tries the account code, then the job code, then the member rate, then
                        ' the user cost rate.
                        updateBillRate(tDataRow, params)
                        If checkapprovebool = False Then
                            If isSlipComplete(tDataRow) Then
                                If tDataRow("completion_image").ToString().ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If

                    ElseIf updatType = UpdateType.JOBCODE Then
                        ' jobcode check
                        If tDataRow("job_code_id").ToString <> params.NewJobCodeID.ToString Then
                            ' Runs only when the job code actually changes. The display name is
                            ' copied from params so the row shows the new code name directly.
                            tDataRow("job_code_id") = params.NewJobCodeID
                            tDataRow("clc_display_jobcodename") = params.NewJobCodeName

                            ' auto set the rate if time slip
                            If tDataRow("slip_type_id").ToString = "1" Then
                                ' Only time slips (slip_type_id "1") take their rate from the job
                                ' code here.
                                costrate = project_job_code.gf_GetBillRate(params.NewJobCodeID).ToString

                                ' -1 is returned if there are multiple records (ambiguous search)
                                Dim rateSet As Decimal = 0.0
                                ' The rate is accepted only when it parses and is neither -1 nor
                                ' 0, so an ambiguous lookup or a code without a rate keeps the
                                ' existing rate. For example, "85" sets bill_rate to 85, while
                                ' "-1" leaves it unchanged.
                                If Decimal.TryParse(costrate, rateSet) AndAlso costrate <> "-1" AndAlso costrate <> "0" Then

                                    tDataRow("bill_rate") = Decimal.Parse(costrate)

                                    ' Recomputes total and total_with_tax from the new rate.
                                    SetTotals(tDataRow)

                                End If
                            End If
                        End If
                        ' Called whether or not the job code changed. It returns at once when the
                        ' slip already has a non-zero rate.
                        updateBillRate(tDataRow, params)
                        If checkapprovebool = False Then
                            If isSlipComplete(tDataRow) Then
                                If tDataRow("completion_image").ToString().ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                    tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                                Else
                                    tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                                End If
                            Else
                                tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png"
                            End If
                        End If

                    ElseIf updatType = UpdateType.BILL Then
                        ' Slips with charge status -1, the status that CHARGESTATUS pairs with the
                        ' hold image, are never billed.
                        If tDataRow("charge_status_id").ToString = "-1" Then Continue For

                        ' Links the slip to the chosen invoice and stores the invoice number for
                        ' display.
                        tDataRow("invoice_id") = params.NewID
                        tDataRow("clc_invoice_number") = params.NewValue
                        tDataRow("completion_image") = "../AO_Images/slip_billed.png"

                    ElseIf updatType = UpdateType.UNBILL Then
                        ' Clears the invoice link and the invoiced amount. The image changes only
                        ' for slips currently shown as billed.
                        tDataRow("invoice_id") = DBNull.Value
                        tDataRow("clc_invoice_number") = DBNull.Value
                        tDataRow("invoiced_amount") = 0

                        ' a billed slip returns to approved or complete
                        If tDataRow("completion_image").ToString().ToUpper.Contains("slip_billed.png".ToUpper) Then
                            ' An unbilled slip goes back to approved when flag_approved is 1 and
                            ' to complete otherwise; for example, flag_approved NULL gives
                            ' complete.
                            If tDataRow("flag_approved").ToString = "1" Then
                                tDataRow("completion_image") = "../AO_Images/slip_approved.png"
                            Else
                                tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                            End If
                        End If

                    ElseIf updatType = UpdateType.APPROVE Then
                        ' Continues only when the charge status is not -1 and the image is
                        ' complete, approved, no-charge or hold. An incomplete slip cannot be
                        ' approved.
                        If Not (tDataRow("charge_status_id").ToString <> "-1" AndAlso checkapprovebool <> False) Then Continue For

                        ' Step 1:  may the user approve slips of this project
                        Dim projectid As Guid
                        Dim checkstr As String
                        ' A slip without a parseable project id cannot be approved.
                        If Guid.TryParse(tDataRow("project_id").ToString, projectid) Then
                            checkstr = "select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & tDataRow("project_id").ToString & "' and user_id='" & sender.Session("gs_user_id").ToString & "'"
                            ' The current user must be a member of the slip's project with
                            ' flag_approve_slips set. An empty result means there is no member
                            ' row.
                            Dim approveFlag As String = gf_ExecuteQueryScalar(checkstr, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                            If String.IsNullOrEmpty(approveFlag) OrElse approveFlag = "0" Then Continue For
                        Else
                            Continue For
                        End If

                        ' Step 2:  does the project require approval
                        checkstr = "select isnull(flag_slip_approval,0) as flag_slip_approval from project where project_id='" & tDataRow("Project_id").ToString & "'"
                        ' Second gate: approval is recorded only on projects that use slip
                        ' approval. On other projects the slip is left as it is.
                        oTE = gf_ExecuteQueryScalar(checkstr, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                        If Not (oTE Is Nothing OrElse oTE.ToString = "0") Then
                            tDataRow("completion_image") = "../AO_Images/slip_approved.png"
                            ' Marks the slip approved; UNBILL reads this flag later to restore the
                            ' approved image.
                            tDataRow("flag_approved") = 1
                            ' The approver comes from the session user and the date from the
                            ' server clock.
                            tDataRow("approved_by_id") = New Guid(sender.Session("gs_user_id").ToString)
                            tDataRow("approved_date") = DateTime.Now
                        End If

                    ElseIf updatType = UpdateType.UNAPPROVE Then
                        ' on an unapprove set the slip to complete, or to no charge
                        If tDataRow("charge_status_id").ToString = "-1" Then Continue For

                        ' Check if the user may approve slips of this project
                        Dim projectid As Guid
                        Dim checkstr As String
                        If Guid.TryParse(tDataRow("project_id").ToString, projectid) Then
                            ' Same membership gate as APPROVE: only members allowed to approve
                            ' slips on this project may unapprove them.
                            checkstr = "select isnull(flag_approve_slips,0) as flag_approve_slips  from project_member where project_id='" & tDataRow("project_id").ToString & "' and user_id='" & sender.Session("gs_user_id").ToString & "'"
                            Dim approveFlag As String = gf_ExecuteQueryScalar(checkstr, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                            If String.IsNullOrEmpty(approveFlag) OrElse approveFlag = "0" Then Continue For
                        Else
                            Continue For
                        End If

                        ' remove the approve flag now.
                        If tDataRow("completion_image").ToString.ToUpper = "../AO_IMAGES/SLIP_APPROVED.PNG" OrElse tDataRow("flag_approved").ToString = "1" Then
                            ' Charge status "0" pairs with the no-charge image. Any other status
                            ' returns the slip to complete.
                            If tDataRow("charge_status_id").ToString = "0" Then
                                tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                            Else
                                tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                            End If
                            ' The approval fields are cleared to NULL, not to 0.
                            tDataRow("flag_approved") = DBNull.Value
                            tDataRow("approved_by_id") = DBNull.Value
                            tDataRow("approved_date") = DBNull.Value
                        End If

                    ElseIf updatType = UpdateType.BILLRATE Then
                        ' --------------------------------------------------------------
                        If (Not bFlagUserCanEditTimeRate) AndAlso (Not bFlagUserCanEditExpRate) Then Exit For

                        ' Reached only when the user may edit time rates, expense rates or both.
                        ' Slips without a user or project cannot get a member or account code
                        ' rate, so they are skipped.
                        If tDataRow("user_id").ToString() = "" OrElse tDataRow("project_id").ToString = "" Then Continue For

                        '------------------------------------------------------------------------------------
                        'SLIP TYPE: time rate,
                        'SECURITY: edit_time_rate
                        '------------------------------------------------------------------------------------
                        If tDataRow("slip_type_id").ToString = "1" Then
                            If Not bFlagUserCanEditTimeRate Then Continue For

                            ' Fills this row's copy of the template. The query returns the user's
                            ' bill rate on the slip's project, with NULL read as 0.
                            sqlMemberBillRate = sqlMemberBillRate.Replace("[USERID]", tDataRow("user_id").ToString)
                            sqlMemberBillRate = sqlMemberBillRate.Replace("[PROJECTID]", tDataRow("Project_id").ToString)
                            ' Stores the member rate returned by the scalar query directly into
                            ' the row.
                            tDataRow("bill_rate") = gf_ExecuteQueryScalar(sqlMemberBillRate, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                            ' Recomputes totals with the member rate.
                            SetTotals(tDataRow)
                        ElseIf tDataRow("slip_type_id").ToString = "2" Then
                            ' Expense slips need the expense-rate right and an account code.
                            If Not bFlagUserCanEditExpRate Then Continue For
                            If tDataRow("account_code_id").ToString() = "" Then Continue For

                            sqlAccountCodeAmount = sqlAccountCodeAmount.Replace("[ACCOUNTCODE]", tDataRow("account_code_id").ToString)

                            ' use the default amount of the account code
                            oTE = gf_ExecuteQueryScalar(sqlAccountCodeAmount, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
                            ' The account code's default amount becomes the rate only when the
                            ' result is non-empty numeric text.
                            If Not (String.IsNullOrEmpty(oTE.ToString()) OrElse Not IsNumeric(oTE)) Then
                                tDataRow("bill_rate") = Decimal.Parse(oTE)
                                SetTotals(tDataRow)
                            End If

                        End If

                        ' Recomputed for every slip that reaches this point, whatever its current
                        ' image, approved slips included.
                        If isSlipComplete(tDataRow) Then
                            If tDataRow("completion_image").ToString().ToUpper.Contains("slip_nocharge.png".ToUpper) Then
                                tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                            Else
                                tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                            End If
                        Else
                            tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png"
                        End If

                    ElseIf updatType = UpdateType.CHARGESTATUS Then
                        ' approved slips keep their charge status
                        If Not tDataRow("completion_image").ToString().Contains("slip_approved.png") Then
                            ' Approved slips keep their charge status; every other slip takes the
                            ' new value as given.
                            tDataRow("charge_status_id") = params.NewValue
                            ' Setting a finished slip to status -1 shows it on hold and clears its
                            ' approval.
                            If checkapprovebool AndAlso params.NewValue = "-1" Then
                                tDataRow("completion_image") = "../AO_Images/slip_hold.png"
                                tDataRow("approved_by_id") = DBNull.Value
                                tDataRow("approved_date") = DBNull.Value
                                tDataRow("flag_approved") = 0
                            Else
                                ' A slip whose image mentions APPROVED in any case keeps its
                                ' image.
                                If Not tDataRow("completion_image").ToString().ToUpper().Contains("APPROVED") Then
                                    ' Examples: a complete slip set to "0" shows no-charge, and
                                    ' set to "1" shows complete. An incomplete slip stays
                                    ' incomplete. A slip that was not finished but now passes
                                    ' isSlipComplete keeps its current image.
                                    If checkapprovebool OrElse isSlipComplete(tDataRow) Then
                                        If checkapprovebool AndAlso params.NewValue = "0" Then
                                            tDataRow("completion_image") = "../AO_Images/slip_nocharge.png"
                                        ElseIf checkapprovebool Then
                                            tDataRow("completion_image") = "../AO_Images/slip_complete.png"
                                        End If
                                    Else
                                        tDataRow("completion_image") = "../AO_Images/slip_Incomplete.png"
                                    End If
                                End If
                            End If
                        End If

                    ElseIf updatType = UpdateType.COSTRATE Then
                        '------------------------------------------------------------------------------------
                        'SLIP TYPE: Time slip,
                        'SECURITY: edit_time_cost
                        '------------------------------------------------------------------------------------
                        tDataRow("cost_rate") = Decimal.Parse(params.NewValue)

                    ElseIf updatType = UpdateType.EMP_PAIDOUT Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        ' Only expense slips (type "2") take the paid-out flag; other slip types
                        ' were skipped just above.
                        tDataRow("flag_employee_paid_out") = 1

                    ElseIf updatType = UpdateType.EMP_NOTPAIDOUT Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        tDataRow("flag_employee_paid_out") = 0

                    ElseIf updatType = UpdateType.EMP_REIMBURSABLE Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        ' Employee reimbursable flag, kept separate from the flag_reimbursable set
                        ' by the REIMBURSABLE types.
                        tDataRow("flag_employee_reimbursable") = 1

                    ElseIf updatType = UpdateType.EMP_NONRREIMBURSABLE Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        tDataRow("flag_employee_reimbursable") = 0

                    ElseIf updatType = UpdateType.REIMBURSABLE Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        ' gf_GetPhasePercentComplete checks flag_reimbursable when it counts
                        ' expense totals toward a phase.
                        tDataRow("flag_reimbursable") = 1

                    ElseIf updatType = UpdateType.NONREIMBURSABLE Then
                        ' expense slips only
                        If tDataRow("slip_type_id").ToString <> "2" Then Continue For

                        tDataRow("flag_reimbursable") = 0

                    ElseIf updatType = UpdateType.APPLYMARKUP Then
                        ' Markup flags apply to every slip type; the markup amount itself is not
                        ' changed.
                        tDataRow("flag_markup") = 1

                    ElseIf updatType = UpdateType.REMOVEMARKUP Then
                        tDataRow("flag_markup") = 0

                    End If
                    ' Commits this row's edits so the adapter sees the row as modified.
                    tDataRow.EndEdit()
                Catch ex As Exception
                    ' drop this slip's partial edits and continue with the next slip
                    tDataRow.CancelEdit()
                End Try
            Next tDataRow

            ' Writes every modified row in one call, using the UPDATE generated by the builder.
            teAdapter.Update(daTimeExpense)

            ' tasks were copied to the new project: the project now uses tasks for time
            If useTasksForTime Then
                useTasksForTime = False
                ' Runs once after the save, for params.NewProjectID, because tasks were found or
                ' copied into that project.
                gf_ExecuteQuery(CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), _
                                "update project set flag_use_tasks_for_time=1 where project_id='" & params.NewProjectID.ToString() & "'")
            End If

            For Each recalcPhaseId As Guid In recalcactualhours
                ' Recalculates actual hours for each touched phase after the save, so the new slip
                ' assignments are counted.
                project_phase.gf_SetPhaseActualHours(recalcPhaseId)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recomputes total and total_with_tax on a slip DataRow. Blank operands become 0. Rate type 1
    ''' gives hours times bill rate, and rate type 2 makes the total equal the bill rate. tax_method
    ''' then adds tax1, and for TWO_RATES also tax2, each as a multiplier of the total. Results are
    ''' rounded to three decimals. Any error, such as a missing column, is swallowed and can leave
    ''' the row partly updated.
    ''' </summary>
    Public Shared Sub SetTotals(ByRef oTimeExpense As System.Data.DataRow)
        Try
            ' Show totals, $0 when hours only are input
            Dim dblTotalTax As Decimal = 0

            ' A DBNull value reads as empty text. Each NULL operand is replaced by 0 before the
            ' arithmetic, which would fail on DBNull.
            If oTimeExpense("total").ToString = "" Then
                oTimeExpense("total") = 0
            End If
            If oTimeExpense("hours").ToString = "" Then
                oTimeExpense("hours") = 0
            End If
            If oTimeExpense("bill_rate").ToString = "" Then
                oTimeExpense("bill_rate") = 0
            End If
            If oTimeExpense("tax1").ToString = "" Then
                oTimeExpense("tax1") = 0
            End If

            If oTimeExpense("tax2").ToString = "" Then
                oTimeExpense("tax2") = 0
            End If

            If oTimeExpense("total_with_tax").ToString = "" Then
                oTimeExpense("total_with_tax") = 0
            End If

            ' update total and total with tax
            If oTimeExpense("rate_type_id").ToString = "1" Then
                ' Late-bound multiply; for example, hours 2.5 and bill_rate 100 give a total of
                ' 250.
                oTimeExpense("total") = oTimeExpense("hours") * oTimeExpense("bill_rate")
            ElseIf oTimeExpense("rate_type_id") = 2 Then
                ' Flat rate: the total equals the bill rate whatever the hours are.
                oTimeExpense("total") = oTimeExpense("bill_rate")
            End If

            If oTimeExpense("tax_method").ToString = "" Then
                ' A missing method is written back as no_tax, so the row carries an explicit
                ' method afterwards.
                oTimeExpense("tax_method") = "no_tax"
            End If

            ' calculate taxes using tax 1 and tax2
            If oTimeExpense("tax_method").ToString.ToUpper <> "NO_TAX" Then
                ' Applies for any method other than NO_TAX, compared without case. For example,
                ' tax1 0.05 on a total of 250 adds 12.5.
                dblTotalTax = oTimeExpense("tax1") * oTimeExpense("total")
            End If

            If oTimeExpense("tax_method").ToString.ToUpper = "TWO_RATES" Then
                ' Only TWO_RATES adds the second rate. Continuing the example, tax2 0.08 adds 20,
                ' so total_with_tax becomes 282.5.
                dblTotalTax += oTimeExpense("tax2") * oTimeExpense("total")
            End If
            oTimeExpense("total_with_tax") = oTimeExpense("total") + dblTotalTax
            ' Rounding happens after total_with_tax is computed, so the tax is taken on the
            ' unrounded total.
            oTimeExpense("total") = System.Math.Round(oTimeExpense("total"), 3)
            oTimeExpense("total_with_tax") = System.Math.Round(oTimeExpense("total_with_tax"), 3)

            ' Only moves a slip down to incomplete: a slip that fails isSlipComplete shows
            ' incomplete, but a complete slip's image is not changed here.
            If Not Time_Expense.IsSlipComplete(oTimeExpense) Then
                oTimeExpense("completion_image") = "../AO_Images/slip_Incomplete.png"
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fill in a bill rate for a slip that has none, after its job code or account code changed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub updateBillRate(ByRef oTimeExpense As System.Data.DataRow, ByVal param As UpdateParamValue)
        ' An error anywhere, such as an empty user_id or project_id, aborts before SetTotals and
        ' leaves the row as it was at that point.
        Try
            Dim strBillrate As String
            strBillrate = oTimeExpense("bill_rate").ToString
            Dim decContractFees As Decimal = 0

            ' A parseable, non-zero rate is kept; only missing or zero rates are filled.
            If Decimal.TryParse(strBillrate, decContractFees) AndAlso Decimal.Parse(oTimeExpense("bill_rate")) <> 0 Then
                ' a bill rate is already provided; nothing to do here.
                Return

            Else
                Dim dtProjectMember As System.Data.DataTable = Nothing
                Dim decRate As Decimal
                ' Reads the member detail for the slip's user on its project up front, for the job
                ' code fallback. Guid.Parse throws on an empty user or project.
                dtProjectMember = Project_Member.gf_GetMemberDetail(Guid.Parse(oTimeExpense("user_id").ToString), Guid.Parse(oTimeExpense("project_id").ToString))

                Dim itemId As Guid

                ' Expense slips that already have an account code try the account code's default
                ' amount first.
                If oTimeExpense("slip_type_id").ToString = "2" AndAlso Guid.TryParse(oTimeExpense("account_code_id").ToString, itemId) Then

                    ' expense slip: look for a bill rate on the account code
                    If Not Guid.TryParse(param.NewValue, itemId) OrElse param.NewValue = Guid.Empty.ToString Then Return

                    ' The account code is taken from param.NewValue, not from the row. An empty or
                    ' non-Guid value ends the method with no rate change.
                    Dim accountCodeDT As DataTable = account_code.gf_GetAccountCodeBillRate(Guid.Parse(param.NewValue))

                    If Not accountCodeDT Is Nothing AndAlso accountCodeDT.Rows.Count > 0 Then
                        Dim strAccountCodeBR = accountCodeDT(0)("default_amount").ToString
                        If Decimal.TryParse(strAccountCodeBR, decContractFees) Then
                            oTimeExpense("bill_rate") = decContractFees
                            ' Returns without calling SetTotals, so totals are not recomputed on
                            ' this account code path.
                            Return
                        End If
                    End If

                End If

                ' If the slip has a job code, use the job code bill rate,
                ' otherwise the bill rate of the project member.
                If Guid.TryParse(oTimeExpense("job_code_id").ToString, itemId) Then

                    ' The job code's rate. A value of -1 or 0 is treated below as no usable job
                    ' code rate.
                    decRate = project_job_code.gf_GetBillRate(Guid.Parse(oTimeExpense("job_code_id").ToString))
                    If Not Decimal.TryParse(strBillrate, decContractFees) OrElse decContractFees = 0 Then

                        ' -1 means ambiguous, 0 means no rate on the job code
                        If decRate = -1 OrElse decRate = 0 Then
                            ' Falls back to the member rate. A member row with a non-numeric rate
                            ' gives 0, and no member row leaves the rate as it was.
                            If Not (dtProjectMember Is Nothing OrElse dtProjectMember.Rows.Count <= 0) Then
                                If Decimal.TryParse(dtProjectMember(0)("bill_rate").ToString, decContractFees) Then
                                    oTimeExpense("bill_rate") = dtProjectMember(0)("bill_rate")
                                Else : oTimeExpense("bill_rate") = 0
                                End If
                            End If
                        Else
                            ' A usable job code rate is taken directly; for example, a job code
                            ' rate of 90 becomes the bill rate.
                            oTimeExpense("bill_rate") = decRate
                        End If

                        ' still no rate: use the cost rate of the user
                        If Not Decimal.TryParse(oTimeExpense("bill_rate").ToString, decContractFees) OrElse decContractFees = 0 Then
                            ' Last fallback: the user's own HR cost rate, or the client default
                            ' cost rate when the user's rate is not numeric.
                            Dim sqlUserCostRate As String = " SELECT user_hr.cost_rate, preferences_user_defaults.cost_rate as default_cost_rate " &
                           "  FROM user_table as usertable, user_hr, preferences_user_defaults " &
                           "  WHERE usertable.user_id = '" & oTimeExpense("user_id").ToString & "' " & _
                           "  AND user_hr.user_hr_id = usertable.user_hr_id  " & _
                           "  AND preferences_user_defaults.ol_client_id = 1"

                            ' Reuses dtProjectMember to hold the user cost-rate row.
                            dtProjectMember = TypeHelper.gf_GetDataTable(sqlUserCostRate)
                            If Not (dtProjectMember Is Nothing OrElse dtProjectMember.Rows.Count <= 0) Then
                                ' For example, cost_rate NULL with default_cost_rate 45 gives a
                                ' bill rate of 45.
                                If Decimal.TryParse(dtProjectMember(0)("cost_rate").ToString, decContractFees) Then
                                    oTimeExpense("bill_rate") = dtProjectMember(0)("cost_rate")
                                ElseIf Decimal.TryParse(dtProjectMember(0)("default_cost_rate").ToString, decContractFees) Then
                                    oTimeExpense("bill_rate") = dtProjectMember(0)("default_cost_rate")
                                Else
                                    oTimeExpense("bill_rate") = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Recomputes totals for whatever rate was settled on, including an unchanged one.
            SetTotals(oTimeExpense)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Moves a slip DataRow to param.NewPhaseID. It first links that phase with the slip's current
    ''' job code so the pair exists, and does nothing when the phase already equals the target.
    ''' Exceptions are swallowed, so a failed link leaves the row unchanged.
    ''' </summary>
    Public Shared Sub UpdatePhases(ByVal sender As System.Web.UI.Page, ByRef teDataRow As System.Data.DataRow, ByVal param As UpdateParamValue)
        ' phase check
        Try
            ' Compared as text, so a NULL phase never equals the target and is always replaced.
            If teDataRow.Item("phase_id").ToString <> param.NewPhaseID.ToString() Then
                Dim newjobcodeid As Guid
                Dim oldjobcodeid As Guid
                Guid.TryParse(teDataRow.Item("phase_id").ToString, oldjobcodeid)
                ' The job code id goes into newjobcodeid. A slip without a job code passes
                ' Guid.Empty to the link check.
                Guid.TryParse(teDataRow.Item("job_code_id").ToString, newjobcodeid)
                ' add phase jobcode relation if the relation does not exist
                checkForPhaseCodeJoin(sender, param.NewPhaseID, newjobcodeid)

                ' The display name is set together with the id, so the row shows the new phase
                ' directly.
                teDataRow.Item("phase_id") = param.NewPhaseID
                teDataRow.Item("clc_display_phasename") = param.NewPhaseName
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Sets phase and job code from Param where they differ, without a phase/job code link check.
    ''' For any slip type, it takes the job code's bill rate when that is a single non-zero rate.
    ''' Unlike UpdatePhases, errors are not caught here and reach gf_Update's per-row Catch.
    ''' </summary>
    Public Shared Sub UpdatePhasesJobCode(ByRef teDataRow As System.Data.DataRow, ByVal Param As UpdateParamValue)

        ' phase check
        If teDataRow.Item("phase_id").ToString <> Param.NewPhaseID.ToString Then
            teDataRow.Item("phase_id") = Param.NewPhaseID
            teDataRow.Item("clc_display_phasename") = Param.NewPhaseName
        End If

        ' jobcode check
        If teDataRow.Item("job_code_id").ToString <> Param.NewJobCodeID.ToString Then
            teDataRow.Item("job_code_id") = Param.NewJobCodeID
            teDataRow.Item("clc_display_jobcodename") = Param.NewJobCodeName

            ' Holds the job code's bill rate as text, despite the variable name.
            Dim costrate As String = project_job_code.gf_GetBillRate(Param.NewJobCodeID).ToString
            Dim decContractFees As Decimal = 0
            ' -1 is returned if there are multiple records (ambiguous search)
            If Decimal.TryParse(costrate, decContractFees) AndAlso costrate <> "-1" AndAlso costrate <> "0" Then

                teDataRow.Item("bill_rate") = Decimal.Parse(costrate)

                ' Totals and the incomplete image follow the new rate.
                SetTotals(teDataRow)

            End If

        End If

    End Sub

    ' ----------------------------------------------------------------------------------
    '   Add the user to the project team if not found
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForUser(ByVal sender As System.Web.UI.Page, ByRef user_ID As Guid,
                                        ByVal ProjectID As Guid) As Guid
        ' Looks up this user's member row on ProjectID. This overload inserts a bare member when
        ' none exists; the four-argument overload copies the old project's member row instead.
        Dim _sqlString As String = "SELECT project_member_id FROM project_member" &
                                    " WHERE " &
                                    " Project_ID = '" & ProjectID.ToString & "' AND " &
                                    " user_id  = '" & user_ID.ToString & "'"
        Dim checkID As String = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        ' No row means the user is not on the team yet. A new project_member with only its ids and
        ' ol_client_id 1 is inserted, and its new id is returned.
        If String.IsNullOrEmpty(checkID) Then
            ' the user is not a member of the project yet
            Dim newUserMmberItem As New project_member
            newUserMmberItem.project_member_id = Guid.NewGuid
            newUserMmberItem.user_id = user_ID
            newUserMmberItem.project_id = ProjectID
            newUserMmberItem.ol_client_id = 1
            newUserMmberItem.Insert_project_member()
            Return newUserMmberItem.project_member_id
        Else
            ' For an existing member, returns the stored id.
            Return Guid.Parse(checkID)
        End If
    End Function

    ' Needs to verify that slip is complete before setting completion_image to "slip_complete.png"
    Public Shared Function isSlipComplete(ByVal teRow As System.Data.DataRow) As Boolean

        ' Required fields are tested as text in order, and the first empty one returns False. The
        ' zero tests match only a value whose text is exactly "0".
        Try
            If teRow("user_id").ToString = "" Then Return False

            If teRow("Project_id").ToString = "" Then Return False

            If teRow("Phase_id").ToString = "" Then Return False

            If teRow("Job_code_id").ToString = "" Then Return False

            If teRow("slip_date").ToString = "" Then Return False

            ' A bill_rate of 0 or NULL returns False, so a slip needs a non-zero rate and non-zero
            ' hours to count as complete.
            If teRow("bill_rate").ToString = "" OrElse teRow("bill_rate").ToString = "0" Then Return False

            If teRow("hours").ToString = "" OrElse teRow("hours").ToString = "0" Then Return False

            ' expense slips need an account code
            If teRow("slip_type_id").ToString = "2" Then
                ' Expense slips also need an account code; time slips do not.
                If teRow("account_code_id").ToString = "" Then Return False
            End If

            Return True

        Catch ex As Exception
            ' A missing column, for example in a table without account_code_id, counts as
            ' incomplete.
            Return False
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR USER
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForUser(ByVal sender As System.Web.UI.Page, ByVal user_id As Guid,
                                        ByVal ProjectID As Guid, ByVal oldProjectID As Guid) As Guid
        ' Returns the user's member id on ProjectID. When none exists, it copies the user's member
        ' row from oldProjectID. It returns Guid.Empty when the user is in neither project or when
        ' any step throws.
        Try
            Dim _sqlString As String = "SELECT * FROM project_Member"
            _sqlString = _sqlString & " WHERE "
            _sqlString = _sqlString & " project_id = '" & ProjectID.ToString & "' and "
            _sqlString = _sqlString & " user_id='" & user_id.ToString & "'"

            Dim daMember As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)

            Dim tDataRow As Object
            Dim member_id As Guid = Guid.Empty

            ' does the project member exist in the new project
            For Each tDataRow In daMember.Rows
                ' Keeps the id of the last matching row. An empty table leaves Guid.Empty, which
                ' triggers the copy.
                Guid.TryParse(tDataRow("project_member_id").ToString, member_id)
            Next
            If member_id = Guid.Empty Then
                ' ----------------------------------------------------------------------------------
                ' copy the project member of the old project
                ' ----------------------------------------------------------------------------------
                _sqlString = "SELECT * FROM project_Member"
                _sqlString = _sqlString & " WHERE "
                _sqlString = _sqlString & " project_id = '" & oldProjectID.ToString & "' and "
                _sqlString = _sqlString & " user_id='" & user_id.ToString & "'"

                daMember = TypeHelper.gf_GetDataTable(_sqlString)
                Dim old_member As Project_member = Nothing
                Dim newMember As Guid
                ' Only the first old member row is copied (Exit For). Its values come across with
                ' a new id, the new project and current dates.
                For Each tDataRow In daMember.Rows
                    old_member = New Project_member
                    TypeHelper.gf_FillObjectProperties(old_member, tDataRow)
                    old_member.project_id = ProjectID
                    old_member.project_member_id = Guid.NewGuid
                    old_member.modify_date = DateTime.Now
                    old_member.create_date = DateTime.Now
                    ' Creator and modifier are the session user. A non-Guid session value leaves
                    ' created_by_id as Guid.Empty.
                    Guid.TryParse(sender.Session("gs_user_id").ToString, old_member.created_by_id)
                    old_member.modified_by_id = old_member.created_by_id
                    old_member.Insert_project_member()
                    newMember = old_member.project_member_id
                    Exit For
                Next
                ' Guid.Empty when the user had no row in the old project either.
                Return newMember
            Else
                Return member_id
            End If

        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR PHASES AGAINST DATA TABLE
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForPhase(ByVal sender As System.Web.UI.Page, ByVal project_phase_id As Guid,
                                                     ByVal NewProjectID As Guid, ByRef teRow As System.Data.DataRow) As Guid
        ' Matches by phase name: reads the source phase, then looks for a phase with the same
        ' upper-cased name in the new project. Single quotes are doubled so names containing an
        ' apostrophe stay inside the SQL literal.
        Try
            Dim _sqlString As String = "SELECT * FROM project_phase" _
                                        & " WHERE ol_client_id = 1 AND " _
                                        & "project_phase_id = '" _
                                        & project_phase_id.ToString & "'"
            ' Only phases with ol_client_id 1 are found. Any other source phase yields no rows.
            Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
            Dim tDataRow As Object
            Dim DupearePhase As Object = Nothing

            Dim foundPhaseID As Guid = Guid.Empty
            For Each tDataRow In tTable.Rows
                _sqlString = "SELECT project_phase_id FROM project_phase WHERE ol_client_id = 1 AND " & _
                    "upper(phase_name) = '" & tDataRow("phase_name").ToString.ToUpper.Replace("'", "''") & _
                    "' AND project_id = '" & NewProjectID.ToString & "'"

                ' When the source phase has no row, DupearePhase stays Nothing. The ToString below
                ' then throws, and the Catch turns that into Guid.Empty.
                DupearePhase = gf_ExecuteQueryScalar(_sqlString,
                                                     CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
            Next

            'Check if a phase with the same name exists
            If String.IsNullOrEmpty(DupearePhase.ToString) Then

                ' Copies the phase and its parent chain into the new project, writes the copy into
                ' the row and returns its id.
                Dim newPhase As project_phase = createPhaseWithParentPhase(sender, project_phase_id, NewProjectID, False)
                teRow("Phase_id") = newPhase.project_phase_id
                teRow("clc_display_phasename") = newPhase.phase_name
                Return newPhase.project_phase_id
            Else
                ' A same-named phase exists: its id is returned, and the caller updates the row.
                Return Guid.Parse(DupearePhase)
            End If

        Catch ex As Exception
            Return Guid.Empty
        End Try
    End Function

    ''' <summary>
    ''' Copies one phase into projectid and, recursively, each of its ancestors, linking every copy
    ''' to its copied parent. Ancestors are always copied, never matched by name, and isparent marks
    ''' the copies that are parents. Returns Nothing when the phase id has no row.
    ''' </summary>
    Public Shared Function createPhaseWithParentPhase(ByVal sender As System.Web.UI.Page, ByVal phase_id As Guid, ByVal projectid As Guid, ByVal isparent As Boolean) As project_phase

        Dim _sqlString As String = "SELECT * FROM project_phase" _
                                        & " WHERE ol_client_id = 1 AND " _
                                        & "project_phase_id = '" _
                                        & phase_id.ToString & "'"
        Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
        Dim tDataRow As Object
        Dim phase As project_phase = Nothing
        For Each tDataRow In tTable.Rows
            ' Passes the whole single-row table; CreatePhase inserts a copy of its first row.
            phase = CreatePhase(sender, tTable, projectid, isparent)
            If Not tDataRow("Parent_id").ToString = "" Then
                ' The recursion ends at a phase whose Parent_id is empty.
                Dim parentphase As project_phase = createPhaseWithParentPhase(sender, Guid.Parse(tDataRow("Parent_id").ToString), projectid, True)
                If Not parentphase Is Nothing Then
                    phase.parent_id = parentphase.project_phase_id
                End If
            End If
            ' A second write after the insert in CreatePhase, needed to store the parent_id
            ' assigned above.
            phase.Update_project_phase(phase.project_phase_id, False)
        Next

        Return phase
    End Function

    ''' <summary>
    ''' Inserts a copy of the first row of tTable into newProjectID with a fresh id, the active flag
    ''' set, ol_client_id 1 and the next sort order. Returns Nothing for an empty table.
    ''' </summary>
    Public Shared Function CreatePhase(ByVal sender As System.Web.UI.Page, ByVal tTable As System.Data.DataTable, _
                                       ByVal newProjectID As Guid, ByVal isparent As Boolean) As project_phase

        Dim objPhase As Object
        For Each objPhase In tTable.Rows
            Dim phase As New project_phase
            TypeHelper.gf_FillObjectProperties(phase, objPhase)
            phase.project_id = newProjectID
            phase.project_phase_id = Guid.NewGuid
            phase.phase_name = objPhase("phase_name")
            phase.flag_active = 1
            phase.ol_client_id = 1
            If isparent Then phase.node_has_children = 1

            Dim sql As String = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & _
            newProjectID.ToString & "';"
            ' Highest sort_order among the target project's phases.
            Dim sortorder As String = gf_ExecuteQueryScalar(sql, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

            ' For example, when the highest sort_order is 7 the copy gets 8. A project with no
            ' phases, which gives an empty result, gets 1.
            If sortorder = "" Then
                phase.sort_order = 1
            Else
                phase.sort_order = CInt(sortorder) + 1
            End If
            phase.Insert_project_phase(True)
            ' Returns inside the loop, so only the first row is ever copied.
            Return phase
        Next objPhase
        Return Nothing
    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR JOBCODE AGAINST DATA TABLE
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForJobCode(ByVal sender As System.Web.UI.Page, ByVal project_job_code_id As Guid,
                                                     ByVal NewProjectID As Guid, ByRef TRow As System.Data.DataRow,
                                            ByRef jobcodelist As Collections.Generic.List(Of Guid)) As Guid
        ' Returns the job code with the same trimmed, upper-cased name in the new project, or a
        ' newly created copy, and Guid.Empty on any error. jobcodelist collects the codes found or
        ' created so the caller can link each one to the slip's phase.
        Try
            Dim _sqlString As String = "SELECT *  FROM project_job_code" _
                                        & " WHERE ol_client_id = 1 AND " _
                                        & "project_job_code_id  = '" _
                                        & project_job_code_id.ToString & "'"
            Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
            Dim tDataRow As Object
            Dim id As String = String.Empty
            Dim gid As Guid
            For Each tDataRow In tTable.Rows
                ' Names are compared trimmed and upper-cased on both sides, with apostrophes
                ' doubled.
                _sqlString = "SELECT project_job_code_id FROM project_job_code WHERE" _
                                                & " rtrim(ltrim(upper(job_code_name))) =  '" & tDataRow("job_code_name").ToString.ToUpper.Trim.Replace("'", "''") _
                                                & "' AND project_id = '" & NewProjectID.ToString & "'"

                'Get the new Job CodeID
                id = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

                ' Only a matched code that has a parent in the source project triggers the parent
                ' check, and the result of that check is not used here.
                If Guid.TryParse(id, gid) AndAlso
                    Guid.TryParse(tDataRow("Parent_id").ToString, gid) Then
                    checkjobCodeParent(sender, Guid.Parse(tDataRow("Parent_id").ToString), tDataRow("job_code_name").ToString, NewProjectID, jobcodelist)
                End If
            Next

            'Check if a job code with the same name exists
            If String.IsNullOrEmpty(id) Then
                'No Job Code Exist.  We have to create one
                Dim newCode As project_job_code = Nothing

                ' No match: copies the code with its ancestors and writes the copy into the row.
                newCode = createJobCodeWithParent(project_job_code_id, NewProjectID, False, jobcodelist)
                TRow("job_code_id") = newCode.project_job_code_id
                TRow("clc_display_jobcodename") = newCode.job_code_name
                Return newCode.project_job_code_id
            Else
                ' An existing code is added to the list once.
                If Guid.TryParse(id, gid) AndAlso Not jobcodelist.Contains(New System.Guid(id)) Then
                    jobcodelist.Add(Guid.Parse(id))
                End If
                Return Guid.Parse(id)
            End If
        Catch ex As Exception
            ' Any failure, including a missing source row, gives Guid.Empty, which gf_Update then
            ' writes into job_code_id.
            Return Guid.Empty
        End Try

    End Function

    ''' <summary>
    ''' Walks up a job code's parent chain in the target project. For the given code, which is a
    ''' parent in the source project, it looks for a parent-type code with the same name and checks
    ''' that codeName exists under it. Missing links are filled by copying project_job_code_id with
    ''' its ancestors. Matched parents go into jobcodelist, and the walk recurses to the
    ''' grandparent. Errors are swallowed.
    ''' </summary>
    Public Shared Function checkjobCodeParent(ByVal sender As System.Web.UI.Page, ByVal project_job_code_id As Guid,
                                              ByVal codeName As String, ByVal projectid As Guid,
                                              ByRef jobcodelist As Collections.Generic.List(Of Guid)) As Guid
        Try

            Dim _sqlString As String = "SELECT *  FROM project_job_code" & _
            " WHERE " & _
            " project_job_code_id  = '" & project_job_code_id.ToString & "'"
            Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
            Dim tDataRow As Object
            Dim parentid, canditate As String
            For Each tDataRow In tTable.Rows

                ' If the parent exists check that the parent/child relation still exists in the new project
                ' If it does not, create a parent/child entry for that parent
                _sqlString = "SELECT project_job_code_id FROM project_job_code WHERE" _
                                           & " node_has_children=1 and rtrim(ltrim(upper(job_code_name))) =  '" & tDataRow("job_code_name").ToString.ToUpper.Trim.Replace("'", "''") _
                                            & "' AND project_id = '" & projectid.ToString & "'"

                ' Parent candidates must have node_has_children = 1.
                parentid = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

                Dim parsedGuid As New Guid
                If Guid.TryParse(parentid, parsedGuid) Then
                    ' Test whether the parent has the same child code in the new project
                    _sqlString = "SELECT project_job_code_id FROM project_job_code WHERE" _
                    & " Parent_ID='" & parentid & "' and rtrim(ltrim(upper(job_code_name))) =  '" & codeName.ToUpper.Trim.Replace("'", "''") _
                    & "' AND project_id = '" & projectid.ToString & "'"

                    canditate = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

                    ' The parent exists but has no child named codeName, so the given code is
                    ' copied with its ancestors.
                    If Not Guid.TryParse(canditate, parsedGuid) Then
                        ' Child does not exist.
                        Dim newCode As project_job_code = Nothing

                        newCode = createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist)
                        Return newCode.project_job_code_id
                    Else
                        'Add the job code to the list of codes that exist, therefore do not need to be created
                        If Not jobcodelist.Contains(New System.Guid(parentid)) Then
                            ' Records the matched parent so the caller links it to the phase as
                            ' well.
                            jobcodelist.Add(New System.Guid(parentid))
                        End If
                        ' check if the grandparent exists in the new project
                        If Guid.TryParse(tDataRow("parent_id").ToString(), parsedGuid) Then
                            ' Recurses one level up, passing this parent's name as the child to
                            ' look for under the grandparent.
                            Return checkjobCodeParent(sender, Guid.Parse(tDataRow("parent_id").ToString()), tDataRow("job_code_name").ToString(), projectid, jobcodelist)
                        End If
                    End If
                Else
                    ' Parent does not exist
                    Dim newCode As project_job_code = Nothing
                    ' No matching parent in the target project, so the given code is copied with
                    ' its ancestors.
                    newCode = createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist)
                    Return newCode.project_job_code_id
                End If
            Next

            ' Reached when the source code had no row, which leaves parentid unset; a copy is then
            ' attempted.
            If String.IsNullOrEmpty(parentid) Then
                Dim newCode As project_job_code = Nothing
                newCode = createJobCodeWithParent(project_job_code_id, projectid, False, jobcodelist)
                Return newCode.project_job_code_id
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Job code counterpart of createPhaseWithParentPhase. It copies the code and each ancestor,
    ''' links every copy to its copied parent, and adds every copy to jobcodelist.
    ''' </summary>
    Public Shared Function createJobCodeWithParent(ByVal project_job_code_id As Guid,
                                                   ByVal projectid As Guid, ByVal isparent As Boolean,
                                                   ByRef jobcodelist As Collections.Generic.List(Of Guid)) As project_job_code
        Dim _sqlString As String = "SELECT *  FROM project_job_code" _
                                & " WHERE ol_client_id = 1 AND " _
                                & "project_job_code_id  = '" _
                                & project_job_code_id.ToString & "'"
        Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
        Dim tDataRow As Object
        Dim jobCode As project_job_code = Nothing
        For Each tDataRow In tTable.Rows

            ' The copy is inserted before its parent is known; the later update stores parent_id.
            jobCode = createJobCode(tTable, projectid, isparent)

            If Not tDataRow("Parent_id").ToString = "" Then
                Dim parentJobCode As project_job_code = createJobCodeWithParent(Guid.Parse(tDataRow("Parent_id").ToString), projectid, True, jobcodelist)
                If Not parentJobCode Is Nothing Then
                    jobCode.parent_id = parentJobCode.project_job_code_id
                End If
            End If
            ' A second write that stores the parent link on the inserted copy.
            jobCode.Update_project_job_code(jobCode.project_job_code_id)
        Next

        ' Every recursion level adds its own copy, so a code with two ancestors adds three ids to
        ' the list.
        If Not jobcodelist.Contains(jobCode.project_job_code_id) Then
            jobcodelist.Add(jobCode.project_job_code_id)
        End If

        Return jobCode
    End Function

    ''' <summary>
    ''' Inserts a copy of the first row of tTable into newProjectID with a fresh id, the active
    ''' flag, ol_client_id 1 and the current modify date. It is declared without a return type, so
    ''' callers receive the copy as Object.
    ''' </summary>
    Public Shared Function createJobCode(ByVal tTable As System.Data.DataTable,
                                          ByVal newProjectID As Guid, ByVal isparent As Boolean)
        Dim objJobCode As Object
        For Each objJobCode In tTable.Rows
            Dim jobCode As New project_job_code
            TypeHelper.gf_FillObjectProperties(jobCode, objJobCode)
            jobCode.flag_active = 1
            jobCode.project_id = newProjectID
            jobCode.job_code_name = objJobCode("job_code_name")
            jobCode.project_job_code_id = Guid.NewGuid
            jobCode.modify_date = DateTime.Now
            jobCode.ol_client_id = 1
            ' flag_cap is normalized: "1" stays 1, and anything else, NULL included, becomes 0.
            If objJobCode("flag_cap").ToString = "1" Then
                jobCode.flag_cap = 1
            Else
                jobCode.flag_cap = 0
            End If
            ' node_has_children is set to 1 only on copies made as parents.
            If isparent Then jobCode.node_has_children = 1
            jobCode.Insert_project_job_code()
            Return jobCode
        Next objJobCode
    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR PHASE CODE JOIN
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForPhaseCodeJoin(ByVal sender As System.Web.UI.Page, ByVal Phase_id As Guid,
                                                     ByVal jobcode_ID As Guid) As Guid
        ' Ensures a project_phase_job_code link exists between the phase and the job code. Returns
        ' the existing or new link id, or Guid.Empty on error.
        Try
            Dim _sqlString As String = "SELECT project_phase_job_code_id FROM project_phase_job_code" _
                                                          & " WHERE " _
                                                          & " project_phase_id = '" & Phase_id.ToString & "' AND " _
                                                          & " project_job_code_id  = '" & jobcode_ID.ToString & "'"
            Dim checkID As String = gf_ExecuteQueryScalar(_sqlString,
                                                          CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

            ' A new link gets a fresh id and ol_client_id 1.
            If String.IsNullOrEmpty(checkID) Then
                ' the relation does not exist yet
                Dim newproject_phase_job_code As New project_phase_job_code

                newproject_phase_job_code.project_phase_job_code_id = Guid.NewGuid
                newproject_phase_job_code.project_job_code_id = jobcode_ID
                newproject_phase_job_code.ol_client_id = 1
                newproject_phase_job_code.project_phase_id = Phase_id
                newproject_phase_job_code.Insert_project_phase_job_code()
                Return newproject_phase_job_code.project_phase_job_code_id
            Else
                Return Guid.Parse(checkID)
            End If
        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR TASK
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForTask(ByVal sender As System.Web.UI.Page, ByVal project_task_id As Guid,
                                                     ByVal NewProjectID As Guid, ByVal newPhaseID As Guid, ByRef taskTypeID As Guid) As Guid
        ' Finds a task with the same upper-cased name in the new project, or copies the source
        ' task into it under newPhaseID. taskTypeID returns the source task's type id either way.
        ' There is no Try here, so errors reach gf_Update's per-row Catch.
        Dim _sqlString As String = "SELECT *  FROM project_task" _
                                    & " WHERE ol_client_id = 1 AND " _
                                    & "project_task_id   = '" _
                                    & project_task_id.ToString & "'"
        Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
        Dim id As Object = Nothing

        For Each objTask In tTable.Rows
            ' search for this task in the new project

            _sqlString = "SELECT project_task_id FROM project_task WHERE ol_client_id = 1 AND " & _
                        "  upper(task) =  '" & objTask("task").ToString.ToUpper.Replace("'", "''") _
                        & "' AND project_id = '" & NewProjectID.ToString & "'"
            ' Set ByRef before the lookup, so the caller gets the type even when an existing task
            ' is reused.
            Guid.TryParse(objTask("project_task_type_id").ToString, taskTypeID)
            id = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
        Next objTask

        ' A source task id with no row leaves id as Nothing, and this ToString then throws.
        If String.IsNullOrEmpty(id.ToString) Then
            'create a current task
            Dim objTask As project_task = Nothing
            Dim objTask2 As Object
            For Each objTask2 In tTable.Rows
                objTask = New project_task
                TypeHelper.gf_FillObjectProperties(objTask, objTask2)
                objTask.project_id = NewProjectID
                objTask.project_task_id = Guid.NewGuid
                ' The copy starts at sort order 0 with status Pending, created and modified by the
                ' session user.
                objTask.sort_order = 0
                objTask.status = "Pending"
                objTask.create_date = DateTime.Now
                objTask.modify_date = DateTime.Now
                objTask.created_by_id = Guid.Parse(CStr(sender.Session("gs_user_id")))
                objTask.modified_by_id = Guid.Parse(CStr(sender.Session("gs_user_id")))
                ' Here ol_client_id comes from the session, while the other copy helpers set it to
                ' 1.
                objTask.ol_client_id = sender.Session("gs_ol_client").ToString
                taskTypeID = objTask.project_task_type_id
                objTask.phase_id = newPhaseID
                objTask.Insert_project_task()
                ' Returns inside the loop, so only the first source row is copied.
                Return objTask.project_task_id
            Next

        Else
            Return Guid.Parse(CStr(id))
        End If
    End Function

    ' ----------------------------------------------------------------------------------
    '   CHECK FOR TASK TYPE
    ' ----------------------------------------------------------------------------------
    Public Shared Function checkForTaskType(ByVal sender As System.Web.UI.Page, ByVal project_phase_id As Guid,
                                            ByVal tasktypeid As Guid) As Guid
        ' Matches a task type by upper-cased description under project_phase_id, copying the
        ' source type into that phase when absent. Returns Guid.Empty on any error, and gf_Update
        ' then skips the task update.
        Try
            Dim _sqlString As String = "SELECT * FROM project_task_type WHERE ol_client_id = 1" _
                                        & " AND project_task_type_id = '" & tasktypeid.ToString & "'"
            Dim tTable As System.Data.DataTable = TypeHelper.gf_GetDataTable(_sqlString)
            Dim id As Object = Nothing
            For Each objPT In tTable.Rows
                ' search for this task type in the new phase
                _sqlString = "SELECT project_task_type_id FROM project_task_type WHERE" & _
                            "    upper(description) =  '" & objPT("description").ToString.ToUpper.Replace("'", "''") _
                            & "' AND project_phase_id = '" & project_phase_id.ToString & "'"
                id = gf_ExecuteQueryScalar(_sqlString, CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))
            Next objPT

            If String.IsNullOrEmpty(id.ToString) Then
                'create a current task type
                Dim objTaskType As project_task_type = Nothing
                Dim objTaskType2 As Object
                For Each objTaskType2 In tTable.Rows
                    objTaskType = New project_task_type
                    TypeHelper.gf_FillObjectProperties(objTaskType, objTaskType2)
                    ' The copy is attached to the target phase with a fresh id; its other values
                    ' come from the source row.
                    objTaskType.project_phase_id = project_phase_id
                    objTaskType.project_task_type_id = Guid.NewGuid

                    objTaskType.Insert_project_task_type()
                    Return objTaskType.project_task_type_id
                Next
            Else
                Return Guid.Parse(CStr(id))
            End If
        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function

    ' ----------------------------------------------------------------------
    ' ADD USER TO PROJECT task if not found
    ' ----------------------------------------------------------------------
    Public Shared Function checkForTaskUser(ByVal sender As System.Web.UI.Page, ByVal user_id As Guid,
                                            ByVal taskid As Guid) As Guid
        ' Ensures the user is assigned to the task, returning the existing or new
        ' project_task_user id.
        Dim _sqlString As String = "SELECT project_task_user_id FROM project_task_user" _
                                & " WHERE " _
                                & " user_id = '" & user_id.ToString & "' AND " _
                                & " task_id = '" & taskid.ToString & "'"
        Dim checkID As String = gf_ExecuteQueryScalar(_sqlString,
                                                     CType(sender.Session("cnGlobal"), System.Data.SqlClient.SqlConnection))

        If String.IsNullOrEmpty(checkID) Then
            ' the user is not assigned to the task yet
            Dim newproject_task_user As New project_task_user

            newproject_task_user.project_task_user_id = Guid.NewGuid
            newproject_task_user.task_id = taskid
            newproject_task_user.user_id = user_id
            ' The new assignment carries only its id, the task and the user.
            newproject_task_user.Insert_project_task_user()
            Return newproject_task_user.project_task_user_id
        Else
            Return Guid.Parse(checkID)
        End If
    End Function

    ''' <summary>
    ''' Returns the finalized invoices of a project, newest first, each with an added InvoiceDtl
    ''' display label.
    ''' </summary>
    Public Shared Function gf_GetProjectInvoicesForTEUpdate(ByVal projectID As Guid) As DataTable

        Try
            Dim sqlSelect As String =
                "SELECT invoice.invoice_id, invoice.invoice_number,invoice_date, invoice.invoice_amount, invoice.invoice_id  FROM Invoice " & _
                "WHERE invoice.project_id = '" & projectID.ToString() & "' AND invoice.flag_finalized = 1  ORDER BY invoice.invoice_date DESC"

            Dim dtProjectInvoices As DataTable = TypeHelper.gf_GetDataTable(sqlSelect)


            ' Adds a computed text column after the rows are loaded.
            dtProjectInvoices.Columns.Add(New DataColumn("InvoiceDtl", GetType(String)))
            For Each drInvoice As Object In dtProjectInvoices.Rows
                ' Label shape: [date]:[invoice number];[amount], with the date and the two-decimal
                ' amount formatted by AOCulture.
                drInvoice("InvoiceDtl") = "[" & AOCulture.gf_ApplyDateFormat(drInvoice("invoice_date").ToString()) & "]:[" & _
                                           drInvoice("invoice_number").ToString() & "];[" & _
                                           AOCulture.gf_ApplyCurrencyFormat(drInvoice("invoice_amount").ToString(), 2) & "]"

            Next


            Return dtProjectInvoices

        Catch ex As Exception
            ' Any failure returns Nothing instead of an empty table, so callers must check for
            ' Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Active projects with ol_client_id 1, labelled "number: name" and sorted by that label.
    ''' Returns Nothing on error.
    ''' </summary>
    Public Shared Function gf_GetProjectForTEUpdate() As DataTable
        Try
            ' status is compared upper-cased, so Active and ACTIVE both match.
            Dim sqlSelectString As String = "SELECT DISTINCT(project_id) as project_id, project_number + ': ' + project_name as project_name FROM project WHERE " & _
                       "ol_client_id = 1 AND upper(status) = 'ACTIVE' ORDER BY project_name ASC"
            Return TypeHelper.gf_GetDataTable(sqlSelectString)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the primary keys of tabe in session "slipsNavigationID" as one quoted,
    ''' comma-separated string, and optionally collects the distinct project and phase ids. For
    ''' example, two rows give "'id1','id2'". An empty or Nothing table stores the text of
    ''' Guid.Empty.
    ''' </summary>
    Public Shared Sub gf_SetSessionSlipsID(ByRef sender As Page, ByRef tabe As DataTable, Optional ByVal PK As String = "time_expense_id",
                                           Optional filllist As Boolean = False, Optional ByRef ProjectList As List(Of String) = Nothing,
                                           Optional ByRef PhaseList As List(Of String) = Nothing)
        Try
            If tabe Is Nothing OrElse tabe.Rows.Count = 0 Then
                sender.Session("slipsNavigationID") = Guid.Empty.ToString
            ElseIf tabe.Rows.Count > 0 Then

                ' Lambda that quotes one row's key. When filllists is True it also appends the
                ' row's project and phase ids, if they are Guids not yet listed.
                Dim fillLambda = Function(r As DataRow, filllists As Boolean, ByRef ProjectList1 As List(Of String), ByRef PhaseList1 As List(Of String)) As String
                                     Dim agId As Guid
                                     If filllists Then
                                         If Guid.TryParse(r("project_id").ToString, agId) AndAlso Not ProjectList1.Contains(r("project_id").ToString) Then
                                             ProjectList1.Add(r("project_id").ToString.Trim)
                                         End If
                                         If Guid.TryParse(r("phase_id").ToString, agId) AndAlso Not PhaseList1.Contains(r("phase_id").ToString) Then
                                             PhaseList1.Add(r("phase_id").ToString.Trim)
                                         End If
                                     End If
                                     ' Field(Of Nullable(Of Guid)) lets a NULL key through, and it
                                     ' becomes '' in the list.
                                     Return "'" & r.Field(Of Nullable(Of Guid))(PK).ToString & "'"
                                 End Function
                Dim newProjectList As New List(Of String)
                Dim newPhaseList As New List(Of String)

                ' Select calls the lambda once per row while the string is built, which fills the
                ' lists as a side effect.
                Dim slips As String = String.Join(",", tabe.AsEnumerable().Select(Function(r) fillLambda(r, filllist, newProjectList, newPhaseList)).ToArray())

                ' Both ByRef lists are replaced by new lists, which are empty when filllist is
                ' False.
                ProjectList = newProjectList
                PhaseList = newPhaseList
                ' The session value stays as it was if the join yields an empty string.
                If Not String.IsNullOrEmpty(slips) Then
                    sender.Session("slipsNavigationID") = slips
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the user's time-expense rights, each with a label, into the value of the HiddenField
    ''' "hdnsec" on the page.
    ''' </summary>
    Public Shared Sub SetUserSecurity(ByRef sender As Page)
        Try
            ' time entry security component
            Dim security() As String = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.TimeExpense)

            ' slips ACTIONS
            Dim strSecurities As New Dictionary(Of String, String)
            ' Maps each right key to its label. Keys must match the first ;-separated part of each
            ' entry returned by gf_getSecurity.
            strSecurities.Add("delete", "Delete Time/Expense Slip(s)")
            strSecurities.Add("view_values", "View Slip Values")
            strSecurities.Add("no_change", "No Change Employee Warning")
            strSecurities.Add("mark_unbilled", "Mark Slip(s) as Unbilled")
            strSecurities.Add("mark_billed", "Mark Slip(s) as Billed")
            strSecurities.Add("mark_reimbursable", "Mark Slip(s) as Employee Reimbursable")
            strSecurities.Add("mark_approved", "Mark Slip(s) as Approved")
            strSecurities.Add("edit_team", "Select Project Team Members to Approve Slips")
            strSecurities.Add("edit_tax", "Edit Time/Expense Slip Tax")
            strSecurities.Add("edit_time_rate", "Edit Time Slip(s) Bill Rate")
            strSecurities.Add("edit_time_cost", "Edit Time Slip(s) Cost Rate")
            strSecurities.Add("edit_expense_cost", "Edit Expense Slip(s) Cost Rate")
            strSecurities.Add("edit_all", "Edit All User Slips")
            strSecurities.Add("edit_charge", "Mark Slip(s) as Non Reimbursable")
            strSecurities.Add("mark_paid_out", "Mark as Paid Out to Employee")
            strSecurities.Add("mark_apply_markup", "Apply Markup")
            strSecurities.Add("change_phase_code", "Change Phase & Code")
            strSecurities.Add("delete_all", "Delete Slips (others)")
            strSecurities.Add("delete_list", "Delete Slips (entire foundset)")
            strSecurities.Add("view_all", "View Slips (others)")
            strSecurities.Add("view_hours_all", "View Hours (others)")
            strSecurities.Add("edit_charge_status", "Edit slip(s) Charge Status")
            strSecurities.Add("edit_expense_rate", "Edit Expense Slip(s) Bill Rate")
            strSecurities.Add("mark_reimbursable_after_AB", "Mark Slip(s) as Employee Reimbursable After Approval/Billed")
            strSecurities.Add("mark_paid_out_after_AB", "Mark Slip(s) as Employee Paid Out After Approval/Billed")
            'end slip

            For iCtr As Short = 0 To security.Length - 1
                ' Null entries are left as they are, and String.Join turns them into empty parts.
                If security(iCtr) IsNot Nothing Then
                    ' For example, "edit_all;1" becomes "edit_all;1;Edit All User Slips". A key
                    ' missing from the dictionary throws, and the Catch then leaves the hidden
                    ' field untouched.
                    security(iCtr) = security(iCtr) & ";" & strSecurities(security(iCtr).Split(";"c)(0))
                End If
            Next


            ' Entries are joined with "#". The page must contain a HiddenField with id hdnsec.
            CType(sender.FindControl("hdnsec"), HiddenField).Value = String.Join("#", security)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the fraction of a phase's fee budget already used. Summed totals of time slips and
    ''' reimbursable expense slips are divided by the fixed fee budget for non-hourly phases, or by
    ''' the hourly fee budget for hourly phases. The result is 0 when the matching budget is 0. For
    ''' example, 2500 against a fixed budget of 10000 returns 0.25.
    ''' </summary>
    Public Shared Function gf_GetPhasePercentComplete(ByVal projectid As String, ByVal phaseID As String) As Single
        Dim dConnection As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Dim dTransaction As SqlClient.SqlTransaction
        Dim dCommand As SqlClient.SqlCommand
        Dim projId As Guid
        Try
            With dConnection
                If .State = ConnectionState.Closed Then .Open()
                ' The query only reads, inside a transaction that disposing the connection ends.
                dTransaction = dConnection.BeginTransaction

                Try
                    dCommand = dConnection.CreateCommand
                    projId = Guid.NewGuid()
                    With dCommand
                        ' The inner query sums totals per phase across all slips, then matches the
                        ' phase by id and project. A phase with no qualifying slips returns no
                        ' row, so the result is 0.
                        .CommandText = " SELECT top(1) CASE WHEN ISNULL(budget_fees_fixed,0) > 0 AND ISNULL(flag_hourly_fee,0) = 0 " &
                                       "THEN ISNULL(te.FeeExp,0)/budget_fees_fixed " &
                                       "ELSE CASE WHEN ISNULL(budget_fees_hourly,0) > 0 AND ISNULL(flag_hourly_fee,0) = 1 " &
                                       "THEN ISNULL(te.FeeExp,0)/budget_fees_hourly " &
                                       "ELSE 0 " &
                                       "END " &
                                       "END  As ActPerc " &
                                       "From project_phase pp " &
                                       "Inner JOIN (SELECT SUM(ISNULL(total, 0)) As FeeExp, phase_id " &
                                       "FROM time_expense WHERE (slip_type_id = 1) OR " &
                                       " (slip_type_id = 2 AND flag_reimbursable=1) GROUP BY phase_id) te ON pp.project_phase_id=te.phase_id Where " &
                                       "pp.project_phase_id = @phase_id " &
                                       "And  pp.Project_id=@project_id ORDER BY sort_order"

                        .CommandType = CommandType.Text
                        .Transaction = dTransaction
                        ' The ids are passed as text parameters.
                        .Parameters.AddWithValue("@phase_id", phaseID)
                        .Parameters.AddWithValue("@project_id", projectid)
                    End With

                    Dim results As Object = dCommand.ExecuteScalar

                    ' A NULL or non-numeric result returns 0; the Object is converted to Single on
                    ' return.
                    Return If(results Is Nothing OrElse Not IsNumeric(results), 0, results)

                Catch ex As Exception
                    ' On error, Nothing converts to 0 for a Single return.
                    Return Nothing
                End Try
            End With
        Finally
            If Not dConnection Is Nothing Then dConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the user's most recently created slip that has a project, optionally of one slip type
    ''' where 0 means any. The result is a Time_Expense marked Old, with display names from the
    ''' joined project, phase, job code, task and user tables. Returns Nothing when no slip matches
    ''' or on error.
    ''' </summary>
    Public Shared Function gf_GetUserLastTESlip(ByVal userID As Guid, Optional sliptypeid As Integer = 0) As Time_expense

        Dim dConnection As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Dim dTransaction As SqlClient.SqlTransaction
        Dim dCommand As SqlClient.SqlCommand
        Dim tDataAdapter As SqlClient.SqlDataAdapter

        Try
            With dConnection
                If .State = ConnectionState.Closed Then .Open()

                dTransaction = dConnection.BeginTransaction

                Try
                    dCommand = dConnection.CreateCommand
                    With dCommand
                        ' The joined names are aliased to the clc_ property names of this class.
                        ' user_id comes from user_table, so it is NULL when the user row is
                        ' missing.
                        .CommandText = "select top(1) time_expense_id, time_expense.ol_client_id, time_expense.modified_by_id, time_expense.created_by_id, user_table.user_id, time_expense.phase_id, slip_date, slip_type_id, role_id, hours, rate_type_id, " &
                                   "   charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable, " &
                                   "  flag_employee_reimbursable, task_id, task_percent_complete, time_expense.project_id, job_code_id, time_expense.create_date, time_expense.modify_date, completion_image, time_expense.bill_rate, total, " &
                                   "   total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " &
                                   "   p.project_name as clc_project_name, p.project_number as clc_project_number, clc_invoice_number, invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " &
                                   "   clc_time_hours, clc_time_total, clc_exp_total, pp.phase_name as clc_display_phasename, pjc.job_code_name as clc_display_jobcodename , pt.task as  clc_display_taskname, clc_completion_image, " &
                                   "   tax_method, user_table.clc_user_name as clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " &
                                   "   flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, time_expense.qblinkid, end_time_entry, start_time_entry, start_datetime,end_datetime, " &
                                   "  p.project_name, p.project_number, p.flag_slip_approval  from time_expense " &
                                   " left join project p on p.project_id=time_expense.project_id " &
                                   "   left join project_phase pp on time_expense.phase_id=pp.project_phase_id " &
                                   "   left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id " &
                                   "   left join project_task pt on time_expense.task_id=pt.project_task_id " &
                                   "   left join user_table  on time_expense.user_id=user_table.user_id " &
                                   "   where time_expense.user_id='" & userID.ToString & "' and time_expense.project_id is not null " & (If(sliptypeid = 0, "", " and slip_type_id=" & sliptypeid.ToString)) & " order by create_date desc"

                        .CommandType = CommandType.Text
                        .Transaction = dTransaction
                    End With


                    Dim daTimeExpense As New DataTable
                    tDataAdapter = New SqlClient.SqlDataAdapter(dCommand)
                    tDataAdapter.Fill(daTimeExpense)

                    Dim tDataRow As Object
                    Dim timexp As Time_expense = Nothing
                    ' top(1) returns at most one row, so the loop builds at most one object.
                    For Each tDataRow In daTimeExpense.Rows
                        ' For each row, create a new slip
                        timexp = New Time_expense
                        TypeHelper.gf_FillObjectProperties(timexp, tDataRow)
                        ' Marked Old because the object mirrors a stored row.
                        timexp.State = BoState.Old
                    Next tDataRow

                    Return timexp
                Catch ex As Exception
                    Return Nothing
                End Try
            End With
        Finally
            If Not dConnection Is Nothing Then dConnection.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Maps a format code to a display template with [Project_name] and [Project_Number]
    ''' placeholders: 1 gives the name, 2 the number, 3 number then name, 4 name then number, and
    ''' anything else the name.
    ''' </summary>
    Public Shared Function gf_GetProjectDisplayListFormat(ByVal project_vl_format_Code As Integer) As String
        If project_vl_format_Code = 1 Then
            Return "[Project_name]"
        ElseIf project_vl_format_Code = 2 Then
            Return "[Project_Number]"
        ElseIf project_vl_format_Code = 3 Then
            Return "[Project_Number] : [Project_name]"
        ElseIf project_vl_format_Code = 4 Then
            Return "[Project_name] : [Project_Number]"
        Else
            Return "[Project_name]"
        End If
    End Function

    ''' <summary>
    ''' Reads one entry of the time-expense security array by index. Entries have the form
    ''' "key;value", and any value other than "0" means granted.
    ''' </summary>
    Public Shared Function gf_getSecurity(ByVal iSecurityBit As Integer) As Boolean
        ' INPUT iSecurityBit as integer = bit position of TE security setting
        ' RETURNS "TRUE" or "FALSE"
        ' input 9 means the 9th bit setting.
        Try
            ' time entry security component
            Dim security() As String = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.TimeExpense)
            ' Defaults to "0" so that an index with no entry is denied.
            Dim sPermissionSetting As String = "0"

            ' An index out of range or a null entry leaves "0", so the right is denied.
            If security.Length > iSecurityBit AndAlso security(iSecurityBit) IsNot Nothing Then
                sPermissionSetting = security(iSecurityBit)

                ' For example, "edit_all;1" yields "1" and True, while "edit_all;0" yields False.
                ' An entry without ';' is compared whole, so any text other than "0" returns True.
                If Not sPermissionSetting.Contains(";") OrElse Not sPermissionSetting.Split(";"c).Length >= 2 Then
                Else
                    sPermissionSetting = sPermissionSetting.Split(";"c)(1)
                End If
            End If

            If sPermissionSetting = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes this slip to time_expense in one of three ways, returning 1 on success and 0 on any
    ''' exception. With pIsUpdate it builds an UPDATE of the ParamList columns, or of all columns
    ''' when ParamList is empty. With createduplicate it inserts every listed property as a new row.
    ''' With neither flag it builds an INSERT from only the ParamList columns. In every case the
    ''' Finally recalculates actual hours for the current phase, and for old_phase_id when it
    ''' differs.
    ''' </summary>
    Public Function CreateUpdateTimeExpense(Optional ByVal pIsUpdate As Boolean = False, Optional ByVal createduplicate As Boolean = False) As Short

        Dim gf As SQLNative = New SQLNative()
        Dim sb As StringBuilder = New StringBuilder()
        Dim sbSQL As String

        Try
            If pIsUpdate OrElse createduplicate Then
                Dim connection As New SqlConnection(New SQLNative().ConnectionString)
                Dim cmd As SqlCommand
                Try
                    cmd = connection.CreateCommand()
                    ' Full column list. Each name has to match a public property for the duplicate
                    ' path's reflection lookup.
                    Dim pListParams As String = " time_expense_id, ol_client_id, modified_by_id, created_by_id, user_id, phase_id, slip_date, slip_type_id, role_id, hours, rate_type_id, " & _
                                               " charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable, " & _
                                              "flag_employee_reimbursable, task_id, task_percent_complete, project_id, job_code_id, create_date, modify_date, completion_image, bill_rate, total, " & _
                                               "total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " & _
                                               "clc_project_name, clc_project_number, clc_invoice_number, invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " & _
                                               "clc_time_hours, clc_time_total, clc_exp_total, clc_display_phasename, clc_display_jobcodename, clc_display_taskname, clc_completion_image, " & _
                                               "tax_method, clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " & _
                                               "flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, qblinkid, end_time_entry, start_time_entry, start_datetime, end_datetime"

                    cmd.Parameters.Clear()
                    If pIsUpdate Then

                        ' Distinct removes repeated column names, so a name added twice is written
                        ' once.
                        If Not (ParamList Is Nothing OrElse ParamList.Count <= 0) Then _
                            pListParams = String.Join(",", ParamList.Cast(Of Object).Select(Function(Plst) Plst).Distinct().ToArray())
                        ' TypeHelper builds the UPDATE text and parameters for these columns,
                        ' keyed on time_expense_id, from this object.
                        TypeHelper.gf_InitilizeUpdateCommand(cmd, "time_expense", pListParams, "time_expense_id", Me)
                    ElseIf createduplicate Then
                        ' The duplicate path reads every property through reflection and inserts
                        ' them all. The new row's time_expense_id is whatever the object currently
                        ' holds.
                        Dim sType As Type = Me.[GetType]()
                        Dim sPList As String() = pListParams.Split(","c)
                        Dim sDbType As System.Data.SqlDbType = Data.SqlDbType.Variant
                        Dim objvalue As Object = DBNull.Value
                        cmd.Parameters.Clear()
                        Dim prmSQL As SqlClient.SqlParameter = New SqlClient.SqlParameter
                        Dim vals As String = ""
                        For Each sProp As String In sPList
                            ' Case-sensitive property lookup by the trimmed column name.
                            Dim prm As System.Reflection.PropertyInfo = sType.GetProperty(sProp.Trim)
                            ' A column name without a matching property adds no parameter.
                            If prm IsNot Nothing Then
                                ' This will map table fields without any change
                                TypeHelper.gf_SetPrmSQlTypeAndValue(Me, prm, sDbType, objvalue)
                                ' An unset DateTime prints as "1/1/0001 12:00:00 AM" and is sent
                                ' as NULL instead. The match relies on that text form of the date.
                                If objvalue.ToString = "1/1/0001 12:00:00 AM" Then objvalue = DBNull.Value
                                prmSQL = New SqlClient.SqlParameter()
                                prmSQL.SqlDbType = sDbType
                                prmSQL.ParameterName = "@" + sProp.Trim
                                prmSQL.Value = objvalue
                                cmd.Parameters.Add(prmSQL)
                                vals = vals & prmSQL.ParameterName & ","
                            End If

                        Next
                        ' Drops the trailing comma; for example "@time_expense_id,@hours," becomes
                        ' "@time_expense_id,@hours".
                        vals = If(vals.EndsWith(","), vals.Substring(0, vals.Length - 1), vals)
                        cmd.CommandText = "insert into time_expense ( " & pListParams & " ) values ( " & vals & " )"
                    End If

                    If Not cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Open()
                    ' An empty task id is stored as NULL. This step needs a @task_id parameter
                    ' whenever TASK_ID appears in the column list.
                    If pListParams.ToUpper().Contains("TASK_ID") AndAlso CType(cmd.Parameters("@task_id").Value, System.Guid) = Guid.Empty Then
                        cmd.Parameters("@task_id").Value = DBNull.Value
                    End If
                    ' Clears every connection pool in the process before the command runs.
                    SqlClient.SqlConnection.ClearAllPools()
                    cmd.ExecuteNonQuery()


                Finally
                    If connection IsNot Nothing Then connection.Dispose()
                End Try
                ' Reached after ExecuteNonQuery returns without error; the affected row count is
                ' not checked.
                Return 1
            Else
                ' Plain insert: each column found in ParamList adds a parameter and its
                ' placeholder, in the fixed order below. time_expense_id is the only one appended
                ' without a leading comma, so it must be in ParamList, or the list would start
                ' with a comma. ParamList must not be Nothing on this path.
                If ParamList.Contains("time_expense_id") Then
                    gf.AddParameter("@time_expense_id", SqlDbType.UniqueIdentifier, time_expense_id)
                    If Not pIsUpdate Then
                        sb.Append("@time_expense_id")
                    Else
                        sb.Append("time_expense_id = @time_expense_id")
                    End If
                End If

                If ParamList.Contains("ol_client_id") Then
                    gf.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
                    If Not pIsUpdate Then
                        sb.Append(", @ol_client_id")
                    Else
                        sb.Append(",ol_client_id = @ol_client_id")
                    End If
                End If


                If ParamList.Contains("modified_by_id") Then
                    gf.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, modified_by_id)
                    If Not pIsUpdate Then
                        sb.Append(", @modified_by_id")
                    Else
                        sb.Append(",modified_by_id =  @modified_by_id")
                    End If
                End If


                If ParamList.Contains("created_by_id") Then
                    gf.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, created_by_id)
                    If Not pIsUpdate Then
                        sb.Append(", @created_by_id")
                    Else
                        sb.Append(", created_by_id = @created_by_id")
                    End If
                End If


                If ParamList.Contains("user_id") Then
                    gf.AddParameter("@user_id", SqlDbType.UniqueIdentifier, user_id)
                    If Not pIsUpdate Then
                        sb.Append(", @user_id")
                    Else
                        sb.Append(",user_id= @user_id")
                    End If
                End If


                If ParamList.Contains("phase_id") Then
                    gf.AddParameter("@phase_id", SqlDbType.UniqueIdentifier, phase_id)
                    If Not pIsUpdate Then
                        sb.Append(", @phase_id")
                    Else
                        sb.Append(",phase_id= @phase_id")
                    End If
                End If


                If ParamList.Contains("slip_date") Then
                    gf.AddParameter("@slip_date", SqlDbType.DateTime, slip_date)
                    If Not pIsUpdate Then
                        sb.Append(", @slip_date")
                    Else
                        sb.Append(",slip_date= @slip_date")
                    End If
                End If


                If ParamList.Contains("slip_type_id") Then
                    gf.AddParameter("@slip_type_id", SqlDbType.Int, slip_type_id)
                    If Not pIsUpdate Then
                        sb.Append(", @slip_type_id")
                    Else
                        sb.Append(",slip_type_id= @slip_type_id")
                    End If
                End If


                If ParamList.Contains("role_id") Then
                    gf.AddParameter("@role_id", SqlDbType.UniqueIdentifier, role_id)
                    If Not pIsUpdate Then
                        sb.Append(", @role_id")
                    Else
                        sb.Append(",role_id= @role_id")
                    End If
                End If


                If ParamList.Contains("hours") Then
                    gf.AddParameter("@hours", SqlDbType.Float, hours)
                    If Not pIsUpdate Then
                        sb.Append(" ,@hours")
                    Else
                        sb.Append(" ,hours=@hours")
                    End If
                End If


                If ParamList.Contains("rate_type_id") Then
                    gf.AddParameter("@rate_type_id", SqlDbType.Int, rate_type_id)
                    If Not pIsUpdate Then
                        sb.Append(", @rate_type_id")
                    Else
                        sb.Append(", rate_type_id=@rate_type_id")
                    End If
                End If


                If ParamList.Contains("charge_status_id") Then
                    gf.AddParameter("@charge_status_id", SqlDbType.Int, charge_status_id)
                    If Not pIsUpdate Then
                        sb.Append(", @charge_status_id")
                    Else
                        sb.Append(", charge_status_id=@charge_status_id")
                    End If
                End If


                If ParamList.Contains("description") Then
                    ' The value passes through the description getter, so it is capped at 480
                    ' characters.
                    gf.AddParameter("@description", SqlDbType.NText, description)
                    If Not pIsUpdate Then
                        sb.Append(", @description")
                    Else
                        sb.Append(",description= @description")
                    End If
                End If


                If ParamList.Contains("notes") Then
                    ' notes is capped at 480 characters by its getter in the same way.
                    gf.AddParameter("@notes", SqlDbType.NText, notes)
                    If Not pIsUpdate Then
                        sb.Append(", @notes")
                    Else
                        sb.Append(",notes= @notes")
                    End If
                End If


                If ParamList.Contains("tax1") Then
                    gf.AddParameter("@tax1", SqlDbType.Float, tax1)
                    If Not pIsUpdate Then
                        sb.Append(", @tax1")
                    Else
                        sb.Append(",tax1= @tax1")
                    End If
                End If


                If ParamList.Contains("tax2") Then
                    gf.AddParameter("@tax2", SqlDbType.Float, tax2)
                    If Not pIsUpdate Then
                        sb.Append(", @tax2")
                    Else
                        sb.Append(",tax2= @tax2")
                    End If
                End If


                If ParamList.Contains("tax_type_id") Then
                    gf.AddParameter("@tax_type_id", SqlDbType.Int, tax_type_id)
                    If Not pIsUpdate Then
                        sb.Append(", @tax_type_id")
                    Else
                        sb.Append(",tax_type_id= @tax_type_id")
                    End If
                End If


                If ParamList.Contains("start_time") Then
                    ' start_time is Nullable, so an unset value is passed as Nothing to
                    ' AddParameter.
                    gf.AddParameter("@start_time", SqlDbType.DateTime, start_time)
                    If Not pIsUpdate Then
                        sb.Append(", @start_time")
                    Else
                        sb.Append(",start_time= @start_time")
                    End If
                End If


                If ParamList.Contains("end_time") Then
                    gf.AddParameter("@end_time", SqlDbType.DateTime, end_time)
                    If Not pIsUpdate Then
                        sb.Append(", @end_time")
                    Else
                        sb.Append(",end_time= @end_time")
                    End If
                End If


                If ParamList.Contains("flag_markup") Then
                    gf.AddParameter("@flag_markup", SqlDbType.Int, flag_markup)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_markup")
                    Else
                        sb.Append(",flag_markup= @flag_markup")
                    End If
                End If


                If ParamList.Contains("markup") Then
                    gf.AddParameter("@markup", SqlDbType.Float, markup)
                    If Not pIsUpdate Then
                        sb.Append(", @markup")
                    Else
                        sb.Append(",markup= @markup")
                    End If
                End If


                If ParamList.Contains("flag_reimbursable") Then
                    ' Read through the Integer property, so an unset flag is written as 0.
                    gf.AddParameter("@flag_reimbursable", SqlDbType.Int, flag_reimbursable)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_reimbursable")
                    Else
                        sb.Append(", flag_reimbursable=@flag_reimbursable")
                    End If
                End If


                If ParamList.Contains("flag_employee_reimbursable") Then
                    gf.AddParameter("@flag_employee_reimbursable", SqlDbType.Int, flag_employee_reimbursable)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_employee_reimbursable")
                    Else
                        sb.Append(", flag_employee_reimbursable=@flag_employee_reimbursable")
                    End If
                End If


                If ParamList.Contains("task_id") Then
                    gf.AddParameter("@task_id", SqlDbType.UniqueIdentifier, task_id)
                    If Not pIsUpdate Then
                        sb.Append(", @task_id")
                    Else
                        sb.Append(", task_id=@task_id")
                    End If
                End If


                If ParamList.Contains("task_percent_complete") Then
                    ' An unset task_percent_complete is written as 0 through its getter.
                    gf.AddParameter("@task_percent_complete", SqlDbType.Float, task_percent_complete)
                    If Not pIsUpdate Then
                        sb.Append(", @task_percent_complete")
                    Else
                        sb.Append(", task_percent_complete=@task_percent_complete")
                    End If
                End If


                If ParamList.Contains("project_id") Then
                    gf.AddParameter("@project_id", SqlDbType.UniqueIdentifier, project_id)
                    If Not pIsUpdate Then
                        sb.Append(", @project_id")
                    Else
                        sb.Append(",project_id= @project_id")
                    End If
                End If


                If ParamList.Contains("job_code_id") Then
                    gf.AddParameter("@job_code_id", SqlDbType.UniqueIdentifier, job_code_id)
                    If Not pIsUpdate Then
                        sb.Append(", @job_code_id")
                    Else
                        sb.Append(", job_code_id=@job_code_id")
                    End If
                End If


                If ParamList.Contains("create_date") Then
                    gf.AddParameter("@create_date", SqlDbType.DateTime, create_date)
                    If Not pIsUpdate Then
                        sb.Append(", @create_date")
                    Else
                        sb.Append(",create_date= @create_date")
                    End If
                End If


                If ParamList.Contains("modify_date") Then
                    gf.AddParameter("@modify_date", SqlDbType.DateTime, modify_date)
                    If Not pIsUpdate Then
                        sb.Append(", @modify_date")
                    Else
                        sb.Append(",modify_date= @modify_date")
                    End If
                End If


                If ParamList.Contains("completion_image") Then
                    gf.AddParameter("@completion_image", SqlDbType.Text, completion_image)
                    If Not pIsUpdate Then
                        sb.Append(", @completion_image")
                    Else
                        sb.Append(",completion_image= @completion_image")
                    End If
                End If


                If ParamList.Contains("bill_rate") Then
                    gf.AddParameter("@bill_rate", SqlDbType.Float, bill_rate)
                    If Not pIsUpdate Then
                        sb.Append(", @bill_rate")
                    Else
                        sb.Append(",bill_rate= @bill_rate")
                    End If
                End If


                If ParamList.Contains("total") Then
                    gf.AddParameter("@total", SqlDbType.Float, total)
                    If Not pIsUpdate Then
                        sb.Append(", @total")
                    Else
                        sb.Append(",total= @total")
                    End If
                End If


                If ParamList.Contains("total_with_tax") Then
                    gf.AddParameter("@total_with_tax", SqlDbType.Float, total_with_tax)
                    If Not pIsUpdate Then
                        sb.Append(", @total_with_tax")
                    Else
                        sb.Append(", total_with_tax=@total_with_tax")
                    End If
                End If


                If ParamList.Contains("account_code_id") Then
                    gf.AddParameter("@account_code_id", SqlDbType.UniqueIdentifier, account_code_id)
                    If Not pIsUpdate Then
                        sb.Append(", @account_code_id")
                    Else
                        sb.Append(", account_code_id=@account_code_id")
                    End If
                End If


                If ParamList.Contains("flag_approved") Then
                    gf.AddParameter("@flag_approved", SqlDbType.Int, flag_approved)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_approved")
                    Else
                        sb.Append(", flag_approved=@flag_approved")
                    End If
                End If


                If ParamList.Contains("approved_by_id") Then
                    gf.AddParameter("@approved_by_id", SqlDbType.UniqueIdentifier, approved_by_id)
                    If Not pIsUpdate Then
                        sb.Append(", @approved_by_id")
                    Else
                        sb.Append(",approved_by_id= @approved_by_id")
                    End If
                End If


                If ParamList.Contains("approved_date") Then
                    gf.AddParameter("@approved_date", SqlDbType.DateTime, approved_date)
                    If Not pIsUpdate Then
                        sb.Append(", @approved_date")
                    Else
                        sb.Append(",approved_date= @approved_date")
                    End If
                End If


                If ParamList.Contains("cost_rate") Then
                    gf.AddParameter("@cost_rate", SqlDbType.Float, cost_rate)
                    If Not pIsUpdate Then
                        sb.Append(", @cost_rate")
                    Else
                        sb.Append(", cost_rate=@cost_rate")
                    End If
                End If


                If ParamList.Contains("clc_project_principle") Then
                    gf.AddParameter("@clc_project_principle", SqlDbType.Int, clc_project_principle)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_principle")
                    Else
                        sb.Append(",clc_project_principle= @clc_project_principle")
                    End If
                End If


                If ParamList.Contains("clc_project_status") Then
                    gf.AddParameter("@clc_project_status", SqlDbType.NText, clc_project_status)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_status")
                    Else
                        sb.Append(",clc_project_status= @clc_project_status")
                    End If
                End If


                If ParamList.Contains("clc_project_type") Then
                    gf.AddParameter("@clc_project_type", SqlDbType.Int, clc_project_type)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_type")
                    Else
                        sb.Append(", clc_project_type=@clc_project_type")
                    End If
                End If


                If ParamList.Contains("clc_project_name") Then
                    gf.AddParameter("@clc_project_name", SqlDbType.NText, clc_project_name)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_name")
                    Else
                        sb.Append(", clc_project_name=@clc_project_name")
                    End If
                End If


                If ParamList.Contains("clc_project_number") Then
                    gf.AddParameter("@clc_project_number", SqlDbType.NText, clc_project_number)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_number")
                    Else
                        sb.Append(", clc_project_number=@clc_project_number")
                    End If
                End If


                If ParamList.Contains("clc_invoice_number") Then
                    gf.AddParameter("@clc_invoice_number", SqlDbType.NText, clc_invoice_number)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_invoice_number")
                    Else
                        sb.Append(", clc_invoice_number=@clc_invoice_number")
                    End If
                End If


                If ParamList.Contains("invoice_id") Then
                    gf.AddParameter("@invoice_id", SqlDbType.UniqueIdentifier, invoice_id)
                    If Not pIsUpdate Then
                        sb.Append(", @invoice_id")
                    Else
                        sb.Append(",invoice_id= @invoice_id")
                    End If
                End If


                If ParamList.Contains("clc_project_requires_approval") Then
                    gf.AddParameter("@clc_project_requires_approval", SqlDbType.Int, clc_project_requires_approval)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_project_requires_approval")
                    Else
                        sb.Append(",clc_project_requires_approval= @clc_project_requires_approval")
                    End If
                End If


                If ParamList.Contains("clc_total") Then
                    gf.AddParameter("@clc_total", SqlDbType.Float, clc_total)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_total")
                    Else
                        sb.Append(",clc_total= @clc_total")
                    End If
                End If


                If ParamList.Contains("clc_slip_code") Then
                    gf.AddParameter("@clc_slip_code", SqlDbType.NText, clc_slip_code)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_slip_code")
                    Else
                        sb.Append(",clc_slip_code= @clc_slip_code")
                    End If
                End If


                If ParamList.Contains("flag_tax1") Then
                    gf.AddParameter("@flag_tax1", SqlDbType.Int, flag_tax1)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_tax1")
                    Else
                        sb.Append(",flag_tax1= @flag_tax1")
                    End If
                End If


                If ParamList.Contains("flag_tax2") Then
                    gf.AddParameter("@flag_tax2", SqlDbType.Int, flag_tax2)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_tax2")
                    Else
                        sb.Append(", flag_tax2=@flag_tax2")
                    End If
                End If


                If ParamList.Contains("clc_time_hours") Then
                    gf.AddParameter("@clc_time_hours", SqlDbType.Float, clc_time_hours)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_time_hours")
                    Else
                        sb.Append(", clc_time_hours=@clc_time_hours")
                    End If
                End If


                If ParamList.Contains("clc_time_total") Then
                    gf.AddParameter("@clc_time_total", SqlDbType.Float, clc_time_total)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_time_total")
                    Else
                        sb.Append(",clc_time_total= @clc_time_total")
                    End If
                End If


                If ParamList.Contains("clc_exp_total") Then
                    gf.AddParameter("@clc_exp_total", SqlDbType.Float, clc_exp_total)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_exp_total")
                    Else
                        sb.Append(",clc_exp_total= @clc_exp_total")
                    End If
                End If


                If ParamList.Contains("clc_display_phasename") Then
                    gf.AddParameter("@clc_display_phasename", SqlDbType.NText, clc_display_phasename)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_phasename")
                    Else
                        sb.Append(", clc_display_phasename=@clc_display_phasename")
                    End If
                End If


                If ParamList.Contains("clc_display_jobcodename") Then
                    gf.AddParameter("@clc_display_jobcodename", SqlDbType.NText, clc_display_jobcodename)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_jobcodename")
                    Else
                        sb.Append(",clc_display_jobcodename= @clc_display_jobcodename")
                    End If
                End If


                If ParamList.Contains("clc_display_taskname") Then
                    gf.AddParameter("@clc_display_taskname", SqlDbType.NText, clc_display_taskname)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_taskname")
                    Else
                        sb.Append(",clc_display_taskname= @clc_display_taskname")
                    End If
                End If


                If ParamList.Contains("clc_completion_image") Then
                    gf.AddParameter("@clc_completion_image", SqlDbType.Text, clc_completion_image)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_completion_image")
                    Else
                        sb.Append(",clc_completion_image= @clc_completion_image")
                    End If
                End If


                If ParamList.Contains("tax_method") Then
                    gf.AddParameter("@tax_method", SqlDbType.Text, tax_method)
                    If Not pIsUpdate Then
                        sb.Append(", @tax_method")
                    Else
                        sb.Append(",tax_method= @tax_method")
                    End If
                End If


                If ParamList.Contains("clc_display_user_name") Then
                    gf.AddParameter("@clc_display_user_name", SqlDbType.NText, clc_display_user_name)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_user_name")
                    Else
                        sb.Append(",clc_display_user_name= @clc_display_user_name")
                    End If
                End If


                If ParamList.Contains("clc_display_role_name") Then
                    gf.AddParameter("@clc_display_role_name", SqlDbType.NText, clc_display_role_name)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_role_name")
                    Else
                        sb.Append(",clc_display_role_name= @clc_display_role_name")
                    End If
                End If


                If ParamList.Contains("clc_display_slip_value") Then
                    gf.AddParameter("@clc_display_slip_value", SqlDbType.NText, clc_display_slip_value)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_slip_value")
                    Else
                        sb.Append(",clc_display_slip_value= @clc_display_slip_value")
                    End If
                End If


                If ParamList.Contains("flag_receipt") Then
                    gf.AddParameter("@flag_receipt", SqlDbType.Int, flag_receipt)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_receipt")
                    Else
                        sb.Append(",flag_receipt= @flag_receipt")
                    End If
                End If


                If ParamList.Contains("document_id") Then
                    gf.AddParameter("@document_id", SqlDbType.UniqueIdentifier, document_id)
                    If Not pIsUpdate Then
                        sb.Append(", @document_id")
                    Else
                        sb.Append(",document_id= @document_id")
                    End If
                End If


                If ParamList.Contains("clc_display_receipt_attached") Then
                    gf.AddParameter("@clc_display_receipt_attached", SqlDbType.Text, clc_display_receipt_attached)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_display_receipt_attached")
                    Else
                        sb.Append(",clc_display_receipt_attached= @clc_display_receipt_attached")
                    End If
                End If


                If ParamList.Contains("flag_employee_paid_out") Then
                    gf.AddParameter("@flag_employee_paid_out", SqlDbType.Int, flag_employee_paid_out)
                    If Not pIsUpdate Then
                        sb.Append(", @flag_employee_paid_out")
                    Else
                        sb.Append(", flag_employee_paid_out= @flag_employee_paid_out")
                    End If
                End If


                If ParamList.Contains("clc_exp_qty") Then
                    ' clc_exp_qty is a Double property sent as an Int parameter.
                    gf.AddParameter("@clc_exp_qty", SqlDbType.Int, clc_exp_qty)
                    If Not pIsUpdate Then
                        sb.Append(", @clc_exp_qty")
                    Else
                        sb.Append(", clc_exp_qty= @clc_exp_qty")
                    End If
                End If


                If ParamList.Contains("invoiced_amount") Then
                    gf.AddParameter("@invoiced_amount", SqlDbType.Float, invoiced_amount)
                    If Not pIsUpdate Then
                        sb.Append(", @invoiced_amount")
                    Else
                        sb.Append(",invoiced_amount= @invoiced_amount")
                    End If
                End If


                If ParamList.Contains("employee_role") Then
                    gf.AddParameter("@employee_role", SqlDbType.NText, employee_role)
                    If Not pIsUpdate Then
                        sb.Append(", @employee_role")
                    Else
                        sb.Append(",employee_role= @employee_role")
                    End If
                End If


                If ParamList.Contains("qblinkid") Then
                    gf.AddParameter("@qblinkid", SqlDbType.NText, qblinkid)
                    If Not pIsUpdate Then
                        sb.Append(", @qblinkid")
                    Else
                        sb.Append(",qblinkid= @qblinkid")
                    End If
                End If


                If ParamList.Contains("end_time_entry") Then
                    gf.AddParameter("@end_time_entry", SqlDbType.NText, end_time_entry)
                    If Not pIsUpdate Then
                        sb.Append(", @end_time_entry")
                    Else
                        sb.Append(", end_time_entry=@end_time_entry")
                    End If
                End If


                If ParamList.Contains("start_time_entry") Then
                    gf.AddParameter("@start_time_entry", SqlDbType.NText, start_time_entry)
                    If Not pIsUpdate Then
                        sb.Append(", @start_time_entry")
                    Else
                        sb.Append(",start_time_entry= @start_time_entry")
                    End If
                End If


                If ParamList.Contains("start_datetime") Then
                    gf.AddParameter("@start_datetime", SqlDbType.DateTime, start_datetime)
                    If Not pIsUpdate Then
                        sb.Append(", @start_datetime")
                    Else
                        sb.Append(", start_datetime=@start_datetime")
                    End If
                End If


                If ParamList.Contains("end_datetime") Then
                    gf.AddParameter("@end_datetime", SqlDbType.DateTime, end_datetime)
                    If Not pIsUpdate Then
                        sb.Append(", @end_datetime")
                    Else
                        sb.Append(",end_datetime= @end_datetime")
                    End If
                End If


                If Not pIsUpdate Then
                    ' The column list is the placeholder list with "@" removed. For example,
                    ' "@time_expense_id ,@hours" gives "Insert Into time_expense (time_expense_id
                    ' ,hours) Values (@time_expense_id ,@hours)".
                    sbSQL = String.Format("Insert Into time_expense ({0}) Values ({1})", sb.ToString.Replace("@", ""), sb.ToString)
                Else
                    ' Update form, for assignments built in the "column = @column" shape.
                    sbSQL = String.Format("Update time_expense Set {0} Where time_expense_id = @time_expense_id", sb.ToString)
                End If

                ' Runs the statement with the parameters collected in gf.
                gf.ExecuteSql(sbSQL, True)
                ' Only this path marks the object Old.
                State = BoState.Old
                Return 1
            End If
        Catch ex As Exception
            Return 0
        Finally
            ' Runs after a return or an exception alike, so the phase a slip left also gets its
            ' actual hours recalculated.
            If (Not old_phase_id = Guid.Empty AndAlso Not old_phase_id = phase_id) Then
                project_phase.gf_SetPhaseActualHours(old_phase_id)
            End If
            ' The current phase is recalculated every time, Guid.Empty included.
            project_phase.gf_SetPhaseActualHours(phase_id)
        End Try
    End Function

    ''' <summary>
    ''' Reads one slip by id on the caller's open connection and optional transaction. Returns a
    ''' table named Time_ExpenseDetail with one row, or none, including names from project, phase,
    ''' job code, task, user and invoice. clc_invoice_number comes from the Invoice table, not from
    ''' the stored column.
    ''' </summary>
    Public Shared Function gf_GetTimeExpenseDetail(ByVal _slipID As Guid, ByVal _con As SqlClient.SqlConnection, ByVal _trn As SqlClient.SqlTransaction) As System.Data.DataTable

        Dim dCommand As SqlClient.SqlCommand = _con.CreateCommand
        With dCommand
            .CommandText = "select time_expense_id, time_expense.ol_client_id, time_expense.modified_by_id, time_expense.created_by_id, user_table.user_id, time_expense.phase_id, slip_date, slip_type_id, role_id, hours, rate_type_id, " &
                        "   charge_status_id, description, notes, tax1, tax2, tax_type_id, start_time, end_time, flag_markup, markup, flag_reimbursable, " &
                       "  flag_employee_reimbursable, task_id, task_percent_complete, time_expense.project_id, job_code_id, time_expense.create_date, time_expense.modify_date, completion_image, time_expense.bill_rate, total, " &
                       "   total_with_tax, account_code_id, flag_approved, approved_by_id, approved_date, cost_rate, clc_project_principle, clc_project_status, clc_project_type, " &
                       "   p.project_name as clc_project_name, p.project_number as clc_project_number, invoice.invoice_number as clc_invoice_number, time_expense.invoice_id, clc_project_requires_approval, clc_total, clc_slip_code, flag_tax1, flag_tax2, " &
                       "   clc_time_hours, clc_time_total, clc_exp_total, pp.phase_name as clc_display_phasename, pjc.job_code_name as clc_display_jobcodename , pt.task as  clc_display_taskname, clc_completion_image, " &
                       "   tax_method, user_table.clc_user_name as clc_display_user_name, clc_display_role_name, clc_display_slip_value, flag_receipt, document_id, clc_display_receipt_attached, " &
                       "   flag_employee_paid_out, clc_exp_qty, invoiced_amount, employee_role, time_expense.qblinkid, end_time_entry, start_time_entry, start_datetime,end_datetime, " &
                       "  p.project_name, p.project_number, p.flag_slip_approval  from time_expense " &
                           " left join project p on p.project_id=time_expense.project_id " &
                           "   left join project_phase pp on time_expense.phase_id=pp.project_phase_id " &
                           "   left join project_job_code pjc on time_expense.job_code_id=pjc.project_job_code_id " &
                           "   left join project_task pt on time_expense.task_id=pt.project_task_id " &
                           "   left join user_table  on time_expense.user_id=user_table.user_id " &
                           "   left join Invoice  on time_expense.invoice_id=Invoice.invoice_id " &
                           "   where time_expense_id = @time_expense_id"

            .CommandType = CommandType.Text
            .Transaction = _trn
            .Parameters.Clear()

            ' The id is passed as a typed uniqueidentifier parameter.
            .Parameters.Add(New SqlClient.SqlParameter("@time_expense_id", SqlDbType.UniqueIdentifier)).Value = _slipID
        End With

        Dim dt As New DataTable("Time_ExpenseDetail")
        Dim da As New SqlClient.SqlDataAdapter(dCommand)
        ' Fill leaves the connection in the state it found it, so the caller keeps control of it.
        da.Fill(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Returns the single most recent slip, with all raw columns, created by _userid. It filters on
    ''' created_by_id, so the slip may belong to another user but have been entered by this one.
    ''' </summary>
    Public Shared Function gf_GetUserLastTEDetail(ByVal _userid As Guid) As DataTable
        Dim _con As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
        Dim dCommand As SqlClient.SqlCommand

        Dim dt As DataTable = Nothing
        Dim da As SqlClient.SqlDataAdapter

        Try

            dCommand = _con.CreateCommand

            If _con.State = ConnectionState.Closed Then _con.Open()

            With dCommand
                .CommandText = "select top(1)* from time_expense Where created_by_id = @user_id order by create_date desc"

                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = _userid

            End With
            dt = New DataTable("T_EDetail")
            da = New SqlClient.SqlDataAdapter(dCommand)
            da.Fill(dt)

            ' The table is filled before the Finally disposes the connection.
            Return dt
        Finally
            If _con IsNot Nothing Then _con.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns one row with tHours and budget_hours for the phase. tHours sums the hours of time
    ''' slips on the phase booked to its linked job codes, counting only codes with a non-zero
    ''' flag_cap. For example, capped codes with 10 and 5 hours and an uncapped code with 8 give
    ''' tHours 15. A phase with no linked job codes yields no row.
    ''' </summary>
    Public Shared Function gf_GetHoursRemaining(ByVal phaseid As Guid, ByVal sliptypeid As Short, ByVal _con As SqlClient.SqlConnection,
                                                ByVal _trn As SqlClient.SqlTransaction) As System.Data.DataTable
        Dim dCommand As SqlClient.SqlCommand = _con.CreateCommand

        With dCommand
            ' The LEFT JOIN keeps linked job codes that have no slips. SUM skips their NULL hours,
            ' and ISNULL turns an all-NULL sum into 0.
            .CommandText = " SELECT " & vbTab & "ISNULL(SUM(CASE WHEN pjc.flag_cap= 0 THEN 0 ELSE te.hours END), 0) as tHours, isnull(p.budget_hours,0) as budget_hours" &
                            "     FROM    project_phase p INNER JOIN project_phase_job_code PPJC ON p.project_phase_id = PPJC.project_phase_id   " &
                            " INNER JOIN project_job_code PJC ON ppjc.project_job_code_id  = PJC.project_job_code_id   " &
                            " LEFT JOIN time_expense TE ON PJC.project_job_code_id = te.job_code_id AND p.project_phase_id = te.phase_id AND slip_type_id =1 " &
                            " WHERE p.project_phase_id = @phase_id  " &
                            " Group BY   p.budget_hours"

            .CommandType = CommandType.Text
            ' Runs inside the caller's transaction when one is passed.
            .Transaction = _trn
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@phase_id", SqlDbType.UniqueIdentifier)).Value = phaseid
            .Parameters.Add(New SqlClient.SqlParameter("@slip_type_id", SqlDbType.Int)).Value = sliptypeid

        End With

        Dim dt As New DataTable("Remaining")
        Dim da As New SqlClient.SqlDataAdapter(dCommand)
        da.Fill(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Holds project, phase and job code id lists as strings.
    ''' </summary>
    Public Structure TEPrjPhCollecton
        Public projectIDs As String
        Public phaseIDs As String
        Public jobcodeIDs As String
    End Structure

    ''' <summary>Deletes one slip by its id; True when a row was deleted.</summary>
    Public Shared Function DeleteTE(ByVal pTimeExpenseID As Guid) As Boolean
        Dim data As New SQLNative
        ' The id is passed as a typed uniqueidentifier parameter.
        data.AddParameter("@time_expense_id", SqlDbType.UniqueIdentifier, pTimeExpenseID)
        Return data.ExecuteSql("DELETE FROM time_expense WHERE time_expense_id = @time_expense_id", True) > 0
    End Function
End Class
