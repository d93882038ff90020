' Holds one submittal_contact record, made of its own id, a submittal_id, a contact_id and an
' ol_client_id, and writes it to the submittal_contact table. Insert and Update follow one
' pattern: a SqlDataAdapter on the session connection cnGlobal fills a DataSet, a
' SqlCommandBuilder derives the write command, the set properties are copied into one row and the
' adapter pushes it. Deletes send a DELETE through SQLNative, either for one record by its own id
' or for every record of a given submittal.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web

Public Class submittal_contact

#Region "properties"
    ' declare fields
    Private _submittal_contact_id As Guid
    Private _submittal_id As Guid
    Private _ol_client_id As Nullable(Of Int16)
    Private _contact_id As Guid

    Public Property submittal_contact_id() As Guid
        Get
            Return _submittal_contact_id
        End Get
        Set(ByVal Value As Guid)
            _submittal_contact_id = Value
        End Set
    End Property

    Public Property submittal_id() As Guid
        Get
            Return _submittal_id
        End Get
        Set(ByVal Value As Guid)
            _submittal_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Nullable(Of Int16)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Nullable(Of Int16))
            _ol_client_id = Value
        End Set
    End Property

    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property


#End Region

#Region "methods"

    ' declare a DataSet
    Private _ds_submittal_contact As DataSet

    'declare a DataAdapter
    Private _da_submittal_contact As SqlDataAdapter

    'declare a command builder
    Private _cmdBuilder As SqlCommandBuilder

    ' INSERT
    Public Function Insert_submittal_contact() As Boolean
        ' WHERE 1=2 returns no rows, only the column layout that NewRow and the command builder
        ' need to form the INSERT.
        _da_submittal_contact = New SqlDataAdapter("SELECT * FROM submittal_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_contact = New DataSet
        _da_submittal_contact.Fill(_ds_submittal_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_contact)

        Dim _Row As DataRow

        _Row = _ds_submittal_contact.Tables(0).NewRow
        _Row.BeginEdit()
        ' Guid.Empty counts as unset and is skipped, which leaves that column DBNull in the new
        ' row.
        If Not submittal_contact_id = System.Guid.Empty Then
            _Row("submittal_contact_id") = submittal_contact_id
        End If
        If Not submittal_id = System.Guid.Empty Then
            _Row("submittal_id") = submittal_id
        End If
        If Not contact_id = System.Guid.Empty Then
            _Row("contact_id") = contact_id
        End If
        If Not ol_client_id Is Nothing Then
            _Row("ol_client_id") = ol_client_id.ToString
        End If
        
        _Row.EndEdit()
        _ds_submittal_contact.Tables(0).Rows.Add(_Row)
        ' Adding the row marks it Added, so Update issues an INSERT. Database errors arise as
        ' exceptions, since True is the only value returned.
        _da_submittal_contact.Update(_ds_submittal_contact)
        Return True
    End Function

    'UPDATE
    Public Function Update_submittal_contact(ByVal p_id As Guid) As Boolean
        'Create New object
        _da_submittal_contact = New SqlDataAdapter("SELECT * FROM submittal_contact WHERE submittal_contact_id = '" + p_id.ToString() + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_contact = New DataSet
        _da_submittal_contact.Fill(_ds_submittal_contact)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_contact)

        Dim _Row As DataRow
        ' Returns False only when no row has submittal_contact_id equal to p_id.
        If _ds_submittal_contact.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only set properties overwrite stored values. Example: with contact_id set and
            ' ol_client_id Nothing, only contact_id changes.
            _Row = _ds_submittal_contact.Tables(0).Rows(0)
            _Row.BeginEdit()

            If Not submittal_contact_id = System.Guid.Empty Then
                _Row("submittal_contact_id") = submittal_contact_id
            End If
            If Not submittal_id = System.Guid.Empty Then
                _Row("submittal_id") = submittal_id
            End If
            If Not contact_id = System.Guid.Empty Then
                _Row("contact_id") = contact_id
            End If
            If Not ol_client_id Is Nothing Then
                _Row("ol_client_id") = ol_client_id
            End If
          

            _Row.EndEdit()
            _da_submittal_contact.Update(_ds_submittal_contact)
            Return True
        End If
    End Function

    'DELETE
    Public Function Delete_submittal_contact(ByVal p_id As Guid) As Boolean

        Dim SQL As String
        SQL = "DELETE FROM submittal_contact WHERE submittal_contact_id = '" + p_id.ToString() + "';"

        Dim _Result As New SQLNative

        If _Result.ExecuteSql(SQL, False) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function Delete_submittal_contact_By_SubmittalID(ByVal p_id As Guid) As Boolean

        Dim SQL As String
        ' Removes every submittal_contact row of the given submittal, not just one. A result of 0
        ' from ExecuteSql gives False.
        SQL = "DELETE FROM submittal_contact WHERE submittal_id = '" + p_id.ToString() + "';"

        Dim _Result As New SQLNative

        If _Result.ExecuteSql(SQL, False) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


#End Region

End Class
