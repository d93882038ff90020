' Holds one user_hr row in nullable backing fields and writes it through an adapter opened on the
' connection stored in the ASP.NET session. The row covers rates, salaries, seven required-hours
' values, dates and time/expense slip options. Insert_user_hr and Update_user_hr fill a DataSet
' from a SELECT, attach a SqlCommandBuilder so the adapter can generate its write command, copy
' each supplied field into one DataRow, then call the adapter's Update. The two deletes send text
' commands through SQLNative, one keyed by row id and one by user_id. The shared
' gf_getTimeExpenseSettings reads one user's settings on its own connection and uses no instance
' state.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports BQTimeLock2015Netx64

Public Class user_hr

    ''' <summary>
    ''' These three are rebuilt by each Insert_user_hr or Update_user_hr call. The builder is kept
    ''' in a field so it stays attached to the adapter whose write command it supplies.
    ''' </summary>
    Private _ds_user_hr As DataSet
    Private _da_user_hr As System.Data.SqlClient.SqlDataAdapter
    Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder

    Private _user_hr_id As Guid
    Public Property user_hr_id() As Guid
        Get
            Return _user_hr_id
        End Get
        Set(value As Guid)
            _user_hr_id = value
        End Set
    End Property
    ''' <summary>
    ''' A value property with a nullable backing field reads as 0 when unset. Only a setter call
    ''' gives the field a value, and only fields with a value are copied into the row.
    ''' </summary>
    Private _ol_client_id As Integer?
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    ''' <summary>
    ''' The Double? fields follow the same rule. An unset bill_rate reads as 0.0, but nothing is
    ''' written for it until a value is assigned.
    ''' </summary>
    Private _bill_rate As Double?
    Public Property bill_rate() As Double
        Get
            Return _bill_rate.GetValueOrDefault()
        End Get
        Set(value As Double)
            _bill_rate = value
        End Set
    End Property
    Private _bio As String
    Public Property bio() As String
        Get
            Return _bio
        End Get
        Set(value As String)
            _bio = value
        End Set
    End Property
    Private _cost_rate As Double?
    Public Property cost_rate() As Double
        Get
            Return _cost_rate.GetValueOrDefault()
        End Get
        Set(value As Double)
            _cost_rate = value
        End Set
    End Property
    Private _dpe_salary As Double?
    Public Property dpe_salary() As Double
        Get
            Return _dpe_salary.GetValueOrDefault()
        End Get
        Set(value As Double)
            _dpe_salary = value
        End Set
    End Property
    Private _dse_salary As Double?
    Public Property dse_salary() As Double
        Get
            Return _dse_salary.GetValueOrDefault()
        End Get
        Set(value As Double)
            _dse_salary = value
        End Set
    End Property
    Private _employee_number As String
    Public Property employee_number() As String
        Get
            Return _employee_number
        End Get
        Set(value As String)
            _employee_number = value
        End Set
    End Property
    ''' <summary>
    ''' When unset, this getter returns Date's default value, 1/1/0001, so reading the property
    ''' cannot show whether a value was ever supplied.
    ''' </summary>
    Private _hourly_date_of_adjustment As Date?
    Public Property hourly_date_of_adjustment() As Date
        Get
            Return _hourly_date_of_adjustment.GetValueOrDefault()
        End Get
        Set(value As Date)
            _hourly_date_of_adjustment = value
        End Set
    End Property
    Private _hourly_wage As Double?
    Public Property hourly_wage() As Double
        Get
            Return _hourly_wage.GetValueOrDefault()
        End Get
        Set(value As Double)
            _hourly_wage = value
        End Set
    End Property
    Private _overhead_tag As Integer?
    Public Property overhead_tag() As Integer
        Get
            Return _overhead_tag.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _overhead_tag = value
        End Set
    End Property
    Private _req_hours1 As Double?
    Public Property req_hours1() As Double
        Get
            Return _req_hours1.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours1 = value
        End Set
    End Property
    Private _req_hours2 As Double?
    Public Property req_hours2() As Double
        Get
            Return _req_hours2.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours2 = value
        End Set
    End Property
    Private _req_hours3 As Double?
    Public Property req_hours3() As Double
        Get
            Return _req_hours3.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours3 = value
        End Set
    End Property
    Private _req_hours4 As Double?
    Public Property req_hours4() As Double
        Get
            Return _req_hours4.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours4 = value
        End Set
    End Property
    Private _req_hours5 As Double?
    Public Property req_hours5() As Double
        Get
            Return _req_hours5.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours5 = value
        End Set
    End Property
    Private _req_hours6 As Double?
    Public Property req_hours6() As Double
        Get
            Return _req_hours6.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours6 = value
        End Set
    End Property
    Private _req_hours7 As Double?
    Public Property req_hours7() As Double
        Get
            Return _req_hours7.GetValueOrDefault()
        End Get
        Set(value As Double)
            _req_hours7 = value
        End Set
    End Property
    Private _salary_annual As Double?
    Public Property salary_annual() As Double
        Get
            Return _salary_annual.GetValueOrDefault()
        End Get
        Set(value As Double)
            _salary_annual = value
        End Set
    End Property
    Private _salary_date_of_adjustment As Date?
    Public Property salary_date_of_adjustment() As Date
        Get
            Return _salary_date_of_adjustment.GetValueOrDefault()
        End Get
        Set(value As Date)
            _salary_date_of_adjustment = value
        End Set
    End Property
    Private _ssn As String
    Public Property ssn() As String
        Get
            Return _ssn
        End Get
        Set(value As String)
            _ssn = value
        End Set
    End Property
    ''' <summary>
    ''' These three date properties expose Date? directly, so callers can read the missing state and
    ''' assign Nothing. Update_user_hr uses that missing state to write NULL for these three
    ''' columns.
    ''' </summary>
    Private _birth_date As Date?
    Public Property birth_date() As Date?
        Get
            Return _birth_date
        End Get
        Set(value As Date?)
            _birth_date = value
        End Set
    End Property
    Private _start_date As Date?
    Public Property start_date() As Date?
        Get
            Return _start_date
        End Get
        Set(value As Date?)
            _start_date = value
        End Set
    End Property
    Private _termination_date As Date?
    Public Property termination_date() As Date?
        Get
            Return _termination_date
        End Get
        Set(value As Date?)
            _termination_date = value
        End Set
    End Property
    Private _picture_image As String
    Public Property picture_image() As String
        Get
            Return _picture_image
        End Get
        Set(value As String)
            _picture_image = value
        End Set
    End Property
    Private _is_hourly As Integer?
    Public Property is_hourly() As Integer
        Get
            Return _is_hourly.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _is_hourly = value
        End Set
    End Property

    Private _is_te_prefilled As Integer?
    Public Property is_te_prefilled() As Integer
        Get
            Return _is_te_prefilled.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _is_te_prefilled = value
        End Set
    End Property
    Private _time_expense_slip_date_option As String
    Public Property time_expense_slip_date_option() As String
        Get
            Return _time_expense_slip_date_option
        End Get
        Set(value As String)
            _time_expense_slip_date_option = value
        End Set
    End Property
    Private _time_expense_slip_proj_option As String
    Public Property time_expense_slip_proj_option() As String
        Get
            Return _time_expense_slip_proj_option
        End Get
        Set(value As String)
            _time_expense_slip_proj_option = value
        End Set
    End Property
    Private _time_expense_slip_emp_option As String
    Public Property time_expense_slip_emp_option() As String
        Get
            Return _time_expense_slip_emp_option
        End Get
        Set(value As String)
            _time_expense_slip_emp_option = value
        End Set
    End Property
    Private _time_expense_slip_type_option As String
    Public Property time_expense_slip_type_option() As String
        Get
            Return _time_expense_slip_type_option
        End Get
        Set(value As String)
            _time_expense_slip_type_option = value
        End Set
    End Property
    Private _comments As String
    Public Property comments() As String
        Get
            Return _comments
        End Get
        Set(value As String)
            _comments = value
        End Set
    End Property
    ''' <summary>
    ''' A Guid.Empty user_id counts as unset and is left out of both the insert and the update.
    ''' </summary>
    Private _user_id As Guid
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(value As Guid)
            _user_id = value
        End Set
    End Property
    Private _qblinkid As String
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(value As String)
            _qblinkid = value
        End Set
    End Property
    Private _modify_date As Date?
    Public Property modify_date() As Date
        Get
            Return _modify_date.GetValueOrDefault()
        End Get
        Set(value As Date)
            _modify_date = value
        End Set
    End Property

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Assigning Nothing clears every nullable field's value and sets both Guid fields to
    ''' Guid.Empty. Insert_user_hr and Update_user_hr skip all of these, so a fresh instance writes
    ''' nothing until its setters are called.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _user_hr_id = Nothing
        _ol_client_id = Nothing
        _bill_rate = Nothing
        _bio = Nothing
        _cost_rate = Nothing
        _dpe_salary = Nothing
        _dse_salary = Nothing
        _employee_number = Nothing
        _hourly_date_of_adjustment = Nothing
        _hourly_wage = Nothing
        _overhead_tag = Nothing
        _req_hours1 = Nothing
        _req_hours2 = Nothing
        _req_hours3 = Nothing
        _req_hours4 = Nothing
        _req_hours5 = Nothing
        _req_hours6 = Nothing
        _req_hours7 = Nothing
        _salary_annual = Nothing
        _salary_date_of_adjustment = Nothing
        _ssn = Nothing
        _birth_date = Nothing
        _start_date = Nothing
        _termination_date = Nothing
        _picture_image = Nothing
        _is_hourly = Nothing
        _time_expense_slip_date_option = Nothing
        _time_expense_slip_proj_option = Nothing
        _time_expense_slip_emp_option = Nothing
        _time_expense_slip_type_option = Nothing
        _comments = Nothing
        _user_id = Nothing
        _qblinkid = Nothing
        _modify_date = Nothing
    End Sub

    ''' <summary>
    ''' A True result only means the adapter's Update finished. A database or schema error surfaces
    ''' as an exception rather than as False.
    ''' </summary>
    Function Insert_user_hr() As Boolean
        ' WHERE 1=2 matches no row. Fill therefore loads only the column schema, which NewRow and
        ' the command builder need. The open connection comes from the ASP.NET session, so this
        ' must run inside a request that has a session.
        _da_user_hr = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM user_hr WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_hr = New DataSet()
        _da_user_hr.Fill(_ds_user_hr)
        ' The builder derives the INSERT command from the schema-only SELECT above, so it must be
        ' created before the adapter's Update call.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_hr)
        Dim dsrow As System.Data.DataRow
        dsrow = _ds_user_hr.Tables(0).NewRow

        dsrow.BeginEdit()

        ' Guid.Empty is skipped here, so the new row keeps its initial value for user_hr_id unless
        ' the caller supplied an id.
        If _user_hr_id <> Nothing Then
            dsrow("user_hr_id") = _user_hr_id
        End If

        If _ol_client_id.HasValue Then
            dsrow("ol_client_id") = _ol_client_id
        End If

        If _bill_rate.HasValue Then
            dsrow("bill_rate") = _bill_rate
        End If

        ' String fields are written whenever they are not Nothing, so any assigned text replaces
        ' the column value.
        If _bio IsNot Nothing Then
            dsrow("bio") = _bio
        End If

        If _cost_rate.HasValue Then
            dsrow("cost_rate") = _cost_rate
        End If

        If _dpe_salary.HasValue Then
            dsrow("dpe_salary") = _dpe_salary
        End If

        If _dse_salary.HasValue Then
            dsrow("dse_salary") = _dse_salary
        End If

        If _employee_number IsNot Nothing Then
            dsrow("employee_number") = _employee_number
        End If

        If _hourly_date_of_adjustment.HasValue Then
            dsrow("hourly_date_of_adjustment") = _hourly_date_of_adjustment
        End If

        If _hourly_wage.HasValue Then
            dsrow("hourly_wage") = _hourly_wage
        End If

        If _overhead_tag.HasValue Then
            dsrow("overhead_tag") = _overhead_tag
        End If

        If _req_hours1.HasValue Then
            dsrow("req_hours1") = _req_hours1
        End If

        If _req_hours2.HasValue Then
            dsrow("req_hours2") = _req_hours2
        End If

        If _req_hours3.HasValue Then
            dsrow("req_hours3") = _req_hours3
        End If

        If _req_hours4.HasValue Then
            dsrow("req_hours4") = _req_hours4
        End If

        If _req_hours5.HasValue Then
            dsrow("req_hours5") = _req_hours5
        End If

        If _req_hours6.HasValue Then
            dsrow("req_hours6") = _req_hours6
        End If

        If _req_hours7.HasValue Then
            dsrow("req_hours7") = _req_hours7
        End If

        If _salary_annual.HasValue Then
            dsrow("salary_annual") = _salary_annual
        End If

        If _salary_date_of_adjustment.HasValue Then
            dsrow("salary_date_of_adjustment") = _salary_date_of_adjustment
        End If

        If _ssn IsNot Nothing Then
            dsrow("ssn") = _ssn
        End If

        ' On insert, the three nullable dates are simply left out when missing, unlike the update
        ' path below.
        If _birth_date.HasValue Then
            dsrow("birth_date") = _birth_date
        End If

        If _start_date.HasValue Then
            dsrow("start_date") = _start_date
        End If

        If _termination_date.HasValue Then
            dsrow("termination_date") = _termination_date
        End If

        If _picture_image IsNot Nothing Then
            dsrow("picture_image") = _picture_image
        End If

        If _is_hourly.HasValue Then
            dsrow("is_hourly") = _is_hourly
        End If
        If _time_expense_slip_date_option IsNot Nothing Then
            dsrow("time_expense_slip_date_option") = _time_expense_slip_date_option
        End If
        If _time_expense_slip_proj_option IsNot Nothing Then
            dsrow("time_expense_slip_proj_option") = _time_expense_slip_proj_option
        End If
        If _time_expense_slip_emp_option IsNot Nothing Then
            dsrow("time_expense_slip_emp_option") = _time_expense_slip_emp_option
        End If
        If _time_expense_slip_type_option IsNot Nothing Then
            dsrow("time_expense_slip_type_option") = _time_expense_slip_type_option
        End If
        If _comments IsNot Nothing Then
            dsrow("comments") = _comments
        End If

        If _user_id <> Nothing Then
            dsrow("user_id") = _user_id
        End If

        If _qblinkid IsNot Nothing Then
            dsrow("qblinkid") = _qblinkid
        End If

        If _modify_date.HasValue Then
            dsrow("modify_date") = _modify_date
        End If

        ' is_te_prefilled comes last here, but its position does not matter because columns are
        ' addressed by name.
        If _is_te_prefilled.HasValue Then
            dsrow("is_te_prefilled") = _is_te_prefilled
        End If

        dsrow.EndEdit()
        ' Adding the row marks it as Added, which makes the adapter's Update send an INSERT for
        ' it.
        _ds_user_hr.Tables(0).Rows.Add(dsrow)
        _da_user_hr.Update(_ds_user_hr)


        Return True
    End Function

    Function Update_user_hr(ByVal p_id As Guid) As Boolean
        ' The row is selected by the Guid's string form. The builder then derives the UPDATE from
        ' this SELECT, and the method returns False before any change if nothing matched.
        _da_user_hr = New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM user_hr WHERE user_hr_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_user_hr = New DataSet()
        _da_user_hr.Fill(_ds_user_hr)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_user_hr)
        If _ds_user_hr.Tables(0).Rows.Count = 0 Then Return False
        Dim dsrow As System.Data.DataRow
        ' Only the first filled row is edited.
        dsrow = _ds_user_hr.Tables(0).Rows(0)
        dsrow.BeginEdit()

        ' Setting user_hr_id to a value other than p_id rewrites the key. With p_id = A and the
        ' property set to B, the matched row's id becomes B.
        If _user_hr_id <> Nothing Then
            dsrow("user_hr_id") = _user_hr_id
        End If

        If _ol_client_id.HasValue Then
            dsrow("ol_client_id") = _ol_client_id
        End If

        If _bill_rate.HasValue Then
            dsrow("bill_rate") = _bill_rate
        End If

        If _bio IsNot Nothing Then
            dsrow("bio") = _bio
        End If

        If _cost_rate.HasValue Then
            dsrow("cost_rate") = _cost_rate
        End If

        If _dpe_salary.HasValue Then
            dsrow("dpe_salary") = _dpe_salary
        End If

        If _dse_salary.HasValue Then
            dsrow("dse_salary") = _dse_salary
        End If

        If _employee_number IsNot Nothing Then
            dsrow("employee_number") = _employee_number
        End If

        If _hourly_date_of_adjustment.HasValue Then
            dsrow("hourly_date_of_adjustment") = _hourly_date_of_adjustment
        End If

        If _hourly_wage.HasValue Then
            dsrow("hourly_wage") = _hourly_wage
        End If

        If _overhead_tag.HasValue Then
            dsrow("overhead_tag") = _overhead_tag
        End If

        If _req_hours1.HasValue Then
            dsrow("req_hours1") = _req_hours1
        End If

        If _req_hours2.HasValue Then
            dsrow("req_hours2") = _req_hours2
        End If

        If _req_hours3.HasValue Then
            dsrow("req_hours3") = _req_hours3
        End If

        If _req_hours4.HasValue Then
            dsrow("req_hours4") = _req_hours4
        End If

        If _req_hours5.HasValue Then
            dsrow("req_hours5") = _req_hours5
        End If

        If _req_hours6.HasValue Then
            dsrow("req_hours6") = _req_hours6
        End If

        If _req_hours7.HasValue Then
            dsrow("req_hours7") = _req_hours7
        End If

        If _salary_annual.HasValue Then
            dsrow("salary_annual") = _salary_annual
        End If

        If _salary_date_of_adjustment.HasValue Then
            dsrow("salary_date_of_adjustment") = _salary_date_of_adjustment
        End If

        If _ssn IsNot Nothing Then
            dsrow("ssn") = _ssn
        End If

        ' Unlike every other field, the three dates are cleared when missing. For example, an
        ' instance that sets only bill_rate and then calls this method writes bill_rate and also
        ' sets birth_date, start_date and termination_date to NULL. Assign the stored dates before
        ' updating to keep them.
        If _birth_date.HasValue Then
            dsrow("birth_date") = _birth_date
        ElseIf Not _birth_date.HasValue Then
            dsrow("birth_date") = DBNull.Value
        End If

        If _start_date.HasValue Then
            dsrow("start_date") = _start_date
        ElseIf Not _start_date.HasValue Then
            dsrow("start_date") = DBNull.Value
        End If

        If _termination_date.HasValue Then
            dsrow("termination_date") = _termination_date
        ElseIf Not _termination_date.HasValue Then
            dsrow("termination_date") = DBNull.Value
        End If

        ' From here on, unset fields again leave the stored column values untouched.
        If _picture_image IsNot Nothing Then
            dsrow("picture_image") = _picture_image
        End If

        If _is_hourly.HasValue Then
            dsrow("is_hourly") = _is_hourly
        End If

        If _is_te_prefilled.HasValue Then
            dsrow("is_te_prefilled") = _is_te_prefilled
        End If

        If _time_expense_slip_date_option IsNot Nothing Then
            dsrow("time_expense_slip_date_option") = _time_expense_slip_date_option
        End If
        If _time_expense_slip_proj_option IsNot Nothing Then
            dsrow("time_expense_slip_proj_option") = _time_expense_slip_proj_option
        End If
        If _time_expense_slip_emp_option IsNot Nothing Then
            dsrow("time_expense_slip_emp_option") = _time_expense_slip_emp_option
        End If
        If _time_expense_slip_type_option IsNot Nothing Then
            dsrow("time_expense_slip_type_option") = _time_expense_slip_type_option
        End If
        If _comments IsNot Nothing Then
            dsrow("comments") = _comments
        End If

        If _user_id <> Nothing Then
            dsrow("user_id") = _user_id
        End If

        If _qblinkid IsNot Nothing Then
            dsrow("qblinkid") = _qblinkid
        End If

        If _modify_date.HasValue Then
            dsrow("modify_date") = _modify_date
        End If

        ' EndEdit commits the staged values to the row, and the adapter's Update then sends the
        ' generated UPDATE for it. Failures propagate as exceptions.
        dsrow.EndEdit()
        _da_user_hr.Update(_ds_user_hr)

        Return True
    End Function

    ''' <summary>
    ''' The result is whatever SQLNative.ExecuteSql reports for a delete keyed on the row id.
    ''' </summary>
    Function Delete_user_hr(ByVal p_id As Guid) As Boolean
        Dim cmd As String = "DELETE FROM user_hr WHERE user_hr_id = '" & p_id.ToString & "';"
        Dim bc As New SQLNative
        Return bc.ExecuteSql(cmd, False)
    End Function

    ''' <summary>
    ''' Removes every user_hr row whose user_id matches, however many there are. If none match, no
    ''' row is removed.
    ''' </summary>
    Function Delete_user_hr_by_user_id(ByVal p_id As Guid) As Boolean
        Dim cmd As String = "DELETE FROM user_hr WHERE user_id = '" & p_id.ToString & "';"
        Dim bc As New SQLNative
        Return bc.ExecuteSql(cmd, False)
    End Function

    '------------------------------------------------------------
    ' user_hr
    ' Purpose : get time_project_vl_format from user_table
    ' 		and  time_expense_slip_proj_option
    '------------------------------------------------------------
    Public Shared Function gf_getTimeExpenseSettings(ByVal userid As Guid) As DataTable
        ' Uses SQLNative's connection string, not the session connection used above, so this method
        ' also works where the session value is absent.
        Try
            ' The Using block closes and disposes this connection whether the method returns
            ' normally or an exception leaves it.
            Using cn As New SqlClient.SqlConnection(New SQLNative().ConnectionString)
                If cn.State <> ConnectionState.Open Then cn.Open()
                Dim cmd As SqlClient.SqlCommand = cn.CreateCommand
                With cmd
                    ' The left outer join keeps the user_hr row even when user_table has no match,
                    ' in which case time_project_vl_format is DBNull. top(1) limits the result to
                    ' at most one row. With no user_hr row for the user, the table comes back with
                    ' its columns but no rows.
                    .CommandText = "select top(1) u.time_project_vl_format ,uhr.* from [user_hr] uhr left outer join [user_table] u on u.user_id=uhr.user_id where uhr.user_id=@user_id"
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                    ' The user id is passed as a typed uniqueidentifier parameter, not
                    ' concatenated into the SQL text as the instance methods do.
                    .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = userid
                End With
                ' The returned table is named timehrsettings and holds time_project_vl_format
                ' followed by every user_hr column.
                Dim reader As DataTable = New DataTable("timehrsettings")
                Dim da As New SqlClient.SqlDataAdapter(cmd)
                ' The connection is already open, so Fill leaves it open and the Using block
                ' closes it.
                da.Fill(reader)
                Return reader
            End Using
        Catch ex As SqlClient.SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
