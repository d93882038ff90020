' Maps a single row of the communications table onto an object and writes it back to the database.
' A row is loaded either by its communication_id through a parameterized query, or from a reader
' the caller has already positioned on a row. LoadFromReader reads columns by position, so the
' SELECT * column order must match the order it expects. Insert and update pass every property as
' parameters to stored procedures, and the two delete methods remove rows by communication id or
' by address id. Each method builds its parameters on a new SQLNative instance before executing.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Text
Public Class ContactCommunicationDetails

#Region "Constructors"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Looks up the row for id and closes the reader on both the found and not-found branches. When
    ''' no row matches, it throws ApplicationException, so callers constructing from an id must be
    ''' ready to catch it.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        Dim reader As SqlDataReader
        Dim sql As New SQLNative
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, id)
        reader = sql.ExecuteSqlReader("SELECT * FROM communications WHERE communication_id = @communication_id")
        If reader.Read() Then
            LoadFromReader(reader)
            reader.Close()
        Else
            If (Not reader.IsClosed) Then
                reader.Close()
            End If
            Throw New ApplicationException("contact does not exist.")
        End If
    End Sub

    ''' <summary>
    ''' Never calls Read, so the caller must already have advanced the reader onto a row. The reader
    ''' is not closed here; the caller keeps ownership of it.
    ''' </summary>
    Public Sub New(ByVal reader As SqlDataReader)
        LoadFromReader(reader)
    End Sub

    ''' <summary>
    ''' Columns are read by ordinal 0 through 10. A null column leaves its field at the default:
    ''' Guid.Empty, 0, or an empty string. A Nothing or closed reader is skipped silently and leaves
    ''' every field at its default. A column whose type differs from the getter used, such as a
    ''' bigint read with GetInt32, throws InvalidCastException.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)
        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then
            If Not reader.IsDBNull(0) Then _communication_id = reader.GetGuid(0)
            If Not reader.IsDBNull(1) Then _ol_client_id = reader.GetInt32(1)
            If Not reader.IsDBNull(2) Then _description = reader.GetString(2)
            If Not reader.IsDBNull(3) Then _extension = reader.GetString(3)
            If Not reader.IsDBNull(4) Then _communication_type_id = reader.GetGuid(4)
            If Not reader.IsDBNull(5) Then _sort_order = reader.GetInt32(5)
            If Not reader.IsDBNull(6) Then _shuffle = reader.GetInt32(6)
            If Not reader.IsDBNull(7) Then _address_id = reader.GetGuid(7)
            If Not reader.IsDBNull(8) Then _contact_id = reader.GetGuid(8)
            If Not reader.IsDBNull(9) Then _system_type_id = reader.GetInt32(9)
            If Not reader.IsDBNull(10) Then _qblinkid = reader.GetString(10)
        End If
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Sends all eleven properties, including any that were never set. For example, a new object
    ''' with only description assigned sends Guid.Empty for every id and 0 for every integer. The
    ''' class never generates communication_id, so the caller must assign it before inserting.
    ''' </summary>
    Public Sub InsertCommunicatDetails()
        Dim sql As New SQLNative
        Dim cmd As New StringBuilder
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, communication_id)
        sql.AddParameter("@communication_type_id", SqlDbType.UniqueIdentifier, communication_type_id)
        sql.AddParameter("@description", SqlDbType.NVarChar, description)
        sql.AddParameter("@extension", SqlDbType.NVarChar, extension)
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, address_id)
        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sql.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sql.AddParameter("@system_type_id", SqlDbType.Int, system_type_id)
        sql.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)
        sql.ExecuteSP("sp_ContactCommunicationDetailsRevised_INS_byPK")
    End Sub

    ''' <summary>
    ''' The parameter list mirrors InsertCommunicatDetails. A column added to one method has to be
    ''' added to the other as well, or the two procedures receive different sets.
    ''' </summary>
    Public Sub UpdateCommunicationDetails()
        Dim sql As New SQLNative
        Dim cmd As New StringBuilder
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, communication_id)
        sql.AddParameter("@communication_type_id", SqlDbType.UniqueIdentifier, communication_type_id)
        sql.AddParameter("@description", SqlDbType.NVarChar, description)
        sql.AddParameter("@extension", SqlDbType.NVarChar, extension)
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, address_id)
        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)
        sql.AddParameter("@shuffle", SqlDbType.Int, shuffle)
        sql.AddParameter("@system_type_id", SqlDbType.Int, system_type_id)
        sql.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)
        sql.ExecuteSP("sp_ContactCommunicationDetailsRevised_UPDATE_byPK")

    End Sub

    ''' <summary>
    ''' Deletes by the id argument rather than this instance's communication_id, so it works from
    ''' any instance, including an empty one.
    ''' </summary>
    Public Sub DeleteCommunicationDetail(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@communication_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete FROM communications WHERE communication_id = @communication_id", True)
    End Sub

    ''' <summary>
    ''' Removes every communication row linked to the given address. The statement succeeds and
    ''' changes nothing when no row matches.
    ''' </summary>
    Public Sub DeleteCommmunicationDetailsOfAddressTab(ByVal id As Guid)
        Dim sql As New SQLNative
        sql.AddParameter("@address_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete FROM communications WHERE address_id = @address_id", True)
    End Sub

#End Region

#Region "Properties"

    Private _communication_id As Guid
    Property communication_id As Guid
        Get
            Return _communication_id
        End Get
        Set(value As Guid)
            _communication_id = value
        End Set
    End Property

    Private _ol_client_id As Integer
    Property ol_client_id As Integer
        Get
            Return _ol_client_id
        End Get
        Set(value As Integer)
            _ol_client_id = value
        End Set
    End Property

    ''' <summary>
    ''' Starting at String.Empty rather than Nothing means a null database value, or a row never
    ''' loaded, still yields an empty string. The same holds for extension and qblinkid.
    ''' </summary>
    Private _description As String = String.Empty
    Property description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    Private _extension As String = String.Empty
    Property extension As String
        Get
            Return _extension
        End Get
        Set(value As String)
            _extension = value
        End Set
    End Property

    Private _communication_type_id As Guid
    Property communication_type_id As Guid
        Get
            Return _communication_type_id
        End Get
        Set(value As Guid)
            _communication_type_id = value
        End Set
    End Property

    Private _sort_order As Integer
    Property sort_order As Integer
        Get
            Return _sort_order
        End Get
        Set(value As Integer)
            _sort_order = value
        End Set
    End Property

    Private _shuffle As Integer
    Property shuffle As Integer
        Get
            Return _shuffle
        End Get
        Set(value As Integer)
            _shuffle = value
        End Set
    End Property

    Private _address_id As Guid
    Property address_id As Guid
        Get
            Return _address_id
        End Get
        Set(value As Guid)
            _address_id = value
        End Set
    End Property
    Private _contact_id As Guid
    Property contact_id As Guid
        Get
            Return _contact_id
        End Get
        Set(value As Guid)
            _contact_id = value
        End Set
    End Property

    Private _system_type_id As Integer
    Property system_type_id As Integer
        Get
            Return _system_type_id
        End Get
        Set(value As Integer)
            _system_type_id = value
        End Set
    End Property
    Private _qblinkid As String = String.Empty
    Property qblinkid As String
        Get
            Return _qblinkid
        End Get
        Set(value As String)
            _qblinkid = value
        End Set
    End Property
#End Region

End Class
