' Holds one project_publication row (title, author, publication data, ordering values and audit
' fields) and writes it through a SqlDataAdapter on the session connection "cnGlobal". Callers
' fill the properties, then call Insert_project_publication for a new row or
' Update_project_publication with the row's id. Delete_project_publication removes a row by id.
' Insert and Update write a column only when its property holds a value: Nullable properties must
' have a value, Guids must differ from their default, and strings must be neither Nothing nor
' empty. Each call rebuilds the adapter, DataSet and command builder fields, so an instance keeps
' no data open between calls.
Imports System.Web
Imports System.Data.SqlClient

Public Class project_publication

    Private _project_publication_id As Guid
    Public Property project_publication_id() As Guid
        Get
            Return _project_publication_id
        End Get
        Set(ByVal value As Guid)
            _project_publication_id = value
        End Set
    End Property

    ''' <summary>
    ''' An empty title is treated as unset by both Insert and Update, so it cannot clear a stored
    ''' title.
    ''' </summary>
    Private _title As String
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Private _author As String
    Public Property author() As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, so Insert and Update pass it to the column as a string with no numeric check.
    ''' </summary>
    Private _page_number As String
    Public Property page_number() As String
        Get
            Return _page_number
        End Get
        Set(ByVal value As String)
            _page_number = value
        End Set
    End Property

    Private _project_id As Guid
    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As Guid)
            _project_id = value
        End Set
    End Property

    ''' <summary>
    ''' No format check is made; any non-empty string is written as given.
    ''' </summary>
    Private _url As String
    Public Property url() As String
        Get
            Return _url
        End Get
        Set(ByVal value As String)
            _url = value
        End Set
    End Property

    ''' <summary>
    ''' Written only when HasValue is true; otherwise Update leaves the stored year untouched.
    ''' </summary>
    Private _publication_year As Int16?
    Public Property publication_year() As Nullable(Of Int16)
        Get
            Return _publication_year
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _publication_year = value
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

    Private _shuffle As Int16?
    Public Property shuffle() As Nullable(Of Int16)
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _shuffle = value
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

    Private _flag_use As Int16?
    Public Property flag_use() As Nullable(Of Int16)
        Get
            Return _flag_use
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _flag_use = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same empty-string rule as title. It is written after the audit fields, which
    ''' makes no difference because cells are set by column name.
    ''' </summary>
    Private _publication_name As String
    Public Property publication_name() As String
        Get
            Return _publication_name
        End Get
        Set(ByVal value As String)
            _publication_name = value
        End Set
    End Property

    Private _description As String
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Private _create_date As Date?
    Public Property create_date() As Nullable(Of Date)
        Get
            Return _create_date
        End Get
        Set(ByVal value As Nullable(Of Date))
            _create_date = value
        End Set
    End Property

    Private _modify_date As Date?
    Public Property modify_date() As Nullable(Of Date)
        Get
            Return _modify_date
        End Get
        Set(ByVal value As Nullable(Of Date))
            _modify_date = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the created_by_id column and is skipped while it holds the default Guid.
    ''' </summary>
    Private _created_by_id As Guid
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As Guid)
            _created_by_id = value
        End Set
    End Property

    Private _modified_by_id As Guid
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As Guid)
            _modified_by_id = value
        End Set
    End Property

#Region "Server Manipulation"

    ''' <summary>
    ''' Shared by Insert and Update and replaced on each call; the builder stays attached to the
    ''' adapter so Update can generate SQL.
    ''' </summary>
    Dim _ds_project_publication As DataSet
    Dim _da_project_publication As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Adds one row, leaving unset columns DBNull in the new DataRow. Returns True whenever the
    ''' adapter's Update completes and throws rather than returning False on a database error.
    ''' </summary>
    Public Function Insert_project_publication() As Boolean
        ' WHERE 1=2 matches nothing, so Fill only loads the column schema that NewRow needs.
        _da_project_publication = New SqlClient.SqlDataAdapter("SELECT * FROM project_publication WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_publication = New DataSet()
        _da_project_publication.Fill(_ds_project_publication)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_publication)

        Dim dr As DataRow
        dr = _ds_project_publication.Tables(0).NewRow
        dr.BeginEdit()

        ' A Guid property never assigned equals Nothing (its default), so the id column is left
        ' unset in that case.
        If project_publication_id <> Nothing Then
            dr.Item("project_publication_id") = project_publication_id
        End If
        If title <> Nothing Then
            dr.Item("title") = title
        End If
        If author <> Nothing Then
            dr.Item("author") = author
        End If
        If page_number <> Nothing Then
            dr.Item("page_number") = page_number
        End If
        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If url <> Nothing Then
            dr.Item("url") = url
        End If
        If publication_year IsNot Nothing Then
            dr.Item("publication_year") = publication_year
        End If
        If sort_order IsNot Nothing Then
            dr.Item("sort_order") = sort_order
        End If
        If shuffle IsNot Nothing Then
            dr.Item("shuffle") = shuffle
        End If
        If ol_client_id IsNot Nothing Then
            dr.Item("ol_client_id") = ol_client_id
        End If
        If flag_use IsNot Nothing Then
            dr.Item("flag_use") = flag_use
        End If
        If description <> Nothing Then
            dr.Item("description") = description
        End If
        If create_date IsNot Nothing Then
            dr.Item("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            dr.Item("modify_date") = modify_date
        End If
        If created_by_id <> Nothing Then
            dr.Item("created_by_id") = created_by_id
        End If
        If modified_by_id <> Nothing Then
            dr.Item("modified_by_id") = modified_by_id
        End If
        If publication_name <> Nothing Then
            dr.Item("publication_name") = publication_name
        End If
        dr.EndEdit()
        ' Adding the row marks it Added, so the adapter issues an INSERT for it.
        _ds_project_publication.Tables(0).Rows.Add(dr)
        _da_project_publication.Update(_ds_project_publication)


        Return True
    End Function


    ''' <summary>
    ''' Loads the row with project_publication_id = p_id and returns False if there is none.
    ''' Otherwise it overwrites only the columns whose properties hold values and saves. Example: an
    ''' object with only sort_order = 3 set changes sort_order and nothing else.
    ''' </summary>
    Public Function Update_project_publication(ByVal p_id As Guid) As Boolean
        _da_project_publication = New SqlClient.SqlDataAdapter("SELECT * FROM project_publication WHERE project_publication_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_publication = New DataSet()
        _da_project_publication.Fill(_ds_project_publication)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_publication)

        If _ds_project_publication.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dr As DataRow
        dr = _ds_project_publication.Tables(0).Rows(0)
        dr.BeginEdit()

        ' The key is reassigned from the property too; if it differs from p_id, the row is stored
        ' under the new id.
        If project_publication_id <> Nothing Then
            dr.Item("project_publication_id") = project_publication_id
        End If
        If title <> Nothing Then
            dr.Item("title") = title
        End If
        If author <> Nothing Then
            dr.Item("author") = author
        End If
        If page_number <> Nothing Then
            dr.Item("page_number") = page_number
        End If
        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If url <> Nothing Then
            dr.Item("url") = url
        End If
        If publication_year IsNot Nothing Then
            dr.Item("publication_year") = publication_year
        End If
        If sort_order IsNot Nothing Then
            dr.Item("sort_order") = sort_order
        End If
        If shuffle IsNot Nothing Then
            dr.Item("shuffle") = shuffle
        End If
        If ol_client_id IsNot Nothing Then
            dr.Item("ol_client_id") = ol_client_id
        End If
        If flag_use IsNot Nothing Then
            dr.Item("flag_use") = flag_use
        End If
        If description <> Nothing Then
            dr.Item("description") = description
        End If
        If create_date IsNot Nothing Then
            dr.Item("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            dr.Item("modify_date") = modify_date
        End If
        If created_by_id <> Nothing Then
            dr.Item("created_by_id") = created_by_id
        End If
        If modified_by_id <> Nothing Then
            dr.Item("modified_by_id") = modified_by_id
        End If
        If publication_name <> Nothing Then
            dr.Item("publication_name") = publication_name
        End If
        dr.EndEdit()
        ' The command builder needs key information from the SELECT to generate this UPDATE;
        ' without it the call throws.
        _da_project_publication.Update(_ds_project_publication)

        Return True

    End Function


    ''' <summary>
    ''' Issues a DELETE for this id through SQLNative.ExecuteSql and returns that call's result
    ''' unchanged.
    ''' </summary>
    Public Function Delete_project_publication(ByVal p_id As Guid) As Boolean
        Dim sql As String
        sql = "DELETE FROM project_publication WHERE project_publication_id = '" & p_id.ToString & "';"
        Dim sw As New SQLNative
        Return sw.ExecuteSql(sql, False)
    End Function
#End Region
End Class
