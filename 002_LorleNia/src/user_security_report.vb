' Writes user-to-report access rows in the user_security_report table through the session's
' "cnGlobal" SqlConnection. Properties are set first and act as the input to Insert, Update and
' the group-wide update. Insert and Update go through a DataSet and a SqlCommandBuilder; the group
' update and the deletes execute built SQL text through SQLNative. Each write rebuilds its own
' adapter and dataset, and only the property fields persist on the instance.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class user_security_report
    ''' <summary>
    ''' Recreated by each Insert or Update; no other member uses them.
    ''' </summary>
    Private _ds_user_security_report As DataSet
    Private _da_user_security_report As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    Private _users_security_report_id As Guid
    Private _report_id As Guid
    Private _user_id As Guid
    ''' <summary>
    ''' An unset value means "leave the column alone" on writes, while the public getter reports it
    ''' as 0.
    ''' </summary>
    Private _is_allowed As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    Private _is_custom As Nullable(Of Integer)

    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property users_security_report_id() As Guid
        Get
            Return _users_security_report_id
        End Get
        Set(ByVal value As Guid)
            _users_security_report_id = value
        End Set
    End Property
    Public Property report_id() As Guid
        Get
            Return _report_id
        End Get
        Set(value As Guid)
            _report_id = value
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
    Public Property is_allowed() As Integer
        Get
            Return _is_allowed.GetValueOrDefault()
        End Get

        Set(ByVal value As Integer)
            _is_allowed = value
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
    ''' Marks every field unset (Guid.Empty or no value). It runs only in the constructor, so a
    ''' reused instance keeps earlier assignments.
    ''' </summary>
    Private Sub fpSetVariableToNothing()

        _users_security_report_id = Nothing
        _report_id = Nothing
        _user_id = Nothing
        _is_allowed = Nothing
        _ol_client_id = Nothing
        _is_custom = Nothing
    End Sub


    Public Function Insert() As Boolean

        ' The SELECT matches no rows; the fill is there to get the column schema and to let the
        ' builder derive an INSERT.
        _da_user_security_report = New SqlDataAdapter("SELECT * FROM user_security_report WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_security_report = New DataSet
        _da_user_security_report.Fill(_ds_user_security_report)
        _cmdBuilder = New SqlCommandBuilder(_da_user_security_report)

        Dim nr As DataRow = _ds_user_security_report.Tables(0).NewRow

        nr.BeginEdit()

        ' Guid.Empty counts as unset, so that column stays DBNull in the inserted row.
        If _users_security_report_id <> Nothing Then nr("users_security_report_id") = _users_security_report_id
        If _report_id <> Nothing Then nr("report_id") = _report_id
        If _user_id <> Nothing Then nr("user_id") = _user_id
        If _is_allowed.HasValue Then nr("is_allowed") = _is_allowed
        If _ol_client_id.HasValue Then nr("ol_client_id") = _ol_client_id
        If _is_custom.HasValue Then nr("is_custom") = _is_custom

        nr.EndEdit()

        _ds_user_security_report.Tables(0).Rows.Add(nr)
        ' Errors from the database are raised as exceptions rather than returned as False.
        _da_user_security_report.Update(_ds_user_security_report)

        Return True
    End Function

    Public Function Update(ByVal p_id As Guid) As Boolean

        ' The key column is users_security_report_id, with an "s", unlike the table name.
        _da_user_security_report = New SqlDataAdapter("SELECT * FROM user_security_report WHERE users_security_report_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_user_security_report = New DataSet
        _da_user_security_report.Fill(_ds_user_security_report)
        _cmdBuilder = New SqlCommandBuilder(_da_user_security_report)

        ' False means no row has this key, and nothing is written.
        If _ds_user_security_report.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim nr As DataRow = _ds_user_security_report.Tables(0).Rows(0)

        nr.BeginEdit()

        ' Set fields replace the stored values; unset fields keep what was loaded.
        If _users_security_report_id <> Nothing Then nr("users_security_report_id") = _users_security_report_id
        If _report_id <> Nothing Then nr("report_id") = _report_id
        If _user_id <> Nothing Then nr("user_id") = _user_id
        If _is_allowed.HasValue Then nr("is_allowed") = _is_allowed
        If _ol_client_id.HasValue Then nr("ol_client_id") = _ol_client_id
        If _is_custom.HasValue Then nr("is_custom") = _is_custom

        nr.EndEdit()
        _da_user_security_report.Update(_ds_user_security_report)

        Return True
    End Function

    ''' <summary>
    ''' Parameter order is (report id, group id), the reverse of the privilege class's group-wide
    ''' update.
    ''' </summary>
    Public Function Update_by_security_report_id(ByVal p_id As Guid, ByVal p_grp_id As Guid) As Integer
        Dim sSQL As String = ""
        sSQL = " update [user_security_report] SET"
        ' Unset values become self-assignments. For example, is_custom = 0 with is_allowed unset
        ' gives "is_allowed =[user_security_report].is_allowed , is_custom =0".
        sSQL = sSQL & " is_allowed =" & If(_is_allowed.HasValue, CStr(_is_allowed.GetValueOrDefault()), "[user_security_report].is_allowed")
        sSQL = sSQL & " , is_custom =" & If(_is_custom.HasValue, CStr(_is_custom.GetValueOrDefault()), "[user_security_report].is_custom")
        sSQL = sSQL & " from [user_security_report] inner join user_table"
        sSQL = sSQL & " on [user_security_report].user_id = user_table.user_id"
        ' Limits the update to users whose user_table row has this security_group_id, and to this
        ' report.
        sSQL = sSQL & " where user_table.[security_group_id] = '" & p_grp_id.ToString & "' AND report_id = '" & p_id.ToString & "';"

        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function


    ''' <summary>
    ''' Deletes by primary key users_security_report_id.
    ''' </summary>
    Public Function Delete(p_id As Guid) As Boolean
        Dim sSQL As String = "DELETE FROM user_security_report WHERE users_security_report_id = '" & p_id.ToString & "';"
        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function

    ''' <summary>
    ''' Clears all report access rows belonging to the user.
    ''' </summary>
    Public Function Delete_user_security_report_by_user_id(p_id As Guid) As Boolean
        Dim sSQL As String = "DELETE FROM user_security_report WHERE user_id = '" & p_id.ToString & "';"
        Dim cls_native As New SQLNative
        Return cls_native.ExecuteSql(sSQL, False)
    End Function

End Class
