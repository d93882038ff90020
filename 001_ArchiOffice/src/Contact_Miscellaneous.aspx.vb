Imports AOSecurity
Imports System
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.FileUpload

Public Partial Class Contact_Miscellaneous
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created fresh on each call to fp_GetContactMiscellaneousInfo and used only there, to run the
    ''' query for the contact's header fields.
    ''' </summary>
    Private nativeSql As SQLNative
    Dim dt As DataTable = Nothing
    Dim ds As DataSet = Nothing
    ''' <summary>
    ''' Shared scratch string. It holds SQL text and is also reused to hold the scalar result of the
    ''' assigned-to lookup, so its value after any call depends on which branch ran last.
    ''' </summary>
    Dim ls_SQL As String = ""

    ''' <summary>
    ''' On the first load, fills the page from the database. On later postbacks, it reads the event
    ''' source posted by client script and sends each of the four image actions to UploadImage.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the stored ID no longer matches the current session, the timeout message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            ' Security flags are cached in session on the first load. Page_PreRender reads element
            ' 4 of this value to decide whether secure notes stay visible.
            Session("SecContact") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Contacts)

            ' Select Miscllaneous Data 
            fp_GetContactMiscellaneousInfo()
            ' Get List of Terms to fill AC List
            fp_GetDatForAjaxSearch()

            ' Records the page view against the contact currently held in session.
            Call AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Miscellaneous", Session("Contactid"))
        End If

        'Change Logo Code here
        If Request.Form(postEventSourceID) = "UploadDoc" OrElse Request.Form(postEventSourceID) = "UploadLineItemPic" OrElse
           Request.Form(postEventSourceID) = "ChangePic" OrElse Request.Form(postEventSourceID) = "DeletePic" Then
            ' Order matters here. bnnSave_Click first inserts the footer values as a new line item
            ' and stores its new id in ViewState("contacts_misc_id"). UploadImage then uses that
            ' id to name the file and to update the same row.
            If Request.Form(postEventSourceID) = "UploadLineItemPic" Then
                ' If user add/upload Pic in Line item then we need first save the main record then we update the Photos....
                bnnSave_Click(Nothing, Nothing)
                UploadImage(Request.Form(postEventSourceID), 0)
                ' Clearing hdn_imgpath after each action stops a later header save from writing
                ' the same file name again. hdnBufferState is reset to "0" alongside it.
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            ElseIf Request.Form(postEventSourceID) = "UploadDoc" Then
                ' When the argument is numeric, the first grid row's id cell is placed in
                ' ViewState. It is blanked again right after the upload.
                If IsNumeric(Request.Form(postEventArgumentID)) Then
                    ViewState("contacts_misc_id") = gridContactMiscellaneous.Rows(0).Cells(0).Text
                End If
                UploadImage(Request.Form(postEventSourceID), 0)
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
                ' reset viewstate
                ViewState("contacts_misc_id") = String.Empty
            ElseIf Request.Form(postEventSourceID) = "ChangePic" Then
                If IsNumeric(Request.Form(postEventArgumentID)) Then
                    ViewState("contacts_misc_id") = gridContactMiscellaneous.Rows(0).Cells(0).Text
                End If
                ' The posted argument is the row index that RowDataBound wrote into the
                ' ChangePhoto call. It becomes the Integer rowIndex parameter through implicit
                ' conversion.
                UploadImage(Request.Form(postEventSourceID), Request.Form(postEventArgumentID))
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            Else
                ' The only action left is DeletePic, which needs the row index but no uploaded
                ' file.
                UploadImage(Request.Form(postEventSourceID), Request.Form(postEventArgumentID))
                hdn_imgpath.Value = ""
                hdnBufferState.Value = "0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' For upload actions, checks the file extension and saves the file into
    ''' ~/AOPhotos/ContactMisc, named after the owning id plus the extension. It then stores that
    ''' file name in the database and rebinds the page.
    ''' </summary>
    Private Sub UploadImage(ByVal pAction As String, Optional rowIndex As Integer = 0)
        Dim extension As String = Nothing
        Try
            If pAction <> "DeletePic" Then
                ' A file name without a dot has no extension, so the method returns quietly and
                ' saves nothing.
                If Not fileUploaddocument.FileName.Contains(".") Then Return
                ' The array lookup is case-sensitive, which is why both lower- and upper-case
                ' forms are listed. A mixed-case extension such as ".Jpg" is rejected.
                Dim validExtensions() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
                Dim info As New FileInfo(fileUploaddocument.FileName)
                Dim fileName As String = fileUploaddocument.FileName
                ' FileInfo.Extension includes the leading dot. For example, "scan.PNG" yields
                ' ".PNG", which is appended to the id below.
                extension = info.Extension
                If Not validExtensions.Contains(extension) Then
                    Return
                End If
                ' The folder is created on the first upload, so the SaveAs calls below always have
                ' a target directory.
                If Not Directory.Exists(Server.MapPath("~/AOPhotos/ContactMisc")) Then
                    Directory.CreateDirectory(Server.MapPath("~/AOPhotos/ContactMisc"))
                End If
            End If
            If pAction = "UploadDoc" Then
                ' The header picture is named after the contact id. Re-uploading with the same
                ' extension overwrites the earlier file, because SaveAs replaces an existing file.
                Dim location As String = Server.MapPath("~/AOPhotos/ContactMisc/" & Session("ContactId") & extension)
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos/ContactMisc/" & Session("ContactId") & extension))
                LogoPic.ImageUrl = "..\AOPhotos\ContactMisc\" & Session("ContactId") & extension
                ' Only the bare file name is kept, for example "<contactid>.jpg".
                ' fp_SaveMiscellaneousDetails copies it into misc_image.
                hdn_imgpath.Value = Session("ContactId") & extension

                'call function to save the data which will update contactmisc img    
                fp_SaveMiscellaneousDetails()
            ElseIf pAction = "UploadLineItemPic" Then
                ' Depends on the id that bnnSave_Click put in ViewState earlier in the same
                ' request. Any exception in this branch ends in the alert from the Catch.
                Dim location As String = Server.MapPath("~/AOPhotos/ContactMisc/" & ViewState("contacts_misc_id").ToString & extension)
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos/ContactMisc/" & ViewState("contacts_misc_id").ToString & extension))
                hdn_imgpath.Value = ViewState("contacts_misc_id").ToString & extension
                Dim cmd As New ContactMiscellaneousDetails(ViewState("contacts_misc_id"))
                cmd.image = hdn_imgpath.Value
                cmd.UpdateMiscellaneousDetails()
                fp_GetContactMiscellaneousInfo()
            ElseIf pAction = "ChangePic" Then
                ' The line item's id is read from the first cell of the grid row at the posted
                ' index.
                Dim index As Integer = rowIndex
                Dim row As GridViewRow = gridContactMiscellaneous.Rows(index)

                Dim contact_misc_id As String = gridContactMiscellaneous.Rows(index).Cells(0).Text
                Dim location As String = Server.MapPath("~/AOPhotos/ContactMisc/" + contact_misc_id + extension)
                fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos/ContactMisc/" & contact_misc_id & extension))
                hdn_imgpath.Value = contact_misc_id & extension

                ' If the cell holds non-GUID text, such as the "No Miscellaneous details!"
                ' placeholder, Guid.Parse throws and the Catch shows the alert.
                Dim cmd As New ContactMiscellaneousDetails(Guid.Parse(contact_misc_id))
                cmd.image = hdn_imgpath.Value
                cmd.UpdateMiscellaneousDetails()
                fp_GetContactMiscellaneousInfo()
            Else
                Dim index As Integer = rowIndex
                Dim row As GridViewRow = gridContactMiscellaneous.Rows(index)
                Dim contact_misc_id As String = gridContactMiscellaneous.Rows(index).Cells(0).Text

                Dim imgUrl As String = DirectCast(gridContactMiscellaneous.Rows(index).FindControl("LogoPicLineItem"), System.Web.UI.WebControls.Image).ImageUrl

                ' RowDataBound sets this placeholder URL when a row has no image, so in that case
                ' there is no file to delete.
                If imgUrl <> "~\images\LogoError.png" Then
                    DeleteLineItemPicture(contact_misc_id, index)
                    DirectCast(gridContactMiscellaneous.Rows(index).FindControl("LogoPicLineItem"), System.Web.UI.WebControls.Image).ImageUrl = "../images/LogoError.png"
                    fp_GetContactMiscellaneousInfo()
                End If
            End If
        Catch ex As Exception
            ' Every failure in this method ends here. The user sees a browser alert instead of an
            ' error page.
            ClientScript.RegisterStartupScript(Me.GetType(), "ImageUploadError", "alert('The image could not be saved. Please try again.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the contact named in session, copies the header text boxes and hidden fields onto it,
    ''' and writes it back with Update.
    ''' </summary>
    Private Sub fp_SaveMiscellaneousDetails()
        hdnBufferState.Value = "0"
        Dim cont As Contact

        If Not Session("ContactId") Is Nothing Then
            cont = New Contact(Guid.Parse(Session("ContactId")))
            cont.misc_comments = txt_Comments.Text.Trim
            cont.misc_keywords = txt_Keywords.Text.Trim
            cont.misc_referred = txt_Referred.Text.Trim

            If Not String.IsNullOrEmpty(hdnAssignedToID.Value) Then
                ' TryParse writes back through the property. Unparsable text sets misc_assignedto
                ' to Guid.Empty, while an empty field leaves the loaded value unchanged.
                Guid.TryParse(hdnAssignedToID.Value, cont.misc_assignedto)
            End If

            ' misc_image is overwritten only when an upload has just supplied a file name. A plain
            ' save therefore keeps the stored picture.
            If hdn_imgpath.Value <> "" Then
                cont.misc_image = hdn_imgpath.Value
            End If
            cont.account_number = txt_Acct.Text.Trim
            ' Guid.Parse throws if the hidden field holds non-empty text that is not a GUID.
            cont.terms = If(Hidden_Terms.Value <> "", Guid.Parse(Hidden_Terms.Value), System.Guid.Empty) ' As the Hidden terms are store in DB as GuId
            cont.Update()  ' Save
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the whole page from the database. It fills the header controls, then binds the
    ''' line-item grid. Every insert, update, delete and image action calls it so the page shows
    ''' stored state.
    ''' </summary>
    Private Sub fp_GetContactMiscellaneousInfo()
        nativeSql = New SQLNative()
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            Dim cont As Contact
            ' The LEFT JOIN keeps the contact row even when its terms id matches no list value. In
            ' that case terms is DBNull, and the & "" on txt_Terms turns it into an empty string.
            ls_SQL = "SELECT misc_assignedto,misc_comments,misc_keywords,misc_referred,contact_name,misc_image,account_number,vl.description as terms FROM contact LEFT JOIN value_lists_values vl ON contact.terms =  vl.vl_values_id WHERE contact_id = '" & Session("ContactId").ToString().Replace("'", "''") & "' "
            ds = nativeSql.ExecuteSqlDataSet(ls_SQL)
            If Not (ds Is Nothing) AndAlso ds.Tables(0).Rows.Count > 0 Then
                txt_Comments.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_comments"))
                txt_Keywords.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_keywords"))
                txt_Referred.Text = Convert.ToString(ds.Tables(0).Rows(0)("misc_referred"))

                ' The assigned-to name is found by matching misc_assignedto against user_id in the
                ' Contact table.
                ls_SQL = "SELECT " & _
                    "Contact_name " & _
                    "FROM Contact " & _
                    "WHERE user_id ='" & Convert.ToString(ds.Tables(0).Rows(0)("misc_assignedto")).Replace("'", "''") & "';"

                ls_SQL = mdlData.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                txt_AssignedTo.Text = ls_SQL

                txt_Acct.Text = Convert.ToString(ds.Tables(0).Rows(0)("account_number"))
                txt_Terms.Text = ds.Tables(0).Rows(0)("terms") & ""
                ' When misc_image is empty, the URL ends at the folder itself.
                LogoPic.ImageUrl = "..\AOPhotos\ContactMisc\" & Convert.ToString(ds.Tables(0).Rows(0)("misc_image"))
            End If
        End If

        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_SQL = "select contacts_misc_id,field_name,field_value,contact_id,notes_secure,image FROM contact_misc where contact_id = '" & Session("ContactId").ToString().Replace("'", "''") & "' "
        End If

        ' The DataSource stays as a DataTable. RowDataBound reads column 5 (image) from it by row
        ' index, so the column order of the select above matters.
        gridContactMiscellaneous.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_SQL)
        gridContactMiscellaneous.DataBind()

        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ' When the contact has no line items, ShowNoResultFound fills in a placeholder row
            ' whose first cell carries this message. Other handlers compare cell 0 with the same
            ' text to skip that row.
            If gridContactMiscellaneous.Rows.Count <= 0 Then
                Dim cont As New Contact
                cont.ShowNoResultFound(gridContactMiscellaneous.DataSource, gridContactMiscellaneous, "No Miscellaneous details!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the grid's three commands: Insert from the footer row, UpdateRow for an existing
    ''' row, and deleterow. Each path ends by leaving edit mode and rebinding.
    ''' </summary>
    Private Sub gridContactMiscellaneous_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridContactMiscellaneous.RowCommand
        If e.CommandName = "Insert" Then
            'Insert records on newly added row 
            Dim ctb As New ContactMiscellaneousDetails()
            Dim txt_TitleFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_TitleFooter"), TextBox)
            Dim txt_DescriptionFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_DescriptionFooter"), TextBox)
            Dim txt_SecurityNotesFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_SecurityNotesFooter"), TextBox)
            Dim LogoPicFooter As Image = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("LogoPicFooter"), Image)

            ctb.contacts_misc_id = Guid.NewGuid
            ctb.field_name = txt_TitleFooter.Text.Trim
            ctb.field_value = txt_DescriptionFooter.Text.Trim
            ' SelectedIndex is -1 when no row is selected, so a new footer insert then gets
            ' sort_order 0.
            ctb.sort_order = gridContactMiscellaneous.SelectedIndex + 1
            ctb.shuffle = 0
            ctb.ol_client_id = Session("gs_ol_client")
            ctb.contact_id = Guid.Parse(Session("ContactId"))
            ctb.notes_secure = txt_SecurityNotesFooter.Text.Trim
            ctb.InsertMiscellaneousDetails()
            DirectCast(gridContactMiscellaneous.FooterRow.FindControl("txt_TitleFooter"), TextBox).Focus()
        End If
        If e.CommandName = "UpdateRow" Then

            Dim rowIndex As Integer
            ' An empty CommandArgument leaves rowIndex at 0, so the first row's values are used.
            If e.CommandArgument <> "" Then ' use selected row to send edited values
                rowIndex = e.CommandArgument.ToString
            End If

            Dim row As GridViewRow = gridContactMiscellaneous.Rows(rowIndex)

            Dim txt_Title As TextBox = DirectCast(row.FindControl("txt_Title"), TextBox)
            Dim txt_Description As TextBox = DirectCast(row.FindControl("txt_Description"), TextBox)
            Dim txt_SecurityNotes As TextBox = DirectCast(row.FindControl("txt_SecurityNotes"), TextBox)

            Dim ctb As ContactMiscellaneousDetails = Nothing
            Try
                ' A first cell that is not a GUID, such as the placeholder row, ends the command
                ' here without the rebind below.
                ctb = New ContactMiscellaneousDetails(Guid.Parse(gridContactMiscellaneous.Rows(rowIndex).Cells(0).Text))
            Catch ex As Exception
                Return
            End Try

            ctb.field_name = txt_Title.Text.Trim
            ctb.field_value = txt_Description.Text.Trim
            ctb.sort_order = gridContactMiscellaneous.SelectedIndex

            ctb.shuffle = 0
            ctb.ol_client_id = Session("gs_ol_client")
            ctb.contact_id = Guid.Parse(Session("ContactId"))
            ctb.notes_secure = txt_SecurityNotes.Text.Trim
            ctb.UpdateMiscellaneousDetails()
            DirectCast(row.FindControl("txt_Title"), TextBox).Focus()
        End If
        If e.CommandName = "deleterow" Then
            Dim md As New ContactMiscellaneousDetails
            ' The row is found from the clicked control's NamingContainer, not from
            ' CommandArgument.
            Dim row As GridViewRow = CType(CType(e.CommandSource, Control).NamingContainer, GridViewRow)
            Dim id As String = CType(row.Cells(0), DataControlFieldCell).Text

            ' The placeholder row has no database record, so it is skipped.
            If id <> "No Miscellaneous details!" Then
                md.DeleteMiscellaneousDetails(Guid.Parse(id))
            End If
        End If
        ' Reached after every command. Clearing EditIndex and rebinding makes the grid show the
        ' database rather than posted values.
        gridContactMiscellaneous.EditIndex = -1
        hdnBufferState.Value = "0"
        fp_GetContactMiscellaneousInfo()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveMiscellaneousDetails()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The event arguments are ignored by cmdSave_Click, so passing Nothing works.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Inserts a new line item from the txt_Title, txt_Description and txt_SecurityNotes inputs and
    ''' records its id in ViewState. It then rebinds and clears the inputs. Page_Load calls it
    ''' directly before an UploadLineItemPic upload.
    ''' </summary>
    Protected Sub bnnSave_Click(sender As Object, e As ImageClickEventArgs) Handles bnnSave.Click
        Dim ctb As New ContactMiscellaneousDetails()

        ' Without a footer row nothing is inserted, and no new id is placed in ViewState.
        If gridContactMiscellaneous.FooterRow Is Nothing Then Exit Sub

        Dim txt_TitleFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_TitleFooter"), TextBox)
        Dim txt_DescriptionFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_DescriptionFooter"), TextBox)
        Dim txt_SecurityNotesFooter As TextBox = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("txt_SecurityNotesFooter"), TextBox)
        Dim LogoPicFooter As Image = DirectCast(gridContactMiscellaneous.FooterRow.Cells(0).FindControl("LogoPicFooter"), Image)

        ctb.contacts_misc_id = Guid.NewGuid
        ' Read by UploadImage's UploadLineItemPic branch to name the file and update this row.
        ViewState("contacts_misc_id") = ctb.contacts_misc_id
        ctb.field_name = txt_Title.Text.Trim
        ctb.field_value = txt_Description.Text.Trim
        ctb.sort_order = 1
        ctb.shuffle = 0
        ' May still be empty here. In the UploadLineItemPic flow, the image is set by the later
        ' update in UploadImage.
        ctb.image = hdn_imgpath.Value
        ctb.ol_client_id = Session("gs_ol_client")
        ctb.contact_id = Guid.Parse(Session("ContactId"))
        ctb.notes_secure = txt_SecurityNotes.Text.Trim
        ctb.InsertMiscellaneousDetails()
        fp_GetContactMiscellaneousInfo()

        ' clear the input fields after save
        txt_Title.Text = ""
        txt_Description.Text = ""
        txt_SecurityNotes.Text = ""

        hdnBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' Loads the terms list as single strings of the form "description |. id" and stores them in
    ''' Session("Contact_Terms"). That is the key Page_PreRender passes to the client GetItems
    ''' lookup on txt_Terms.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()
        ' Selecting terms records and put in Session Variable
        '-------------------------------------------
        ls_SQL = "SELECT distinct description + ' |. ' + " &
           " CAST(vl_values_id AS VARCHAR(100)) " &
           " as ID From value_lists_values WHERE vl_id= 6 ORDER BY id Asc;"
        Session("Contact_Terms") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_SQL, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
    End Sub

    Private Function getPropertyValue(pname As Object)
        Dim dr As DataRow
        If dr(pname.ToString()) Is Nothing Then
            Return Nothing
        Else
            Return If(dr(pname.ToString()) Is DBNull.Value, Nothing, dr(pname.ToString()))
        End If
    End Function

    ''' <summary>
    ''' Runs on every request before rendering. It attaches the terms autocomplete script, hides
    ''' secure-note boxes when the security flag denies them, and rebinds the grid when it is
    ''' showing the placeholder.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Typing or focusing clears any text containing '[' and then queries the session list
        ' named 'Contact_Terms'. Turning off browser autocomplete keeps the browser's suggestions
        ' from covering the list.
        txt_Terms.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Contact_Terms',false,'','')")
        txt_Terms.Attributes.Add("autocomplete", "off")
        txt_Terms.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Contact_Terms',false);")

        ' Reloads the security flags if the session lost them after the first load.
        If Session("SecContact") Is Nothing Then
            Session("SecContact") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Contacts)
        End If
        ' A "0" in element 4 hides the txt_SecurityNotes box on each bound row.
        If Session("SecContact")(4) = "0" Then
            If gridContactMiscellaneous.Rows.Count >= 0 Then
                For J As Integer = 0 To gridContactMiscellaneous.Rows.Count - 1 Step +1
                    If gridContactMiscellaneous.Rows(0).Cells(0).Text <> "No Miscellaneous details!" Then
                        DirectCast(gridContactMiscellaneous.Rows(J).FindControl("txt_SecurityNotes"), TextBox).Visible = False
                    End If
                Next
            End If
        End If

        ' Runs only when the grid was bound during this request and shows the placeholder. It
        ' queries and binds again, following the same pattern as fp_GetContactMiscellaneousInfo.
        If Not gridContactMiscellaneous.DataSource Is Nothing AndAlso gridContactMiscellaneous.Rows(0).Cells(0).Text = "No Miscellaneous details!" Then
            If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                ls_SQL = "select contacts_misc_id,field_name,field_value,contact_id,notes_secure,image FROM contact_misc where contact_id = '" & Session("ContactId").ToString().Replace("'", "''") & "' "
            End If
            gridContactMiscellaneous.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_SQL)
            gridContactMiscellaneous.DataBind()

            If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                If gridContactMiscellaneous.Rows.Count <= 0 Then
                    Dim cont As New Contact
                    cont.ShowNoResultFound(gridContactMiscellaneous.DataSource, gridContactMiscellaneous, "No Miscellaneous details!")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the header picture file behind LogoPic and clears misc_image on the contact.
    ''' </summary>
    Private Sub ImgDeleteMain_Click(sender As Object, e As ImageClickEventArgs) Handles ImgDeleteMain.Click
        hdnBufferState.Value = "0"
        Try
            Dim cont As New Contact(Guid.Parse(Session("ContactId")))
            Dim imgLoc = LogoPic.ImageUrl
            ' Backslashes in the stored relative URL are turned into slashes before MapPath
            ' resolves it to a disk path.
            Dim imgFileInfo As New FileInfo(Server.MapPath(imgLoc.Replace("\", "/")))
            If imgFileInfo.Exists Then
                imgFileInfo.Delete()
                ' DBNull.Value.ToString returns an empty string, so misc_image is stored as "".
                ' The database is updated only when the file existed.
                cont.misc_image = DBNull.Value.ToString
                cont.Update()
            End If
            ' The picture is cleared on the page even when no file was found.
            LogoPic.ImageUrl = ""
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Me.GetType(), "ImageDeleteError", "alert('The image could not be deleted. Please try again.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ImgDeleteMain_Click, but for one grid row's picture, found by row index. Any
    ''' failure is swallowed without a message.
    ''' </summary>
    Private Sub DeleteLineItemPicture(contact_misc_id As String, rowIndex As Integer)
        Try
            Dim cmd As New ContactMiscellaneousDetails(Guid.Parse(contact_misc_id))
            Dim imgLoc = DirectCast(gridContactMiscellaneous.Rows(rowIndex).FindControl("LogoPicLineItem"), System.Web.UI.WebControls.Image).ImageUrl
            Dim imgFileInfo As New FileInfo(Server.MapPath(imgLoc.Replace("\", "/")))
            If imgFileInfo.Exists Then
                imgFileInfo.Delete()
                ' Stores an empty string, so RowDataBound later shows the LogoError placeholder
                ' for this row.
                cmd.image = DBNull.Value.ToString
                cmd.UpdateMiscellaneousDetails()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For each data row, wires the change and delete buttons to client functions that receive the
    ''' row index. It also sets the row's picture URL from the image column.
    ''' </summary>
    Private Sub gridContactMiscellaneous_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridContactMiscellaneous.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Returning false stops the button's own postback. The client functions post back
            ' ChangePic or DeletePic with this index, which Page_Load hands to UploadImage.
            DirectCast(e.Row.FindControl("btnNewUpdate"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:skipWarning=true;ChangePhoto(" & e.Row.RowIndex & ");return false;")
            DirectCast(e.Row.FindControl("btnDelete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:skipWarning=true;DeletePhoto(" & e.Row.RowIndex & ");return false;")

            ' Column 5 is image. For example, "abc.png" becomes "~\AOPhotos\ContactMisc\abc.png".
            ' An empty value gets the LogoError image, which the DeletePic branch checks for.
            If Not CType(gridContactMiscellaneous.DataSource, DataTable).Rows(e.Row.RowIndex)(5).ToString = "" Then
                DirectCast(e.Row.FindControl("LogoPicLineItem"), System.Web.UI.WebControls.Image).ImageUrl = "~\AOPhotos\ContactMisc\" & CType(gridContactMiscellaneous.DataSource, DataTable).Rows(e.Row.RowIndex)(5).ToString
            Else
                DirectCast(e.Row.FindControl("LogoPicLineItem"), System.Web.UI.WebControls.Image).ImageUrl = "~\images\LogoError.png"
            End If

        End If
    End Sub

End Class
