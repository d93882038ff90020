' Persists one project_profile_code row, holding a project id and a profile code id, from this
' object's properties through the SqlConnection stored in the session under "cnGlobal". Insert and
' Update read through a SqlDataAdapter into a DataSet, copy only set properties into a row, and
' save through a command generated by a SqlCommandBuilder; Delete passes one statement to a
' helper. Unlike the two classes above, each of the three write methods here wraps its work in Try
' and turns any exception into False.
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Information
Imports System

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Math
Public Class project_profile_code

#Region "Declarations"

    ''' <summary>
    ''' Guid.Empty and an ol_client_id without a value mark a field as unset, so it is not written.
    ''' </summary>
    Private _project_profile_code_id As Guid
    Private _project_id As Guid
    Private _ol_client_id As Int16?
    Private _profile_code_id As Guid

#End Region

#Region "Properties"

    Public Property project_profile_code_id() As Guid
        Get
            Return _project_profile_code_id
        End Get
        Set(ByVal Value As Guid)
            _project_profile_code_id = Value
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

    Public Property profile_code_id() As Guid
        Get
            Return _profile_code_id
        End Get
        Set(ByVal Value As Guid)
            _profile_code_id = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Overwritten on each Insert or Update call on this instance.
    ''' </summary>
    Dim _ds_project_profile_code As DataSet
    Dim _da_project_profile_code As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder


    ''' <summary>
    ''' Returns True after the adapter saves the new row, False if anything throws.
    ''' </summary>
    Public Function Insert_project_profile_code() As Boolean

        Try

            ' The filter matches no row, so Fill loads only the columns; NewRow needs them and the
            ' builder uses this SELECT to make the INSERT.
            _da_project_profile_code = New SqlDataAdapter("SELECT * FROM project_profile_code WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_profile_code = New DataSet
            _da_project_profile_code.Fill(_ds_project_profile_code)

            _cmdBuilder = New SqlCommandBuilder(_da_project_profile_code)

            'AddNew record to table.
            Dim myNewRow As DataRow

            myNewRow = _ds_project_profile_code.Tables(0).NewRow
            myNewRow.BeginEdit()

            ' Unset properties are skipped and their columns stay DBNull.
            If project_profile_code_id <> Nothing Then myNewRow.Item("project_profile_code_id") = project_profile_code_id
            If project_id <> Nothing Then myNewRow.Item("project_id") = project_id
            If ol_client_id.HasValue Then myNewRow.Item("ol_client_id") = ol_client_id
            If profile_code_id <> Nothing Then myNewRow.Item("profile_code_id") = profile_code_id

            myNewRow.EndEdit()
            ' Only rows added to the table are pending, so this step is what gives Update
            ' something to insert.
            _ds_project_profile_code.Tables(0).Rows.Add(myNewRow)

            'Update DB
            _da_project_profile_code.Update(_ds_project_profile_code)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Edits only the first row whose project_profile_code_id equals p_id; False means either no
    ''' match or an exception, and callers cannot tell the two apart.
    ''' </summary>
    Public Function Update_project_profile_code(ByVal p_id As Guid) As Boolean

        Try

            'Populate DataAdapter
            _da_project_profile_code = New SqlDataAdapter("SELECT * FROM project_profile_code WHERE project_profile_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_profile_code = New DataSet
            _da_project_profile_code.Fill(_ds_project_profile_code)

            'Command  Builder
            _cmdBuilder = New SqlCommandBuilder(_da_project_profile_code)

            'Check for records and update
            If _ds_project_profile_code.Tables(0).Rows.Count = 0 Then
                'No record find
                Return False
            Else

                'Update record 
                Dim myRow As DataRow
                myRow = _ds_project_profile_code.Tables(0).Rows(0)
                myRow.BeginEdit()

                ' A set project_profile_code_id different from p_id replaces the key stored in the
                ' loaded row.
                If project_profile_code_id <> Nothing Then myRow.Item("project_profile_code_id") = project_profile_code_id
                If project_id <> Nothing Then myRow.Item("project_id") = project_id
                If ol_client_id.HasValue Then myRow.Item("ol_client_id") = ol_client_id
                If profile_code_id <> Nothing Then myRow.Item("profile_code_id") = profile_code_id

                myRow.EndEdit()

                'Update DB
                _da_project_profile_code.Update(_ds_project_profile_code)
                Return True

            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' True when ExecuteSql returns a non-zero value; False when it returns 0 or throws.
    ''' </summary>
    Public Function Delete_project_profile_code(ByVal p_id As Guid) As Boolean

        Try

            'Declare SQL with param
            Dim strSql As String = "DELETE FROM project_profile_code WHERE project_profile_code_id = '" & p_id.ToString & "';"

            'Create new instance
            Dim sql As New SQLNative
            'Execute SQL to db
            Return (sql.ExecuteSql(strSql, False) <> 0)

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
