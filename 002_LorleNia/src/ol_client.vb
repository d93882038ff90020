' Holds one ol_client row as a plain object and writes it to the ol_client table through a
' DataSet, a SqlDataAdapter and a SqlCommandBuilder over the session connection cnGlobal. A caller
' creates an instance, sets only the properties it wants stored, and then calls Insert_ol_Client
' or Update_ol_Client. Each of those loads the table schema or the matching row, copies every
' field that is not Nothing into the DataRow, and lets the adapter write the change. Fields left
' at Nothing are not copied, so Update leaves those columns as they are. Delete_ol_Client removes
' a row by id through SQLNative instead of the adapter.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
#Region "ol_client"

Public Class ol_client

    ''' <summary>
    ''' These three are rebuilt by each Insert or Update call, so they hold only the last
    ''' operation's data and commands.
    ''' </summary>
    Private _ds_ol_Client As DataSet
    Private _da_ol_Client As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' Each column field starts as Nothing, which Insert and Update read as "not set" and skip.
    ''' Value-type fields such as _ol_client_id are Nullable so that they can hold that state too.
    ''' </summary>
    Private _phone As String
    Private _state As String
    Private _city As String
    Private _company_name As String
    Private _license As String
    Private _address1 As String
    Private _zip As String
    ''' <summary>
    ''' _id is a plain Guid, unlike the Nullable value fields, so it can never hold Nothing itself.
    ''' </summary>
    Private _id As Guid
    Private _address2 As String
    Private _email As String
    Private _ol_client_id As Nullable(Of Integer)
    Private _fax As String
    Private _url As String
    ''' <summary>
    ''' The Byte() fields carry raw binary column content; any non-Nothing array, even an empty one,
    ''' is written.
    ''' </summary>
    Private _home_logo As Byte()
    Private _country As String
    Private _license_count As Nullable(Of Integer)
    Private _report_header As Byte()
    Private _report_footer As Byte()
    Private _invoice_header As Byte()
    Private _invoice_footer As Byte()
    Private _calcs_run_after_data_load As Nullable(Of Integer)
    Private _eff_control_hrs As Nullable(Of Integer)
    Private _eff_threshold As Nullable(Of Double)
    Private _eff_emp_avg_last_wk As Nullable(Of Double)
    Private _eff_emp_avg_last_yr As Nullable(Of Double)
    Private _update_version_run As Nullable(Of Integer)
    Private _eo_version As Nullable(Of Integer)
    Private _vl_cache As String
    Private _major_version As Nullable(Of Integer)
    Private _minor_version As Nullable(Of Integer)
    Private _backup_daily_hour As Nullable(Of Integer)
    Private _backup_flag_active As Nullable(Of Integer)
    Private _backup_hourly_end_hour As Nullable(Of Integer)
    Private _backup_hourly_frequency As Nullable(Of Integer)
    Private _backup_hourly_start_hour As Nullable(Of Integer)
    Private _backup_hourly_weekdays As String
    Private _backup_path As String
    Private _backup_server As String
    Private _backup_type As Nullable(Of Integer)
    Private _flag_secure_login As Nullable(Of Integer)
    Private _ParamList As ArrayList
    ''' <summary>
    ''' This "" initializer is overwritten by the constructor, so an unset productcode is skipped
    ''' like the other fields instead of storing an empty string.
    ''' </summary>
    Private _productcode As String = ""
#Region "Constructors"
    'Constructor
    Public Sub New()
        ' Runs after the field initializers, so it is the step that resets _productcode to
        ' Nothing; the other fields already default to Nothing.
        fpSetVariableToNothing()
    End Sub
#End Region

#Region "Private Methods"
    'Set global variables to nothing for when new instance is created.
    Private Sub fpSetVariableToNothing()
        ' Only the column fields are reset; the DataSet, adapter, builder and ParamList are left
        ' as they are.
        _phone = Nothing
        _state = Nothing
        _city = Nothing
        _company_name = Nothing
        _license = Nothing
        _address1 = Nothing
        _zip = Nothing
        ' Assigning Nothing to a Guid stores its default value, which is the value the <> Nothing
        ' checks in Insert and Update skip.
        _id = Nothing
        _address2 = Nothing
        _email = Nothing
        _ol_client_id = Nothing
        _fax = Nothing
        _url = Nothing
        _home_logo = Nothing
        _country = Nothing
        _license_count = Nothing
        _report_header = Nothing
        _report_footer = Nothing
        _invoice_header = Nothing
        _invoice_footer = Nothing
        _calcs_run_after_data_load = Nothing
        _eff_control_hrs = Nothing
        _eff_threshold = Nothing
        _eff_emp_avg_last_wk = Nothing
        _eff_emp_avg_last_yr = Nothing
        _update_version_run = Nothing
        _eo_version = Nothing
        _vl_cache = Nothing
        _major_version = Nothing
        _minor_version = Nothing
        _backup_daily_hour = Nothing
        _backup_flag_active = Nothing
        _backup_hourly_end_hour = Nothing
        _backup_hourly_frequency = Nothing
        _backup_hourly_start_hour = Nothing
        _backup_hourly_weekdays = Nothing
        _backup_path = Nothing
        _backup_server = Nothing
        _backup_type = Nothing
        _flag_secure_login = Nothing
        _productcode = Nothing
    End Sub
#End Region
    'holds the list of properties that have been set
    Public Property ParamList() As ArrayList
        Get
            ' Only Update_ol_Client reads this list, and only to look for the string
            ' "eff_control_hrs". No setter in this class adds to it, so a caller must fill it
            ' itself.
            Return _ParamList
        End Get
        Set(ByVal Value As ArrayList)
            _ParamList = Value
        End Set
    End Property
#Region "Column Names as properties"
    ''' <summary>
    ''' Each String property stores its value as given. Setting Nothing makes Insert and Update skip
    ''' the column, while an empty string is written as an empty value.
    ''' </summary>
    Public Property phone() As String
        Get
            Return _phone
        End Get
        Set(ByVal Value As String)
            _phone = Value
        End Set
    End Property
    Public Property state() As String
        Get
            Return _state
        End Get
        Set(ByVal Value As String)
            _state = Value
        End Set
    End Property
    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property
    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal Value As String)
            _company_name = Value
        End Set
    End Property
    Public Property license() As String
        Get
            Return _license
        End Get
        Set(ByVal Value As String)
            _license = Value
        End Set
    End Property
    Public Property address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal Value As String)
            _address1 = Value
        End Set
    End Property
    Public Property zip() As String
        Get
            Return _zip
        End Get
        Set(ByVal Value As String)
            _zip = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting id also makes Update_ol_Client write it into the id column of the row it fetched by
    ''' p_id, so a different id here changes that row's id column to the new value.
    ''' </summary>
    Public Property id() As Guid
        Get
            Return _id
        End Get
        Set(ByVal Value As Guid)
            _id = Value
        End Set
    End Property
    Public Property address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal Value As String)
            _address2 = Value
        End Set
    End Property
    Public Property email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Integer while the field is Nullable(Of Integer). Any assignment, including
    ''' 0, gives the field a value, so the column is written. Reading before any assignment fails,
    ''' because the Nullable has no value to convert.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    Public Property fax() As String
        Get
            Return _fax
        End Get
        Set(ByVal Value As String)
            _fax = Value
        End Set
    End Property
    Public Property url() As String
        Get
            Return _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property
    Public Property home_logo() As Byte()
        Get
            Return _home_logo
        End Get
        Set(ByVal Value As Byte())
            _home_logo = Value
        End Set
    End Property
    Public Property country() As String
        Get
            Return _country
        End Get
        Set(ByVal Value As String)
            _country = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern: once assigned, this property offers no way back to Nothing, so the column is
    ''' written on every later Insert or Update of this instance.
    ''' </summary>
    Public Property license_count() As Integer
        Get
            Return _license_count
        End Get
        Set(ByVal Value As Integer)
            _license_count = Value
        End Set
    End Property
    Public Property report_header() As Byte()
        Get
            Return _report_header
        End Get
        Set(ByVal Value As Byte())
            _report_header = Value
        End Set
    End Property
    Public Property report_footer() As Byte()
        Get
            Return _report_footer
        End Get
        Set(ByVal Value As Byte())
            _report_footer = Value
        End Set
    End Property
    Public Property invoice_header() As Byte()
        Get
            Return _invoice_header
        End Get
        Set(ByVal Value As Byte())
            _invoice_header = Value
        End Set
    End Property
    Public Property invoice_footer() As Byte()
        Get
            Return _invoice_footer
        End Get
        Set(ByVal Value As Byte())
            _invoice_footer = Value
        End Set
    End Property
    Public Property calcs_run_after_data_load() As Integer
        Get
            Return _calcs_run_after_data_load
        End Get
        Set(ByVal Value As Integer)
            _calcs_run_after_data_load = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other columns, Update_ol_Client can also clear this one to NULL through
    ''' ParamList; see the check there.
    ''' </summary>
    Public Property eff_control_hrs() As Integer
        Get
            Return _eff_control_hrs
        End Get
        Set(ByVal Value As Integer)
            _eff_control_hrs = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Nullable pattern as the Integer properties, applied to Double; assigning 0.0 still
    ''' counts as set.
    ''' </summary>
    Public Property eff_threshold() As Double
        Get
            Return _eff_threshold
        End Get
        Set(ByVal Value As Double)
            _eff_threshold = Value
        End Set
    End Property
    Public Property eff_emp_avg_last_wk() As Double
        Get
            Return _eff_emp_avg_last_wk
        End Get
        Set(ByVal Value As Double)
            _eff_emp_avg_last_wk = Value
        End Set
    End Property
    Public Property eff_emp_avg_last_yr() As Double
        Get
            Return _eff_emp_avg_last_yr
        End Get
        Set(ByVal Value As Double)
            _eff_emp_avg_last_yr = Value
        End Set
    End Property
    Public Property update_version_run() As Integer
        Get
            Return _update_version_run
        End Get
        Set(ByVal Value As Integer)
            _update_version_run = Value
        End Set
    End Property
    Public Property eo_version() As Integer
        Get
            Return _eo_version
        End Get
        Set(ByVal Value As Integer)
            _eo_version = Value
        End Set
    End Property
    Public Property vl_cache() As String
        Get
            Return _vl_cache
        End Get
        Set(ByVal Value As String)
            _vl_cache = Value
        End Set
    End Property
    Public Property major_version() As Integer
        Get
            Return _major_version
        End Get
        Set(ByVal Value As Integer)
            _major_version = Value
        End Set
    End Property
    Public Property minor_version() As Integer
        Get
            Return _minor_version
        End Get
        Set(ByVal Value As Integer)
            _minor_version = Value
        End Set
    End Property
    Public Property backup_daily_hour() As Integer
        Get
            Return _backup_daily_hour
        End Get
        Set(ByVal Value As Integer)
            _backup_daily_hour = Value
        End Set
    End Property
    Public Property backup_flag_active() As Integer
        Get
            Return _backup_flag_active
        End Get
        Set(ByVal Value As Integer)
            _backup_flag_active = Value
        End Set
    End Property
    Public Property backup_hourly_end_hour() As Integer
        Get
            Return _backup_hourly_end_hour
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_end_hour = Value
        End Set
    End Property
    Public Property backup_hourly_frequency() As Integer
        Get
            Return _backup_hourly_frequency
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_frequency = Value
        End Set
    End Property
    Public Property backup_hourly_start_hour() As Integer
        Get
            Return _backup_hourly_start_hour
        End Get
        Set(ByVal Value As Integer)
            _backup_hourly_start_hour = Value
        End Set
    End Property
    Public Property backup_hourly_weekdays() As String
        Get
            Return _backup_hourly_weekdays
        End Get
        Set(ByVal Value As String)
            _backup_hourly_weekdays = Value
        End Set
    End Property
    Public Property backup_path() As String
        Get
            Return _backup_path
        End Get
        Set(ByVal Value As String)
            _backup_path = Value
        End Set
    End Property
    Public Property backup_server() As String
        Get
            Return _backup_server
        End Get
        Set(ByVal Value As String)
            _backup_server = Value
        End Set
    End Property
    Public Property backup_type() As Integer
        Get
            Return _backup_type
        End Get
        Set(ByVal Value As Integer)
            _backup_type = Value
        End Set
    End Property
    Public Property flag_secure_login() As Integer
        Get
            Return _flag_secure_login
        End Get
        Set(ByVal Value As Integer)
            _flag_secure_login = Value
        End Set
    End Property
    ''' <summary>
    ''' Because the constructor leaves _productcode at Nothing, reading this before setting it
    ''' returns Nothing, not "".
    ''' </summary>
    Public Property productcode() As String
        Get
            Return _productcode
        End Get
        Set(ByVal Value As String)
            _productcode = Value
        End Set
    End Property
#End Region
#Region "Insert"
    ''' <summary>
    ''' Adds one new ol_client row from the set fields and returns True once the adapter has written
    ''' it. An exception from Fill or Update propagates, so False is never returned.
    ''' </summary>
    Public Function Insert_ol_Client() As Boolean

        ' The WHERE 1=2 filter matches no row, so Fill brings back only the column schema. That
        ' gives NewRow the ol_client columns and gives the command builder the SELECT it derives
        ' the INSERT from. Session must hold a SqlConnection under cnGlobal; Fill opens it if it
        ' is closed and closes it again afterwards.
        _da_ol_Client = New SqlDataAdapter("SELECT * FROM ol_client WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_ol_Client = New DataSet
        _da_ol_Client.Fill(_ds_ol_Client)
        ' The builder attaches itself to the adapter and supplies its insert, update and delete
        ' commands when Update runs, so it must exist before _da_ol_Client.Update is called.
        _cmdBuilder = New SqlCommandBuilder(_da_ol_Client)
        'Create a new row for insert
        Dim drOlClient As DataRow = _ds_ol_Client.Tables(0).NewRow
        ' BeginEdit and EndEdit bracket the column writes, so the row's values are committed
        ' together before the row joins the table.
        drOlClient.BeginEdit()

        ' Each field is copied only when it is not Nothing, so an unset property leaves its column
        ' unassigned in the new row. The same rule repeats for every column below.
        If Not _phone Is Nothing Then drOlClient("phone") = _phone
        If Not _state Is Nothing Then drOlClient("state") = _state
        If Not _city Is Nothing Then drOlClient("city") = _city
        If Not _company_name Is Nothing Then drOlClient("company_name") = _company_name
        If Not _license Is Nothing Then drOlClient("license") = _license
        If Not _address1 Is Nothing Then drOlClient("address1") = _address1
        If Not _zip Is Nothing Then drOlClient("zip") = _zip
        ' A Guid cannot be Nothing, so <> Nothing compares against the Guid default, and id is
        ' copied only after a caller has assigned a different Guid.
        If _id <> Nothing Then drOlClient("id") = _id
        If Not _address2 Is Nothing Then drOlClient("address2") = _address2
        If Not _email Is Nothing Then drOlClient("email") = _email
        ' A set Nullable passes through the DataRow's Object indexer as its underlying value, so
        ' the column receives a plain Integer.
        If Not _ol_client_id Is Nothing Then drOlClient("ol_client_id") = _ol_client_id
        If Not _fax Is Nothing Then drOlClient("fax") = _fax
        If Not _url Is Nothing Then drOlClient("url") = _url
        If Not _home_logo Is Nothing Then drOlClient("home_logo") = _home_logo
        If Not _country Is Nothing Then drOlClient("country") = _country
        If Not _license_count Is Nothing Then drOlClient("license_count") = _license_count
        If Not _report_header Is Nothing Then drOlClient("report_header") = _report_header
        If Not _report_footer Is Nothing Then drOlClient("report_footer") = _report_footer
        If Not _invoice_header Is Nothing Then drOlClient("invoice_header") = _invoice_header
        If Not _invoice_footer Is Nothing Then drOlClient("invoice_footer") = _invoice_footer
        If Not _calcs_run_after_data_load Is Nothing Then drOlClient("calcs_run_after_data_load") = _calcs_run_after_data_load
        If Not _eff_control_hrs Is Nothing Then drOlClient("eff_control_hrs") = _eff_control_hrs
        If Not _eff_threshold Is Nothing Then drOlClient("eff_threshold") = _eff_threshold
        If Not _eff_emp_avg_last_wk Is Nothing Then drOlClient("eff_emp_avg_last_wk") = _eff_emp_avg_last_wk
        If Not _eff_emp_avg_last_yr Is Nothing Then drOlClient("eff_emp_avg_last_yr") = _eff_emp_avg_last_yr
        If Not _update_version_run Is Nothing Then drOlClient("update_version_run") = _update_version_run
        If Not _eo_version Is Nothing Then drOlClient("eo_version") = _eo_version
        If Not _vl_cache Is Nothing Then drOlClient("vl_cache") = _vl_cache
        If Not _major_version Is Nothing Then drOlClient("major_version") = _major_version
        If Not _minor_version Is Nothing Then drOlClient("minor_version") = _minor_version
        If Not _backup_daily_hour Is Nothing Then drOlClient("backup_daily_hour") = _backup_daily_hour
        If Not _backup_flag_active Is Nothing Then drOlClient("backup_flag_active") = _backup_flag_active
        If Not _backup_hourly_end_hour Is Nothing Then drOlClient("backup_hourly_end_hour") = _backup_hourly_end_hour
        If Not _backup_hourly_frequency Is Nothing Then drOlClient("backup_hourly_frequency") = _backup_hourly_frequency
        If Not _backup_hourly_start_hour Is Nothing Then drOlClient("backup_hourly_start_hour") = _backup_hourly_start_hour
        If Not _backup_hourly_weekdays Is Nothing Then drOlClient("backup_hourly_weekdays") = _backup_hourly_weekdays
        If Not _backup_path Is Nothing Then drOlClient("backup_path") = _backup_path
        If Not _backup_server Is Nothing Then drOlClient("backup_server") = _backup_server
        If Not _backup_type Is Nothing Then drOlClient("backup_type") = _backup_type
        If Not _flag_secure_login Is Nothing Then drOlClient("flag_secure_login") = _flag_secure_login
        If Not _productcode Is Nothing Then drOlClient("productcode") = _productcode
        drOlClient.EndEdit()
        ' Rows.Add marks the row as Added, which is what makes the following Update issue an
        ' INSERT for it.
        _ds_ol_Client.Tables(0).Rows.Add(drOlClient)
        ' Update runs the builder's INSERT over the cnGlobal connection; a constraint or type
        ' error surfaces here as an exception.
        _da_ol_Client.Update(_ds_ol_Client)

        Return True
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Loads the row whose id equals p_id, overwrites the columns whose fields are set, and writes
    ''' it back. Returns False when no row matches and True after the write.
    ''' </summary>
    Public Function Update_ol_Client(ByVal p_id As Guid) As Boolean
        ' The filter uses p_id.ToString(), the hyphenated Guid text. SELECT * must return the
        ' table's key column for the builder to be able to produce an UPDATE.
        _da_ol_Client = New SqlDataAdapter("SELECT * FROM ol_client WHERE id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_ol_Client = New DataSet
        _da_ol_Client.Fill(_ds_ol_Client)
        _cmdBuilder = New SqlCommandBuilder(_da_ol_Client)

        ' An unknown id returns False before any write, so callers can tell a missing row from a
        ' completed update.
        If _ds_ol_Client.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            ' Only the first matching row is edited; Rows(0) always exists here because the count
            ' check above ran first.
            Dim drOlClient As DataRow = _ds_ol_Client.Tables(0).Rows(0)
            drOlClient.BeginEdit()
            ' As in Insert, only fields that are not Nothing overwrite columns. Every other column
            ' keeps the value just read from the database.
            If Not _phone Is Nothing Then drOlClient("phone") = _phone
            If Not _state Is Nothing Then drOlClient("state") = _state
            If Not _city Is Nothing Then drOlClient("city") = _city
            If Not _company_name Is Nothing Then drOlClient("company_name") = _company_name
            If Not _license Is Nothing Then drOlClient("license") = _license
            If Not _address1 Is Nothing Then drOlClient("address1") = _address1
            If Not _zip Is Nothing Then drOlClient("zip") = _zip
            If _id <> Nothing Then drOlClient("id") = _id
            If Not _address2 Is Nothing Then drOlClient("address2") = _address2
            If Not _email Is Nothing Then drOlClient("email") = _email
            If Not _ol_client_id Is Nothing Then drOlClient("ol_client_id") = _ol_client_id
            If Not _fax Is Nothing Then drOlClient("fax") = _fax
            If Not _url Is Nothing Then drOlClient("url") = _url
            If Not _home_logo Is Nothing Then drOlClient("home_logo") = _home_logo
            If Not _country Is Nothing Then drOlClient("country") = _country
            If Not _license_count Is Nothing Then drOlClient("license_count") = _license_count
            If Not _report_header Is Nothing Then drOlClient("report_header") = _report_header
            If Not _report_footer Is Nothing Then drOlClient("report_footer") = _report_footer
            If Not _invoice_header Is Nothing Then drOlClient("invoice_header") = _invoice_header
            If Not _invoice_footer Is Nothing Then drOlClient("invoice_footer") = _invoice_footer
            If Not _calcs_run_after_data_load Is Nothing Then drOlClient("calcs_run_after_data_load") = _calcs_run_after_data_load
            ' eff_control_hrs alone can be cleared: when the field is unset but ParamList contains
            ' "eff_control_hrs", the column gets DBNull.Value. For example, ParamList =
            ' {"eff_control_hrs"} with the property never assigned gives NULL. The property set to
            ' 8 gives 8 whatever ParamList holds, and neither case leaves the column unchanged.
            ' IIf evaluates both branches, which is harmless here because both are plain values.
            If (Not _eff_control_hrs Is Nothing) Or (Not ParamList Is Nothing AndAlso ParamList.Contains("eff_control_hrs")) Then drOlClient("eff_control_hrs") = IIf(_eff_control_hrs Is Nothing, DBNull.Value, _eff_control_hrs)
            If Not _eff_threshold Is Nothing Then drOlClient("eff_threshold") = _eff_threshold
            If Not _eff_emp_avg_last_wk Is Nothing Then drOlClient("eff_emp_avg_last_wk") = _eff_emp_avg_last_wk
            If Not _eff_emp_avg_last_yr Is Nothing Then drOlClient("eff_emp_avg_last_yr") = _eff_emp_avg_last_yr
            If Not _update_version_run Is Nothing Then drOlClient("update_version_run") = _update_version_run
            If Not _eo_version Is Nothing Then drOlClient("eo_version") = _eo_version
            If Not _vl_cache Is Nothing Then drOlClient("vl_cache") = _vl_cache
            If Not _major_version Is Nothing Then drOlClient("major_version") = _major_version
            If Not _minor_version Is Nothing Then drOlClient("minor_version") = _minor_version
            If Not _backup_daily_hour Is Nothing Then drOlClient("backup_daily_hour") = _backup_daily_hour
            If Not _backup_flag_active Is Nothing Then drOlClient("backup_flag_active") = _backup_flag_active
            If Not _backup_hourly_end_hour Is Nothing Then drOlClient("backup_hourly_end_hour") = _backup_hourly_end_hour
            If Not _backup_hourly_frequency Is Nothing Then drOlClient("backup_hourly_frequency") = _backup_hourly_frequency
            If Not _backup_hourly_start_hour Is Nothing Then drOlClient("backup_hourly_start_hour") = _backup_hourly_start_hour
            If Not _backup_hourly_weekdays Is Nothing Then drOlClient("backup_hourly_weekdays") = _backup_hourly_weekdays
            If Not _backup_path Is Nothing Then drOlClient("backup_path") = _backup_path
            If Not _backup_server Is Nothing Then drOlClient("backup_server") = _backup_server
            If Not _backup_type Is Nothing Then drOlClient("backup_type") = _backup_type
            If Not _flag_secure_login Is Nothing Then drOlClient("flag_secure_login") = _flag_secure_login
            If Not _productcode Is Nothing Then drOlClient("productcode") = _productcode
            drOlClient.EndEdit()
            ' Only the one edited row is in the DataSet, so Update sends at most one UPDATE. If no
            ' field was set, the row stays Unchanged and nothing is sent, yet True is still
            ' returned.
            _da_ol_Client.Update(_ds_ol_Client)

            Return True
        End If

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes rows whose id equals p_id through SQLNative rather than the adapter and returns the
    ''' Boolean that its ExecuteSql gives back. The fields of this instance play no part.
    ''' </summary>
    Public Function Delete_ol_Client(ByVal p_id As Guid) As Boolean
        Dim strSql As String
        Dim db As SQLNative
        strSql = "DELETE FROM ol_client WHERE id = '" & p_id.ToString() & "';"
        db = New SQLNative
        Return db.ExecuteSql(strSql, False)

    End Function
#End Region

End Class
#End Region
