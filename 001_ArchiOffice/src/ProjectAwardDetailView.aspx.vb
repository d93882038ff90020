Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Edits the awards of the project whose id is in Session("pid"), with a detail panel for one award
''' and a grid listing all of them. On the first request, a usable pass_id query value selects an
''' existing award; otherwise a new row is inserted at once so the page always has an award id to
''' work with. That id is kept in both ViewState("ProjectAwardID") and hdn_ProjectAwardId; the
''' detail load reads the ViewState copy, while save, delete and image upload read the hidden field.
''' An image upload arrives as a postback whose event source is "UploadImage"; the file is stored
''' under the award id and the record is then saved.
''' </summary>
Public Class ProjectAwardDetailView
    Inherits System.Web.UI.Page

#Region "Page Load First Done"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The stored Session("ID") must match the current session id; otherwise a timeout message
        ' is written and Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        Try
            Session("_currwindowGeneral") = "pnlData"

            If Not IsPostBack Then
                ' ID is 0 when pass_id is missing or equals "undefined" in any letter case, since
                ' both sides are uppercased, and 1 otherwise; for example, ?pass_id=Undefined
                ' gives 0 and creates a new award.
                Dim ID As Integer = If(Request.QueryString("pass_id") Is Nothing OrElse "undefined".ToUpper = Request.QueryString("pass_id").ToUpper, 0, 1)
                If ID Then
                    ViewState("ProjectAwardID") = Request.QueryString("pass_id")
                    hdn_ProjectAwardId.Value = Request.QueryString("pass_id")

                    fp_FillProjectAwardData()
                    fp_FillGridProjectAward()

                Else
                    fp_CreateNewAward()
                End If
            End If

            ' Runs on every postback, after the first-load branch; only the posted source value
            ' "UploadImage" triggers the upload.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim = "UploadImage" Then
                    UploadImage()
                End If
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Inserts an award row straight away with a fresh Guid, flag_use 0 and sort order 1, then
    ''' stores its id so that a later save updates this row. Guid.Parse on Session("pid") throws
    ''' when pid is not a GUID, and the exception is rethrown.
    ''' </summary>
    Private Sub fp_CreateNewAward()
        Try
            clear_ctrls()
            Dim objproject_award As New project_award()


            Dim pid As String = Session("pid").ToString()
            With objproject_award
                .project_award_id = Guid.NewGuid
                .project_id = Guid.Parse(Session("pid"))
                .flag_use = CType(False, Short?)
                .sort_order = CType(1, Short?)
                .Insert_project_award()
                ViewState("ProjectAwardID") = .project_award_id
                hdn_ProjectAwardId.Value = .project_award_id.ToString()
            End With


            fp_FillGridProjectAward()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub fp_FillProjectAwardData()
        Try


            Dim pid As String = Session("pid").ToString()
            ' The ViewState id is parsed and reformatted before it is concatenated, so a value
            ' that is not a GUID throws before any query runs.
            Dim sql As String = "SELECT project_award_id,description ,name,award_year,sort_order,flag_use,award_image " & _
                          "FROM project_award WHERE project_id='" & pid & "' AND project_award_id='" & Guid.Parse(ViewState("ProjectAwardID").ToString()).ToString() & "' ORDER BY name;"


            Dim dt_data As New DataTable
            dt_data = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sql)
            ' Only a stored flag_use of 1 checks the box; 0 or any other value leaves it
            ' unchecked. When no row is found, Rows(0) throws, the catch below absorbs it, and the
            ' controls keep their previous values.
            If dt_data.Rows(0).Item("flag_use") = 1 Then
                chkUse.Checked = True
            Else
                chkUse.Checked = False
            End If
            txt_Award_Name.Text = dt_data.Rows(0).Item("name").ToString()
            txt_Des.Text = dt_data.Rows(0).Item("description").ToString()
            txt_Year.Text = dt_data.Rows(0).Item("award_year").ToString()
            ' When award_image is null, the URL is not reset, so the image control keeps whatever
            ' it showed before.
            If Not (dt_data.Rows(0).Item("award_image") Is DBNull.Value) Then
                ImgAward.ImageUrl = "..\AOPhotos\ProjectAwards\" & dt_data.Rows(0).Item("award_image").ToString
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds every award of the project in name order; the DataTable stays as gridAward.DataSource,
    ''' and the delete handler reads it back from there.
    ''' </summary>
    Private Sub fp_FillGridProjectAward()
        Try

            Dim pid As String = Session("pid").ToString()
            Dim ds1 As New DataSet
            Dim varSql As String = "SELECT project_award_id,description ,name,award_year,sort_order,flag_use,award_image " & _
                                   "FROM project_award WHERE project_id='" & pid & "' ORDER BY name;"


            Dim dt_data1 As New DataTable
            dt_data1 = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), varSql)
            gridAward.DataSource = dt_data1
            gridAward.DataBind()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub gridAward_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAward.DeleteCommand
        Try
            ' Cell 0 of each grid row holds the award id as text.
            Dim Id As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim objPersonName = New project_award
            objPersonName.Delete_project_award(Id)
            fp_FillGridProjectAward()

            Dim dt As New DataTable
            ' This is the table just bound by fp_FillGridProjectAward, so after a delete the first
            ' remaining award in name order becomes the one shown in the detail panel.
            dt = gridAward.DataSource
            If dt.Rows.Count > 0 Then
                ViewState("ProjectAwardID") = dt.Rows(0).Item("project_award_id").ToString()
                hdn_ProjectAwardId.Value = dt.Rows(0).Item("project_award_id").ToString()
                fp_FillProjectAwardData()
            Else
                clear_ctrls()
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "ItemCommand"
    Private Sub gridAward_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAward.ItemCommand
        Try

            ' The inline edit sets only name, year, sort order and flag on a new object;
            ' description and image are not assigned here.
            If e.CommandName = "Update" Then
                Dim objproject_award As New project_award
                objproject_award.project_award_id = Guid.Parse(e.Item.Cells(0).Text)
                objproject_award.name = CType(e.Item.FindControl("txtAwardName"), TextBox).Text
                If Not String.IsNullOrEmpty(CType(e.Item.FindControl("txtAwardYear"), TextBox).Text) Then
                    objproject_award.award_year = CType(e.Item.FindControl("txtAwardYear"), TextBox).Text
                End If

                ' Grid edits write sort order 0, while creation and the detail save write 1.
                objproject_award.sort_order = CType(0, Short?)
                If CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked Then
                    objproject_award.flag_use = CType(1, Short?)
                Else
                    objproject_award.flag_use = CType(0, Short?)

                End If
                objproject_award.Update_project_award(Guid.Parse(e.Item.Cells(0).Text))

                fp_FillGridProjectAward()
                ' Reloads the detail panel for the ViewState id, which is not necessarily the row
                ' that was just edited.
                fp_FillProjectAwardData()

            End If


        Catch ex As Exception

        End Try
    End Sub
#End Region


    ''' <summary>
    ''' The image and the hidden award id are left as they are, so a later save still targets the
    ''' same award.
    ''' </summary>
    Private Sub clear_ctrls()
        Me.chkUse.Checked = False
        Me.txt_Award_Name.Text = ""
        Me.txt_Des.Text = ""
        Me.txt_Year.Text = ""
    End Sub

    Protected Sub lnknew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnknew.Click
        fp_CreateNewAward()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveData()

        ' Registered only after fp_SaveData returns; if the save throws, the exception propagates,
        ' so the window neither closes nor refreshes its opener.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Award');", True)
    End Sub
#Region "Save data general"
    ''' <summary>
    ''' Blank text boxes and an empty hdn_imgpath leave their properties unassigned on the object.
    ''' The update is keyed by the hidden award id, and when that is empty nothing is written.
    ''' </summary>
    Private Sub fp_SaveData()
        Try

            Dim objproject_award As New project_award
            Dim pid As String = Session("pid").ToString()

            With objproject_award
                If chkUse.Checked Then
                    .flag_use = 1
                Else
                    .flag_use = 0
                End If

                If txt_Award_Name.Text <> "" Then
                    .name = txt_Award_Name.Text
                End If
                If txt_Des.Text <> "" Then
                    .description = txt_Des.Text
                End If
                If txt_Year.Text <> "" Then
                    ' Converts the year text to Short?, so a value such as "abc" throws an
                    ' InvalidCastException that is rethrown below.
                    .award_year = CType(txt_Year.Text, Short?)
                End If
                If hdn_imgpath.Value <> "" Then
                    .award_image = hdn_imgpath.Value
                End If
                .sort_order = CType(1, Short?)
                If hdn_ProjectAwardId.Value <> "" Then
                    .Update_project_award(Guid.Parse(hdn_ProjectAwardId.Value))
                    Session("_currwindowGeneral") = "pnlData"
                End If

            End With

        Catch ex As Exception
            Throw
        End Try


    End Sub
#End Region

#Region "Delete Button"

    ''' <summary>
    ''' Neither the hidden id nor ViewState is cleared after the delete, so they still hold the
    ''' removed award's id.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Try
            Dim Id As Guid = Guid.Parse(hdn_ProjectAwardId.Value)
            Dim objPersonName = New project_award
            objPersonName.Delete_project_award(Id)

            clear_ctrls()
            fp_FillGridProjectAward()

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "image"
    Private Sub UploadImage()
        Try

            ' A file name without a dot, including an empty name when no file was chosen, ends the
            ' upload early.
            If fileUploaddocument.FileName.Contains(".") = False Then Exit Sub
            Dim fileOK As Boolean = False
            Dim Extention As String
            Dim path As String
            Dim uploadFile As System.IO.FileInfo
            ' Contains compares case-sensitively, so only the listed spellings pass; for example,
            ' ".Png" is rejected.
            Dim MyArray() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
            Dim MyString As String = fileUploaddocument.FileName

            uploadFile = New System.IO.FileInfo(fileUploaddocument.FileName)
            Extention = uploadFile.Extension
            If MyArray.Contains(Extention) = False Then
                Exit Sub
            End If

            Dim awardId As Guid
            If Not Guid.TryParse(hdn_ProjectAwardId.Value, awardId) Then
                Exit Sub
            End If
            ' The stored name is the award id plus the original extension, for example
            ' "<guid>.jpg", so re-uploading with the same extension replaces the earlier file.
            Dim awardFileName As String = awardId.ToString() & Extention

            Call Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/ProjectAwards"))

            path = Server.MapPath("~/AOPhotos/ProjectAwards/" & awardFileName)
            If System.IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If

            fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos/ProjectAwards/" & awardFileName))

            ImgAward.ImageUrl = Nothing
            ImgAward.ImageUrl = "..\AOPhotos\ProjectAwards\" & awardFileName
            ' fp_SaveData reads hdn_imgpath, so setting it first is what writes this file name
            ' into award_image.
            hdn_imgpath.Value = awardFileName

            fp_SaveData()
            fp_FillGridProjectAward()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub lnkbtnClearImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnClearImage.Click

        Try

            Dim objprojectaward = New project_award
            Dim filePath As String = ImgAward.ImageUrl
            ' The displayed relative URL is mapped back to a disk path. The record is changed only
            ' when that file exists, but the image control is blanked in every case that reaches
            ' the end of the block.
            Dim imageFile As System.IO.FileInfo = New System.IO.FileInfo(Server.MapPath(filePath))
            If (imageFile.Exists = True) Then
                imageFile.Delete()

                ' This stores the string form of DBNull.Value, not a database null.
                objprojectaward.award_image = DBNull.Value.ToString()
                objprojectaward.Update_project_award(Guid.Parse(hdn_ProjectAwardId.Value))
            End If
            ImgAward.ImageUrl = ""

            fp_FillGridProjectAward()

        Catch ex As Exception
        End Try

    End Sub
#End Region
End Class
