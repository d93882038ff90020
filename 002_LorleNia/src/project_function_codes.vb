' Persists one project_function_codes row, holding a project id and a function code id, from this
' object's properties through the SqlConnection stored in the session under "cnGlobal". Insert and
' Update fill a DataSet through a SqlDataAdapter, let a SqlCommandBuilder derive the write
' command, copy only properties that are set and save with the adapter's Update. Delete sends one
' statement through a helper, and each of the three methods returns a Boolean.
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Information
Imports System

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Math
Public Class project_function_codes

#Region "Declarations"

    ''' <summary>
    ''' Guid fields equal to Guid.Empty and an ol_client_id without a value count as unset and are
    ''' skipped when writing.
    ''' </summary>
    Private _project_function_code_id As Guid
    Private _project_id As Guid
    Private _ol_client_id As Int16?
    Private _function_code_id As Guid

#End Region

#Region "Properties"

    Public Property project_function_code_id() As Guid
        Get
            Return _project_function_code_id
        End Get
        Set(ByVal Value As Guid)
            _project_function_code_id = Value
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

    Public Property ol_client_id() As Int16?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16?)
            _ol_client_id = Value
        End Set
    End Property

    Public Property function_code_id() As Guid
        Get
            Return _function_code_id
        End Get
        Set(ByVal Value As Guid)
            _function_code_id = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Replaced by every Insert or Update call on this instance, so they reflect only the latest
    ''' call.
    ''' </summary>
    Dim _ds_project_function_codes As DataSet
    Dim _da_project_function_codes As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder


    ''' <summary>
    ''' Returns False if any step throws, and True once the adapter's Update has run without error.
    ''' </summary>
    Public Function Insert_project_function_codes() As Boolean

        Try

            ' WHERE 1=2 yields no rows but the column layout, which NewRow needs and from which
            ' the builder derives its INSERT.
            _da_project_function_codes = New SqlDataAdapter("SELECT * FROM project_function_codes WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_function_codes = New DataSet
            _da_project_function_codes.Fill(_ds_project_function_codes)

            _cmdBuilder = New SqlCommandBuilder(_da_project_function_codes)

            'AddNew record to table.
            Dim myNewRow As DataRow

            myNewRow = _ds_project_function_codes.Tables(0).NewRow
            myNewRow.BeginEdit()

            ' Skipped columns remain DBNull in the new row.
            If project_function_code_id <> Nothing Then myNewRow.Item("project_function_code_id") = project_function_code_id
            If project_id <> Nothing Then myNewRow.Item("project_id") = project_id
            If ol_client_id.HasValue Then myNewRow.Item("ol_client_id") = ol_client_id
            If function_code_id <> Nothing Then myNewRow.Item("function_code_id") = function_code_id

            myNewRow.EndEdit()
            ' Adding the row marks it as pending, which is what Update sends to the database.
            _ds_project_function_codes.Tables(0).Rows.Add(myNewRow)

            'Update DB
            _da_project_function_codes.Update(_ds_project_function_codes)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Finds rows by project_function_code_id; returns False when none matches, otherwise edits
    ''' only the first and saves. No Try block, so database errors reach the caller as exceptions.
    ''' </summary>
    Public Function Update_project_function_codes(ByVal p_id As Guid) As Boolean

        'Populate DataAdapter
        _da_project_function_codes = New SqlDataAdapter("SELECT * FROM project_function_codes WHERE project_function_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_function_codes = New DataSet
        _da_project_function_codes.Fill(_ds_project_function_codes)

        'Command  Builder
        _cmdBuilder = New SqlCommandBuilder(_da_project_function_codes)

        'Check for records and update
        If _ds_project_function_codes.Tables(0).Rows.Count = 0 Then
            'No record find
            Return False
        Else

            'Update record 
            Dim myRow As DataRow
            myRow = _ds_project_function_codes.Tables(0).Rows(0)
            myRow.BeginEdit()

            ' A set project_function_code_id that differs from p_id overwrites the key of the
            ' loaded row.
            If project_function_code_id <> Nothing Then myRow.Item("project_function_code_id") = project_function_code_id
            If project_id <> Nothing Then myRow.Item("project_id") = project_id
            If ol_client_id.HasValue Then myRow.Item("ol_client_id") = ol_client_id
            If function_code_id <> Nothing Then myRow.Item("function_code_id") = function_code_id

            myRow.EndEdit()

            'Update DB
            _da_project_function_codes.Update(_ds_project_function_codes)
            Return True

        End If

    End Function

    ''' <summary>
    ''' True when ExecuteSql returns anything other than 0; exceptions are not caught here.
    ''' </summary>
    Public Function Delete_project_function_codes(ByVal p_id As Guid) As Boolean

        'Declare SQL with param
        Dim strSql As String = "DELETE FROM project_function_codes WHERE project_function_code_id = '" & p_id.ToString & "';"

        'Create new instance
        Dim sql As New SQLNative
        'Execute SQL to db
        Return (sql.ExecuteSql(strSql, False) <> 0)

    End Function

#End Region

End Class
