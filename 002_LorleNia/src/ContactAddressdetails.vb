' Maps one row of the address table onto a plain object with one private field per column and
' pass-through properties, and moves that data to and from SQL Server through the SQLNative
' helper. A new object gets its starting values either from the table's column defaults
' (parameterless constructor) or from the stored row with a given address_id (Guid constructor).
' InsertAddressDetails and UpdateAddressDetails write every field back, and both rely on parameter
' names matching column names. The four Update_Address*Flag functions and DeleteAddressDetails act
' on a contact's rows, selected by contact_id and tab_number, without reading or changing the
' object's fields. LoadFromReader and SetDefaultValues assign by position, so the column order of
' the address table, the field list and both methods must stay aligned.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Text

Public Class ContactAddressdetails

    'default constructor
    Public Sub New()

        ' Runs a schema query against the database, so creating an empty object already needs a
        ' working connection; the field initializers apply first and remain for any column whose
        ' default is DBNull.
        Me.SetDefaultValues()

    End Sub

    'overload constructor
    Public Sub New(ByVal id As Guid)

        ' This constructor does not call SetDefaultValues, so any column that is not found or is
        ' NULL keeps its field initializer: String.Empty, zero, Guid.Empty or DateTime's default
        ' value.
        Try

            ' Attempt to populate from database.
            Dim rdr As SqlDataReader

            Dim cmd As New SQLNative
            ' The key is passed as a typed UniqueIdentifier parameter, so the Guid is compared as
            ' a Guid and is never built into the statement text.
            cmd.AddParameter("@address_id", SqlDbType.UniqueIdentifier, id)

            ' SELECT * returns columns in table order, and LoadFromReader reads them by ordinal 0
            ' to 24, so a column added, removed or reordered in the table shifts every later
            ' field.
            rdr = cmd.ExecuteSqlReader("SELECT * FROM address WHERE address_id = @address_id")
            ' Only the first row is loaded; address_id is expected to identify a single row.
            If rdr.Read Then
                Me.LoadFromReader(rdr)
                rdr.Close()
            Else
                ' The reader is closed before the throw so that the not-found path does not leave
                ' it open.
                If Not rdr.IsClosed Then rdr.Close()
                ' This exception is caught by the empty Catch below, as is any database error. The
                ' caller therefore gets an object carrying only initializer values and cannot tell
                ' a missing row from a loaded one.
                Throw New ApplicationException("Address Details do not exist.")
            End If

        Catch ex As Exception
        End Try

    End Sub

#Region " class properties"

    'declare properties
    Public Property mailing_flag() As Integer
        Get
            Return _mailing_flag
        End Get
        Set(ByVal Value As Integer)
            _mailing_flag = Value
        End Set
    End Property

    ''' <summary>
    ''' contact_id together with tab_number is the pair that the flag functions and
    ''' DeleteAddressDetails use to find rows, one address row per tab of a contact.
    ''' </summary>
    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal Value As Guid)
            _contact_id = Value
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

    Public Property tab_number() As Integer
        Get
            Return _tab_number
        End Get
        Set(ByVal Value As Integer)
            _tab_number = Value
        End Set
    End Property


    ''' <summary>
    ''' address_id is the key that the Guid constructor looks up and that the WHERE clause of
    ''' UpdateAddressDetails matches on.
    ''' </summary>
    Public Property address_id() As Guid
        Get
            Return _address_id
        End Get
        Set(ByVal Value As Guid)
            _address_id = Value
        End Set
    End Property

    Public Property address1() As String
        Get
            Return _address1
        End Get
        Set(ByVal Value As String)
            _address1 = Value
        End Set
    End Property

    Public Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As DateTime)
            _modify_date = Value
        End Set
    End Property

    ''' <summary>
    ''' billing_flag, directory_flag, mailing_flag and sync_flag are also changed directly in the
    ''' table by the Update_Address*Flag functions, which do not refresh these fields.
    ''' </summary>
    Public Property billing_flag() As Integer
        Get
            Return _billing_flag
        End Get
        Set(ByVal Value As Integer)
            _billing_flag = Value
        End Set
    End Property

    Public Property zip() As String
        Get
            Return _zip
        End Get
        Set(ByVal Value As String)
            _zip = Value
        End Set
    End Property


    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property

    Public Property tab_name() As String
        Get
            Return _tab_name
        End Get
        Set(ByVal Value As String)
            _tab_name = Value
        End Set
    End Property

    Public Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal Value As DateTime)
            _create_date = Value
        End Set
    End Property

    Public Property address2() As String
        Get
            Return _address2
        End Get
        Set(ByVal Value As String)
            _address2 = Value
        End Set
    End Property

    Public Property directory_flag() As Integer
        Get
            Return _directory_flag
        End Get
        Set(ByVal Value As Integer)
            _directory_flag = Value
        End Set
    End Property

    Public Property sync_flag() As Integer
        Get
            Return _sync_flag
        End Get
        Set(ByVal Value As Integer)
            _sync_flag = Value
        End Set
    End Property


    Public Property first_name() As String
        Get
            Return _first_name
        End Get
        Set(ByVal Value As String)
            _first_name = Value
        End Set
    End Property

    Public Property last_name() As String
        Get
            Return _last_name
        End Get
        Set(ByVal Value As String)
            _last_name = Value
        End Set
    End Property

    Public Property middle_initial() As String
        Get
            Return _middle_initial
        End Get
        Set(ByVal Value As String)
            _middle_initial = Value
        End Set
    End Property
    
    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal Value As String)
            _company_name = Value
        End Set
    End Property
    
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property

    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property

    Public Property salutation() As String
        Get
            Return _salutation
        End Get
        Set(ByVal Value As String)
            _salutation = Value
        End Set
    End Property

    Public Property country() As String
        Get
            Return _country
        End Get
        Set(ByVal Value As String)
            _country = Value
        End Set
    End Property
    Public Property state() As String
        Get
            Return _state
        End Get
        Set(ByVal Value As String)
            _state = Value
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

    'declare local variables
    Private _mailing_flag As Integer
    ''' <summary>
    ''' The declaration order of these fields matches the ordinals in LoadFromReader and the row
    ''' indexes in SetDefaultValues. Keep all three in step when a column changes.
    ''' </summary>
    Private _contact_id As Guid
    Private _ol_client_id As Integer
    Private _tab_number As Integer
    Private _address_id As Guid
    ''' <summary>
    ''' String fields start as String.Empty, so their properties return an empty string rather than
    ''' Nothing until a value is set or loaded.
    ''' </summary>
    Private _address1 As String = String.Empty
    Private _modify_date As DateTime
    Private _billing_flag As Integer
    Private _zip As String = String.Empty
    Private _city As String = String.Empty
    Private _tab_name As String = String.Empty
    Private _create_date As DateTime
    Private _address2 As String = String.Empty
    Private _directory_flag As Integer
    Private _sync_flag As Integer
    Private _first_name As String = String.Empty
    Private _last_name As String = String.Empty
    Private _middle_initial As String = String.Empty
    Private _company_name As String = String.Empty
    Private _created_by_id As Guid
    Private _modified_by_id As Guid
    Private _salutation As String = String.Empty
    Private _country As String = String.Empty
    Private _state As String = String.Empty
    Private _qblinkid As String = String.Empty

    ''' <summary>
    ''' Copies the current row of an open reader into the fields by column ordinal. A NULL column is
    ''' skipped, so its field keeps whatever it held before; a Nothing or closed reader leaves every
    ''' field unchanged.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)

        If Not IsNothing(reader) AndAlso Not reader.IsClosed Then

            ' The typed getters require the column's SQL type to match exactly. For example, an
            ' int column read with GetInt32 works, but a smallint or bit column would throw
            ' InvalidCastException here.
            If Not reader.IsDBNull(0) Then Me._mailing_flag = reader.GetInt32(0)
            If Not reader.IsDBNull(1) Then Me._contact_id = reader.GetGuid(1)
            If Not reader.IsDBNull(2) Then Me._ol_client_id = reader.GetInt32(2)
            If Not reader.IsDBNull(3) Then Me._tab_number = reader.GetInt32(3)
            If Not reader.IsDBNull(4) Then Me._address_id = reader.GetGuid(4)
            If Not reader.IsDBNull(5) Then Me._address1 = reader.GetString(5)
            If Not reader.IsDBNull(6) Then Me._modify_date = reader.GetDateTime(6)
            If Not reader.IsDBNull(7) Then Me._billing_flag = reader.GetInt32(7)
            If Not reader.IsDBNull(8) Then Me._zip = reader.GetString(8)
            If Not reader.IsDBNull(9) Then Me._city = reader.GetString(9)
            If Not reader.IsDBNull(10) Then Me._tab_name = reader.GetString(10)
            If Not reader.IsDBNull(11) Then Me._create_date = reader.GetDateTime(11)
            If Not reader.IsDBNull(12) Then Me._address2 = reader.GetString(12)
            If Not reader.IsDBNull(13) Then Me._directory_flag = reader.GetInt32(13)
            If Not reader.IsDBNull(14) Then Me._sync_flag = reader.GetInt32(14)
            If Not reader.IsDBNull(15) Then Me._first_name = reader.GetString(15)
            If Not reader.IsDBNull(16) Then Me._last_name = reader.GetString(16)
            If Not reader.IsDBNull(17) Then Me._middle_initial = reader.GetString(17)
            If Not reader.IsDBNull(18) Then Me._company_name = reader.GetString(18)
            If Not reader.IsDBNull(19) Then Me._created_by_id = reader.GetGuid(19)
            If Not reader.IsDBNull(20) Then Me._modified_by_id = reader.GetGuid(20)
            If Not reader.IsDBNull(21) Then Me._salutation = reader.GetString(21)
            If Not reader.IsDBNull(22) Then Me._country = reader.GetString(22)
            If Not reader.IsDBNull(23) Then Me._state = reader.GetString(23)
            If Not reader.IsDBNull(24) Then Me._qblinkid = reader.GetString(24)
           
        End If

    End Sub

    ''' <summary>
    ''' Sets each field to the database default of the matching address column. Row n of the schema
    ''' result is assigned to the nth field, so the rows must come back in field order.
    ''' </summary>
    Protected Sub SetDefaultValues()

        Dim dt As DataTable
        Dim cmd As New SQLNative

        ' Returns one row per column of the address table. Fewer than 25 rows makes a later
        ' dt.Rows(n) throw, and a table name matched by no columns gives an empty table that fails
        ' at Rows(0).
        dt = cmd.ExecuteSqlDatatable("SELECT column_default FROM information_schema.columns WHERE table_name = 'address';")

        If Not dt Is Nothing Then
            ' A DBNull default means the column has none, so the field keeps its initializer.
            ' Otherwise the Object value is assigned through Visual Basic's implicit conversion to
            ' the field's type, which throws if the value cannot be converted.
            If dt.Rows(0)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._mailing_flag = dt.Rows(0)("COLUMN_DEFAULT")
            If dt.Rows(1)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._contact_id = dt.Rows(1)("COLUMN_DEFAULT")
            If dt.Rows(2)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._ol_client_id = dt.Rows(2)("COLUMN_DEFAULT")
            If dt.Rows(3)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._tab_number = dt.Rows(3)("COLUMN_DEFAULT")
            If dt.Rows(4)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._address_id = dt.Rows(4)("COLUMN_DEFAULT")
            If dt.Rows(5)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._address1 = dt.Rows(5)("COLUMN_DEFAULT")
            If dt.Rows(6)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._modify_date = dt.Rows(6)("COLUMN_DEFAULT")
            If dt.Rows(7)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._billing_flag = dt.Rows(7)("COLUMN_DEFAULT")
            If dt.Rows(8)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._zip = dt.Rows(8)("COLUMN_DEFAULT")
            If dt.Rows(9)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._city = dt.Rows(9)("COLUMN_DEFAULT")
            If dt.Rows(10)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._tab_name = dt.Rows(10)("COLUMN_DEFAULT")
            If dt.Rows(11)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._create_date = dt.Rows(11)("COLUMN_DEFAULT")
            If dt.Rows(12)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._address2 = dt.Rows(12)("COLUMN_DEFAULT")
            If dt.Rows(13)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._directory_flag = dt.Rows(13)("COLUMN_DEFAULT")
            If dt.Rows(14)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._sync_flag = dt.Rows(14)("COLUMN_DEFAULT")
            If dt.Rows(15)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._first_name = dt.Rows(15)("COLUMN_DEFAULT")
            If dt.Rows(16)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._last_name = dt.Rows(16)("COLUMN_DEFAULT")
            If dt.Rows(17)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._middle_initial = dt.Rows(17)("COLUMN_DEFAULT")
            If dt.Rows(18)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._company_name = dt.Rows(18)("COLUMN_DEFAULT")
            If dt.Rows(19)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._created_by_id = dt.Rows(19)("COLUMN_DEFAULT")
            If dt.Rows(20)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._modified_by_id = dt.Rows(20)("COLUMN_DEFAULT")
            If dt.Rows(21)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._salutation = dt.Rows(21)("COLUMN_DEFAULT")
            If dt.Rows(22)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._country = dt.Rows(22)("COLUMN_DEFAULT")
            If dt.Rows(23)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._state = dt.Rows(23)("COLUMN_DEFAULT")
            If dt.Rows(24)("COLUMN_DEFAULT") IsNot System.DBNull.Value Then Me._qblinkid = dt.Rows(24)("COLUMN_DEFAULT")
            ' Only the local reference is released; the fields already hold their copied values.
            dt = Nothing
        End If

    End Sub

    'insert new record
    Public Sub InsertAddressDetails()

        ' Parameters are added and their names appended in the same pass, so the values and the
        ' placeholder list stay in the same order.
        Dim cmd As New SQLNative
        Dim strSQL As String
        Dim strParams As New StringBuilder

        cmd.AddParameter("@mailing_flag", SqlDbType.Int, Me.mailing_flag)
        ' The first name has no leading comma and every later one starts with ", ", so the
        ' finished text is a clean comma-separated list.
        strParams.Append("@mailing_flag")

        cmd.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, Me.contact_id)
        strParams.Append(", @contact_id")

        cmd.AddParameter("@ol_client_id", SqlDbType.Int, Me.ol_client_id)
        strParams.Append(", @ol_client_id")

        cmd.AddParameter("@tab_number", SqlDbType.Int, Me.tab_number)
        strParams.Append(", @tab_number")

        cmd.AddParameter("@address_id", SqlDbType.UniqueIdentifier, Me.address_id)
        strParams.Append(", @address_id")

        cmd.AddParameter("@address1", SqlDbType.NVarChar, Me.address1)
        strParams.Append(", @address1")

        cmd.AddParameter("@modify_date", SqlDbType.DateTime, Me.modify_date)
        strParams.Append(", @modify_date")

        cmd.AddParameter("@billing_flag", SqlDbType.Int, Me.billing_flag)
        strParams.Append(", @billing_flag")

        cmd.AddParameter("@zip", SqlDbType.NVarChar, Me.zip)
        strParams.Append(", @zip")

        cmd.AddParameter("@city", SqlDbType.NVarChar, Me.city)
        strParams.Append(", @city")

        cmd.AddParameter("@tab_name", SqlDbType.NVarChar, Me.tab_name)
        strParams.Append(", @tab_name")

        cmd.AddParameter("@create_date", SqlDbType.DateTime, Me.create_date)
        strParams.Append(", @create_date")

        cmd.AddParameter("@address2", SqlDbType.NVarChar, Me.address2)
        strParams.Append(", @address2")

        cmd.AddParameter("@directory_flag", SqlDbType.Int, Me.directory_flag)
        strParams.Append(", @directory_flag")

        cmd.AddParameter("@sync_flag", SqlDbType.Int, Me.sync_flag)
        strParams.Append(", @sync_flag")

        cmd.AddParameter("@first_name", SqlDbType.NVarChar, Me.first_name)
        strParams.Append(", @first_name")

        cmd.AddParameter("@last_name", SqlDbType.NVarChar, Me.last_name)
        strParams.Append(", @last_name")

        cmd.AddParameter("@middle_initial", SqlDbType.NVarChar, Me.middle_initial)
        strParams.Append(", @middle_initial")

        cmd.AddParameter("@company_name", SqlDbType.NVarChar, Me.company_name)
        strParams.Append(", @company_name")

        cmd.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, Me.created_by_id)
        strParams.Append(", @created_by_id")

        cmd.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, Me.modified_by_id)
        strParams.Append(", @modified_by_id")

        cmd.AddParameter("@salutation", SqlDbType.NVarChar, Me.salutation)
        strParams.Append(", @salutation")

        cmd.AddParameter("@country", SqlDbType.NVarChar, Me.country)
        strParams.Append(", @country")

        cmd.AddParameter("@state", SqlDbType.NVarChar, Me.state)
        strParams.Append(", @state")

        cmd.AddParameter("@qblinkid", SqlDbType.NVarChar, Me.qblinkid)
        strParams.Append(", @qblinkid")

        ' One list serves both clauses. Removing "@" turns "@zip, @city" into "zip, city" for the
        ' column list, while the original text becomes the VALUES list, so each parameter name
        ' must be the column name with "@" in front.
        strSQL = String.Format("Insert Into address ({0}) Values ({1})", strParams.ToString().Replace("@", ""), strParams.ToString())
        ' Every field is written, including address_id, create_date and modify_date, so the caller
        ' must set these first. Fields never assigned go in as their initializer values.
        cmd.ExecuteSql(strSQL, True)

    End Sub


    'update existing record
    Public Sub UpdateAddressDetails()

        ' Each column gets one "column = @column" assignment, joined with ", " as in
        ' InsertAddressDetails.
        Dim cmd As New SQLNative
        Dim strSQL As String
        Dim strParams As New StringBuilder

        cmd.AddParameter("@mailing_flag", SqlDbType.Int, Me.mailing_flag)
        strParams.Append("mailing_flag = @mailing_flag")

        cmd.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, Me.contact_id)
        strParams.Append(", contact_id = @contact_id")

        cmd.AddParameter("@ol_client_id", SqlDbType.Int, Me.ol_client_id)
        strParams.Append(", ol_client_id = @ol_client_id")

        cmd.AddParameter("@tab_number", SqlDbType.Int, Me.tab_number)
        strParams.Append(", tab_number = @tab_number")

        ' address_id appears both in SET and in WHERE with the same parameter, so the key is
        ' written back unchanged and the row changed is the one whose address_id equals this
        ' object's value.
        cmd.AddParameter("@address_id", SqlDbType.UniqueIdentifier, Me.address_id)
        strParams.Append(", address_id = @address_id")

        cmd.AddParameter("@address1", SqlDbType.NVarChar, Me.address1)
        strParams.Append(", address1 = @address1")

        cmd.AddParameter("@modify_date", SqlDbType.DateTime, Me.modify_date)
        strParams.Append(", modify_date = @modify_date")

        cmd.AddParameter("@billing_flag", SqlDbType.Int, Me.billing_flag)
        strParams.Append(", billing_flag = @billing_flag")

        cmd.AddParameter("@zip", SqlDbType.NVarChar, Me.zip)
        strParams.Append(", zip = @zip")

        cmd.AddParameter("@city", SqlDbType.NVarChar, Me.city)
        strParams.Append(", city = @city")

        cmd.AddParameter("@tab_name", SqlDbType.NVarChar, Me.tab_name)
        strParams.Append(", tab_name = @tab_name")

        cmd.AddParameter("@create_date", SqlDbType.DateTime, Me.create_date)
        strParams.Append(", create_date = @create_date")

        cmd.AddParameter("@address2", SqlDbType.NVarChar, Me.address2)
        strParams.Append(", address2 = @address2")

        cmd.AddParameter("@directory_flag", SqlDbType.Int, Me.directory_flag)
        strParams.Append(", directory_flag = @directory_flag")

        cmd.AddParameter("@sync_flag", SqlDbType.Int, Me.sync_flag)
        strParams.Append(", sync_flag = @sync_flag")

        cmd.AddParameter("@first_name", SqlDbType.NVarChar, Me.first_name)
        strParams.Append(", first_name = @first_name")

        cmd.AddParameter("@last_name", SqlDbType.NVarChar, Me.last_name)
        strParams.Append(", last_name = @last_name")

        cmd.AddParameter("@middle_initial", SqlDbType.NVarChar, Me.middle_initial)
        strParams.Append(", middle_initial = @middle_initial")

        cmd.AddParameter("@company_name", SqlDbType.NVarChar, Me.company_name)
        strParams.Append(", company_name = @company_name")

        cmd.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, Me.created_by_id)
        strParams.Append(", created_by_id = @created_by_id")

        cmd.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, Me.modified_by_id)
        strParams.Append(", modified_by_id = @modified_by_id")

        cmd.AddParameter("@salutation", SqlDbType.NVarChar, Me.salutation)
        strParams.Append(", salutation = @salutation")

        cmd.AddParameter("@country", SqlDbType.NVarChar, Me.country)
        strParams.Append(", country = @country")

        cmd.AddParameter("@state", SqlDbType.NVarChar, Me.state)
        strParams.Append(", state = @state")

        cmd.AddParameter("@qblinkid", SqlDbType.NVarChar, Me.qblinkid)
        strParams.Append(", qblinkid = @qblinkid")

        ' If no row has this address_id, the statement changes nothing and no row is created.
        strSQL = String.Format("Update address Set {0} Where address_id = @address_id", strParams.ToString())
        cmd.ExecuteSql(strSQL, True)

    End Sub

    ''' <summary>
    ''' Clears billing_flag on every address row of the contact, then sets it to the given value on
    ''' the rows with the given tab number. For a contact with tabs 1, 2 and 3 called with tab 2 and
    ''' value 1, tabs 1 and 3 end at 0 and tab 2 at 1. The result is True on success and False on
    ''' any exception.
    ''' </summary>
    Function Update_AddressBillingFlag(ByVal _contactid As Guid, ByVal _tabnum As Integer, ByVal _chkbillingflag As Byte)
        Dim sSql As String
        Try
            Dim cmd As New SQLNative
            ' Guid.ToString gives the hyphenated form, which SQL Server converts back to a
            ' uniqueidentifier when comparing with contact_id.
            sSql = "Update address Set billing_flag =0 Where contact_id ='" & _contactid.ToString & "'"
            cmd.ExecuteSql(sSql, False)
            sSql = ""
            ' The Byte and Integer are turned into text, so value 1 and tab 2 give "billing_flag
            ' =1" and "tab_number=2". If this second statement fails, the flag has already been
            ' cleared on all the contact's rows and False is returned.
            sSql = "Update address Set billing_flag =" & _chkbillingflag & " Where contact_id ='" & _contactid.ToString & "' and tab_number=" & _tabnum & ""
            cmd.ExecuteSql(sSql, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Same two-step pattern as the billing function, applied to directory_flag: clear it on all of
    ''' the contact's rows, then set it on the rows for one tab number.
    ''' </summary>
    Function Update_AddressDirectoryFlag(ByVal _contactid As Guid, ByVal _tabnum As Integer, ByVal _chkDirectoryflag As Byte)
        Dim sSql As String
        Try
            Dim cmd As New SQLNative
            sSql = "Update address Set directory_flag =0 Where contact_id ='" & _contactid.ToString & "'"
            cmd.ExecuteSql(sSql, False)
            sSql = ""
            ' Passing 0 leaves directory_flag cleared on every row of the contact, because the
            ' second statement writes the same value the first already set.
            sSql = "Update address Set directory_flag =" & _chkDirectoryflag & " Where contact_id ='" & _contactid.ToString & "' and tab_number=" & _tabnum & ""
            cmd.ExecuteSql(sSql, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same two-step pattern for mailing_flag, so at most the rows with the given tab number hold a
    ''' nonzero value afterwards.
    ''' </summary>
    Function Update_AddressMailingFlag(ByVal _contactid As Guid, ByVal _tabnum As Integer, ByVal _chkMailingflag As Byte)
        Dim sSql As String
        Try
            Dim cmd As New SQLNative
            sSql = "Update address Set mailing_flag =0 Where contact_id ='" & _contactid.ToString & "'"
            cmd.ExecuteSql(sSql, False)
            sSql = ""
            ' The tab number is matched exactly, so a tab the contact does not have leaves every
            ' row at 0 and still returns True.
            sSql = "Update address Set mailing_flag =" & _chkMailingflag & " Where contact_id ='" & _contactid.ToString & "' and tab_number=" & _tabnum & ""
            cmd.ExecuteSql(sSql, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same two-step pattern for sync_flag. Like the other flag functions, it does not touch the
    ''' object's sync_flag field.
    ''' </summary>
    Function Update_AddressSyncFlag(ByVal _contactid As Guid, ByVal _tabnum As Integer, ByVal _chkSyncflag As Byte)
        Dim sSql As String
        Try
            Dim cmd As New SQLNative
            sSql = "Update address Set sync_flag =0 Where contact_id ='" & _contactid.ToString & "'"
            cmd.ExecuteSql(sSql, False)
            sSql = ""
            ' The first and second statements are sent separately through one SQLNative instance.
            sSql = "Update address Set sync_flag =" & _chkSyncflag & " Where contact_id ='" & _contactid.ToString & "' and tab_number=" & _tabnum & ""
            cmd.ExecuteSql(sSql, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Removes every address row that matches both the given contact and the given tab number. The
    ''' object's own fields are neither used nor changed.
    ''' </summary>
    Public Sub DeleteAddressDetails(ByVal id As Guid, ByVal tabnumber As Integer)


        Dim cmd As New SQLNative

        cmd.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, id)
        cmd.AddParameter("", SqlDbType.Int, tabnumber)

        ' The contact is bound as the @contact_id parameter, while the Integer tab number is
        ' turned into text in the statement, so tab 3 gives "tab_number=3".
        cmd.ExecuteSql("Delete FROM address WHERE contact_id = @contact_id AND tab_number=" & tabnumber, True)

    End Sub

End Class
