''' <summary>
''' Holds one pref_document_template_filter row in memory and writes it using the same pattern as
''' the template class. Nine fields mirror the columns, the constructor clears them to their unset
''' forms, and the write methods copy across only fields that hold a value. Insert and Update build
''' a data adapter on the session's "cnGlobal" SqlConnection and let a SqlCommandBuilder produce the
''' SQL, while Delete issues its own DELETE through SQLNative. Callers assign properties before
''' calling a write method.
''' </summary>
Public Class pref_document_template_filter

    ''' <summary>
    ''' Replaced with a new DataSet on every Insert or Update call, so it only ever holds the last
    ''' call's table.
    ''' </summary>
    Private _ds_pref_document_template_filter As Data.DataSet
    Private _da_pref_document_template_filter As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    'member variables
    Private _pref_doc_template_filter_id As System.Guid
    Private _user_id As System.Guid
    ''' <summary>
    ''' Nullable so Insert and Update can skip it when it was never assigned; an assigned 0 is still
    ''' written.
    ''' </summary>
    Private _ol_client_id As System.Nullable(Of System.Int32)
    Private _use_filter As System.Nullable(Of System.Int32)
    ''' <summary>
    ''' Nothing means unset, while an empty string counts as set and is written as an empty value.
    ''' </summary>
    Private _name_starts_with As System.String
    Private _name_contains As System.String
    ''' <summary>
    ''' Stored and written as free text; nothing in this class restricts which values are allowed.
    ''' </summary>
    Private _name_filter_and_or As System.String
    Private _is_quick_doc As System.Nullable(Of System.Int32)
    ''' <summary>
    ''' Skipped by the write methods while it equals Guid.Empty, which is what Nothing gives for a
    ''' Guid.
    ''' </summary>
    Private _pref_document_type_id As System.Guid

    ''' <summary>
    ''' Clears every field so that an unassigned property never reaches the database.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    Public Property pref_doc_template_filter_id() As System.Guid
        Get
            Return _pref_doc_template_filter_id
        End Get
        Set(ByVal Value As System.Guid)
            _pref_doc_template_filter_id = Value
        End Set
    End Property
    Public Property user_id() As System.Guid
        Get
            Return _user_id
        End Get
        Set(ByVal Value As System.Guid)
            _user_id = Value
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
    Public Property use_filter() As System.Int32
        Get
            Return _use_filter
        End Get
        Set(ByVal Value As System.Int32)
            _use_filter = Value
        End Set
    End Property
    Public Property name_starts_with() As System.String
        Get
            Return _name_starts_with
        End Get
        Set(ByVal Value As System.String)
            _name_starts_with = Value
        End Set
    End Property
    Public Property name_contains() As System.String
        Get
            Return _name_contains
        End Get
        Set(ByVal Value As System.String)
            _name_contains = Value
        End Set
    End Property
    Public Property name_filter_and_or() As System.String
        Get
            Return _name_filter_and_or
        End Get
        Set(ByVal Value As System.String)
            _name_filter_and_or = Value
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
    Public Property pref_document_type_id() As System.Guid
        Get
            Return _pref_document_type_id
        End Get
        Set(ByVal Value As System.Guid)
            _pref_document_type_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the unset forms the write methods test for: no value for Nullables, Nothing for strings
    ''' and Guid.Empty for Guids.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_doc_template_filter_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
        _use_filter = Nothing
        _name_starts_with = Nothing
        _name_contains = Nothing
        _name_filter_and_or = Nothing
        _is_quick_doc = Nothing
        _pref_document_type_id = Nothing
    End Sub

    ''' <summary>
    ''' Adds one row built from the set fields and returns True once the adapter's Update finishes;
    ''' errors surface as exceptions.
    ''' </summary>
    Public Function Insert_pref_document_template_filter() As Boolean

        ' WHERE 1=2 loads only the column schema. This gives an empty table to create the new row
        ' from and the column list for the generated INSERT.
        _da_pref_document_template_filter = New SqlClient.SqlDataAdapter("SELECT * FROM pref_document_template_filter WHERE 1=2;", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_pref_document_template_filter = New Data.DataSet()
        _da_pref_document_template_filter.Fill(_ds_pref_document_template_filter)

        'make it so we don't have to write the insert statement ourselves
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_document_template_filter)

        Dim iRow As Data.DataRow

        'make a new data row
        iRow = _ds_pref_document_template_filter.Tables(0).NewRow

        iRow.BeginEdit()

        ' Guarded copies: Guids are skipped when equal to Guid.Empty, Nullables when they have no
        ' value and strings when Nothing. Those skipped columns keep the new row's default value.
        If _pref_doc_template_filter_id <> Nothing Then iRow("pref_doc_template_filter_id") = _pref_doc_template_filter_id
        If _user_id <> Nothing Then iRow("user_id") = _user_id
        If _ol_client_id.HasValue Then iRow("ol_client_id") = _ol_client_id
        If _use_filter.HasValue Then iRow("use_filter") = _use_filter
        If Not _name_starts_with Is Nothing Then iRow("name_starts_with") = _name_starts_with
        If Not _name_contains Is Nothing Then iRow("name_contains") = _name_contains
        If Not _name_filter_and_or Is Nothing Then iRow("name_filter_and_or") = _name_filter_and_or
        If _is_quick_doc.HasValue Then iRow("is_quick_doc") = _is_quick_doc
        If _pref_document_type_id <> Nothing Then iRow("pref_document_type_id") = _pref_document_type_id

        '----------------------------------------------------------------------------
        'insert the code above
        '----------------------------------------------------------------------------
        iRow.EndEdit()

        'add the new row to our dataset
        _ds_pref_document_template_filter.Tables(0).Rows.Add(iRow)

        'update the database from our dataset
        _da_pref_document_template_filter.Update(_ds_pref_document_template_filter)

        ' Returned without checking the count of rows the adapter wrote.
        Return True

    End Function

    ''' <summary>
    ''' Finds the row by pref_doc_template_filter_id, overwrites only the set fields and saves it.
    ''' Returns False when the id matches no row.
    ''' </summary>
    Public Function Update_pref_document_template_filter(ByVal p_id As System.Guid) As Boolean

        ' SqlCommandBuilder needs the table's key among the SELECT * columns to generate the
        ' UPDATE command.
        _da_pref_document_template_filter = New SqlClient.SqlDataAdapter("SELECT * FROM pref_document_template_filter WHERE pref_doc_template_filter_id = '" & p_id.ToString & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        _ds_pref_document_template_filter = New Data.DataSet()
        _da_pref_document_template_filter.Fill(_ds_pref_document_template_filter)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_pref_document_template_filter)

        'if we don't have any records to update then return false
        If _ds_pref_document_template_filter.Tables(0).Rows.Count = 0 Then
            ' Returns before any edit, so the database is left untouched.
            Return False
        End If

        Dim iRow As Data.DataRow
        ' The first loaded row is edited in place, which makes the adapter issue an UPDATE for it.
        iRow = _ds_pref_document_template_filter.Tables(0).Rows(0) 'only one row for update

        iRow.BeginEdit()

        ' An unset field leaves the stored column as it is, so this method cannot clear a column
        ' to NULL.
        If _pref_doc_template_filter_id <> Nothing Then iRow("pref_doc_template_filter_id") = _pref_doc_template_filter_id
        If _user_id <> Nothing Then iRow("user_id") = _user_id
        If _ol_client_id.HasValue Then iRow("ol_client_id") = _ol_client_id
        If _use_filter.HasValue Then iRow("use_filter") = _use_filter
        If Not _name_starts_with Is Nothing Then iRow("name_starts_with") = _name_starts_with
        If Not _name_contains Is Nothing Then iRow("name_contains") = _name_contains
        If Not _name_filter_and_or Is Nothing Then iRow("name_filter_and_or") = _name_filter_and_or
        If _is_quick_doc.HasValue Then iRow("is_quick_doc") = _is_quick_doc
        If _pref_document_type_id <> Nothing Then iRow("pref_document_type_id") = _pref_document_type_id

        '----------------------------------------------------------------------------
        'insert the code above
        '----------------------------------------------------------------------------
        iRow.EndEdit()

        'update the database from our dataset
        _da_pref_document_template_filter.Update(_ds_pref_document_template_filter)

        Return True

    End Function

    ''' <summary>
    ''' Runs the DELETE directly through SQLNative without loading a DataSet.
    ''' </summary>
    Public Function Delete_pref_document_template_filter(ByVal p_id As System.Guid) As Boolean

        Dim nativeSQL As SQLNative
        Dim sql As String
        sql = "DELETE FROM pref_document_template_filter WHERE pref_doc_template_filter_id = '" & p_id.ToString & "';"
        nativeSQL = New SQLNative()
        ' Compares ExecuteSql's result with zero, so an id with no matching row returns False.
        Return (nativeSQL.ExecuteSql(sql, False) <> 0) 'returns true if a record was deletedd, otherwise returns false since no records were effectd

    End Function

End Class
