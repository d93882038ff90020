' Maps one row of user_home_master_items, which links a home_master_item_id to a user_id and an
' ol_client_id. Insert_user_home_master_items adds a link, and Update_user_home_master_items
' changes the row with a given user_home_master_item_id. Both work through a SqlDataAdapter on the
' session connection cnGlobal, with a SqlCommandBuilder generating the SQL. The two delete methods
' send a DELETE through SQLNative, either for one link or for every link to a given master item.
Imports System.Web
Imports System.Data.SqlClient
Public Class user_home_master_item
#Region "Member Variables"
    ''' <summary>
    ''' Recreated by each insert or update. The builder must be attached to this adapter before
    ''' Update runs, or no INSERT or UPDATE exists.
    ''' </summary>
    Private _ds_user_home_master_item As DataSet
    Private _da_user_home_master_item As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder
    '----------------------------------------------
    Private _user_home_master_item_id As Guid
    Private _home_master_item_id As Guid
    Private _user_id As Guid
    ''' <summary>
    ''' Nullable so that an unassigned client id is skipped, while an assigned 0 is still written.
    ''' </summary>
    Private _ol_client_id As Integer?

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Begins with all fields unset, so only properties assigned later reach the database.
    ''' </summary>
    Public Sub New()
        fpSetVariableToNothing()
    End Sub
#End Region
#Region "Public Properties"
    Public Property user_home_master_item_id() As Guid
        Get
            Return _user_home_master_item_id
        End Get
        Set(value As Guid)
            _user_home_master_item_id = value
        End Set
    End Property
    Public Property home_master_item_id() As Guid
        Get
            Return _home_master_item_id
        End Get
        Set(value As Guid)
            _home_master_item_id = value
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
    ''' <summary>
    ''' Exposes the nullable field as Integer. Any assignment makes the save methods write the
    ''' column.
    ''' </summary>
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Three Guid ids become Guid.Empty and ol_client_id loses its value; these are the states the
    ''' save methods skip.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        '---------------------------------------------------
        _user_home_master_item_id = Nothing
        _home_master_item_id = Nothing
        _user_id = Nothing
        _ol_client_id = Nothing
    End Sub
    Public Function Insert_user_home_master_items() As Boolean
        Dim cn As SqlConnection
        '---------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' The 1=2 filter returns no rows but still fills the column layout that NewRow and the
        ' builder rely on.
        _da_user_home_master_item = New SqlDataAdapter("SELECT * FROM user_home_master_items WHERE 1=2;", cn)
        _ds_user_home_master_item = New DataSet
        _da_user_home_master_item.Fill(_ds_user_home_master_item)
        _cmdBuilder = New SqlCommandBuilder(_da_user_home_master_item)
        Dim drCurrent As DataRow = _ds_user_home_master_item.Tables(0).NewRow
        'Save to Database
        drCurrent.BeginEdit()
        ' Each id is written only when it is not Guid.Empty. A link saved with user_id set but
        ' home_master_item_id never assigned leaves that column to the table.
        If _user_home_master_item_id <> Nothing Then drCurrent("user_home_master_item_id") = _user_home_master_item_id
        If _home_master_item_id <> Nothing Then drCurrent("home_master_item_id") = _home_master_item_id
        If _user_id <> Nothing Then drCurrent("user_id") = _user_id
        If _ol_client_id IsNot Nothing Then drCurrent("ol_client_id") = _ol_client_id
        drCurrent.EndEdit()
        _ds_user_home_master_item.Tables(0).Rows.Add(drCurrent)
        ' Inserts the one new row. Errors propagate, so True means the insert completed.
        _da_user_home_master_item.Update(_ds_user_home_master_item)
        'Success
        Insert_user_home_master_items = True
    End Function
    Public Function Update_user_home_master_items(ByVal p_id As Guid) As Boolean
        Dim cn As SqlConnection
        Dim drCurrent As DataRow
        '----------------------------------------------------------------------------------------------------------
        cn = HttpContext.Current.Session("cnGlobal")
        ' Loads the link to change. The builder takes the key columns from this SELECT for the
        ' UPDATE's WHERE clause.
        _da_user_home_master_item = New SqlDataAdapter("SELECT * FROM user_home_master_items WHERE user_home_master_item_id = '" & p_id.ToString & "';", cn)
        _ds_user_home_master_item = New DataSet
        _da_user_home_master_item.Fill(_ds_user_home_master_item)
        _cmdBuilder = New SqlCommandBuilder(_da_user_home_master_item)

        ' When no link has that id, the function returns False and writes nothing.
        If _ds_user_home_master_item.Tables(0).Rows.Count = 0 Then
            'NO Record Found
            Update_user_home_master_items = False
            Exit Function
        Else
            'Record is Found - Update it
            drCurrent = _ds_user_home_master_item.Tables(0).Rows(0)
        End If

        drCurrent.BeginEdit()
        ' Only assigned fields change. Reassigning user_id moves the link to another user, and a
        ' user_home_master_item_id other than p_id rewrites the key.
        If _user_home_master_item_id <> Nothing Then drCurrent("user_home_master_item_id") = _user_home_master_item_id
        If _home_master_item_id <> Nothing Then drCurrent("home_master_item_id") = _home_master_item_id
        If _user_id <> Nothing Then drCurrent("user_id") = _user_id
        If _ol_client_id IsNot Nothing Then drCurrent("ol_client_id") = _ol_client_id
        drCurrent.EndEdit()
        _da_user_home_master_item.Update(_ds_user_home_master_item)
        'Row was Updated and Value True was passed back
        Update_user_home_master_items = True
    End Function
    ''' <summary>
    ''' Deletes one link by its id. The result is True when ExecuteSql returns non-zero.
    ''' </summary>
    Public Function Delete_user_home_master_items(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM user_home_master_items WHERE user_home_master_item_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_user_home_master_items = cData.ExecuteSql(sSQL, False) <> 0
    End Function
    ''' <summary>
    ''' Removes every user's link to the master item p_id, however many users hold it. The result
    ''' follows the same non-zero rule.
    ''' </summary>
    Public Function Delete_user_home_master_items_by_home_master_item_id(ByVal p_id As Guid) As Boolean
        Dim sSQL As String
        Dim cData As SQLNative
        '----------------------------------------------------------------------
        sSQL = "DELETE FROM user_home_master_items WHERE home_master_item_id = '" & p_id.ToString & "';"
        cData = New SQLNative
        Delete_user_home_master_items_by_home_master_item_id = cData.ExecuteSql(sSQL, False) <> 0
    End Function
#End Region
End Class
