' Maps one row of the contact table onto a set of properties and gathers shared helpers for
' contacts. An instance is filled in one of two ways: from an id, where the constructor runs
' SELECT * and passes the reader to LoadFromReader, or from a reader the caller has already
' positioned. Create writes the whole instance back as an INSERT, and Update writes it as an
' UPDATE keyed on contact_id. Deletion goes through the shared Delete, which asks
' CheckRecordsForContact for a blocking message and, only when that message is empty, removes the
' row and logs each sync link in sync_deleted_items before removing the links. gf_BillingColor and
' gf_ContactTotalPaid derive balances from the invoice and transaction tables, and several shared
' functions read the connection, user id or client id from the ASP.NET session, so they need a
' current HttpContext. The two ShowNoResultFound methods put one message row into an empty
' GridView or DataGrid.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Every string field starts as String.Empty and every other field at its type default. A row with
''' NULL columns, or an instance built with New(), therefore reads as empty text, Guid.Empty, zero
''' or DateTime.MinValue rather than Nothing.
''' </summary>
Public Class Contact

    ''' <summary>
    ''' Leaves every field at its default; Newcontact uses this and then sets only contact_id.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the single contact row with the given id. When no row matches, the reader is closed
    ''' and an ApplicationException is thrown, so callers that may pass an unknown id must catch it.
    ''' </summary>
    Public Sub New(ByVal id As Guid)
        Dim dr As SqlDataReader
        Dim sql As New SQLNative
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, id)
        ' SELECT * must return the table's columns in the order LoadFromReader reads them by
        ' ordinal, 0 through 36.
        dr = sql.ExecuteSqlReader("SELECT * FROM contact WHERE contact_id = @contact_id")
        ' Read moves the reader onto the first row; LoadFromReader reads whatever row the reader
        ' is on, so it has to come after this call.
        If dr.Read() Then
            LoadFromReader(dr)
            dr.Close()
        Else
            ' The reader is closed before the throw so it is released on the failure path as well.
            If dr.IsClosed = False Then dr.Close()
            Throw New ApplicationException("contact does not exist.")
        End If
    End Sub

    ''' <summary>
    ''' The caller must already have called Read, so the reader sits on a row whose columns follow
    ''' LoadFromReader's ordinal layout. This constructor neither advances nor closes the reader,
    ''' which stays with the caller. A Nothing or closed reader leaves every field at its default.
    ''' </summary>
    Public Sub New(ByVal reader As SqlDataReader)
        LoadFromReader(reader)
    End Sub

    Dim _contact_name As String = String.Empty
    Public Property contact_name() As String
        Get
            Return _contact_name
        End Get
        Set(ByVal value As String)
            _contact_name = value
        End Set
    End Property

    Dim _ol_client_id As Int32
    Public Property ol_client_id() As Int32
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As Int32)
            _ol_client_id = value
        End Set
    End Property

    Dim _company_name As String = String.Empty
    Public Property company_name() As String
        Get
            Return _company_name
        End Get
        Set(ByVal value As String)
            _company_name = value
        End Set
    End Property

    Dim _contact_id As Guid
    Public Property contact_id() As Guid
        Get
            Return _contact_id
        End Get
        Set(ByVal value As Guid)
            _contact_id = value
        End Set
    End Property

    Dim _category As String = String.Empty
    Public Property category() As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Dim _user_id As Guid
    Public Property user_id() As Guid
        Get
            Return _user_id
        End Get
        Set(ByVal value As Guid)
            _user_id = value
        End Set
    End Property

    Dim _terms As Guid
    Public Property terms() As Guid
        Get
            Return _terms
        End Get
        Set(ByVal value As Guid)
            _terms = value
        End Set
    End Property

    Dim _account_number As String = String.Empty
    Public Property account_number() As String
        Get
            Return _account_number
        End Get
        Set(ByVal value As String)
            _account_number = value
        End Set
    End Property

    Dim _job_title As String = String.Empty
    Public Property job_title() As String
        Get
            Return _job_title
        End Get
        Set(ByVal value As String)
            _job_title = value
        End Set
    End Property

    Dim _clc_primarycommunication As String = String.Empty
    Public Property clc_primarycommunication() As String
        Get
            Return _clc_primarycommunication
        End Get
        Set(ByVal value As String)
            _clc_primarycommunication = value
        End Set
    End Property

    Dim _first_name As String = String.Empty
    Public Property first_name() As String
        Get
            Return _first_name
        End Get
        Set(ByVal value As String)
            _first_name = value
        End Set
    End Property

    Dim _last_name As String = String.Empty
    Public Property last_name() As String
        Get
            Return _last_name
        End Get
        Set(ByVal value As String)
            _last_name = value
        End Set
    End Property

    Dim _salutation As String = String.Empty
    Public Property salutation() As String
        Get
            Return _salutation
        End Get
        Set(ByVal value As String)
            _salutation = value
        End Set
    End Property

    Dim _name_suffix As String = String.Empty
    Public Property name_suffix() As String
        Get
            Return _name_suffix
        End Get
        Set(ByVal value As String)
            _name_suffix = value
        End Set
    End Property

    Dim _middle_initial As String = String.Empty
    Public Property middle_initial() As String
        Get
            Return _middle_initial
        End Get
        Set(ByVal value As String)
            _middle_initial = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a Double but filled by LoadFromReader through GetInt32, and sent by Create and
    ''' Update as a Float parameter; clc_flag_sync and flag_lock follow the same pattern.
    ''' </summary>
    Dim _clc_flag_active As Double
    Public Property clc_flag_active() As Double
        Get
            Return _clc_flag_active
        End Get
        Set(ByVal value As Double)
            _clc_flag_active = value
        End Set
    End Property

    Dim _clc_flag_sync As Double
    Public Property clc_flag_sync() As Double
        Get
            Return _clc_flag_sync
        End Get
        Set(ByVal value As Double)
            _clc_flag_sync = value
        End Set
    End Property

    Dim _flag_lock As Double
    Public Property flag_lock() As Double
        Get
            Return _flag_lock
        End Get
        Set(ByVal value As Double)
            _flag_lock = value
        End Set
    End Property

    Dim _clc_contact_name_display As String = String.Empty
    Public Property clc_contact_name_display() As String
        Get
            Return _clc_contact_name_display
        End Get
        Set(ByVal value As String)
            _clc_contact_name_display = value
        End Set
    End Property

    Dim _clc_sync_method As String = String.Empty
    Public Property clc_sync_method() As String
        Get
            Return _clc_sync_method
        End Get
        Set(ByVal value As String)
            _clc_sync_method = value
        End Set
    End Property

    Dim _misc_comments As String = String.Empty
    Public Property misc_comments() As String
        Get
            Return _misc_comments
        End Get
        Set(ByVal value As String)
            _misc_comments = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns at most the first 1000 characters while the field keeps the full text.
    ''' Because Create and Update read through the property, a 1200-character value is written as
    ''' its first 1000 characters.
    ''' </summary>
    Dim _misc_keywords As String = String.Empty
    Public Property misc_keywords() As String
        Get
            Return Left(_misc_keywords, 1000)
        End Get
        Set(ByVal value As String)
            _misc_keywords = value
        End Set
    End Property

    Dim _misc_referred As String = String.Empty
    Public Property misc_referred() As String
        Get
            Return _misc_referred
        End Get
        Set(ByVal value As String)
            _misc_referred = value
        End Set
    End Property

    Dim _misc_assignedto As Guid
    Public Property misc_assignedto() As Guid
        Get
            Return _misc_assignedto
        End Get
        Set(ByVal value As Guid)
            _misc_assignedto = value
        End Set
    End Property

    Dim _misc_image As String = String.Empty
    Public Property misc_image() As String
        Get
            Return _misc_image
        End Get
        Set(ByVal value As String)
            _misc_image = value
        End Set
    End Property

    Dim _create_date As DateTime
    Public Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal value As DateTime)
            _create_date = value
        End Set
    End Property

    Dim _modify_date As DateTime
    Public Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal value As DateTime)
            _modify_date = value
        End Set
    End Property

    Dim _created_by_id As Guid
    Public Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal value As Guid)
            _created_by_id = value
        End Set
    End Property

    Dim _modified_by_id As Guid
    Public Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal value As Guid)
            _modified_by_id = value
        End Set
    End Property

    ''' <summary>
    ''' gf_BillingColor writes "yellow", "green" or "red" into this column directly in the database;
    ''' this field sees the new value only after the contact is loaded again.
    ''' </summary>
    Dim _clc_flag_billing As String = String.Empty
    Public Property clc_flag_billing() As String
        Get
            Return _clc_flag_billing
        End Get
        Set(ByVal value As String)
            _clc_flag_billing = value
        End Set
    End Property

    Dim _qb_id As String = String.Empty
    Public Property qb_id() As String
        Get
            Return _qb_id
        End Get
        Set(ByVal value As String)
            _qb_id = value
        End Set
    End Property

    ''' <summary>
    ''' gf_BillingColor updates this column in the database without touching any instance. An
    ''' instance loaded earlier keeps the old balance, and Update writes that loaded value back.
    ''' </summary>
    Dim _clc_account_balance As Double
    Public Property clc_account_balance() As Double
        Get
            Return _clc_account_balance
        End Get
        Set(ByVal value As Double)
            _clc_account_balance = value
        End Set
    End Property

    Dim _contact_type As String = String.Empty
    Public Property contact_type() As String
        Get
            Return _contact_type
        End Get
        Set(ByVal value As String)
            _contact_type = value
        End Set
    End Property

    Dim _old_fmp_id As Guid
    Public Property old_fmp_id() As Guid
        Get
            Return _old_fmp_id
        End Get
        Set(ByVal value As Guid)
            _old_fmp_id = value
        End Set
    End Property

    Dim _qblinkid As String = String.Empty
    Public Property qblinkid() As String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As String)
            _qblinkid = value
        End Set
    End Property

    Dim _clc_primary_communication As String = String.Empty
    Public Property clc_primary_communication() As String
        Get
            Return _clc_primary_communication
        End Get
        Set(ByVal value As String)
            _clc_primary_communication = value
        End Set
    End Property

    Dim _clc_retainer_balance As Double
    Public Property clc_retainer_balance() As Double
        Get
            Return _clc_retainer_balance
        End Get
        Set(ByVal value As Double)
            _clc_retainer_balance = value
        End Set
    End Property

    ''' <summary>
    ''' From here through vl_values_id, LoadFromReader does not load these fields and Create and
    ''' Update do not write them. Only InsertCheckBoxDtails and UpdateCheckBoxDtails send them,
    ''' together with contact_id and ol_client_id.
    ''' </summary>
    Dim _sort_order As Int32
    Public Property sort_order() As Int32
        Get
            Return _sort_order
        End Get
        Set(ByVal value As Int32)
            _sort_order = value
        End Set
    End Property

    Dim _contact_check_box_id As Guid
    Public Property contact_check_box_id() As Guid
        Get
            Return _contact_check_box_id
        End Get
        Set(ByVal value As Guid)
            _contact_check_box_id = value
        End Set
    End Property

    Dim _is_selected As Int32
    Public Property is_selected() As Int32
        Get
            Return _is_selected
        End Get
        Set(ByVal value As Int32)
            _is_selected = value
        End Set
    End Property


    Dim _is_visible As Int32
    Public Property is_visible() As Int32
        Get
            Return _is_visible
        End Get
        Set(ByVal value As Int32)
            _is_visible = value
        End Set
    End Property
    Dim _vl_values_id As Guid
    Public Property vl_values_id() As Guid
        Get
            Return _vl_values_id
        End Get
        Set(ByVal value As Guid)
            _vl_values_id = value
        End Set
    End Property

    Dim __event_id As Guid
    Public Property event_id() As Guid
        Get
            Return __event_id
        End Get
        Set(ByVal value As Guid)
            __event_id = value
        End Set
    End Property

#Region "Create New contact Object"

    ''' <summary>
    ''' Returns an unsaved instance with only contact_id set. Nothing reaches the database until
    ''' Create runs, and every other column is written from its default unless it is set first.
    ''' </summary>
    Public Shared Function Newcontact(ByVal id As Guid) As Contact
        Dim objContact As New Contact
        objContact.contact_id = id
        Return objContact
    End Function

#End Region

#Region "Retrieve Methods"

    ''' <summary>
    ''' Behaves the same as the id constructor, including the ApplicationException when the id has
    ''' no row.
    ''' </summary>
    Public Shared Function Getcontact(ByVal id As Guid) As Contact
        Return New Contact(id)
    End Function


#End Region

#Region "Application Specific Functions"

    ' This function will set the billing color for the image in the address book directory
    Public Shared Function gf_BillingColor(ByVal pContactID As String)
        ' Recomputes a contact's balance and billing color and saves both on the contact row.
        ' Returns True when the queries finish, whether or not the update ran, and False when
        ' anything throws. With no As clause, the result is a Boolean boxed in an Object.
        Dim ls_sql As String
        Dim ldec_TotalInvoice As Decimal
        Dim ldec_TotalPayment As Decimal
        ' Held as text: the Decimal difference becomes a String when assigned, and is converted
        ' back for the comparison with 0 and for the Money parameter.
        Dim ls_TotalDue As String

        Try
            Dim lstr_Color As String = String.Empty
            Dim sql As New SQLNative

            ' Round-tripping through Guid.Parse puts a canonical GUID string into the queries
            ' below. Text that is not a GUID throws FormatException here, and the Catch turns that
            ' into False before any query runs.
            pContactID = Guid.Parse(pContactID).ToString()

            ' Totals invoices whose remit_date is strictly before today; the date text comes from
            ' AOCulture.gf_ConvertToSystemDate.
            ls_sql = "SELECT SUM(ISNULL(invoice_amount, 0))   FROM Invoice WHERE contact_id = '" & pContactID & "' AND remit_date < '" & AOCulture.gf_ConvertToSystemDate(Date.Today) & "'"
            ' Runs on the session connection stored under cnGlobal. SUM returns NULL when nothing
            ' matches; appending "" and passing the text through Val turns an empty or Nothing
            ' result into 0, so a contact with no invoices counts as zero invoiced.
            ldec_TotalInvoice = Val(mdlData.gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "")

            ' Counts payments dated up to and including today, so a payment made today counts
            ' while an invoice whose remit_date is today does not. Rows with
            ' flag_payment_to_retainer = 1 are left out, and a NULL flag counts as a payment.
            ls_sql = "SELECT SUM(ISNULL(amount, 0))   FROM transaction_table WHERE contact_id = '" & pContactID & "' AND (flag_payment_to_retainer <> 1  or flag_payment_to_retainer is Null) AND "
            ls_sql = ls_sql & "transaction_date <= '" & AOCulture.gf_ConvertToSystemDate(Date.Today) & "'"

            ldec_TotalPayment = Val(mdlData.gf_ExecuteQueryScalar(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "")
            ' Example: invoices of 300 and payments of 100 give "200"; invoices of 500 and
            ' payments of 500 give "0".
            ls_TotalDue = ldec_TotalInvoice - ldec_TotalPayment


            ' The update runs only when the difference text is numeric; either way the method goes
            ' on to return True.
            If IsNumeric(ls_TotalDue) Then
                ls_sql = "Update contact Set clc_flag_billing = @clc_flag_billing, clc_account_balance = @clc_account_balance WHERE contact_id = @contact_id"

                ' Example traces: a due amount of 200 gives red; 0 due with 500 invoiced gives
                ' green.
                If ls_TotalDue <= 0 Then
                    ' A zero invoice total gives yellow even when payments make the balance
                    ' negative; for example, no invoices and 50 paid gives -50 and yellow.
                    If ldec_TotalInvoice = 0 Then
                        sql.AddParameter("@clc_flag_billing", SqlDbType.Text, "yellow") ' Do Not Bill
                    Else
                        sql.AddParameter("@clc_flag_billing", SqlDbType.Text, "green") ' All Paid Up
                    End If
                Else
                    sql.AddParameter("@clc_flag_billing", SqlDbType.Text, "red") ' Bill By The Numbers
                End If
                ' The stored balance keeps its sign, so an overpayment is saved as a negative
                ' amount.
                sql.AddParameter("@clc_account_balance", SqlDbType.Money, ls_TotalDue)
                sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, Guid.Parse(pContactID))
                sql.ExecuteSql(ls_sql, True)
            End If

            Return True
        Catch ex As Exception

            ' The exception is dropped, so the caller sees only False and the contact row may be
            ' unchanged.
            Return False
        End Try
    End Function

    'Update modify_date of contact (before calling this function set new date to contact.modify_date)
    Public Shared Function fg_UpdateModifyDate(ByVal contact_id As Guid, ByVal modify_date As DateTime) As Integer
        ' Writes only modify_date for one contact, on a fresh connection built from SQLNative's
        ' ConnectionString. Returns the ExecuteNonQuery row count, which is 0 when no contact has
        ' that id.
        Dim comm As SqlCommand

        Try
            Using conn As New SqlConnection((New SQLNative).ConnectionString)
                ' A newly created connection starts closed, so this opens it. Using disposes it on
                ' every exit, including the Return inside the block and any exception.
                If conn.State <> ConnectionState.Open Then conn.Open()
                comm = conn.CreateCommand

                With comm
                    .CommandText = "update contact set modify_date=@modify_date where contact_id=@contact_id"
                    .CommandType = CommandType.Text
                    .Transaction = Nothing
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
                    .Parameters.Add(New SqlParameter("@modify_date", SqlDbType.DateTime)).Value = modify_date
                End With

                Return comm.ExecuteNonQuery()
            End Using
        Catch ex As SqlException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Picks the contact client name for the current request. Requests whose user agent contains
    ''' MACINTOSH, in any letter case, get the user's mac_contacts_client setting; all others get
    ''' "Outlook".
    ''' </summary>
    Public Shared Function gf_GetMACSetting() As String

        Dim mac_contacts_client_setting As String

        ' If anything inside throws, the empty Catch lets control reach End Function, so the
        ' function returns Nothing instead of a name.
        Try
            'Get Mac Setting from user_sync_options
            If HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT").ToUpper.Contains("MACINTOSH") Then

                ' The user id comes from the session key gs_user_id, and the query runs on the
                ' session connection under cnGlobal.
                mac_contacts_client_setting = mdlData.gf_ExecuteQueryScalar("SELECT mac_contacts_client FROM user_sync_options WHERE user_id='" & HttpContext.Current.Session("gs_user_id") & "'", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                ' VB treats Nothing as equal to "", so both an empty setting and a Nothing result
                ' fall back to "Outlook".
                If mac_contacts_client_setting <> "" Then
                    Return mac_contacts_client_setting
                Else
                    Return "Outlook"
                End If

            Else
                Return "Outlook"
            End If

        Catch ex As Exception


        End Try

    End Function

#End Region
#Region "load from reader"

    ''' <summary>
    ''' Copies columns 0 to 36 of the current row into the fields by ordinal, so the row's column
    ''' order must match the field order below. A NULL column leaves its field at the default. A
    ''' Nothing or closed reader is skipped and nothing is read.
    ''' </summary>
    Protected Sub LoadFromReader(ByVal reader As SqlDataReader)
        'If the reader is closed without initialization or completion
        If IsNothing(reader) OrElse reader.IsClosed Then
        Else
            ' Typed getters do not convert, so each column must hold exactly the type read; for
            ' example, ordinal 3 must be a uniqueidentifier for GetGuid. A mismatch throws
            ' InvalidCastException part way through, after the earlier fields are already set.
            If Not reader.IsDBNull(0) Then _contact_name = reader.GetString(0)
            If Not reader.IsDBNull(1) Then _ol_client_id = reader.GetInt32(1)
            If Not reader.IsDBNull(2) Then _company_name = reader.GetString(2)
            If Not reader.IsDBNull(3) Then _contact_id = reader.GetGuid(3)
            If Not reader.IsDBNull(4) Then _category = reader.GetString(4)
            If Not reader.IsDBNull(5) Then _user_id = reader.GetGuid(5)
            If Not reader.IsDBNull(6) Then _terms = reader.GetGuid(6)
            If Not reader.IsDBNull(7) Then _account_number = reader.GetString(7)
            If Not reader.IsDBNull(8) Then _job_title = reader.GetString(8)
            If Not reader.IsDBNull(9) Then _clc_primarycommunication = reader.GetString(9)
            If Not reader.IsDBNull(10) Then _first_name = reader.GetString(10)
            If Not reader.IsDBNull(11) Then _last_name = reader.GetString(11)
            If Not reader.IsDBNull(12) Then _salutation = reader.GetString(12)
            If Not reader.IsDBNull(13) Then _name_suffix = reader.GetString(13)
            If Not reader.IsDBNull(14) Then _middle_initial = reader.GetString(14)
            ' Ordinals 15 to 17 are read as Int32 and widened into the Double fields.
            If Not reader.IsDBNull(15) Then _clc_flag_active = reader.GetInt32(15)
            If Not reader.IsDBNull(16) Then _clc_flag_sync = reader.GetInt32(16)
            If Not reader.IsDBNull(17) Then _flag_lock = reader.GetInt32(17)
            If Not reader.IsDBNull(18) Then _clc_contact_name_display = reader.GetString(18)
            If Not reader.IsDBNull(19) Then _clc_sync_method = reader.GetString(19)
            If Not reader.IsDBNull(20) Then _misc_comments = reader.GetString(20)
            If Not reader.IsDBNull(21) Then _misc_keywords = reader.GetString(21)
            If Not reader.IsDBNull(22) Then _misc_referred = reader.GetString(22)
            If Not reader.IsDBNull(23) Then _misc_assignedto = reader.GetGuid(23)
            If Not reader.IsDBNull(24) Then _misc_image = reader.GetString(24)
            If Not reader.IsDBNull(25) Then _create_date = reader.GetDateTime(25)
            If Not reader.IsDBNull(26) Then _modify_date = reader.GetDateTime(26)
            If Not reader.IsDBNull(27) Then _created_by_id = reader.GetGuid(27)
            If Not reader.IsDBNull(28) Then _modified_by_id = reader.GetGuid(28)
            If Not reader.IsDBNull(29) Then _clc_flag_billing = reader.GetString(29)
            If Not reader.IsDBNull(30) Then _qb_id = reader.GetString(30)
            ' GetDouble needs a float column; ordinals 31 and 36 fill the two balance fields.
            If Not reader.IsDBNull(31) Then _clc_account_balance = reader.GetDouble(31)
            If Not reader.IsDBNull(32) Then _contact_type = reader.GetString(32)
            If Not reader.IsDBNull(33) Then _old_fmp_id = reader.GetGuid(33)
            If Not reader.IsDBNull(34) Then _qblinkid = reader.GetString(34)
            If Not reader.IsDBNull(35) Then _clc_primary_communication = reader.GetString(35)
            If Not reader.IsDBNull(36) Then _clc_retainer_balance = reader.GetDouble(36)
        End If
    End Sub

#End Region

#Region "create"

    ''' <summary>
    ''' Inserts a new contact row from the same 37 fields LoadFromReader covers. Unset Guid fields
    ''' go in as Guid.Empty, not NULL. create_date and modify_date must be set first, because
    ''' DateTime.MinValue lies outside the SQL DateTime range and the parameter would fail.
    ''' </summary>
    Public Sub Create()

        Dim sSQL As String

        Dim sql As New SQLNative
        ' cols collects the placeholder names in order, and the same text serves for both the
        ' column list and the VALUES list.
        Dim cols As New StringBuilder

        ' contact_id is whatever the instance holds, so it must be set beforehand, as Newcontact
        ' does.
        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        cols.Append("@contact_id")

        sql.AddParameter("@contact_name", SqlDbType.NVarChar, contact_name)
        cols.Append(", @contact_name")

        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        cols.Append(", @ol_client_id")

        sql.AddParameter("@company_name", SqlDbType.NVarChar, company_name)
        cols.Append(", @company_name")

        sql.AddParameter("@category", SqlDbType.NVarChar, category)
        cols.Append(", @category")

        sql.AddParameter("@user_id", SqlDbType.UniqueIdentifier, user_id)
        cols.Append(", @user_id")

        sql.AddParameter("@terms", SqlDbType.UniqueIdentifier, terms)
        cols.Append(", @terms")

        sql.AddParameter("@account_number", SqlDbType.NVarChar, account_number)
        cols.Append(", @account_number")

        sql.AddParameter("@job_title", SqlDbType.NVarChar, job_title)
        cols.Append(", @job_title")

        sql.AddParameter("@clc_primarycommunication", SqlDbType.NVarChar, clc_primarycommunication)
        cols.Append(", @clc_primarycommunication")

        sql.AddParameter("@first_name", SqlDbType.NVarChar, first_name)
        cols.Append(", @first_name")

        sql.AddParameter("@last_name", SqlDbType.NVarChar, last_name)
        cols.Append(", @last_name")

        sql.AddParameter("@salutation", SqlDbType.NVarChar, salutation)
        cols.Append(", @salutation")

        sql.AddParameter("@name_suffix", SqlDbType.NVarChar, name_suffix)
        cols.Append(", @name_suffix")

        sql.AddParameter("@middle_initial", SqlDbType.NVarChar, middle_initial)
        cols.Append(", @middle_initial")

        sql.AddParameter("@clc_flag_active", SqlDbType.Float, clc_flag_active)
        cols.Append(", @clc_flag_active")

        sql.AddParameter("@clc_flag_sync", SqlDbType.Float, clc_flag_sync)
        cols.Append(", @clc_flag_sync")

        sql.AddParameter("@flag_lock", SqlDbType.Float, flag_lock)
        cols.Append(", @flag_lock")

        sql.AddParameter("@clc_contact_name_display", SqlDbType.NVarChar, clc_contact_name_display)
        cols.Append(", @clc_contact_name_display")

        sql.AddParameter("@clc_sync_method", SqlDbType.NVarChar, clc_sync_method)
        cols.Append(", @clc_sync_method")

        sql.AddParameter("@misc_comments", SqlDbType.NVarChar, misc_comments)
        cols.Append(", @misc_comments")

        sql.AddParameter("@misc_keywords", SqlDbType.NVarChar, misc_keywords)
        cols.Append(", @misc_keywords")

        sql.AddParameter("@misc_referred", SqlDbType.NVarChar, misc_referred)
        cols.Append(", @misc_referred")

        sql.AddParameter("@misc_assignedto", SqlDbType.UniqueIdentifier, misc_assignedto)
        cols.Append(", @misc_assignedto")

        sql.AddParameter("@misc_image", SqlDbType.NText, misc_image)
        cols.Append(", @misc_image")

        sql.AddParameter("@create_date", SqlDbType.DateTime, create_date)
        cols.Append(", @create_date")

        sql.AddParameter("@modify_date", SqlDbType.DateTime, modify_date)
        cols.Append(", @modify_date")

        sql.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, created_by_id)
        cols.Append(", @created_by_id")

        sql.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, modified_by_id)
        cols.Append(", @modified_by_id")

        sql.AddParameter("@clc_flag_billing", SqlDbType.NVarChar, clc_flag_billing)
        cols.Append(", @clc_flag_billing")

        sql.AddParameter("@qb_id", SqlDbType.NVarChar, qb_id)
        cols.Append(", @qb_id")

        sql.AddParameter("@clc_account_balance", SqlDbType.Float, clc_account_balance)
        cols.Append(", @clc_account_balance")

        sql.AddParameter("@contact_type", SqlDbType.NVarChar, contact_type)
        cols.Append(", @contact_type")

        sql.AddParameter("@old_fmp_id", SqlDbType.UniqueIdentifier, old_fmp_id)
        cols.Append(", @old_fmp_id")

        sql.AddParameter("@qblinkid", SqlDbType.NVarChar, qblinkid)
        cols.Append(", @qblinkid")

        sql.AddParameter("@clc_primary_communication", SqlDbType.NVarChar, clc_primary_communication)
        cols.Append(", @clc_primary_communication")

        sql.AddParameter("@clc_retainer_balance", SqlDbType.Float, clc_retainer_balance)
        cols.Append(", @clc_retainer_balance")

        ' Stripping "@" turns "@contact_id, @contact_name" into "contact_id, contact_name". Each
        ' parameter name must therefore match its column name exactly for the two lists to line
        ' up.
        sSQL = String.Format("Insert Into contact ({0}) Values ({1})", cols.ToString.Replace("@", ""), cols.ToString)

        sql.ExecuteSql(sSQL, True)

    End Sub

#End Region

#Region "update"

    ''' <summary>
    ''' Overwrites all 37 columns of the row with this contact_id from the current fields. An
    ''' instance that was not loaded first replaces its unset columns with empty text, Guid.Empty,
    ''' zero or DateTime.MinValue, and DateTime.MinValue fails for the two DateTime columns.
    ''' </summary>
    Public Sub Update()

        Dim sSQL As String

        Dim sql As New SQLNative
        Dim cols As New StringBuilder

        sql.AutoCloseConnection = True

        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)
        ' Every later SET entry begins with ", ", so the list opens with contact_id assigned to
        ' itself. The WHERE matches the same value, so the key does not change.
        cols.Append("contact_id = @contact_id")

        sql.AddParameter("@contact_name", SqlDbType.NText, contact_name)
        cols.Append(", contact_name = @contact_name")

        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)
        cols.Append(", ol_client_id = @ol_client_id")

        sql.AddParameter("@company_name", SqlDbType.NText, company_name)
        cols.Append(", company_name = @company_name")

        sql.AddParameter("@category", SqlDbType.NText, category)
        cols.Append(", category = @category")

        sql.AddParameter("@user_id", SqlDbType.UniqueIdentifier, user_id)
        cols.Append(", user_id = @user_id")

        sql.AddParameter("@terms", SqlDbType.UniqueIdentifier, terms)
        cols.Append(", terms = @terms")

        sql.AddParameter("@account_number", SqlDbType.NText, account_number)
        cols.Append(", account_number = @account_number")

        sql.AddParameter("@job_title", SqlDbType.NText, job_title)
        cols.Append(", job_title = @job_title")

        sql.AddParameter("@clc_primarycommunication", SqlDbType.NText, clc_primarycommunication)
        cols.Append(", clc_primarycommunication = @clc_primarycommunication")

        sql.AddParameter("@first_name", SqlDbType.NText, first_name)
        cols.Append(", first_name = @first_name")

        sql.AddParameter("@last_name", SqlDbType.NText, last_name)
        cols.Append(", last_name = @last_name")

        sql.AddParameter("@salutation", SqlDbType.NText, salutation)
        cols.Append(", salutation = @salutation")

        sql.AddParameter("@name_suffix", SqlDbType.NText, name_suffix)
        cols.Append(", name_suffix = @name_suffix")

        sql.AddParameter("@middle_initial", SqlDbType.NText, middle_initial)
        cols.Append(", middle_initial = @middle_initial")

        sql.AddParameter("@clc_flag_active", SqlDbType.Float, clc_flag_active)
        cols.Append(", clc_flag_active = @clc_flag_active")

        sql.AddParameter("@clc_flag_sync", SqlDbType.Float, clc_flag_sync)
        cols.Append(", clc_flag_sync = @clc_flag_sync")

        sql.AddParameter("@flag_lock", SqlDbType.Float, flag_lock)
        cols.Append(", flag_lock = @flag_lock")

        sql.AddParameter("@clc_contact_name_display", SqlDbType.NText, clc_contact_name_display)
        cols.Append(", clc_contact_name_display = @clc_contact_name_display")

        sql.AddParameter("@clc_sync_method", SqlDbType.NText, clc_sync_method)
        cols.Append(", clc_sync_method = @clc_sync_method")

        sql.AddParameter("@misc_comments", SqlDbType.NText, misc_comments)
        cols.Append(", misc_comments = @misc_comments")

        sql.AddParameter("@misc_keywords", SqlDbType.NText, misc_keywords)
        cols.Append(", misc_keywords = @misc_keywords")

        sql.AddParameter("@misc_referred", SqlDbType.NText, misc_referred)
        cols.Append(", misc_referred = @misc_referred")

        sql.AddParameter("@misc_assignedto", SqlDbType.UniqueIdentifier, misc_assignedto)
        cols.Append(", misc_assignedto = @misc_assignedto")

        sql.AddParameter("@misc_image", SqlDbType.NText, misc_image)
        cols.Append(", misc_image = @misc_image")

        sql.AddParameter("@create_date", SqlDbType.DateTime, create_date)
        cols.Append(", create_date = @create_date")

        sql.AddParameter("@modify_date", SqlDbType.DateTime, modify_date)
        cols.Append(", modify_date = @modify_date")

        sql.AddParameter("@created_by_id", SqlDbType.UniqueIdentifier, created_by_id)
        cols.Append(", created_by_id = @created_by_id")

        sql.AddParameter("@modified_by_id", SqlDbType.UniqueIdentifier, modified_by_id)
        cols.Append(", modified_by_id = @modified_by_id")

        sql.AddParameter("@clc_flag_billing", SqlDbType.NText, clc_flag_billing)
        cols.Append(", clc_flag_billing = @clc_flag_billing")

        sql.AddParameter("@qb_id", SqlDbType.NText, qb_id)
        cols.Append(", qb_id = @qb_id")

        sql.AddParameter("@clc_account_balance", SqlDbType.Float, clc_account_balance)
        cols.Append(", clc_account_balance = @clc_account_balance")

        sql.AddParameter("@contact_type", SqlDbType.NText, contact_type)
        cols.Append(", contact_type = @contact_type")

        sql.AddParameter("@old_fmp_id", SqlDbType.UniqueIdentifier, old_fmp_id)
        cols.Append(", old_fmp_id = @old_fmp_id")

        sql.AddParameter("@qblinkid", SqlDbType.NText, qblinkid)
        cols.Append(", qblinkid = @qblinkid")

        sql.AddParameter("@clc_primary_communication", SqlDbType.NText, clc_primary_communication)
        cols.Append(", clc_primary_communication = @clc_primary_communication")

        sql.AddParameter("@clc_retainer_balance", SqlDbType.Float, clc_retainer_balance)
        cols.Append(", clc_retainer_balance = @clc_retainer_balance")

        ' An id with no matching row updates nothing.
        sSQL = String.Format("Update contact Set {0} Where contact_id = @contact_id", cols.ToString)

        sql.ExecuteSql(sSQL, True)

    End Sub

#End Region

#Region "Delete"

    ''' <summary>
    ''' Calls the shared Delete for this instance's id and drops the message it returns. When
    ''' CheckRecordsForContact blocks the delete, nothing is removed and the caller gets no sign of
    ''' it.
    ''' </summary>
    Public Sub Delete()
        Delete(Me._contact_id)
    End Sub

#End Region

#Region "Insert CheckBox Details"

    ''' <summary>
    ''' Runs sp_ContactCheckBox_INS_byPK with seven parameters; contact_id and ol_client_id must be
    ''' set along with the check box fields.
    ''' </summary>
    Public Sub InsertCheckBoxDtails()
        Dim sql As New SQLNative
        Dim cols As New StringBuilder

        sql.AddParameter("@contact_check_box_id", SqlDbType.UniqueIdentifier, contact_check_box_id)

        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)

        sql.AddParameter("@is_selected", SqlDbType.Int, is_selected)

        sql.AddParameter("@is_visible", SqlDbType.Int, is_visible)

        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)

        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)

        sql.AddParameter("@vl_values_id ", SqlDbType.UniqueIdentifier, vl_values_id)

        sql.ExecuteSP("sp_ContactCheckBox_INS_byPK")
    End Sub

#End Region


#Region "UpdateCheckBoxDtails"
    ''' <summary>
    ''' Passes the same seven parameters as InsertCheckBoxDtails to sp_ContactCheckBox_UPDATE_byPK.
    ''' </summary>
    Public Sub UpdateCheckBoxDtails()
        Dim sql As New SQLNative
        Dim cols As New StringBuilder

        sql.AddParameter("@contact_check_box_id", SqlDbType.UniqueIdentifier, contact_check_box_id)

        sql.AddParameter("@contact_id", SqlDbType.UniqueIdentifier, contact_id)

        sql.AddParameter("@is_selected", SqlDbType.Int, is_selected)

        sql.AddParameter("@is_visible", SqlDbType.Int, is_visible)

        sql.AddParameter("@ol_client_id", SqlDbType.Int, ol_client_id)

        sql.AddParameter("@sort_order", SqlDbType.Int, sort_order)

        sql.AddParameter("@vl_values_id ", SqlDbType.UniqueIdentifier, vl_values_id)

        sql.ExecuteSP("sp_ContactCheckBox_UPDATE_byPK")

    End Sub
#End Region

#Region "Delete"

    ''' <summary>
    ''' Returns "" when the contact was deleted, or the blocking message from
    ''' CheckRecordsForContact, in which case nothing changes. The contact row is deleted first;
    ''' then each user_sync_Contact link is copied into sync_deleted_items, and finally the links
    ''' are removed. These run as separate statements with no transaction, so a failure part way
    ''' leaves the earlier steps applied.
    ''' </summary>
    Public Shared Function Delete(ByVal id As Guid) As String

        Dim msg As String = CheckRecordsForContact(id)
        If msg = "" Then
            Dim ssql As String
            Dim sql As New SQLNative

            ' The DELETE runs through ExecuteScalar, and its result is not used.
            sql.ExecuteScalar("Delete contact Where contact_id = '" & id.ToString & "'")

            ' The links are read after the contact row is deleted and are removed only after they
            ' have been copied.
            ssql = "SELECT * FROM user_sync_Contact where contact_id='" & id.ToString & "'"
            Dim ldt_contact_Getdetails As DataTable
            ldt_contact_Getdetails = TypeHelper.gf_GetDataTable(ssql)

            Using conn As New SqlConnection((New SQLNative).ConnectionString)
                If conn.State <> ConnectionState.Open Then conn.Open()
                ' Issues one INSERT per link row; a contact with no sync links writes no
                ' sync_deleted_items rows.
                For Each dr As Object In ldt_contact_Getdetails.Rows

                    ' ol_client_id is the literal 1, and delete_date comes from the server's
                    ' getdate().
                    ssql = "INSERT INTO sync_deleted_items(sync_deleted_item_id,ol_client_id,item_type,sync_id_outlook,sync_id_entourage,sync_id_apple,contact_id,delete_date,user_id) values(@sync_deleted_item_id,1,'Contact',@sync_id_outlook,@sync_id_entourage,@sync_id_apple,@contact_id,getdate(),@user_id)"

                    Using comm As SqlCommand = conn.CreateCommand
                        With comm
                            .CommandText = ssql
                            .CommandType = CommandType.Text
                            .Transaction = Nothing
                            ' Each copy gets a fresh id. The parameters go onto a new command on
                            ' each pass, so no values carry over between rows.
                            .Parameters.Add(New SqlParameter("@sync_deleted_item_id", SqlDbType.UniqueIdentifier)).Value = Guid.NewGuid
                            ' ToString on a DBNull value yields "", so a missing sync id is stored
                            ' as empty text rather than NULL.
                            .Parameters.Add(New SqlParameter("@sync_id_outlook", SqlDbType.NVarChar)).Value = dr("sync_id_outlook").ToString
                            .Parameters.Add(New SqlParameter("@sync_id_entourage", SqlDbType.NVarChar)).Value = dr("sync_id_entourage").ToString
                            .Parameters.Add(New SqlParameter("@sync_id_apple", SqlDbType.NVarChar)).Value = dr("sync_id_apple").ToString
                            ' contact_id and user_id are sent as the text form of the GUIDs in
                            ' NVarChar parameters.
                            .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.NVarChar)).Value = dr("contact_id").ToString
                            .Parameters.Add(New SqlParameter("@user_id", SqlDbType.NVarChar)).Value = dr("user_id").ToString
                        End With
                        comm.ExecuteNonQuery()
                    End Using
                Next
            End Using
            sql.ExecuteScalar("Delete user_sync_contact Where contact_id = '" & id.ToString & "'")
        Else
            Return msg
        End If
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Returns a contact's total paid within one client, from transaction_items joined to
    ''' transaction_table. A first query decides whether refunds count by taking overpayments minus
    ''' refunds. Examples: 100 overpaid and 40 refunded gives 60, so refunds are subtracted; 40 and
    ''' 100 gives -60, so refunds are ignored; 50 and 50 gives 0, which is raised to 1, so refunds
    ''' are subtracted.
    ''' </summary>
    Public Shared Function gf_ContactTotalPaid(ByVal contact_id As Guid, ByVal olclientID As Int16) As Decimal
        'Now we are getting Total Ampount Paid based on Payment, Overpayment ,Retainer, Credit, Refund
        Dim ls_Piad As String
        Using conn As New SqlConnection((New SQLNative).ConnectionString)
            Dim objCommand As SqlCommand
            If conn.State <> ConnectionState.Open Then conn.Open()
            objCommand = conn.CreateCommand
            With objCommand
                ' Each SUM(CASE) without ELSE is NULL when no item of that type exists, and NULL
                ' minus anything is NULL. A contact with refunds but no overpayments, or the
                ' reverse, therefore yields DBNull. The WHERE on t1.contact_id also drops items
                ' that have no transaction_table row.
                .CommandText = "SELECT SUM(CASE WHEN T.trans_type = 'Overpayment' THEN T.amount END) - SUM(CASE WHEN T.trans_type = 'Refund' THEN T.amount END) AS REM FROM [transaction_items] T LEFT JOIN [transaction_table] t1 " & vbTab & "ON t.trans_id = t1.trans_id     WHERE  t1.contact_id =@contact_id AND T.ol_client_id = @ol_client_id"

                .Parameters.Add(New SqlParameter("@contact_id", SqlDbType.UniqueIdentifier)).Value = contact_id
                ' olclientID arrives as Int16 and is sent widened in an Int parameter.
                .Parameters.Add(New SqlParameter("@ol_client_id", SqlDbType.Int)).Value = olclientID
                .Transaction = Nothing
                ' DBNull.ToString gives "", which fails IsNumeric and becomes 0, so refunds are
                ' left out in that case.
                ls_Piad = objCommand.ExecuteScalar().ToString
                If Not IsNumeric(ls_Piad) Then
                    ls_Piad = 0
                Else
                    ' Raising an exact zero to 1 makes the refund clause apply when overpayments
                    ' and refunds balance.
                    If ls_Piad = 0 Then ls_Piad = 1

                End If

                ' Each matching item amount is rounded to two places before summing. Payment,
                ' Overpayment and Credit items add. Retainer items add only when the parent
                ' transaction has flag_payment_from_retainer = 1 and the item is not a retainer
                ' refund. Any other type maps to NULL, which SUM ignores.
                .CommandText = "SELECT    SUM   ( ROUND( CASE  " &
              "WHEN T.trans_type = 'Payment' THEN T.amount  " &
              "WHEN T.trans_type = 'Overpayment' THEN T.amount  " &
              "WHEN T.trans_type = 'Credit' THEN T.amount "
                ' ls_Piad is text compared with 0 numerically; only a positive first result, or
                ' the raised 1, adds refunds as negative amounts.
                If ls_Piad > 0 Then
                    .CommandText += "   WHEN T.trans_type = 'Refund' THEN T.amount * -1 "
                End If
                .CommandText += " WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount  " &
              "ELSE NULL  " &
              "END  ,2)) " & "AS 'Payment'" &
             "        FROM  [transaction_items] T " & vbTab & "LEFT JOIN [transaction_table] t1 " & vbTab & "ON t.trans_id = t1.trans_id        WHERE  t1.contact_id =@contact_id AND T.ol_client_id = @ol_client_id"

                .CommandType = CommandType.Text
                .Transaction = Nothing
            End With
            ' The command keeps the two parameters from the first query, so the second query
            ' reuses them with the new CommandText.
            Dim o As Object = objCommand.ExecuteScalar()

            ' Appending "" turns DBNull into "", so a contact with no qualifying items returns 0.
            ' Otherwise the text is parsed with Decimal.Parse under the current culture.
            If o & "" <> "" Then
                Return Decimal.Parse(o.ToString)
            Else
                Return 0
            End If
        End Using
    End Function

    ''' <summary>
    ''' Runs eleven COUNT checks in a fixed order and returns the message for the first one that
    ''' finds rows, or "" when none do; Delete treats "" as permission to proceed. All checks run on
    ''' the session connection under cnGlobal, and most are limited to the client id in the session
    ''' key gs_ol_client.
    ''' </summary>
    Public Shared Function CheckRecordsForContact(ByVal contact_id As Guid) As String

        Dim ls_msg As String = ""
        Dim sqlCheckRecords As String = ""

        ' If there are any Documents for ContactID
        ls_msg = ""
        ' Counts documents linked to this contact through document_contact for the session's
        ' client.
        sqlCheckRecords = "SELECT COUNT(DC.document_id) FROM document_contact DC WHERE DC.contact_id = '" & contact_id.ToString & "' AND DC.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Documents to the system." & vbCrLf
            ls_msg &= "Try deleting the Documents first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any Drawings for ContactID
        sqlCheckRecords = "SELECT COUNT(DC.drawing_id) FROM drawing_contact DC WHERE DC.contact_id = '" & contact_id.ToString & "' AND DC.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Drawings to the system." & vbCrLf
            ls_msg &= "Try deleting the Drawings first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any EventAttendee for ContactID
        sqlCheckRecords = "SELECT COUNT(EA.event_id) FROM event_attendee EA WHERE EA.contact_id = '" & contact_id.ToString & "'"
        ' The OR also counts events where the attendee is the user linked to this contact. This
        ' check has no client filter, and if the contact's user_id is NULL the comparison never
        ' matches, leaving only the contact_id test.
        sqlCheckRecords = sqlCheckRecords & " OR EA.user_id = (SELECT C.user_id from contact C where " & "C.contact_id='" & contact_id.ToString & "')"

        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Events to the system." & vbCrLf
            ls_msg &= "Try deleting the Events first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any NoteContact for ContactID
        sqlCheckRecords = "SELECT COUNT(N.note_id) FROM note_contact N WHERE N.contact_id = '" & contact_id.ToString & "' AND N.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Notes to the system." & vbCrLf
            ls_msg &= "Try deleting the Notes first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any RFI for ContactID
        sqlCheckRecords = "SELECT COUNT(R.rfi_id) FROM rfi_contact R WHERE R.contact_id = '" & contact_id.ToString & "' AND R.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ' VB does not treat the backslash as an escape, so the returned text contains \'
            ' exactly as written.
            ls_msg &= "This Contact has contributed RFI\'s to the system." & vbCrLf
            ls_msg &= "Try deleting the RFI\'s first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any TimeExpense for ContactID
        sqlCheckRecords = "SELECT COUNT (TE.time_expense_id) FROM time_expense TE INNER JOIN [user_table] U ON TE.user_id = U.user_id " _
                          & "WHERE U.contact_id = '" & contact_id.ToString & "' AND TE.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Time & Expenses to the system." & vbCrLf
            ls_msg &= "Try deleting the Time & Expenses first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any SubmittalContact for ContactID
        sqlCheckRecords = "SELECT COUNT (S.submittal_id) FROM submittal_contact S WHERE S.contact_id = '" & contact_id.ToString & "' AND S.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Submittals to the system." & vbCrLf
            ls_msg &= "Try deleting the Submittals first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any ProjectTask for ContactID
        sqlCheckRecords = "SELECT COUNT(PT.project_task_id) FROM project_task PT WHERE PT.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "'"
        ' Tasks are found through project_task_user, whose user_id is compared with the contact's
        ' id text.
        sqlCheckRecords = sqlCheckRecords & " AND PT.project_task_id IN (SELECT PTU.task_id FROM project_task_user PTU WHERE PTU.user_id = '" & contact_id.ToString & "')"
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Tasks to the system." & vbCrLf
            ls_msg &= "Try deleting the Tasks first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any Invoices for ContactID
        sqlCheckRecords = "SELECT COUNT(I.invoice_id) FROM invoice I WHERE I.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND I.contact_id = '" & contact_id.ToString & "'"

        ' This check and the transaction check after it are scoped by both the session client and
        ' the contact.
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Invoices to the system." & vbCrLf
            ls_msg &= "Try deleting the Invoices first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any Transactions for ContactID
        sqlCheckRecords = "SELECT COUNT(T.trans_id) FROM [transaction_table] T WHERE T.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND T.contact_id = '" & contact_id.ToString & "'"

        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Transactions to the system." & vbCrLf
            ls_msg &= "Try deleting the Transactions first before attempting to delete this Contact."
            Return ls_msg
        End If

        ' If there are any Projects for ContactID
        sqlCheckRecords = "SELECT COUNT(P.contact_id) FROM [project] P WHERE P.ol_client_id = '" & HttpContext.Current.Session("gs_ol_client") & "' AND P.contact_id = '" & contact_id.ToString & "'"

        ' Counts projects whose contact_id is this contact.
        If Integer.Parse(mdlData.gf_ExecuteQueryScalar(sqlCheckRecords, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))) > 0 Then
            ls_msg = "This Contact can not be deleted." & vbCrLf
            ls_msg &= "This Contact has contributed Projects to the system." & vbCrLf
            ls_msg &= "Try deleting the Projects first before attempting to delete this Contact."
            Return ls_msg
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Deletes one document row by id; it uses no instance state and runs no dependency checks.
    ''' </summary>
    Public Sub DeletedocumentDetail(ByVal doc_id As Guid)
        Dim sql As New SQLNative

        sql.AddParameter("@doc_id", SqlDbType.UniqueIdentifier, doc_id)
        sql.ExecuteSql("Delete document where document_id= @doc_id ", True)

    End Sub

    ''' <summary>
    ''' Deletes one project row by id; like DeletedocumentDetail, it uses no instance state and runs
    ''' no checks.
    ''' </summary>
    Public Sub DeleteprojectDetail(ByVal id As Guid)

        Dim sql As New SQLNative

        sql.AddParameter("@proj_id", SqlDbType.UniqueIdentifier, id)
        sql.ExecuteSql("Delete  project where project_id=@proj_id", True)

    End Sub

    ''' <summary>
    ''' Shows a single centered, bold, dark blue message row in a GridView bound to an empty table.
    ''' A Nothing source does nothing.
    ''' </summary>
    Public Sub ShowNoResultFound(ByVal source As DataTable, ByVal gv As GridView, ByVal text As String)
        Dim ColumnsCount As Integer
        If source Is Nothing Then
        Else
            ' A blank row is appended to the caller's table so that DataBind creates Rows(0),
            ' which the code below needs. The row stays in the table afterwards.
            source.Rows.Add(source.NewRow())
            gv.DataSource = source
            gv.DataBind()
            ColumnsCount = gv.Columns.Count
            gv.Rows(0).Cells.Clear()
            gv.Rows(0).Cells.Add(New TableCell())
            gv.Rows(0).Cells(0).ColumnSpan = ColumnsCount
            gv.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
            gv.Rows(0).Cells(0).ForeColor = System.Drawing.Color.DarkBlue
            gv.Rows(0).Cells(0).Font.Bold = True

            ' When the footer is shown, the message cell is left without text.
            If gv.ShowFooter = False Then
                gv.Rows(0).Cells(0).Text = text.Trim()
            End If

        End If
    End Sub

    ''' <summary>
    ''' DataGrid version of ShowNoResultFound. It has no Nothing check, so a Nothing source throws
    ''' NullReferenceException at its first statement.
    ''' </summary>
    Public Sub ShowNoResultFoundDatagrid(ByVal source As DataTable, ByVal dg As DataGrid, ByVal text As String)
        Dim ColumnsCount As Integer

        source.Rows.Add(source.NewRow())
        dg.DataSource = source
        dg.DataBind()
        ColumnsCount = dg.Columns.Count
        ' Items(0) is the blank row added above; its cells are replaced by one cell spanning the
        ' declared columns.
        dg.Items(0).Cells.Clear()
        dg.Items(0).Cells.Add(New TableCell())
        dg.Items(0).Cells(0).ColumnSpan = ColumnsCount
        dg.Items(0).Cells(0).HorizontalAlign = HorizontalAlign.Center
        dg.Items(0).Cells(0).ForeColor = System.Drawing.Color.DarkBlue
        dg.Items(0).Cells(0).Font.Bold = True

        If dg.ShowFooter = False Then
            dg.Items(0).Cells(0).Text = text.Trim()
        End If

    End Sub

End Class
