' Saves an email record together with the document-management rows that go with it: a document
' entry, links to contacts and a project, and attachment records. gf_save drives the whole flow.
' It resolves sender and recipient addresses from the contact tables, applies the user's stored
' signature, and builds the reply or forward header and subject from the original email. It then
' creates the document row, links contacts and the project, hands the object to EmailDAL for
' insert or update, and saves attachments. The steps share state through instance properties, so
' their order matters, and most helpers catch their own exceptions so that a failing step is
' skipped rather than stopping the save.
Imports ArchiOffice.EmailBLL
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.IO
Imports System.Web.HttpUtility
Imports System.Environment

Public Class EmailBLL
    Public Property email_id As System.Guid
    Public Property category As String
    Public Property created_by_id As System.Nullable(Of System.Guid)
    Public Property create_date As System.Nullable(Of Date)
    Public Property document_id As System.Nullable(Of System.Guid)
    Public Property email_bcc As String
    Public Property email_cc As String
    Public Property email_date As Nullable(Of Date)
    Public Property email_format_type As String
    Public Property email_from As String
    Private _emailHtmlBody As String
    ''' <summary>
    ''' The getter HTML-decodes the stored value, so a body set as "&amp;lt;br/&amp;gt;" reads back
    ''' as "&lt;br/&gt;". If decoding throws, the plain text body is returned instead. The setter
    ''' stores the value unchanged.
    ''' </summary>
    Public Property email_html_body As String
        Get
            Try
                Return System.Web.HttpUtility.HtmlDecode(_emailHtmlBody)
            Catch ex As Exception
                Return email_text_body
            End Try
        End Get
        Set(value As String)
            _emailHtmlBody = value
        End Set
    End Property
    Public Property email_sent_on As System.Nullable(Of Date)
    Public Property email_status As String
    Public Property email_subject As String
    Public Property email_text_body As String
    Public Property email_to As String
    Public Property modify_date As System.Nullable(Of Date)
    Public Property modified_by_id As System.Nullable(Of System.Guid)
    Public Property not_in_email As System.Nullable(Of Integer)
    Public Property receive_date As Nullable(Of Date)
    Public Property ol_client_id As Integer
    Public Property email_path As String
    Public Property clc_project_name As String
    ''' <summary>
    ''' Decides whether gf_save inserts (New) or updates (Dirty). In any other state, neither call
    ''' is made, but contacts, the project link and attachments are still written.
    ''' </summary>
    Public Property state As BoState
    Public Property project_id As Nullable(Of Guid)
    Public Property project_number As String
    Public Property Email_From_id As Nullable(Of Guid)
    Public Property contact_id As Nullable(Of Guid)

    Public Property type As EmailType
    ''' <summary>
    ''' Holds the original message's document_id, not its email_id. buildOriginalMessageBody and
    ''' lf_CreateEmailAttachment both match it against e.document_id.
    ''' </summary>
    Public Property oldEmailId As System.Nullable(Of Guid)
    Public Property Attachments As List(Of EmailAttactmentBLL)
    ''' <summary>
    ''' Expected to have a contact_id column. gf_save makes the first row with a parseable Guid the
    ''' default contact and links the rest as non-default.
    ''' </summary>
    Public Property EmailContacts As DataTable = Nothing
    ''' <summary>
    ''' Gates two side effects: clearing the landing folder at the start of gf_save, and registering
    ''' copied attachments through AOAjax.fp_AddToDownloadFolder.
    ''' </summary>
    Public Property isOutlookMail As Boolean = False
    Public Enum EmailType
        [New]
        Forward
        Reply
        ReplyAll
    End Enum
    ''' <summary>
    ''' A new instance is ready to insert: it has a fresh email_id, the New state and type, and an
    ''' empty Attachments list, so gf_save can loop over Attachments without a null check.
    ''' </summary>
    Public Sub New()
        state = BoState.New
        ol_client_id = 1
        email_id = Guid.NewGuid
        type = EmailType.New
        Attachments = New List(Of EmailAttactmentBLL)
    End Sub
    ''' <summary>
    ''' Filled as a side effect of gf_GetUserEmailAddress with the contact that owns the sender
    ''' address. gf_save then links it to the document as a non-default contact.
    ''' </summary>
    Public Property FromContactID As Guid
    ''' <summary>
    ''' The order of steps matters. Addresses and the signature are set first, then the reply or
    ''' forward header. modified_by_id is defaulted before CreateDocument, because both the document
    ''' and its email folder take their creator from it. All exceptions are swallowed, and the
    ''' Finally block disposes the connection.
    ''' </summary>
    Public Function gf_save() As Integer
        Dim myConnection As SqlConnection
        Try
            ' For the BASIC product flavor, nothing is saved. Returning here happens before the
            ' connection is created, which is why the Finally block checks myConnection for
            ' Nothing.
            If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper = "BASIC" Then
                Return 0
            End If
            myConnection = New SqlConnection(New SQLNative().ConnectionString)
            If myConnection.State <> ConnectionState.Open Then myConnection.Open()
            ' A recipient is filled in only when none was given and contact_id holds a non-empty
            ' Guid. When contact_id is Nothing, the nullable comparison yields Nothing, which If
            ' treats as False.
            If String.IsNullOrEmpty(email_to) AndAlso contact_id <> Guid.Empty Then
                Me.email_to = lf_GetContactEmailAddress(contact_id.ToString)
            End If
            ' Looking up the sender address also sets FromContactID, and the sender user becomes
            ' the creator of the record.
            If Email_From_id.HasValue AndAlso Email_From_id.Value <> Guid.Empty Then
                Me.email_from = Me.gf_GetUserEmailAddress(Email_From_id.ToString)
                Me.created_by_id = Me.Email_From_id
            End If

            lf_AddSignature()
            lf_DeleteFilesInLandingFolder()
            ' Replies and forwards take their subject and quoted header from the original email.
            ' Otherwise a project email with an empty subject gets a tag subject, for example
            ' project "P-12" named "Tower" gives "[P-12][Tower]". If several rows come back, the
            ' last one wins.
            If Me.type <> EmailType.New AndAlso Me.oldEmailId.HasValue AndAlso Me.oldEmailId.Value <> Guid.Empty Then
                buildOriginalMessageBody()
            ElseIf Me.project_id.HasValue AndAlso Me.project_id.Value <> Guid.Empty Then
                If String.concat(email_subject, "") = "" Then
                    Dim sql As String = "Select Project_Number,Project_name FROM project where  project_id='" & project_id.Value.ToString & "'"
                    Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
                    For Each obj As Object In dt.Rows
                        Me.email_subject = "[" & obj("Project_number") & "][" & obj("Project_Name") & "]"
                    Next
                End If

            End If
            ' CreateDocument and lf_GetEmailFolder read modified_by_id for the document's creator,
            ' so it must be set before the next line runs.
            If Not Me.modified_by_id.HasValue Then Me.modified_by_id = Me.created_by_id
            Me.document_id = CreateDocument()

            If Me.type <> EmailType.New AndAlso Me.oldEmailId.HasValue AndAlso Me.oldEmailId.Value <> Guid.Empty Then
                'copy contacts
                Dim sql As String = "Select contact_id,is_default_contact FROM document_contact where  document_id='" & oldEmailId.Value.ToString & "'"

                Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
                ' isdefault is reset to 0 for each row and then overwritten by the stored flag. A
                ' value that does not parse as a Byte is treated as 0.
                Dim isdefault As Byte = 1
                Dim ischecked As Boolean = False
                For Each obj As Object In dt.Rows
                    Dim cntID As Guid
                    If Guid.TryParse(obj("contact_id").ToString, cntID) Then
                        isdefault = 0
                        If obj("is_default_contact") IsNot Nothing AndAlso obj("is_default_contact") IsNot DBNull.Value Then
                            If Not Byte.TryParse(obj("is_default_contact"), isdefault) Then isdefault = 0
                        End If
                        lf_CreteConatctDoc(cntID, Me.document_id, isdefault)
                        If cntID = Me.FromContactID Then ischecked = True
                    End If
                Next
                ' Links the sender's contact, FromContactID, as a non-default contact unless it
                ' was among the copied ones. lf_CreteConatctDoc skips an empty Guid.
                If Not ischecked Then lf_CreteConatctDoc(Me.FromContactID, Me.document_id, 0)

            ElseIf EmailContacts IsNot Nothing Then
                Dim IsDefaultSete As Boolean = False
                For Each obj As Object In EmailContacts.Rows
                    Dim cntID As Guid
                    If Guid.TryParse(obj("contact_id").ToString, cntID) Then
                        If IsDefaultSete = False Then
                            lf_CreteConatctDoc(cntID, Me.document_id, 1)
                            IsDefaultSete = True
                        Else
                            lf_CreteConatctDoc(cntID, Me.document_id)
                        End If
                    End If
                Next
            Else
                ' A null contact_id becomes Guid.Empty, which lf_CreteConatctDoc skips. The sender
                ' is linked only when contact_id has a value that differs from a non-empty
                ' FromContactID. A null contact_id makes the comparison Nothing, so the sender is
                ' not linked in that case.
                lf_CreteConatctDoc(If(Me.contact_id, Guid.Empty), Me.document_id, 1)
                If Not Me.contact_id = Me.FromContactID AndAlso Me.FromContactID <> Guid.Empty Then
                    lf_CreteConatctDoc(Me.FromContactID, Me.document_id, 0)
                End If
            End If
            ' This overwrites any earlier modified_by_id with the creator. It runs after the
            ' document rows are created, so it affects only the email row saved below.
            Me.modified_by_id = Me.created_by_id
            ' The default is applied after CreateDocument. When email_sent_on was empty, the
            ' document dates and the email's sent time are therefore taken from two separate
            ' Date.Now calls.
            If Not Me.email_sent_on.HasValue Then Me.email_sent_on = Date.Now
            If Me.project_id.HasValue AndAlso Me.project_id.Value <> Guid.Empty Then lf_CreteProjectDoc(Me.project_id, Me.document_id)
            If Me.state = BoState.New Then
                EmailDAL.gf_save(Me, myConnection, Nothing)
            ElseIf Me.state = BoState.Dirty Then
                EmailDAL.gf_Update(Me, myConnection, Nothing)
            End If
            Dim lsUploadOnServer As String
            If Me.type <> EmailType.New AndAlso Me.oldEmailId.HasValue AndAlso Me.oldEmailId.Value <> Guid.Empty Then
                ' Defaulting to Guid.Empty lets .Value be read without an exception. For a user
                ' with no sync options row, the query finds nothing and attachments are not
                ' copied.
                If Not Me.Email_From_id.HasValue Then Me.Email_From_id = Guid.Empty
                lsUploadOnServer = mdlData.gf_ExecuteQueryScalar("select top(1) isnull(flag_upload_attachment_on_server,0) from user_sync_options where user_id='" & Me.Email_From_id.Value.ToString & "'", CType(Current.Session("cnGlobal"), SqlConnection))
                ' Only the flag value "1" copies the original's attachments.
                ' lf_CreateEmailAttachment saves those copies itself rather than adding them to
                ' Attachments, so the loop below does not save them a second time.
                If lsUploadOnServer.Trim = "1" Then
                    lf_CreateEmailAttachment()
                End If
            End If
            ' Attachments supplied by the caller are re-pointed at this email and its new document
            ' before saving. This uses the same open connection as the email row.
            For Each attac As EmailAttactmentBLL In Me.Attachments
                attac.email_id = Me.email_id
                attac.document_id = Me.document_id
                EmailAttachmentDAL.gf_save(attac, myConnection, Nothing)
            Next
        Catch ec As SqlException
        Catch ex As Exception
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds and inserts the document row that represents the email and returns its new id. The
    ''' dates come from email_sent_on when it is set, otherwise from the current time. Project
    ''' number, name and full name come from the project table when project_id has a value. The
    ''' folder parent comes from lf_GetEmailFolder, which returns Guid.Empty when there is no
    ''' project folder.
    ''' </summary>
    Public Function CreateDocument() As Guid
        Dim document As New Document
        With Me
            With document
                .document_id = System.Guid.NewGuid
                If Me.email_sent_on Is Nothing Then
                    .create_date = DateTime.Now
                    .document_date = DateTime.Now
                Else
                    .create_date = Me.email_sent_on
                    .document_date = Me.email_sent_on
                End If
                .modify_date = .create_date
                .pref_document_type_id = Guid.NewGuid
                .title = Me.email_subject
                .ol_client_id = 1
                .clc_file_type_id = Guid.NewGuid
                .clc_file_type = "Email"
                .clc_file_ext = "eml"
                .created_by_id = Me.modified_by_id
                .modified_by_id = Me.modified_by_id
                .clc_project_number = Me.clc_project_name
                .clc_project_name = Me.clc_project_name
                .clc_project_id = If(Me.project_id, Guid.Empty)
                If Me.project_id IsNot Nothing Then
                    Dim sql As String = "SELECT project_name,project_number FROM project WHERE project_id='" & Me.project_id.ToString & "';"
                    Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        .clc_project_number = dt.Rows(0)("project_number").ToString
                        .clc_project_name = dt.Rows(0)("project_name").ToString
                        .clc_project_name_full = .clc_project_number & ": " & .clc_project_name

                    End If
                End If
                .parent_id = Guid.Parse("00000001-0000-0000-0000-000000000000")
                ' When an EMAIL document type row exists, its pref_document_type_id replaces the
                ' random clc_file_type_id set above. A value that does not parse leaves
                ' Guid.Empty, because Guid.TryParse writes that on failure.
                Dim sqlown As String = "SELECT top (1) isnull(clc_image_scaled,'') as clc_image_scaled ,pref_document_type_id  from pref_document_type where upper(ext_type)='EMAIL'"
                Dim ddt As DataTable = mdlData.gf_GetDataTable2(CType(Current.Session("cnGlobal"), SqlConnection), sqlown)
                If ddt IsNot Nothing Then
                    For Each obj As Object In ddt.Rows
                        .clc_file_type_icon = obj("clc_image_scaled")
                        Dim icoid As String = obj("pref_document_type_id").ToString
                        Guid.TryParse(icoid, .clc_file_type_id)
                    Next
                End If
                .document_status = "Active"
                .is_email = 1
                ' This replaces the fixed parent assigned above. lf_GetEmailFolder creates the
                ' project's Emails folder document on first use.
                .parent_id = lf_GetEmailFolder(Me)
                .clc_file_type_icon = "../AO_Images/EMail.jpg"

                .doc_path = "Email\"

                If Me.project_id IsNot Nothing Then
                    .clc_project_folder = mdlData.gf_ExecuteQueryScalar("SELECT  folder from project where project_id='" & Me.project_id.ToString & "';", CType(Current.Session("cnGlobal"), SqlConnection))
                End If
                .Insert_document()

            End With
        End With
        Return document.document_id
    End Function

    ''' <summary>
    ''' Tries three lookups from strictest to loosest and returns the first address found. The first
    ''' needs a mailing address and a communication whose type has item_image 1 or 2. The second
    ''' drops the mailing-address condition. The third takes any communication on the contact whose
    ''' user_id matches, either on its address or on the contact itself. Each hit also sets
    ''' FromContactID, and the result is "" when nothing matches or a query throws.
    ''' </summary>
    Public Function gf_GetUserEmailAddress(userid As String) As String
        Try
            Dim sql As String = "select top(1) co.description,a.contact_id from user_table ut " & _
        " INNER JOIN address A ON ut.contact_id = A.contact_id  " & _
        " INNER JOIN communications CO ON A.address_id = CO.address_id " & _
         " INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " & _
         " where  (pc.item_image=1 or pc.item_image=2)  and a.mailing_flag=1 And  co.description is not null And  " & _
         vbTab & "ut.user_id = '" & Replace(userid, "'", "''") & "'"
            Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dt(0)("description").ToString) Then
                Guid.TryParse(dt(0)("contact_id").ToString, Me.FromContactID)
                Return dt(0)("description").ToString
            End If
            sql = "select top(1) co.description,a.contact_id from user_table ut " & _
      " INNER JOIN address A ON ut.contact_id = A.contact_id  " & _
      " INNER JOIN communications CO ON A.address_id = CO.address_id " & _
       " INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " & _
       " where  (pc.item_image=1 or pc.item_image=2) " & _
       " And  co.description is not null And  " & _
       vbTab & "ut.user_id = '" & Replace(userid, "'", "''") & "'"
            dt = TypeHelper.gf_GetDataTable(sql)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dt(0)("description").ToString) Then
                Guid.TryParse(dt(0)("contact_id").ToString, Me.FromContactID)
                Return dt(0)("description").ToString
            End If
            sql = "select top(1) co.description,c.contact_id from contact C " & _
                " inner join address a on a.contact_id=c.contact_id " & _
                " inner join communications co on co.address_id=a.address_id or co.contact_id=c.contact_id " & _
                " where c.user_id='" & userid.Trim.Replace("'", "''") & "'"
            dt = TypeHelper.gf_GetDataTable(sql)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Guid.TryParse(dt(0)("contact_id").ToString, Me.FromContactID)
                Return dt(0)("description").ToString
            End If
        Catch ex As Exception


        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Applies the same fallback as the first two tiers of gf_GetUserEmailAddress, but keyed by
    ''' contact and without an exception handler. The second query drops the mailing_flag condition,
    ''' and String.Empty is returned when neither query finds a non-empty address.
    ''' </summary>
    Public Shared Function lf_GetContactEmailAddress(contactid As String) As String
        Dim sql As String = "select top(1) co.description from  contact c " & _
  "  INNER JOIN address A ON C.contact_id = A.contact_id  " & _
  " INNER JOIN communications CO ON A.address_id = CO.address_id " & _
  " INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " & _
  " where  (pc.item_image=1 or pc.item_image=2) and a.mailing_flag=1 " & _
  " and co.description is not null " & _
  " And " & _
  vbTab & "c.contact_id = '" & Replace(contactid, "'", "''") & "'"
        Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dt(0)("description").ToString) Then Return dt(0)("description").ToString
        sql = "select top(1) co.description from  contact c " & _
"  INNER JOIN address A ON C.contact_id = A.contact_id  " & _
" INNER JOIN communications CO ON A.address_id = CO.address_id " & _
" INNER JOIN pref_communication_types pc on pc.communication_type_id=co.communication_type_id " & _
" where  (pc.item_image=1 or pc.item_image=2)  " & _
" and co.description is not null " & _
" And " & _
vbTab & "c.contact_id = '" & Replace(contactid, "'", "''") & "'"
        dt = TypeHelper.gf_GetDataTable(sql)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not String.IsNullOrEmpty(dt(0)("description").ToString) Then Return dt(0)("description").ToString
        Return String.Empty
    End Function
    Public Sub lf_CreteProjectDoc(Projectid As Guid, docid As Guid)
        Try
            Dim obj As New document_project
            With obj
                .project_id = Projectid
                .ol_client_id = 1
                .document_id = docid
                .document_project_id = System.Guid.NewGuid
            End With
            obj.Insert_document_project()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The optional isdefault of 0 links a contact as non-default, and 1 marks it as the default
    ''' contact. Guid.Empty is ignored, which lets callers pass a nullable contact coalesced to
    ''' empty without checking it first.
    ''' </summary>
    Public Sub lf_CreteConatctDoc(contactid As Guid, docid As Guid, Optional isdefault As Integer = 0)
        Try
            If contactid = Guid.Empty Then Exit Sub
            Dim obj As New document_contact
            With obj
                .contact_id = contactid
                .ol_client_id = 1
                .document_id = docid
                .document_contact_id = System.Guid.NewGuid
                .is_default_contact = isdefault
            End With
            obj.Insert_document_contact()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Loads the original email by its document_id, taking the first row if several project links
    ''' exist. From it, this sets the recipients, appends a quoted "Original Message" header to both
    ''' bodies, and rebuilds the subject. When no row is found, the header is empty and the current
    ''' subject is kept.
    ''' </summary>
    Public Sub buildOriginalMessageBody()
        Try

            Dim strOriginalHeader As String

            Dim subject As String = String.Empty

            Dim dtMe As DataTable = TypeHelper.gf_GetDataTable("select e.*,p.project_number,p.project_name,p.project_id from email e " & _
                                                    " left join document_project dp on dp.document_id=e.document_id " & _
                 " left join project p on p.project_id=dp.project_id " & _
                 " where e.document_id='" & Me.oldEmailId.Value.ToString & "'")
            If dtMe IsNot Nothing AndAlso dtMe.Rows.Count > 0 Then
                ' For a reply, the old recipient becomes the new sender. For Reply All, this
                ' happens only when a recipient was already set.
                If Me.type = EmailType.Reply OrElse (Me.type = EmailType.ReplyAll AndAlso Not String.IsNullOrEmpty(Me.email_to)) Then
                    Me.email_from = Me.email_to
                End If
                If Me.type = EmailType.Reply Then
                    Me.email_to = lf_GetFieldValue(dtMe.Rows(0)("email_from"))
                ElseIf Me.type = EmailType.ReplyAll Then
                    ' Semicolons are stripped from the original sender before it is joined to the
                    ' original recipients. For example, "a@x;" and "b@y;c@z" give "a@x;b@y;c@z".
                    Me.email_to = lf_GetFieldValue(dtMe.Rows(0)("email_from")).Replace(";", "") & ";" & lf_GetFieldValue(dtMe.Rows(0)("email_to"))
                    Me.email_cc = lf_GetFieldValue(dtMe.Rows(0)("email_cc"))
                    Me.email_bcc = lf_GetFieldValue(dtMe.Rows(0)("email_bcc"))
                End If
                strOriginalHeader = NewLine & "-----Original Message-----" & NewLine
                strOriginalHeader &= "From: " & lf_GetFieldValue(dtMe.Rows(0)("email_from")) & NewLine
                strOriginalHeader &= "Sent: " & lf_GetFieldValue(dtMe.Rows(0)("email_sent_on")) & NewLine
                strOriginalHeader &= "To: " & lf_GetFieldValue(dtMe.Rows(0)("email_to")) & NewLine
                If Not String.IsNullOrEmpty(lf_GetFieldValue(dtMe.Rows(0)("email_cc"))) Then strOriginalHeader &= "CC: " & lf_GetFieldValue(dtMe.Rows(0)("email_cc")) & NewLine
                If Not String.IsNullOrEmpty(lf_GetFieldValue(dtMe.Rows(0)("email_bcc"))) Then strOriginalHeader &= "BCC: " & lf_GetFieldValue(dtMe.Rows(0)("email_bcc")) & NewLine
                strOriginalHeader &= "Subject: " & lf_GetFieldValue(dtMe.Rows(0)("email_subject")) & NewLine & NewLine
                strOriginalHeader &= lf_GetFieldValue(dtMe.Rows(0)("email_text_body"))

                ' subject starts empty here, so these tags are always added when the project
                ' values are present. For example, they build "[P-12][Tower]".
                If dtMe.Rows(0)("project_number") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(dtMe.Rows(0)("project_number").ToString) Then
                    If Not subject.Contains("[" & dtMe.Rows(0)("project_number").ToString & "]") Then
                        subject = "[" & dtMe.Rows(0)("project_number").ToString & "]"
                    End If
                End If
                If dtMe.Rows(0)("project_name") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(dtMe.Rows(0)("project_name")) Then
                    If Not subject.Contains("[" & dtMe.Rows(0)("project_name").ToString & "]") Then
                        subject &= "[" & dtMe.Rows(0)("project_name").ToString & "]"
                    End If
                End If
                Dim esub As String = lf_GetFieldValue(dtMe.Rows(0)("email_subject"))
                ' If the original subject already carries the tags, it is reused whole. This stops
                ' prefixes from stacking: "RE: [P-12][Tower] Plans" becomes "[P-12][Tower] Plans"
                ' after the prefixes are stripped. An original subject of "Plans" instead gives
                ' "[P-12][Tower]  Plans", with two spaces left where "RE:" was removed. Empty tags
                ' always match, so the original subject is used as it is.
                If Not esub.Contains(subject) Then
                    subject &= " RE: " & esub
                Else
                    subject = esub
                End If
            Else
                strOriginalHeader = String.Empty
                subject = String.Concat(Me.email_subject, "")
            End If
            Dim originalBody As String = If(String.IsNullOrEmpty(_emailHtmlBody), email_text_body, _emailHtmlBody)

            Me.email_text_body &= NewLine & strOriginalHeader

            ' The header is HTML-encoded after its line breaks become "<br/>". Those tags are
            ' stored encoded and come back as tags through the email_html_body getter.
            ' originalBody holds the body from before the header was appended, so the header
            ' appears only once.
            Me.email_html_body = originalBody & "<br/>" & HtmlEncode(strOriginalHeader.Replace(NewLine, "<br/>"))
            ' "RE:" is removed anywhere in the subject. "FW:" is removed only when followed by a
            ' space. Afterwards a single prefix that matches the email type is added.
            subject = subject.Replace("RE:", "").Trim()
            subject = subject.Replace("FW: ", "").Trim()


            If Me.type = EmailType.Forward Then
                subject = "FW: " + subject
                Me.email_subject = subject
            ElseIf Me.type = EmailType.Reply OrElse Me.type = EmailType.ReplyAll Then
                Me.email_subject = "RE: " & subject
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Turns DBNull into an empty string so the header and address code can concatenate column
    ''' values directly.
    ''' </summary>
    Private Function lf_GetFieldValue(fild As Object) As String
        On Error Resume Next
        If fild IsNot DBNull.Value Then
            lf_GetFieldValue = fild.ToString
        Else
            lf_GetFieldValue = String.Empty
        End If

    End Function
    ''' <summary>
    ''' Returns the document id of the project's "Emails" folder, or Guid.Empty when there is no
    ''' project or nothing is found. If the folder is missing on disk, it is created there, a folder
    ''' document is inserted and linked to the project, and the new id is returned. If the folder
    ''' already exists on disk, only the database is searched for a folder document titled EMAILS
    ''' that is linked to the project.
    ''' </summary>
    Public Function lf_GetEmailFolder(_email As EmailBLL) As Guid
        Try
            If _email.project_id Is Nothing OrElse _email.project_id.Value = Guid.Empty Then Return Guid.Empty
            Dim projectpath = Document.get_DocumentPath(_email.project_id.ToString, 0)
            Dim dpath = projectpath & "Emails"
            If Not Directory.Exists((projectpath & "Emails")) Then
                Dim dir As DirectoryInfo = Directory.CreateDirectory(projectpath & "Emails")
                If Directory.Exists(dpath) Then
                    Dim fdoc As New Document
                    With fdoc
                        .document_id = System.Guid.NewGuid
                        .create_date = DateTime.Now
                        .modify_date = DateTime.Now
                        .document_date = DateTime.Now
                        .pref_document_type_id = Guid.Parse("00000016-0000-0000-0000-000000000000")
                        .title = "Emails"
                        .ol_client_id = 1

                        .clc_file_type_id = Guid.Parse("00000016-0000-0000-0000-000000000000")
                        .clc_file_type = "Email"
                        .clc_file_ext = "eml"
                        .created_by_id = _email.modified_by_id
                        .modified_by_id = _email.modified_by_id
                        .clc_project_number = _email.clc_project_name
                        .clc_project_name = _email.clc_project_name
                        .clc_project_id = If(_email.project_id, Guid.Empty)

                        .document_status = "Active"
                        .is_email = 1
                        .is_folder = 1
                        .doc_path = "Email\"
                        .file_unc_path = dpath.Replace("/", "\")
                        .Insert_document()
                    End With
                    lf_CreteProjectDoc(_email.project_id, fdoc.document_id)
                    Return fdoc.document_id
                End If
            Else
                Dim sql As String = "select d.document_id from document d inner join document_project dp on dp.document_id=d.document_id " & _
                    " where upper(title) = 'EMAILS'  and is_folder=1 and dp.project_id='" & _email.project_id.ToString & "'"
                Dim dt As DataTable = TypeHelper.gf_GetDataTable(sql)
                Dim dgid As Guid = Guid.Empty
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Guid.TryParse(dt(0)("document_id").ToString, dgid)
                    Return dgid
                End If
            End If
            Return Guid.Empty
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Deletes every top-level file in the Sync/Landings folder, resolved through the current
    ''' request's MapPath. This happens only for Outlook mail. Subfolders are not touched, and any
    ''' error is ignored.
    ''' </summary>
    Public Sub lf_DeleteFilesInLandingFolder()

        Try
            If Me.isOutlookMail Then
                Try
                    If Directory.Exists(Current.Server.MapPath("../Sync/Landings")) Then
                        Dim files() As String = Directory.GetFiles(Current.Server.MapPath("../Sync/Landings"))
                        Dim i As Integer = 0
                        While i < files.Length
                            Dim filePath As String = files(i)
                            ' Use static Delete method.
                            File.Delete(filePath)
                            i += 1
                        End While
                    End If
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies each attachment row of the original message onto this email. Each copy gets a new
    ''' attachment id and its own attachment document, and is saved immediately. Outlook mail also
    ''' passes the new email id, the original document id, the file name, the new attachment id and
    ''' the file path to AOAjax.fp_AddToDownloadFolder.
    ''' </summary>
    Public Function lf_CreateEmailAttachment()
        Try
            Dim attachmentSQL As String = "select ea.* from email_attachment ea inner join email e on e.email_id=ea.email_id where e.document_id='" & Me.oldEmailId.Value.ToString & "'"

            Dim dtAttachmetn As DataTable = TypeHelper.gf_GetDataTable(attachmentSQL)
            For Each row As Object In dtAttachmetn.Rows
                Dim eAttac As New EmailAttactmentBLL
                TypeHelper.gf_FillObjectProperties(eAttac, row)
                eAttac.email_id = Me.email_id
                eAttac.document_id = Me.lf_CreateAttachmentDocument(eAttac)
                eAttac.email_attachment_id = Guid.NewGuid
                eAttac.gf_save()

                If Me.isOutlookMail Then AOAjax.fp_AddToDownloadFolder(Me.email_id.ToString, Me.oldEmailId.Value.ToString, eAttac.filename_original, eAttac.email_attachment_id.ToString, eAttac.filepath, True)

            Next
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Inserts a document row for an attachment and returns its id, or Guid.Empty on any error. The
    ''' document's parent is the email_id, not the email's document id. The extension is the text
    ''' after the last dot, so "plan.final.pdf" gives "pdf". A name with no dot is used whole, and a
    ''' name ending in a dot gives "".
    ''' </summary>
    Public Function lf_CreateAttachmentDocument(attachment As EmailAttactmentBLL) As Guid
        Try
            Dim document As New Document
            With Me
                Dim ext As String = attachment.filename_original
                If ext.IndexOf(".") > -1 AndAlso ext.LastIndexOf(".") + 1 <= ext.Length Then
                    ext = ext.Substring(ext.LastIndexOf(".") + 1)
                End If
                With document
                    .document_id = System.Guid.NewGuid
                    .create_date = DateTime.Now
                    .modify_date = DateTime.Now
                    .document_date = DateTime.Now
                    .title = attachment.filename_original
                    .ol_client_id = 1
                    .clc_file_type_id = Guid.NewGuid
                    .clc_file_type = "EmailAttachment"
                    .clc_file_ext = ext
                    .created_by_id = Me.modified_by_id
                    .modified_by_id = Me.modified_by_id
                    Dim sql As String = "select top(1) ext_type from pref_document_type where upper( ext_pc) like '%" & ext.ToUpper.Replace("'", "''") & "%'"

                    ' This replaces the "EmailAttachment" type set above with the ext_type of the
                    ' first document type whose ext_pc contains the extension in upper case. For
                    ' example, "pdf" is matched with LIKE '%PDF%'.
                    .clc_file_type = mdlData.gf_ExecuteQueryScalar(sql, CType(Current.Session("cnGlobal"), SqlConnection))

                    .document_status = "Active"
                    .is_email = 1
                    .is_attachment = 1
                    .parent_id = Me.email_id
                    .Insert_document()
                End With

            End With
            Return document.document_id
        Catch ex As Exception
            Return Guid.Empty
        End Try

    End Function

    ''' <summary>
    ''' Reads the sender's stored signature, with Guid.Empty standing in for a missing sender.
    ''' top(1) limits the result to at most one row. When the user has no row, both bodies are left
    ''' unchanged, and Email_From_id stays Guid.Empty for the later steps of gf_save.
    ''' </summary>
    Public Sub lf_AddSignature()
        Try
            If Not Me.Email_From_id.HasValue Then Me.Email_From_id = Guid.Empty
            Dim dt As DataTable = TypeHelper.gf_GetDataTable("select top(1) ISNULL(email_signature,'') as email_signature, isnull(email_signature_type,'') as email_signature_type from user_sync_options where user_id='" & Me.Email_From_id.Value.ToString & "'")
            For Each obj As Object In dt.Rows
                Me.email_text_body = NewLine & System.Environment.NewLine
                Me.email_text_body = obj("email_signature")
                Me.email_html_body = Me.email_text_body
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
