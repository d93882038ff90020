' Maps one row of the preferences_locale table onto an object with one field per column and saves
' it through a SqlDataAdapter and SqlCommandBuilder on the session connection "cnGlobal". Fields
' start unset through fpSetVariableToNothing, and Insert and Update copy only the fields a caller
' has set. Insert_preferences_locale does one thing the update does not: after adding the locale
' row, it links that row's id into a preferences row for the session's client. It updates the
' first such row found, or creates one. Delete_preferences_locale removes a row by id with SQL
' text run by SQLNative.
Imports System.Web

Public Class preferences_locale
    '************************************************************************************************
    '* Object: preferences_locale
    '* Table: preferences_locale
    '* Primary Key: preferences_locale_id
    '* Description: preferences locale
    '************************************************************************************************

    '************************************************************************************************
    'Attributes
    '************************************************************************************************
    '-- Class Specific Variables ----
    Private _ds_preferences_locale As DataSet
    ''' <summary>
    ''' Replaced on each Insert or Update call. Together with _ds_preferences_locale it reflects
    ''' only the latest call on this object.
    ''' </summary>
    Private _da_preferences_locale As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Held in a field so the builder stays attached to the adapter until Update. It generates the
    ''' INSERT and UPDATE statements that Update executes, since the adapter is built with only a
    ''' SELECT.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder
    '----

    Private _preferences_locale_id As Guid
    Private _phone_number_format As String
    ''' <summary>
    ''' Like every nullable field here, "no value" marks it unset. Once the property assigns
    ''' anything, 0 included, Insert and Update write it.
    ''' </summary>
    Private _phone_number_split_extension As Integer?
    Private _currency_format As String
    Private _date_format As String
    Private _time_format As String
    Private _test_phone_format As String
    ''' <summary>
    ''' Double? lets an unset value be told apart from a real 0.0, which a plain Double could not
    ''' do.
    ''' </summary>
    Private _test_currency_format As Double?
    ''' <summary>
    ''' DateTime? for the same reason: any plain DateTime is a real date, so only HasValue can mark
    ''' the field unset.
    ''' </summary>
    Private _test_date_format As DateTime?
    Private _test_time_format_hours As Integer?
    Private _test_time_format_minutes As Integer?
    Private _ol_client_id As Integer?
    Private _contact_name_display_format As String
    Private _test_first_name As String
    Private _test_middle_initial As String
    Private _test_last_name As String
    Private _test_login_name As String
    Private _currency_locale As String
    Private _user_name_display_format As String
    ''' <summary>
    ''' Kept as Integer? rather than Boolean, so the property accepts any Integer and the write
    ''' methods pass it on unchanged.
    ''' </summary>
    Private _flag_use_no_phone_format As Integer?


    '************************************************************************************************
    'Constructor
    '************************************************************************************************
    Sub New()
        ' Clears every field so a new object writes nothing but what the caller sets afterwards.
        fpSetVariableToNothing()
    End Sub

#Region "Properties Definition"

    '----------------------------------------------------------
    '-- Get / Set values for preferences_locale_id ----
    '----------------------------------------------------------
    Public Property preferences_locale_id() As Guid
        Get
            Return _preferences_locale_id
        End Get
        Set(ByVal Value As Guid)
            ' Set this before Insert_preferences_locale, because the same value is written into
            ' the new row and linked into the preferences row.
            _preferences_locale_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for phone_number_format----
    '----------------------------------------------------------
    Public Property phone_number_format() As String
        Get
            Return _phone_number_format
        End Get
        Set(ByVal Value As String)
            _phone_number_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for phone_number_split_extension----
    '----------------------------------------------------------
    Public Property phone_number_split_extension() As Integer
        Get
            Return _phone_number_split_extension
        End Get
        Set(ByVal Value As Integer)
            _phone_number_split_extension = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for currency_format----
    '----------------------------------------------------------
    Public Property currency_format() As String
        Get
            Return _currency_format
        End Get
        Set(ByVal Value As String)
            _currency_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for date_format----
    '----------------------------------------------------------
    Public Property date_format() As String
        Get
            Return _date_format
        End Get
        Set(ByVal Value As String)
            _date_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for time_format----
    '----------------------------------------------------------
    Public Property time_format() As String
        Get
            Return _time_format
        End Get
        Set(ByVal Value As String)
            _time_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_phone_format----
    '----------------------------------------------------------
    Public Property test_phone_format() As String
        Get
            Return _test_phone_format
        End Get
        Set(ByVal Value As String)
            _test_phone_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_currency_format----
    '----------------------------------------------------------
    Public Property test_currency_format() As Double
        Get
            Return _test_currency_format
        End Get
        Set(ByVal Value As Double)
            ' The setter turns any Double into a set value. No property path leads back to unset.
            _test_currency_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_date_format----
    '----------------------------------------------------------
    Public Property test_date_format() As DateTime
        Get
            Return _test_date_format
        End Get
        Set(ByVal Value As DateTime)
            _test_date_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_time_format_hours----
    '----------------------------------------------------------
    Public Property test_time_format_hours() As Integer
        Get
            Return _test_time_format_hours
        End Get
        Set(ByVal Value As Integer)
            ' Hours and minutes live in separate nullable fields, so either one can be written
            ' without the other.
            _test_time_format_hours = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_time_format_minutes----
    '----------------------------------------------------------
    Public Property test_time_format_minutes() As Integer
        Get
            Return _test_time_format_minutes
        End Get
        Set(ByVal Value As Integer)
            _test_time_format_minutes = Value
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
            ' Written into this row only. The preferences link made by Insert_preferences_locale
            ' picks the client from the session value "gs_ol_client", not from this field.
            _ol_client_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for contact_name_display_format ----
    '----------------------------------------------------------
    Public Property contact_name_display_format() As String
        Get
            Return _contact_name_display_format
        End Get
        Set(ByVal Value As String)
            _contact_name_display_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_first_name----
    '----------------------------------------------------------
    Public Property test_first_name() As String
        Get
            Return _test_first_name
        End Get
        Set(ByVal Value As String)
            _test_first_name = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_middle_initial ----
    '----------------------------------------------------------
    Public Property test_middle_initial() As String
        Get
            Return _test_middle_initial
        End Get
        Set(ByVal Value As String)
            _test_middle_initial = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_last_name ----
    '----------------------------------------------------------
    Public Property test_last_name() As String
        Get
            Return _test_last_name
        End Get
        Set(ByVal Value As String)
            _test_last_name = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for test_login_name ----
    '----------------------------------------------------------
    Public Property test_login_name() As String
        Get
            Return _test_login_name
        End Get
        Set(ByVal Value As String)
            _test_login_name = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for currency_locale ----
    '----------------------------------------------------------
    Public Property currency_locale() As String
        Get
            Return _currency_locale
        End Get
        Set(ByVal Value As String)
            _currency_locale = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for user_name_display_format ----
    '----------------------------------------------------------
    Public Property user_name_display_format() As String
        Get
            Return _user_name_display_format
        End Get
        Set(ByVal Value As String)
            _user_name_display_format = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for flag_use_no_phone_format ----
    '----------------------------------------------------------
    Public Property flag_use_no_phone_format() As Integer
        Get
            Return _flag_use_no_phone_format
        End Get
        Set(ByVal Value As Integer)
            _flag_use_no_phone_format = Value
        End Set
    End Property

#End Region

    '************************************************************************************************
    'Private methods
    '************************************************************************************************
    Private Sub fpSetVariableToNothing()
        ' Gives the Guid Guid.Empty, clears HasValue on each nullable and nulls each string. These
        ' are the three unset markers the write methods test for.
        _preferences_locale_id = Nothing
        _phone_number_format = Nothing
        _phone_number_split_extension = Nothing
        _currency_format = Nothing
        _date_format = Nothing
        _time_format = Nothing
        _test_phone_format = Nothing
        _test_currency_format = Nothing
        _test_date_format = Nothing
        _test_time_format_hours = Nothing
        _test_time_format_minutes = Nothing
        _ol_client_id = Nothing
        _contact_name_display_format = Nothing
        _test_first_name = Nothing
        _test_middle_initial = Nothing
        _test_last_name = Nothing
        _test_login_name = Nothing
        _currency_locale = Nothing
        _user_name_display_format = Nothing
        _flag_use_no_phone_format = Nothing
    End Sub

    ''' <summary>
    ''' Inserts the locale row, then points a preferences row for the session's client at it, then
    ''' returns True. True is the only return, so failures surface as exceptions. If the link step
    ''' throws, the locale row has already been saved.
    ''' </summary>
    Public Function Insert_preferences_locale() As Boolean

        Dim dr_preferences_locale As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_locale = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_locale WHERE 1=2;",
                                                        CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_locale = New DataSet()
        ' WHERE 1=2 matches no rows, so Fill yields an empty table that still carries the
        ' preferences_locale columns for NewRow.
        _da_preferences_locale.Fill(_ds_preferences_locale)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_locale)

        '----------------------------------------------------------
        '-- Create new row in DB ----
        '----------------------------------------------------------
        dr_preferences_locale = _ds_preferences_locale.Tables(0).NewRow
        dr_preferences_locale.BeginEdit()
        ' A Guid compared with Nothing is compared with Guid.Empty, so an id left unset or set to
        ' Guid.Empty is not copied into the row.
        If _preferences_locale_id <> Nothing Then dr_preferences_locale("preferences_locale_id") = _preferences_locale_id
        ' Only a string that is Nothing is skipped. Any other string value is copied as it is.
        If _phone_number_format IsNot Nothing Then dr_preferences_locale("phone_number_format") = _phone_number_format
        ' On a nullable, IsNot Nothing checks HasValue. For example, phone_number_split_extension
        ' set to 0 has a value and is written, while on a fresh object the column is left out.
        If _phone_number_split_extension IsNot Nothing Then dr_preferences_locale("phone_number_split_extension") = _phone_number_split_extension
        If _currency_format IsNot Nothing Then dr_preferences_locale("currency_format") = _currency_format
        If _date_format IsNot Nothing Then dr_preferences_locale("date_format") = _date_format
        If _time_format IsNot Nothing Then dr_preferences_locale("time_format") = _time_format
        If _test_phone_format IsNot Nothing Then dr_preferences_locale("test_phone_format") = _test_phone_format
        If _test_currency_format IsNot Nothing Then dr_preferences_locale("test_currency_format") = _test_currency_format
        If _test_date_format IsNot Nothing Then dr_preferences_locale("test_date_format") = _test_date_format
        If _test_time_format_hours IsNot Nothing Then dr_preferences_locale("test_time_format_hours") = _test_time_format_hours
        If _test_time_format_minutes IsNot Nothing Then dr_preferences_locale("test_time_format_minutes") = _test_time_format_minutes
        If _ol_client_id IsNot Nothing Then dr_preferences_locale("ol_client_id") = _ol_client_id
        If _contact_name_display_format IsNot Nothing Then dr_preferences_locale("contact_name_display_format") = _contact_name_display_format
        If _test_first_name IsNot Nothing Then dr_preferences_locale("test_first_name") = _test_first_name
        If _test_middle_initial IsNot Nothing Then dr_preferences_locale("test_middle_initial") = _test_middle_initial
        If _test_last_name IsNot Nothing Then dr_preferences_locale("test_last_name") = _test_last_name
        If _test_login_name IsNot Nothing Then dr_preferences_locale("test_login_name") = _test_login_name
        If _currency_locale IsNot Nothing Then dr_preferences_locale("currency_locale") = _currency_locale
        If _user_name_display_format IsNot Nothing Then dr_preferences_locale("user_name_display_format") = _user_name_display_format
        If _flag_use_no_phone_format IsNot Nothing Then dr_preferences_locale("flag_use_no_phone_format") = _flag_use_no_phone_format


        ' EndEdit commits the assigned values before the row joins the table.
        dr_preferences_locale.EndEdit()


        ' Adding the row to the table gives it the Added state that Update looks for. A row from
        ' NewRow alone is detached and would not be sent.
        _ds_preferences_locale.Tables(0).Rows.Add(dr_preferences_locale)
        ' The builder's INSERT runs here, so the locale row is in the database before the link
        ' steps below.
        _da_preferences_locale.Update(_ds_preferences_locale)

        Dim ls_sql As String
        ' Finds the client's preferences row by the session value "gs_ol_client", which is placed
        ' into the SQL text as it stands. TOP(1) means only one pref_id is used, even if the
        ' client has several rows.
        ls_sql = "SELECT TOP(1) pref_id FROM preferences WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & ";"
        ' Runs on the same session connection. The result is held as a String and tested below
        ' before any Guid is made from it.
        Dim ls_pref_id As String = gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
        Dim preference_obj As LorleNia.preferences = New LorleNia.preferences()
        ' The link carries _preferences_locale_id as it stands, so if it was never set the link is
        ' Guid.Empty.
        preference_obj.preferences_locale_id = _preferences_locale_id
        If ls_pref_id <> "" Then
            ' A returned id is parsed back into a Guid and that preferences row is updated.
            ' Guid.Parse throws if the text is not a Guid.
            preference_obj.Update_preferences(Guid.Parse(ls_pref_id))
        Else
            ' No preferences row was found, so one is created with a fresh Guid as pref_id and
            ' only preferences_locale_id set on the object.
            preference_obj.pref_id = System.Guid.NewGuid
            preference_obj.Insert_preferences()
        End If

        '----------------------------------------------------------
        '-- Return ----
        '----------------------------------------------------------
        Return True

    End Function

    ''' <summary>
    ''' Loads the row with this id, overwrites only the columns whose fields are set, and saves it.
    ''' Unset fields keep their stored values, so no column can be cleared to NULL here. Unlike
    ''' Insert, this method leaves the preferences link alone.
    ''' </summary>
    Public Function Update_preferences_locale(ByVal p_id As Guid) As Boolean

        Dim dr_preferences_locale As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_locale = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_locale WHERE preferences_locale_id = '" & p_id.ToString & "';",
                                                      CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_locale = New DataSet()
        ' Only the first returned row is edited below.
        _da_preferences_locale.Fill(_ds_preferences_locale)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_locale)

        '----------------------------------------------------------
        '-- Update Row ----
        '----------------------------------------------------------
        If _ds_preferences_locale.Tables(0).Rows.Count = 0 Then
            ' No row matches p_id, so nothing is written and False is returned.
            Return False
        Else
            dr_preferences_locale = _ds_preferences_locale.Tables(0).Rows(0)
            dr_preferences_locale.BeginEdit()
            ' A non-empty id that differs from p_id rewrites the row's own preferences_locale_id.
            If _preferences_locale_id <> Nothing Then dr_preferences_locale("preferences_locale_id") = _preferences_locale_id
            If _phone_number_format IsNot Nothing Then dr_preferences_locale("phone_number_format") = _phone_number_format
            If _phone_number_split_extension IsNot Nothing Then dr_preferences_locale("phone_number_split_extension") = _phone_number_split_extension
            If _currency_format IsNot Nothing Then dr_preferences_locale("currency_format") = _currency_format
            If _date_format IsNot Nothing Then dr_preferences_locale("date_format") = _date_format
            If _time_format IsNot Nothing Then dr_preferences_locale("time_format") = _time_format
            If _test_phone_format IsNot Nothing Then dr_preferences_locale("test_phone_format") = _test_phone_format
            If _test_currency_format IsNot Nothing Then dr_preferences_locale("test_currency_format") = _test_currency_format
            If _test_date_format IsNot Nothing Then dr_preferences_locale("test_date_format") = _test_date_format
            If _test_time_format_hours IsNot Nothing Then dr_preferences_locale("test_time_format_hours") = _test_time_format_hours
            If _test_time_format_minutes IsNot Nothing Then dr_preferences_locale("test_time_format_minutes") = _test_time_format_minutes
            If _ol_client_id IsNot Nothing Then dr_preferences_locale("ol_client_id") = _ol_client_id
            If _contact_name_display_format IsNot Nothing Then dr_preferences_locale("contact_name_display_format") = _contact_name_display_format
            If _test_first_name IsNot Nothing Then dr_preferences_locale("test_first_name") = _test_first_name
            If _test_middle_initial IsNot Nothing Then dr_preferences_locale("test_middle_initial") = _test_middle_initial
            If _test_last_name IsNot Nothing Then dr_preferences_locale("test_last_name") = _test_last_name
            If _test_login_name IsNot Nothing Then dr_preferences_locale("test_login_name") = _test_login_name
            If _currency_locale IsNot Nothing Then dr_preferences_locale("currency_locale") = _currency_locale
            If _user_name_display_format IsNot Nothing Then dr_preferences_locale("user_name_display_format") = _user_name_display_format

            If _flag_use_no_phone_format IsNot Nothing Then dr_preferences_locale("flag_use_no_phone_format") = _flag_use_no_phone_format
            dr_preferences_locale.EndEdit()
            ' Runs the builder's UPDATE for the modified row. Under the builder's default
            ' concurrency check, a row changed in the database since Fill raises a
            ' DBConcurrencyException instead of returning False.
            _da_preferences_locale.Update(_ds_preferences_locale)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes by id through SQLNative.ExecuteSql and returns its result. The object's fields are
    ''' not used, and this method does not touch any preferences row linked to this id.
    ''' </summary>
    Public Function Delete_preferences_locale(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        Dim l_preferences_locale As SQLNative
        ls_sql = "DELETE FROM preferences_locale WHERE preferences_locale_id = '" & p_id.ToString & "';"
        l_preferences_locale = New SQLNative
        Return l_preferences_locale.ExecuteSql(ls_sql, False)
    End Function

End Class
