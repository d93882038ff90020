' Keeps one row of the preferences table and writes it back. Callers assign the properties they
' want stored, then Insert_preferences adds a row built from an empty schema query, or
' Update_preferences edits the row found by pref_id. Both work through the session SqlConnection
' stored under cnGlobal and a SqlCommandBuilder. Only assigned fields reach the row, and Update
' resets all fields afterwards. Delete_preferences removes a row by id through SQLNative.
' gp_LoadSystemDefaults is independent of that row state: it copies seed rows of a named table
' from an Access file into the SQL Server table of the same name.
Imports BQTimeLock2015Netx64
Imports System.Web

Public Class preferences

    ''' <summary>
    ''' Recreated on every Insert or Update call; only the latest call's adapter, data and builder
    ''' are held.
    ''' </summary>
    Private _ds_preferences As DataSet
    Private _da_preferences As SqlClient.SqlDataAdapter
    Private _cmdBuilder As SqlClient.SqlCommandBuilder

    Public Sub New()
        Call fpSetVariableToNothing()
    End Sub

    ''' <summary>
    ''' A Guid has no nullable form, so a value still equal to Nothing, its default, counts as
    ''' unassigned and Insert and Update skip the pref_id column; preferences_locale_id follows the
    ''' same rule.
    ''' </summary>
    Private _pref_id As Guid
    Public Property pref_id() As Guid
        Get
            Return _pref_id
        End Get
        Set(ByVal Value As Guid)
            _pref_id = Value
        End Set
    End Property
    ''' <summary>
    ''' The nullable field records whether a value was assigned, but the getter hides that by
    ''' returning GetValueOrDefault, so reading 0 can mean either 0 or never set. Insert and Update
    ''' test the field, not the property. Every Integer property in this class follows this pattern.
    ''' </summary>
    Private _ol_client_id As Integer?
    Public Property ol_client_id() As Integer
        Get
            Return _ol_client_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _ol_client_id = Value
        End Set
    End Property
    ''' <summary>
    ''' For every string field only Nothing counts as unassigned; any other value, once set, is
    ''' written by Insert and Update.
    ''' </summary>
    Private _doc_storage_path_win As String
    Public Property doc_storage_path_win() As String
        Get
            Return _doc_storage_path_win
        End Get
        Set(ByVal Value As String)
            _doc_storage_path_win = Value
        End Set
    End Property
    Private _doc_storage_path_mac As String
    Public Property doc_storage_path_mac() As String
        Get
            Return _doc_storage_path_mac
        End Get
        Set(ByVal Value As String)
            _doc_storage_path_mac = Value
        End Set
    End Property
    Private _doc_link_path_win As String
    Public Property doc_link_path_win() As String
        Get
            Return _doc_link_path_win
        End Get
        Set(ByVal Value As String)
            _doc_link_path_win = Value
        End Set
    End Property
    Private _doc_link_path_mac As String
    Public Property doc_link_path_mac() As String
        Get
            Return _doc_link_path_mac
        End Get
        Set(ByVal Value As String)
            _doc_link_path_mac = Value
        End Set
    End Property
    Private _preferences_locale_id As Guid
    Public Property preferences_locale_id() As Guid
        Get
            Return _preferences_locale_id
        End Get
        Set(ByVal Value As Guid)
            _preferences_locale_id = Value
        End Set
    End Property
    Private _preferences_printer_id As Integer?
    Public Property preferences_printer_id() As Integer
        Get
            Return _preferences_printer_id.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _preferences_printer_id = Value
        End Set
    End Property
    Private _project_folder_prefix As String
    Public Property project_folder_prefix() As String
        Get
            Return _project_folder_prefix
        End Get
        Set(ByVal Value As String)
            _project_folder_prefix = Value
        End Set
    End Property
    Private _project_document_prefix As String
    Public Property project_document_prefix() As String
        Get
            Return _project_document_prefix
        End Get
        Set(ByVal Value As String)
            _project_document_prefix = Value
        End Set
    End Property
    Private _project_number As String
    Public Property project_number() As String
        Get
            Return _project_number
        End Get
        Set(ByVal Value As String)
            _project_number = Value
        End Set
    End Property
    Private _default_area_unit_of_measure As String
    Public Property default_area_unit_of_measure() As String
        Get
            Return _default_area_unit_of_measure
        End Get
        Set(ByVal Value As String)
            _default_area_unit_of_measure = Value
        End Set
    End Property
    Private _data_template As String
    Public Property data_template() As String
        Get
            Return _data_template
        End Get
        Set(ByVal Value As String)
            _data_template = Value
        End Set
    End Property
    Private _summary_template As String
    Public Property summary_template() As String
        Get
            Return _summary_template
        End Get
        Set(ByVal Value As String)
            _summary_template = Value
        End Set
    End Property
    Private _use_contact_address As Integer?
    Public Property use_contact_address() As Integer
        Get
            Return _use_contact_address.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _use_contact_address = Value
        End Set
    End Property
    Private _rfp_number As String
    Public Property rfp_number() As String
        Get
            Return _rfp_number
        End Get
        Set(ByVal Value As String)
            _rfp_number = Value
        End Set
    End Property
    Private _use_contact_address_rfp As Integer?
    Public Property use_contact_address_rfp() As Integer
        Get
            Return _use_contact_address_rfp.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _use_contact_address_rfp = Value
        End Set
    End Property
    Private _doc_filename_sequence_number As Integer?
    Public Property doc_filename_sequence_number() As Integer
        Get
            Return _doc_filename_sequence_number.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _doc_filename_sequence_number = Value
        End Set
    End Property
    Private _department As String
    Public Property department() As String
        Get
            Return _department
        End Get
        Set(ByVal Value As String)
            _department = Value
        End Set
    End Property
    Private _contact_document_prefix As String
    Public Property contact_document_prefix() As String
        Get
            Return _contact_document_prefix
        End Get
        Set(ByVal Value As String)
            _contact_document_prefix = Value
        End Set
    End Property
    Private _flag_use_tasks_for_time As Integer?
    Public Property flag_use_tasks_for_time() As Integer
        Get
            Return _flag_use_tasks_for_time.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _flag_use_tasks_for_time = Value
        End Set
    End Property
    Private _flag_csi_format As Integer?
    Public Property flag_csi_format() As Integer
        Get
            Return _flag_csi_format.GetValueOrDefault()
        End Get
        Set(ByVal Value As Integer)
            _flag_csi_format = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns all fields to the unassigned state used by the IsNot Nothing and &lt;&gt; Nothing
    ''' checks, so the next write starts with no columns chosen.
    ''' </summary>
    Private Sub fpSetVariableToNothing()
        _pref_id = Nothing
        _ol_client_id = Nothing
        _doc_storage_path_win = Nothing
        _doc_storage_path_mac = Nothing
        _doc_link_path_win = Nothing
        _doc_link_path_mac = Nothing
        _preferences_locale_id = Nothing
        _preferences_printer_id = Nothing
        _project_folder_prefix = Nothing
        _project_document_prefix = Nothing
        _project_number = Nothing
        _default_area_unit_of_measure = Nothing
        _data_template = Nothing
        _summary_template = Nothing
        _use_contact_address = Nothing
        _rfp_number = Nothing
        _use_contact_address_rfp = Nothing
        _doc_filename_sequence_number = Nothing
        _department = Nothing
        _contact_document_prefix = Nothing
        _flag_use_tasks_for_time = Nothing
        _flag_csi_format = Nothing
    End Sub

    Public Function Insert_preferences() As Boolean
        ' WHERE 1=2 returns no rows but gives Fill the column schema, which NewRow needs and from
        ' which the command builder derives its INSERT. The adapter opens and closes the session
        ' connection itself when it is closed; if the session holds no connection under cnGlobal,
        ' Fill fails.
        _da_preferences = New SqlClient.SqlDataAdapter("SELECT * FROM preferences WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences = New DataSet
        _da_preferences.Fill(_ds_preferences)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences)
        Dim newRow As DataRow
        newRow = _ds_preferences.Tables(0).NewRow
        newRow.BeginEdit()
        ' Each column is written only when its field was assigned; any other column keeps the
        ' value NewRow gave it.
        If _pref_id <> Nothing Then newRow("pref_id") = _pref_id
        If _ol_client_id IsNot Nothing Then newRow("ol_client_id") = _ol_client_id
        If Not _doc_storage_path_win Is Nothing Then newRow("doc_storage_path_win") = _doc_storage_path_win
        If Not _doc_storage_path_mac Is Nothing Then newRow("doc_storage_path_mac") = _doc_storage_path_mac
        If Not _doc_link_path_win Is Nothing Then newRow("doc_link_path_win") = _doc_link_path_win
        If Not _doc_link_path_mac Is Nothing Then newRow("doc_link_path_mac") = _doc_link_path_mac
        If _preferences_locale_id <> Nothing Then newRow("preferences_locale_id") = _preferences_locale_id
        If _preferences_printer_id IsNot Nothing Then newRow("preferences_printer_id") = _preferences_printer_id
        If Not _project_folder_prefix Is Nothing Then newRow("project_folder_prefix") = _project_folder_prefix
        If Not _project_document_prefix Is Nothing Then newRow("project_document_prefix") = _project_document_prefix
        If Not _project_number Is Nothing Then newRow("project_number") = _project_number
        If Not _default_area_unit_of_measure Is Nothing Then newRow("default_area_unit_of_measure") = _default_area_unit_of_measure
        If Not _data_template Is Nothing Then newRow("data_template") = _data_template
        If Not _summary_template Is Nothing Then newRow("summary_template") = _summary_template
        If _use_contact_address IsNot Nothing Then newRow("use_contact_address") = _use_contact_address
        If Not _rfp_number Is Nothing Then newRow("rfp_number") = _rfp_number
        If _use_contact_address_rfp IsNot Nothing Then newRow("use_contact_address_rfp") = _use_contact_address_rfp
        If _doc_filename_sequence_number IsNot Nothing Then newRow("doc_filename_sequence_number") = _doc_filename_sequence_number
        If Not _department Is Nothing Then newRow("department") = _department
        If Not _contact_document_prefix Is Nothing Then newRow("contact_document_prefix") = _contact_document_prefix
        If _flag_use_tasks_for_time IsNot Nothing Then newRow("flag_use_tasks_for_time") = _flag_use_tasks_for_time
        If _flag_csi_format IsNot Nothing Then newRow("flag_csi_format") = _flag_csi_format
        newRow.EndEdit()
        _ds_preferences.Tables(0).Rows.Add(newRow)
        ' The new row is in the Added state, so Update sends one INSERT. Errors come back as
        ' exceptions, so the True below only means nothing was thrown. The fields are not cleared
        ' here.
        _da_preferences.Update(_ds_preferences)
        Return True
    End Function

    Public Function Update_preferences(ByVal p_id As Guid) As Boolean
        ' Loads the row whose pref_id equals p_id; the Guid goes into the query text in its
        ' standard hyphenated string form.
        _da_preferences = New SqlClient.SqlDataAdapter("SELECT * FROM preferences WHERE pref_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        _ds_preferences = New DataSet
        _da_preferences.Fill(_ds_preferences)
        _cmdBuilder = New SqlClient.SqlCommandBuilder(_da_preferences)
        Dim editRow As DataRow
        ' With no matching row the method returns False at once, without editing anything or
        ' clearing the fields.
        If _ds_preferences.Tables(0).Rows.Count = 0 Then Return False
        editRow = _ds_preferences.Tables(0).Rows(0)
        editRow.BeginEdit()
        ' If pref_id was assigned, the key of the loaded row is overwritten, so the row found by
        ' p_id can be given a different id.
        If _pref_id <> Nothing Then editRow("pref_id") = _pref_id
        If _ol_client_id IsNot Nothing Then editRow("ol_client_id") = _ol_client_id
        If Not _doc_storage_path_win Is Nothing Then editRow("doc_storage_path_win") = _doc_storage_path_win
        If Not _doc_storage_path_mac Is Nothing Then editRow("doc_storage_path_mac") = _doc_storage_path_mac
        If Not _doc_link_path_win Is Nothing Then editRow("doc_link_path_win") = _doc_link_path_win
        If Not _doc_link_path_mac Is Nothing Then editRow("doc_link_path_mac") = _doc_link_path_mac
        If _preferences_locale_id <> Nothing Then editRow("preferences_locale_id") = _preferences_locale_id
        If _preferences_printer_id IsNot Nothing Then editRow("preferences_printer_id") = _preferences_printer_id
        If Not _project_folder_prefix Is Nothing Then editRow("project_folder_prefix") = _project_folder_prefix
        If Not _project_document_prefix Is Nothing Then editRow("project_document_prefix") = _project_document_prefix
        If Not _project_number Is Nothing Then editRow("project_number") = _project_number
        If Not _default_area_unit_of_measure Is Nothing Then editRow("default_area_unit_of_measure") = _default_area_unit_of_measure
        If Not _data_template Is Nothing Then editRow("data_template") = _data_template
        If Not _summary_template Is Nothing Then editRow("summary_template") = _summary_template
        If _use_contact_address IsNot Nothing Then editRow("use_contact_address") = _use_contact_address
        If Not _rfp_number Is Nothing Then editRow("rfp_number") = _rfp_number
        If _use_contact_address_rfp IsNot Nothing Then editRow("use_contact_address_rfp") = _use_contact_address_rfp
        If _doc_filename_sequence_number IsNot Nothing Then editRow("doc_filename_sequence_number") = _doc_filename_sequence_number
        If Not _department Is Nothing Then editRow("department") = _department
        If Not _contact_document_prefix Is Nothing Then editRow("contact_document_prefix") = _contact_document_prefix
        If _flag_use_tasks_for_time IsNot Nothing Then editRow("flag_use_tasks_for_time") = _flag_use_tasks_for_time
        If _flag_csi_format IsNot Nothing Then editRow("flag_csi_format") = _flag_csi_format
        editRow.EndEdit()

        ' The edited row is in the Modified state, so the builder's UPDATE is sent for it.
        _da_preferences.Update(_ds_preferences)
        ' Reset after a successful write so a later Insert or Update on this object does not reuse
        ' these values.
        Call fpSetVariableToNothing()
        Return True
    End Function

    Public Function Delete_preferences(ByVal p_id As Guid) As Boolean
        Dim strSQL As String
        strSQL = "DELETE FROM preferences WHERE pref_id = '" & p_id.ToString & "';"
        Dim nativeSQL As New SQLNative
        ' Only a result of 0 is treated as failure; any other value, including a negative one,
        ' returns True.
        Dim iReturn As Integer = nativeSQL.ExecuteSql(strSQL, False)
        If iReturn = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Copies rows of the table named sTableName from the Access file MasterDB.cdb into the SQL
    ''' Server table of the same name. whereClause is appended verbatim after the table name, so it
    ''' must be empty or a full clause. For example, sTableName pref_milestones with whereClause
    ''' "WHERE ol_client_id = 0" reads SELECT * FROM pref_milestones WHERE ol_client_id = 0.
    ''' </summary>
    Public Sub gp_LoadSystemDefaults(ByRef sTableName As String, Optional ByVal whereClause As String = "")
        'Copy the default data of the table from MasterDB.cdb
        Dim strPath As String = HttpContext.Current.Server.MapPath("..") & "\Setting\MasterDB.cdb"
        ' MapPath("..") resolves against the current request's folder: for a page at
        ' /app/pages/x.aspx it gives the physical folder of /app, and the file is looked for in
        ' its Setting subfolder. The ACE OLEDB 12.0 provider must be installed to open it.
        Dim strConnString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strPath & ""
        Dim connDB As System.Data.OleDb.OleDbConnection = Nothing
        Dim cnGlobal As SqlClient.SqlConnection = Nothing
        Dim cmdSQL As SqlClient.SqlCommand = Nothing
        Dim dsData As DataSet = Nothing
        Dim dtLocalData As DataTable = Nothing
        Try
            ' Builds its own connection from SQLNative's connection string instead of using the
            ' session connection, and opens it explicitly; the Finally block closes it.
            cnGlobal = New SqlClient.SqlConnection(New SQLNative().ConnectionString())
            cmdSQL = New SqlClient.SqlCommand
            cmdSQL.Connection = cnGlobal
            cnGlobal.Open()

            connDB = New OleDb.OleDbConnection(strConnString)
            connDB.Open()

            Dim strSQL As String = ""
            strSQL = "SELECT * FROM " & sTableName & " " & whereClause & ""
            ' The source rows are read into a DataTable by gf_GetDataTableOLEDB over the open
            ' Access connection.
            dtLocalData = gf_GetDataTableOLEDB(strSQL, connDB)

            ' WHERE 1=2 again loads only the target schema, which the command builder uses to
            ' generate the INSERT for each added row.
            strSQL = "SELECT * FROM " & sTableName & " WHERE 1=2;"
            dsData = New DataSet
            Dim daData As New SqlClient.SqlDataAdapter(strSQL, cnGlobal)
            Dim cmdBuilderData As New SqlClient.SqlCommandBuilder(daData)
            ' The table is named sTableName in the DataSet so the loop and the Update call can
            ' address it by that name.
            daData.Fill(dsData, sTableName)
            Dim i As Integer = 0
            For i = 0 To dtLocalData.Rows.Count - 1
                ' ItemArray copies values by position, so both tables need the same column order
                ' and count. More values than target columns, or a value that cannot convert to
                ' its column's type, makes Rows.Add throw.
                Dim fields() As Object = dtLocalData.Rows(i).ItemArray
                dsData.Tables(sTableName).Rows.Add(fields)
                fields = Nothing
            Next
            ' Every copied row is in the Added state, so Update sends one INSERT per row; with no
            ' source rows nothing is sent. The first failing row stops Update with an exception,
            ' and rows already sent stay in the table because no transaction is used.
            daData.Update(dsData, sTableName)
            dsData.Clear()
            Exit Sub
        Catch ex As Exception
            ' The error reaches the caller, and the Finally block still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure, so both connections and the data objects are
            ' released either way.
            If Not cnGlobal Is Nothing Then
                cnGlobal.Close()
                cnGlobal.Dispose()
            End If
            If Not cmdSQL Is Nothing Then
                cmdSQL.Dispose()
            End If
            If Not connDB Is Nothing Then
                connDB.Dispose()
            End If
            If Not cnGlobal Is Nothing Then
                cnGlobal.Dispose()
            End If
            If Not dsData Is Nothing Then
                dsData.Dispose()
            End If
            If Not dtLocalData Is Nothing Then
                dtLocalData.Dispose()
            End If
        End Try
    End Sub
End Class
