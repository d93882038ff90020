' Stores rows of pref_phases_job_codes, each holding a pref_phase_id, a pref_job_code_id and a
' client number under its own row id. Properties carry the values to write. Insert_ and Update_
' open a fresh adapter on the session connection "cnGlobal", copy only the fields that were set
' into the row, and let a SqlCommandBuilder generate the SQL. The three delete methods each build
' a DELETE with a different filter (by row id, by phase, or by phase and job code together) and
' return SQLNative.ExecuteSql's result.
Imports System.Web
Imports System.Data.SqlClient

Public Class pref_phases_job_codes
    Private _ds_pref_phases_job_codes As DataSet
    Private _da_pref_phases_job_codes As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' All three ids are Guids that count as unset while at their default, and are then skipped.
    ''' </summary>
    Private _pref_phase_job_code_id As Guid
    Private _pref_phase_id As Guid
    Private _pref_job_code_id As Guid
    ''' <summary>
    ''' Kept nullable so an unset client number is left out, while the property reads it as 0.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)

    Public Sub New()
        ' Resets every field so that nothing is written until a property is assigned.
        fpSetVariableToNothing()
    End Sub
    Public Property pref_phase_job_code_id() As Guid
        Get
            Return _pref_phase_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_job_code_id = Value
        End Set
    End Property
    Public Property pref_phase_id() As Guid
        Get
            Return _pref_phase_id
        End Get
        Set(ByVal Value As Guid)
            _pref_phase_id = Value
        End Set
    End Property
    Public Property pref_job_code_id() As Guid
        Get
            Return _pref_job_code_id
        End Get
        Set(ByVal Value As Guid)
            _pref_job_code_id = Value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _pref_phase_job_code_id = Nothing
        _pref_phase_id = Nothing
        _pref_job_code_id = Nothing
        _ol_client_id = Nothing
    End Sub
    Public Function Insert_pref_phases_job_codes() As Boolean
        ' No row satisfies 1=2, so Fill returns just the column layout needed for NewRow and the
        ' INSERT.
        _da_pref_phases_job_codes = New SqlDataAdapter("SELECT * FROM pref_phases_job_codes WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases_job_codes = New DataSet
        _da_pref_phases_job_codes.Fill(_ds_pref_phases_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases_job_codes)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        drCurrent = _ds_pref_phases_job_codes.Tables(0).NewRow
        drCurrent.BeginEdit()
        ' Only set ids are copied. An insert with just the two link ids leaves
        ' pref_phase_job_code_id DBNull in the row.
        If _pref_phase_job_code_id <> guidEmptyBox Then drCurrent("pref_phase_job_code_id") = _pref_phase_job_code_id
        If _pref_phase_id <> guidEmptyBox Then drCurrent("pref_phase_id") = _pref_phase_id
        If _pref_job_code_id <> guidEmptyBox Then drCurrent("pref_job_code_id") = _pref_job_code_id
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        drCurrent.EndEdit()
        _ds_pref_phases_job_codes.Tables(0).Rows.Add(drCurrent)
        ' Throws on database errors; otherwise the method always returns True.
        _da_pref_phases_job_codes.Update(_ds_pref_phases_job_codes)
        Return True
    End Function
    Public Function Update_pref_phases_job_codes(ByVal p_id As Guid) As Boolean
        ' Loads the row by its own id; the builder needs the table's key to form the UPDATE.
        _da_pref_phases_job_codes = New SqlDataAdapter("SELECT * FROM pref_phases_job_codes WHERE pref_phase_job_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_phases_job_codes = New DataSet
        _da_pref_phases_job_codes.Fill(_ds_pref_phases_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_phases_job_codes)
        Dim drCurrent As DataRow
        Dim guidEmptyBox As Guid

        ' Returns False when the id matches nothing.
        If _ds_pref_phases_job_codes.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        drCurrent = _ds_pref_phases_job_codes.Tables(0).Rows(0)
        drCurrent.BeginEdit()
        ' Set fields overwrite and unset ones keep their stored values. An update carrying only
        ' pref_job_code_id changes that column and leaves pref_phase_id as it was.
        If _pref_phase_job_code_id <> guidEmptyBox Then drCurrent("pref_phase_job_code_id") = _pref_phase_job_code_id
        If _pref_phase_id <> guidEmptyBox Then drCurrent("pref_phase_id") = _pref_phase_id
        If _pref_job_code_id <> guidEmptyBox Then drCurrent("pref_job_code_id") = _pref_job_code_id
        If _ol_client_id.HasValue = True Then drCurrent("ol_client_id") = _ol_client_id
        drCurrent.EndEdit()
        _da_pref_phases_job_codes.Update(_ds_pref_phases_job_codes)
        Return True
    End Function
    Public Function Delete_pref_phases_job_codes(ByVal p_id As Guid) As Boolean
        ' Removes one row by its own id.
        Dim strSQL As String = "DELETE FROM pref_phases_job_codes WHERE pref_phase_job_code_id = '" & p_id.ToString & "';"
        Dim objSQL As New SQLNative
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function Delete_pref_phases_job_codes_by_pref_phase_id(ByVal p_id As Guid) As Boolean
        ' Removes every row with this pref_phase_id, whatever its job code. For example, three
        ' rows of one phase go in a single statement.
        Dim strSQL As String = "DELETE FROM pref_phases_job_codes WHERE pref_phase_id = '" & p_id.ToString & "';"
        Dim objSQL As New SQLNative
        ' The result of ExecuteSql is passed straight back.
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function Delete_pref_phase_job_code_By_PhaseID(ByVal phaseId As Guid, pJobCodeID As Guid) As Boolean
        ' Both conditions must match, so only rows pairing this phase with this job code are
        ' removed; other rows of the phase remain.
        Dim strSQL As String = "DELETE FROM pref_phases_job_codes WHERE pref_phase_id='" & phaseId.ToString & "' AND pref_job_code_id = '" & pJobCodeID.ToString() & "';"
        Dim objSQL As New SQLNative
        If objSQL.ExecuteSql(strSQL, False) Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
