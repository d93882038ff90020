' Maps one row of the preferences_user_defaults table onto an object. The table holds two Integer
' columns, ol_client_id, and four Double columns: dse_salary, dpe_salary, cost_rate and
' charge_rate. Fields start unset through fpSetVariableToNothing. Insert_preferences_user_defaults
' adds a row and Update_preferences_user_defaults overwrites the row found by id, each copying
' only the fields set since construction, through a SqlDataAdapter and SqlCommandBuilder on the
' session connection "cnGlobal". Delete_preferences_user_defaults removes a row by id through
' SQLNative.
Imports System.Web

Public Class preferences_user_defaults
    '************************************************************************************************
    '* Object: preferences_user_defaults
    '* Table: preferences_user_defaults
    '* Primary Key: preferences_user_default_id
    '* Description: preferences user defaults
    '************************************************************************************************

    '************************************************************************************************
    'Attributes
    '************************************************************************************************
    '-- Class Specific Variables ----
    Private _ds_preferences_user_defaults As DataSet
    ''' <summary>
    ''' Replaced on every Insert or Update call, as is the DataSet field, so both reflect only the
    ''' latest call.
    ''' </summary>
    Private _da_preferences_user_defaults As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Held so the builder stays attached to the adapter until Update, which needs the INSERT and
    ''' UPDATE commands the builder generates.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder
    '----

    Private _preferences_user_default_id As Guid
    ''' <summary>
    ''' Integer? so that "no value" can mean unset. The property stores any Integer it is given, so
    ''' the write methods pass it on unchanged.
    ''' </summary>
    Private _auto_assign_workgroup As Integer?
    Private _use_skype As Integer?
    Private _ol_client_id As Integer?
    ''' <summary>
    ''' The Double? fields tell unset apart from 0.0. A salary or rate assigned 0.0 is written,
    ''' while an unassigned one is left out.
    ''' </summary>
    Private _dse_salary As Double?
    Private _dpe_salary As Double?
    Private _cost_rate As Double?
    Private _charge_rate As Double?

    '************************************************************************************************
    'Constructor
    '************************************************************************************************
    Sub New()
        ' Clears all eight fields so a new object writes only what the caller sets.
        fpSetVariableToNothing()
    End Sub

#Region "Properties Definition"

    '----------------------------------------------------------
    '-- Get / Set values for preferences_user_default_id ----
    '----------------------------------------------------------
    Public Property preferences_user_default_id() As Guid
        Get
            Return _preferences_user_default_id
        End Get
        Set(ByVal Value As Guid)
            _preferences_user_default_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for auto_assign_workgroup ----
    '----------------------------------------------------------
    Public Property auto_assign_workgroup() As Integer
        Get
            Return _auto_assign_workgroup
        End Get
        Set(ByVal Value As Integer)
            _auto_assign_workgroup = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for use_skype ----
    '----------------------------------------------------------
    Public Property use_skype() As Integer
        Get
            Return _use_skype
        End Get
        Set(ByVal Value As Integer)
            _use_skype = Value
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
    '-- Get / Set values for dse_salary ----
    '----------------------------------------------------------
    Public Property dse_salary() As Double
        Get
            Return _dse_salary
        End Get
        Set(ByVal Value As Double)
            ' The setter gives the field a value. No property leads back to unset.
            _dse_salary = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for dpe_salary ----
    '----------------------------------------------------------
    Public Property dpe_salary() As Double
        Get
            Return _dpe_salary
        End Get
        Set(ByVal Value As Double)
            _dpe_salary = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for cost_rate ----
    '----------------------------------------------------------
    Public Property cost_rate() As Double
        Get
            Return _cost_rate
        End Get
        Set(ByVal Value As Double)
            _cost_rate = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for charge_rate ----
    '----------------------------------------------------------
    Public Property charge_rate() As Double
        Get
            Return _charge_rate
        End Get
        Set(ByVal Value As Double)
            _charge_rate = Value
        End Set
    End Property

#End Region

    '************************************************************************************************
    'Private methods
    '************************************************************************************************
    Private Sub fpSetVariableToNothing()
        ' The Guid becomes Guid.Empty, and each nullable loses its value. These are the markers
        ' tested by Insert and Update.
        _preferences_user_default_id = Nothing
        _auto_assign_workgroup = Nothing
        _use_skype = Nothing
        _ol_client_id = Nothing
        _dse_salary = Nothing
        _dpe_salary = Nothing
        _cost_rate = Nothing
        _charge_rate = Nothing
    End Sub

    ''' <summary>
    ''' Adds one row built from the set fields. True is the only return, so failures surface as
    ''' exceptions.
    ''' </summary>
    Public Function Insert_preferences_user_defaults() As Boolean

        Dim dr_preferences_user_defaults As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_user_defaults = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_user_defaults WHERE 1=2;",
                                                        CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_user_defaults = New DataSet()
        ' WHERE 1=2 returns no rows, and Fill still builds a table with the
        ' preferences_user_defaults columns for NewRow.
        _da_preferences_user_defaults.Fill(_ds_preferences_user_defaults)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_user_defaults)

        '----------------------------------------------------------
        '-- Create new row in DB ----
        '----------------------------------------------------------
        dr_preferences_user_defaults = _ds_preferences_user_defaults.Tables(0).NewRow
        dr_preferences_user_defaults.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty, so an unset id is not copied
        ' into the row.
        If _preferences_user_default_id <> Nothing Then dr_preferences_user_defaults("preferences_user_default_id") = _preferences_user_default_id
        If _auto_assign_workgroup IsNot Nothing Then dr_preferences_user_defaults("auto_assign_workgroup") = _auto_assign_workgroup
        If _use_skype IsNot Nothing Then dr_preferences_user_defaults("use_skype") = _use_skype
        If _ol_client_id IsNot Nothing Then dr_preferences_user_defaults("ol_client_id") = _ol_client_id
        ' IsNot Nothing on a nullable tests HasValue. For example, dse_salary set to 0.0 is
        ' written, while dpe_salary never assigned is skipped.
        If _dse_salary IsNot Nothing Then dr_preferences_user_defaults("dse_salary") = _dse_salary
        If _dpe_salary IsNot Nothing Then dr_preferences_user_defaults("dpe_salary") = _dpe_salary
        If _cost_rate IsNot Nothing Then dr_preferences_user_defaults("cost_rate") = _cost_rate
        If _charge_rate IsNot Nothing Then dr_preferences_user_defaults("charge_rate") = _charge_rate
        dr_preferences_user_defaults.EndEdit()
        ' Adding the row gives it the Added state, so the Update below sends it with the builder's
        ' INSERT.
        _ds_preferences_user_defaults.Tables(0).Rows.Add(dr_preferences_user_defaults)
        _da_preferences_user_defaults.Update(_ds_preferences_user_defaults)


        '----------------------------------------------------------
        '-- Return ----
        '----------------------------------------------------------
        Return True

    End Function

    ''' <summary>
    ''' Loads the row with this id, overwrites only the columns whose fields are set, and saves it.
    ''' Unset fields keep their stored values, so this method cannot clear a column to NULL.
    ''' </summary>
    Public Function Update_preferences_user_defaults(ByVal p_id As Guid) As Boolean

        Dim dr_preferences_user_defaults As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_user_defaults = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_user_defaults WHERE preferences_user_default_id = '" & p_id.ToString & "';",
                                                      CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_user_defaults = New DataSet()
        ' Only the first returned row is edited below.
        _da_preferences_user_defaults.Fill(_ds_preferences_user_defaults)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_user_defaults)

        '----------------------------------------------------------
        '-- Update Row ----
        '----------------------------------------------------------

        If _ds_preferences_user_defaults.Tables(0).Rows.Count = 0 Then
            ' No row matches p_id, so nothing is written and False is returned.
            Return False
        Else
            dr_preferences_user_defaults = _ds_preferences_user_defaults.Tables(0).Rows(0)
            dr_preferences_user_defaults.BeginEdit()
            ' A non-empty id different from p_id rewrites the row's own
            ' preferences_user_default_id.
            If _preferences_user_default_id <> Nothing Then dr_preferences_user_defaults("preferences_user_default_id") = _preferences_user_default_id
            If _auto_assign_workgroup IsNot Nothing Then dr_preferences_user_defaults("auto_assign_workgroup") = _auto_assign_workgroup
            If _use_skype IsNot Nothing Then dr_preferences_user_defaults("use_skype") = _use_skype
            If _ol_client_id IsNot Nothing Then dr_preferences_user_defaults("ol_client_id") = _ol_client_id
            If _dse_salary IsNot Nothing Then dr_preferences_user_defaults("dse_salary") = _dse_salary
            If _dpe_salary IsNot Nothing Then dr_preferences_user_defaults("dpe_salary") = _dpe_salary
            If _cost_rate IsNot Nothing Then dr_preferences_user_defaults("cost_rate") = _cost_rate
            If _charge_rate IsNot Nothing Then dr_preferences_user_defaults("charge_rate") = _charge_rate
            dr_preferences_user_defaults.EndEdit()
            ' Under the builder's default concurrency check, a row changed in the database since
            ' Fill raises a DBConcurrencyException here instead of returning False.
            _da_preferences_user_defaults.Update(_ds_preferences_user_defaults)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes by id through SQLNative.ExecuteSql and returns its result. The object's fields are
    ''' not consulted.
    ''' </summary>
    Public Function Delete_preferences_user_defaults(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        Dim l_preferences As SQLNative
        ls_sql = "DELETE FROM preferences_user_defaults WHERE preferences_user_default_id = '" & p_id.ToString & "';"
        l_preferences = New SQLNative
        Return l_preferences.ExecuteSql(ls_sql, False)
    End Function


End Class
