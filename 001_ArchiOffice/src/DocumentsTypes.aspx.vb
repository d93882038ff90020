Option Strict Off
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.IO

Partial Class DocumentsTypes
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The stored session marker is compared with the current SessionID. When they differ, for
        ' example after a new session has been issued, the timeout message is written and the
        ' request ends here.
        If Session.Item("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the page at this point, so the hidden fields, data loading and
            ' postback handling below never run for a stale session.
            Response.End()


        End If

        'Pass the current flavor and the mode in context
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' On the first view, icon files that no type row references are removed, and then the type
        ' grid and the prefix text boxes are filled from the database.
        If Not IsPostBack Then
            fp_deleteUnncecessaryfiles() 'TICK 769
            bindGrid()
            fp_FillControls()
        Else
            ' Client script posts the action name in the event source field and the new type name
            ' in the event argument. Only the "fp_AddNewType" action inserts a row here.
            If Request.Form(postEventSourceID).Equals("fp_AddNewType") Then
                fp_AddNewType(Request.Form(postEventArgumentID))
            End If

            If pnlProj.Style("display") = "block" Then
                Beep()
            End If

            'TICK 848: if Add photo option selected
            If Request.Form(postEventSourceID).Trim() = "Attach_Document" Then
                fp_UploadImage()
            End If

            'TICK 848: if Remove photo option is selected
            If Request.Form(postEventSourceID).Trim() = "RemoveMedia" Then
                fp_RemoveMedia()
            End If

        End If

        ' The page view is recorded once per initial load, never on postbacks.
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Types:DocumentsTypes", "")
        End If

    End Sub

    ''' <summary>
    ''' Stores the uploaded picture as the icon of the selected type. The upload is saved under a
    ''' random name, shrunk to 32 by 32, and saved again under the type id. That path is then
    ''' recorded on the type, the grid is rebound and the temporary file is deleted. Any exception,
    ''' including an unparsable type id, shows an alert instead of propagating.
    ''' </summary>
    Private Sub fp_UploadImage()

        Try
            ' With no selected type, or a file name without a dot, the method returns without any
            ' message.
            If hdnPrefDocTypeId.Value = "" Then Exit Sub

            If Not dlgFileUpload.FileName.Contains(".") Then Exit Sub

            ' Both lower and upper case spellings are listed because Contains compares exactly, so
            ' a mixed-case extension such as ".Png" is rejected.
            Dim Extensions() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}

            Dim fi As New FileInfo(dlgFileUpload.FileName)
            Dim ext As String = fi.Extension

            If Not Extensions.Contains(ext) Then Exit Sub

            Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/DocumentTypes"))

            Dim filename As String = Guid.NewGuid().ToString + ext
            ' Round-tripping the hidden id through Guid.Parse gives a normalized name, such as the
            ' type Guid followed by ".png". Each type therefore has one icon file per extension,
            ' and re-uploading the same extension replaces it.
            Dim upload_filename As String = Guid.Parse(hdnPrefDocTypeId.Value).ToString + ext

            dlgFileUpload.SaveAs(Server.MapPath("..\AOPhotos\DocumentTypes\" + filename))
            dlgFileUpload.FileContent.Dispose()

            Dim l_image_scaled As System.Drawing.Image = System.Drawing.Image.FromFile(Server.MapPath("..\AOPhotos\DocumentTypes\" + filename))

            ' The shrink helper receives the 32 by 32 target and the source resolutions, and its
            ' result replaces the variable that held the loaded image.
            l_image_scaled = ff_ShrinkLogoImage(l_image_scaled, 32, 32, l_image_scaled.HorizontalResolution, l_image_scaled.VerticalResolution)

            ' Any existing icon with the same name is deleted first, so Save writes the new file
            ' in its place.
            If (File.Exists(Server.MapPath("..\AOPhotos\DocumentTypes\" + upload_filename))) Then
                File.Delete(Server.MapPath("..\AOPhotos\DocumentTypes\" + upload_filename))
            End If
            l_image_scaled.Save(Server.MapPath("..\AOPhotos\DocumentTypes\" + upload_filename))

            Dim l_pref_document_type As New pref_document_type

            ' The path is stored in the same relative "..\" form that fp_deleteUnncecessaryfiles
            ' builds when it matches files against rows.
            l_pref_document_type.clc_image_scaled = "..\AOPhotos\DocumentTypes\" + upload_filename
            l_pref_document_type.Update_pref_document_type(Guid.Parse(hdnPrefDocTypeId.Value)) 'TSK 753

            ' Binding an empty source before bindGrid makes the grid rebuild all its rows,
            ' including the changed image.
            gridType.DataSource = Nothing
            gridType.DataBind()

            bindGrid()

            l_image_scaled.Dispose()

            ' The random-named full-size copy is removed only after the scaled file is saved. If
            ' an earlier step throws, the copy stays until the next first load, when the cleanup
            ' deletes it because no row references it.
            If (File.Exists(Server.MapPath("..\AOPhotos\DocumentTypes\" + filename))) Then
                File.Delete(Server.MapPath("..\AOPhotos\DocumentTypes\" + filename))
            End If

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Page, GetType(DocumentsTypes), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('The image could not be uploaded.','MID');", True)
        End Try

    End Sub

    'TICK 848
    Private Sub fp_RemoveMedia()

        ' DBNull.Value.ToString returns an empty string, so the value sent for the icon path is
        ' "". The image file itself stays in the folder until the cleanup on a later first load
        ' finds it unreferenced.
        Try

            Dim l_pref_document_type As New pref_document_type
            l_pref_document_type.clc_image_scaled = DBNull.Value.ToString

            l_pref_document_type.Update_pref_document_type(Guid.Parse(hdnPrefDocTypeId.Value)) 'Tick 753

            gridType.DataSource = Nothing
            gridType.DataBind()

            bindGrid()

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Page, GetType(DocumentsTypes), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('The image could not be removed.','MID');", True)
        End Try

    End Sub

    'TICK 769: Delete unnecessary files
    Private Sub fp_deleteUnncecessaryfiles()
        ' Each file in the icon folder is looked up by its relative path. A count of 0 means no
        ' type uses it, so the file is deleted. For example, "..\AOPhotos\DocumentTypes\abc.png"
        ' with no matching clc_image_scaled row is removed. Any error, such as a missing folder,
        ' silently ends the whole pass.
        Try
            Dim l_List() As String = Directory.GetFiles(Server.MapPath("..\AOPhotos\DocumentTypes"))
            For Each l_file In l_List
                Dim fi As New FileInfo(l_file)
                If File.Exists(l_file) Then
                    Dim l_image_path As String = "..\AOPhotos\DocumentTypes\" + fi.Name
                    ' Single quotes in the file name are doubled so the name stays a valid SQL
                    ' string literal.
                    Dim Sql_ As String = "SELECT count(pref_document_type_id) FROM pref_document_type WHERE clc_image_scaled='" + l_image_path.Replace("'", "''") + "';"
                    Dim result = mdlData.gf_ExecuteQueryScalar(Sql_, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If CType(result, Integer) = 0 Then
                        File.Delete(fi.FullName)
                    End If
                End If
            Next
        Catch ex As Exception
            'Nothing to do
        End Try
    End Sub

    Private Sub gridType_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridType.DeleteCommand

        Dim l_pref_document_type As New pref_document_type

        ' Cell 0 of the row holds the type Guid, and the row is deleted by that id. Documents that
        ' carry this type id are not changed here.
        l_pref_document_type.Delete_pref_document_type(Guid.Parse(e.Item.Cells(0).Text))
        bindGrid()

    End Sub

    Private Sub gridType_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridType.ItemDataBound

        Dim imgh As Image

        If e.Item.ItemType = ListItemType.Header Or e.Item.ItemType = ListItemType.Footer Then
            Exit Sub
        End If

        ' An empty cell 1 renders as "" or "&nbsp;". In that case the image keeps no URL;
        ' otherwise its URL is built under ~/UploadedImages/ from the cell text.
        If e.Item.Cells(1).Text = "" Or e.Item.Cells(1).Text = "&nbsp;" Then
        Else
            imgh = e.Item.FindControl("imgext")
            imgh.ImageUrl = "~/UploadedImages/" & e.Item.Cells(1).Text

        End If

    End Sub

    ''' <summary>
    ''' Saves the edited name and the PC and Mac extensions for the row whose id is in cell 0.
    ''' </summary>
    Private Sub gridType_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridType.UpdateCommand

        Dim l_txt_ext_type As New pref_document_type

        l_txt_ext_type.ext_type = CType(e.Item.FindControl("txtType"), TextBox).Text
        l_txt_ext_type.ext_pc = CType(e.Item.FindControl("txtExtensionsPC"), TextBox).Text
        l_txt_ext_type.ext_mac = CType(e.Item.FindControl("txtExtensionsMAC"), TextBox).Text

        l_txt_ext_type.Update_pref_document_type(Guid.Parse(e.Item.Cells(0).Text))

        'UPDATE THE RELATED DOCUMENT TYPE UPON CHANGE ======================================================================
        If l_txt_ext_type.ext_type.Trim <> "" Then
            Dim l_document_Update As String = "UPDATE document SET clc_file_type='" & l_txt_ext_type.ext_type.Replace("'", "''") & "' WHERE clc_file_type_id='" & e.Item.Cells(0).Text & "';"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_document_Update)
        End If

        bindGrid()
    End Sub

    Private Sub btnResettoDefaultFormat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResettoDefaultFormat.Click

        fp_Delete_Reset(True)

    End Sub

    Private Sub btnDeleteFormat_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteFormat.Click

        fp_Delete_Reset()

    End Sub

    ''' <summary>
    ''' The folder prefix is always set. txtHiddenFilePrefix "1" selects the project document
    ''' prefix, and any other value selects the contact prefix.
    ''' </summary>
    Protected Sub cmdSaveAs_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSaveAs.Click


        Dim lo_pref As New preferences


        lo_pref.project_folder_prefix = txtFolderPrefix.Text

        If txtHiddenFilePrefix.Text = "1" Then
            lo_pref.project_document_prefix = txtProjectFilePrefix.Text
        Else
            lo_pref.contact_document_prefix = txtContactFilePrefix.Text
        End If

        Dim l_Sql_ As String = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        Dim l_strpref_id As String
        l_strpref_id = mdlData.gf_ExecuteQueryScalar(l_Sql_, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        ' An empty result is treated as meaning the client has no preferences row, so one is
        ' inserted with a new Guid. Otherwise the existing row is updated by its id.
        If l_strpref_id = "" Then

            lo_pref.ol_client_id = CInt(Session("gs_ol_client"))
            lo_pref.pref_id = Guid.NewGuid
            lo_pref.Insert_preferences()

        Else

            lo_pref.Update_preferences(Guid.Parse(l_strpref_id))

        End If

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' The save handler ignores its arguments, so passing Nothing for both is harmless.
        cmdSaveAs_Click(Nothing, Nothing)

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", String.Format("javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');"), True)

    End Sub

    ''' <summary>
    ''' Only the first preferences row for the client is read. With no row, the text boxes keep the
    ''' values they had in the markup.
    ''' </summary>
    Sub fp_FillControls()

        Dim l_String_Sql As String
        Dim l_Data_Table As DataTable

        l_String_Sql = "Select project_folder_prefix, project_document_prefix, contact_document_prefix FROM [preferences] WHERE ol_client_id = " & Session("gs_ol_client") & " ;"

        l_Data_Table = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), l_String_Sql)

        If Not l_Data_Table Is Nothing AndAlso l_Data_Table.Rows.Count > 0 Then

            txtFolderPrefix.Text = l_Data_Table.Rows(0).Item("project_folder_prefix").ToString
            txtProjectFilePrefix.Text = l_Data_Table.Rows(0).Item("project_document_prefix").ToString
            txtContactFilePrefix.Text = l_Data_Table.Rows(0).Item("contact_document_prefix").ToString
        End If


    End Sub


    Protected Sub bindGrid()

        Dim sSQL As String
        ' The query has no WHERE clause, so every row of the table is listed, sorted by type name.
        ' Every add, edit, delete and image change calls this to refresh the grid.
        sSQL = "Select * FROM [pref_document_type] ORDER BY ext_type ASC;"
        gridType.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSQL)
        gridType.DataBind()

    End Sub

    ''' <summary>
    ''' Inserts a type for the session client with a fresh Guid and the name from the postback
    ''' argument. No duplicate check is made, so adding the same name twice gives two rows.
    ''' </summary>
    Sub fp_AddNewType(ByVal pType As String)

        Dim l_pref_document_type As New pref_document_type

        l_pref_document_type.ol_client_id = CInt(Session("gs_ol_client"))
        l_pref_document_type.pref_document_type_id = Guid.NewGuid
        l_pref_document_type.ext_type = pType

        l_pref_document_type.Insert_pref_document_type()

        bindGrid()

    End Sub

    ''' <summary>
    ''' With pReset False, the selected prefix (project or contact, chosen by txtHiddenFilePrefix)
    ''' becomes "". With pReset True, it becomes "&lt;3&gt;" for project or "&lt;1&gt;" for contact.
    ''' Both the text box and the saved object are set, so the page shows what is stored.
    ''' </summary>
    Sub fp_Delete_Reset(Optional ByVal pReset As Boolean = False)

        Dim lo_pref As New preferences

        If txtHiddenFilePrefix.Text = "1" Then

            If Not pReset Then


                txtProjectFilePrefix.Text = ""

                lo_pref.project_document_prefix = ""
            Else

                txtProjectFilePrefix.Text = "<3>"
                lo_pref.project_document_prefix = "<3>"

            End If

        Else

            If Not pReset Then


                txtContactFilePrefix.Text = ""
                lo_pref.contact_document_prefix = ""

            Else
                txtContactFilePrefix.Text = "<1>"
                lo_pref.contact_document_prefix = "<1>"
            End If

        End If

        ' Check if the preferences table has data for the designer id.

        Dim l_Sql_ As String = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        ' The query string variable is reused to hold the returned pref_id. The insert-or-update
        ' choice then follows the same rule as cmdSaveAs_Click, but without setting the folder
        ' prefix.
        l_Sql_ = mdlData.gf_ExecuteQueryScalar(l_Sql_, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        If l_Sql_ = "" Then

            lo_pref.ol_client_id = CInt(Session("gs_ol_client"))
            lo_pref.pref_id = Guid.NewGuid
            lo_pref.Insert_preferences()

        Else

            lo_pref.Update_preferences(Guid.Parse(l_Sql_))

        End If

    End Sub

    Protected Sub imageAddDocTypesRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageAddDocTypesRow.Click

        Dim l_pref_document_type As New pref_document_type

        l_pref_document_type.ol_client_id = CInt(Session("gs_ol_client"))
        l_pref_document_type.pref_document_type_id = Guid.NewGuid
        ' Uses the same insert steps as fp_AddNewType, taking the name from hdnNewDocumentType
        ' instead of the postback argument.
        l_pref_document_type.ext_type = hdnNewDocumentType.Value
        l_pref_document_type.Insert_pref_document_type()

        bindGrid()

    End Sub

    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' The prefix boxes are marked readonly on every request, so they cannot be typed into in
        ' the browser, though their values still post back with the form.
        txtProjectFilePrefix.Attributes.Add("readonly", "readonly")

        txtContactFilePrefix.Attributes.Add("readonly", "readonly")

    End Sub

End Class
