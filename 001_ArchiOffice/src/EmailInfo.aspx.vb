Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Linq
Imports System.IO

''' <summary>
''' Shows one stored email, chosen by the "id" query string, and lets the user unlink it, delete it
''' or open its attachments. On first load it fills the contacts grid, the header and body fields
''' (with any linked project) and the attachment grid, each by querying on the email's document id.
''' A postback whose event source is "Link" or "Both" either removes the email's link to the current
''' contact or project, or deletes the email document with its attachment, contact and email rows,
''' then closes the window and reloads the opener. Selecting an attachment locates its file under
''' the document link path from preferences and streams it. The shared DeleteAttachment uses the
''' same lookup to delete the file instead.
''' </summary>
Public Class EmailInfo

    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Parsed again from the query string on every request, since page fields do not survive a
    ''' postback; it stays Guid.Empty when "id" is missing or unparsable, and that stops the
    ''' first-load fill.
    ''' </summary>
    Dim emaiid As Guid = Guid.Empty
    Dim str As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored "ID" does not match the current SessionID is treated as expired.
        ' Response.End stops the request here, outside the Try, so nothing below runs.
        If (Session("ID") <> Session.SessionID) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            If Not Page.Request.QueryString("id") Is Nothing Then
                ' On failure TryParse sets emaiid to Guid.Empty.
                Guid.TryParse(Page.Request.QueryString("id"), emaiid)
            End If
            ' Only on the first load: the id is copied into hdnEmail_id so that fp_DeleteDocument
            ' can read it on later postbacks, when the query string may not carry it.
            If Page.IsPostBack = False AndAlso Not emaiid = Guid.Empty Then
                hdnEmail_id.Value = emaiid.ToString()
                hdnContact_id.Value = Session("ContactId")
                fp_Fillcontacts()
                fp_FillEmailData()
                fp_FillAttachmentGrid()
            End If
            ' The trimmed value posted under postEventSourceID picks the action, and the
            ' comparison is case-sensitive. Any value other than exactly "Link" or "Both" does
            ' nothing here.
            If Page.IsPostBack AndAlso Not (IsNothing(Request.Form(postEventSourceID))) Then
                If Request.Form(postEventSourceID).Trim() = "Link" Or Request.Form(postEventSourceID).Trim() = "Both" Then
                    fp_DeleteDocument(Request.Form(postEventSourceID).Trim())
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' fp_DeleteDocument : This function will gets called when the Link and Both button get fired
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_DeleteDocument(ByVal DocType As String)

        Try
            ' The id comes from the hidden field set on first load. If it is empty, no deletion
            ' runs, but the window still closes below.
            Dim documentid As String = hdnEmail_id.Value
            Dim docpath As String = Request.QueryString("docPath")
            If documentid <> "" Then
                ' "LINK" removes only the association. hdnopner decides whether the contact in
                ' Session("ContactId") or the project in Session("pid") is unlinked. Any other
                ' type, here "Both", deletes the whole document.
                If DocType.ToUpper() = "LINK" Then

                    If hdnopner.Value.ToUpper() = "CONTACT" Then
                        Document.Delete_document_Link(Guid.Parse(documentid), Guid.Parse(Session("ContactId").ToString()), "CONTACT")
                    Else
                        Document.Delete_document_Link(Guid.Parse(documentid), Guid.Parse(Session("pid").ToString()), "PROJECT")
                    End If
                Else
                    Dim obj_document As New Document()
                    Dim obj_doc_proj As New document_project()
                    Dim obj_doc_contact As New document_contact()
                    obj_document.Delete_document(Guid.Parse(documentid))
                    obj_doc_proj.Delete_document_project(Guid.Parse(documentid), documentid)
                    obj_doc_contact.Delete_document_contact(Guid.Parse(documentid), documentid)

                    ' The email_attachment delete finds its email ids through the email table by
                    ' document_id. It must therefore run before the email rows are removed at the
                    ' end; in the reverse order, its subquery would match nothing.
                    Dim delsql As String = "DELETE FROM document WHERE document_id = '" & documentid & "';"
                    gf_ExecuteQueryScalar(delsql, HttpContext.Current.Session("cnGlobal"))
                    delsql = "DELETE FROM email_attachment where email_id in (select email_id from email  WHERE document_id = '" & documentid & "');"
                    gf_ExecuteQueryScalar(delsql, HttpContext.Current.Session("cnGlobal"))
                    delsql = "DELETE FROM document_contact where document_id = '" & documentid & "';"
                    gf_ExecuteQueryScalar(delsql, HttpContext.Current.Session("cnGlobal"))
                    delsql = "DELETE FROM email WHERE document_id = '" & documentid & "';"
                    gf_ExecuteQueryScalar(delsql, HttpContext.Current.Session("cnGlobal"))
                End If
            End If


        Catch ex As Exception

        End Try

        ' Registered outside the Try, so the popup closes and the opener reloads even when a
        ' delete step threw.
        ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script> window.close();parent.window.opener.document.location.reload();</script>")

    End Sub

    ''' <summary>
    ''' fp_Fillcontacts : This function will fill the contact information by the email's document id
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_Fillcontacts()
        Try
            Dim dtContacts As New DataTable()
            ' The link row's document_contact_id is aliased as contact_id. The row handlers below
            ' pass the grid key to Delete_document_contact, so removing a row drops the link and
            ' leaves the contact itself.
            Dim sql As String = "Select DC.document_contact_id as contact_id,C.contact_name,C.company_name FROM document_contact DC INNER JOIN contact C ON DC.contact_id=C.contact_id AND DC.document_id='" & emaiid.ToString() & "' order by contact_name "
            dtContacts = TypeHelper.gf_GetDataTable(sql)
            grd_Contacts.DataSource = dtContacts
            grd_Contacts.DataBind()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' fp_FillAttachmentGrid : This function will fill the attachment information by the email's document id
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FillAttachmentGrid()

        Try
            Dim dtAttachment As DataTable = New DataTable()
            ' The left join on pref_document_type compares file types in upper case. When no type
            ' matches, the icon column falls back to the close image.
            Dim sql As String = "select  isnull(clc_image_scaled,'../AO_Images/Close.gif') as clc_image_scaled,ea.* from email_attachment ea  inner join email e on e.email_id=ea.email_id inner join  document d on d.document_id=ea.document_id  left join pref_document_type on upper(ext_type)=upper(clc_file_type) where e.document_id='" & emaiid.ToString() & "'"
            dtAttachment = TypeHelper.gf_GetDataTable(sql)
            grid_attachment.DataSource = dtAttachment
            grid_attachment.DataBind()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' fp_FillEmailData : This function will fill the email information by email id
    '''  </summary>
    ''' <remarks></remarks>
    Private Sub fp_FillEmailData()

        Try

            Dim dtEmail As DataTable = New DataTable()
            ' The left joins keep the email even when no project is linked; the project fields
            ' then come back as DBNull and show as empty text. If several projects are linked,
            ' only the first row is used.
            dtEmail = TypeHelper.gf_GetDataTable("select e.*,p.project_number,p.project_name,p.project_id from email e  left join document_project dp on dp.document_id=e.document_id  left join project p on p.project_id=dp.project_id  where e.document_id='" & emaiid.ToString() & "'")

            If (Not dtEmail Is Nothing AndAlso dtEmail.Rows.Count > 0) Then

                Dim dt As DateTime
                ' An unparsable or null sent date leaves both fields unchanged. The date text is
                ' reformatted later in Page_PreRender, and the time shows as hours, minutes and
                ' seconds from TimeOfDay.
                If DateTime.TryParse(dtEmail(0)("email_sent_on").ToString(), dt) = True Then
                    txtDate.Text = dt.Date.ToString()
                    txtTime.Text = dt.TimeOfDay.ToString()
                End If

                txtType.Text = "Email"
                txtprojectnumber.Text = dtEmail.Rows(0)("project_number").ToString()
                txtprojectName.Text = dtEmail.Rows(0)("project_name").ToString()
                txtTo.Text = dtEmail.Rows(0)("email_to").ToString()
                txtCCC.Text = dtEmail.Rows(0)("email_cc").ToString()
                txtBCC.Text = dtEmail.Rows(0)("email_bcc").ToString()
                txtsubject.Text = dtEmail.Rows(0)("email_subject").ToString()
                txtFrom.Text = dtEmail.Rows(0)("email_from").ToString()
                txtBody.Text = dtEmail.Rows(0)("email_text_body").ToString()
                hdnProject_id.Value = dtEmail.Rows(0)("project_id").ToString()

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' grd_Contacts_RowDeleting : This function will gets called when contact was removed from the contacts gridview
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub grd_Contacts_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grd_Contacts.RowDeleting
        Try
            ' The key is the data key of the row being deleted. An empty key skips the delete and
            ' leaves the grid as it is.
            Dim ls_Key As String = grd_Contacts.DataKeys(e.RowIndex).Value.ToString()
            If Not String.IsNullOrEmpty(ls_Key) Then
                Dim obj_Document_contact As New document_contact()
                obj_Document_contact.Delete_document_contact(Guid.Parse(ls_Key), "")
                fp_Fillcontacts()

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Selecting a contact row removes that link in the same way as the delete command, then
    ''' rebinds the grid.
    ''' </summary>
    Private Sub grd_Contacts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grd_Contacts.SelectedIndexChanged
        Try

            If Not String.IsNullOrEmpty(grd_Contacts.SelectedDataKey.Value.ToString()) Then
                Dim obj_Document_contact As New document_contact()
                obj_Document_contact.Delete_document_contact(Guid.Parse(grd_Contacts.SelectedDataKey.Value.ToString()), "")
                fp_Fillcontacts()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Resolves an attachment's file on disk, then either streams it to the browser or, when delete
    ''' is True, removes it. The base path is the Windows document link path plus "/Storage/". A
    ''' project-linked email uses "Project Docs/&lt;folder&gt;", and an email linked only to
    ''' contacts uses "Contact Docs/C&lt;contact_id&gt;". The attachment's relative filepath and
    ''' original filename are appended to that base.
    ''' </summary>
    Public Sub gf_GetAttachment(attachment As Guid, Optional delete As Boolean = False)
        ' With On Error Resume Next, a statement that throws is skipped and execution goes on with
        ' the next one, so a failed lookup leaves its variable at its earlier value.
        On Error Resume Next

        Dim attachementName As String = ""
        Dim docType As String = "Project Docs"

        Dim sql As String = "select p.folder from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_project dp on dp.document_id=e.document_id inner join project p on p.project_id =dp.project_id where ea.email_attachment_id ='" + attachment.ToString() + "'"
        ' Only a non-empty project folder selects the project branch. Otherwise the email's
        ' contact links are read, and with no contact link either, the method ends having done
        ' nothing.
        Dim folder As String = gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))
        Dim isFromContact As Boolean = False
        Dim Docs As DataTable = Nothing
        If (Not folder Is DBNull.Value AndAlso Not folder Is Nothing AndAlso Not String.IsNullOrEmpty(folder)) Then
            attachementName = folder
            docType = "Project Docs"
        Else
            sql = "select dp.contact_id,dp.is_default_contact from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_contact dp on dp.document_id=e.document_id where ea.email_attachment_id ='" + attachment.ToString() + "'"
            Docs = TypeHelper.gf_GetDataTable(sql)
            If Docs Is Nothing OrElse Docs.Rows.Count = 0 Then
                Exit Sub
            Else
                isFromContact = True
                docType = "Contact Docs"
            End If
        End If
        sql = "SELECT doc_storage_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac,project_folder_prefix FROM [preferences] ;"
        Dim docpath As DataTable = TypeHelper.gf_GetDataTable(sql)
        Dim docPathPref As String = ""
        If Not docpath Is Nothing AndAlso docpath.Rows.Count > 0 Then
            ' Example: a link path "\\srv\docs\" becomes "//srv/docs/", and the trailing slash is
            ' then cut, giving "//srv/docs".
            docPathPref = docpath.Rows(0)("doc_link_path_win").ToString().Replace("\", "/")
            docPathPref = If(docPathPref.EndsWith("/"), docPathPref.Substring(0, docPathPref.Length - 1), docPathPref)
            docPathPref = If(docPathPref.EndsWith("\"), docPathPref.Substring(0, docPathPref.Length - 1), docPathPref)
        End If

        Dim completedocPath As String
        If (isFromContact) Then
            ' [DocTypeNO] is a placeholder, replaced for each contact inside the loop below.
            completedocPath = docPathPref & "/Storage/" & docType & "/[DocTypeNO]"
        Else
            completedocPath = docPathPref & "/Storage/" & docType & "/" & attachementName
        End If

        sql = "SELECT * FROM EMAIL_ATTACHMENT EA  WHERE EA.EMAIL_ATTACHMENT_id  ='" + attachment.ToString() + "'"
        Dim attachmentinformation As DataTable = TypeHelper.gf_GetDataTable(sql)
        Dim drAttachment As DataRow = Nothing
        If Not attachmentinformation Is Nothing AndAlso attachmentinformation.Rows.Count > 0 Then
            drAttachment = attachmentinformation(0)
        End If

        ' Continuing the example with project folder "P100", this gives
        ' "\\srv\docs\Storage\Project Docs\P100\". The copy keeps the contact template so that
        ' each loop pass starts from it.
        completedocPath = completedocPath.Replace("/", "\") & "\"
        Dim completedocPath_ForStorage As String = completedocPath

        If (Not drAttachment Is Nothing) Then
            Dim originalPath As String = drAttachment("filepath")
            Dim files As String()
            If (Not String.IsNullOrEmpty(originalPath)) Then

                originalPath = originalPath.Replace("/", "\")
                If (Not originalPath.Trim().EndsWith("\")) Then
                    originalPath = originalPath + "\"
                End If
                If (isFromContact) Then
                    ' The default contact's folder wins: it is created if missing, listed, and the
                    ' loop stops. Otherwise each contact with an existing folder overwrites files.
                    ' Either way, completedocPath ends as the last contact visited.
                    For Each Doc In Docs.Rows
                        completedocPath = completedocPath_ForStorage
                        completedocPath = completedocPath.Replace("[DocTypeNO]", "C" + Doc("contact_id").ToString())

                        If (Doc("is_default_contact").ToString() = "1") Then
                            If Not Directory.Exists(completedocPath & originalPath) Then
                                Directory.CreateDirectory(completedocPath & originalPath)
                            End If
                            files = Directory.GetFiles(completedocPath & originalPath)
                            Exit For
                        End If
                        If Directory.Exists(completedocPath & originalPath) Then
                            files = Directory.GetFiles(completedocPath & originalPath)
                        End If
                    Next
                Else
                    If Directory.Exists(completedocPath & originalPath) Then
                        files = Directory.GetFiles(completedocPath & originalPath)
                    End If
                End If

                ' Example: filepath "mail/in" becomes "mail\in\" and, with "report.pdf", the path
                ' becomes "\\srv\docs\Storage\Project Docs\P100\mail\in\report.pdf".
                attachementName = drAttachment("filename_original")
                originalPath = originalPath & attachementName
                originalPath = completedocPath & originalPath
                'File Get ready as per the user.
                If (delete) Then
                    If Not String.IsNullOrEmpty(originalPath) AndAlso File.Exists(originalPath) Then
                        File.Delete(originalPath)
                        Exit Sub
                    End If
                Else
                    ' The download needs the file to exist. The served path is the first listed
                    ' file whose path contains the original name, so a listing entry that merely
                    ' includes that name as a substring can be chosen.
                    If File.Exists(originalPath) Then
                        Dim lsFilePath As String = Nothing
                        For Each fls As String In files
                            If fls.Contains(attachementName) Then lsFilePath = fls : Exit For
                        Next

                        If Not lsFilePath Is Nothing Then
                            ' Converted to forward slashes before being handed to
                            ' Document.gf_DownloadFile together with the display name.
                            lsFilePath = lsFilePath.Replace("\", "/")
                            Document.gf_DownloadFile(Me, lsFilePath, attachementName)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Protected Sub grid_attachment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grid_attachment.SelectedIndexChanged
        Try

            If Not String.IsNullOrEmpty(grid_attachment.SelectedDataKey.Value.ToString()) Then
                ' New Guid throws on a key that is not a GUID; the Catch absorbs that, and nothing
                ' is downloaded.
                gf_GetAttachment(New Guid(grid_attachment.SelectedDataKey.Value.ToString()))
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs after the first-load fill on every request, so txtDate is shown in the user's date
    ''' format even after postbacks.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' Apply for the Date format according to user 
        AOCulture.gf_ApplyFormat(AOCulture.Format.DateFormat, txtDate)

    End Sub

    ''' <summary>
    ''' Builds a standalone page instance, not tied to any request, and runs the attachment lookup
    ''' in delete mode. The lookup reads the session through HttpContext.Current, so it needs to run
    ''' inside a live request.
    ''' </summary>
    Public Shared Function DeleteAttachment(attachment_id As Guid) As Boolean

        Try
            Dim emailInfoPage As New EmailInfo()
            emailInfoPage.gf_GetAttachment(attachment_id, True)
        Catch ex As Exception

        End Try

    End Function


End Class
