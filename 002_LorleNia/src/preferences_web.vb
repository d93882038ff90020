' Represents one row of the preferences_web table. Callers assign the properties to store and call
' Insert_preferences_web or Update_preferences_web. These load either the empty schema or the row
' matching the given id into a DataSet over the SqlConnection kept in the session under cnGlobal,
' copy only the assigned fields into the row, and let a SqlCommandBuilder write it. Update clears
' the fields afterwards, Insert leaves them. Delete_preferences_web issues a DELETE by id through
' SQLNative.
Imports System.Web

Public Class preferences_web

    ''' <summary>
    ''' Recreated on every Insert or Update call, so nothing carries over from an earlier call.
    ''' </summary>
    Private _ds_preferences_web As DataSet
    Private _da_preferences_web As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Sub New()
        Call fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' A Guid still equal to Nothing, its default, is treated as unassigned and its column is
    ''' skipped; default_preferences_web_map_id follows the same rule.
    ''' </summary>
    Private _preferences_web_id As Guid
    Public Property preferences_web_id() As Guid
        Get
            Return _preferences_web_id
        End Get
        Set(ByVal Value As Guid)
            _preferences_web_id = Value
        End Set
    End Property
    ''' <summary>
    ''' The nullable field records whether a value was set, but the getter returns 0 when it was
    ''' not, so 0 read here is ambiguous. Insert and Update check the field itself.
    ''' </summary>
    Private _ol_client_id As Integer?
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    ''' <summary>
    ''' For the string fields only Nothing means unassigned; any other value is written as given.
    ''' </summary>
    Private _extranet_username As String
    Public Property extranet_username() As String
        Get
            Return _extranet_username
        End Get
        Set(ByVal Value As String)
            _extranet_username = Value
        End Set
    End Property
    Private _extranet_password As String
    Public Property extranet_password() As String
        Get
            Return _extranet_password
        End Get
        Set(ByVal Value As String)
            _extranet_password = Value
        End Set
    End Property
    Private _flash_help_url As String
    Public Property flash_help_url() As String
        Get
            Return _flash_help_url
        End Get
        Set(ByVal Value As String)
            _flash_help_url = Value
        End Set
    End Property
    Private _pdf_help_url As String
    Public Property pdf_help_url() As String
        Get
            Return _pdf_help_url
        End Get
        Set(ByVal Value As String)
            _pdf_help_url = Value
        End Set
    End Property
    Private _default_preferences_web_map_id As Guid
    Public Property default_preferences_web_map_id() As Guid
        Get
            Return _default_preferences_web_map_id
        End Get
        Set(ByVal Value As Guid)
            _default_preferences_web_map_id = Value
        End Set
    End Property
    ''' <summary>
    ''' Puts every field back to unassigned so a following Insert or Update writes only what is set
    ''' again.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _preferences_web_id = Nothing
        _ol_client_id = Nothing
        _extranet_username = Nothing
        _extranet_password = Nothing
        _flash_help_url = Nothing
        _pdf_help_url = Nothing
        _default_preferences_web_map_id = Nothing
    End Sub

    Public Function Insert_preferences_web() As Boolean
        ' WHERE 1=2 returns no rows but gives the schema that NewRow and the builder's generated
        ' INSERT rely on.
        _da_preferences_web = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_web WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_web = New DataSet
        _da_preferences_web.Fill(_ds_preferences_web)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_web)
        Dim newRow As DataRow
        newRow = _ds_preferences_web.Tables(0).NewRow
        newRow.BeginEdit()
        ' Only assigned fields are copied; the rest keep what NewRow gave them.
        If _preferences_web_id <> Nothing Then newRow("preferences_web_id") = _preferences_web_id
        If _ol_client_id IsNot Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _extranet_username Is Nothing Then newRow("extranet_username") = _extranet_username
        If Not _extranet_password Is Nothing Then newRow("extranet_password") = _extranet_password
        If Not _flash_help_url Is Nothing Then newRow("flash_help_url") = _flash_help_url
        If Not _pdf_help_url Is Nothing Then newRow("pdf_help_url") = _pdf_help_url
        If _default_preferences_web_map_id <> Nothing Then newRow("default_preferences_web_map_id") = _default_preferences_web_map_id
        newRow.EndEdit()
        _ds_preferences_web.Tables(0).Rows.Add(newRow)
        ' A failed INSERT throws rather than returning False.
        _da_preferences_web.Update(_ds_preferences_web)
        Return True
    End Function

    Public Function Update_preferences_web(ByVal p_id As Guid) As Boolean
        ' The id is placed into the query as its hyphenated string form to load the single
        ' matching row.
        _da_preferences_web = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_web WHERE preferences_web_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_web = New DataSet
        _da_preferences_web.Fill(_ds_preferences_web)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_web)
        Dim editRow As DataRow
        ' No match returns False before any edit, and the fields stay as they were.
        If _ds_preferences_web.Tables(0).Rows.Count = 0 Then Return False
        editRow = _ds_preferences_web.Tables(0).Rows(0)
        editRow.BeginEdit()
        ' When assigned, this overwrites the key of the row found by p_id.
        If _preferences_web_id <> Nothing Then editRow("preferences_web_id") = _preferences_web_id
        If _ol_client_id IsNot Nothing Then editRow("ol_client_id") = _ol_client_id
        If Not _extranet_username Is Nothing Then editRow("extranet_username") = _extranet_username
        If Not _extranet_password Is Nothing Then editRow("extranet_password") = _extranet_password
        If Not _flash_help_url Is Nothing Then editRow("flash_help_url") = _flash_help_url
        If Not _pdf_help_url Is Nothing Then editRow("pdf_help_url") = _pdf_help_url
        If _default_preferences_web_map_id <> Nothing Then editRow("default_preferences_web_map_id") = _default_preferences_web_map_id
        editRow.EndEdit()

        _da_preferences_web.Update(_ds_preferences_web)
        ' Cleared only after a successful write.
        Call fpSetVariableToNothing()
        Return True
    End Function

    Public Function Delete_preferences_web(ByVal p_id As Guid) As Boolean
        Dim strSQL As String
        strSQL = "DELETE FROM preferences_web WHERE preferences_web_id = '" & p_id.ToString & "';"
        Dim nativeSQL As New SQLNative
        ' 0 gives False; any other result, including a negative one, gives True.
        Dim iReturn As Integer = nativeSQL.ExecuteSql(strSQL, False)
        If iReturn = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


End Class
