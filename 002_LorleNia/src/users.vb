' Maps one row of user_table onto an object: callers fill fields through the properties, then
' write them with Insert_users or Update_users, while Delete_users flags a row as deleted and
' gf_GetUserDetail reads a row back as a DataTable. Insert and Update both fill a DataSet through
' a SqlDataAdapter on the connection kept in the web session under "cnGlobal". A SqlCommandBuilder
' then supplies the write command, only the fields that have been set are copied into the row, and
' the adapter's Update sends the change. A field counts as set when a string or nullable field is
' not Nothing, or when a plain Guid field differs from its default, so a caller assigns just the
' columns it wants written. Values stay on the instance after a write, so a later Insert or Update
' sends them again unless they are overwritten. Delete_users and gf_GetUserDetail ignore the
' instance fields and go through the SQLNative helper instead of the session connection.
Option Strict Off

Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Text.regularexpressions
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Each instance holds one user's pending column values in the private fields at the end of the
''' class, plus the adapter objects from the latest Insert_users or Update_users call.
''' </summary>
Public Class users

   ''' <summary>
   ''' Replaced on every Insert_users or Update_users call, so it only holds the single table that
   ''' call filled.
   ''' </summary>
   Private _ds_users As System.Data.DataSet
   ''' <summary>
   ''' Its SELECT text is what the command builder reads to produce the INSERT or UPDATE, so the
   ''' SELECT must name user_table and return its columns.
   ''' </summary>
   Private _da_users As System.Data.SqlClient.SqlDataAdapter
   ''' <summary>
   ''' Creating the builder on _da_users is what gives the adapter its generated write commands;
   ''' without it, _da_users.Update has no command for an added or changed row and throws.
   ''' </summary>
   Private _cmdBuilder As System.Data.SqlClient.SqlCommandBuilder

   ''' <summary>
   ''' Starts with every field in its unset state, so nothing is written to a column until its
   ''' property has been assigned.
   ''' </summary>
   Public Sub New()
      fpSetVariableToNothing()
   End Sub

#Region "Constructors and Destructor"

#End Region

#Region "Public Properties"


   ''' <summary>
   ''' When set, Insert_users and Update_users write this value into the user_id column;
   ''' Update_users still finds its row by its p_id argument, not by this property.
   ''' </summary>
   Public Property user_id() As Guid
      Get
         Return _user_id
      End Get
      Set(ByVal Value As Guid)
         _user_id = Value
      End Set
   End Property

   Public Property user_logon() As String
      Get
         Return _user_logon
      End Get
      Set(ByVal Value As String)
         _user_logon = Value
      End Set
   End Property

   Public Property initials() As String
      Get
         Return _initials
      End Get
      Set(ByVal Value As String)
         _initials = Value
      End Set
   End Property

   Public Property contact_id() As Guid
      Get
         Return _contact_id
      End Get
      Set(ByVal Value As Guid)
         _contact_id = Value
      End Set
   End Property

   ''' <summary>
   ''' Getters backed by a nullable field, like this one, return 0 when the field was never
   ''' assigned, so reading cannot tell unset from a stored 0; the write methods test the field
   ''' itself instead.
   ''' </summary>
   Public Property is_active() As Integer
      Get
         Return _is_active.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _is_active = Value
      End Set
   End Property

   Public Property comments() As String
      Get
         Return _comments
      End Get
      Set(ByVal Value As String)
         _comments = Value
      End Set
   End Property

   ''' <summary>
   ''' Copied into the user_password column exactly as assigned; nothing in this class transforms
   ''' the text.
   ''' </summary>
   Public Property user_password() As String
      Get
         Return _user_password
      End Get
      Set(ByVal Value As String)
         _user_password = Value
      End Set
   End Property

   Public Property calendar_set_assigned() As Integer
      Get
         Return _calendar_set_assigned.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _calendar_set_assigned = Value
      End Set
   End Property

   ''' <summary>
   ''' An unset date reads back as the default Date value, while Insert_users and Update_users leave
   ''' the column alone until a value is assigned.
   ''' </summary>
   Public Property create_date() As Date
      Get
         Return _create_date.GetValueOrDefault()
      End Get
      Set(ByVal Value As Date)
         _create_date = Value
      End Set
   End Property

   Public Property modify_date() As Date
      Get
         Return _modify_date.GetValueOrDefault()
      End Get
      Set(ByVal Value As Date)
         _modify_date = Value
      End Set
   End Property

   Public Property calendar_view() As String
      Get
         Return _calendar_view
      End Get
      Set(ByVal Value As String)
         _calendar_view = Value
      End Set
   End Property

   Public Property custom_security_options() As Integer
      Get
         Return _custom_security_options.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _custom_security_options = Value
      End Set
   End Property

   Public Property help_web_option() As String
      Get
         Return _help_web_option
      End Get
      Set(ByVal Value As String)
         _help_web_option = Value
      End Set
   End Property

   Public Property nSlip() As String
      Get
         Return _nSlip
      End Get
      Set(ByVal Value As String)
         _nSlip = Value
      End Set
   End Property

   Public Property principal_flag() As Integer
      Get
         Return _principal_flag.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _principal_flag = Value
      End Set
   End Property

   Public Property privilege() As String
      Get
         Return _privilege
      End Get
      Set(ByVal Value As String)
         _privilege = Value
      End Set
   End Property

   Public Property project_default() As String
      Get
         Return _project_default
      End Get
      Set(ByVal Value As String)
         _project_default = Value
      End Set
   End Property

   Public Property simple_help_flag() As Integer
      Get
         Return _simple_help_flag.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _simple_help_flag = Value
      End Set
   End Property

   Public Property skype_default_option() As Integer
      Get
         Return _skype_default_option.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _skype_default_option = Value
      End Set
   End Property

   Public Property slip_date_default() As String
      Get
         Return _slip_date_default
      End Get
      Set(ByVal Value As String)
         _slip_date_default = Value
      End Set
   End Property

   Public Property slip_employee_default() As String
      Get
         Return _slip_employee_default
      End Get
      Set(ByVal Value As String)
         _slip_employee_default = Value
      End Set
   End Property

   Public Property status() As String
      Get
         Return _status
      End Get
      Set(ByVal Value As String)
         _status = Value
      End Set
   End Property

   Public Property time_slip_type_default() As String
      Get
         Return _time_slip_type_default
      End Get
      Set(ByVal Value As String)
         _time_slip_type_default = Value
      End Set
   End Property

   ''' <summary>
   ''' Backed by a Guid? unlike the other Guid properties, so assigning any value, the default Guid
   ''' included, marks it as set and the write methods will send it; the getter returns the default
   ''' Guid when unset.
   ''' </summary>
   Public Property web_map_url_id() As Guid
      Get
         Return _web_map_url_id.GetValueOrDefault()
      End Get
      Set(ByVal Value As Guid)
         _web_map_url_id = Value
      End Set
   End Property

   ''' <summary>
   ''' Backed by a plain Guid, so assigning the default value is the same as never assigning it: the
   ''' write methods skip the column in both cases.
   ''' </summary>
   Public Property security_group_id() As Guid
      Get
         Return _security_group_id
      End Get
      Set(ByVal Value As Guid)
         _security_group_id = Value
      End Set
   End Property

   Public Property color() As String
      Get
         Return _color
      End Get
      Set(ByVal Value As String)
         _color = Value
      End Set
   End Property

   Public Property ol_client_id() As Integer
      Get
         Return _ol_client_id.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _ol_client_id = Value
      End Set
   End Property

   Public Property clc_user_name() As String
      Get
         Return _clc_user_name
      End Get
      Set(ByVal Value As String)
         _clc_user_name = Value
      End Set
   End Property

   Public Property modified_by_id() As Guid
      Get
         Return _modified_by_id
      End Get
      Set(ByVal Value As Guid)
         _modified_by_id = Value
      End Set
   End Property

   Public Property created_by_id() As Guid
      Get
         Return _created_by_id
      End Get
      Set(ByVal Value As Guid)
         _created_by_id = Value
      End Set
   End Property

   Public Property is_deleted() As Integer
      Get
         Return _is_deleted.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _is_deleted = Value
      End Set
   End Property

   Public Property user_sync_options_id() As Guid
      Get
         Return _user_sync_options_id
      End Get
      Set(ByVal Value As Guid)
         _user_sync_options_id = Value
      End Set
   End Property

   Public Property user_hr_id() As Guid
      Get
         Return _user_hr_id
      End Get
      Set(ByVal Value As Guid)
         _user_hr_id = Value
      End Set
   End Property

   Public Property home_screen_id() As Guid
      Get
         Return _home_screen_id
      End Get
      Set(ByVal Value As Guid)
         _home_screen_id = Value
      End Set
   End Property

   ''' <summary>
   ''' Reads 0 when unset; assigning 0 still marks the field as set, so an Update will then store 0
   ''' over the existing value.
   ''' </summary>
   Public Property clc_lastwk_billable_hrs() As Double
      Get
         Return _clc_lastwk_billable_hrs.GetValueOrDefault()
      End Get
      Set(ByVal Value As Double)
         _clc_lastwk_billable_hrs = Value
      End Set
   End Property

   Public Property clc_lastwk_efficiency() As Double
      Get
         Return _clc_lastwk_efficiency.GetValueOrDefault()
      End Get
      Set(ByVal Value As Double)
         _clc_lastwk_efficiency = Value
      End Set
   End Property

   Public Property clc_lastyr_billable_hrs() As Double
      Get
         Return _clc_lastyr_billable_hrs.GetValueOrDefault()
      End Get
      Set(ByVal Value As Double)
         _clc_lastyr_billable_hrs = Value
      End Set
   End Property

   Public Property clc_lastyr_efficiency() As Double
      Get
         Return _clc_lastyr_efficiency.GetValueOrDefault()
      End Get
      Set(ByVal Value As Double)
         _clc_lastyr_efficiency = Value
      End Set
   End Property

   Public Property chart_filter_restriction() As Integer
      Get
         Return _chart_filter_restriction.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _chart_filter_restriction = Value
      End Set
   End Property

   Public Property window_height() As Integer
      Get
         Return _window_height.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _window_height = Value
      End Set
   End Property

   Public Property window_width() As Integer
      Get
         Return _window_width.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _window_width = Value
      End Set
   End Property

   Public Property window_x() As Integer
      Get
         Return _window_x.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _window_x = Value
      End Set
   End Property

   Public Property window_y() As Integer
      Get
         Return _window_y.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _window_y = Value
      End Set
   End Property

   Public Property tab_number() As Integer
      Get
         Return _tab_number.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _tab_number = Value
      End Set
   End Property

   Public Property flag_show_on_eff_report() As Integer
      Get
         Return _flag_show_on_eff_report.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _flag_show_on_eff_report = Value
      End Set
   End Property

   Public Property clc_below_eff_target() As Integer
      Get
         Return _clc_below_eff_target.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _clc_below_eff_target = Value
      End Set
   End Property

   Public Property qblinkid() As String
      Get
         Return _qblinkid
      End Get
      Set(ByVal Value As String)
         _qblinkid = Value
      End Set
   End Property

   Public Property cache_serialized() As String
      Get
         Return _cache_serialized
      End Get
      Set(ByVal Value As String)
         _cache_serialized = Value
      End Set
   End Property

   Public Property is_licensed() As Integer
      Get
         Return _is_licensed.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _is_licensed = Value
      End Set
   End Property

   Public Property time_project_vl_format() As Integer
      Get
         Return _time_project_vl_format.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _time_project_vl_format = Value
      End Set
   End Property

   Public Property flag_update_check() As Integer
      Get
         Return _flag_update_check.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _flag_update_check = Value
      End Set
   End Property

   Public Property todo_look_ahead() As Integer
      Get
         Return _todo_look_ahead.GetValueOrDefault()
      End Get
      Set(ByVal Value As Integer)
         _todo_look_ahead = Value
      End Set
   End Property

   ''' <summary>
   ''' Auto-implemented, with no explicit field declared; Insert_users reads its hidden backing
   ''' field _flag_maintain_state and Update_users reads the property, both giving the same value,
   ''' and it is written only when it holds a value.
   ''' </summary>
   Public Property flag_maintain_state() As System.Nullable(Of Byte)

#End Region

#Region "Public Methods"

   ''' <summary>
   ''' Puts every declared field into the state the write methods treat as unset: strings become
   ''' null, nullable numbers and dates lose their value, and plain Guid fields return to their
   ''' default. It is private and called only from the constructor, so an instance cannot be cleared
   ''' between writes.
   ''' </summary>
   Private Sub fpSetVariableToNothing()
      ' Guid is a value type, so assigning Nothing gives the default Guid rather than a null
      ' reference.
      _user_id = Nothing
      _user_logon = Nothing
      _initials = Nothing
      _contact_id = Nothing
      _is_active = Nothing
      _comments = Nothing
      _user_password = Nothing
      _calendar_set_assigned = Nothing
      _create_date = Nothing
      _modify_date = Nothing
      _calendar_view = Nothing
      _custom_security_options = Nothing
      _help_web_option = Nothing
      _nSlip = Nothing
      _principal_flag = Nothing
      _privilege = Nothing
      _project_default = Nothing
      _simple_help_flag = Nothing
      _skype_default_option = Nothing
      _slip_date_default = Nothing
      _slip_employee_default = Nothing
      _status = Nothing
      _time_slip_type_default = Nothing
      _web_map_url_id = Nothing
      _security_group_id = Nothing
      _color = Nothing
      _ol_client_id = Nothing
      _clc_user_name = Nothing
      _modified_by_id = Nothing
      _created_by_id = Nothing
      _is_deleted = Nothing
      _user_sync_options_id = Nothing
      _user_hr_id = Nothing
      _home_screen_id = Nothing
      _clc_lastwk_billable_hrs = Nothing
      _clc_lastwk_efficiency = Nothing
      _clc_lastyr_billable_hrs = Nothing
      _clc_lastyr_efficiency = Nothing
      _chart_filter_restriction = Nothing
      _window_height = Nothing
      _window_width = Nothing
      _window_x = Nothing
      _window_y = Nothing
      _tab_number = Nothing
      _flag_show_on_eff_report = Nothing
      _clc_below_eff_target = Nothing
      _qblinkid = Nothing
      _cache_serialized = Nothing
      _is_licensed = Nothing
      _time_project_vl_format = Nothing
      _flag_update_check = Nothing
      _todo_look_ahead = Nothing

   End Sub

   ''' <summary>
   ''' Adds one user_table row built from the set fields, and returns True once the adapter's Update
   ''' completes; database errors arrive as exceptions, not as False. It reads the connection from
   ''' HttpContext.Current.Session, so it must run inside a request that has session state.
   ''' </summary>
   Public Function Insert_users() As Boolean

      ' WHERE 1=2 never matches, so Fill brings back the column layout of user_table with no rows:
      ' NewRow then has the right columns and the builder has a SELECT to derive its INSERT from.
      _da_users = New SqlClient.SqlDataAdapter("SELECT * FROM [user_table] WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_users = New DataSet
      ' If the session connection is closed, Fill opens it and then closes it again afterwards,
      ' leaving it as it found it.
      _da_users.Fill(_ds_users)
      _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_users)
      ' NewRow creates a detached row with the table's columns; any column not assigned below
      ' stays DBNull in it.
      Dim l_row As DataRow = _ds_users.Tables(0).NewRow()
      l_row.BeginEdit()

      ' Plain Guid fields cannot hold Nothing, so "unset" here means equal to the default Guid;
      ' assigning that value has the same effect as never assigning it.
      If _user_id <> Nothing Then
         l_row.Item("user_id") = _user_id
      End If
      ' String fields are written whenever they are not Nothing.
      If Not _user_logon Is Nothing Then
         l_row.Item("user_logon") = _user_logon
      End If
      If Not _initials Is Nothing Then
         l_row.Item("initials") = _initials
      End If
      If _contact_id <> Nothing Then
         l_row.Item("contact_id") = _contact_id
      End If
      ' Is Nothing on an Integer? is true only when no value was assigned, so a field explicitly
      ' set to 0 is still written, for example is_active = 0 stores 0.
      If Not _is_active Is Nothing Then
         l_row.Item("is_active") = _is_active
      End If
      If Not _comments Is Nothing Then
         l_row.Item("comments") = _comments
      End If
      If Not _user_password Is Nothing Then
         l_row.Item("user_password") = _user_password
      End If
      If Not _calendar_set_assigned Is Nothing Then
         l_row.Item("calendar_set_assigned") = _calendar_set_assigned
      End If
      If Not _create_date Is Nothing Then
         l_row.Item("create_date") = _create_date
      End If
      If Not _modify_date Is Nothing Then
         l_row.Item("modify_date") = _modify_date
      End If
      If Not _calendar_view Is Nothing Then
         l_row.Item("calendar_view") = _calendar_view
      End If
      If Not _custom_security_options Is Nothing Then
         l_row.Item("custom_security_options") = _custom_security_options
      End If
      If Not _help_web_option Is Nothing Then
         l_row.Item("help_web_option") = _help_web_option
      End If
      If Not _nSlip Is Nothing Then
         l_row.Item("nSlip") = _nSlip
      End If
      If Not _principal_flag Is Nothing Then
         l_row.Item("principal_flag") = _principal_flag
      End If
      If Not _privilege Is Nothing Then
         l_row.Item("privilege") = _privilege
      End If
      If Not _project_default Is Nothing Then
         l_row.Item("project_default") = _project_default
      End If
      If Not _simple_help_flag Is Nothing Then
         l_row.Item("simple_help_flag") = _simple_help_flag
      End If
      If Not _skype_default_option Is Nothing Then
         l_row.Item("skype_default_option") = _skype_default_option
      End If
      If Not _slip_date_default Is Nothing Then
         l_row.Item("slip_date_default") = _slip_date_default
      End If
      If Not _slip_employee_default Is Nothing Then
         l_row.Item("slip_employee_default") = _slip_employee_default
      End If
      If Not _status Is Nothing Then
         l_row.Item("status") = _status
      End If
      If Not _time_slip_type_default Is Nothing Then
         l_row.Item("time_slip_type_default") = _time_slip_type_default
      End If
      ' Nullable test, unlike the Guid checks around it, so a web_map_url_id assigned the default
      ' Guid is still written.
      If Not _web_map_url_id Is Nothing Then
         l_row.Item("web_map_url_id") = _web_map_url_id
      End If
      If _security_group_id <> Nothing Then
         l_row.Item("security_group_id") = _security_group_id
      End If
      If Not _color Is Nothing Then
         l_row.Item("color") = _color
      End If
      If Not _ol_client_id Is Nothing Then
         l_row.Item("ol_client_id") = _ol_client_id
      End If
      If Not _clc_user_name Is Nothing Then
         l_row.Item("clc_user_name") = _clc_user_name
      End If
      If _modified_by_id <> Nothing Then
         l_row.Item("modified_by_id") = _modified_by_id
      End If
      If _created_by_id <> Nothing Then
         l_row.Item("created_by_id") = _created_by_id
      End If
      If Not _is_deleted Is Nothing Then
         l_row.Item("is_deleted") = _is_deleted
      End If
      If _user_sync_options_id <> Nothing Then
         l_row.Item("user_sync_options_id") = _user_sync_options_id
      End If
      If _user_hr_id <> Nothing Then
         l_row.Item("user_hr_id") = _user_hr_id
      End If
      If _home_screen_id <> Nothing Then
         l_row.Item("home_screen_id") = _home_screen_id
      End If
      If Not _clc_lastwk_billable_hrs Is Nothing Then
         l_row.Item("clc_lastwk_billable_hrs") = _clc_lastwk_billable_hrs
      End If
      If Not _clc_lastwk_efficiency Is Nothing Then
         l_row.Item("clc_lastwk_efficiency") = _clc_lastwk_efficiency
      End If
      If Not _clc_lastyr_billable_hrs Is Nothing Then
         l_row.Item("clc_lastyr_billable_hrs") = _clc_lastyr_billable_hrs
      End If
      If Not _clc_lastyr_efficiency Is Nothing Then
         l_row.Item("clc_lastyr_efficiency") = _clc_lastyr_efficiency
      End If
      If Not _chart_filter_restriction Is Nothing Then
         l_row.Item("chart_filter_restriction") = _chart_filter_restriction
      End If
      If Not _window_height Is Nothing Then
         l_row.Item("window_height") = _window_height
      End If
      If Not _window_width Is Nothing Then
         l_row.Item("window_width") = _window_width
      End If
      If Not _window_x Is Nothing Then
         l_row.Item("window_x") = _window_x
      End If
      If Not _window_y Is Nothing Then
         l_row.Item("window_y") = _window_y
      End If
      If Not _tab_number Is Nothing Then
         l_row.Item("tab_number") = _tab_number
      End If
      If Not _flag_show_on_eff_report Is Nothing Then
         l_row.Item("flag_show_on_eff_report") = _flag_show_on_eff_report
      End If
      If Not _clc_below_eff_target Is Nothing Then
         l_row.Item("clc_below_eff_target") = _clc_below_eff_target
      End If
      If Not _qblinkid Is Nothing Then
         l_row.Item("qblinkid") = _qblinkid
      End If
      If Not _cache_serialized Is Nothing Then
         l_row.Item("cache_serialized") = _cache_serialized
      End If
      If Not _is_licensed Is Nothing Then
         l_row.Item("is_licensed") = _is_licensed
      End If
      If Not _time_project_vl_format Is Nothing Then
         l_row.Item("time_project_vl_format") = _time_project_vl_format
      End If
      If Not _flag_update_check Is Nothing Then
         l_row.Item("flag_update_check") = _flag_update_check
      End If
      If Not _todo_look_ahead Is Nothing Then
         l_row.Item("todo_look_ahead") = _todo_look_ahead
      End If
      ' Reads the backing field of the auto-implemented flag_maintain_state property.
      If Not _flag_maintain_state Is Nothing Then
         l_row.Item("flag_maintain_state") = _flag_maintain_state
      End If
      l_row.EndEdit()
      ' EndEdit commits the assignments, and adding the row marks it as Added, which is what makes
      ' the adapter's Update send an INSERT for it.
      _ds_users.Tables(0).Rows.Add(l_row)
      ' Sends the builder's INSERT for the single added row; a database error, for example a NOT
      ' NULL column left as DBNull, is thrown from here and the method does not return.
      _da_users.Update(_ds_users)

      ' Reached only when no exception was thrown, so True carries no further detail about the
      ' insert.
      Return True

   End Function


   ''' <summary>
   ''' Loads the row whose user_id equals p_id, overwrites only the columns whose fields are set,
   ''' and saves it. Columns for unset fields keep their stored values, so this acts as a partial
   ''' update. It returns False when no row matches and True after the save, and, like Insert_users,
   ''' it needs the session connection under cnGlobal.
   ''' </summary>
   Public Function Update_users(ByVal p_id As Guid) As Boolean

      ' p_id is written into the query text as its ToString form in quotes, and SQL Server
      ' converts it when comparing with the uniqueidentifier user_id column; the builder derives
      ' its UPDATE from this SELECT.
      _da_users = New SqlClient.SqlDataAdapter("SELECT * FROM [user_table] WHERE user_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
      _ds_users = New DataSet
      _da_users.Fill(_ds_users)
      _cmdBuilder = New System.Data.SqlClient.SqlCommandBuilder(_da_users)
      ' No matching row means nothing is copied or written and the caller gets False.
      If _ds_users.Tables(0).Rows.Count = 0 Then
         Return False
      End If
      ' Only the first returned row is edited; any further matches would be left as they are.
      Dim l_row As DataRow = _ds_users.Tables(0).Rows(0)
      l_row.BeginEdit()

      ' If user_id has been set, the key of the row found by p_id is overwritten with it, so the
      ' stored row ends up under the new id.
      If _user_id <> Nothing Then
         l_row.Item("user_id") = _user_id
      End If
      If Not _user_logon Is Nothing Then
         l_row.Item("user_logon") = _user_logon
      End If
      If Not _initials Is Nothing Then
         l_row.Item("initials") = _initials
      End If
      If _contact_id <> Nothing Then
         l_row.Item("contact_id") = _contact_id
      End If
      If Not _is_active Is Nothing Then
         l_row.Item("is_active") = _is_active
      End If
      If Not _comments Is Nothing Then
         l_row.Item("comments") = _comments
      End If
      If Not _user_password Is Nothing Then
         l_row.Item("user_password") = _user_password
      End If
      If Not _calendar_set_assigned Is Nothing Then
         l_row.Item("calendar_set_assigned") = _calendar_set_assigned
      End If
      If Not _create_date Is Nothing Then
         l_row.Item("create_date") = _create_date
      End If
      If Not _modify_date Is Nothing Then
         l_row.Item("modify_date") = _modify_date
      End If
      If Not _calendar_view Is Nothing Then
         l_row.Item("calendar_view") = _calendar_view
      End If
      If Not _custom_security_options Is Nothing Then
         l_row.Item("custom_security_options") = _custom_security_options
      End If
      If Not _help_web_option Is Nothing Then
         l_row.Item("help_web_option") = _help_web_option
      End If
      If Not _nSlip Is Nothing Then
         l_row.Item("nSlip") = _nSlip
      End If
      If Not _principal_flag Is Nothing Then
         l_row.Item("principal_flag") = _principal_flag
      End If
      If Not _privilege Is Nothing Then
         l_row.Item("privilege") = _privilege
      End If
      If Not _project_default Is Nothing Then
         l_row.Item("project_default") = _project_default
      End If
      If Not _simple_help_flag Is Nothing Then
         l_row.Item("simple_help_flag") = _simple_help_flag
      End If
      If Not _skype_default_option Is Nothing Then
         l_row.Item("skype_default_option") = _skype_default_option
      End If
      If Not _slip_date_default Is Nothing Then
         l_row.Item("slip_date_default") = _slip_date_default
      End If
      If Not _slip_employee_default Is Nothing Then
         l_row.Item("slip_employee_default") = _slip_employee_default
      End If
      If Not _status Is Nothing Then
         l_row.Item("status") = _status
      End If
      If Not _time_slip_type_default Is Nothing Then
         l_row.Item("time_slip_type_default") = _time_slip_type_default
      End If
      If Not _web_map_url_id Is Nothing Then
         l_row.Item("web_map_url_id") = _web_map_url_id
      End If
      If _security_group_id <> Nothing Then
         l_row.Item("security_group_id") = _security_group_id
      End If
      If Not _color Is Nothing Then
         l_row.Item("color") = _color
      End If
      If Not _ol_client_id Is Nothing Then
         l_row.Item("ol_client_id") = _ol_client_id
      End If
      If Not _clc_user_name Is Nothing Then
         l_row.Item("clc_user_name") = _clc_user_name
      End If
      If _modified_by_id <> Nothing Then
         l_row.Item("modified_by_id") = _modified_by_id
      End If
      If _created_by_id <> Nothing Then
         l_row.Item("created_by_id") = _created_by_id
      End If
      If Not _is_deleted Is Nothing Then
         l_row.Item("is_deleted") = _is_deleted
      End If
      If _user_sync_options_id <> Nothing Then
         l_row.Item("user_sync_options_id") = _user_sync_options_id
      End If
      If _user_hr_id <> Nothing Then
         l_row.Item("user_hr_id") = _user_hr_id
      End If
      If _home_screen_id <> Nothing Then
         l_row.Item("home_screen_id") = _home_screen_id
      End If
      If Not _clc_lastwk_billable_hrs Is Nothing Then
         l_row.Item("clc_lastwk_billable_hrs") = _clc_lastwk_billable_hrs
      End If
      If Not _clc_lastwk_efficiency Is Nothing Then
         l_row.Item("clc_lastwk_efficiency") = _clc_lastwk_efficiency
      End If
      If Not _clc_lastyr_billable_hrs Is Nothing Then
         l_row.Item("clc_lastyr_billable_hrs") = _clc_lastyr_billable_hrs
      End If
      If Not _clc_lastyr_efficiency Is Nothing Then
         l_row.Item("clc_lastyr_efficiency") = _clc_lastyr_efficiency
      End If
      If Not _chart_filter_restriction Is Nothing Then
         l_row.Item("chart_filter_restriction") = _chart_filter_restriction
      End If
      If Not _window_height Is Nothing Then
         l_row.Item("window_height") = _window_height
      End If
      If Not _window_width Is Nothing Then
         l_row.Item("window_width") = _window_width
      End If
      If Not _window_x Is Nothing Then
         l_row.Item("window_x") = _window_x
      End If
      If Not _window_y Is Nothing Then
         l_row.Item("window_y") = _window_y
      End If
      If Not _tab_number Is Nothing Then
         l_row.Item("tab_number") = _tab_number
      End If
      If Not _flag_show_on_eff_report Is Nothing Then
         l_row.Item("flag_show_on_eff_report") = _flag_show_on_eff_report
      End If
      If Not _clc_below_eff_target Is Nothing Then
         l_row.Item("clc_below_eff_target") = _clc_below_eff_target
      End If
      If Not _qblinkid Is Nothing Then
         l_row.Item("qblinkid") = _qblinkid
      End If
      If Not _cache_serialized Is Nothing Then
         l_row.Item("cache_serialized") = _cache_serialized
      End If
      If Not _is_licensed Is Nothing Then
         l_row.Item("is_licensed") = _is_licensed
      End If
      If Not _time_project_vl_format Is Nothing Then
         l_row.Item("time_project_vl_format") = _time_project_vl_format
      End If
      If Not _flag_update_check Is Nothing Then
         l_row.Item("flag_update_check") = _flag_update_check
      End If
      If Not _todo_look_ahead Is Nothing Then
         l_row.Item("todo_look_ahead") = _todo_look_ahead
      End If
      ' Reads the property rather than the backing field used in Insert_users; both give the same
      ' value.
      If Not flag_maintain_state Is Nothing Then
         l_row.Item("flag_maintain_state") = flag_maintain_state
      End If
      ' EndEdit commits the proposed values, leaving the row marked as Modified for the adapter.
      l_row.EndEdit()
      ' The builder's UPDATE matches the row by the values Fill originally read, so if another
      ' write changed the row in between, the adapter raises a concurrency exception instead of
      ' overwriting it.
      _da_users.Update(_ds_users)

      ' Reached only after a successful save; failures surface as exceptions.
      Return True

   End Function

   ''' <summary>
   ''' Soft delete: the row stays in user_table but is marked deleted, its license flag is cleared
   ''' and its logon is set to NULL. Instance fields are neither read nor changed.
   ''' </summary>
   Public Function Delete_users(ByVal p_id As Guid) As Boolean
      Dim lsSQL As String

      ' p_id goes into the statement text as a quoted string; this path uses no parameters.
      lsSQL = "UPDATE [user_table] SET is_deleted = 1, is_licensed = 0, user_logon = NULL WHERE user_id = '" + p_id.ToString + "';"
      Dim lo_SqlNative As New SQLNative
      ' Returns True when SQLNative.ExecuteSql gives back a nonzero result and False when it gives
      ' back zero.
      Return (lo_SqlNative.ExecuteSql(lsSQL, False) <> 0)

   End Function

   ' get user detail for given user_id from user_table
   Public Shared Function gf_GetUserDetail(ByVal user_id As Guid) As DataTable
      ' Shared and independent of any instance; it opens its own connection from SQLNative's
      ' connection string instead of using the session connection that Insert_users and
      ' Update_users rely on.
      Dim lo_Cn As SqlClient.SqlConnection
      Dim lo_Ad As SqlClient.SqlDataAdapter
      Dim lo_Dr As SqlClient.SqlCommand
      Dim lo_Dt As DataTable
      ' get user info here

      Try
         lo_Cn = New SqlClient.SqlConnection(New SQLNative().ConnectionString)

         ' Using disposes the connection when the block is left, including through the Return
         ' below; the filled DataTable no longer needs the connection at that point.
         Using lo_Cn
            ' A connection just created is closed, so this opens it before the command is built.
            If (lo_Cn.State <> ConnectionState.Open) Then
               lo_Cn.Open()
            End If

            With lo_Cn
               lo_Dr = .CreateCommand
               With lo_Dr
                  ' Unlike Update_users and Delete_users, the id is passed as a parameter and is
                  ' never placed in the text.
                  .CommandText = "SELECT * FROM [user_table] as u WHERE u.user_id = @user_id"
                  .CommandType = CommandType.Text
                  .Transaction = Nothing
                  ' Typed as UniqueIdentifier so the Guid is sent as that SQL type with no string
                  ' conversion.
                  .Parameters.Add(New SqlClient.SqlParameter("@user_id", SqlDbType.UniqueIdentifier)).Value = user_id
               End With
            End With

            ' When no user matches, the caller gets this table with no rows rather than Nothing.
            lo_Dt = New DataTable("UserDetail")
            lo_Ad = New SqlClient.SqlDataAdapter(lo_Dr)
            ' The connection is already open, so Fill leaves it open and the Using block closes
            ' it.
            lo_Ad.Fill(lo_Dt)
            Return lo_Dt
         End Using
      Catch e As SqlClient.SqlException
         Throw e
      Catch e As Exception
         Throw e
      End Try

   End Function

#End Region

   ''' <summary>
   ''' Backing fields for the properties; whether each one is Nothing or at its default is how the
   ''' write methods decide which columns to send.
   ''' </summary>
   Private _user_id As Guid
   Private _user_logon As String
   Private _initials As String
   ''' <summary>
   ''' Plain Guid, so its unset state is the default Guid and cannot be told apart from an assigned
   ''' default.
   ''' </summary>
   Private _contact_id As Guid
   ''' <summary>
   ''' Integer? rather than Integer so that never set stays distinct from 0 when the write methods
   ''' check it.
   ''' </summary>
   Private _is_active As Integer?
   Private _comments As String
   Private _user_password As String
   Private _calendar_set_assigned As Integer?
   ''' <summary>
   ''' Date? so the write methods can tell a date that was never set apart from one that was
   ''' assigned.
   ''' </summary>
   Private _create_date As Date?
   Private _modify_date As Date?
   Private _calendar_view As String
   Private _custom_security_options As Integer?
   Private _help_web_option As String
   Private _nSlip As String
   Private _principal_flag As Integer?
   Private _privilege As String
   Private _project_default As String
   Private _simple_help_flag As Integer?
   Private _skype_default_option As Integer?
   Private _slip_date_default As String
   Private _slip_employee_default As String
   Private _status As String
   Private _time_slip_type_default As String
   ''' <summary>
   ''' The only Guid field declared nullable, which is why its checks in the write methods use Is
   ''' Nothing.
   ''' </summary>
   Private _web_map_url_id As Guid?
   Private _security_group_id As Guid
   Private _color As String
   Private _ol_client_id As Integer?
   Private _clc_user_name As String
   Private _modified_by_id As Guid
   Private _created_by_id As Guid
   Private _is_deleted As Integer?
   Private _user_sync_options_id As Guid
   Private _user_hr_id As Guid
   Private _home_screen_id As Guid
   ''' <summary>
   ''' Double? for the same reason as the nullable integers: an assigned 0.0 is still written.
   ''' </summary>
   Private _clc_lastwk_billable_hrs As Double?
   Private _clc_lastwk_efficiency As Double?
   Private _clc_lastyr_billable_hrs As Double?
   Private _clc_lastyr_efficiency As Double?
   Private _chart_filter_restriction As Integer?
   Private _window_height As Integer?
   Private _window_width As Integer?
   Private _window_x As Integer?
   Private _window_y As Integer?
   Private _tab_number As Integer?
   Private _flag_show_on_eff_report As Integer?
   Private _clc_below_eff_target As Integer?
   Private _qblinkid As String
   Private _cache_serialized As String
   Private _is_licensed As Integer?
   Private _time_project_vl_format As Integer?
   Private _flag_update_check As Integer?
   ''' <summary>
   ''' Last declared field; flag_maintain_state keeps its value in the property's own hidden backing
   ''' field instead of a field declared here.
   ''' </summary>
   Private _todo_look_ahead As Integer?

End Class
