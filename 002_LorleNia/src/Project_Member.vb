' Holds one project member's values in memory and moves them to and from the project_member table.
' Callers set the properties they care about, then call the insert, update or delete method, and
' each of these builds its own query. Insert and update work through a SqlDataAdapter on the
' session connection "cnGlobal". A SqlCommandBuilder writes the INSERT or UPDATE, and only fields
' that hold a value are copied into the row. The shared detail lookup opens its own connection and
' does not touch instance state. Delete runs a single statement through SQLNative.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Guid fields count as unset while they equal Guid.Empty, nullable fields while HasValue is False,
''' and string fields while they are Nothing; insert and update skip unset fields.
''' </summary>
Public Class Project_member
    'project_member_id
    'project_team_id
    'role_id
    'ol_client_id
    'shuffle
    'sort_order
    'bill_rate
    'flag_active
    'flag_approve_slips
    'flag_use_for_proposal
    'user_bio
    'user_id
    'project_id
    'user_photo
    'clc_total_amount_time
    'clc_total_hours_time
    'clc_total_amount_expense
    'clc_total_hours_expense
    'create_date
    'modify_date
    'created_by_id
    'modified_by_id
    'member_role
    'qblinkid

    Private _project_member_id As Guid
    Private _project_team_id, _role_id As Guid
    ''' <summary>
    ''' These six are stored as Short even where the public property is Double or Integer, so every
    ''' setter value is converted to Short on assignment.
    ''' </summary>
    Private _ol_client_id, _shuffle, _sort_order, _flag_active, _flag_approve_slips, _flag_use_for_proposal As Nullable(Of Short)
    ''' <summary>
    ''' Nullable so that a never-assigned rate can be told apart from an explicit 0, which insert
    ''' and update still write.
    ''' </summary>
    Private _bill_rate As Nullable(Of Double)
    ''' <summary>
    ''' Nothing means unset; an empty string counts as set and is written to the column.
    ''' </summary>
    Private _user_bio As String = Nothing
    Private _user_id, _project_id As Guid
    Private _user_photo As String = Nothing
    Private _clc_total_amount_time, _clc_total_hours_time, _clc_total_amount_expense, _clc_total_hours_expense As Nullable(Of Double)
    ''' <summary>
    ''' Nullable so that insert and update only write dates that were explicitly assigned.
    ''' </summary>
    Private _create_date, _modify_date As Nullable(Of DateTime)
    ''' <summary>
    ''' Guid.Empty means unset for all Guid fields, so an empty Guid can never be written to these
    ''' columns through this class.
    ''' </summary>
    Private _created_by_id, _modified_by_id As Guid
    Private _member_role As String
    Private _qblinkid As String

    ''' <summary>
    ''' The dataset, adapter and builder are replaced on every insert or update call, so they only
    ''' reflect the most recent operation.
    ''' </summary>
    Private _ds_project_member As DataSet
    Private _da_project_member As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Public Property project_team_id() As Guid
        Get
            Return _project_team_id
        End Get
        Set(ByVal Value As Guid)
            _project_team_id = Value
        End Set
    End Property
    Public Property project_member_id() As Guid
        Get
            Return _project_member_id
        End Get
        Set(ByVal Value As Guid)
            _project_member_id = Value
        End Set
    End Property
    Public Property role_id() As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal Value As Guid)
            _role_id = Value
        End Set
    End Property
    ''' <summary>
    ''' The Double value is narrowed into a Nullable(Of Short): setting 2.5 stores 2 and 3.5 stores
    ''' 4 (round half to even), and values outside -32768..32767 throw OverflowException.
    ''' </summary>
    Public Property ol_client_id() As Double
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Double)
            _ol_client_id = Value
        End Set
    End Property
    Public Property shuffle() As Double
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Double)
            _shuffle = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting any value here marks the field as present; an Integer above 32767 throws
    ''' OverflowException when converted to Short.
    ''' </summary>
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning this property, even with 0, makes HasValue True, so the rate is written on the
    ''' next insert or update.
    ''' </summary>
    Public Property bill_rate() As Double
        Get
            Return _bill_rate
        End Get
        Set(ByVal Value As Double)
            _bill_rate = Value
        End Set
    End Property
    Public Property flag_active() As Double
        Get
            Return _flag_active
        End Get
        Set(ByVal Value As Double)
            _flag_active = Value
        End Set
    End Property
    Public Property flag_approve_slips() As Double
        Get
            Return _flag_approve_slips
        End Get
        Set(ByVal Value As Double)
            _flag_approve_slips = Value
        End Set
    End Property
    Public Property flag_use_for_proposal() As Integer
        Get
            Return _flag_use_for_proposal
        End Get
        Set(ByVal Value As Integer)
            _flag_use_for_proposal = Value
        End Set
    End Property
    Public Property user_bio() As String
        Get
            Return _user_bio
        End Get
        Set(ByVal Value As String)
            _user_bio = Value
        End Set
    End Property
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As Guid)
            _user_id = Value
        End Set
    End Property
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property
    Public Property user_photo() As String
        Get
            Return _user_photo
        End Get
        Set(ByVal Value As String)
            _user_photo = Value
        End Set
    End Property
    Public Property clc_total_amount_time() As Double
        Get
            Return _clc_total_amount_time
        End Get
        Set(ByVal Value As Double)
            _clc_total_amount_time = Value
        End Set
    End Property
    Public Property clc_total_hours_time() As Double
        Get
            Return _clc_total_hours_time
        End Get
        Set(ByVal Value As Double)
            _clc_total_hours_time = Value
        End Set
    End Property
    Public Property clc_total_amount_expense() As Double
        Get
            Return _clc_total_amount_expense
        End Get
        Set(ByVal Value As Double)
            _clc_total_amount_expense = Value
        End Set
    End Property
    Public Property clc_total_hours_expense() As Double
        Get
            Return _clc_total_hours_expense
        End Get
        Set(ByVal Value As Double)
            _clc_total_hours_expense = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a Date stores it in a Nullable(Of DateTime), so from then on insert and update
    ''' write this column.
    ''' </summary>
    Public Property create_date() As Date
        Get
            Return _create_date
        End Get
        Set(ByVal Value As Date)
            _create_date = Value
        End Set
    End Property
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As Date)
            _modify_date = Value
        End Set
    End Property
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property
    Public Property member_role() As String
        Get
            Return _member_role
        End Get
        Set(ByVal Value As String)
            _member_role = Value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal Value As String)
            _qblinkid = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a table of bill_rate, member_role and role_id for every project_member row matching
    ''' both ids. An empty table means no membership, and more than one row is returned as is.
    ''' </summary>
    Public Shared Function gf_GetMemberDetail(ByVal user_id As Guid, ByVal project_id As Guid) As DataTable
        Try
            ' Uses its own connection from SQLNative rather than the session connection, and the
            ' Using block disposes it on every path out, including exceptions.
            Using cn As New SqlConnection(New SQLNative().ConnectionString)


                ' A freshly constructed connection starts closed, so Open always runs here.
                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If
                Dim cm As SqlCommand = cn.CreateCommand
                With cm
                    ' isnull turns a NULL bill rate into 0, so callers never see DBNull in that
                    ' column.
                    .CommandText = " SELECT isnull(project_member.bill_rate,0) as bill_rate, member_role, role_id FROM project_member " + _
                                   "WHERE project_member.project_id = @project_id  " + _
                                   "AND project_member.user_id = @user_id"
                    .CommandType = CommandType.Text
                    .Transaction = Nothing

                    ' SqlClient binds parameters by name, so adding @user_id before @project_id
                    ' does not have to match their order in the query text.
                    .Parameters.Add(New SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
                    .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id
                End With

                Dim dt As New DataTable("project_member")
                Dim da As New SqlDataAdapter(cm)
                ' The table is filled while the connection is still open; it stays usable after
                ' the Using block closes the connection.
                da.Fill(dt)
                Return dt
            End Using
        Catch exp As SqlException
            ' Both catch blocks rethrow, so any failure reaches the caller rather than producing
            ' an empty table.
            Throw exp
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one new row built from every set field and returns True. Any exception from Fill or
    ''' Update propagates, so False is never returned.
    ''' </summary>
    Public Function Insert_project_member() As Boolean
        ' WHERE 1=2 returns no rows but gives the dataset the table's column schema, which the new
        ' row and the command builder both need.
        _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_member = New DataSet
        _da_project_member.Fill(_ds_project_member)
        ' The builder derives the INSERT command from the SELECT * above, so column names in the
        ' row must match the table exactly.
        _cmdBuilder = New SqlCommandBuilder(_da_project_member)
        Dim rowProjectMember As DataRow
        rowProjectMember = _ds_project_member.Tables(0).NewRow
        rowProjectMember.BeginEdit()
        ' Columns whose fields are unset stay DBNull in the new row and are sent to the database
        ' as NULL.
        If _project_member_id <> Nothing Then rowProjectMember("project_member_id") = _project_member_id
        If _project_team_id <> Nothing Then rowProjectMember("project_team_id") = _project_team_id
        If _role_id <> Nothing Then rowProjectMember("role_id") = _role_id
        ' HasValue guards keep an unset nullable from being written; an assigned 0 is still
        ' written.
        If _ol_client_id.HasValue Then rowProjectMember("ol_client_id") = CType(_ol_client_id, Double)
        If _shuffle.HasValue Then rowProjectMember("shuffle") = CType(_shuffle, Double)
        If _sort_order.HasValue Then rowProjectMember("sort_order") = CType(_sort_order, Double)
        If _bill_rate.HasValue Then rowProjectMember("bill_rate") = CType(_bill_rate, Double)
        If _flag_active.HasValue Then rowProjectMember("flag_active") = CType(_flag_active, Double)
        If _flag_approve_slips.HasValue Then rowProjectMember("flag_approve_slips") = CType(_flag_approve_slips, Double)
        If _flag_use_for_proposal.HasValue Then rowProjectMember("flag_use_for_proposal") = CType(_flag_use_for_proposal, Double)
        ' Only Nothing is skipped here; an empty string is written as an empty value.
        If _user_bio IsNot Nothing Then rowProjectMember("user_bio") = _user_bio
        If user_id <> Nothing Then rowProjectMember("user_id") = _user_id
        If _project_id <> Nothing Then rowProjectMember("project_id") = _project_id
        If _user_photo IsNot Nothing Then rowProjectMember("user_photo") = _user_photo
        If _clc_total_amount_time.HasValue Then rowProjectMember("clc_total_amount_time") = CType(_clc_total_amount_time, Double)
        If _clc_total_hours_time.HasValue Then rowProjectMember("clc_total_hours_time") = CType(_clc_total_hours_time, Double)
        If _clc_total_amount_expense.HasValue Then rowProjectMember("clc_total_amount_expense") = CType(_clc_total_amount_expense, Double)
        If _clc_total_hours_expense.HasValue Then rowProjectMember("clc_total_hours_expense") = CType(_clc_total_hours_expense, Double)
        If _create_date.HasValue Then rowProjectMember("create_date") = CType(_create_date, DateTime)
        If _modify_date.HasValue Then rowProjectMember("modify_date") = CType(_modify_date, DateTime)
        If _created_by_id <> Nothing Then rowProjectMember("created_by_id") = created_by_id
        If _modified_by_id <> Nothing Then rowProjectMember("modified_by_id") = _modified_by_id
        If _member_role IsNot Nothing Then rowProjectMember("member_role") = _member_role
        If _qblinkid IsNot Nothing Then rowProjectMember("qblinkid") = _qblinkid
        rowProjectMember.EndEdit()
        ' The row must be added to the table so that Update sees it as Added and issues the
        ' generated INSERT.
        _ds_project_member.Tables(0).Rows.Add(rowProjectMember)
        ' Fill and Update each open the session connection if it is closed and return it to its
        ' previous state afterwards.
        _da_project_member.Update(_ds_project_member)
        Insert_project_member = True
    End Function

    ''' <summary>
    ''' Loads the row whose project_member_id equals p_id and overwrites only the columns whose
    ''' fields are set. It returns False when no row matches or on any exception, otherwise True.
    ''' </summary>
    Public Function Update_project_member(ByVal p_id As Guid) As Boolean
        Try
            ' The generated UPDATE needs key column information from this SELECT * result to build
            ' its WHERE clause.
            _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE project_member_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_member = New DataSet
            _da_project_member.Fill(_ds_project_member)
            _cmdBuilder = New SqlCommandBuilder(_da_project_member)
            Dim rowProjectMember As DataRow

            ' No matching row means nothing to change, so this returns before the builder is ever
            ' used.
            If _ds_project_member.Tables(0).Rows.Count = 0 Then Return False
            rowProjectMember = _ds_project_member.Tables(0).Rows(0)

            rowProjectMember.BeginEdit()

            ' Unset fields leave the stored value untouched, so this method cannot clear a column
            ' to NULL; for example, an unset bill_rate keeps whatever rate is stored.
            If _project_member_id <> Nothing Then rowProjectMember("project_member_id") = _project_member_id
            If _project_team_id <> Nothing Then rowProjectMember("project_team_id") = _project_team_id
            If _role_id <> Nothing Then rowProjectMember("role_id") = _role_id
            If _ol_client_id.HasValue Then rowProjectMember("ol_client_id") = CType(_ol_client_id, Double)
            If _shuffle.HasValue Then rowProjectMember("shuffle") = CType(_shuffle, Double)
            If _sort_order.HasValue Then rowProjectMember("sort_order") = CType(_sort_order, Double)
            If _bill_rate.HasValue Then rowProjectMember("bill_rate") = CType(_bill_rate, Double)
            If _flag_active.HasValue Then rowProjectMember("flag_active") = CType(_flag_active, Double)
            If _flag_approve_slips.HasValue Then rowProjectMember("flag_approve_slips") = CType(_flag_approve_slips, Double)
            If _flag_use_for_proposal.HasValue Then rowProjectMember("flag_use_for_proposal") = CType(_flag_use_for_proposal, Double)
            If _user_bio IsNot Nothing Then rowProjectMember("user_bio") = _user_bio
            If _user_id <> Nothing Then rowProjectMember("user_id") = _user_id
            If _project_id <> Nothing Then rowProjectMember("project_id") = _project_id
            If _user_photo IsNot Nothing Then rowProjectMember("user_photo") = _user_photo
            If _clc_total_amount_time.HasValue Then rowProjectMember("clc_total_amount_time") = CType(_clc_total_amount_time, Double)
            If _clc_total_hours_time.HasValue Then rowProjectMember("clc_total_hours_time") = CType(_clc_total_hours_time, Double)
            If _clc_total_amount_expense.HasValue Then rowProjectMember("clc_total_amount_expense") = CType(_clc_total_amount_expense, Double)
            If _clc_total_hours_expense.HasValue Then rowProjectMember("clc_total_hours_expense") = CType(_clc_total_hours_expense, Double)
            If _create_date.HasValue Then rowProjectMember("create_date") = CType(_create_date, Date)
            If _modify_date.HasValue Then rowProjectMember("modify_date") = CType(_modify_date, Date)
            If _created_by_id <> Nothing Then rowProjectMember("created_by_id") = _created_by_id
            If _modified_by_id <> Nothing Then rowProjectMember("modified_by_id") = _modified_by_id
            If _member_role IsNot Nothing Then rowProjectMember("member_role") = _member_role
            If _qblinkid IsNot Nothing Then rowProjectMember("qblinkid") = _qblinkid

            rowProjectMember.EndEdit()

            ' With the builder's default concurrency check, a row changed by someone else since
            ' the Fill raises DBConcurrencyException, which the catch turns into False.
            _da_project_member.Update(_ds_project_member)
            Update_project_member = True

        Catch ex As Exception
            ' Every failure, including a lost connection or a conversion error, is reported only
            ' as False, and the exception is discarded.
            Update_project_member = False
        End Try
    End Function

    ''' <summary>
    ''' Same as the single-id update, but it finds the row by project_id and user_id together.
    ''' </summary>
    Public Function Update_project_member(ByVal p_id As Guid, ByVal u_id As Guid) As Boolean
        Try
            _da_project_member = New SqlDataAdapter("SELECT * FROM project_member WHERE project_id = '" & p_id.ToString() & "' and user_id = '" & u_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_member = New DataSet
            _da_project_member.Fill(_ds_project_member)
            _cmdBuilder = New SqlCommandBuilder(_da_project_member)
            Dim rowProjectMember As DataRow

            ' If several rows match this pair, only the first one returned is modified and the
            ' rest are left as they were.
            If _ds_project_member.Tables(0).Rows.Count = 0 Then Return False
            rowProjectMember = _ds_project_member.Tables(0).Rows(0)

            rowProjectMember.BeginEdit()

            If _project_member_id <> Nothing Then rowProjectMember("project_member_id") = _project_member_id
            If _project_team_id <> Nothing Then rowProjectMember("project_team_id") = _project_team_id
            If _role_id <> Nothing Then rowProjectMember("role_id") = _role_id
            If _ol_client_id.HasValue Then rowProjectMember("ol_client_id") = CType(_ol_client_id, Double)
            If _shuffle.HasValue Then rowProjectMember("shuffle") = CType(_shuffle, Double)
            If _sort_order.HasValue Then rowProjectMember("sort_order") = CType(_sort_order, Double)
            If _bill_rate.HasValue Then rowProjectMember("bill_rate") = CType(_bill_rate, Double)
            If _flag_active.HasValue Then rowProjectMember("flag_active") = CType(_flag_active, Double)
            If _flag_approve_slips.HasValue Then rowProjectMember("flag_approve_slips") = CType(_flag_approve_slips, Double)
            If _flag_use_for_proposal.HasValue Then rowProjectMember("flag_use_for_proposal") = CType(_flag_use_for_proposal, Double)
            If _user_bio IsNot Nothing Then rowProjectMember("user_bio") = _user_bio
            If _user_id <> Nothing Then rowProjectMember("user_id") = _user_id
            If _project_id <> Nothing Then rowProjectMember("project_id") = _project_id
            If _user_photo IsNot Nothing Then rowProjectMember("user_photo") = _user_photo
            If _clc_total_amount_time.HasValue Then rowProjectMember("clc_total_amount_time") = CType(_clc_total_amount_time, Double)
            If _clc_total_hours_time.HasValue Then rowProjectMember("clc_total_hours_time") = CType(_clc_total_hours_time, Double)
            If _clc_total_amount_expense.HasValue Then rowProjectMember("clc_total_amount_expense") = CType(_clc_total_amount_expense, Double)
            If _clc_total_hours_expense.HasValue Then rowProjectMember("clc_total_hours_expense") = CType(_clc_total_hours_expense, Double)
            If _create_date.HasValue Then rowProjectMember("create_date") = CType(_create_date, Date)
            If _modify_date.HasValue Then rowProjectMember("modify_date") = CType(_modify_date, Date)
            If _created_by_id <> Nothing Then rowProjectMember("created_by_id") = _created_by_id
            If _modified_by_id <> Nothing Then rowProjectMember("modified_by_id") = _modified_by_id
            If _member_role IsNot Nothing Then rowProjectMember("member_role") = _member_role
            If _qblinkid IsNot Nothing Then rowProjectMember("qblinkid") = _qblinkid

            rowProjectMember.EndEdit()

            _da_project_member.Update(_ds_project_member)
            Update_project_member = True

        Catch ex As Exception
            Update_project_member = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by project_member_id and returns True when ExecuteSql returns a nonzero value.
    ''' </summary>
    Public Function Delete_project_member(ByVal p_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM project_member WHERE project_member_id = '" & p_id.ToString() & "';"
        Dim oSQLNative As New SQLNative
        ' Goes through SQLNative rather than the session connection used by insert and update.
        Return oSQLNative.ExecuteSql(strSQL, False) <> 0
    End Function
    ''' <summary>
    ''' Deletes every row matching both project_id and user_id, and returns True when ExecuteSql's
    ''' result is nonzero.
    ''' </summary>
    Public Function Delete_project_member(ByVal p_id As Guid, ByVal u_id As Guid) As Boolean
        Dim strSQL As String = "DELETE FROM project_member WHERE project_id = '" & p_id.ToString() & "' and user_id = '" & u_id.ToString() & "';"
        Dim oSQLNative As New SQLNative
        Return oSQLNative.ExecuteSql(strSQL, False) <> 0
    End Function
End Class
