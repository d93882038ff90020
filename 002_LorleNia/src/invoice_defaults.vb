' Maps one row of the invoice_defaults table onto properties and saves it through ADO.NET. Callers
' assign the properties to persist and then call Insert to add a row, or Update with an id to
' change an existing one. Both methods load a DataSet through the session connection stored under
' cnGlobal, copy only assigned fields into a DataRow, and let a SqlCommandBuilder generate the
' statement the adapter executes. Delete builds a DELETE for one id and hands it to SQLNative.
' Field values persist on the instance between calls, and only the constructor resets them.
Option Strict Off

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Three fields hold Guid values: the row id, payment_terms_days and invoice_report. Their unset
''' state is Guid.Empty, not Nothing, and every save check is written to match that.
''' </summary>
Public Class invoice_defaults

    '   Variable Declarations

    Private _ds_invoice_defaults As DataSet
    Private _da_invoice_defaults As SqlDataAdapter
    ''' <summary>
    ''' Each Insert or Update call builds a new adapter, DataSet and builder and stores them here.
    ''' The builder must remain attached to the adapter until the adapter's Update finishes.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder

    '   Class Properties

    Private _expense_markup As Double?
    ''' <summary>
    ''' Nullable so the save methods can tell unset, which they skip, from an assigned 0.0, which
    ''' they write.
    ''' </summary>
    Private _billing_eff_target_prcnt As Double?
    ''' <summary>
    ''' Guid.Empty marks this id as unset. Insert then leaves the id column out of the new row.
    ''' </summary>
    Private _invoice_defaults_id As Guid
    Private _ol_client_id As Integer?
    ''' <summary>
    ''' Declared as a Guid despite its name. Both save methods skip it while it equals Guid.Empty.
    ''' </summary>
    Private _payment_terms_days As Guid
    ''' <summary>
    ''' The nullable Integer fields follow the same rule: Nothing means the column is left alone,
    ''' and any assigned value, 0 included, is written.
    ''' </summary>
    Private _slips_require_approval As Integer?
    Private _timer_round_to_minutes As Integer?
    Private _expense_markup_use_percent As Integer?
    Private _start_of_week_day_number As Integer?
    Private _flag_show_header_footer As Integer?
    Private _invoice_balance_due As Integer?
    Private _flag_inv_incmplt_slips_time As Integer?
    Private _flag_inv_incmplt_slips_expense As Integer?
    Private _interest_terms_days As Integer?
    ''' <summary>
    ''' Also a Guid, skipped by Insert and Update while it is Guid.Empty.
    ''' </summary>
    Private _invoice_report As Guid
    Private _pref_invoice_output As Integer?
    ''' <summary>
    ''' String fields count as unset only while Nothing. Any assigned string is written.
    ''' </summary>
    Private _invoice_number As String
    Private _billing_period_timespan As String
    Private _invoice_output_method As String
    Private _invoices_path_pc As String
    Private _invoices_path_mac As String

    Public Sub New()
        ' Leaves every field unset, so a fresh instance writes only the columns that are later
        ' assigned.
        fpSetVariableToNothing()
    End Sub

    '   Properties - get/set values for the DB fields

    Public Property expense_markup() As Double
        Get
            ' Option Strict Off lets the Double? field narrow to Double here and in the other
            ' numeric getters.
            Return _expense_markup
        End Get
        Set(ByVal Value As Double)
            ' Assigning through any setter gives the field a value, so the column is written on
            ' the next save.
            _expense_markup = Value
        End Set
    End Property

    Public Property billing_eff_target_prcnt() As Double
        Get
            Return _billing_eff_target_prcnt
        End Get
        Set(ByVal Value As Double)
            _billing_eff_target_prcnt = Value
        End Set
    End Property

    Public Property invoice_defaults_id() As Guid
        Get
            Return _invoice_defaults_id
        End Get
        Set(ByVal Value As Guid)
            _invoice_defaults_id = Value
        End Set
    End Property

    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property

    Public Property payment_terms_days() As Guid
        Get
            ' Returns Guid.Empty when nothing was assigned.
            Return _payment_terms_days
        End Get
        Set(ByVal Value As Guid)
            _payment_terms_days = Value
        End Set
    End Property

    Public Property slips_require_approval() As Integer
        Get
            Return _slips_require_approval
        End Get
        Set(ByVal Value As Integer)
            _slips_require_approval = Value
        End Set
    End Property

    Public Property timer_round_to_minutes() As Integer
        Get
            Return _timer_round_to_minutes
        End Get
        Set(ByVal Value As Integer)
            _timer_round_to_minutes = Value
        End Set
    End Property

    Public Property expense_markup_use_percent() As Integer
        Get
            Return _expense_markup_use_percent
        End Get
        Set(ByVal Value As Integer)
            _expense_markup_use_percent = Value
        End Set
    End Property

    Public Property start_of_week_day_number() As Integer
        Get
            Return _start_of_week_day_number
        End Get
        Set(ByVal Value As Integer)
            _start_of_week_day_number = Value
        End Set
    End Property

    Public Property flag_show_header_footer() As Integer
        Get
            Return _flag_show_header_footer
        End Get
        Set(ByVal Value As Integer)
            _flag_show_header_footer = Value
        End Set
    End Property

    Public Property invoice_balance_due() As Integer
        Get
            Return _invoice_balance_due
        End Get
        Set(ByVal Value As Integer)
            _invoice_balance_due = Value
        End Set
    End Property

    Public Property flag_inv_incmplt_slips_time() As Integer
        Get
            Return _flag_inv_incmplt_slips_time
        End Get
        Set(ByVal Value As Integer)
            _flag_inv_incmplt_slips_time = Value
        End Set
    End Property

    Public Property flag_inv_incmplt_slips_expense() As Integer
        Get
            Return _flag_inv_incmplt_slips_expense
        End Get
        Set(ByVal Value As Integer)
            _flag_inv_incmplt_slips_expense = Value
        End Set
    End Property

    Public Property interest_terms_days() As Integer
        Get
            Return _interest_terms_days
        End Get
        Set(ByVal Value As Integer)
            _interest_terms_days = Value
        End Set
    End Property

    Public Property invoice_report() As Guid
        Get
            Return _invoice_report
        End Get
        Set(ByVal Value As Guid)
            _invoice_report = Value
        End Set
    End Property

    Public Property pref_invoice_output() As Integer
        Get
            Return _pref_invoice_output
        End Get
        Set(ByVal Value As Integer)
            _pref_invoice_output = Value
        End Set
    End Property

    Public Property invoice_number() As String
        Get
            Return _invoice_number
        End Get
        Set(ByVal Value As String)
            _invoice_number = Value
        End Set
    End Property

    Public Property billing_period_timespan() As String
        Get
            Return _billing_period_timespan
        End Get
        Set(ByVal Value As String)
            _billing_period_timespan = Value
        End Set
    End Property

    Public Property invoice_output_method() As String
        Get
            Return _invoice_output_method
        End Get
        Set(ByVal Value As String)
            _invoice_output_method = Value
        End Set
    End Property

    Public Property invoices_path_pc() As String
        Get
            Return _invoices_path_pc
        End Get
        Set(ByVal Value As String)
            _invoices_path_pc = Value
        End Set
    End Property

    Public Property invoices_path_mac() As String
        Get
            Return _invoices_path_mac
        End Get
        Set(ByVal Value As String)
            _invoices_path_mac = Value
        End Set
    End Property

    '   Methods

    Private Sub fpSetVariableToNothing()

        ' Nothing clears the nullable and string fields and sets the three Guid fields to
        ' Guid.Empty.
        _expense_markup = Nothing
        _billing_eff_target_prcnt = Nothing
        _invoice_defaults_id = Nothing
        _ol_client_id = Nothing
        _payment_terms_days = Nothing
        _slips_require_approval = Nothing
        _timer_round_to_minutes = Nothing
        _expense_markup_use_percent = Nothing
        _start_of_week_day_number = Nothing
        _flag_show_header_footer = Nothing
        _invoice_balance_due = Nothing
        _flag_inv_incmplt_slips_time = Nothing
        _flag_inv_incmplt_slips_expense = Nothing
        _interest_terms_days = Nothing
        _invoice_report = Nothing
        _pref_invoice_output = Nothing
        _invoice_number = Nothing
        _billing_period_timespan = Nothing
        _invoice_output_method = Nothing
        _invoices_path_pc = Nothing
        _invoices_path_mac = Nothing

    End Sub

    ''' <summary>
    ''' Adds one row built from the assigned fields. It returns True when it finishes, and failures
    ''' from Fill or the adapter's Update come out as exceptions.
    ''' </summary>
    Public Function Insert() As Boolean

        '   Open connection to the database

        _da_invoice_defaults = New SqlDataAdapter("SELECT * FROM invoice_defaults WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        '   Build Insert,Delete,Update command automatically by the CommandBuilder

        _ds_invoice_defaults = New DataSet()
        ' The query's WHERE 1=2 returns no rows, so Fill only creates table 0 with the columns of
        ' invoice_defaults. That schema is what NewRow and the command builder rely on.
        _da_invoice_defaults.Fill(_ds_invoice_defaults)
        ' The builder attaches to the adapter and supplies the INSERT that the adapter's Update
        ' uses. It has to exist before that call.
        _cmdBuilder = New SqlCommandBuilder(_da_invoice_defaults)

        ' Columns in the new row start as DBNull unless one of the checks below assigns them.
        Dim newRow As DataRow = _ds_invoice_defaults.Tables(0).NewRow()

        newRow.BeginEdit()

        ' Each nullable check tests for a value. If only expense_markup and invoice_number were
        ' assigned, those are the only two columns that receive values here.
        If Not _expense_markup Is Nothing Then newRow("expense_markup") = _expense_markup
        If Not _billing_eff_target_prcnt Is Nothing Then newRow("billing_eff_target_prcnt") = _billing_eff_target_prcnt
        ' Comparing a Guid with Nothing compares it with Guid.Empty, so an id left unassigned is
        ' not put into the row.
        If _invoice_defaults_id <> Nothing Then newRow("invoice_defaults_id") = _invoice_defaults_id
        If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
        ' The same Guid.Empty test applies to payment_terms_days and invoice_report below.
        If _payment_terms_days <> Nothing Then newRow("payment_terms_days") = _payment_terms_days
        If Not _slips_require_approval Is Nothing Then newRow("slips_require_approval") = _slips_require_approval
        If Not _timer_round_to_minutes Is Nothing Then newRow("timer_round_to_minutes") = _timer_round_to_minutes
        If Not _expense_markup_use_percent Is Nothing Then newRow("expense_markup_use_percent") = _expense_markup_use_percent
        If Not _start_of_week_day_number Is Nothing Then newRow("start_of_week_day_number") = _start_of_week_day_number
        If Not _flag_show_header_footer Is Nothing Then newRow("flag_show_header_footer") = _flag_show_header_footer
        If Not _invoice_balance_due Is Nothing Then newRow("invoice_balance_due") = _invoice_balance_due
        If Not _flag_inv_incmplt_slips_time Is Nothing Then newRow("flag_inv_incmplt_slips_time") = _flag_inv_incmplt_slips_time
        If Not _flag_inv_incmplt_slips_expense Is Nothing Then newRow("flag_inv_incmplt_slips_expense") = _flag_inv_incmplt_slips_expense
        If Not _interest_terms_days Is Nothing Then newRow("interest_terms_days") = _interest_terms_days
        If _invoice_report <> Nothing Then newRow("invoice_report") = _invoice_report
        If Not _pref_invoice_output Is Nothing Then newRow("pref_invoice_output") = _pref_invoice_output
        If Not _invoice_number Is Nothing Then newRow("invoice_number") = _invoice_number
        If Not _billing_period_timespan Is Nothing Then newRow("billing_period_timespan") = _billing_period_timespan
        If Not _invoice_output_method Is Nothing Then newRow("invoice_output_method") = _invoice_output_method
        If Not _invoices_path_pc Is Nothing Then newRow("invoices_path_pc") = _invoices_path_pc
        If Not _invoices_path_mac Is Nothing Then newRow("invoices_path_mac") = _invoices_path_mac

        newRow.EndEdit()

        ' Adding the row marks it Added, and Added rows are what the generated INSERT is run for.
        _ds_invoice_defaults.Tables(0).Rows.Add(newRow)

        '   This actually performs the insertion to the database.
        _da_invoice_defaults.Update(_ds_invoice_defaults)

        Return True

    End Function

    ''' <summary>
    ''' Changes the row whose invoice_defaults_id matches p_id. It returns False when the SELECT
    ''' finds no row, and True after writing the edited row.
    ''' </summary>
    Public Function Update(ByVal p_id As Guid) As Boolean

        '   Open connection to the database

        _da_invoice_defaults = New SqlDataAdapter("SELECT * FROM invoice_defaults WHERE invoice_defaults_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        '   Build Insert,Delete,Update command automatically by the CommandBuilder

        _ds_invoice_defaults = New DataSet()
        ' p_id is placed in the SELECT in its hyphenated string form, which SQL Server compares
        ' with the uniqueidentifier column.
        _da_invoice_defaults.Fill(_ds_invoice_defaults)
        ' The builder can only derive an UPDATE when the selected columns include a primary key or
        ' a unique column.
        _cmdBuilder = New SqlCommandBuilder(_da_invoice_defaults)

        ' With no matching row there is nothing to edit, so the method returns before anything is
        ' written.
        If _ds_invoice_defaults.Tables(0).Rows.Count = 0 Then

            Return False

        Else

            ' Only the first returned row is edited.
            Dim updateRow As DataRow = _ds_invoice_defaults.Tables(0).Rows(0)

            updateRow.BeginEdit()

            ' Columns whose fields are unset keep the values just loaded from the database. Only
            ' assigned fields overwrite them.
            If Not _expense_markup Is Nothing Then updateRow("expense_markup") = _expense_markup
            If Not _billing_eff_target_prcnt Is Nothing Then updateRow("billing_eff_target_prcnt") = _billing_eff_target_prcnt
            ' If the id field holds a Guid other than p_id, the loaded row's id column is changed
            ' to that Guid.
            If _invoice_defaults_id <> Nothing Then updateRow("invoice_defaults_id") = _invoice_defaults_id
            If Not _ol_client_id Is Nothing Then updateRow("ol_client_id") = _ol_client_id
            If _payment_terms_days <> Nothing Then updateRow("payment_terms_days") = _payment_terms_days
            If Not _slips_require_approval Is Nothing Then updateRow("slips_require_approval") = _slips_require_approval
            If Not _timer_round_to_minutes Is Nothing Then updateRow("timer_round_to_minutes") = _timer_round_to_minutes
            If Not _expense_markup_use_percent Is Nothing Then updateRow("expense_markup_use_percent") = _expense_markup_use_percent
            If Not _start_of_week_day_number Is Nothing Then updateRow("start_of_week_day_number") = _start_of_week_day_number
            If Not _flag_show_header_footer Is Nothing Then updateRow("flag_show_header_footer") = _flag_show_header_footer
            If Not _invoice_balance_due Is Nothing Then updateRow("invoice_balance_due") = _invoice_balance_due
            If Not _flag_inv_incmplt_slips_time Is Nothing Then updateRow("flag_inv_incmplt_slips_time") = _flag_inv_incmplt_slips_time
            If Not _flag_inv_incmplt_slips_expense Is Nothing Then updateRow("flag_inv_incmplt_slips_expense") = _flag_inv_incmplt_slips_expense
            If Not _interest_terms_days Is Nothing Then updateRow("interest_terms_days") = _interest_terms_days
            If _invoice_report <> Nothing Then updateRow("invoice_report") = _invoice_report
            If Not _pref_invoice_output Is Nothing Then updateRow("pref_invoice_output") = _pref_invoice_output
            If Not _invoice_number Is Nothing Then updateRow("invoice_number") = _invoice_number
            If Not _billing_period_timespan Is Nothing Then updateRow("billing_period_timespan") = _billing_period_timespan
            If Not _invoice_output_method Is Nothing Then updateRow("invoice_output_method") = _invoice_output_method
            If Not _invoices_path_pc Is Nothing Then updateRow("invoices_path_pc") = _invoices_path_pc
            If Not _invoices_path_mac Is Nothing Then updateRow("invoices_path_mac") = _invoices_path_mac

            ' EndEdit commits the changes to the row, which is then marked Modified so the
            ' adapter's Update sends the generated UPDATE for it.
            updateRow.EndEdit()

            '   This actually performs the updating to the database.
            _da_invoice_defaults.Update(_ds_invoice_defaults)

            Return True

        End If

    End Function

    ''' <summary>
    ''' Builds a DELETE for one id and returns the result of SQLNative.ExecuteSql unchanged. Nothing
    ''' here checks that the row existed.
    ''' </summary>
    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim l_sql As String
        Dim l_native As SQLNative

        ' The Guid goes into quotes in hyphenated form, matching the way Update selects the row.
        l_sql = "DELETE FROM invoice_defaults WHERE invoice_defaults_id = '" & p_id.ToString & "';"

        l_native = New SQLNative

        Return l_native.ExecuteSql(l_sql, False)

    End Function

End Class
