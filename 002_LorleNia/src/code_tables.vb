' Maps single rows of the tax, pref_job_codes and pref_project_team tables to classes whose fields
' a caller fills through properties before calling an insert, update or delete method. Insert and
' update both load a DataSet through a SqlDataAdapter on the SqlConnection kept in the session
' under "cnGlobal". They let a SqlCommandBuilder derive the write command from that SELECT, copy
' only the fields that hold a value into one DataRow, and push it back with the adapter. Delete
' methods instead send a DELETE statement through SQLNative.ExecuteSql. A field left at Nothing,
' or a Guid left at its default value, counts as not set and is never written, so one object can
' touch just the columns the caller assigned.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Data.SqlClient
''' <summary>
''' Holds one row of the tax table; Insert_tax and Update_tax write only the fields the caller has
''' assigned, and the shared Get_Tax reads the table without needing an instance.
''' </summary>
Public Class tax
#Region " Class Member Declarations "
    ''' <summary>
    ''' Adapter, DataSet and command builder are replaced on every Insert_tax or Update_tax call, so
    ''' between calls they only reflect the most recent one.
    ''' </summary>
    Private _ds_tax As DataSet
    Private _da_tax As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' The default Guid value stands for "not set": the write methods compare against an
    ''' uninitialised Guid and skip the tax_id column when they are equal.
    ''' </summary>
    Private _tax_id As Guid
    ''' <summary>
    ''' Nullable fields separate an unset column (no value, skipped on write) from a set zero, so
    ''' assigning 0 still writes 0.
    ''' </summary>
    Private _ol_client_id As Nullable(Of Integer)
    Private _federal_tax_id_number As String
    Private _state_tax_id_number As String
    Private _tax_method As String
    Private _flat_rate_percent As Nullable(Of Double)
    Private _rate1_percent As Nullable(Of Double)
    Private _rate2_percent As Nullable(Of Double)
    Private _time_slip_rate_percent As Nullable(Of Double)
    Private _expense_slip_rate_percent As Nullable(Of Double)
    Private _tax_label1 As String
    Private _tax_label2 As String
    Private _time_slip_rate_is_default As Nullable(Of Integer)
    Private _expense_slip_rate_is_default As Nullable(Of Integer)
    Private _qblinkid As String
    Private _modify_date As Nullable(Of Date)
#End Region
    ''' <summary>
    ''' Starts with every field unset, so a new object writes no columns until properties are
    ''' assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    Public Property tax_id() As Guid
        Get
            Return _tax_id
        End Get
        Set(ByVal value As Guid)
            _tax_id = value
        End Set
    End Property
    ''' <summary>
    ''' The Integer setter always gives the Nullable field a value; the getter converts the field
    ''' back to a plain Integer, so read it only after a value has been assigned or set.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Public Property federal_tax_id_number() As String
        Get
            Return _federal_tax_id_number
        End Get
        Set(ByVal value As String)
            _federal_tax_id_number = value
        End Set
    End Property
    Public Property state_tax_id_number() As String
        Get
            Return _state_tax_id_number
        End Get
        Set(ByVal value As String)
            _state_tax_id_number = value
        End Set
    End Property
    Public Property tax_method() As String
        Get
            Return _tax_method
        End Get
        Set(ByVal value As String)
            _tax_method = value
        End Set
    End Property
    ''' <summary>
    ''' Rates are stored exactly as assigned, with no scaling or range check here; assigning 7.5
    ''' writes 7.5 to flat_rate_percent.
    ''' </summary>
    Public Property flat_rate_percent() As Double
        Get
            Return _flat_rate_percent
        End Get
        Set(ByVal value As Double)
            _flat_rate_percent = value
        End Set
    End Property
    Public Property rate1_percent() As Double
        Get
            Return _rate1_percent
        End Get
        Set(ByVal value As Double)
            _rate1_percent = value
        End Set
    End Property
    Public Property rate2_percent() As Double
        Get
            Return _rate2_percent
        End Get
        Set(ByVal value As Double)
            _rate2_percent = value
        End Set
    End Property
    Public Property time_slip_rate_percent() As Double
        Get
            Return _time_slip_rate_percent
        End Get
        Set(ByVal value As Double)
            _time_slip_rate_percent = value
        End Set
    End Property
    Public Property expense_slip_rate_percent() As Double
        Get
            Return _expense_slip_rate_percent
        End Get
        Set(ByVal value As Double)
            _expense_slip_rate_percent = value
        End Set
    End Property
    Public Property tax_label1() As String
        Get
            Return _tax_label1
        End Get
        Set(ByVal value As String)
            _tax_label1 = value
        End Set
    End Property
    Public Property tax_label2() As String
        Get
            Return _tax_label2
        End Get
        Set(ByVal value As String)
            _tax_label2 = value
        End Set
    End Property
    ''' <summary>
    ''' Held as an Integer rather than a Boolean, so whatever number the caller assigns is written
    ''' unchanged.
    ''' </summary>
    Public Property time_slip_rate_is_default() As Integer
        Get
            Return _time_slip_rate_is_default
        End Get
        Set(ByVal value As Integer)
            _time_slip_rate_is_default = value
        End Set
    End Property
    Public Property expense_slip_rate_is_default() As Integer
        Get
            Return _expense_slip_rate_is_default
        End Get
        Set(ByVal value As Integer)
            _expense_slip_rate_is_default = value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property
    ''' <summary>
    ''' Neither Insert_tax nor Update_tax stamps this column; it changes only when the caller
    ''' assigns this property.
    ''' </summary>
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal value As Date)
            _modify_date = value
        End Set
    End Property
    ''' <summary>
    ''' Puts every field into the unset state the write methods test for: the default Guid for
    ''' tax_id and no value for the Nullable and String fields.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _tax_id = Nothing
        _ol_client_id = Nothing
        _federal_tax_id_number = Nothing
        _state_tax_id_number = Nothing
        _tax_method = Nothing
        _flat_rate_percent = Nothing
        _rate1_percent = Nothing
        _rate2_percent = Nothing
        _time_slip_rate_percent = Nothing
        _expense_slip_rate_percent = Nothing
        _tax_label1 = Nothing
        _tax_label2 = Nothing
        _time_slip_rate_is_default = Nothing
        _expense_slip_rate_is_default = Nothing
        _qblinkid = Nothing
        _modify_date = Nothing
    End Sub
    ''' <summary>
    ''' Builds the INSERT without hand-written SQL: a SELECT with WHERE 1=2 matches no row, so Fill
    ''' brings back only the tax columns, and the SqlCommandBuilder attached to the adapter turns
    ''' that SELECT into the INSERT that Update runs for the added row. Needs an HttpContext whose
    ''' session holds a SqlConnection under "cnGlobal". Returns True once Update completes; database
    ''' errors come out as exceptions, not False.
    ''' </summary>
    Public Function Insert_tax() As Boolean
        'Get existing new record
        _da_tax = New SqlDataAdapter("SELECT * FROM tax WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_tax = New DataSet
        ' Fill opens and closes the session connection itself when it is closed, and creates
        ' Tables(0) with the column names that the Item assignments below depend on.
        _da_tax.Fill(_ds_tax)
        ' Must exist before Update runs: without a command builder the adapter has no
        ' InsertCommand and Update throws on the added row.
        _cmdBuilder = New SqlCommandBuilder(_da_tax)
        ' NewRow only creates a detached row with the columns of Tables(0); nothing is sent until
        ' the row is added below.
        Dim lnewrow As DataRow = _ds_tax.Tables(0).NewRow
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' Example: with tax_id and flat_rate_percent = 5 assigned and all else unset, only those
        ' two columns are filled here; every other column keeps what NewRow gave it.
        If _tax_id <> blankGUID Then lnewrow.Item("tax_id") = _tax_id
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _federal_tax_id_number IsNot Nothing Then lnewrow.Item("federal_tax_id_number") = _federal_tax_id_number
        If _state_tax_id_number IsNot Nothing Then lnewrow.Item("state_tax_id_number") = _state_tax_id_number
        If _tax_method IsNot Nothing Then lnewrow.Item("tax_method") = _tax_method
        If _flat_rate_percent IsNot Nothing Then lnewrow.Item("flat_rate_percent") = _flat_rate_percent
        If _rate1_percent IsNot Nothing Then lnewrow.Item("rate1_percent") = _rate1_percent
        If _rate2_percent IsNot Nothing Then lnewrow.Item("rate2_percent") = _rate2_percent
        If _time_slip_rate_percent IsNot Nothing Then lnewrow.Item("time_slip_rate_percent") = _time_slip_rate_percent
        If _expense_slip_rate_percent IsNot Nothing Then lnewrow.Item("expense_slip_rate_percent") = _expense_slip_rate_percent
        If _tax_label1 IsNot Nothing Then lnewrow.Item("tax_label1") = _tax_label1
        If _tax_label2 IsNot Nothing Then lnewrow.Item("tax_label2") = _tax_label2
        If _time_slip_rate_is_default IsNot Nothing Then lnewrow.Item("time_slip_rate_is_default") = _time_slip_rate_is_default
        If _expense_slip_rate_is_default IsNot Nothing Then lnewrow.Item("expense_slip_rate_is_default") = _expense_slip_rate_is_default
        If _qblinkid IsNot Nothing Then lnewrow.Item("qblinkid") = _qblinkid
        If _modify_date IsNot Nothing Then lnewrow.Item("modify_date") = _modify_date
        lnewrow.EndEdit()
        ' Adding the row gives it the Added state, which is what makes the adapter's Update send
        ' an INSERT for it.
        _ds_tax.Tables(0).Rows.Add(lnewrow)
        _da_tax.Update(_ds_tax)
        Return True
    End Function
    ''' <summary>
    ''' Loads the row whose tax_id equals p_id, overwrites only the columns whose fields hold a
    ''' value, and saves it; returns False without writing when no row matches. The command builder
    ''' derives the UPDATE from this SELECT, so the selected columns must include the table's key.
    ''' </summary>
    Public Function Update_tax(ByVal p_id As Guid) As Boolean
        'Populate existing record to be updated
        _da_tax = New SqlDataAdapter("SELECT * FROM tax WHERE tax_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_tax = New DataSet
        ' p_id enters the query as its quoted ToString text in the standard hyphenated form, which
        ' SQL Server compares against the tax_id column.
        _da_tax.Fill(_ds_tax)
        _cmdBuilder = New SqlCommandBuilder(_da_tax)
        ' No rows means no tax row has that id; checking first keeps Rows(0) below from going out
        ' of range.
        If _ds_tax.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        ' Only the first returned row is edited.
        Dim lnewrow As DataRow = _ds_tax.Tables(0).Rows(0)
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' If tax_id is set to a value other than p_id, that value is written into the key column
        ' of the loaded row.
        If _tax_id <> blankGUID Then lnewrow.Item("tax_id") = _tax_id
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _federal_tax_id_number IsNot Nothing Then lnewrow.Item("federal_tax_id_number") = _federal_tax_id_number
        If _state_tax_id_number IsNot Nothing Then lnewrow.Item("state_tax_id_number") = _state_tax_id_number
        If _tax_method IsNot Nothing Then lnewrow.Item("tax_method") = _tax_method
        If _flat_rate_percent IsNot Nothing Then lnewrow.Item("flat_rate_percent") = _flat_rate_percent
        If _rate1_percent IsNot Nothing Then lnewrow.Item("rate1_percent") = _rate1_percent
        If _rate2_percent IsNot Nothing Then lnewrow.Item("rate2_percent") = _rate2_percent
        If _time_slip_rate_percent IsNot Nothing Then lnewrow.Item("time_slip_rate_percent") = _time_slip_rate_percent
        If _expense_slip_rate_percent IsNot Nothing Then lnewrow.Item("expense_slip_rate_percent") = _expense_slip_rate_percent
        If _tax_label1 IsNot Nothing Then lnewrow.Item("tax_label1") = _tax_label1
        If _tax_label2 IsNot Nothing Then lnewrow.Item("tax_label2") = _tax_label2
        If _time_slip_rate_is_default IsNot Nothing Then lnewrow.Item("time_slip_rate_is_default") = _time_slip_rate_is_default
        If _expense_slip_rate_is_default IsNot Nothing Then lnewrow.Item("expense_slip_rate_is_default") = _expense_slip_rate_is_default
        If _qblinkid IsNot Nothing Then lnewrow.Item("qblinkid") = _qblinkid
        If _modify_date IsNot Nothing Then lnewrow.Item("modify_date") = _modify_date
        lnewrow.EndEdit()
        ' If no field was set, the row stays Unchanged, Update sends nothing, and the method still
        ' returns True.
        _da_tax.Update(_ds_tax)
        Return True
    End Function
    ''' <summary>
    ''' Deletes the tax row whose id is p_id through SQLNative.ExecuteSql and returns that call's
    ''' result; the object's own fields are neither read nor cleared.
    ''' </summary>
    Public Function Delete_tax(ByVal p_id As Guid) As Boolean
        Dim lSql As String
        lSql = "DELETE FROM tax WHERE tax_id = '" & p_id.ToString & "';"
        Dim lnative As New SQLNative
        Return lnative.ExecuteSql(lSql, False)
    End Function
    ''' <summary>
    ''' Selects the source that Get_Tax reads from.
    ''' </summary>
    Public Enum TaxFrom
        TaxTable
        PrefJobCodeTable
    End Enum
    ''' <summary>
    ''' For TaxTable, returns every row of tax loaded through gf_GetDataTable2 on the session
    ''' connection; being Shared, it uses no instance fields.
    ''' </summary>
    Public Shared Function Get_Tax(ByVal pTaxFrom As tax.TaxFrom, Optional ByVal pPrefJobCode As String = "") As DataTable
        Dim dtResults As New DataTable
        Try


            Dim sSql As String
            If pTaxFrom = TaxFrom.TaxTable Then
                sSql = "SELECT * FROM tax"
                dtResults = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSql)
            Else
                sSql = "SELECT * FROM tax"
            End If

            Return dtResults

        Catch exErr As Exception

            ' Any exception raised while loading is caught here and reported as Nothing, so
            ' callers must test for Nothing before using the table.
            Return Nothing

        End Try
    End Function
End Class
''' <summary>
''' Holds one pref_job_codes row; the write methods follow the same set-only-what-was-assigned rule,
''' with three Guid columns checked against the default Guid instead of through Nullable.
''' </summary>
Public Class pref_job_codes
#Region " Class Member Declarations "
    Private _ds_pref_job_codes As DataSet
    Private _da_pref_job_codes As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' pref_job_code_id, pref_project_types_id and parent_id are each written only when they differ
    ''' from the default Guid; otherwise an insert keeps the NewRow value and an update keeps the
    ''' stored one.
    ''' </summary>
    Private _pref_job_code_id As Guid
    Private _pref_project_types_id As Guid
    Private _cap_flag As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    ''' <summary>
    ''' A Nullable Double, so a bill_rate of 0 is written, while one never assigned is skipped.
    ''' </summary>
    Private _bill_rate As Nullable(Of Double)
    Private _shuffle As Nullable(Of Integer)
    Private _active_flag As Nullable(Of Integer)
    Private _add_flag As Nullable(Of Integer)
    Private _ol_client_id As Nullable(Of Integer)
    Private _description As String
    Private _parent_id As Guid
    Private _tax_rate_percent As Nullable(Of Double)
    Private _use_tax_rate_1 As Nullable(Of Integer)
    Private _use_tax_rate_2 As Nullable(Of Integer)
    Private _qblinkid As String
    Private _modify_date As Nullable(Of Date)

#End Region

    ''' <summary>
    ''' Leaves all three Guid fields at their default and every other field empty, so nothing is
    ''' written until properties are assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    Public Property pref_job_code_id() As Guid
        Get
            Return _pref_job_code_id
        End Get
        Set(ByVal value As Guid)
            _pref_job_code_id = value
        End Set
    End Property
    Public Property pref_project_types_id() As Guid
        Get
            Return _pref_project_types_id
        End Get
        Set(ByVal value As Guid)
            _pref_project_types_id = value
        End Set
    End Property
    ''' <summary>
    ''' The getter converts the Nullable field back to Integer, so read it only after assigning it;
    ''' the same holds for the other Integer and Double properties of this class.
    ''' </summary>
    Public Property cap_flag() As Integer
        Get
            Return _cap_flag
        End Get
        Set(ByVal value As Integer)
            _cap_flag = value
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
    Public Property bill_rate() As Double
        Get
            Return _bill_rate
        End Get
        Set(ByVal value As Double)
            _bill_rate = value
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
    Public Property active_flag() As Integer
        Get
            Return _active_flag
        End Get
        Set(ByVal value As Integer)
            _active_flag = value
        End Set
    End Property
    Public Property add_flag() As Integer
        Get
            Return _add_flag
        End Get
        Set(ByVal value As Integer)
            _add_flag = value
        End Set
    End Property
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal value As Guid)
            _parent_id = value
        End Set
    End Property
    Public Property tax_rate_percent() As Double
        Get
            Return _tax_rate_percent
        End Get
        Set(ByVal value As Double)
            _tax_rate_percent = value
        End Set
    End Property
    Public Property use_tax_rate_1() As Integer
        Get
            Return _use_tax_rate_1
        End Get
        Set(ByVal value As Integer)
            _use_tax_rate_1 = value
        End Set
    End Property
    Public Property use_tax_rate_2() As Integer
        Get
            Return _use_tax_rate_2
        End Get
        Set(ByVal value As Integer)
            _use_tax_rate_2 = value
        End Set
    End Property
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property
    Public Property modify_date() As Date
        Get
            Return _modify_date
        End Get
        Set(ByVal value As Date)
            _modify_date = value
        End Set
    End Property
    ''' <summary>
    ''' Resets every field to the unset state that Insert_pref_job_codes and Update_pref_job_codes
    ''' skip.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_job_code_id = Nothing
        _pref_project_types_id = Nothing
        _cap_flag = Nothing
        _sort_order = Nothing
        _bill_rate = Nothing
        _shuffle = Nothing
        _active_flag = Nothing
        _add_flag = Nothing
        _ol_client_id = Nothing
        _description = Nothing
        _parent_id = Nothing
        _tax_rate_percent = Nothing
        _use_tax_rate_1 = Nothing
        _use_tax_rate_2 = Nothing
        _qblinkid = Nothing
        _modify_date = Nothing
    End Sub
    ''' <summary>
    ''' Inserts one pref_job_codes row: the WHERE 1=2 SELECT fetches only the column layout, the
    ''' command builder derives the INSERT from it, and the new row carries only the assigned
    ''' fields. Returns True after Update; failures propagate as exceptions.
    ''' </summary>
    Public Function Insert_pref_job_codes() As Boolean
        'Get existing new record
        _da_pref_job_codes = New SqlDataAdapter("SELECT * FROM pref_job_codes WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_job_codes = New DataSet
        _da_pref_job_codes.Fill(_ds_pref_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_job_codes)
        ' A detached row shaped like Tables(0); it is sent only after Rows.Add below.
        Dim lnewrow As DataRow = _ds_pref_job_codes.Tables(0).NewRow
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' Example: assigning pref_job_code_id, description and sort_order = 3 fills just those
        ' three columns; the two other Guid columns stay as NewRow made them because they still
        ' equal the default Guid.
        If _pref_job_code_id <> blankGUID Then lnewrow.Item("pref_job_code_id") = _pref_job_code_id
        If _pref_project_types_id <> blankGUID Then lnewrow.Item("pref_project_types_id") = _pref_project_types_id
        If _cap_flag IsNot Nothing Then lnewrow.Item("cap_flag") = _cap_flag
        If _sort_order IsNot Nothing Then lnewrow.Item("sort_order") = _sort_order
        If _bill_rate IsNot Nothing Then lnewrow.Item("bill_rate") = _bill_rate
        If _shuffle IsNot Nothing Then lnewrow.Item("shuffle") = _shuffle
        If _active_flag IsNot Nothing Then lnewrow.Item("active_flag") = _active_flag
        If _add_flag IsNot Nothing Then lnewrow.Item("add_flag") = _add_flag
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _description IsNot Nothing Then lnewrow.Item("description") = _description
        If _parent_id <> blankGUID Then lnewrow.Item("parent_id") = _parent_id
        If _tax_rate_percent IsNot Nothing Then lnewrow.Item("tax_rate_percent") = _tax_rate_percent
        If _use_tax_rate_1 IsNot Nothing Then lnewrow.Item("use_tax_rate_1") = _use_tax_rate_1
        If _use_tax_rate_2 IsNot Nothing Then lnewrow.Item("use_tax_rate_2") = _use_tax_rate_2
        If _qblinkid IsNot Nothing Then lnewrow.Item("qblinkid") = _qblinkid
        If _modify_date IsNot Nothing Then lnewrow.Item("modify_date") = _modify_date
        lnewrow.EndEdit()
        ' The Added state this gives the row is what makes Update issue an INSERT.
        _ds_pref_job_codes.Tables(0).Rows.Add(lnewrow)
        _da_pref_job_codes.Update(_ds_pref_job_codes)
        Return True
    End Function
    ''' <summary>
    ''' Loads the row whose pref_job_code_id equals p_id, overwrites only the assigned columns, and
    ''' saves it through the builder-derived UPDATE; returns False without writing when the id is
    ''' not found.
    ''' </summary>
    Public Function Update_pref_job_codes(ByVal p_id As Guid) As Boolean
        'Populate existing record to be updated
        _da_pref_job_codes = New SqlDataAdapter("SELECT * FROM pref_job_codes WHERE pref_job_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_job_codes = New DataSet
        _da_pref_job_codes.Fill(_ds_pref_job_codes)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_job_codes)
        ' Checked before Rows(0) so a missing id returns False instead of failing on the index.
        If _ds_pref_job_codes.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim lnewrow As DataRow = _ds_pref_job_codes.Tables(0).Rows(0)
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' Assigning a pref_job_code_id other than p_id writes that new value into the loaded row's
        ' key column.
        If _pref_job_code_id <> blankGUID Then lnewrow.Item("pref_job_code_id") = _pref_job_code_id
        If _pref_project_types_id <> blankGUID Then lnewrow.Item("pref_project_types_id") = _pref_project_types_id
        If _cap_flag IsNot Nothing Then lnewrow.Item("cap_flag") = _cap_flag
        If _sort_order IsNot Nothing Then lnewrow.Item("sort_order") = _sort_order
        If _bill_rate IsNot Nothing Then lnewrow.Item("bill_rate") = _bill_rate
        If _shuffle IsNot Nothing Then lnewrow.Item("shuffle") = _shuffle
        If _active_flag IsNot Nothing Then lnewrow.Item("active_flag") = _active_flag
        If _add_flag IsNot Nothing Then lnewrow.Item("add_flag") = _add_flag
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _description IsNot Nothing Then lnewrow.Item("description") = _description
        If _parent_id <> blankGUID Then lnewrow.Item("parent_id") = _parent_id
        If _tax_rate_percent IsNot Nothing Then lnewrow.Item("tax_rate_percent") = _tax_rate_percent
        If _use_tax_rate_1 IsNot Nothing Then lnewrow.Item("use_tax_rate_1") = _use_tax_rate_1
        If _use_tax_rate_2 IsNot Nothing Then lnewrow.Item("use_tax_rate_2") = _use_tax_rate_2
        If _qblinkid IsNot Nothing Then lnewrow.Item("qblinkid") = _qblinkid
        If _modify_date IsNot Nothing Then lnewrow.Item("modify_date") = _modify_date
        lnewrow.EndEdit()
        ' When no field was assigned the row is unchanged, nothing is sent, and True is still
        ' returned.
        _da_pref_job_codes.Update(_ds_pref_job_codes)
        Return True
    End Function
    ''' <summary>
    ''' Removes the pref_job_codes row whose id is p_id through SQLNative.ExecuteSql and returns
    ''' that call's result.
    ''' </summary>
    Public Function Delete_pref_job_codes(ByVal p_id As Guid) As Boolean
        Dim lSql As String
        lSql = "DELETE FROM pref_job_codes WHERE pref_job_code_id = '" & p_id.ToString & "';"
        Dim lnative As New SQLNative
        Return lnative.ExecuteSql(lSql, False)
    End Function
End Class
''' <summary>
''' Holds one pref_project_team row and writes it with the same load, copy-assigned-fields, then
''' Update sequence; here pref_project_team_id is the only Guid column.
''' </summary>
Public Class pref_project_team
#Region " Class Member Declarations "
    Private _ds_pref_project_team As DataSet
    Private _da_pref_project_team As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    ''' <summary>
    ''' Compared with the default Guid in the write methods; left at the default, it is not copied
    ''' into the row.
    ''' </summary>
    Private _pref_project_team_id As Guid
    Private _description As String
    Private _ol_client_id As Nullable(Of Integer)
    Private _shuffle As Nullable(Of Integer)
    Private _sort_order As Nullable(Of Integer)
    Private _is_active As Nullable(Of Integer)
    Private _add_to_project As Nullable(Of Integer)

#End Region

    ''' <summary>
    ''' Every field starts unset, so a new object writes nothing until properties are assigned.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
    Public Property pref_project_team_id() As Guid
        Get
            Return _pref_project_team_id
        End Get
        Set(ByVal value As Guid)
            _pref_project_team_id = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    ''' <summary>
    ''' The Integer setter always stores a value in the Nullable field, and the getter converts it
    ''' back, so read only after assigning; is_active and add_to_project work the same way.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Integer)
            _ol_client_id = value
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
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property is_active() As Integer
        Get
            Return _is_active
        End Get
        Set(ByVal value As Integer)
            _is_active = value
        End Set
    End Property
    Public Property add_to_project() As Integer
        Get
            Return _add_to_project
        End Get
        Set(ByVal value As Integer)
            _add_to_project = value
        End Set
    End Property
    ''' <summary>
    ''' Restores the unset state that the write methods of this class test for: the default Guid and
    ''' Nullables or Strings with no value.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_project_team_id = Nothing
        _description = Nothing
        _ol_client_id = Nothing
        _shuffle = Nothing
        _sort_order = Nothing
        _is_active = Nothing
        _add_to_project = Nothing
    End Sub
    ''' <summary>
    ''' Inserts one pref_project_team row: the empty WHERE 1=2 result gives the column layout, the
    ''' command builder derives the INSERT, and only assigned fields are filled. Needs the session's
    ''' "cnGlobal" connection; returns True after Update, and errors propagate as exceptions.
    ''' </summary>
    Public Function Insert_pref_project_team() As Boolean
        'Get existing new record
        _da_pref_project_team = New SqlDataAdapter("SELECT * FROM pref_project_team WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team = New DataSet
        _da_pref_project_team.Fill(_ds_pref_project_team)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team)
        ' NewRow creates the row without adding it; until Rows.Add below it is not part of the
        ' table and Update ignores it.
        Dim lnewrow As DataRow = _ds_pref_project_team.Tables(0).NewRow
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' Example: with only description and is_active = 1 assigned, the row gets those two
        ' columns and pref_project_team_id stays as NewRow left it.
        If _pref_project_team_id <> blankGUID Then lnewrow.Item("pref_project_team_id") = _pref_project_team_id
        If _description IsNot Nothing Then lnewrow.Item("description") = _description
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _shuffle IsNot Nothing Then lnewrow.Item("shuffle") = _shuffle
        If _sort_order IsNot Nothing Then lnewrow.Item("sort_order") = _sort_order
        If _is_active IsNot Nothing Then lnewrow.Item("is_active") = _is_active
        If _add_to_project IsNot Nothing Then lnewrow.Item("add_to_project") = _add_to_project
        lnewrow.EndEdit()
        ' Rows.Add marks the row Added, so the adapter's Update sends it as an INSERT.
        _ds_pref_project_team.Tables(0).Rows.Add(lnewrow)
        _da_pref_project_team.Update(_ds_pref_project_team)
        Return True
    End Function
    ''' <summary>
    ''' Loads the row whose pref_project_team_id equals p_id, applies the assigned fields, and saves
    ''' through the builder-derived UPDATE; returns False with no write when nothing matches.
    ''' </summary>
    Public Function Update_pref_project_team(ByVal p_id As Guid) As Boolean
        'Populate existing record to be updated
        _da_pref_project_team = New SqlDataAdapter("SELECT * FROM pref_project_team WHERE pref_project_team_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_pref_project_team = New DataSet
        _da_pref_project_team.Fill(_ds_pref_project_team)
        _cmdBuilder = New SqlCommandBuilder(_da_pref_project_team)
        ' An unknown id leaves the table empty; returning here keeps Rows(0) below in range.
        If _ds_pref_project_team.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim lnewrow As DataRow = _ds_pref_project_team.Tables(0).Rows(0)
        Dim blankGUID As Guid
        lnewrow.BeginEdit()
        ' A pref_project_team_id different from p_id is written over the loaded row's key column.
        If _pref_project_team_id <> blankGUID Then lnewrow.Item("pref_project_team_id") = _pref_project_team_id
        If _description IsNot Nothing Then lnewrow.Item("description") = _description
        If _ol_client_id IsNot Nothing Then lnewrow.Item("ol_client_id") = _ol_client_id
        If _shuffle IsNot Nothing Then lnewrow.Item("shuffle") = _shuffle
        If _sort_order IsNot Nothing Then lnewrow.Item("sort_order") = _sort_order
        If _is_active IsNot Nothing Then lnewrow.Item("is_active") = _is_active
        If _add_to_project IsNot Nothing Then lnewrow.Item("add_to_project") = _add_to_project
        lnewrow.EndEdit()
        ' With no assigned fields the row stays Unchanged, Update sends no command, and the method
        ' returns True anyway.
        _da_pref_project_team.Update(_ds_pref_project_team)
        Return True
    End Function
    ''' <summary>
    ''' Deletes the pref_project_team row whose id is p_id through SQLNative.ExecuteSql and returns
    ''' that call's result; the instance's fields play no part.
    ''' </summary>
    Public Function Delete_pref_project_team(ByVal p_id As Guid) As Boolean
        Dim lSql As String
        lSql = "DELETE FROM pref_project_team WHERE pref_project_team_id = '" & p_id.ToString & "';"
        Dim lnative As New SQLNative
        Return lnative.ExecuteSql(lSql, False)
    End Function
End Class
