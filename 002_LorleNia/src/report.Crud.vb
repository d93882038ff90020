' Data-access part of the report class. It exposes report table columns as get/set properties over
' private fields, and writes those fields to the report table through a DataSet and SqlDataAdapter
' whose INSERT and UPDATE commands come from a SqlCommandBuilder, using the SqlConnection held in
' the web session under "cnGlobal". Insert_report and Update_report follow the same steps: fill a
' table, build the commands, copy only the fields that are set into one row, then call Update.
' fpSetVariableToNothing clears every field, so that afterwards neither write method copies any
' column. Shared helpers run single-value queries: a display name by id, an id by name, and
' whether a report has children and no query of its own.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web.UI

Partial Public Class report

    ''' <summary>
    ''' Each property is a plain pass-through to its backing field, with no validation.
    ''' Insert_report and Update_report read the backing fields directly, so a value set here only
    ''' reaches the database through one of those calls.
    ''' </summary>
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal value As String)
            _code = value
        End Set
    End Property
    ''' <summary>
    ''' Guid-typed ids such as this one are tested with "&lt;&gt; Nothing" in the write methods,
    ''' which for a Guid means a comparison with Guid.Empty. An empty id is therefore treated as
    ''' unset and is never written.
    ''' </summary>
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property
    Public Property report_type() As String
        Get
            Return _report_type
        End Get
        Set(ByVal value As String)
            _report_type = value
        End Set
    End Property
    Public Property flag_default() As Integer
        Get
            Return _flag_default
        End Get
        Set(ByVal value As Integer)
            _flag_default = value
        End Set
    End Property
    Public Property query_select() As String
        Get
            Return _query_select
        End Get
        Set(ByVal value As String)
            _query_select = value
        End Set
    End Property
    Public Property query_from() As String
        Get
            Return _query_from
        End Get
        Set(ByVal value As String)
            _query_from = value
        End Set
    End Property
    Public Property query_where() As String
        Get
            Return _query_where
        End Get
        Set(ByVal value As String)
            _query_where = value
        End Set
    End Property
    Public Property query_order() As String
        Get
            Return _query_order
        End Get
        Set(ByVal value As String)
            _query_order = value
        End Set
    End Property
    ''' <summary>
    ''' fp_IsCategory counts rows whose parent_id equals a given report's report_id to decide
    ''' whether that report has children.
    ''' </summary>
    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal value As Guid)
            _parent_id = value
        End Set
    End Property
    Public Property query_order_display() As String
        Get
            Return _query_order_display
        End Get
        Set(ByVal value As String)
            _query_order_display = value
        End Set
    End Property
    Public Property base_table_name() As String
        Get
            Return _base_table_name
        End Get
        Set(ByVal value As String)
            _base_table_name = value
        End Set
    End Property
    ''' <summary>
    ''' GetReportName reads this column. When it is 0 and IsCustom is 1, the name lookup returns
    ''' title instead of name.
    ''' </summary>
    Public Property flag_system() As Integer
        Get
            Return _flag_system
        End Get
        Set(ByVal value As Integer)
            _flag_system = value
        End Set
    End Property
    Public Property output_format() As String
        Get
            Return _output_format
        End Get
        Set(ByVal value As String)
            _output_format = value
        End Set
    End Property
    Public Property preview_image() As String
        Get
            Return _preview_image
        End Get
        Set(ByVal value As String)
            _preview_image = value
        End Set
    End Property
    ''' <summary>
    ''' This id is a String here, unlike the Guid ids, so the write methods test it with IsNot
    ''' Nothing rather than comparing it to an empty Guid.
    ''' </summary>
    Public Property report_category_id() As String
        Get
            Return _report_category_id
        End Get
        Set(ByVal value As String)
            _report_category_id = value
        End Set
    End Property
    Public Property header_path() As String
        Get
            Return _header_path
        End Get
        Set(ByVal value As String)
            _header_path = value
        End Set
    End Property
    Public Property footer_path() As String
        Get
            Return _footer_path
        End Get
        Set(ByVal value As String)
            _footer_path = value
        End Set
    End Property
    ''' <summary>
    ''' GetReportName returns this column instead of name for rows with flag_system = 0 and IsCustom
    ''' = 1.
    ''' </summary>
    Public Property title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    ''' <summary>
    ''' fp_IsCategory only counts a report whose sql_query column is NULL.
    ''' </summary>
    Public Property sql_query() As String
        Get
            Return _sql_query
        End Get
        Set(ByVal value As String)
            _sql_query = value
        End Set
    End Property
    Public Property tab_id() As Guid
        Get
            Return _tab_id
        End Get
        Set(ByVal value As Guid)
            _tab_id = value
        End Set
    End Property
    Public Property tab_msg() As String
        Get
            Return _tab_msg
        End Get
        Set(ByVal value As String)
            _tab_msg = value
        End Set
    End Property
    ''' <summary>
    ''' mreports_param01 to mreports_param12 are twelve independent string slots. Each one maps to
    ''' the column of the same name and is copied only when set.
    ''' </summary>
    Public Property mreports_param01() As String
        Get
            Return _mreports_param01
        End Get
        Set(ByVal value As String)
            _mreports_param01 = value
        End Set
    End Property
    Public Property mreports_param02() As String
        Get
            Return _mreports_param02
        End Get
        Set(ByVal value As String)
            _mreports_param02 = value
        End Set
    End Property
    Public Property mreports_param03() As String
        Get
            Return _mreports_param03
        End Get
        Set(ByVal value As String)
            _mreports_param03 = value
        End Set
    End Property
    Public Property mreports_param04() As String
        Get
            Return _mreports_param04
        End Get
        Set(ByVal value As String)
            _mreports_param04 = value
        End Set
    End Property
    Public Property mreports_param05() As String
        Get
            Return _mreports_param05
        End Get
        Set(ByVal value As String)
            _mreports_param05 = value
        End Set
    End Property
    Public Property mreports_param06() As String
        Get
            Return _mreports_param06
        End Get
        Set(ByVal value As String)
            _mreports_param06 = value
        End Set
    End Property
    Public Property mreports_param07() As String
        Get
            Return _mreports_param07
        End Get
        Set(ByVal value As String)
            _mreports_param07 = value
        End Set
    End Property
    Public Property mreports_param08() As String
        Get
            Return _mreports_param08
        End Get
        Set(ByVal value As String)
            _mreports_param08 = value
        End Set
    End Property
    Public Property mreports_param09() As String
        Get
            Return _mreports_param09
        End Get
        Set(ByVal value As String)
            _mreports_param09 = value
        End Set
    End Property
    Public Property embedded_eval() As String
        Get
            Return _embedded_eval
        End Get
        Set(ByVal value As String)
            _embedded_eval = value
        End Set
    End Property
    Public Property find_array_nrelements() As Integer
        Get
            Return _find_array_nrelements
        End Get
        Set(ByVal value As Integer)
            _find_array_nrelements = value
        End Set
    End Property
    Public Property find_array_nrrecords() As Integer
        Get
            Return _find_array_nrrecords
        End Get
        Set(ByVal value As Integer)
            _find_array_nrrecords = value
        End Set
    End Property
    Public Property foundset_size() As Integer
        Get
            Return _foundset_size
        End Get
        Set(ByVal value As Integer)
            _foundset_size = value
        End Set
    End Property
    Public Property foundset_pks() As String
        Get
            Return _foundset_pks
        End Get
        Set(ByVal value As String)
            _foundset_pks = value
        End Set
    End Property
    Public Property foundset_use() As Integer
        Get
            Return _foundset_use
        End Get
        Set(ByVal value As Integer)
            _foundset_use = value
        End Set
    End Property
    Public Property report_file_join_id() As Guid
        Get
            Return _report_file_join_id
        End Get
        Set(ByVal value As Guid)
            _report_file_join_id = value
        End Set
    End Property
    Public Property flag_public() As Integer
        Get
            Return _flag_public
        End Get
        Set(ByVal value As Integer)
            _flag_public = value
        End Set
    End Property
    Public Property find_array() As String
        Get
            Return _find_array
        End Get
        Set(ByVal value As String)
            _find_array = value
        End Set
    End Property
    Public Property find_array_dataproviders() As String
        Get
            Return _find_array_dataproviders
        End Get
        Set(ByVal value As String)
            _find_array_dataproviders = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal value As Integer)
            _shuffle = value
        End Set
    End Property
    Public Property flag_active() As Integer
        Get
            Return _flag_active
        End Get
        Set(ByVal value As Integer)
            _flag_active = value
        End Set
    End Property
    ''' <summary>
    ''' IsCustom takes part in the GetReportName CASE together with flag_system.
    ''' </summary>
    Public Property IsCustom() As Integer
        Get
            Return _IsCustom
        End Get
        Set(ByVal value As Integer)
            _IsCustom = value
        End Set
    End Property
    Public Property mreports_param10() As String
        Get
            Return _mreports_param10
        End Get
        Set(ByVal value As String)
            _mreports_param10 = value
        End Set
    End Property
    Public Property mreports_param11() As String
        Get
            Return _mreports_param11
        End Get
        Set(ByVal value As String)
            _mreports_param11 = value
        End Set
    End Property
    Public Property mreports_param12() As String
        Get
            Return _mreports_param12
        End Get
        Set(ByVal value As String)
            _mreports_param12 = value
        End Set
    End Property


    ''' <summary>
    ''' Resets every backing field, including _ol_client_id, _report_id and _name, which have no
    ''' property in this part. Assigning Nothing to a value-typed field stores that type's default,
    ''' for example 0 for Integer and Guid.Empty for Guid. After this call, Insert_report and
    ''' Update_report skip every column whose check treats that value as unset.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        Me._ol_client_id = Nothing
        ' With _report_id cleared, the write methods no longer set report_id, so an update after
        ' this call keeps the row's existing key.
        Me._report_id = Nothing
        Me._name = Nothing
        Me._description = Nothing
        Me._sort_order = Nothing
        Me._code = Nothing
        Me._user_id = Nothing
        Me._report_type = Nothing
        Me._flag_default = Nothing
        Me._query_select = Nothing
        Me._query_from = Nothing
        Me._query_where = Nothing
        Me._query_order = Nothing
        Me._parent_id = Nothing
        Me._query_order_display = Nothing
        Me._base_table_name = Nothing
        Me._flag_system = Nothing
        Me._output_format = Nothing
        Me._preview_image = Nothing
        Me._report_category_id = Nothing
        Me._header_path = Nothing
        Me._footer_path = Nothing
        Me._title = Nothing
        Me._sql_query = Nothing
        Me._tab_id = Nothing
        Me._tab_msg = Nothing
        Me._mreports_param01 = Nothing
        Me._mreports_param02 = Nothing
        Me._mreports_param03 = Nothing
        Me._mreports_param04 = Nothing
        Me._mreports_param05 = Nothing
        Me._mreports_param06 = Nothing
        Me._mreports_param07 = Nothing
        Me._mreports_param08 = Nothing
        Me._mreports_param09 = Nothing
        Me._embedded_eval = Nothing
        Me._find_array_nrelements = Nothing
        Me._find_array_nrrecords = Nothing
        Me._foundset_size = Nothing
        Me._foundset_pks = Nothing
        Me._foundset_use = Nothing
        Me._report_file_join_id = Nothing
        Me._flag_public = Nothing
        Me._find_array = Nothing
        Me._find_array_dataproviders = Nothing
        Me._shuffle = Nothing
        Me._flag_active = Nothing
        Me._IsCustom = Nothing
        Me._mreports_param10 = Nothing
        Me._mreports_param11 = Nothing
        Me._mreports_param12 = Nothing
        ' The view-related fields are cleared along with the column fields, so any loaded report
        ' view data is dropped as well.
        Me._dsViewReport = Nothing
        Me._ReportPath = Nothing
        rptDoc_view_report = Nothing
    End Sub

    ''' <summary>
    ''' Adds one report row made from the fields that are currently set. A SQL failure during Update
    ''' propagates as an exception, so the method returns True only after the INSERT has run.
    ''' </summary>
    Public Function Insert_report() As Boolean

        ' The condition 1=2 never matches, so Fill loads the report table's column schema with no
        ' rows. That gives NewRow every column and gives the command builder a SELECT to derive
        ' its INSERT from. The session entry must hold a SqlConnection, otherwise CType fails
        ' before any query runs.
        _da_report = New SqlDataAdapter("SELECT * FROM report WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet
        ' Fill opens the connection if it is closed and restores its earlier state afterwards.
        _da_report.Fill(_ds_report)
        ' The builder attaches to the adapter and supplies the INSERT command when Update finds an
        ' added row. It must exist before Update is called.
        _cmdBuilder = New SqlCommandBuilder(_da_report)

        ' NewRow returns a detached row shaped by the loaded schema. Every column stays DBNull
        ' until one of the assignments below sets it.
        Dim dr As DataRow = _ds_report.Tables(0).NewRow


        ' BeginEdit holds the row's change events and constraint checks until EndEdit, so all
        ' columns are applied as one edit.
        dr.BeginEdit()
        'Parametross
        If (Me._ol_client_id IsNot Nothing) Then
            dr.Item("ol_client_id") = Me._ol_client_id
        End If
        ' Guid fields are compared with Nothing, that is Guid.Empty. A report_id set to any
        ' non-empty Guid becomes the new row's key.
        If (Me._report_id <> Nothing) Then
            dr.Item("report_id") = Me._report_id
        End If
        If (Me._name IsNot Nothing) Then
            dr.Item("name") = Me._name
        End If
        If (Me._description IsNot Nothing) Then
            dr.Item("description") = Me._description
        End If
        If (Me._sort_order IsNot Nothing) Then
            dr.Item("sort_order") = Me._sort_order
        End If
        If (Me._code IsNot Nothing) Then
            dr.Item("code") = Me._code
        End If
        If (Me._user_id <> Nothing) Then
            dr.Item("user_id") = Me._user_id
        End If
        If (Me._report_type IsNot Nothing) Then
            dr.Item("report_type") = Me._report_type
        End If
        If (Me._flag_default IsNot Nothing) Then
            dr.Item("flag_default") = Me._flag_default
        End If
        If (Me._query_select IsNot Nothing) Then
            dr.Item("query_select") = Me._query_select
        End If
        If (Me._query_from IsNot Nothing) Then
            dr.Item("query_from") = Me._query_from
        End If
        If (Me._query_where IsNot Nothing) Then
            dr.Item("query_where") = Me._query_where
        End If
        If (Me._query_order IsNot Nothing) Then
            dr.Item("query_order") = Me._query_order
        End If
        If (Me._parent_id <> Nothing) Then
            dr.Item("parent_id") = Me._parent_id
        End If
        If (Me._query_order_display IsNot Nothing) Then
            dr.Item("query_order_display") = Me._query_order_display
        End If
        If (Me._base_table_name IsNot Nothing) Then
            dr.Item("base_table_name") = Me._base_table_name
        End If
        If (Me._flag_system IsNot Nothing) Then
            dr.Item("flag_system") = Me._flag_system
        End If
        If (Me._output_format IsNot Nothing) Then
            dr.Item("output_format") = Me._output_format
        End If
        If (Me._preview_image IsNot Nothing) Then
            dr.Item("preview_image") = Me._preview_image
        End If
        If (Me._report_category_id IsNot Nothing) Then
            dr.Item("report_category_id") = Me._report_category_id
        End If
        If (Me._header_path IsNot Nothing) Then
            dr.Item("header_path") = Me._header_path
        End If
        If (Me._footer_path IsNot Nothing) Then
            dr.Item("footer_path") = Me._footer_path
        End If
        If (Me._title IsNot Nothing) Then
            dr.Item("title") = Me._title
        End If
        If (Me._sql_query IsNot Nothing) Then
            dr.Item("sql_query") = Me._sql_query
        End If
        If (Me._tab_id <> Nothing) Then
            dr.Item("tab_id") = Me._tab_id
        End If
        If (Me._tab_msg IsNot Nothing) Then
            dr.Item("tab_msg") = Me._tab_msg
        End If
        If (Me._mreports_param01 IsNot Nothing) Then
            dr.Item("mreports_param01") = Me._mreports_param01
        End If
        If (Me._mreports_param02 IsNot Nothing) Then
            dr.Item("mreports_param02") = Me._mreports_param02
        End If
        If (Me._mreports_param03 IsNot Nothing) Then
            dr.Item("mreports_param03") = Me._mreports_param03
        End If
        If (Me._mreports_param04 IsNot Nothing) Then
            dr.Item("mreports_param04") = Me._mreports_param04
        End If
        If (Me._mreports_param05 IsNot Nothing) Then
            dr.Item("mreports_param05") = Me._mreports_param05
        End If
        If (Me._mreports_param06 IsNot Nothing) Then
            dr.Item("mreports_param06") = Me._mreports_param06
        End If
        If (Me._mreports_param07 IsNot Nothing) Then
            dr.Item("mreports_param07") = Me._mreports_param07
        End If
        If (Me._mreports_param08 IsNot Nothing) Then
            dr.Item("mreports_param08") = Me._mreports_param08
        End If
        If (Me._mreports_param09 IsNot Nothing) Then
            dr.Item("mreports_param09") = Me._mreports_param09
        End If
        If (Me._embedded_eval IsNot Nothing) Then
            dr.Item("embedded_eval") = Me._embedded_eval
        End If
        If (Me._find_array_nrelements IsNot Nothing) Then
            dr.Item("find_array_nrelements") = Me._find_array_nrelements
        End If
        If (Me._find_array_nrrecords IsNot Nothing) Then
            dr.Item("find_array_nrrecords") = Me._find_array_nrrecords
        End If
        If (Me._foundset_size IsNot Nothing) Then
            dr.Item("foundset_size") = Me._foundset_size
        End If
        If (Me._foundset_pks IsNot Nothing) Then
            dr.Item("foundset_pks") = Me._foundset_pks
        End If
        If (Me._foundset_use IsNot Nothing) Then
            dr.Item("foundset_use") = Me._foundset_use
        End If
        If (Me._report_file_join_id <> Nothing) Then
            dr.Item("report_file_join_id") = Me._report_file_join_id
        End If
        If (Me._flag_public IsNot Nothing) Then
            dr.Item("flag_public") = Me._flag_public
        End If
        If (Me._find_array IsNot Nothing) Then
            dr.Item("find_array") = Me._find_array
        End If
        If (Me._find_array_dataproviders IsNot Nothing) Then
            dr.Item("find_array_dataproviders") = Me._find_array_dataproviders
        End If
        If (Me._shuffle IsNot Nothing) Then
            dr.Item("shuffle") = Me._shuffle
        End If
        If (Me._flag_active IsNot Nothing) Then
            dr.Item("flag_active") = Me._flag_active
        End If
        If (Me._IsCustom IsNot Nothing) Then
            dr.Item("IsCustom") = Me._IsCustom
        End If
        If (Me._mreports_param10 IsNot Nothing) Then
            dr.Item("mreports_param10") = Me._mreports_param10
        End If
        If (Me._mreports_param11 IsNot Nothing) Then
            dr.Item("mreports_param11") = Me._mreports_param11
        End If
        If (Me._mreports_param12 IsNot Nothing) Then
            dr.Item("mreports_param12") = Me._mreports_param12
        End If

        ' EndEdit commits the buffered column values. Constraint checks on the table run here,
        ' before the row is added.
        dr.EndEdit()


        ' Adding the row gives it the Added state, which is what makes Update issue an INSERT for
        ' it.
        _ds_report.Tables(0).Rows.Add(dr)
        ' Update sends the builder's INSERT for each added row and then accepts the changes in the
        ' DataSet.
        _da_report.Update(_ds_report)
        'Se llena
        'Se actualiza
        Return (True)
    End Function
    ''' <summary>
    ''' Loads the single report row whose report_id equals p_id, overwrites only the columns whose
    ''' fields are set, and writes the row back. It returns False without touching the database when
    ''' no row matches, and True after a successful write.
    ''' </summary>
    Public Function Update_report(ByVal p_id As Guid) As Boolean
        Dim dr As DataRow

        Dim sSql As String
        ' The row holds every report column, and the command builder builds its UPDATE from them.
        ' report_id is among them, which the builder needs as a key or unique column in the SELECT.
        ' Every set field has its column in the row, so each one below can be written by this
        ' method.
        sSql = "SELECT * FROM report WHERE report_id = '" & p_id.ToString & "';"

        _da_report = New SqlDataAdapter(sSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_report = New DataSet
        ' Fill brings the current values of the matching row. Columns whose fields are unset keep
        ' these loaded values through the update.
        _da_report.Fill(_ds_report)
        _cmdBuilder = New SqlCommandBuilder(_da_report)

        ' An unknown id stops here with False, before any edit or write.
        If (_ds_report.Tables(0).Rows.Count = 0) Then
            Return False
        Else
            dr = _ds_report.Tables(0).Rows(0)
        End If

        dr.BeginEdit()
        'Parametross
        If (Me._ol_client_id IsNot Nothing) Then
            dr.Item("ol_client_id") = Me._ol_client_id
        End If
        ' If _report_id is set to a Guid other than p_id, the row's key column is rewritten to
        ' that new id.
        If (Me._report_id <> Nothing) Then
            dr.Item("report_id") = Me._report_id
        End If
        If (Me._name IsNot Nothing) Then
            dr.Item("name") = Me._name
        End If
        If (Me._description IsNot Nothing) Then
            dr.Item("description") = Me._description
        End If
        If (Me._sort_order IsNot Nothing) Then
            dr.Item("sort_order") = Me._sort_order
        End If
        If (Me._code IsNot Nothing) Then
            dr.Item("code") = Me._code
        End If
        ' As in Insert_report, Guid fields equal to Guid.Empty are left as loaded, so this method
        ' cannot clear a Guid column.
        If (Me._user_id <> Nothing) Then
            dr.Item("user_id") = Me._user_id
        End If
        ' String fields are skipped only when they are Nothing. An empty string is still written
        ' and replaces the stored text.
        If (Me._report_type IsNot Nothing) Then
            dr.Item("report_type") = Me._report_type
        End If
        If (Me._flag_default IsNot Nothing) Then
            dr.Item("flag_default") = Me._flag_default
        End If
        If (Me._query_select IsNot Nothing) Then
            dr.Item("query_select") = Me._query_select
        End If
        If (Me._query_from IsNot Nothing) Then
            dr.Item("query_from") = Me._query_from
        End If
        If (Me._query_where IsNot Nothing) Then
            dr.Item("query_where") = Me._query_where
        End If
        If (Me._query_order IsNot Nothing) Then
            dr.Item("query_order") = Me._query_order
        End If
        If (Me._parent_id <> Nothing) Then
            dr.Item("parent_id") = Me._parent_id
        End If
        If (Me._query_order_display IsNot Nothing) Then
            dr.Item("query_order_display") = Me._query_order_display
        End If
        If (Me._base_table_name IsNot Nothing) Then
            dr.Item("base_table_name") = Me._base_table_name
        End If
        If (Me._flag_system IsNot Nothing) Then
            dr.Item("flag_system") = Me._flag_system
        End If
        If (Me._output_format IsNot Nothing) Then
            dr.Item("output_format") = Me._output_format
        End If
        If (Me._preview_image IsNot Nothing) Then
            dr.Item("preview_image") = Me._preview_image
        End If
        If (Me._report_category_id IsNot Nothing) Then
            dr.Item("report_category_id") = Me._report_category_id
        End If
        If (Me._header_path IsNot Nothing) Then
            dr.Item("header_path") = Me._header_path
        End If
        If (Me._footer_path IsNot Nothing) Then
            dr.Item("footer_path") = Me._footer_path
        End If
        If (Me._title IsNot Nothing) Then
            dr.Item("title") = Me._title
        End If
        If (Me._sql_query IsNot Nothing) Then
            dr.Item("sql_query") = Me._sql_query
        End If
        If (Me._tab_id <> Nothing) Then
            dr.Item("tab_id") = Me._tab_id
        End If
        If (Me._tab_msg IsNot Nothing) Then
            dr.Item("tab_msg") = Me._tab_msg
        End If
        If (Me._mreports_param01 IsNot Nothing) Then
            dr.Item("mreports_param01") = Me._mreports_param01
        End If
        If (Me._mreports_param02 IsNot Nothing) Then
            dr.Item("mreports_param02") = Me._mreports_param02
        End If
        If (Me._mreports_param03 IsNot Nothing) Then
            dr.Item("mreports_param03") = Me._mreports_param03
        End If
        If (Me._mreports_param04 IsNot Nothing) Then
            dr.Item("mreports_param04") = Me._mreports_param04
        End If
        If (Me._mreports_param05 IsNot Nothing) Then
            dr.Item("mreports_param05") = Me._mreports_param05
        End If
        If (Me._mreports_param06 IsNot Nothing) Then
            dr.Item("mreports_param06") = Me._mreports_param06
        End If
        If (Me._mreports_param07 IsNot Nothing) Then
            dr.Item("mreports_param07") = Me._mreports_param07
        End If
        If (Me._mreports_param08 IsNot Nothing) Then
            dr.Item("mreports_param08") = Me._mreports_param08
        End If
        If (Me._mreports_param09 IsNot Nothing) Then
            dr.Item("mreports_param09") = Me._mreports_param09
        End If
        If (Me._embedded_eval IsNot Nothing) Then
            dr.Item("embedded_eval") = Me._embedded_eval
        End If
        If (Me._find_array_nrelements IsNot Nothing) Then
            dr.Item("find_array_nrelements") = Me._find_array_nrelements
        End If
        If (Me._find_array_nrrecords IsNot Nothing) Then
            dr.Item("find_array_nrrecords") = Me._find_array_nrrecords
        End If
        If (Me._foundset_size IsNot Nothing) Then
            dr.Item("foundset_size") = Me._foundset_size
        End If
        If (Me._foundset_pks IsNot Nothing) Then
            dr.Item("foundset_pks") = Me._foundset_pks
        End If
        If (Me._foundset_use IsNot Nothing) Then
            dr.Item("foundset_use") = Me._foundset_use
        End If
        If (Me._report_file_join_id <> Nothing) Then
            dr.Item("report_file_join_id") = Me._report_file_join_id
        End If
        If (Me._flag_public IsNot Nothing) Then
            dr.Item("flag_public") = Me._flag_public
        End If
        If (Me._find_array IsNot Nothing) Then
            dr.Item("find_array") = Me._find_array
        End If
        If (Me._find_array_dataproviders IsNot Nothing) Then
            dr.Item("find_array_dataproviders") = Me._find_array_dataproviders
        End If
        If (Me._shuffle IsNot Nothing) Then
            dr.Item("shuffle") = Me._shuffle
        End If
        If (Me._flag_active IsNot Nothing) Then
            dr.Item("flag_active") = Me._flag_active
        End If
        If (Me._IsCustom IsNot Nothing) Then
            dr.Item("IsCustom") = Me._IsCustom
        End If
        If (Me._mreports_param10 IsNot Nothing) Then
            dr.Item("mreports_param10") = Me._mreports_param10
        End If
        If (Me._mreports_param11 IsNot Nothing) Then
            dr.Item("mreports_param11") = Me._mreports_param11
        End If
        If (Me._mreports_param12 IsNot Nothing) Then
            dr.Item("mreports_param12") = Me._mreports_param12
        End If

        ' EndEdit leaves the row Modified, so Update issues the builder's UPDATE for it.
        dr.EndEdit()
        ' By default the builder's UPDATE matches the row on its original loaded values. If
        ' another write changes the row between Fill and here, Update raises a
        ' DBConcurrencyException instead of overwriting it.
        _da_report.Update(_ds_report)

        Return (True)
    End Function
    ''' <summary>
    ''' Deletes the report row with this id through SQLNative rather than the DataSet path used by
    ''' insert and update, so no row has to be loaded first.
    ''' </summary>
    Public Function Delete_report(ByVal p_id As Guid) As Boolean

        Dim nResult As Integer
        Dim sSql As String

        ' The id is again formatted with Guid.ToString, so the literal holds only hex digits and
        ' hyphens.
        sSql = "DELETE FROM report WHERE report_id = '" & p_id.ToString & "';"

        Dim mySQLNative As New SQLNative
        ' ExecuteSql is given the statement and False. Its integer result is kept for the return
        ' value.
        nResult = mySQLNative.ExecuteSql(sSql, False)

        ' The integer result is converted to the Boolean return type: 0 gives False and any other
        ' value gives True.
        Return (nResult)
    End Function
    'funcion para facilitar las operaciones con los datos, obteniendo los nombres 
    Shared Function GetReportName(ByVal rpID As String) As String

        Dim sSql As String
        Dim myNativeSQL As New SQLNative

        ' Single quotes in rpID are doubled so the value stays inside its SQL literal. The CASE
        ' picks title for custom, non-system rows. For example, with flag_system = 0, IsCustom =
        ' 1, title "A" and name "B", the query returns "A". Any other flag combination returns
        ' "B".
        sSql = "select Case WHEN flag_system=0 AND IsCustom =1 THEN title else name END AS name from report where report_id='" & Replace(rpID, "'", "''") & "';"
        ' The scalar result is returned as this function's String value.
        Return myNativeSQL.ExecuteScalar(sSql)
    End Function
    ''' <summary>
    ''' Looks up a report's id by exact name match, with quotes doubled as in GetReportName.
    ''' </summary>
    Shared Function GetReportID(ByVal ReportName As String) As Guid

        Dim sSql As String
        Dim myResult As Object
        Dim myNativeSQL As New SQLNative

        sSql = "select report_id from report where name='" & Replace(ReportName, "'", "''") & "';"
        ' ExecuteScalar returns a single value, so when several rows share the name only one id
        ' comes back.
        myResult = myNativeSQL.ExecuteScalar(sSql)

        ' When no row matches, New Guid yields Guid.Empty. That is the same value the write
        ' methods treat as an unset id.
        If myResult Is Nothing Then
            Return New Guid
        Else
            ' The scalar object is converted to the Guid return type.
            Return myResult
        End If

    End Function
    ''' <summary>
    ''' Returns True when the report with this id has a non-null name, a NULL sql_query and at least
    ''' one row whose parent_id points at it.
    ''' </summary>
    Shared Function fp_IsCategory(ByVal pRptID As String) As Boolean
        Dim sSql As String
        ' The R alias lets the subquery appended below refer back to the outer row's report_id.
        sSql = "SELECT count(report_id) FROM report R WHERE (name is not null) AND sql_query IS NULL AND"

        ' The correlated subquery counts the children of each candidate row. The outer filter then
        ' keeps only the row with the requested id, with its quotes doubled.
        sSql = sSql & "(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) > 0 AND report_id = '" & Replace(pRptID, "'", "''") & "';"

        ' The scalar result is stored back into the string variable, so the count is tested as
        ' text.
        sSql = gf_ExecuteQueryScalar(sSql, System.Web.HttpContext.Current.Session("cnGlobal"))

        ' A result that is not numeric, such as an empty or null value, becomes 0 and so gives
        ' False below.
        If Not IsNumeric(sSql) Then
            sSql = 0
        End If
        ' The string is converted for a numeric comparison. For example, "1" gives True and "0"
        ' gives False.
        If sSql > 0 Then
            Return (True)
        Else
            Return (False)
        End If
    End Function

End Class
