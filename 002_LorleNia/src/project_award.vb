' Maps one row of the project_award table onto properties and writes it back through ADO.NET.
' Callers set the properties, then call Insert_project_award to add a row or Update_project_award
' with an existing id to change one. Delete_project_award removes a row by id. Insert and Update
' both fill a DataSet through a SqlDataAdapter on the connection stored in the ASP.NET session
' under "cnGlobal". A SqlCommandBuilder then generates the SQL, and only properties that hold a
' value are copied into the row.
Imports System.Web
Imports System.Data.SqlClient

Public Class project_award

    ''' <summary>
    ''' A Guid never assigned equals Nothing, so Insert and Update skip the id column in that case.
    ''' </summary>
    Private _project_award_id As Guid
    Public Property project_award_id() As Guid
        Get
            Return _project_award_id
        End Get
        Set(ByVal value As Guid)
            _project_award_id = value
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
    ''' Checked with &lt;&gt; Nothing, which in Visual Basic is also false for an empty string, so
    ''' both Nothing and "" leave the column untouched.
    ''' </summary>
    Private _description As String
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Checked with IsNot Nothing, unlike description, so an empty string is written and only
    ''' Nothing is skipped.
    ''' </summary>
    Private _name As String
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _award_year As Int16?
    Public Property award_year() As Nullable(Of Int16)
        Get
            Return _award_year
        End Get
        Set(ByVal value As Nullable(Of Int16))
            _award_year = value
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

    Private _award_image As String
    Public Property award_image() As String
        Get
            Return _award_image
        End Get
        Set(ByVal value As String)
            _award_image = value
        End Set
    End Property

    ''' <summary>
    ''' Not stamped automatically: create_date and modify_date reach the database only when the
    ''' caller sets them.
    ''' </summary>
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

    Private _create_by_id As Guid
    Public Property create_by_id() As Guid
        Get
            Return _create_by_id
        End Get
        Set(ByVal value As Guid)
            _create_by_id = value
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
    ''' Shared by Insert and Update, but each call replaces all three, so nothing carries over from
    ''' an earlier call.
    ''' </summary>
    Dim _ds_project_award As DataSet
    Dim _da_project_award As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder


    ''' <summary>
    ''' Returns True whenever the adapter's Update completes; a database failure surfaces as an
    ''' exception, not as False.
    ''' </summary>
    Public Function Insert_project_award() As Boolean
        ' WHERE 1=2 returns no rows but still lets Fill load the column schema, so NewRow below
        ' has every project_award column. If the session holds no "cnGlobal" connection, the cast
        ' yields Nothing and Fill throws.
        _da_project_award = New SqlClient.SqlDataAdapter("SELECT * FROM project_award WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_award = New DataSet()
        _da_project_award.Fill(_ds_project_award)
        ' The builder derives the INSERT from the SELECT above and must be attached before Update
        ' runs.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_award)

        Dim dr As DataRow
        dr = _ds_project_award.Tables(0).NewRow
        dr.BeginEdit()

        If project_award_id <> Nothing Then
            dr.Item("project_award_id") = project_award_id
        End If
        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If description <> Nothing Then
            dr.Item("description") = description
        End If
        If name IsNot Nothing Then
            dr.Item("name") = name
        End If
        If award_year IsNot Nothing Then
            dr.Item("award_year") = award_year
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
        If award_image IsNot Nothing Then
            dr.Item("award_image") = award_image
        End If
        If create_date IsNot Nothing Then
            dr.Item("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            dr.Item("modify_date") = modify_date
        End If
        If create_by_id <> Nothing Then
            dr.Item("create_by_id") = create_by_id
        End If
        If modified_by_id <> Nothing Then
            dr.Item("modified_by_id") = modified_by_id
        End If
        dr.EndEdit()
        ' Adding the row marks it Added, which is what makes the adapter issue an INSERT for it.
        _ds_project_award.Tables(0).Rows.Add(dr)
        _da_project_award.Update(_ds_project_award)

        Return True
    End Function


    ''' <summary>
    ''' Loads the row whose project_award_id equals p_id, edits it and saves it; returns False only
    ''' when no row matches.
    ''' </summary>
    Public Function Update_project_award(ByVal p_id As Guid) As Boolean
        _da_project_award = New SqlClient.SqlDataAdapter("SELECT * FROM project_award WHERE project_award_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_award = New DataSet()
        _da_project_award.Fill(_ds_project_award)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_project_award)

        If _ds_project_award.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim dr As DataRow
        ' Only the first returned row is edited, and columns whose properties are unset keep their
        ' stored values. For example, setting only name and modify_date changes just those two
        ' columns.
        dr = _ds_project_award.Tables(0).Rows(0)
        dr.BeginEdit()

        ' The key column is assigned from the property too, so if project_award_id holds a value
        ' other than p_id, the row is saved under that new id.
        If project_award_id <> Nothing Then
            dr.Item("project_award_id") = project_award_id
        End If
        If project_id <> Nothing Then
            dr.Item("project_id") = project_id
        End If
        If description <> Nothing Then
            dr.Item("description") = description
        End If
        If name IsNot Nothing Then
            dr.Item("name") = name
        End If
        If award_year IsNot Nothing Then
            dr.Item("award_year") = award_year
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
        If award_image IsNot Nothing Then
            dr.Item("award_image") = award_image
        End If
        If create_date IsNot Nothing Then
            dr.Item("create_date") = create_date
        End If
        If modify_date IsNot Nothing Then
            dr.Item("modify_date") = modify_date
        End If
        If create_by_id <> Nothing Then
            dr.Item("create_by_id") = create_by_id
        End If
        If modified_by_id <> Nothing Then
            dr.Item("modified_by_id") = modified_by_id
        End If
        dr.EndEdit()
        ' The generated UPDATE needs key column information from the SELECT; without it this call
        ' throws.
        _da_project_award.Update(_ds_project_award)

        Return True
    End Function


    ''' <summary>
    ''' Runs a DELETE for this id through SQLNative.ExecuteSql and returns whatever that call
    ''' reports.
    ''' </summary>
    Public Function Delete_project_award(ByVal p_id As Guid) As Boolean
        Dim sql As String
        sql = "DELETE FROM project_award WHERE project_award_id = '" & p_id.ToString & "';"
        Dim sw As New SQLNative
        Return sw.ExecuteSql(sql, False)
    End Function
#End Region

End Class
