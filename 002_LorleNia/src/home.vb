' Maps one row of the home table to an object. Callers set the properties, then Insert_home adds a
' row, or Update_home changes the row whose home_id matches; both write only the fields that were
' set. Both save methods take the connection from the session entry cnGlobal and read the table's
' schema or row into a DataSet. A SqlCommandBuilder then produces the SQL that the adapter runs on
' Update. The two delete methods instead send a DELETE through SQLNative, one by home_id and one
' by user_id. Property values stay on the instance, so one object can be filled once and saved
' more than once.
Imports System.Web
Imports System.Data.SqlClient
Public Class home
#Region "Member Variables"
    ''' <summary>
    ''' Each call to Insert_home or Update_home recreates this DataSet, the adapter and the command
    ''' builder. The builder is tied to the adapter, so adapter.Update can generate INSERT and
    ''' UPDATE statements from the SELECT the adapter was given.
    ''' </summary>
    Private _ds_home As DataSet
    Private _da_home As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    '----------------------------------------------
    Private _home_id As Guid
    Private _home_name As String
    Private _home_desc As String
    ''' <summary>
    ''' Nullable so that an unset value can be told apart from 0. Only a field that holds a value is
    ''' copied into the row.
    ''' </summary>
    Private _ol_client_id As Integer?
    Private _user_id As Guid
    Private _flag_system As Integer?
    Private _home_master_formname As String
    Private _home_master_id As Guid
    Private _home_divider_location As Integer?

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Starts with every field unset, so a new object that saves at once writes no columns. The row
    ''' then gets the table's defaults or DBNull.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
#End Region
#Region "Public Properties"
    Public Property home_id() As Guid
        Get
            Return _home_id
        End Get
        Set(value As Guid)
            _home_id = value
        End Set
    End Property
    Public Property home_name() As String
        Get
            Return _home_name
        End Get
        Set(value As String)
            _home_name = value
        End Set
    End Property
    Public Property home_desc() As String
        Get
            Return _home_desc
        End Get
        Set(value As String)
            _home_desc = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the nullable field as a plain Integer. After any assignment, even 0, the
    ''' column is written on insert and update.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(value As Guid)
            _user_id = value
        End Set
    End Property
    Public Property flag_system() As Integer
        Get
            Return _flag_system
        End Get
        Set(value As Integer)
            _flag_system = value
        End Set
    End Property
    Public Property home_master_formname() As String
        Get
            Return _home_master_formname
        End Get
        Set(value As String)
            _home_master_formname = value
        End Set
    End Property
    Public Property home_master_id() As Guid
        Get
            Return _home_master_id
        End Get
        Set(value As Guid)
            _home_master_id = value
        End Set
    End Property
    Public Property home_divider_location() As Integer
        Get
            Return _home_divider_location
        End Get
        Set(value As Integer)
            _home_divider_location = value
        End Set
    End Property
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Guid fields become Guid.Empty, strings become Nothing, and Integer? fields lose their value.
    ''' These are exactly the states the save methods treat as unset.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        '---------------------------------------------------
        _home_id = Nothing
        _home_name = Nothing
        _home_desc = Nothing
        _ol_client_id = Nothing
        _user_id = Nothing
        _flag_system = Nothing
        _home_master_formname = Nothing
        _home_master_id = Nothing
        _home_divider_location = Nothing
    End Sub
    Public Function Insert_home() As Boolean
        Dim cn As SqlConnection
        '---------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' The 1=2 filter returns no rows, but Fill still builds the table's columns. That gives
        ' NewRow the right schema and lets the command builder derive an INSERT.
        _da_home = New SqlDataAdapter("SELECT * FROM home WHERE 1=2;", cn)
        _ds_home = New DataSet
        _da_home.Fill(_ds_home)
        ' Must be created before Update. Without it the adapter has no InsertCommand, and Update
        ' on an added row fails.
        _cmdBuilder = New SqlCommandBuilder(_da_home)
        Dim drCurrent As DataRow = _ds_home.Tables(0).NewRow
        'Save to Database
        drCurrent.BeginEdit()
        ' Comparing a Guid with Nothing compares it with Guid.Empty. So a home_id left at
        ' Guid.Empty is not written, and the column takes whatever the table supplies.
        If _home_id <> Nothing Then drCurrent("home_id") = _home_id
        If _home_name IsNot Nothing Then drCurrent("home_name") = _home_name
        If _home_desc IsNot Nothing Then drCurrent("home_desc") = _home_desc
        If _ol_client_id IsNot Nothing Then drCurrent("ol_client_id") = _ol_client_id
        If _user_id <> Nothing Then drCurrent("user_id") = _user_id
        If _flag_system IsNot Nothing Then drCurrent("flag_system") = _flag_system
        If _home_master_formname IsNot Nothing Then drCurrent("home_master_formname") = _home_master_formname
        If _home_master_id <> Nothing Then drCurrent("home_master_id") = _home_master_id
        If _home_divider_location IsNot Nothing Then drCurrent("home_divider_location") = _home_divider_location
        drCurrent.EndEdit()
        _ds_home.Tables(0).Rows.Add(drCurrent)
        ' Sends the single added row as an INSERT. Errors are not caught, so the function returns
        ' True only when Update did not throw.
        _da_home.Update(_ds_home)
        'Success
        Insert_home = True
    End Function
    Public Function Update_home(ByVal p_id As Guid) As Boolean
        Dim cn As SqlConnection
        Dim drCurrent As DataRow
        '----------------------------------------------------------------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' Loads the row whose key matches p_id. The command builder derives the UPDATE from this
        ' SELECT, which needs the table's key columns in the result.
        _da_home = New SqlDataAdapter("SELECT * FROM home WHERE home_id = '" & p_id.ToString & "';", cn)
        _ds_home = New DataSet
        _da_home.Fill(_ds_home)
        _cmdBuilder = New SqlCommandBuilder(_da_home)

        ' When nothing matches, the function returns False and sends nothing more to the database.
        ' The instance's property values stay as they were.
        If _ds_home.Tables(0).Rows.Count = 0 Then
            'NO Record Found
            Update_home = False
            Exit Function
        Else
            'Record is Found - Update it
            drCurrent = _ds_home.Tables(0).Rows(0)
        End If

        drCurrent.BeginEdit()
        ' Only set fields overwrite columns; all other columns keep their stored values. p_id
        ' chose the row, but _home_id is also written, so setting home_id to a Guid other than
        ' p_id changes that row's key.
        If _home_id <> Nothing Then drCurrent("home_id") = _home_id
        If _home_name IsNot Nothing Then drCurrent("home_name") = _home_name
        If _home_desc IsNot Nothing Then drCurrent("home_desc") = _home_desc
        If _ol_client_id IsNot Nothing Then drCurrent("ol_client_id") = _ol_client_id
        If _user_id <> Nothing Then drCurrent("user_id") = _user_id
        If _flag_system IsNot Nothing Then drCurrent("flag_system") = _flag_system
        If _home_master_formname IsNot Nothing Then drCurrent("home_master_formname") = _home_master_formname
        If _home_master_id <> Nothing Then drCurrent("home_master_id") = _home_master_id
        If _home_divider_location IsNot Nothing Then drCurrent("home_divider_location") = _home_divider_location
        drCurrent.EndEdit()
        ' Writes the edited row back. True is returned once Update completes, whether or not any
        ' field was set.
        _da_home.Update(_ds_home)
        'Row was Updated and Value True was passed back
        Update_home = True
    End Function
    ''' <summary>
    ''' Runs a DELETE by primary key through SQLNative. The result is True when ExecuteSql returns a
    ''' non-zero value.
    ''' </summary>
    Public Function Delete_home(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM home WHERE home_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_home = cData.ExecuteSql(sSQL, False) <> 0
    End Function
    ''' <summary>
    ''' Deletes every home row whose user_id equals p_id, which may be several rows or none. The
    ''' same non-zero test on ExecuteSql gives the result.
    ''' </summary>
    Public Function Delete_homeUserDetails(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM home WHERE user_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_homeUserDetails = cData.ExecuteSql(sSQL, False) <> 0
    End Function

#End Region
End Class
