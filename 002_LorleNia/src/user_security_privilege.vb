' Writes user-to-privilege rows in the user_security_privilege table, using the SqlConnection
' stored in the ASP.NET session under "cnGlobal". Callers set the properties first, then call a
' write method. Insert and Update copy only the fields that were set into a DataRow and let
' SqlCommandBuilder generate the SQL. The group-wide update and both deletes build SQL text and
' run it through SQLNative. The adapter, dataset and builder fields are rebuilt on every Insert or
' Update, so only the property values carry over between calls.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class user_security_privilege

    ''' <summary>
    ''' Replaced on each Insert or Update call; nothing reads them between calls.
    ''' </summary>
    Private _ds_user_security_privilege As DataSet
    Private _da_user_security_privilege As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _user_security_privilege_id As Guid
    Private _security_privilege_id As Guid
    ''' <summary>
    ''' Nullable so that "not set" can be told apart from 0: only fields with a value are written by
    ''' the write methods.
    ''' </summary>
    Private _is_allowed As Nullable(Of Integer)
    Private _user_id As Guid
    Private _ol_client_id As Nullable(Of Integer)
    Private _is_custom As Nullable(Of Integer)

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property user_security_privilege_id() As Guid
        Get
            Return _user_security_privilege_id
        End Get
        Set(ByVal value As Guid)
            _user_security_privilege_id = value
        End Set
    End Property


    Public Property security_privilege_id() As Guid
        Get
            Return _security_privilege_id
        End Get
        Set(ByVal value As Guid)
            _security_privilege_id = value
        End Set
    End Property


    ''' <summary>
    ''' Reads as 0 when unset, so callers cannot see through this getter whether a value was given.
    ''' </summary>
    Public Property is_allowed() As Integer
        Get
            Return _is_allowed.GetValueOrDefault()
        End Get

        Set(ByVal value As Integer)
            _is_allowed = value
        End Set
    End Property

    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get

        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property

    Public Property is_custom() As Integer
        Get
            Return _is_custom.GetValueOrDefault()
        End Get

        Set(ByVal value As Integer)
            _is_custom = value
        End Set
    End Property


    ''' <summary>
    ''' Guid fields become Guid.Empty and nullable fields lose their value, which marks every field
    ''' as unset. Only the constructor calls this, so values assigned before one write remain for
    ''' the next call on the same instance.
    ''' </summary>
    Private Sub fpSetVariableToNothing()

        _user_security_privilege_id = Nothing
        _security_privilege_id = Nothing
        _is_allowed = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
        _is_custom = Nothing
    End Sub


    Public Function Insert_user_security_privilege() As Boolean

        ' The always-false filter returns no rows but still fills the table schema, so NewRow
        ' below gets the table's real columns.
        _da_user_security_privilege = New SqlDataAdapter("SELECT * FROM user_security_privilege WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_security_privilege = New DataSet
        _da_user_security_privilege.Fill(_ds_user_security_privilege)
        ' The builder derives the INSERT command from the adapter's SELECT; it must exist before
        ' Update is called.
        _cmdBuilder = New SqlCommandBuilder(_da_user_security_privilege)

        Dim nr As DataRow = _ds_user_security_privilege.Tables(0).NewRow

        nr.BeginEdit()

        ' A Guid compared with Nothing is compared with Guid.Empty, so an unassigned id leaves its
        ' column DBNull in the new row.
        If _user_security_privilege_id <> Nothing Then nr("user_security_privilege_id") = _user_security_privilege_id
        If _security_privilege_id <> Nothing Then nr("security_privilege_id") = _security_privilege_id
        If _is_allowed.HasValue Then nr("is_allowed") = _is_allowed
        If _user_id <> Nothing Then nr("user_id") = _user_id
        If _ol_client_id.HasValue Then nr("ol_client_id") = _ol_client_id
        If _is_custom.HasValue Then nr("is_custom") = _is_custom

        nr.EndEdit()

        _ds_user_security_privilege.Tables(0).Rows.Add(nr)
        ' Sends the one added row through the generated INSERT. Any database error surfaces as an
        ' exception, so the True below is reached only on success.
        _da_user_security_privilege.Update(_ds_user_security_privilege)

        Return True
    End Function

    Public Function Update_user_security_privilege(ByVal p_id As Guid) As Boolean

        ' Loads at most the row whose key equals p_id; the generated UPDATE needs the table's key
        ' column in this result.
        _da_user_security_privilege = New SqlDataAdapter("SELECT * FROM user_security_privilege WHERE user_security_privilege_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_security_privilege = New DataSet
        _da_user_security_privilege.Fill(_ds_user_security_privilege)
        _cmdBuilder = New SqlCommandBuilder(_da_user_security_privilege)

        ' An unknown id returns False without writing anything.
        If _ds_user_security_privilege.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim nr As DataRow = _ds_user_security_privilege.Tables(0).Rows(0)

        nr.BeginEdit()

        ' Overwrites only columns whose fields were set, so a partial update leaves the other
        ' stored values as they were.
        If _user_security_privilege_id <> Nothing Then nr("user_security_privilege_id") = _user_security_privilege_id
        If _security_privilege_id <> Nothing Then nr("security_privilege_id") = _security_privilege_id
        If _is_allowed.HasValue Then nr("is_allowed") = _is_allowed
        If _user_id <> Nothing Then nr("user_id") = _user_id
        If _ol_client_id.HasValue Then nr("ol_client_id") = _ol_client_id
        If _is_custom.HasValue Then nr("is_custom") = _is_custom

        nr.EndEdit()
        _da_user_security_privilege.Update(_ds_user_security_privilege)

        Return True
    End Function


    ''' <summary>
    ''' Updates one privilege for every user in security group p_grp_id in a single statement, by
    ''' joining on user_table.user_id.
    ''' </summary>
    Public Function Update_user_security_privilege_by_security_privilege_id(ByVal p_grp_id As Guid, ByVal p_id As Guid) As Integer
        Dim sSQL As String = ""
        sSQL = " update [user_security_privilege] SET"
        ' An unset field assigns the column to itself, leaving it unchanged. For example,
        ' is_allowed = 1 with is_custom unset gives "is_allowed =1 , is_custom
        ' =[user_security_privilege].is_custom".
        sSQL = sSQL & " is_allowed =" & If(_is_allowed.HasValue, CStr(_is_allowed.GetValueOrDefault()), "[user_security_privilege].is_allowed")
        sSQL = sSQL & " , is_custom =" & If(_is_custom.HasValue, CStr(_is_custom.GetValueOrDefault()), "[user_security_privilege].is_custom")
        sSQL = sSQL & " from [user_security_privilege] inner join user_table"
        sSQL = sSQL & " on [user_security_privilege].user_id = user_table.user_id"
        ' The group id is matched on user_table and the privilege id on the updated table.
        sSQL = sSQL & " where user_table.[security_group_id] = '" & p_grp_id.ToString & "' AND security_privilege_id= '" & p_id.ToString & "';"

        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function

    ''' <summary>
    ''' Removes the single row with this key.
    ''' </summary>
    Public Function Delete_user_security_privilege(p_id As Guid) As Boolean
        Dim sSQL As String = "DELETE FROM user_security_privilege WHERE user_security_privilege_id = '" & p_id.ToString & "';"
        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function

    ''' <summary>
    ''' Removes every privilege row of the given user, whatever the privilege.
    ''' </summary>
    Public Function Delete_user_security_privilege_by_user_id(p_id As Guid) As Boolean
        Dim sSQL As String = "DELETE FROM user_security_privilege WHERE user_id = '" & p_id.ToString & "';"
        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function


End Class
