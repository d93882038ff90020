' Represents one project_custom_field row: a value stored for a project against a
' pref_project_custom_field_id. It saves the row with an adapter and command builder on the
' session's "cnGlobal" connection. Insert adds a row. Update finds the row by the project and
' field-id pair and edits it. Delete removes rows by project.
Imports System.Web
Imports System.Data.SqlClient

Public Class project_custom_field

    Private _project_id As Guid
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property

    Private _pref_project_custom_field_id As Guid
    Public Property pref_project_custom_field_id() As Guid
        Get
            Return _pref_project_custom_field_id
        End Get
        Set(ByVal value As Guid)
            _pref_project_custom_field_id = value
        End Set
    End Property

    Private _ol_client_id As Int16?
    Public Property ol_client_id() As Nullable(Of Int16)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _ol_client_id = value
        End Set
    End Property

    Private _field_value As String
    Public Property field_value() As String
        Get
            Return _field_value
        End Get
        Set(ByVal value As String)
            _field_value = value
        End Set
    End Property

    Private _sort_order As Int16?
    Public Property sort_order() As Nullable(Of Int16)
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _sort_order = value
        End Set
    End Property


#Region "Server Manipulation"

    ''' <summary>
    ''' Rebuilt by each Insert or Update call; the builder turns the adapter's SELECT into the
    ''' INSERT or UPDATE that Update executes.
    ''' </summary>
    Dim _ds_project_custom_field As DataSet
    Dim _da_project_custom_field As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Adds a row built from the set properties, where the WHERE 1=2 query only supplies the column
    ''' schema. Returns True whenever the adapter's Update does not throw.
    ''' </summary>
    Public Function Insert_project_custom_field() As Boolean
        _da_project_custom_field = New SqlClient.SqlDataAdapter("SELECT * FROM project_custom_field WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_custom_field = New DataSet()
        _da_project_custom_field.Fill(_ds_project_custom_field)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_custom_field)

        Dim dr As DataRow
        dr = _ds_project_custom_field.Tables(0).NewRow
        dr.BeginEdit()

        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If pref_project_custom_field_id <> Nothing Then
            dr.Item("pref_project_custom_field_id") = pref_project_custom_field_id
        End If
        If ol_client_id IsNot Nothing Then
            dr.Item("ol_client_id") = ol_client_id
        End If
        ' Uses <> Nothing, so both Nothing and "" leave field_value as DBNull in the new row.
        If field_value <> Nothing Then
            dr.Item("field_value") = field_value
        End If
        If sort_order IsNot Nothing Then
            dr.Item("sort_order") = sort_order
        End If

        dr.EndEdit()
        _ds_project_custom_field.Tables(0).Rows.Add(dr)
        _da_project_custom_field.Update(_ds_project_custom_field)

        Return True
    End Function


    ''' <summary>
    ''' Matches on both project_id and pref_project_custom_field_id. Returns False if no row
    ''' matches, and edits only the first row if several do.
    ''' </summary>
    Public Function Update_project_custom_field(ByVal projectid As Guid, ByVal p_id As Guid) As Boolean
        _da_project_custom_field = New SqlClient.SqlDataAdapter("SELECT * FROM project_custom_field WHERE project_id='" & projectid.ToString & "' AND pref_project_custom_field_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_custom_field = New DataSet()
        _da_project_custom_field.Fill(_ds_project_custom_field)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_custom_field)

        If _ds_project_custom_field.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dr As DataRow
        dr = _ds_project_custom_field.Tables(0).Rows(0)
        dr.BeginEdit()

        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If pref_project_custom_field_id <> Nothing Then
            dr.Item("pref_project_custom_field_id") = pref_project_custom_field_id
        End If
        If ol_client_id IsNot Nothing Then
            dr.Item("ol_client_id") = ol_client_id
        End If
        ' Unlike Insert, field_value is always written here, with Nothing turned into an empty
        ' string. Calling Update without setting field_value therefore clears the stored value to
        ' "".
        If field_value IsNot Nothing Then
            dr.Item("field_value") = field_value
        Else
            dr.Item("field_value") = ""
        End If
        If sort_order IsNot Nothing Then
            dr.Item("sort_order") = sort_order
        End If

        dr.EndEdit()
        ' The command builder needs key information from the SELECT to generate this UPDATE,
        ' otherwise the call throws.
        _da_project_custom_field.Update(_ds_project_custom_field)

        Return True

    End Function


    ''' <summary>
    ''' p_id is matched against project_id, so every custom field row of that project is deleted in
    ''' one statement.
    ''' </summary>
    Public Function Delete_project_custom_field(ByVal p_id As Guid) As Boolean
        Dim sql As String
        sql = "DELETE FROM project_custom_field WHERE project_id = '" & p_id.ToString & "';"
        Dim sw As New SQLNative
        Return sw.ExecuteSql(sql, False)
    End Function
#End Region

End Class
