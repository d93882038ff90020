' Maps one row of the preferences_printer table onto an object: an id, ol_client_id, and the three
' strings standard_label, standard_paper and standard_envelope. Fields begin unset through
' fpSetVariableToNothing. Insert_preferences_printer adds a row and Update_preferences_printer
' overwrites the row found by id, both copying only fields that have been set, through a
' SqlDataAdapter and SqlCommandBuilder on the session connection "cnGlobal".
' Delete_preferences_printer removes a row by id through SQLNative.
Imports System.Web

Public Class preferences_printer
    '************************************************************************************************
    '* Object: preferences_printer
    '* Table: preferences_printer
    '* Primary Key: preferences_printer_id
    '* Description: preferences printer
    '************************************************************************************************

    '************************************************************************************************
    'Attributes
    '************************************************************************************************
    '-- Class Specific Variables ----
    Private _ds_preferences_printer As DataSet
    Private _da_preferences_printer As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Kept in a field so the builder stays attached to the adapter until Update, which relies on
    ''' the INSERT and UPDATE commands the builder generates.
    ''' </summary>
    Private _cmdBuilder As SqlClient.SqlCommandBuilder
    '----

    Private _preferences_printer_id As Guid
    ''' <summary>
    ''' "No value" marks this unset, so it is left out of the row until the property assigns
    ''' something, 0 included.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _standard_label As String
    Private _standard_paper As String
    Private _standard_envelope As String


    '************************************************************************************************
    'Constructor
    '************************************************************************************************
    Sub New()
        ' Starts all five fields unset, so only columns assigned later are written.
        fpSetVariableToNothing()
    End Sub

#Region "Properties Definition"

    '----------------------------------------------------------
    '-- Get / Set values for preferences_printer_id ----
    '----------------------------------------------------------
    Public Property preferences_printer_id() As Guid
        Get
            Return _preferences_printer_id
        End Get
        Set(ByVal Value As Guid)
            _preferences_printer_id = Value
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
            ' Any Integer given here becomes a set value that Insert and Update will write.
            _ol_client_id = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for standard_label ----
    '----------------------------------------------------------
    Public Property standard_label() As String
        Get
            Return _standard_label
        End Get
        Set(ByVal Value As String)
            _standard_label = Value
        End Set
    End Property

    '----------------------------------------------------------
    '-- Get / Set values for standard_paper ----
    '----------------------------------------------------------
    Public Property standard_paper() As String
        Get
            Return _standard_paper
        End Get
        Set(ByVal Value As String)
            _standard_paper = Value
        End Set
    End Property

    Public Property standard_envelope() As String
        Get
            Return _standard_envelope
        End Get
        Set(ByVal Value As String)
            _standard_envelope = Value
        End Set
    End Property


#End Region

    '************************************************************************************************
    'Private methods
    '************************************************************************************************
    Private Sub fpSetVariableToNothing()
        ' The Guid becomes Guid.Empty, the nullable loses its value and the strings become null
        ' references. These are the markers the write methods test.
        _preferences_printer_id = Nothing
        _ol_client_id = Nothing
        _standard_label = Nothing
        _standard_paper = Nothing
        _standard_envelope = Nothing
    End Sub

    ''' <summary>
    ''' Adds one row from the set fields. True is the only return, so database errors arrive as
    ''' exceptions.
    ''' </summary>
    Public Function Insert_preferences_printer() As Boolean

        Dim dr_preferences_printer As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_printer = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_printer WHERE 1=2;",
                                                        CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_printer = New DataSet()
        ' WHERE 1=2 returns no rows but still gives the table its preferences_printer columns,
        ' which NewRow copies.
        _da_preferences_printer.Fill(_ds_preferences_printer)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_printer)

        '----------------------------------------------------------
        '-- Create new row in DB ----
        '----------------------------------------------------------
        dr_preferences_printer = _ds_preferences_printer.Tables(0).NewRow
        dr_preferences_printer.BeginEdit()
        ' Comparing a Guid with Nothing compares it with Guid.Empty, so an unset id is not copied.
        If _preferences_printer_id <> Nothing Then dr_preferences_printer("preferences_printer_id") = _preferences_printer_id
        If _ol_client_id IsNot Nothing Then dr_preferences_printer("ol_client_id") = _ol_client_id
        ' Only a string that is Nothing is skipped. Each of the three string columns is copied on
        ' its own test.
        If _standard_label IsNot Nothing Then dr_preferences_printer("standard_label") = _standard_label
        If _standard_paper IsNot Nothing Then dr_preferences_printer("standard_paper") = _standard_paper
        If _standard_envelope IsNot Nothing Then dr_preferences_printer("standard_envelope") = _standard_envelope
        dr_preferences_printer.EndEdit()
        ' Adding the row marks it Added, so the following Update sends it with the builder's
        ' INSERT.
        _ds_preferences_printer.Tables(0).Rows.Add(dr_preferences_printer)
        _da_preferences_printer.Update(_ds_preferences_printer)


        '----------------------------------------------------------
        '-- Return ----
        '----------------------------------------------------------
        Return True

    End Function

    ''' <summary>
    ''' Loads the row with this id, overwrites only columns whose fields are set, and saves it.
    ''' Unset fields keep their stored values.
    ''' </summary>
    Public Function Update_preferences_printer(ByVal p_id As Guid) As Boolean

        Dim dr_preferences_printer As DataRow    'define data row variable for table 
        '----------------------------------------------------------
        '-- Initialize Data Table ----
        '----------------------------------------------------------

        _da_preferences_printer = New SqlClient.SqlDataAdapter("SELECT * FROM preferences_printer WHERE preferences_printer_id = '" & p_id.ToString & "';",
                                                      CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences_printer = New DataSet()
        _da_preferences_printer.Fill(_ds_preferences_printer)

        '----------------------------------------------------------
        '-- Initialize command Builder ----
        '----------------------------------------------------------
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences_printer)

        '----------------------------------------------------------
        '-- Update Row ----
        '----------------------------------------------------------
        If _ds_preferences_printer.Tables(0).Rows.Count = 0 Then
            ' No row matches p_id, so nothing is written and False is returned.
            Return False
        Else
            dr_preferences_printer = _ds_preferences_printer.Tables(0).Rows(0)
            dr_preferences_printer.BeginEdit()
            ' A non-empty id other than p_id rewrites the row's own preferences_printer_id.
            If _preferences_printer_id <> Nothing Then dr_preferences_printer("preferences_printer_id") = _preferences_printer_id
            If _ol_client_id IsNot Nothing Then dr_preferences_printer("ol_client_id") = _ol_client_id
            If _standard_label IsNot Nothing Then dr_preferences_printer("standard_label") = _standard_label
            If _standard_paper IsNot Nothing Then dr_preferences_printer("standard_paper") = _standard_paper
            If _standard_envelope IsNot Nothing Then dr_preferences_printer("standard_envelope") = _standard_envelope
            dr_preferences_printer.EndEdit()
            ' Under the builder's default concurrency check, a row changed in the database since
            ' Fill raises a DBConcurrencyException here.
            _da_preferences_printer.Update(_ds_preferences_printer)

            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes by id through SQLNative.ExecuteSql and returns its result, without using the
    ''' object's fields.
    ''' </summary>
    Public Function Delete_preferences_printer(ByVal p_id As Guid) As Boolean
        Dim ls_sql As String
        Dim l_summary As SQLNative
        ls_sql = "DELETE FROM preferences_printer WHERE preferences_printer_id = '" & p_id.ToString & "';"
        l_summary = New SQLNative
        Return l_summary.ExecuteSql(ls_sql, False)
    End Function

End Class
