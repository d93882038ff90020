' Holds one pref_project_team_member row in typed fields and writes it with the same pattern as
' the other preference tables: set the wanted properties, then insert, update by id, or delete.
' Insert and update fill a fresh DataSet through an adapter on the session connection "cnGlobal",
' copy only the set fields into the row, and let a SqlCommandBuilder produce the SQL. The delete
' method can also clear a whole team's members, filtered by the status of each member's user in
' user_table. Every delete mode returns SQLNative.ExecuteSql's result.
Imports System.Web
Imports System.Data.SqlClient

Public Class pref_project_team_member
    Private _ds_pref_project_team_member As DataSet
    Private _da_pref_project_team_member As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' Guid fields count as unset while at their default value.
    ''' </summary>
    Private _pref_project_team_member_id As Guid
    Private _pref_project_team_id As Guid
    Private _user_id As Guid
    Private _role_id As Guid
    ''' <summary>
    ''' Stored as a nullable Double so an unset rate is left out of the row rather than written as
    ''' 0.
    ''' </summary>
    Private _billing_rate As Nullable(Of Double)
    ''' <summary>
    ''' Unset integer fields are skipped on write, while a set 0 is written.
    ''' </summary>
    Private _flag_active As Nullable(Of Integer)
    Private _flag_approve_slips As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)

    Public Sub New()
        ' Puts every field into the unset state the write methods check.
        fpSetVariableToNothing()
    End Sub
    Public Property pref_project_team_member_id() As Guid
        Get
            Return _pref_project_team_member_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_team_member_id = Value
        End Set
    End Property
    Public Property pref_project_team_id() As Guid
        Get
            Return _pref_project_team_id
        End Get
        Set(ByVal Value As Guid)
            _pref_project_team_id = Value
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
    Public Property role_id() As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal Value As Guid)
            _role_id = Value
        End Set
    End Property
    Public Property billing_rate() As Double
        Get
            Return _billing_rate
        End Get
        Set(ByVal Value As Double)
            _billing_rate = Value
        End Set
    End Property
    Public Property flag_active() As Integer
        Get
            Return _flag_active
        End Get
        Set(ByVal Value As Integer)
            _flag_active = Value
        End Set
    End Property
    Public Property flag_approve_slips() As Integer
        Get
            Return _flag_approve_slips
        End Get
        Set(ByVal Value As Integer)
            _flag_approve_slips = Value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            _sort_order = Value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _pref_project_team_member_id = Nothing
        _pref_project_team_id = Nothing
        _user_id = Nothing
        _role_id = Nothing
        _billing_rate = Nothing
        _flag_active = Nothing
        _flag_approve_slips = Nothing
        _ol_client_id = Nothing
        _shuffle = Nothing
        _sort_order = Nothing
    End Sub
    Public Function Insert_pref_project_team_member() As Boolean
        ' The 1=2 filter loads no rows, only the columns that NewRow and the builder's INSERT
        ' need.
        _da_pref_project_team_member = New SqlDataAdapter("SELECT * FROM pref_project_team_member WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team_member = New DataSet
        _da_pref_project_team_member.Fill(_ds_pref_project_team_member)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team_member)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        drCurrent = _ds_pref_project_team_member.Tables(0).NewRow
        drCurrent.BeginEdit()
        ' Copies set fields only. Example: setting user_id, pref_project_team_id and billing_rate
        ' = 85.5 gives a row with those three values and DBNull elsewhere.
        If _pref_project_team_member_id <> guidEmptyBox Then drCurrent("pref_project_team_member_id") = _pref_project_team_member_id
        If _pref_project_team_id <> guidEmptyBox Then drCurrent("pref_project_team_id") = _pref_project_team_id
        If _user_id <> guidEmptyBox Then drCurrent("user_id") = _user_id
        If _role_id <> guidEmptyBox Then drCurrent("role_id") = _role_id
        If _billing_rate.HasValue = True Then drCurrent("billing_rate") = _billing_rate
        If _flag_active.HasValue = True Then drCurrent("flag_active") = _flag_active
        If _flag_approve_slips.HasValue = True Then drCurrent("flag_approve_slips") = _flag_approve_slips
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        drCurrent.EndEdit()
        _ds_pref_project_team_member.Tables(0).Rows.Add(drCurrent)
        ' True follows any completed Update; failures arrive as exceptions.
        _da_pref_project_team_member.Update(_ds_pref_project_team_member)
        Return True
    End Function
    Public Function Update_pref_project_team_member(ByVal p_id As Guid) As Boolean
        ' Loads the member row by its id. The builder forms the UPDATE from this SELECT and needs
        ' the table's key column.
        _da_pref_project_team_member = New SqlDataAdapter("SELECT * FROM pref_project_team_member WHERE pref_project_team_member_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team_member = New DataSet
        _da_pref_project_team_member.Fill(_ds_pref_project_team_member)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team_member)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        ' A missing member yields False.
        If _ds_pref_project_team_member.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        drCurrent = _ds_pref_project_team_member.Tables(0).Rows(0)
        drCurrent.BeginEdit()
        ' Unset fields keep their stored values, so setting only flag_active = 0 changes just that
        ' column.
        If _pref_project_team_member_id <> guidEmptyBox Then drCurrent("pref_project_team_member_id") = _pref_project_team_member_id
        If _pref_project_team_id <> guidEmptyBox Then drCurrent("pref_project_team_id") = _pref_project_team_id
        If _user_id <> guidEmptyBox Then drCurrent("user_id") = _user_id
        If _role_id <> guidEmptyBox Then drCurrent("role_id") = _role_id
        If _billing_rate.HasValue = True Then drCurrent("billing_rate") = _billing_rate
        If _flag_active.HasValue = True Then drCurrent("flag_active") = _flag_active
        If _flag_approve_slips.HasValue = True Then drCurrent("flag_approve_slips") = _flag_approve_slips
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        If _shuffle.HasValue = True Then drCurrent("shuffle") = _shuffle
        If _sort_order.HasValue = True Then drCurrent("sort_order") = _sort_order
        drCurrent.EndEdit()
        ' Sends the edited row as an UPDATE through the builder's command.
        _da_pref_project_team_member.Update(_ds_pref_project_team_member)
        Return True
    End Function
    Public Function Delete_pref_project_team_member(ByVal p_id As Guid, Optional pEmployeeType As String = "", Optional pTeamId As String = "") As Boolean
        Dim strSQL As String
        ' Single quotes in the team id are doubled so the id stays inside the quoted literal
        ' below. p_id is used only in the default mode.
        Dim strTeamId As String = Replace(pTeamId, "'", "''")

        ' An empty pEmployeeType deletes the one row whose member id is p_id and ignores pTeamId.
        If pEmployeeType = "" Then
            strSQL = "DELETE FROM pref_project_team_member WHERE pref_project_team_member_id = '" & p_id.ToString & "';"
        ElseIf pEmployeeType = "InActive" Then
            ' Removes the team's members whose user status is anything but 'Active'. A
            ' 'Terminated' user is removed here as well, while an 'Active' user stays.
            strSQL = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & strTeamId & "' AND user_id in(SELECT user_id from user_table where status <>'Active');"
        ElseIf pEmployeeType = "Terminated" Then
            ' Narrower than InActive: only users whose status equals 'Terminated' are removed.
            strSQL = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & strTeamId & "' AND user_id in(SELECT user_id from user_table where status ='Terminated');"
        ElseIf pEmployeeType = "All" Then
            ' Removes every member of the team regardless of user status.
            strSQL = "DELETE FROM pref_project_team_member WHERE  pref_project_team_id='" & strTeamId & "';"
        End If
        ' A pEmployeeType outside the four handled values leaves strSQL Nothing, and it is still
        ' handed to ExecuteSql.
        Dim objSQL As New SQLNative
        ' Returns ExecuteSql's boolean unchanged.
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
