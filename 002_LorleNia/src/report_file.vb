' Maps one row of the report_file table onto fields and writes it back. Callers set the
' properties, then call Insert_report_file, or call Update_report_file with an existing key. Each
' of these calls rebuilds the adapter, dataset and command builder and copies only the fields that
' hold a value. Two deletes run raw SQL through SQLNative: one by row key, and one that removes
' every row carrying a given report_file_join_id. All database access uses the session connection
' cnGlobal.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient


Public Class report_file

    Private _ds_report_file As DataSet
    Private _da_report_file As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _report_file_id As System.Guid
    Private _report_id As System.Guid
    Private _report_file As String
    Private _name As String
    ''' <summary>
    ''' Nullable, so 0 is written as a real value, while an unset flag leaves the column out of the
    ''' row.
    ''' </summary>
    Private _is_caller As System.Nullable(Of Integer)
    ''' <summary>
    ''' Groups report_file rows; Delete_report_file_by_report_file_join_id removes all rows that
    ''' share one value.
    ''' </summary>
    Private _report_file_join_id As System.Guid

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ' ID (Primary Key)
    Public Property report_file_id As System.Guid
        Get
            Return _report_file_id
        End Get
        Set(value As System.Guid)
            _report_file_id = value
        End Set
    End Property
    ' Report ID (Foreign Key - Report)
    Public Property report_id As System.Guid
        Get
            Return _report_id
        End Get
        Set(value As System.Guid)
            _report_id = value
        End Set
    End Property
    ' Report file code. e.g dr00280.rpt
    Public Property report_file As String
        Get
            ' Reads and writes the report_file column.
            Return _report_file
        End Get
        Set(value As String)
            _report_file = value
        End Set
    End Property
    ' Name of the report
    Public Property name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    ' Identify that this report file is the caller of all other report file (sub-report) in this report. e.g dr00280.rpt always be 1 and dr00280t.rpt always be 0
    Public Property is_caller As Integer
        Get
            ' Insert and Update test the nullable field directly, so this getter is not part of
            ' the write path.
            Return CType(_is_caller, Integer)
        End Get
        Set(value As Integer)
            _is_caller = value
        End Set
    End Property

    Public Property report_file_join_id As System.Guid
        Get
            Return _report_file_join_id
        End Get
        Set(value As System.Guid)
            _report_file_join_id = value
        End Set
    End Property

    ''' <summary>
    ''' Guids reset to their default, which the write methods read as unset; the strings and the
    ''' nullable reset to no value.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _report_file_id = Nothing
        _report_id = Nothing
        _report_file = Nothing
        _name = Nothing
        _is_caller = Nothing
        _report_file_join_id = Nothing
    End Sub

    ''' <summary>
    ''' The 1=2 filter returns no rows but gives the dataset the table's columns, so NewRow matches
    ''' the schema and the builder can derive the INSERT. Columns whose fields are unset remain
    ''' DBNull.
    ''' </summary>
    Public Function Insert_report_file() As Boolean
        _da_report_file = New SqlDataAdapter("SELECT * FROM report_file WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file = New DataSet()
        _da_report_file.Fill(_ds_report_file)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file)

        Dim r As DataRow = _ds_report_file.Tables(0).NewRow()

        r.BeginEdit()

        If _report_file_id <> Nothing Then r("report_file_id") = _report_file_id
        ' report_id and report_file_join_id follow the same rule as the key, where a default Guid
        ' means unset, so an unset foreign key is never assigned.
        If _report_id <> Nothing Then r("report_id") = _report_id
        If _report_file IsNot Nothing Then r("report_file") = _report_file
        If _name IsNot Nothing Then r("name") = _name
        If _is_caller IsNot Nothing Then r("is_caller") = _is_caller
        If _report_file_join_id <> Nothing Then r("report_file_join_id") = _report_file_join_id

        r.EndEdit()

        _ds_report_file.Tables(0).Rows.Add(r)
        _da_report_file.Update(_ds_report_file)
        Return True
    End Function

    ''' <summary>
    ''' Returns False with no write when no row has key p_id. Otherwise it overwrites only the
    ''' columns whose fields hold a value and leaves the rest as stored.
    ''' </summary>
    Public Function Update_report_file(ByVal p_id As System.Guid) As Boolean
        _da_report_file = New SqlDataAdapter("SELECT * FROM report_file WHERE report_file_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report_file = New DataSet()
        _da_report_file.Fill(_ds_report_file)
        _cmdBuilder = New SqlCommandBuilder(_da_report_file)

        Dim r As DataRow

        If _ds_report_file.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        r = _ds_report_file.Tables(0).Rows(0)

        r.BeginEdit()

        If _report_file_id <> Nothing Then r("report_file_id") = _report_file_id
        If _report_id <> Nothing Then r("report_id") = _report_id
        If _report_file IsNot Nothing Then r("report_file") = _report_file
        If _name IsNot Nothing Then r("name") = _name
        If _is_caller IsNot Nothing Then r("is_caller") = _is_caller
        If _report_file_join_id <> Nothing Then r("report_file_join_id") = _report_file_join_id

        r.EndEdit()

        ' The builder's UPDATE compares the values loaded by Fill, so a row changed in between
        ' makes Update throw instead of returning.
        _da_report_file.Update(_ds_report_file)
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when ExecuteSql returns nonzero.
    ''' </summary>
    Public Function Delete_report_file(ByVal p_id As System.Guid) As Boolean
        Dim pSqlStmnt = "DELETE FROM report_file WHERE report_file_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(pSqlStmnt, False) <> 0
    End Function

    ''' <summary>
    ''' Matches on the grouping column, so one call can remove several report_file rows. The result
    ''' is True whenever ExecuteSql returns nonzero.
    ''' </summary>
    Public Function Delete_report_file_by_report_file_join_id(ByVal p_id As System.Guid) As Boolean
        Dim pSqlStmnt = "DELETE FROM report_file WHERE report_file_join_id = '" & p_id.ToString & "';"
        Dim sql As New SQLNative
        Return sql.ExecuteSql(pSqlStmnt, False) <> 0
    End Function

End Class
