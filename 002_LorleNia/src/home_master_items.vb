' Maps one row of the home_master_items table to an object with a form name, ordering values, a
' type and a description. Insert_home_master_items adds a row, and Update_home_master_items
' changes the row that matches a home_master_item_id. Both use a SqlDataAdapter and a
' SqlCommandBuilder over the session connection cnGlobal, and both write only the fields that were
' set. Delete_home_master_items removes a single row through SQLNative.
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Public Class home_master_items
#Region "Member Variables"
    ''' <summary>
    ''' Replaced on every insert or update call, so an instance holds only the data from its latest
    ''' call.
    ''' </summary>
    Private _ds_home_master_items As DataSet
    Private _da_home_master_items As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    '----------------------------------------------
    Private _home_master_item_id As Guid
    Private _form_name As String
    ''' <summary>
    ''' Integer? so that unset and 0 differ. The save methods skip only the unset case.
    ''' </summary>
    Private _sort_order As Integer?
    Private _shuffle As Integer?
    Private _item_type As String
    Private _description As String

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Starts the object with nothing set, so saving before assigning properties writes no columns.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
#End Region
#Region "Public Properties"
    Public Property home_master_item_id() As Guid
        Get
            Return _home_master_item_id
        End Get
        Set(value As Guid)
            _home_master_item_id = value
        End Set
    End Property
    Public Property form_name() As String
        Get
            Return _form_name
        End Get
        Set(value As String)
            _form_name = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning any Integer, 0 included, marks the field as set for both save methods.
    ''' </summary>
    Public Property sort_order() As Integer
        Get
            Return _sort_order
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property
    Public Property shuffle() As Integer
        Get
            Return _shuffle
        End Get
        Set(value As Integer)
            _shuffle = value
        End Set
    End Property
    Public Property item_type() As String
        Get
            Return _item_type
        End Get
        Set(value As String)
            _item_type = value
        End Set
    End Property
    Public Property description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Resets to the unset states the save methods test for: Guid.Empty for the id, and Nothing for
    ''' the strings and the empty nullables.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        '---------------------------------------------------
        _home_master_item_id = Nothing
        _form_name = Nothing
        _sort_order = Nothing
        _shuffle = Nothing
        _item_type = Nothing
        _description = Nothing
    End Sub
    Public Function Insert_home_master_items() As Boolean
        Dim cn As SqlConnection
        '---------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' WHERE 1=2 yields an empty table that still has every column, which gives NewRow its
        ' schema.
        _da_home_master_items = New SqlDataAdapter("SELECT * FROM home_master_items WHERE 1=2;", cn)
        _ds_home_master_items = New DataSet
        _da_home_master_items.Fill(_ds_home_master_items)
        ' Must exist before Update so the adapter has a generated INSERT to run.
        _cmdBuilder = New SqlCommandBuilder(_da_home_master_items)
        Dim drCurrent As DataRow = _ds_home_master_items.Tables(0).NewRow
        'Save to Database
        drCurrent.BeginEdit()
        ' The id is skipped while it equals Guid.Empty, so the column then gets the table's
        ' default or DBNull.
        If _home_master_item_id <> Nothing Then drCurrent("home_master_item_id") = _home_master_item_id
        If _form_name IsNot Nothing Then drCurrent("form_name") = _form_name
        If _sort_order IsNot Nothing Then drCurrent("sort_order") = _sort_order
        If _shuffle IsNot Nothing Then drCurrent("shuffle") = _shuffle
        If _item_type IsNot Nothing Then drCurrent("item_type") = _item_type
        If _description IsNot Nothing Then drCurrent("description") = _description
        drCurrent.EndEdit()
        _ds_home_master_items.Tables(0).Rows.Add(drCurrent)
        ' Runs the generated INSERT. True is returned only after it completes without throwing.
        _da_home_master_items.Update(_ds_home_master_items)
        'Success
        Insert_home_master_items = True
    End Function
    Public Function Update_home_master_items(ByVal p_id As Guid) As Boolean
        Dim cn As SqlConnection
        Dim drCurrent As DataRow
        '----------------------------------------------------------------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' Selects the target row. The builder needs the key columns from this SELECT to form the
        ' UPDATE.
        _da_home_master_items = New SqlDataAdapter("SELECT * FROM home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';", cn)
        _ds_home_master_items = New DataSet
        _da_home_master_items.Fill(_ds_home_master_items)
        _cmdBuilder = New SqlCommandBuilder(_da_home_master_items)

        ' No such row: the function returns False and leaves the database untouched.
        If _ds_home_master_items.Tables(0).Rows.Count = 0 Then
            'NO Record Found
            Update_home_master_items = False
            Exit Function
        Else
            'Record is Found - Update it
            drCurrent = _ds_home_master_items.Tables(0).Rows(0)
        End If

        drCurrent.BeginEdit()
        ' Unset fields keep their stored values. Writing a home_master_item_id different from p_id
        ' changes the row's key.
        If _home_master_item_id <> Nothing Then drCurrent("home_master_item_id") = _home_master_item_id
        If _form_name IsNot Nothing Then drCurrent("form_name") = _form_name
        If _sort_order IsNot Nothing Then drCurrent("sort_order") = _sort_order
        If _shuffle IsNot Nothing Then drCurrent("shuffle") = _shuffle
        If _item_type IsNot Nothing Then drCurrent("item_type") = _item_type
        If _description IsNot Nothing Then drCurrent("description") = _description
        drCurrent.EndEdit()
        _da_home_master_items.Update(_ds_home_master_items)
        'Row was Updated and Value True was passed back
        Update_home_master_items = True
    End Function
    ''' <summary>
    ''' Deletes by id through SQLNative. True means ExecuteSql returned a non-zero value.
    ''' </summary>
    Public Function Delete_home_master_items(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_home_master_items = cData.ExecuteSql(sSQL, False) <> 0
    End Function
#End Region
End Class
