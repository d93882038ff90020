' Maps a report_file_join row, which holds only a key and a description. Callers set the
' properties, then call Insert_report_file_join, or call Update_report_file_join with an existing
' key. Each call builds a fresh adapter, dataset and command builder over the session connection
' cnGlobal. The key is the value that report_file rows store in report_file_join_id.
' Delete_report_file_join removes only this table's row and does not touch report_file rows.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient


Public Class report_file_join

    Private _ds_report_file_join As DataSet
    Private _da_report_file_join As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _report_file_join_id As System.Guid
    Private _description As String

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property report_file_join_id As System.Guid
        Get
            Return _report_file_join_id
        End Get
        Set(value As System.Guid)
            _report_file_join_id = value
        End Set
    End Property

    Public Property description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    Private Sub fpSetVariableToNothing()
        _report_file_join_id = Nothing
        _description = Nothing
    End Sub

    ''' <summary>
    ''' The schema-only fill (1=2) gives NewRow its columns. A key left at its default is not
    ''' assigned and stays DBNull.
    ''' </summary>
    Public Function Insert_report_file_join() As Boolean
        _da_report_file_join = New SqlDataAdapter("SELECT * FROM report_file_join WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file_join = New DataSet()
        _da_report_file_join.Fill(_ds_report_file_join)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file_join)

        Dim r As DataRow = _ds_report_file_join.Tables(0).NewRow()

        r.BeginEdit()

        If _report_file_join_id <> Nothing Then r("report_file_join_id") = _report_file_join_id
        If _description IsNot Nothing Then r("description") = _description

        r.EndEdit()

        _ds_report_file_join.Tables(0).Rows.Add(r)
        _da_report_file_join.Update(_ds_report_file_join)
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no row has key p_id. A Nothing description leaves the stored one
    ''' unchanged, so this method cannot clear the description to NULL.
    ''' </summary>
    Public Function Update_report_file_join(ByVal p_id As System.Guid) As Boolean
        _da_report_file_join = New SqlDataAdapter("SELECT * FROM report_file_join WHERE report_file_join_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file_join = New DataSet()
        _da_report_file_join.Fill(_ds_report_file_join)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file_join)

        Dim r As DataRow

        If _ds_report_file_join.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        r = _ds_report_file_join.Tables(0).Rows(0)

        r.BeginEdit()

        If _report_file_join_id <> Nothing Then r("report_file_join_id") = _report_file_join_id
        If _description IsNot Nothing Then r("description") = _description

        r.EndEdit()

        _da_report_file_join.Update(_ds_report_file_join)
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when ExecuteSql returns nonzero.
    ''' </summary>
    Public Function Delete_report_file_join(ByVal p_id As System.Guid) As Boolean
        Dim pSqlStmnt = "DELETE FROM report_file_join WHERE report_file_join_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(pSqlStmnt, False) <> 0
    End Function

End Class
