''' <summary>
''' Holds one row of the pref_document_template table in memory and writes it back to the database.
''' Each private field mirrors a column, the properties expose it, and the constructor clears every
''' field so that a fresh object counts as having nothing set. Insert and Update both load a DataSet
''' through a data adapter on the session's "cnGlobal" SqlConnection. They let a SqlCommandBuilder
''' generate the write command, copy into the row only the fields that hold a value, and push the
''' row with the adapter's Update. Delete runs its own DELETE through SQLNative, and a shared lookup
''' turns a stored UNC path into the row id. Callers set properties first and then call a write
''' method; the adapter, builder and DataSet fields are recreated on every Insert or Update call.
''' </summary>
Public Class pref_document_template

    ''' <summary>
    ''' Holds the table filled by the last Insert or Update call; each of those methods replaces it
    ''' with a new DataSet, so nothing carries over between calls.
    ''' </summary>
    Private _ds_pref_document_template As Data.DataSet
    ''' <summary>
    ''' Adapter created anew on each write call on the session connection; its SELECT decides which
    ''' columns the generated command touches.
    ''' </summary>
    Private _da_pref_document_template As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Builder that generates the adapter's INSERT and UPDATE commands from the adapter's SELECT,
    ''' so no write SQL is written by hand in this class.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    'member variables
    Private _pref_document_template_id As System.Guid
    ''' <summary>
    ''' The Nullable wrapper lets the write methods tell a field that was never set (no value) from
    ''' a real value. A flag set to 0 still HasValue and is written, while an untouched one is
    ''' skipped. The trailing remarks give the SQL column type.
    ''' </summary>
    Private _create_date As System.Nullable(Of System.DateTime) 'datetime
    Private _modify_date As System.Nullable(Of System.DateTime) 'datetime
    ''' <summary>
    ''' String fields use Nothing as "not set". An empty string is not Nothing, so it is written as
    ''' an empty value. The nvarchar sizes in the remarks are column limits that this class does not
    ''' check.
    ''' </summary>
    Private _file_description As System.String 'nvarchar(1024)
    Private _file_name As System.String 'nvarchar(510)
    Private _file_title As System.String 'nvarchar(255)
    ''' <summary>
    ''' Guid fields have no separate unset state: Nothing for a Guid is Guid.Empty, and the write
    ''' methods skip a field equal to it. A Guid column therefore can never be written as Guid.Empty
    ''' through this class.
    ''' </summary>
    Private _pref_document_type_id As System.Guid 'uniqueidentifier
    Private _parent_id As System.Guid 'uniqueidentifier
    Private _folder_level As System.Nullable(Of System.Int32) 'int
    Private _root_level_id As System.Guid 'uniqueidentifier
    Private _is_top_level As System.Nullable(Of System.Int32) 'int
    Private _is_quick_doc As System.Nullable(Of System.Int32) 'int
    Private _restrict_users As System.Nullable(Of System.Int32) 'int
    Private _unique_for_project As System.Nullable(Of System.Int32) 'int
    Private _requires_contact_data As System.Nullable(Of System.Int32) 'int
    Private _requires_project_data As System.Nullable(Of System.Int32) 'int
    Private _macro_created_file As System.Nullable(Of System.Int32) 'int
    Private _add_to_projects As System.Nullable(Of System.Int32) 'int
    Private _is_envelope As System.Nullable(Of System.Int32) 'int
    Private _is_label As System.Nullable(Of System.Int32) 'int
    Private _is_invoice As System.Nullable(Of System.Int32) 'int
    Private _is_project_data_report As System.Nullable(Of System.Int32) 'int
    Private _is_project_summary_report As System.Nullable(Of System.Int32) 'int
    Private _is_project_report As System.Nullable(Of System.Int32) 'int
    Private _sort_order As System.Nullable(Of System.Int32) 'int
    Private _shuffle As System.Nullable(Of System.Int32) 'int
    Private _ol_client_id As System.Nullable(Of System.Int32) 'int
    Private _is_system_folder As System.Nullable(Of System.Int32) 'int
    Private _file_path_mac As System.String 'nvarchar(510)
    Private _file_path_pc As System.String 'nvarchar(510)
    Private _clc_file_type_id As System.Guid 'uniqueidentifier
    Private _created_by_id As System.Guid 'uniqueidentifier
    Private _modified_by_id As System.Guid 'uniqueidentifier
    Private _is_new_doc_folder As System.Nullable(Of System.Int32) 'int
    Private _is_sequenced As System.Nullable(Of System.Int32) 'int
    Private _sequence_number As System.Nullable(Of System.Int32) 'int
    Private _temp_internal As System.Nullable(Of System.Int32) 'int
    Private _create_file_type_id As System.Guid 'uniqueidentifier
    Private _invoice_report_file_join_id As System.Guid 'uniqueidentifier
    Private _is_system_file As System.Nullable(Of System.Int32) 'int
    ''' <summary>
    ''' Converted to backslashes when written; gf_GetIdFromPath matches on this column with an exact
    ''' comparison.
    ''' </summary>
    Private _file_unc_path As System.String 'nvarchar(1024)

    ''' <summary>
    ''' Starts every field in its unset form, so only properties the caller assigns afterwards reach
    ''' the database.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' Row key. Insert writes it only when it is not Guid.Empty. Update finds its row by its p_id
    ''' argument, not by this value.
    ''' </summary>
    Public Property pref_document_template_id() As System.Guid
        Get
            Return _pref_document_template_id
        End Get
        Set(ByVal Value As System.Guid)
            _pref_document_template_id = Value
        End Set
    End Property
    ''' <summary>
    ''' The property works on a plain DateTime while the field is nullable. Assigning any value,
    ''' DateTime.MinValue included, marks the field as set for the write methods.
    ''' </summary>
    Public Property create_date() As System.DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal Value As System.DateTime)
            _create_date = Value
        End Set
    End Property
    Public Property modify_date() As System.DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As System.DateTime)
            _modify_date = Value
        End Set
    End Property
    Public Property file_description() As System.String
        Get
            Return _file_description
        End Get
        Set(ByVal Value As System.String)
            _file_description = Value
        End Set
    End Property
    Public Property file_name() As System.String
        Get
            Return _file_name
        End Get
        Set(ByVal Value As System.String)
            _file_name = Value
        End Set
    End Property
    Public Property file_title() As System.String
        Get
            Return _file_title
        End Get
        Set(ByVal Value As System.String)
            _file_title = Value
        End Set
    End Property
    Public Property pref_document_type_id() As System.Guid
        Get
            Return _pref_document_type_id
        End Get
        Set(ByVal Value As System.Guid)
            _pref_document_type_id = Value
        End Set
    End Property
    ''' <summary>
    ''' Written only when not Guid.Empty, so this class can never store an empty parent Guid.
    ''' </summary>
    Public Property parent_id() As System.Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal Value As System.Guid)
            _parent_id = Value
        End Set
    End Property
    Public Property folder_level() As System.Int32
        Get
            Return _folder_level
        End Get
        Set(ByVal Value As System.Int32)
            _folder_level = Value
        End Set
    End Property
    Public Property root_level_id() As System.Guid
        Get
            Return _root_level_id
        End Get
        Set(ByVal Value As System.Guid)
            _root_level_id = Value
        End Set
    End Property
    ''' <summary>
    ''' Flag-style Int32 values are stored exactly as given, and any assigned value, 0 included, is
    ''' written by Insert and Update.
    ''' </summary>
    Public Property is_top_level() As System.Int32
        Get
            Return _is_top_level
        End Get
        Set(ByVal Value As System.Int32)
            _is_top_level = Value
        End Set
    End Property
    Public Property is_quick_doc() As System.Int32
        Get
            Return _is_quick_doc
        End Get
        Set(ByVal Value As System.Int32)
            _is_quick_doc = Value
        End Set
    End Property
    Public Property restrict_users() As System.Int32
        Get
            Return _restrict_users
        End Get
        Set(ByVal Value As System.Int32)
            _restrict_users = Value
        End Set
    End Property
    Public Property unique_for_project() As System.Int32
        Get
            Return _unique_for_project
        End Get
        Set(ByVal Value As System.Int32)
            _unique_for_project = Value
        End Set
    End Property
    Public Property requires_contact_data() As System.Int32
        Get
            Return _requires_contact_data
        End Get
        Set(ByVal Value As System.Int32)
            _requires_contact_data = Value
        End Set
    End Property
    Public Property requires_project_data() As System.Int32
        Get
            Return _requires_project_data
        End Get
        Set(ByVal Value As System.Int32)
            _requires_project_data = Value
        End Set
    End Property
    Public Property macro_created_file() As System.Int32
        Get
            Return _macro_created_file
        End Get
        Set(ByVal Value As System.Int32)
            _macro_created_file = Value
        End Set
    End Property
    Public Property add_to_projects() As System.Int32
        Get
            Return _add_to_projects
        End Get
        Set(ByVal Value As System.Int32)
            _add_to_projects = Value
        End Set
    End Property
    Public Property is_envelope() As System.Int32
        Get
            Return _is_envelope
        End Get
        Set(ByVal Value As System.Int32)
            _is_envelope = Value
        End Set
    End Property
    Public Property is_label() As System.Int32
        Get
            Return _is_label
        End Get
        Set(ByVal Value As System.Int32)
            _is_label = Value
        End Set
    End Property
    Public Property is_invoice() As System.Int32
        Get
            Return _is_invoice
        End Get
        Set(ByVal Value As System.Int32)
            _is_invoice = Value
        End Set
    End Property
    Public Property is_project_data_report() As System.Int32
        Get
            Return _is_project_data_report
        End Get
        Set(ByVal Value As System.Int32)
            _is_project_data_report = Value
        End Set
    End Property
    Public Property is_project_summary_report() As System.Int32
        Get
            Return _is_project_summary_report
        End Get
        Set(ByVal Value As System.Int32)
            _is_project_summary_report = Value
        End Set
    End Property
    Public Property is_project_report() As System.Int32
        Get
            Return _is_project_report
        End Get
        Set(ByVal Value As System.Int32)
            _is_project_report = Value
        End Set
    End Property
    ''' <summary>
    ''' Any Int32 is accepted and written; no range or ordering rule is enforced here.
    ''' </summary>
    Public Property sort_order() As System.Int32
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As System.Int32)
            _sort_order = Value
        End Set
    End Property
    Public Property shuffle() As System.Int32
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As System.Int32)
            _shuffle = Value
        End Set
    End Property
    Public Property ol_client_id() As System.Int32
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As System.Int32)
            _ol_client_id = Value
        End Set
    End Property
    Public Property is_system_folder() As System.Int32
        Get
            Return _is_system_folder
        End Get
        Set(ByVal Value As System.Int32)
            _is_system_folder = Value
        End Set
    End Property
    Public Property file_path_mac() As System.String
        Get
            Return _file_path_mac
        End Get
        Set(ByVal Value As System.String)
            _file_path_mac = Value
        End Set
    End Property
    Public Property file_path_pc() As System.String
        Get
            Return _file_path_pc
        End Get
        Set(ByVal Value As System.String)
            _file_path_pc = Value
        End Set
    End Property
    Public Property clc_file_type_id() As System.Guid
        Get
            Return _clc_file_type_id
        End Get
        Set(ByVal Value As System.Guid)
            _clc_file_type_id = Value
        End Set
    End Property
    Public Property created_by_id() As System.Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As System.Guid)
            _created_by_id = Value
        End Set
    End Property
    Public Property modified_by_id() As System.Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As System.Guid)
            _modified_by_id = Value
        End Set
    End Property
    Public Property is_new_doc_folder() As System.Int32
        Get
            Return _is_new_doc_folder
        End Get
        Set(ByVal Value As System.Int32)
            _is_new_doc_folder = Value
        End Set
    End Property
    Public Property is_sequenced() As System.Int32
        Get
            Return _is_sequenced
        End Get
        Set(ByVal Value As System.Int32)
            _is_sequenced = Value
        End Set
    End Property
    Public Property sequence_number() As System.Int32
        Get
            Return _sequence_number
        End Get
        Set(ByVal Value As System.Int32)
            _sequence_number = Value
        End Set
    End Property
    Public Property temp_internal() As System.Int32
        Get
            Return _temp_internal
        End Get
        Set(ByVal Value As System.Int32)
            _temp_internal = Value
        End Set
    End Property
    Public Property create_file_type_id() As System.Guid
        Get
            Return _create_file_type_id
        End Get
        Set(ByVal Value As System.Guid)
            _create_file_type_id = Value
        End Set
    End Property
    Public Property invoice_report_file_join_id() As System.Guid
        Get
            Return _invoice_report_file_join_id
        End Get
        Set(ByVal Value As System.Guid)
            _invoice_report_file_join_id = Value
        End Set
    End Property
    Public Property is_system_file() As System.Int32
        Get
            Return _is_system_file
        End Get
        Set(ByVal Value As System.Int32)
            _is_system_file = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as the caller gives it. The slash-to-backslash conversion happens only when Insert or
    ''' Update writes the row, so reading it back before a write returns the caller's form.
    ''' </summary>
    Public Property file_unc_path() As System.String
        Get
            Return _file_unc_path
        End Get
        Set(ByVal Value As System.String)
            _file_unc_path = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets fields to the unset forms the write methods test for: Nullables lose their value,
    ''' strings become Nothing and Guids become Guid.Empty. _parent_id is not listed, but a Guid
    ''' field already starts as Guid.Empty, which is the same unset state.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_document_template_id = Nothing
        _create_date = Nothing
        _modify_date = Nothing
        _file_description = Nothing
        _file_name = Nothing
        _file_title = Nothing
        _pref_document_type_id = Nothing
        _folder_level = Nothing
        _root_level_id = Nothing
        _is_top_level = Nothing
        _is_quick_doc = Nothing
        _restrict_users = Nothing
        _unique_for_project = Nothing
        _requires_contact_data = Nothing
        _requires_project_data = Nothing
        _macro_created_file = Nothing
        _add_to_projects = Nothing
        _is_envelope = Nothing
        _is_label = Nothing
        _is_invoice = Nothing
        _is_project_data_report = Nothing
        _is_project_summary_report = Nothing
        _is_project_report = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _ol_client_id = Nothing
        _is_system_folder = Nothing
        _file_path_mac = Nothing
        _file_path_pc = Nothing
        _clc_file_type_id = Nothing
        _created_by_id = Nothing
        _modified_by_id = Nothing
        _is_new_doc_folder = Nothing
        _is_sequenced = Nothing
        _sequence_number = Nothing
        _temp_internal = Nothing
        _create_file_type_id = Nothing
        _invoice_report_file_join_id = Nothing
        _is_system_file = Nothing
        _file_unc_path = Nothing
    End Sub

    ''' <summary>
    ''' Looks up a template id by its stored UNC path. The result is returned as an Object exactly
    ''' as mdlData.gf_ExecuteQueryScalar gives it, so callers cast it themselves. The method is
    ''' Shared and uses no instance fields.
    ''' </summary>
    Public Shared Function gf_GetIdFromPath(ByVal pPath As String) As Object
        ' Single quotes in the path are doubled so they stay inside the N'...' literal; for
        ' example x'y\a.doc becomes x''y\a.doc. The match is exact equality. Stored paths have had
        ' / turned into \, so a path passed with forward slashes will not find a row written by
        ' this class.
        Dim lcStrSql As String = "SELECT pref_document_template_id From pref_document_template WHERE file_unc_path = N'" & Replace(pPath, "'", "''") & "';"
        ' Uses the connection kept in the ASP.NET session under "cnGlobal", so the lookup only
        ' works inside a web request where that session entry exists.
        gf_GetIdFromPath = mdlData.gf_ExecuteQueryScalar(lcStrSql, System.Web.HttpContext.Current.Session("cnGlobal"))
    End Function

    ''' <summary>
    ''' Inserts one new row built from every field that holds a value. It returns True once the
    ''' adapter's Update completes; a failure in Fill or Update surfaces as an exception, not as
    ''' False.
    ''' </summary>
    Public Function Insert_pref_document_template() As Boolean

        ' WHERE 1=2 matches no rows, so Fill returns the table's column schema with zero data
        ' rows. That empty DataTable provides a correctly typed row for NewRow and the column list
        ' the command builder uses for the INSERT.
        _da_pref_document_template = New SqlClient.SqlDataAdapter("SELECT * FROM pref_document_template WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_pref_document_template = New Data.DataSet()
        ' Fill opens and closes the connection itself if it is closed. Afterwards Tables(0) is the
        ' only table, and it is empty.
        _da_pref_document_template.Fill(_ds_pref_document_template)

        'make it so we don't have to write the insert statement ourselves
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_document_template)

        ' The row comes from the filled table, so it carries that table's columns and types.
        Dim iRow As Data.DataRow

        'make a new data row
        iRow = _ds_pref_document_template.Tables(0).NewRow

        ' The column assignments are grouped between BeginEdit and EndEdit, so they are committed
        ' to the row together.
        iRow.BeginEdit()

        ' Every assignment is guarded by its field's unset test, so unassigned columns keep the
        ' new row's default value. Guids are compared with Nothing (Guid.Empty), Nullables use
        ' HasValue and strings use Is Nothing.
        If _pref_document_template_id <> Nothing Then iRow("pref_document_template_id") = _pref_document_template_id
        If _create_date.HasValue Then iRow("create_date") = _create_date
        If _modify_date.HasValue Then iRow("modify_date") = _modify_date
        If Not _file_description Is Nothing Then iRow("file_description") = _file_description
        If Not _file_name Is Nothing Then iRow("file_name") = _file_name
        If Not _file_title Is Nothing Then iRow("file_title") = _file_title
        If _pref_document_type_id <> Nothing Then iRow("pref_document_type_id") = _pref_document_type_id
        If _parent_id <> Nothing Then iRow("parent_id") = _parent_id
        If _folder_level.HasValue Then iRow("folder_level") = _folder_level
        If _root_level_id <> Nothing Then iRow("root_level_id") = _root_level_id
        If _is_top_level.HasValue Then iRow("is_top_level") = _is_top_level
        If _is_quick_doc.HasValue Then iRow("is_quick_doc") = _is_quick_doc
        If _restrict_users.HasValue Then iRow("restrict_users") = _restrict_users
        If _unique_for_project.HasValue Then iRow("unique_for_project") = _unique_for_project
        If _requires_contact_data.HasValue Then iRow("requires_contact_data") = _requires_contact_data
        If _requires_project_data.HasValue Then iRow("requires_project_data") = _requires_project_data
        If _macro_created_file.HasValue Then iRow("macro_created_file") = _macro_created_file
        If _add_to_projects.HasValue Then iRow("add_to_projects") = _add_to_projects
        If _is_envelope.HasValue Then iRow("is_envelope") = _is_envelope
        If _is_label.HasValue Then iRow("is_label") = _is_label
        If _is_invoice.HasValue Then iRow("is_invoice") = _is_invoice
        If _is_project_data_report.HasValue Then iRow("is_project_data_report") = _is_project_data_report
        If _is_project_summary_report.HasValue Then iRow("is_project_summary_report") = _is_project_summary_report
        If _is_project_report.HasValue Then iRow("is_project_report") = _is_project_report
        If _sort_order.HasValue Then iRow("sort_order") = _sort_order
        If _shuffle.HasValue Then iRow("shuffle") = _shuffle
        If _ol_client_id.HasValue Then iRow("ol_client_id") = _ol_client_id
        If _is_system_folder.HasValue Then iRow("is_system_folder") = _is_system_folder
        If Not _file_path_mac Is Nothing Then iRow("file_path_mac") = _file_path_mac
        If Not _file_path_pc Is Nothing Then iRow("file_path_pc") = _file_path_pc
        If _clc_file_type_id <> Nothing Then iRow("clc_file_type_id") = _clc_file_type_id
        If _created_by_id <> Nothing Then iRow("created_by_id") = _created_by_id
        If _modified_by_id <> Nothing Then iRow("modified_by_id") = _modified_by_id
        If _is_new_doc_folder.HasValue Then iRow("is_new_doc_folder") = _is_new_doc_folder
        If _is_sequenced.HasValue Then iRow("is_sequenced") = _is_sequenced
        If _sequence_number.HasValue Then iRow("sequence_number") = _sequence_number
        If _temp_internal.HasValue Then iRow("temp_internal") = _temp_internal
        If _create_file_type_id <> Nothing Then iRow("create_file_type_id") = _create_file_type_id
        If _invoice_report_file_join_id <> Nothing Then iRow("invoice_report_file_join_id") = _invoice_report_file_join_id
        If _is_system_file.HasValue Then iRow("is_system_file") = _is_system_file
        ' Forward slashes become backslashes before storing; for example //srv/docs/a.doc is
        ' written as \\srv\docs\a.doc. gf_GetIdFromPath needs callers to pass this same backslash
        ' form.
        If Not _file_unc_path Is Nothing Then iRow("file_unc_path") = _file_unc_path.Replace("/", "\")

        '----------------------------------------------------------------------------
        'insert the code above
        '----------------------------------------------------------------------------
        iRow.EndEdit()

        'add the new row to our dataset
        _ds_pref_document_template.Tables(0).Rows.Add(iRow)

        'update the database from our dataset
        _da_pref_document_template.Update(_ds_pref_document_template)

        ' Reached only if Update did not throw; the number of rows the adapter affected is not
        ' checked.
        Return True

    End Function

    ''' <summary>
    ''' Loads the row whose id equals p_id, overwrites only the columns whose fields hold a value,
    ''' and writes the row back. Returns False when no row has that id and True after a successful
    ''' Update.
    ''' </summary>
    Public Function Update_pref_document_template(ByVal p_id As System.Guid) As Boolean

        ' p_id is a Guid, so its ToString form holds only hex digits and hyphens inside the quoted
        ' literal. SqlCommandBuilder can build an UPDATE from this SELECT only if the result
        ' includes the table's primary key.
        _da_pref_document_template = New SqlClient.SqlDataAdapter("SELECT * FROM pref_document_template WHERE pref_document_template_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_pref_document_template = New Data.DataSet()
        ' Fill loads the matching row, if one exists, into Tables(0).
        _da_pref_document_template.Fill(_ds_pref_document_template)
        ' Supplies the UPDATE command that the adapter's Update call needs for the modified row.
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_document_template)

        'if we don't have any records to update then return false
        If _ds_pref_document_template.Tables(0).Rows.Count = 0 Then
            ' Nothing is written in this case, and the object's fields keep their values.
            Return False
        End If

        Dim iRow As Data.DataRow
        ' The loaded row is edited in place, so it becomes Modified and the adapter issues an
        ' UPDATE rather than an INSERT.
        iRow = _ds_pref_document_template.Tables(0).Rows(0) 'only one row for update

        iRow.BeginEdit()

        ' Uses the same guarded copy as Insert. A column whose field is unset keeps its database
        ' value, so this method cannot set a column to NULL or to an empty Guid. The id field is
        ' copied too when set, separately from p_id.
        If _pref_document_template_id <> Nothing Then iRow("pref_document_template_id") = _pref_document_template_id
        If _create_date.HasValue Then iRow("create_date") = _create_date
        If _modify_date.HasValue Then iRow("modify_date") = _modify_date
        If Not _file_description Is Nothing Then iRow("file_description") = _file_description
        If Not _file_name Is Nothing Then iRow("file_name") = _file_name
        If Not _file_title Is Nothing Then iRow("file_title") = _file_title
        If _pref_document_type_id <> Nothing Then iRow("pref_document_type_id") = _pref_document_type_id
        If _parent_id <> Nothing Then iRow("parent_id") = _parent_id
        If _folder_level.HasValue Then iRow("folder_level") = _folder_level
        If _root_level_id <> Nothing Then iRow("root_level_id") = _root_level_id
        If _is_top_level.HasValue Then iRow("is_top_level") = _is_top_level
        If _is_quick_doc.HasValue Then iRow("is_quick_doc") = _is_quick_doc
        If _restrict_users.HasValue Then iRow("restrict_users") = _restrict_users
        If _unique_for_project.HasValue Then iRow("unique_for_project") = _unique_for_project
        If _requires_contact_data.HasValue Then iRow("requires_contact_data") = _requires_contact_data
        If _requires_project_data.HasValue Then iRow("requires_project_data") = _requires_project_data
        If _macro_created_file.HasValue Then iRow("macro_created_file") = _macro_created_file
        If _add_to_projects.HasValue Then iRow("add_to_projects") = _add_to_projects
        If _is_envelope.HasValue Then iRow("is_envelope") = _is_envelope
        If _is_label.HasValue Then iRow("is_label") = _is_label
        If _is_invoice.HasValue Then iRow("is_invoice") = _is_invoice
        If _is_project_data_report.HasValue Then iRow("is_project_data_report") = _is_project_data_report
        If _is_project_summary_report.HasValue Then iRow("is_project_summary_report") = _is_project_summary_report
        If _is_project_report.HasValue Then iRow("is_project_report") = _is_project_report
        If _sort_order.HasValue Then iRow("sort_order") = _sort_order
        If _shuffle.HasValue Then iRow("shuffle") = _shuffle
        If _ol_client_id.HasValue Then iRow("ol_client_id") = _ol_client_id
        If _is_system_folder.HasValue Then iRow("is_system_folder") = _is_system_folder
        If Not _file_path_mac Is Nothing Then iRow("file_path_mac") = _file_path_mac
        If Not _file_path_pc Is Nothing Then iRow("file_path_pc") = _file_path_pc
        If _clc_file_type_id <> Nothing Then iRow("clc_file_type_id") = _clc_file_type_id
        If _created_by_id <> Nothing Then iRow("created_by_id") = _created_by_id
        If _modified_by_id <> Nothing Then iRow("modified_by_id") = _modified_by_id
        If _is_new_doc_folder.HasValue Then iRow("is_new_doc_folder") = _is_new_doc_folder
        If _is_sequenced.HasValue Then iRow("is_sequenced") = _is_sequenced
        If _sequence_number.HasValue Then iRow("sequence_number") = _sequence_number
        If _temp_internal.HasValue Then iRow("temp_internal") = _temp_internal
        If _create_file_type_id <> Nothing Then iRow("create_file_type_id") = _create_file_type_id
        If _invoice_report_file_join_id <> Nothing Then iRow("invoice_report_file_join_id") = _invoice_report_file_join_id
        If _is_system_file.HasValue Then iRow("is_system_file") = _is_system_file
        ' Uses the same slash conversion as Insert, so both write paths store the backslash form.
        If Not _file_unc_path Is Nothing Then iRow("file_unc_path") = _file_unc_path.Replace("/", "\")

        '----------------------------------------------------------------------------
        'insert the code above
        '----------------------------------------------------------------------------
        iRow.EndEdit()

        'update the database from our dataset
        _da_pref_document_template.Update(_ds_pref_document_template)

        ' Returned without checking how many rows the adapter affected.
        Return True

    End Function

    ''' <summary>
    ''' Deletes by id outside the adapter through SQLNative, so no DataSet is loaded and the fields
    ''' are not touched.
    ''' </summary>
    Public Function Delete_pref_document_template(ByVal p_id As System.Guid) As Boolean

        Dim nativeSQL As SQLNative
        Dim sql As String
        sql = "DELETE FROM pref_document_template WHERE pref_document_template_id = '" & p_id.ToString & "';"
        nativeSQL = New SQLNative()
        ' Compares ExecuteSql's result with zero, so an id that matches no row yields False rather
        ' than an exception.
        Return (nativeSQL.ExecuteSql(sql, False) <> 0) 'returns true if a record was deletedd, otherwise returns false since no records were effectd

    End Function

End Class
