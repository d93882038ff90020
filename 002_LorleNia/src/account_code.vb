' Maps one row of the account_code table onto properties and writes it back through ADO.NET.
' Callers set the properties they want saved and then call Insert, or Update with a row id. Both
' methods fill a DataSet through the connection kept in the session under cnGlobal, copy only the
' fields that were set onto a DataRow, and let a SqlCommandBuilder produce the SQL that the
' adapter runs. Delete passes a DELETE statement to SQLNative. The shared
' gf_GetAccountCodeBillRate reads one row's billing columns on its own connection and uses no
' instance state.
Option Strict Off

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' An instance keeps its field values between calls. Only the constructor clears them, so calling
''' Insert or Update again on the same instance writes the same values again.
''' </summary>
Public Class account_code

    '   Variable Declarations

    Private _ds_account_code As DataSet
    Private _da_account_code As SqlDataAdapter
    ''' <summary>
    ''' These three are replaced on every Insert or Update call. The builder must stay attached to
    ''' the adapter until the adapter's Update has run, because that is when it supplies the
    ''' generated INSERT or UPDATE command.
    ''' </summary>
    Private _cmdBuilder As SqlCommandBuilder

    '   Class Properties

    Private _modify_date As DateTime?
    ''' <summary>
    ''' The numeric and date fields are nullable so that Nothing means the field was not set. Insert
    ''' and Update then skip that column instead of writing zero into it.
    ''' </summary>
    Private _default_amount As Double?
    Private _cost_rate As Double?
    ''' <summary>
    ''' A Guid is not nullable, so Nothing here means Guid.Empty, and the save methods treat
    ''' Guid.Empty as not set.
    ''' </summary>
    Private _account_code_id As Guid
    Private _ol_client_id As Integer?
    Private _default_quantity As Integer?
    Private _mark_up As Integer?
    Private _emp_reimbursable As Integer?
    Private _account_type As String
    Private _name As String
    Private _code As String
    Private _qblinkid As String

    ''' <summary>
    ''' Starts with every field unset, so a fresh instance writes only the columns the caller
    ''' assigns.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub

    '   Properties - get/set values for the DB fields

    Public Property modify_date() As DateTime
        Get
            ' The field is DateTime? but the property is DateTime. Option Strict Off allows this
            ' implicit narrowing here and in the other numeric getters.
            Return _modify_date
        End Get
        Set(ByVal Value As DateTime)
            ' Any assignment through a property gives the field a value, so that column is written
            ' on the next Insert or Update.
            _modify_date = Value
        End Set
    End Property

    Public Property default_amount() As Double
        Get
            Return _default_amount
        End Get
        Set(ByVal Value As Double)
            _default_amount = Value
        End Set
    End Property

    Public Property cost_rate() As Double
        Get
            Return _cost_rate
        End Get
        Set(ByVal Value As Double)
            _cost_rate = Value
        End Set
    End Property

    Public Property account_code_id() As Guid
        Get
            Return _account_code_id
        End Get
        Set(ByVal Value As Guid)
            _account_code_id = Value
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

    Public Property default_quantity() As Integer
        Get
            Return _default_quantity
        End Get
        Set(ByVal Value As Integer)
            _default_quantity = Value
        End Set
    End Property

    Public Property mark_up() As Integer
        Get
            Return _mark_up
        End Get
        Set(ByVal Value As Integer)
            _mark_up = Value
        End Set
    End Property

    Public Property emp_reimbursable() As Integer
        Get
            Return _emp_reimbursable
        End Get
        Set(ByVal Value As Integer)
            _emp_reimbursable = Value
        End Set
    End Property

    Public Property account_type() As String
        Get
            Return _account_type
        End Get
        Set(ByVal Value As String)
            _account_type = Value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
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

    '   Methods

    Private Sub fpSetVariableToNothing()

        ' Nothing clears each nullable and string field and sets the Guid field to Guid.Empty.
        _modify_date = Nothing
        _default_amount = Nothing
        _cost_rate = Nothing
        _account_code_id = Nothing
        _ol_client_id = Nothing
        _default_quantity = Nothing
        _mark_up = Nothing
        _emp_reimbursable = Nothing
        _account_type = Nothing
        _name = Nothing
        _code = Nothing
        _qblinkid = Nothing

    End Sub

    ''' <summary>
    ''' Returns True whenever it runs to the end. Errors raised by Fill or by the adapter's Update
    ''' come out as exceptions, not as False.
    ''' </summary>
    Public Function Insert() As Boolean

        '   Open connection to the database

        _da_account_code = New SqlDataAdapter("SELECT * FROM account_code WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        '   Build Insert,Delete,Update command automatically by the CommandBuilder

        _ds_account_code = New DataSet()
        ' The query's WHERE 1=2 matches no rows. Fill therefore only builds table 0 with the
        ' table's columns, which gives NewRow its schema and gives the builder a SELECT to derive
        ' the INSERT from.
        _da_account_code.Fill(_ds_account_code)
        ' Creating the builder links it to the adapter so that the Update call below has an INSERT
        ' command to run. It must be created before that call.
        _cmdBuilder = New SqlCommandBuilder(_da_account_code)

        Dim newRow As DataRow = _ds_account_code.Tables(0).NewRow()

        newRow.BeginEdit()

        ' Each check fills a column only when its field was set. For example, if only name and
        ' code were assigned, just those two columns get values and the rest stay at the new row's
        ' defaults.
        If Not _modify_date Is Nothing Then newRow("modify_date") = _modify_date
        If Not _default_amount Is Nothing Then newRow("default_amount") = _default_amount
        If Not _cost_rate Is Nothing Then newRow("cost_rate") = _cost_rate
        ' An id left at Guid.Empty is not placed in the row.
        If _account_code_id <> Nothing Then newRow("account_code_id") = _account_code_id
        If Not _ol_client_id Is Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _default_quantity Is Nothing Then newRow("default_quantity") = _default_quantity
        If Not _mark_up Is Nothing Then newRow("mark_up") = _mark_up
        If Not _emp_reimbursable Is Nothing Then newRow("emp_reimbursable") = _emp_reimbursable
        If Not _account_type Is Nothing Then newRow("account_type") = _account_type
        If Not _name Is Nothing Then newRow("name") = _name
        If Not _code Is Nothing Then newRow("code") = _code
        If Not _qblinkid Is Nothing Then newRow("qblinkid") = _qblinkid

        newRow.EndEdit()

        ' Adding the row marks it Added, and only Added rows are sent with the generated INSERT.
        _ds_account_code.Tables(0).Rows.Add(newRow)

        '   This actually performs the insertion to the database.
        _da_account_code.Update(_ds_account_code)

        Return True

    End Function

    ''' <summary>
    ''' Loads the row whose account_code_id equals p_id, overwrites the columns whose fields are
    ''' set, and writes the row back. If no row matches, it returns False and nothing is written.
    ''' </summary>
    Public Function Update(ByVal p_id As Guid) As Boolean

        '   Open connection to the database

        _da_account_code = New SqlDataAdapter("SELECT * FROM account_code WHERE account_code_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

        '   Build Insert,Delete,Update command automatically by the CommandBuilder

        _ds_account_code = New DataSet()
        ' p_id.ToString gives the hyphenated Guid form, which SQL Server reads as a
        ' uniqueidentifier in the quoted comparison.
        _da_account_code.Fill(_ds_account_code)
        ' The builder derives the UPDATE from this SELECT. To do so it needs the primary key or a
        ' unique column among the selected columns.
        _cmdBuilder = New SqlCommandBuilder(_da_account_code)

        If _ds_account_code.Tables(0).Rows.Count = 0 Then

            Return False

        Else

            ' Only the first returned row is edited.
            Dim updateRow As DataRow = _ds_account_code.Tables(0).Rows(0)

            updateRow.BeginEdit()

            If Not _modify_date Is Nothing Then updateRow("modify_date") = _modify_date
            If Not _default_amount Is Nothing Then updateRow("default_amount") = _default_amount
            If Not _cost_rate Is Nothing Then updateRow("cost_rate") = _cost_rate
            ' If the id field holds a Guid other than p_id, this writes that Guid into the loaded
            ' row's id column.
            If _account_code_id <> Nothing Then updateRow("account_code_id") = _account_code_id
            If Not _ol_client_id Is Nothing Then updateRow("ol_client_id") = _ol_client_id
            If Not _default_quantity Is Nothing Then updateRow("default_quantity") = _default_quantity
            If Not _mark_up Is Nothing Then updateRow("mark_up") = _mark_up
            If Not _emp_reimbursable Is Nothing Then updateRow("emp_reimbursable") = _emp_reimbursable
            If Not _account_type Is Nothing Then updateRow("account_type") = _account_type
            If Not _name Is Nothing Then updateRow("name") = _name
            If Not _code Is Nothing Then updateRow("code") = _code
            If Not _qblinkid Is Nothing Then updateRow("qblinkid") = _qblinkid

            updateRow.EndEdit()

            '   This actually performs the updating to the database.
            _da_account_code.Update(_ds_account_code)

            Return True

        End If

    End Function

    ''' <summary>
    ''' Returns whatever SQLNative.ExecuteSql returns. This method does not check whether a matching
    ''' row existed.
    ''' </summary>
    Public Function Delete(ByVal p_id As Guid) As Boolean
        Dim l_sql As String
        Dim l_native As SQLNative

        l_sql = "DELETE FROM account_code WHERE account_code_id = '" & p_id.ToString & "';"

        l_native = New SQLNative

        Return l_native.ExecuteSql(l_sql, False)

    End Function

    ''' <summary>
    ''' Reads one row's billing values on a connection it creates and disposes itself. The session
    ''' connection and instance fields play no part.
    ''' </summary>
    Public Shared Function gf_GetAccountCodeBillRate(ByVal account_code_id As Guid) As DataTable
        Dim l_Sql As String
        Dim l_SqlConnection As SqlClient.SqlConnection
        Dim l_SqlDataAdapter As SqlClient.SqlDataAdapter
        Dim l_sqlSelectCmd As SqlClient.SqlCommand
        Dim l_dataTable As DataTable
        Dim l_native As SQLNative

        l_native = New SQLNative

        l_SqlConnection = New SqlClient.SqlConnection(l_native.ConnectionString)

        Try

            ' A newly built connection starts closed, so this always opens it, and Fill then uses
            ' the open connection.
            If (l_SqlConnection.State <> ConnectionState.Open) Then l_SqlConnection.Open()

            l_sqlSelectCmd = l_SqlConnection.CreateCommand
            With l_sqlSelectCmd
                ' isnull turns a NULL default_amount, default_quantity or cost_rate into 0, so
                ' callers can read those as numbers. mark_up and emp_reimbursable come back as
                ' stored and may be DBNull.
                .CommandText = "SELECT isnull(default_amount,0) as default_amount, " & _
                        "isnull(default_quantity,0) as default_quantity, " & _
                        "mark_up, emp_reimbursable, isnull(cost_rate,0) as cost_rate " & _
                        "FROM account_code " & _
                        "WHERE account_code_id = @account_code_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing
                .Parameters.Clear()
                ' The Guid is sent as a typed uniqueidentifier parameter instead of being placed
                ' in the SQL text.
                .Parameters.Add(New SqlClient.SqlParameter("@account_code_id", SqlDbType.UniqueIdentifier)).Value = account_code_id
            End With

            l_dataTable = New DataTable("account_code")

            l_SqlDataAdapter = New SqlClient.SqlDataAdapter(l_sqlSelectCmd)
            ' An unknown id gives an empty table named account_code, not Nothing.
            l_SqlDataAdapter.Fill(l_dataTable)
            Return l_dataTable

        Finally
            ' Runs both on success and when an exception is thrown, so the connection is released
            ' either way.
            If Not (l_SqlConnection Is Nothing) Then l_SqlConnection.Dispose()
        End Try

    End Function
End Class
