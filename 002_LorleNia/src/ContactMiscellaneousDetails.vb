' Maps one row of the contact_misc table to an object and writes it back to the database. The Guid
' constructor selects a row by key and fills the fields through LoadFromReader. The insert, update
' and delete methods each build a parameterised statement on a fresh SQLNative instance. Property
' names, column names and parameter names are kept identical, which lets the insert derive its
' column list from its parameter list. A new record is made with New(), given property values and
' inserted; an existing one is loaded with New(id), changed and then updated.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Text
Public Class ContactMiscellaneousDetails
    Private _contacts_misc_id As Guid
    ''' <summary>
    ''' String fields start as String.Empty, so a column that is DBNull in the database leaves an
    ''' empty string rather than Nothing after loading.
    ''' </summary>
    Private _field_name As String = String.Empty
    Private _field_value As String = String.Empty
    Private _sort_order As Int32
    Private _shuffle As Int32
    Private _image As String = String.Empty
    Private _ol_client_id As Int32
    Private _contact_id As Guid
    ''' <summary>
    ''' Held in full here; only the notes_secure getter shortens it, so the insert and update see
    ''' the shortened value.
    ''' </summary>
    Private _notes_secure As String = String.Empty


    Public Sub New()
        ' Standard ctor
    End Sub

    ''' <summary>
    ''' Loads one row by key. Both branches close the reader, and the failure branch closes it
    ''' before throwing, so a missing id raises ApplicationException without leaving the reader
    ''' open.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        Dim reader As SqlDataReader
        Dim native As New SQLNative

        native.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, id)
        reader = native.ExecuteSqlReader("SELECT * FROM contact_misc WHERE contacts_misc_id = @contacts_misc_id")
        If reader.Read Then
            LoadFromReader(reader)
            reader.Close()
        Else
            If Not reader.IsClosed Then
                reader.Close()
            End If
            Throw New ApplicationException("Miscellaneous Details do not exist.")
        End If
    End Sub


    Public Property contacts_misc_id() As Guid
        Get
            Return _contacts_misc_id
        End Get
        Set(ByVal Value As Guid)
            _contacts_misc_id = Value
        End Set
    End Property

    Public Property image() As String
        Get
            Return (_image)
        End Get
        Set(ByVal Value As String)
            _image = Value
        End Set
    End Property
    Public Property field_name() As String
        Get
            Return (_field_name)
        End Get
        Set(ByVal Value As String)
            _field_name = Value
        End Set
    End Property
    Public Property field_value() As String
        Get
            Return (_field_value)
        End Get
        Set(ByVal Value As String)
            _field_value = Value
        End Set
    End Property
    Public Property sort_order() As Int32
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Int32)
            _sort_order = Value
        End Set
    End Property
    Public Property shuffle() As Int32
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Int32)
            _shuffle = Value
        End Set
    End Property

    Public Property ol_client_id() As Int32
        Get
            Return _ol_client_id

        End Get
        Set(ByVal Value As Int32)
            _ol_client_id = Value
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
    Public Property notes_secure() As String
        Get
            ' Caps what callers and the save methods see at 5000 characters: a 6000-character note
            ' comes back as its first 5000, while a 300-character note is returned whole.
            Return Left(Me._notes_secure, 5000)
        End Get
        Set(ByVal Value As String)
            Me._notes_secure = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads columns by ordinal 0 to 8, so it depends on SELECT * returning the table's columns in
    ''' the order contacts_misc_id, field_name, field_value, sort_order, shuffle, image,
    ''' ol_client_id, contact_id, notes_secure. A DBNull column leaves that field at its current
    ''' value. A Nothing or closed reader loads nothing.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            If Not reader.IsDBNull(0) Then _contacts_misc_id = reader.GetGuid(0)
            If Not reader.IsDBNull(1) Then _field_name = reader.GetString(1)
            If Not reader.IsDBNull(2) Then _field_value = reader.GetString(2)
            If Not reader.IsDBNull(3) Then _sort_order = reader.GetInt32(3)
            If Not reader.IsDBNull(4) Then _shuffle = reader.GetInt32(4)
            If Not reader.IsDBNull(5) Then _image = reader.GetString(5)
            If Not reader.IsDBNull(6) Then _ol_client_id = reader.GetInt32(6)
            If Not reader.IsDBNull(7) Then _contact_id = reader.GetGuid(7)
            If Not reader.IsDBNull(8) Then _notes_secure = reader.GetString(8)
        End If
    End Sub

    ''' <summary>
    ''' The caller must set contacts_misc_id before calling, since the key is taken from the
    ''' property and not generated here.
    ''' </summary>
    Public Sub InsertMiscellaneousDetails()
        Dim sql As String
        Dim native As SQLNative = New SQLNative()
        Dim sb As StringBuilder = New StringBuilder
        native.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, contacts_misc_id)
        ' The builder collects only parameter names, in the same order as the parameters, so a
        ' single string can serve as both the column list and the values list.
        sb.Append("@contacts_misc_id")
        native.AddParameter("@field_name", SqlDbType.NVarChar, field_name)
        sb.Append(", @field_name")
        native.AddParameter("@field_value", SqlDbType.NVarChar, field_value)
        sb.Append(", @field_value")
        native.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sb.Append(", @sort_order")
        native.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sb.Append(", @shuffle")
        native.AddParameter("@image", SqlDbType.NText, image)
        sb.Append(", @image")
        native.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sb.Append(", @ol_client_id")
        native.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sb.Append(", @contact_id")
        native.AddParameter("@notes_secure", SqlDbType.NVarChar, notes_secure)
        sb.Append(", @notes_secure")

        ' Stripping "@" turns "@contacts_misc_id, @field_name, ..." into "contacts_misc_id,
        ' field_name, ...", so column i always lines up with value i.
        sql = String.Format("Insert Into contact_misc ({0}) Values ({1})", sb.ToString.Replace("@", ""), sb.ToString())
        native.ExecuteSql(sql, True)
    End Sub

    Public Sub UpdateMiscellaneousDetails()
        Dim sql As String
        Dim native As SQLNative = New SQLNative()
        Dim sb As StringBuilder = New StringBuilder
        Dim reader As SqlDataReader
        native.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, contacts_misc_id)
        ' The key is also written to itself in the SET list; the WHERE clause uses the same
        ' @contacts_misc_id parameter, so the row that is matched keeps its key.
        sb.Append("contacts_misc_id = @contacts_misc_id")
        native.AddParameter("@field_name", SqlDbType.NVarChar, field_name)
        sb.Append(", field_name = @field_name")
        native.AddParameter("@field_value", SqlDbType.NVarChar, field_value)
        sb.Append(", field_value = @field_value")
        native.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sb.Append(", sort_order = @sort_order")
        native.AddParameter("@image", SqlDbType.NText, image)
        sb.Append(", image = @image")
        native.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sb.Append(", shuffle = @shuffle")
        native.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sb.Append(", ol_client_id = @ol_client_id")
        native.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sb.Append(", contact_id = @contact_id")
        native.AddParameter("@notes_secure", SqlDbType.NVarChar, notes_secure)
        sb.Append(", notes_secure = @notes_secure")

        ' Every column is rewritten from the current property values, so any field the caller
        ' never set or loaded overwrites the stored value with its default.
        sql = String.Format("Update contact_misc Set {0} Where contacts_misc_id = @contacts_misc_id", sb.ToString())
        ' Run through the reader call, and the reader is closed at once because an UPDATE returns
        ' no rows to read.
        reader = native.ExecuteSqlReader(sql)
        reader.Close()
    End Sub

    ''' <summary>
    ''' Works from the id argument rather than from this object's contacts_misc_id, so it can delete
    ''' any row whatever this instance holds.
    ''' </summary>
    Public Sub DeleteMiscellaneousDetails(ByVal id As Guid)
        Dim sql As String
        Dim native As SQLNative = New SQLNative
        native.AddParameter("@contacts_misc_id", SqlDbType.UniqueIdentifier, id)
        sql = "Delete FROM contact_misc WHERE contacts_misc_id = @contacts_misc_id"
        native.ExecuteSql(sql, True)
    End Sub
End Class
