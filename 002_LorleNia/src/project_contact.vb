' Persists one project_contact row from the values held in this object's properties, using the
' SqlConnection stored in the ASP.NET session under "cnGlobal". Insert and the two Update
' overloads share one pattern: a SqlDataAdapter fills a DataSet, a SqlCommandBuilder derives the
' write command from that adapter's SELECT, only properties that carry a value are copied into the
' row, and the adapter's Update sends the change. Unchecked and the Delete overloads instead build
' a single SQL statement and pass it to helpers. Each of the write methods reports its outcome as
' a Boolean rather than returning data.
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Information
Imports System

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Math
Public Class project_contact

#Region "Declarations"

    ''' <summary>
    ''' A Guid property counts as unset when it equals Guid.Empty, which is what comparing with
    ''' Nothing tests in Visual Basic, and such values are never written by Insert or Update.
    ''' </summary>
    Private _project_contact_id As Guid
    ''' <summary>
    ''' Nullable Int16 fields are unset only while they have no value; 0 still has a value and is
    ''' written, so is_default = 0 clears the column while Nothing leaves it as it was.
    ''' </summary>
    Private _is_active As Int16?
    Private _contact_id As Guid
    Private _is_default As Int16?
    Private _project_number As String
    Private _project_id As Guid
    Private _contact_role As String
    Private _sort_order As Int16?
    Private _shuffle As Int16?
    Private _ol_client_id As Int16?
    Private _role_id As Guid
    Private _qblinkid As String

#End Region

#Region "Properties"

    Public Property project_contact_id() As Guid
        Get
            Return _project_contact_id
        End Get
        Set(ByVal Value As Guid)
            _project_contact_id = Value
        End Set
    End Property

    Public Property is_active() As Int16?
        Get
            Return _is_active
        End Get
        Set(ByVal Value As Int16?)
            _is_active = Value
        End Set
    End Property

    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
        End Set
    End Property

    Public Property is_default() As Int16?
        Get
            Return _is_default
        End Get
        Set(ByVal Value As Int16?)
            _is_default = Value
        End Set
    End Property

    Public Property project_number() As String
        Get
            Return _project_number
        End Get
        Set(ByVal Value As String)
            _project_number = Value
        End Set
    End Property

    Public Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property

    Public Property contact_role() As String
        Get
            Return _contact_role
        End Get
        Set(ByVal Value As String)
            _contact_role = Value
        End Set
    End Property

    Public Property sort_order() As Int16?
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Int16?)
            _sort_order = Value
        End Set
    End Property

    Public Property shuffle() As Int16?
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Int16?)
            _shuffle = Value
        End Set
    End Property

    Public Property ol_client_id() As Int16?
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Int16?)
            _ol_client_id = Value
        End Set
    End Property

    Public Property role_id() As Guid
        Get
            Return _role_id
        End Get
        Set(ByVal Value As Guid)
            _role_id = Value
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

#End Region

#Region "Methods"

    ''' <summary>
    ''' The adapter, DataSet and builder are replaced on each Insert or Update call, so they only
    ''' hold the state of the most recent call on this instance.
    ''' </summary>
    Dim _ds_project_contact As DataSet
    Dim _da_project_contact As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder


    ''' <summary>
    ''' Adds one row built from the set properties and returns True, or returns False when any step
    ''' throws, including a failed database write.
    ''' </summary>
    Public Function Insert_project_contact() As Boolean

        Try

            ' The always-false filter returns no rows but still gives the DataSet the table's
            ' columns, so NewRow below has every column to assign.
            _da_project_contact = New SqlDataAdapter("SELECT * FROM project_contact WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_contact = New DataSet
            _da_project_contact.Fill(_ds_project_contact)

            ' The builder must exist before Update is called, because it derives the INSERT from
            ' the SELECT above.
            _cmdBuilder = New SqlCommandBuilder(_da_project_contact)

            'AddNew record to table.
            Dim myNewRow As DataRow

            myNewRow = _ds_project_contact.Tables(0).NewRow
            myNewRow.BeginEdit()

            ' Unset properties are skipped, so their columns stay DBNull in the new row rather
            ' than being given a value here.
            If project_contact_id <> Nothing Then myNewRow.Item("project_contact_id") = project_contact_id
            If is_active.HasValue Then myNewRow.Item("is_active") = is_active
            If contact_id <> Nothing Then myNewRow.Item("contact_id") = contact_id
            If is_default.HasValue Then myNewRow.Item("is_default") = is_default
            If project_number IsNot Nothing Then myNewRow.Item("project_number") = project_number
            If project_id <> Nothing Then myNewRow.Item("project_id") = project_id
            If contact_role IsNot Nothing Then myNewRow.Item("contact_role") = contact_role
            If sort_order.HasValue Then myNewRow.Item("sort_order") = sort_order
            If shuffle.HasValue Then myNewRow.Item("shuffle") = shuffle
            If ol_client_id.HasValue Then myNewRow.Item("ol_client_id") = ol_client_id
            If role_id <> Nothing Then myNewRow.Item("role_id") = role_id
            If qblinkid IsNot Nothing Then myNewRow.Item("qblinkid") = qblinkid

            myNewRow.EndEdit()
            ' The row must be added to the table, not just created, or Update finds no pending
            ' change and writes nothing.
            _ds_project_contact.Tables(0).Rows.Add(myNewRow)

            'Update DB
            _da_project_contact.Update(_ds_project_contact)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads the rows whose project_contact_id equals p_id, edits only the first, overwrites the
    ''' columns whose properties are set and saves it; returns False when no row matches. There is
    ''' no Try block, so a database failure throws to the caller instead of returning False.
    ''' </summary>
    Public Function Update_project_contact(ByVal p_id As Guid) As Boolean

        'Populate DataAdapter
        _da_project_contact = New SqlDataAdapter("SELECT * FROM project_contact WHERE project_contact_id = '" & p_id.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_contact = New DataSet
        _da_project_contact.Fill(_ds_project_contact)

        'Command  Builder
        _cmdBuilder = New SqlCommandBuilder(_da_project_contact)

        'Check for records and update
        If _ds_project_contact.Tables(0).Rows.Count = 0 Then
            'No record find
            Return False
        Else

            'Update record 
            Dim myRow As DataRow
            myRow = _ds_project_contact.Tables(0).Rows(0)
            myRow.BeginEdit()

            ' If project_contact_id holds a Guid other than p_id, the key column of the loaded row
            ' is overwritten with it.
            If project_contact_id <> Nothing Then myRow.Item("project_contact_id") = project_contact_id
            If is_active.HasValue Then myRow.Item("is_active") = is_active
            If contact_id <> Nothing Then myRow.Item("contact_id") = contact_id
            If is_default.HasValue Then myRow.Item("is_default") = is_default
            If project_number IsNot Nothing Then myRow.Item("project_number") = project_number
            If project_id <> Nothing Then myRow.Item("project_id") = project_id
            If contact_role IsNot Nothing Then myRow.Item("contact_role") = contact_role
            If sort_order.HasValue Then myRow.Item("sort_order") = sort_order
            If shuffle.HasValue Then myRow.Item("shuffle") = shuffle
            If ol_client_id.HasValue Then myRow.Item("ol_client_id") = ol_client_id
            If role_id <> Nothing Then myRow.Item("role_id") = role_id
            If qblinkid IsNot Nothing Then myRow.Item("qblinkid") = qblinkid

            myRow.EndEdit()

            'Update DB
            _da_project_contact.Update(_ds_project_contact)
            Return True

        End If

    End Function

    ''' <summary>
    ''' Works like the single-key overload but finds the row by project_id and contact_id; when
    ''' several rows share that pair, only the first returned is edited and the others keep their
    ''' values.
    ''' </summary>
    Public Function Update_project_contact(ByVal p_id As Guid, ByVal contactId As Guid) As Boolean

        'Populate DataAdapter
        _da_project_contact = New SqlDataAdapter("SELECT * FROM project_contact WHERE project_id = '" & p_id.ToString & "' AND contact_id = '" & contactId.ToString & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        _ds_project_contact = New DataSet
        _da_project_contact.Fill(_ds_project_contact)

        'Command  Builder
        _cmdBuilder = New SqlCommandBuilder(_da_project_contact)

        'Check for records and update
        If _ds_project_contact.Tables(0).Rows.Count = 0 Then
            'No record find
            Return False
        Else

            'Update record 
            Dim myRow As DataRow
            myRow = _ds_project_contact.Tables(0).Rows(0)
            myRow.BeginEdit()

            ' Because project_id and contact_id are written whenever they are set, values that
            ' differ from the arguments move the edited row to a different project and contact
            ' pair.
            If project_contact_id <> Nothing Then myRow.Item("project_contact_id") = project_contact_id
            If is_active.HasValue Then myRow.Item("is_active") = is_active
            If contact_id <> Nothing Then myRow.Item("contact_id") = contact_id
            If is_default.HasValue Then myRow.Item("is_default") = is_default
            If project_number IsNot Nothing Then myRow.Item("project_number") = project_number
            If project_id <> Nothing Then myRow.Item("project_id") = project_id
            If contact_role IsNot Nothing Then myRow.Item("contact_role") = contact_role
            If sort_order.HasValue Then myRow.Item("sort_order") = sort_order
            If shuffle.HasValue Then myRow.Item("shuffle") = shuffle
            If ol_client_id.HasValue Then myRow.Item("ol_client_id") = ol_client_id
            If role_id <> Nothing Then myRow.Item("role_id") = role_id
            If qblinkid IsNot Nothing Then myRow.Item("qblinkid") = qblinkid

            myRow.EndEdit()

            'Update DB
            _da_project_contact.Update(_ds_project_contact)
            Return True

        End If

    End Function

    ''' <summary>
    ''' Sets is_default to 0 on every row of the project given by p_id, whatever its contact;
    ''' returns True unless the helper throws.
    ''' </summary>
    Public Function Unchecked_project_contact(ByVal p_id As Guid) As Boolean

        Try

            'Declare SQL with param
            Dim strSql As String = "UPDATE project_contact SET is_default= 0 WHERE project_id = '" & p_id.ToString & "';"
            'Execute SQL to db
            mdlData.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes by project_contact_id; the result is True whenever ExecuteSql returns a non-zero
    ''' value, and any exception it raises reaches the caller because there is no Try block.
    ''' </summary>
    Public Function Delete_project_contact(ByVal p_id As Guid) As Boolean

        'Declare SQL with param
        Dim strSql As String = "DELETE FROM project_contact WHERE project_contact_id = '" & p_id.ToString & "';"

        'Create new instance
        Dim sql As New SQLNative
        'Execute SQL to db
        Return (sql.ExecuteSql(strSql, False) <> 0)

    End Function

    ''' <summary>
    ''' Deletes every row linking contact c_id to project p_id, with the same non-zero test on the
    ''' ExecuteSql result.
    ''' </summary>
    Public Function Delete_project_contact(ByVal p_id As Guid, ByVal c_id As Guid) As Boolean

        'Declare SQL with param
        Dim strSql As String = "DELETE FROM project_contact WHERE project_id = '" & p_id.ToString & "' AND contact_id = '" & c_id.ToString & "';"

        'Create new instance
        Dim sql As New SQLNative
        'Execute SQL to db
        Return (sql.ExecuteSql(strSql, False) <> 0)

    End Function
#End Region

End Class
