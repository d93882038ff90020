''' <summary>
''' Writes and removes project_phase_job_code rows, each tying a project phase to a project job
''' code. Insert and update load a DataSet through a SqlDataAdapter on the session connection
''' "cnGlobal". A SqlCommandBuilder generates the write command, the set properties are copied into
''' the row, and Update sends it back. Each of these calls rebuilds the adapter, DataSet and builder
''' fields, so nothing carries over between calls. The deletes build SQL text and return what
''' SQLNative.ExecuteSql gives back.
''' </summary>
Public Class project_phase_job_code

    Public Property project_phase_job_code_id As Guid
    Public Property project_phase_id As Guid
    Public Property project_job_code_id As Guid
    Public Property ol_client_id As Nullable(Of Short)
    Private _ds_project_phase_job_code As DataSet
    Private _da_project_phase_job_code As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Function Insert_project_phase_job_code() As Boolean
        ' WHERE 1=2 matches no row, so Fill brings back only the table's columns. That gives
        ' NewRow the right shape and gives the builder the schema for its INSERT.
        _da_project_phase_job_code = New SqlClient.SqlDataAdapter("SELECT * FROM project_phase_job_code WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_phase_job_code = New DataSet()
        _da_project_phase_job_code.Fill(_ds_project_phase_job_code)
        ' The builder must exist before Update runs; without it the adapter has no InsertCommand
        ' and Update throws for the added row.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_phase_job_code)

        'add a new row
        Dim _newRow As DataRow = _ds_project_phase_job_code.Tables(0).NewRow
        _newRow.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty, so unset ids are skipped and
        ' the column keeps its default or DBNull. ol_client_id is tested with HasValue instead, so
        ' a value of 0 is still written.
        If project_phase_job_code_id <> Nothing Then _newRow("project_phase_job_code_id") = _project_phase_job_code_id
        If project_phase_id <> Nothing Then _newRow("project_phase_id") = _project_phase_id
        If project_job_code_id <> Nothing Then _newRow("project_job_code_id") = _project_job_code_id
        If _ol_client_id.HasValue Then _newRow("ol_client_id") = _ol_client_id
        _newRow.EndEdit()
        _ds_project_phase_job_code.Tables(0).Rows.Add(_newRow)

        _da_project_phase_job_code.Update(_ds_project_phase_job_code)
        ' True comes back whenever Update does not throw; a failed insert shows up as an
        ' exception, never as False.
        Return True
    End Function

    Public Function Update_project_phase_job_code(ByVal p_id As Guid) As Boolean
        _da_project_phase_job_code = New SqlClient.SqlDataAdapter("SELECT * FROM project_phase_job_code WHERE project_phase_job_code_id = '" + p_id.ToString + "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_project_phase_job_code = New DataSet()
        _da_project_phase_job_code.Fill(_ds_project_phase_job_code)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_phase_job_code)

        'update row
        If _ds_project_phase_job_code.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only the first fetched row is edited, and properties left at Guid.Empty or an
            ' ol_client_id without a value keep the stored columns.
            Dim _updRow As DataRow = _ds_project_phase_job_code.Tables(0).Rows(0)
            _updRow.BeginEdit()
            If project_phase_job_code_id <> Nothing Then _updRow("project_phase_job_code_id") = _project_phase_job_code_id
            If project_phase_id <> Nothing Then _updRow("project_phase_id") = _project_phase_id
            If project_job_code_id <> Nothing Then _updRow("project_job_code_id") = _project_job_code_id
            If _ol_client_id.HasValue Then _updRow("ol_client_id") = _ol_client_id
            _updRow.EndEdit()
            _da_project_phase_job_code.Update(_ds_project_phase_job_code)

            Return True
        End If
    End Function

    Public Function Delete_project_phase_job_code(ByVal p_id As Guid, Optional pJobCodeID As String = "") As Boolean
        Dim _sqlStr As String
        ' With no job code given, one row is deleted by its id. With one given, every row carrying
        ' that job code goes and p_id is ignored.
        If pJobCodeID = "" Then
            _sqlStr = "DELETE FROM project_phase_job_code WHERE project_phase_job_code_id = '" + p_id.ToString + "';"
        Else
            ' Single quotes are doubled so a quote inside pJobCodeID stays part of the literal.
            _sqlStr = "DELETE FROM project_phase_job_code WHERE project_job_code_id = '" & Replace(pJobCodeID, "'", "''") & "';"
        End If
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function

    Public Function Delete_project_phase_job_code_By_PhaseID(ByVal phaseId As Guid, ByVal pJobCodeID As Guid, Optional pJobCode As Boolean = True) As Boolean
        Dim _sqlStr As String = "DELETE FROM project_phase_job_code WHERE project_phase_id='" & phaseId.ToString() & "' "
        ' Passing pJobCode as False drops the job-code filter, so every row of the phase is
        ' deleted whatever pJobCodeID holds.
        If pJobCode = True Then
            _sqlStr &= " AND project_job_code_id = '" & pJobCodeID.ToString() & "';"
        End If
        Dim sqlNTV As New SQLNative

        Return sqlNTV.ExecuteSql(_sqlStr)
    End Function
End Class
