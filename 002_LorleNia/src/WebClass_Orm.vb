' Maps three tables, submittal_status_history, submittal_project and drawing, to classes whose
' properties mirror the columns, and gives each class insert, update and delete helpers. Inserts
' and updates share one pattern. A SqlDataAdapter on the session connection "cnGlobal" fills a
' DataSet, a SqlCommandBuilder derives the write command from that select, only the properties
' that are set are copied into a DataRow, and Update sends the change. Deletes instead build a
' DELETE statement and pass it to LorleNia.SQLNative.ExecuteSql. The adapter, DataSet and builder
' fields are replaced on every insert or update call, so nothing carries over between calls.
Imports System.Web
Imports System.Data.SqlClient

''' <summary>
''' Holds one submittal_status_history row. The write methods treat Guid.Empty and Nothing as "not
''' set" and leave those columns alone.
''' </summary>
Public Class submittal_status_history

#Region "Methods & Properties"
    Public Property submittal_status_history_id() As Guid
    Public Property submittal_id() As Guid
    Public Property ol_client_id() As Short?
    Public Property status_date() As DateTime?
    Public Property user_id() As Guid
    Public Property status_id() As Guid
    ''' <summary>
    ''' Delete_submittal_status_history_Byissystem removes a row only when this column is 0.
    ''' </summary>
    Public Property is_system() As Short?
    Public Property temp_internal() As Short?
#End Region

    ''' <summary>
    ''' Each insert or update call replaces all three fields, so an instance keeps only the adapter
    ''' and data of its last call.
    ''' </summary>
    Private _ds_submittal_status_history As DataSet
    Private _da_submittal_status_history As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder


    ' Help Function to insert new table status record
    ' No CLC ACTIVITY SHOULD BE LOGGED HERE, BECAUSE ECH METHODS, THAT uSES THIS Methods requires related CLC Activity Log records, so log moust be added to Caller Parent Metods.
    Public Function Insert_submittal_status_history() As Boolean

        ' The WHERE 1=2 filter returns no rows, so Fill loads only the column schema, and NewRow
        ' then yields a row with every column of the table. The connection is read from session
        ' state, so this needs a current HttpContext whose session holds a SqlConnection under
        ' "cnGlobal".
        _da_submittal_status_history = New SqlDataAdapter("SELECT * " & "FROM submittal_status_history " & "WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_status_history = New DataSet
        _da_submittal_status_history.Fill(_ds_submittal_status_history)
        ' The builder reads the adapter's SELECT to generate the INSERT that Update runs, so it
        ' must be created before Update is called.
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_status_history)
        Dim objDR As DataRow = _ds_submittal_status_history.Tables(0).NewRow()

        objDR.BeginEdit()

        ' Guid.Empty and a missing nullable value count as unset and are skipped, which leaves
        ' that column DBNull in the new row. A Short? holding 0 is still written, because only a
        ' missing value is skipped.
        If Not submittal_status_history_id = Guid.Empty Then objDR("submittal_status_history_id") = Me.submittal_status_history_id
        If Not submittal_id = Guid.Empty Then objDR("submittal_id") = Me.submittal_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id
        If Me.status_date IsNot Nothing Then objDR("status_date") = Me.status_date
        If Not user_id = Guid.Empty Then objDR("user_id") = Me.user_id
        If Not status_id = Guid.Empty Then objDR("status_id") = Me.status_id
        If Me.is_system IsNot Nothing Then objDR("is_system") = Me.is_system
        If Me.temp_internal IsNot Nothing Then objDR("temp_internal") = Me.temp_internal

        objDR.EndEdit()
        ' Adding the row marks it Added, so the Update below runs the generated INSERT for this
        ' one row.
        _ds_submittal_status_history.Tables(0).Rows.Add(objDR)
        _da_submittal_status_history.Update(_ds_submittal_status_history)

        ' Returns True whenever no exception was thrown; errors from Fill or Update reach the
        ' caller as exceptions.
        Return True
    End Function


    ' Help Function to update table status record by ID.
    Public Function Update_submittal_status_history(ByVal p_id As Guid) As Boolean
        ' Loads the row whose key equals p_id. The builder needs the table's key in this result to
        ' generate an UPDATE command.
        _da_submittal_status_history = New SqlDataAdapter("SELECT * " & "FROM submittal_status_history " & "WHERE submittal_status_history_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_status_history = New DataSet
        _da_submittal_status_history.Fill(_ds_submittal_status_history)

        _cmdBuilder = New SqlCommandBuilder(_da_submittal_status_history)
        ' If no row matches p_id, the method returns False and writes nothing.
        If _ds_submittal_status_history.Tables(0).Rows.Count = 0 Then Return False
        Dim objDR As DataRow = _ds_submittal_status_history.Tables(0).Rows(0)

        objDR.BeginEdit()
        ' Unset properties keep their stored values, so this method cannot clear a column to NULL.
        ' If submittal_status_history_id is set to a value other than p_id, that value is written
        ' into the loaded row's key column.
        If Not submittal_status_history_id = Guid.Empty Then objDR("submittal_status_history_id") = Me.submittal_status_history_id
        If Not submittal_id = Guid.Empty Then objDR("submittal_id") = Me.submittal_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id
        If Me.status_date IsNot Nothing Then objDR("status_date") = Me.status_date
        If Not user_id = Guid.Empty Then objDR("user_id") = Me.user_id
        If Not status_id = Guid.Empty Then objDR("status_id") = Me.status_id
        If Me.is_system IsNot Nothing Then objDR("is_system") = Me.is_system
        If Me.temp_internal IsNot Nothing Then objDR("temp_internal") = Me.temp_internal
        objDR.EndEdit()

        ' Only the edited row is Modified, so Update issues a single UPDATE.
        _da_submittal_status_history.Update(_ds_submittal_status_history)

        Return True

    End Function

    '' Help Function to delete table status records by submittal ID.
    Public Function Delete_submittal_status_history(ByVal p_id As Guid) As Boolean
        ' Matches on submittal_id, not on the history row's own id, so every history row of that
        ' submittal is removed.
        Dim strSQLString As String = "DELETE FROM submittal_status_history WHERE submittal_id = '" & p_id.ToString & "';"
        Dim c = New LorleNia.SQLNative()
        ' Returns True when ExecuteSql returns a nonzero value and False when it returns 0.
        Return c.ExecuteSql(strSQLString, False) <> 0

    End Function

    '' This method are implemented to preserve the setup Submittal Status START (is_system = 1) and END (is_system = 2)
    Public Function Delete_submittal_status_history_Byissystem(ByVal p_id As Guid) As Boolean
        ' For a row with is_system 1 or 2, or for an id that matches nothing, no row is deleted,
        ' and the result depends on what ExecuteSql returns.
        Dim strSQLString As String = "DELETE FROM submittal_status_history WHERE submittal_status_history_id = '" & p_id.ToString & "' AND is_system=0;"
        Dim c = New LorleNia.SQLNative()
        Return c.ExecuteSql(strSQLString, False) <> 0

    End Function

End Class

''' <summary>
''' Holds one submittal_project row, which links a submittal to a project, and uses the same
''' set-or-skip rules as submittal_status_history.
''' </summary>
Public Class submittal_project

#Region "Methods & Properties"
    Public Property submittal_project_id() As Guid
    Public Property submittal_id() As Guid
    Public Property project_id() As Guid
    Public Property ol_client_id() As Short?

#End Region

    Private _ds_submittal_project As DataSet
    Private _da_submittal_project As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder


    ' Help Function to insert new table record
    ' No CLC ACTIVITY SHOULD BE LOGGED HERE, BECAUSE ECH METHODS, THAT uSES THIS Methods requires related CLC Activity Log records, so log moust be added to Caller Parent Metods.
    Public Function Insert_submittal_project() As Boolean

        ' This follows the same empty-select pattern as Insert_submittal_status_history, which
        ' supplies the schema for NewRow and for the builder's INSERT.
        _da_submittal_project = New SqlDataAdapter("SELECT * " & "FROM submittal_project " & "WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_submittal_project = New DataSet
        _da_submittal_project.Fill(_ds_submittal_project)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_project)
        Dim objDR As DataRow = _ds_submittal_project.Tables(0).NewRow()

        objDR.BeginEdit()

        ' If all four properties are unset, the row is added with every column DBNull.
        If Not submittal_project_id = Guid.Empty Then objDR("submittal_project_id") = Me.submittal_project_id
        If Not submittal_id = Guid.Empty Then objDR("submittal_id") = Me.submittal_id
        If Not project_id = Guid.Empty Then objDR("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id

        objDR.EndEdit()
        _ds_submittal_project.Tables(0).Rows.Add(objDR)
        _da_submittal_project.Update(_ds_submittal_project)

        Return True
    End Function


    ' Help Function to update table record by ID, or by submittal ID when given.
    Public Function Update_submittal_project(ByVal p_id As Guid, Optional ByVal submittalid As String = "") As Boolean

        ' When submittalid is given, p_id is ignored and the row is looked up by submittal_id
        ' instead. For example, Update_submittal_project(Guid.Empty, "x") selects the rows whose
        ' submittal_id matches "x".
        Dim strsqlString As String

        If submittalid = "" Then
            strsqlString = "SELECT * " & "FROM submittal_project " & "WHERE submittal_project_id = '" & p_id.ToString & "';"
        Else
            strsqlString = "SELECT * " & "FROM submittal_project " & "WHERE submittal_id = @submittal_id;"
        End If

        _da_submittal_project = New SqlDataAdapter(strsqlString, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' The submittal id is sent as a parameter, and AddWithValue types it from the .NET String
        ' it is given.
        If submittalid <> "" Then _da_submittal_project.SelectCommand.Parameters.AddWithValue("@submittal_id", submittalid)
        _ds_submittal_project = New DataSet
        _da_submittal_project.Fill(_ds_submittal_project)
        _cmdBuilder = New SqlCommandBuilder(_da_submittal_project)
        ' No row found means the method returns False without writing.
        If _ds_submittal_project.Tables(0).Rows.Count = 0 Then Return False
        ' A lookup by submittal_id can return several rows, but only Rows(0) is edited. Without an
        ' ORDER BY, the server decides which row comes first.
        Dim objDR As DataRow = _ds_submittal_project.Tables(0).Rows(0)

        objDR.BeginEdit()
        ' As in the other updates, unset properties leave the stored values as they are.
        If Not submittal_project_id = Guid.Empty Then objDR("submittal_project_id") = Me.submittal_project_id
        If Not submittal_id = Guid.Empty Then objDR("submittal_id") = Me.submittal_id
        If Not project_id = Guid.Empty Then objDR("project_id") = Me.project_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id

        objDR.EndEdit()

        _da_submittal_project.Update(_ds_submittal_project)

        Return True

    End Function

    ' Help Function to delete table record by ID.
    Public Function Delete_submittal_project(ByVal p_id As Guid) As Boolean
        ' Removes at most the one row whose own key equals p_id.
        Dim strSQLString As String = "DELETE FROM submittal_project WHERE submittal_project_id = '" & p_id.ToString & "';"
        Dim c = New LorleNia.SQLNative()
        Return c.ExecuteSql(strSQLString, False) <> 0

    End Function

    ' Help Function to delete table records by submittal ID.
    Public Function Delete_submittal_project_BySubmittalID(ByVal submittal_id As Guid) As Boolean

        ' Removes every submittal_project row of the submittal, unlike Delete_submittal_project,
        ' which works by the row's own id.
        Dim strSQLString As String = "DELETE FROM submittal_project WHERE submittal_id = '" & submittal_id.ToString & "';"
        Dim c = New LorleNia.SQLNative()
        Return c.ExecuteSql(strSQLString, False) <> 0

    End Function

End Class

''' <summary>
''' Holds one drawing row. Its String properties follow an extra rule in the write methods,
''' described at the string checks below.
''' </summary>
Public Class drawing

#Region "Methods & Properties"
    Public Property drawing_id() As Guid
    Public Property ol_client_id() As Short?
    Public Property create_date() As DateTime?
    Public Property modify_date() As DateTime?
    Public Property date_issued() As DateTime?
    Public Property drawing_nr() As String
    Public Property latest_revision() As String
    Public Property title() As String
    Public Property comments() As String
    Public Property created_by_id() As Guid
    Public Property modified_by_id() As Guid
    Public Property clc_created_by_name() As String
    Public Property clc_project_name() As String
    Public Property clc_project_number() As String
    Public Property clc_contact_name() As String
    Public Property clc_project_name_full() As String
    Public Property status_id() As Guid

#End Region

    Private _ds_drawing As DataSet
    Private _da_drawing As SqlDataAdapter
    Private _cmdBuilder As SqlCommandBuilder


    ' Help Function to insert new table record
    ' No CLC ACTIVITY SHOULD BE LOGGED HERE, BECAUSE ECH METHODS, THAT uSES THIS Methods requires related CLC Activity Log records, so log moust be added to Caller Parent Metods.
    Public Function Insert_drawing() As Boolean

        ' This is the same schema-only fill as the other inserts, so the new row starts with every
        ' drawing column DBNull.
        _da_drawing = New SqlDataAdapter("SELECT * " & "FROM drawing " & "WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing = New DataSet
        _da_drawing.Fill(_ds_drawing)
        _cmdBuilder = New SqlCommandBuilder(_da_drawing)
        Dim objDR As DataRow = _ds_drawing.Tables(0).NewRow()

        objDR.BeginEdit()

        If Not drawing_id = Guid.Empty Then objDR("drawing_id") = Me.drawing_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id
        If Me.create_date IsNot Nothing Then objDR("create_date") = Me.create_date
        If Me.modify_date IsNot Nothing Then objDR("modify_date") = Me.modify_date
        If Me.date_issued IsNot Nothing Then objDR("date_issued") = Me.date_issued
        ' VB's = treats Nothing and "" as equal for strings, so an empty string also counts as
        ' unset and is never written. For example, a title of "" leaves the title column DBNull.
        If Not drawing_nr = Nothing Then objDR("drawing_nr") = Me.drawing_nr
        If Not latest_revision = Nothing Then objDR("latest_revision") = Me.latest_revision
        If Not title = Nothing Then objDR("title") = Me.title
        If Not comments = Nothing Then objDR("comments") = Me.comments
        If Not created_by_id = Guid.Empty Then objDR("created_by_id") = Me.created_by_id
        If Not modified_by_id = Guid.Empty Then objDR("modified_by_id") = Me.modified_by_id
        If Not clc_created_by_name = Nothing Then objDR("clc_created_by_name") = Me.clc_created_by_name
        If Not clc_project_name = Nothing Then objDR("clc_project_name") = Me.clc_project_name
        If Not clc_project_number = Nothing Then objDR("clc_project_number") = Me.clc_project_number
        If Not clc_contact_name = Nothing Then objDR("clc_contact_name") = Me.clc_contact_name
        If Not clc_project_name_full = Nothing Then objDR("clc_project_name_full") = Me.clc_project_name_full
        ' status_id is written only when it is not Guid.Empty, so a drawing inserted without it
        ' keeps DBNull in that column.
        If Not status_id = Guid.Empty Then objDR("status_id") = Me.status_id

        objDR.EndEdit()
        _ds_drawing.Tables(0).Rows.Add(objDR)
        _da_drawing.Update(_ds_drawing)

        Return True
    End Function


    ' Help Function to update table record by ID. Role id Is drawing_id
    Public Function Update_drawing(ByVal p_id As Guid) As Boolean
        ' Loads the single drawing whose drawing_id equals p_id; the builder uses this select to
        ' generate the UPDATE.
        _da_drawing = New SqlDataAdapter("SELECT * " & "FROM drawing " & "WHERE drawing_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_drawing = New DataSet
        _da_drawing.Fill(_ds_drawing)

        _cmdBuilder = New SqlCommandBuilder(_da_drawing)
        ' An unknown p_id returns False and changes nothing.
        If _ds_drawing.Tables(0).Rows.Count = 0 Then Return False
        Dim objDR As DataRow = _ds_drawing.Tables(0).Rows(0)

        objDR.BeginEdit()

        If Not drawing_id = Guid.Empty Then objDR("drawing_id") = Me.drawing_id
        If Me.ol_client_id IsNot Nothing Then objDR("ol_client_id") = Me.ol_client_id
        If Me.create_date IsNot Nothing Then objDR("create_date") = Me.create_date
        ' modify_date and modified_by_id are written only when set. A caller that wants them
        ' refreshed on update must assign them first.
        If Me.modify_date IsNot Nothing Then objDR("modify_date") = Me.modify_date
        If Me.date_issued IsNot Nothing Then objDR("date_issued") = Me.date_issued
        ' An empty string is skipped here as well, so this method cannot blank out a text column.
        If Not drawing_nr = Nothing Then objDR("drawing_nr") = Me.drawing_nr
        If Not latest_revision = Nothing Then objDR("latest_revision") = Me.latest_revision
        If Not title = Nothing Then objDR("title") = Me.title
        If Not comments = Nothing Then objDR("comments") = Me.comments
        If Not created_by_id = Guid.Empty Then objDR("created_by_id") = Me.created_by_id
        If Not modified_by_id = Guid.Empty Then objDR("modified_by_id") = Me.modified_by_id
        If Not clc_created_by_name = Nothing Then objDR("clc_created_by_name") = Me.clc_created_by_name
        If Not clc_project_name = Nothing Then objDR("clc_project_name") = Me.clc_project_name
        If Not clc_project_number = Nothing Then objDR("clc_project_number") = Me.clc_project_number
        If Not clc_contact_name = Nothing Then objDR("clc_contact_name") = Me.clc_contact_name
        If Not clc_project_name_full = Nothing Then objDR("clc_project_name_full") = Me.clc_project_name_full
        If Not status_id = Guid.Empty Then objDR("status_id") = Me.status_id

        objDR.EndEdit()

        ' The single Modified row goes out as one UPDATE; Return True follows only when that call
        ' does not throw.
        _da_drawing.Update(_ds_drawing)

        Return True

    End Function

    ' Help Function to delete table record by ID.
    Public Function Delete_drawing(ByVal p_id As Guid) As Boolean
        ' Removes the drawing row by its key. As with the other deletes, the Boolean reflects
        ' whether ExecuteSql returned nonzero.
        Dim strSQLString As String = "DELETE FROM drawing WHERE drawing_id = '" & p_id.ToString & "';"
        Dim c = New LorleNia.SQLNative()
        Return c.ExecuteSql(strSQLString, False) <> 0

    End Function

End Class
