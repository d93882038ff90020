' Maps one row of the import_source table onto an object. Callers set properties, then call
' Insert_import_source to add a row, Update_import_source to overwrite the row found by id, or one
' of the two Delete methods to remove rows. Every field starts unset through
' fpSetVariableToNothing, and Insert and Update copy only the fields that have been given a value
' since, so unset fields never reach the row. Insert and Update work through a SqlDataAdapter and
' SqlCommandBuilder on the SqlConnection kept in the web session under "cnGlobal". The deletes
' pass SQL text to SQLNative.
Imports System.Web

Public Class import_source
    '************************************************************************************************
    '* Object: import_source
    '* Table: import_source
    '* Primary Key: import_source_id
    '* Description: to manage fields 
    '************************************************************************************************

    '************************************************************************************************
    'Attributes
    '************************************************************************************************
    '-- Class Specific Variables ----
    Private _ds_import_source As DataSet
    ''' <summary>
    ''' Rebuilt by every Insert and Update call, so it only ever holds the adapter of the latest
    ''' call. The DataSet field above is replaced the same way.
    ''' </summary>
    Private _da_import_source As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Kept in a field so the builder stays attached to the adapter until Update runs. The adapter
    ''' has no INSERT or UPDATE command of its own, and the builder generates them from the SELECT
    ''' it was given.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder
    '----

    Private _import_source_id As Guid
    Private _field_name As String
    ''' <summary>
    ''' The nullable numbers use "no value" to mean unset, and that is what makes Insert and Update
    ''' skip them.
    ''' </summary>
    Private _sort_order As Integer?
    Private _ol_client_id As Integer?
    Private _import_type_id As Guid
    Private _import_template_id As Guid
    Private _import_destination_id As Guid
    Private _shuffle As Integer?

    '************************************************************************************************
    'Constructor
    '************************************************************************************************
    Sub New()
        ' Starts every field unset, so a new object writes only the columns the caller assigns
        ' afterwards.
        fpSetVariableToNothing()
    End Sub

#Region "Properties Definition"

    '----------------------------------------------------------
    '-- Get / Set values for import_source_id ----
    '----------------------------------------------------------
    Public Property import_source_id() As Guid
        Get
            Return _import_source_id
        End Get
        Set(ByVal Value As Guid)
            _import_source_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for field_name ----
    '----------------------------------------------------------
    Public Property field_name() As String
        Get
            Return _field_name
        End Get
        Set(ByVal Value As String)
            _field_name = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for sort_order ----
    '----------------------------------------------------------
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Integer)
            ' Any assignment through the property gives the field a value, 0 included. No property
            ' leads back to unset, so only a new object clears it.
            _sort_order = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for ol_client_id ----
    '----------------------------------------------------------
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for import_type_id ----
    '----------------------------------------------------------
    Public Property import_type_id() As Guid
        Get
            Return _import_type_id
        End Get
        Set(ByVal Value As Guid)
            _import_type_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for import_template_id ----
    '----------------------------------------------------------
    Public Property import_template_id() As Guid
        Get
            Return _import_template_id
        End Get
        Set(ByVal Value As Guid)
            _import_template_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for import_destination_id ----
    '----------------------------------------------------------
    Public Property import_destination_id() As Guid
        Get
            Return _import_destination_id
        End Get
        Set(ByVal Value As Guid)
            _import_destination_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for shuffle ----
    '----------------------------------------------------------
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Integer)
            _shuffle = Value
        End Set
    End Property


#End Region

    '************************************************************************************************
    'Private methods
    '************************************************************************************************
    Private Sub fpSetVariableToNothing()
        ' Nothing turns the Guid fields into Guid.Empty, clears HasValue on the nullable fields
        ' and makes the string a null reference. These are the three unset markers the write
        ' methods test for.
        _import_source_id = Nothing
        _field_name = Nothing
        _sort_order = Nothing
        _ol_client_id = Nothing
        _import_type_id = Nothing
        _import_template_id = Nothing
        _import_destination_id = Nothing
        _shuffle = Nothing
    End Sub

    ''' <summary>
    ''' Adds one new row built from the set fields. True is the only value returned, so a database
    ''' failure reaches the caller as an exception, not as False.
    ''' </summary>
    Public Function Insert_import_source() As Boolean

        Dim _dr_import_source As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_import_source = New SqlClient.SqlDataAdapter("SELECT * FROM import_source WHERE 1=2;",
                                                        CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_import_source = New DataSet()
        ' The WHERE 1=2 query matches no rows, so Fill gives an empty table that still has the
        ' import_source columns NewRow needs.
        _da_import_source.Fill(_ds_import_source)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_import_source)

        '----------------------------------------------------------
        '-- Create new row in DB ----
        '----------------------------------------------------------
        _dr_import_source = _ds_import_source.Tables(0).NewRow
        _dr_import_source.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty. So an id that was never set,
        ' or was set to Guid.Empty, is not copied into the row.
        If _import_source_id <> Nothing Then _dr_import_source("import_source_id") = _import_source_id
        If _field_name IsNot Nothing Then _dr_import_source("field_name") = _field_name
        ' On a nullable, IsNot Nothing tests HasValue. For example, sort_order set to 0 through
        ' the property has a value and is written, while on a fresh object the column is skipped.
        If _sort_order IsNot Nothing Then _dr_import_source("sort_order") = _sort_order
        If _ol_client_id IsNot Nothing Then _dr_import_source("ol_client_id") = _ol_client_id
        If _import_type_id <> Nothing Then _dr_import_source("import_type_id") = _import_type_id
        If _import_template_id <> Nothing Then _dr_import_source("import_template_id") = _import_template_id
        If _import_destination_id <> Nothing Then _dr_import_source("import_destination_id") = _import_destination_id
        If _shuffle IsNot Nothing Then _dr_import_source("shuffle") = _shuffle
        _dr_import_source.EndEdit()
        _ds_import_source.Tables(0).Rows.Add(_dr_import_source)
        ' Rows.Add left the row in the Added state, so Update sends it with the builder's INSERT
        ' command.
        _da_import_source.Update(_ds_import_source)

        '----------------------------------------------------------
        '-- Return ----
        '----------------------------------------------------------
        Return True

    End Function

    ''' <summary>
    ''' Loads the row whose import_source_id equals p_id, overwrites only the columns whose fields
    ''' are set, and saves it. Columns with unset fields keep their stored values, so this method
    ''' cannot clear a column to NULL.
    ''' </summary>
    Public Function Update_import_source(ByVal p_id As Guid) As Boolean

        Dim _dr_import_source As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_import_source = New SqlClient.SqlDataAdapter("SELECT * FROM import_source WHERE import_source_id = '" & p_id.ToString & "';",
                                                      CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_import_source = New DataSet()
        ' Only the first returned row is edited below.
        _da_import_source.Fill(_ds_import_source)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_import_source)

        '----------------------------------------------------------
        '-- Update Row ----
        '----------------------------------------------------------
        If _ds_import_source.Tables(0).Rows.Count = 0 Then
            ' No row matches p_id, so nothing is written and False tells the caller.
            Return False
        Else
            _dr_import_source = _ds_import_source.Tables(0).Rows(0)
            _dr_import_source.BeginEdit()
            ' If the id property holds a non-empty Guid other than p_id, the row's own
            ' import_source_id is rewritten to that value.
            If _import_source_id <> Nothing Then _dr_import_source("import_source_id") = _import_source_id
            If _field_name IsNot Nothing Then _dr_import_source("field_name") = _field_name
            If _sort_order IsNot Nothing Then _dr_import_source("sort_order") = _sort_order
            If _ol_client_id IsNot Nothing Then _dr_import_source("ol_client_id") = _ol_client_id
            If _import_type_id <> Nothing Then _dr_import_source("import_type_id") = _import_type_id
            If _import_template_id <> Nothing Then _dr_import_source("import_template_id") = _import_template_id
            If _import_destination_id <> Nothing Then _dr_import_source("import_destination_id") = _import_destination_id
            If _shuffle IsNot Nothing Then _dr_import_source("shuffle") = _shuffle
            _dr_import_source.EndEdit()
            ' Sends the builder's UPDATE for the modified row. Under the builder's default
            ' concurrency check, a row changed in the database since Fill raises a
            ' DBConcurrencyException rather than returning False.
            _da_import_source.Update(_ds_import_source)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes the row with this id through SQLNative.ExecuteSql and returns whatever that reports.
    ''' The object's field values play no part.
    ''' </summary>
    Public Function Delete_import_source(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        Dim l_Tablename As SQLNative
        ls_sql = "DELETE FROM import_source WHERE import_source_id = '" & p_id.ToString & "';"
        l_Tablename = New SQLNative
        Return l_Tablename.ExecuteSql(ls_sql, False)
    End Function

    ''' <summary>
    ''' Deletes every import_source row carrying the given import_template_id, which may match none
    ''' or many rows, and returns the ExecuteSql result.
    ''' </summary>
    Public Function Delete_import_source_by_import_template_id(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        Dim l_Tablename As SQLNative
        ls_sql = "DELETE FROM import_source WHERE import_template_id = '" & p_id.ToString & "';"
        l_Tablename = New SQLNative
        Return l_Tablename.ExecuteSql(ls_sql, False)
    End Function

End Class
