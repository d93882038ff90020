Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectDocumentInfoView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load runs the session check first, because Response.End stops the request before
    ''' anything else can run. It then handles first-load setup and two kinds of postback: a delete
    ''' request and a file download.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the ID stored in the session does not match the current session ID, the expiry
        ' message is written and the response is ended. None of the setup or postback handling
        ' below runs for such a request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read the product flavor and mode.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Me.Page.IsPostBack Then
            ' Document security is read only on the first load and kept in Session. The delete
            ' check on postback reuses this array instead of querying again.
            Session("DOCSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Documents)

            ' A value of 0 at index 0 is treated as having no delete right. hdnDocDel is set to
            ' "false" so the client side can act on it.
            If Session("DOCSec")(0) = 0 Then
                hdnDocDel.Value = "false"
            End If

            ' Without a docId in the query string, no document data, contacts or image type are
            ' loaded. The ID is kept in ViewState so later postback handlers can use it.
            If Request.QueryString("docId") IsNot Nothing Then
                ViewState("docId") = Request.QueryString("docId")
                fp_FillDocData()
                fp_bind_grdcontacts()
                'Calling the function to get the image type
                fp_GetImageType()
            End If
        End If

        'When the form is submitted everytime page gets loaded the session will get destroyed.So getting the source of postback
        'The event source format is:_ctl0:<Button Clientid>
        If Me.Page.IsPostBack AndAlso IsNothing(Request.Form(postEventSourceID)) = False Then
            ' The posted event source selects the kind of delete. "Link" removes only the current
            ' link of the document, and "Both" also removes the document rows and the stored file.
            If (Request.Form(postEventSourceID).Trim = "Link") Or (Request.Form(postEventSourceID).Trim = "Both") Then
                ' The delete right is checked here as well as where hdnDocDel is set.
                If Session("DOCSec")(0) <> 0 Then
                    ' The value is passed trimmed. fp_DeleteDocument compares "LINK" without
                    ' regard to case but compares "Both" exactly.
                    fp_DeleteDocument(Request.Form(postEventSourceID).Trim)
                End If
            End If
        End If

        ' The date format is removed from both date boxes here during load and applied again in
        ' Page_PreRender. The formatted text therefore only exists in the rendered output.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtdate, txtViewOn)
        ' In HOST mode the Links control is hidden.
        If Session("Mode") = "HOST" Then
            Links.Visible = False
        End If

        ' A "DownloadFile" postback streams the stored file to the response. Response.End then
        ' stops the page markup from being written after the file bytes.
        If Not Request.Form(postEventSourceID) = Nothing AndAlso Request.Form(postEventSourceID).ToString.Trim = "DownloadFile" Then
            Document.gf_DownloadFile(Me, fp_GetStoredDocPath(), "")
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' The stored path is resolved from the docId in ViewState. A Nothing result is turned into an
    ''' empty string, so callers can Trim it or compare it with "" without a null check.
    ''' </summary>
    Private Function fp_GetStoredDocPath() As String
        Dim strPath As String = Document.getdocFileUNCPath(CStr(ViewState("docId")), False, "")
        If strPath Is Nothing Then Return ""
        Return strPath
    End Function

    ''' <summary>
    ''' PreRender runs after all event handlers, so the formats apply to whatever values the load or
    ''' handlers left in the boxes. txtViewOn uses the date-time format and txtdate the date format.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtdate)
        AOCulture.gf_ApplyFormat(AOCulture.Format.DateTime, txtViewOn)
    End Sub

    ''' <summary>
    ''' The icon URL comes from the preference row of the document's type. An empty result falls
    ''' back to a fixed icon with a tooltip.
    ''' </summary>
    Private Sub fp_GetImageType()
        ' This function is used to get the imagetype image path in template.
        Dim strImageType As String = ""
        ' Single quotes are doubled so the docId can sit inside the SQL string literal.
        Dim strSql As String = "Select clc_image_scaled from pref_document_type pd INNER JOIN document d on pd.pref_document_type_id=d.pref_document_type_id where d.document_id='" & Replace(CStr(ViewState("docId")), "'", "''") & "'"
        strImageType = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))

        If strImageType = "" Then
            ImgType.ImageUrl = "../AO_Images/about16.png"
            ImgType.ToolTip = "AO2015 cannot evaluate this file format.Please contact technical support!"
        Else
            ImgType.ImageUrl = strImageType
        End If
    End Sub

    ''' <summary>
    ''' With "LINK", only the link to the contact or the project held in Session is removed, chosen
    ''' by hdnopner. Any other value deletes the document, its project links and its contact links.
    ''' Only "Both" also deletes the file on disk. The window closes and the opener is refreshed
    ''' whether or not anything was deleted.
    ''' </summary>
    Private Sub fp_DeleteDocument(ByVal DocType As String)
        ' This function is used to delete the document and all the relationship of the document.
        'When delete document need to delete from document_project,document_contact table.and deleting the damaged link our orignal document also.
        Dim strDocId As String = Request.QueryString("docId")

        ' The file path is resolved before any record is deleted, so it is still available for the
        ' file removal step.
        Dim strFilePath As String = Document.getdocFileUNCPath(strDocId, False, "")

        ' An empty docId skips all deletion, but the close script at the end still runs.
        If strDocId <> "" Then
            If DocType.ToUpper = "LINK" Then
                If hdnopner.Value.ToUpper = "CONTACT" Then
                    Document.Delete_document_Link(Guid.Parse(strDocId), Guid.Parse(Session("ContactId").ToString), "CONTACT")
                Else
                    Document.Delete_document_Link(Guid.Parse(strDocId), Guid.Parse(Session("pid").ToString), "PROJECT")
                End If
            Else
                Dim objDocument As New Document
                Dim objDocument_project As New document_project
                Dim objDocument_contact As New document_contact
                objDocument.Delete_document(Guid.Parse(strDocId))
                objDocument_project.Delete_document_project(Guid.Parse(strDocId), strDocId)
                objDocument_contact.Delete_document_contact(Guid.Parse(strDocId), strDocId)
                'When both passed delete the orignal doc also
                If DocType = "Both" And strFilePath.ToString <> Nothing Then
                    ' The file is deleted only if it exists, so a path to a missing file does not
                    ' raise an error.
                    If System.IO.File.Exists(strFilePath) Then
                        System.IO.File.Delete(strFilePath)
                    End If
                End If
            End If
        End If
        ' The try/catch in the script ignores an opener that is missing or has no refreshPage
        ' function.
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "closeme", "window.close();try{window.opener.window.refreshPage('DocDeleted');}catch(e){}", True)
    End Sub

    ''' <summary>
    ''' One query reads the document columns, the creator's user name and a linked project ID. Only
    ''' the first row is used. Any exception sets hdnIsDocExists to False and leaves the remaining
    ''' fields as they were.
    ''' </summary>
    Private Sub fp_FillDocData()
        Try
            Dim dt As New DataTable
            Dim strSQL As String = "SELECT d.*,ut.clc_user_name,dp.project_id FROM document d left join user_table ut on d.created_by_id = ut.user_id Left join document_project dp on d.document_id=dp.document_id WHERE d.document_id='" & Replace(CStr(ViewState("docId")), "'", "''") & "'"
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
            If dt.Rows.Count > 0 Then
                If dt.Rows(0)("document_date").ToString() <> "" Then
                    ' .Date drops the time part before the value is turned into text for the box.
                    txtdate.Text = CDate(dt.Rows(0)("document_date").ToString).Date.ToString
                End If

                txtDescription.Text = dt.Rows(0)("description").ToString

                txtTitle.Text = dt.Rows(0)("Title")

                txtViewOn.Text = dt.Rows(0)("last_viewed_date").ToString

                txttype.Text = dt.Rows(0)("clc_file_type").ToString
                txtprojNumber.Text = dt.Rows(0)("clc_project_number").ToString
                txtprojName.Text = dt.Rows(0)("clc_project_name").ToString

                txtdocPath.Text = dt.Rows(0)("file_unc_path").ToString
                txtDocName.Text = dt.Rows(0)("file_name").ToString

                ' A "1" here is the flag set by loadThumbnailBtn_Click. The thumbnail is rebuilt
                ' from the stored file each time the page first loads.
                If dt.Rows(0)("thumbnail").ToString() = "1" Then
                    fp_LoadThumbnail()
                End If

                Dim doc_obj As FileInfo = New FileInfo(dt.Rows(0)("file_unc_path").ToString)
                ' hdnDocPath receives the folder that holds the stored file, not the full file
                ' path.
                hdnDocPath.Value = doc_obj.Directory.FullName

                Hidden_Project_Name.Value = dt.Rows(0)("project_id").ToString

                ' The last viewer's name is looked up by ID, and the scalar result is stored back
                ' into strSQL.
                strSQL = "SELECT clc_user_name FROM user_table WHERE user_id='" & dt.Rows(0)("last_viewed_by_id").ToString & "';"
                strSQL = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))

                txtViewBy.Text = strSQL

                ' The project ID in Session takes priority over the document's own clc_project_id.
                ' When both are missing the ID is Nothing, and
                ' fp_Fill_Project_Contact_Dropdownlist then returns early.
                If Not Session("pid") Is Nothing Then
                    ViewState("projectId") = Session("pid")
                Else
                    If dt.Rows(0)("clc_project_id").ToString <> "" Then
                        ViewState("projectId") = dt.Rows(0)("clc_project_id")
                    Else
                        ViewState("projectId") = Nothing
                    End If

                End If

                ' hdnIsDocExists tells the client whether the file is reachable at the stored
                ' path.
                Dim obj As FileInfo = New FileInfo(txtdocPath.Text)
                If obj.Exists Then
                    hdnIsDocExists.Value = True
                Else
                    hdnIsDocExists.Value = False
                End If
            End If
        Catch ex As Exception
            hdnIsDocExists.Value = False
        End Try


    End Sub

    ''' <summary>
    ''' The first grid column is document_contact_id, which grd_Contacts_DeleteCommand reads through
    ''' Cells(0). The project contact dropdown is refreshed after every rebind.
    ''' </summary>
    Private Sub fp_bind_grdcontacts()
        Dim dt As New DataTable
        Dim strSQL As String = "Select DC.document_contact_id,C.contact_name,C.company_name FROM document_contact DC INNER JOIN contact C ON DC.contact_id=C.contact_id AND DC.document_id='" & Replace(CStr(ViewState("docId")), "'", "''") & "' ORDER BY C.contact_name;"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        grd_Contacts.DataSource = dt
        grd_Contacts.DataBind()
        fp_Fill_Project_Contact_Dropdownlist()
    End Sub

    ''' <summary>
    ''' The current user is always recorded as the last viewer. The view date changes only when
    ''' txtViewOn is not empty and uses the client date from Session if present, otherwise the
    ''' server time. Errors are swallowed, so btnDone_Click still closes the window when the update
    ''' fails.
    ''' </summary>
    Private Sub fp_UpdateDocData()
        Try
            Dim objDocument As New Document
            With objDocument
                .description = txtDescription.Text
                .title = txtTitle.Text

                .last_viewed_by_id = Guid.Parse(CStr(Session("gs_user_id")))
                If txtViewOn.Text <> "" Then
                    If Session("ClientDate") IsNot Nothing Then
                        .last_viewed_date = Session("ClientDate").Date
                    Else
                        .last_viewed_date = DateTime.Now
                    End If
                End If

                ' The file type is overwritten only when the box is not empty.
                If txttype.Text <> "" Then .clc_file_type = txttype.Text

                .clc_project_number = txtprojNumber.Text
                .clc_project_name = txtprojName.Text

                ' The path saved is the stored one, not the txtdocPath text, so edits to that box
                ' are not written back.
                .doc_path = fp_GetStoredDocPath()
                .file_name = txtDocName.Text
                .Update_document(Guid.Parse(CStr(ViewState("docId"))))
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The document is saved first. The window then closes and the opener's refreshPage is called.
    ''' </summary>
    Protected Sub btnDone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDone.Click
        fp_UpdateDocData()
        ClientScript.RegisterStartupScript(Me.Page.[GetType](), "closeme", "<script> window.close();try{window.opener.window.refreshPage();}catch(e){}</script>")
    End Sub

    ''' <summary>
    ''' The dropdown lists the project's active contacts as "name - role" when a role exists, or as
    ''' the name alone otherwise. The SQL is also kept in ViewState("_SQLContacts").
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        If ViewState("projectId") Is Nothing Then Exit Sub

        Dim strprojId As String
        strprojId = ViewState("projectId").ToString
        If strprojId = "" Then Exit Sub

        'Populating Contact DropDownlist
        Dim strSQL As String = ""

        strSQL = "SELECT contact.contact_id," & _
                "case when contact_role is null then contact.contact_name " & _
                    "else contact.contact_name + ' - ' + contact_role end as contact_name " & _
                    "FROM project_contact, contact " & _
                    "WHERE project_contact.project_id = '" & strprojId & _
                                    "' AND project_contact.is_active = 1 " & _
                                        "AND contact.contact_id = project_contact.contact_id " & _
                                    "ORDER BY contact.contact_name "

        ViewState("_SQLContacts") = strSQL
        Dim dt As New DataTable
        Dim row As DataRow = dt.NewRow()
        ' Execute the SQL, producing a data table.

        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)

        ' Following the SELECT order, column 1 is contact_name and column 0 is contact_id. The
        ' inserted row gives a blank first option whose value is Guid.Empty.
        row = dt.NewRow()
        row.Item(1) = ""
        row.Item(0) = Guid.Empty
        dt.Rows.InsertAt(row, 0)

        ddlprojectContact.Items.Add("")
        ddlprojectContact.DataSource = dt
        ddlprojectContact.DataTextField = "Contact_Name"
        ddlprojectContact.DataValueField = "contact_id"
        ddlprojectContact.DataBind()

        dt.Dispose()
    End Sub

    ''' <summary>
    ''' The stored file is streamed to the response, and any error is ignored.
    ''' </summary>
    Private Sub downLoadFile() 'For document preview.

        Dim strfilePath As String
        Try
            strfilePath = fp_GetStoredDocPath()

            Document.gf_DownloadFile(Me, strfilePath, "")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cells(0) holds the document_contact_id of the clicked row. That link row is deleted and the
    ''' grid is rebound.
    ''' </summary>
    Private Sub grd_Contacts_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grd_Contacts.DeleteCommand
        Dim objDocumentContact As New document_contact
        objDocumentContact.Delete_document_contact(Guid.Parse(e.Item.Cells(0).Text), "")
        fp_bind_grdcontacts()
    End Sub

    ''' <summary>
    ''' hdn_contact holds the chosen contact ID. The count query, filtered by the same ol_client_id
    ''' of 1 that the insert uses, stops the same contact from being linked twice.
    ''' </summary>
    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddContact.Click
        Try
            Dim objdocument_contact As New document_contact
            Dim strChkQuery As String = "SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & ViewState("docId").ToString.Replace("'", "''") & "' AND dc.contact_id = '" & hdn_contact.Value.Replace("'", "''") & "'"

            Dim strChkReturn As String = gf_ExecuteQueryScalar(strChkQuery, HttpContext.Current.Session("cnGlobal"))

            ' The count comes back as text, and a new link is inserted only when it is zero.
            If CInt(strChkReturn) = 0 Then
                objdocument_contact.document_contact_id = Guid.NewGuid
                objdocument_contact.contact_id = Guid.Parse(hdn_contact.Value)
                objdocument_contact.ol_client_id = 1
                objdocument_contact.document_id = Guid.Parse(ViewState("docId").ToString)
                objdocument_contact.Insert_document_contact()
            End If
            fp_Fill_Project_Contact_Dropdownlist()
            fp_bind_grdcontacts()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Every dropdown contact not yet linked is added. Entries with blank text, such as the
    ''' Guid.Empty row, are skipped. One object is reused across the loop and gets a new
    ''' document_contact_id before each insert.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAllContact.Click
        Try
            Dim i As Integer
            Dim objdocument_contact As New document_contact
            Dim strChkQuery As String = ""
            For i = 0 To ddlprojectContact.Items.Count - 1
                If ddlprojectContact.Items(i).Text = "" Then
                Else
                    strChkQuery = "SELECT COUNT(dc.document_id) FROM document_contact dc WHERE dc.ol_client_id = 1 AND dc.document_id = '" & ViewState("docId").ToString.Replace("'", "''") & "' AND dc.contact_id = '" & ddlprojectContact.Items(i).Value.Replace("'", "''") & "'"
                    Dim strChkReturn As String = gf_ExecuteQueryScalar(strChkQuery, HttpContext.Current.Session("cnGlobal"))

                    If CInt(strChkReturn) = 0 Then
                        objdocument_contact.document_contact_id = Guid.NewGuid
                        objdocument_contact.contact_id = Guid.Parse(ddlprojectContact.Items(i).Value)
                        objdocument_contact.ol_client_id = 1
                        objdocument_contact.document_id = Guid.Parse(ViewState("docId").ToString)
                        objdocument_contact.Insert_document_contact()
                    End If
                End If
            Next
            fp_Fill_Project_Contact_Dropdownlist()
            fp_bind_grdcontacts()
        Catch ex As Exception

        End Try


    End Sub

    'Function load thumbnail created newly

    Protected Sub loadThumbnailBtn_Click(sender As Object, e As EventArgs) Handles loadThumbnailBtn.Click
        fp_LoadThumbnail()
        ' The thumbnail flag is set only after the thumbnail has been rebuilt. fp_FillDocData then
        ' regenerates it on later first loads.
        Dim strSql As String = "UPDATE document SET thumbnail='1' WHERE document_id='" & ViewState("docId").ToString.Replace("'", "''") & "'"
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSql)
    End Sub

    ''' <summary>
    ''' Only documents whose type is IMAGE get a thumbnail. The image is always read from the stored
    ''' original, so rotations do not add up: pressing Right twice still gives a single
    ''' Rotate90FlipX result. Every document writes to the same thumbnail file name plus its
    ''' extension. Errors are swallowed.
    ''' </summary>
    Private Sub fp_LoadThumbnail(Optional ByVal flipval As String = "")
        ' function to save thumbnails
        Try
            If txttype.Text.Trim.ToUpper = "IMAGE" Then
                Dim strDocPath As String = fp_GetStoredDocPath().Trim
                If Not strDocPath = "" Then
                    Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/Thumbnails"))
                    Dim ext As String = Path.GetExtension(strDocPath)
                    'Delete existing file before loading
                    If System.IO.File.Exists(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" + ext) Then
                        System.IO.File.Delete(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" + ext)
                    End If

                    ' Backslashes in the stored path are replaced with forward slashes before the
                    ' file is opened.
                    Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(strDocPath.Replace("\", "/"))

                    If flipval = "Left" Then
                        img.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipX)
                    ElseIf flipval = "Right" Then
                        img.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipX)
                    ElseIf flipval = "Vertical" Then
                        img.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipX)
                    ElseIf flipval = "Horizontal" Then
                        img.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipX)
                    End If
                    img.Save(Server.MapPath("~/AOPhotos/Thumbnails") & "/thumbnail" + ext)

                    ' The display size is computed from the dimensions after the rotation.
                    fp_SetProportion(img.Width, img.Height)
                    img.Dispose()

                    imgLoadDoc.ImageUrl = "..\AOPhotos\Thumbnails\thumbnail" + ext
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The preview is fitted inside 502x338 with its aspect ratio kept: width first, then height.
    ''' For 600x900, 502/600 gives 502x753, then 338/753 gives about 225x338. An image within both
    ''' limits leaves the control size unchanged.
    ''' </summary>
    Private Sub fp_SetProportion(ByVal width As Double, ByVal height As Double)

        Try
            Dim maxRes As Double = 502
            Dim maxHeightRes As Double = 338

            Dim relation As Double = 0

            If width > maxRes Then
                relation = maxRes / width
                imgLoadDoc.Width = CInt(maxRes)
                imgLoadDoc.Height = CInt(height * relation)

                height = height * relation
                width = width * relation
            End If

            If height > maxHeightRes Then
                relation = maxHeightRes / height
                imgLoadDoc.Height = CInt(maxHeightRes)
                imgLoadDoc.Width = CInt(width * relation)

                width = width * relation
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each transform button rebuilds the thumbnail from the original with one RotateFlip value:
    ''' Right uses Rotate90FlipX, Left Rotate270FlipX, Vertical Rotate180FlipX and Horizontal
    ''' RotateNoneFlipX.
    ''' </summary>
    Protected Sub btnRotateRight_Click(sender As Object, e As EventArgs) Handles btnRotateRight.Click
        fp_LoadThumbnail("Right") 'Rotate 90
    End Sub

    Protected Sub btnRotateLeft_Click(sender As Object, e As EventArgs) Handles btnRotateLeft.Click
        fp_LoadThumbnail("Left") 'Rotate 270
    End Sub


    Protected Sub btnRotateHorizontal_Click(sender As Object, e As EventArgs) Handles btnRotateHorizontal.Click
        fp_LoadThumbnail("Horizontal")
    End Sub

    Protected Sub btnRotateVertical_Click(sender As Object, e As EventArgs) Handles btnRotateVertical.Click
        fp_LoadThumbnail("Vertical")
    End Sub
End Class
