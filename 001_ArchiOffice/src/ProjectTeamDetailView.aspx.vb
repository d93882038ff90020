Partial Public Class ProjectTeamDetailView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The session check runs on every request, and Response.End stops the page when Session("ID")
    ''' does not match the current session, so nothing below it runs for an expired session. The
    ''' member form is filled only on the first request that carries pass_id. fp_getUserId must run
    ''' before anything that parses hdn_UserId.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            Session("_currwindowGeneral") = "pnlData"
            ' Postbacks skip the fill, so any edits the user has made to the bio or checkbox are
            ' not overwritten by database values.
            If Not IsPostBack = True Then
                If Not Request.QueryString("pass_id") = Nothing Then

                    ' The ViewState copy drives fp_FillProjectTeamData, while the hidden field
                    ' carries the member id to the save, upload and clear handlers.
                    Me.ViewState("ProjectMemberID") = Request.QueryString("pass_id")
                    hdn_MemberId.Value = Request.QueryString("pass_id")
                    Call fp_getUserId()
                    Call fp_FillProjectTeamData()
                    Call fp_FillGridProjectTeam()
                End If

            End If

        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Looks up the user behind the member id; hdn_UserId is left unchanged when the scalar query
    ''' returns an empty string.
    ''' </summary>
    Private Sub fp_getUserId()

        Dim strcriteria As String

        ' Doubling single quotes keeps a quote in the query string value from ending the SQL
        ' literal.
        strcriteria = "SELECT user_id FROM project_member where project_member_id='" & Replace(Request.QueryString("pass_id"), "'", "''") & "'"
        strcriteria = mdlData.gf_ExecuteQueryScalar(strcriteria, HttpContext.Current.Session("cnGlobal"))
        If Not strcriteria = "" Then
            hdn_UserId.Value = strcriteria
        End If

    End Sub

    ''' <summary>
    ''' Reads only the first row for the member within the project in Session("pid"). An empty
    ''' result makes Rows(0) throw, the Catch absorbs it, and the controls keep their previous
    ''' values.
    ''' </summary>
    Private Sub fp_FillProjectTeamData()
        Try
            Dim dt As DataTable
            Dim StrCriteria As String
            Dim strSQLQuery As String

            strSQLQuery = Session.Item("pid").ToString

            StrCriteria = "select PM.project_member_id,PM.project_team_id,PM.user_id,UT.clc_user_name,PM.member_role,isnull(PM.flag_use_for_proposal,0)as flag_use_for_proposal,"
            StrCriteria = StrCriteria & "PM.user_bio,PM.user_photo FROM project_member PM "
            StrCriteria = StrCriteria & "inner join user_table UT "
            StrCriteria = StrCriteria & "on PM.[user_id]=UT.user_id"
            StrCriteria = StrCriteria & " where PM.project_id= "
            StrCriteria = StrCriteria & "'" & strSQLQuery & "' AND PM.project_member_id='" & Replace(CStr(Me.ViewState("ProjectMemberID")), "'", "''") & "' ORDER BY  sort_order ;"

            dt = New DataTable


            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), StrCriteria)

            ' The isnull in the query turns a NULL flag into 0, so any value other than 1 leaves
            ' the box unchecked.
            If dt.Rows(0)("flag_use_for_proposal") = 1 Then
                chkUse.Checked = True
            Else
                chkUse.Checked = False
            End If
            txtName.Text = dt.Rows(0)("clc_user_name").ToString
            txtBio.Text = dt.Rows(0)("user_bio").ToString

            ' A NULL photo leaves whatever URL the image control already had.
            If Not dt.Rows(0)("user_photo") Is DBNull.Value Then
                ImgMember.ImageUrl = dt.Rows(0)("user_photo").ToString
            End If


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs the same query without the member filter, so the grid lists every member of the current
    ''' project ordered by sort_order. It is called after each change so the grid shows the saved
    ''' photo.
    ''' </summary>
    Private Sub fp_FillGridProjectTeam()
        Try
            Dim dt As DataTable
            Dim StrCriteria As String
            Dim strSQLQuery As String

            strSQLQuery = Session.Item("pid").ToString

            StrCriteria = "select PM.project_member_id,PM.project_team_id,PM.user_id,UT.clc_user_name,PM.member_role,isnull(PM.flag_use_for_proposal,0)as flag_use_for_proposal,"
            StrCriteria = StrCriteria & "PM.user_bio,PM.user_photo FROM project_member PM "
            StrCriteria = StrCriteria & "inner join user_table UT "
            StrCriteria = StrCriteria & "on PM.[user_id]=UT.user_id"
            StrCriteria = StrCriteria & " where PM.project_id= "
            StrCriteria = StrCriteria & "'" & strSQLQuery & "' ORDER BY  sort_order ;"

            dt = New DataTable


            dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), StrCriteria)

            gridTeam.DataSource = dt
            gridTeam.DataBind()

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub donBtn_Click(sender As Object, e As EventArgs) Handles donBtn.Click
        Try

            fp_SaveData()
            ' The script closes the popup and asks the opener to refresh its Team view; the
            ' JavaScript try/catch ignores a missing opener or refreshPage function.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Team');}catch(e){}", True)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a Project_member from the form and updates the row with the id in hdn_MemberId.
    ''' Guid.Parse throws on an empty hdn_UserId, and the Catch then ends the save with nothing
    ''' written.
    ''' </summary>
    Private Sub fp_SaveData()
        Try

            loadImages()

            Dim objInfo As New Project_member

            Dim strSQL As String


            strSQL = Session.Item("pid").ToString

            With objInfo

                If chkUse.Checked = True Then
                    .flag_use_for_proposal = 1
                Else
                    .flag_use_for_proposal = 0
                End If

                .user_id = Guid.Parse(hdn_UserId.Value)

                .user_bio = txtBio.Text
                If Not hdn_imgpath.Value = String.Empty Then
                    ' Swapping "~" for ".." makes an app-relative path relative to the page
                    ' folder; for example, "~/AOPhotos/a.png" becomes "../AOPhotos/a.png".
                    .user_photo = hdn_imgpath.Value.Replace("~", "..")
                End If

                ' Every save writes a sort_order of 1.
                .sort_order = 1



                ' Without a member id no row is updated.
                If Not hdn_MemberId.Value = "" Then
                    .Update_project_member(Guid.Parse(hdn_MemberId.Value))
                End If
            End With

            Session("_currwindowGeneral") = "pnlData"

        Catch ex As Exception

        End Try

    End Sub
    Private Sub loadImages()

    End Sub
    ''' <summary>
    ''' Accepts only listed extensions and saves the file as the member id plus its extension in
    ''' AOPhotos/ProjectTeam. For member id "abc" and the file "me.JPG", the file lands at
    ''' ~/AOPhotos/ProjectTeam/abc.JPG and hdn_imgpath becomes "..\AOPhotos\ProjectTeam\abc.JPG".
    ''' The upload then saves the record and refreshes the grid.
    ''' </summary>
    Private Sub UploadImage()
        Try
            Dim strOldFilePath As String
            Dim strExt As String
            ' A file name without a dot has no extension to check, so it is ignored.
            If fileUploaddocument.FileName.Contains(".") = False Then Exit Sub
            Dim strArrExt() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd" _
                                       , ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
            Dim strFileName As String = fileUploaddocument.FileName

            Dim objFileInfo = New IO.FileInfo(fileUploaddocument.FileName)
            strExt = objFileInfo.Extension

            ' The array lookup is case-sensitive, so a mixed-case extension such as ".Png" matches
            ' neither list entry and is rejected.
            If Not strArrExt.Contains(strExt) Then Exit Sub

            Document.gf_Create_Directory(Server.MapPath("~/AOPhotos/ProjectTeam"))
            ' Because the file name comes from the member id, uploading again with the same
            ' extension replaces the earlier file.
            strOldFilePath = Server.MapPath("~/AOPhotos/ProjectTeam/" + hdn_MemberId.Value + strExt)
            If IO.File.Exists(strOldFilePath) = True Then
                IO.File.Delete(strOldFilePath)
            End If
            fileUploaddocument.SaveAs(Server.MapPath("~/AOPhotos/ProjectTeam/" + hdn_MemberId.Value + strExt))
            hdn_imgpath.Value = "..\AOPhotos\ProjectTeam\" + hdn_MemberId.Value + strExt
            ImgMember.ImageUrl = hdn_imgpath.Value
            fp_SaveData()
            fp_FillGridProjectTeam()
        Catch ex As Exception
        End Try
    End Sub

    Private Function CopyDirectory(ByVal SourcePath As String, ByVal DestinationPath As String, ByVal overwriteexisting As Boolean) As Boolean
        Try
            If IO.Directory.Exists(SourcePath) Then
                If IO.Directory.Exists(DestinationPath) = False Then
                    IO.Directory.CreateDirectory(DestinationPath)
                End If
                Dim objfileinfo As IO.FileInfo
                Dim strfileName As String = SourcePath
                objfileinfo = New IO.FileInfo(strfileName)
                objfileinfo.CopyTo(DestinationPath & "\" & objfileinfo.Name, overwriteexisting)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' fp_GetReloadMasterPath itself sets hdn_imgpath to the HR picture path and saves before
    ''' returning it. So whenever the user has an HR picture, this comparison is true and only the
    ''' database field is cleared, without deleting any file.
    ''' </summary>
    Protected Sub lnkbtnClearImage_Click(sender As Object, e As EventArgs) Handles lnkbtnClearImage.Click
        Try
            'Database Images
            Dim updatemember As New Project_member
            Dim strImagepath As String
            Dim strpath As String = fp_GetReloadMasterPath()
            If strpath = hdn_imgpath.Value Then
                ImgMember.ImageUrl = ""
                ' DBNull.Value.ToString returns an empty string, so user_photo is written as ""
                ' rather than NULL.
                updatemember.user_photo = DBNull.Value.ToString
                updatemember.Update_project_member(Guid.Parse(hdn_MemberId.Value))
                fp_FillGridProjectTeam()

                Exit Sub
            End If
            'Local Images
            strImagepath = hdn_imgpath.Value
            Dim objFile As New IO.FileInfo(Server.MapPath(strImagepath))
            ' A file is deleted only when it exists and resolves to a location under the project
            ' team photo folder.
            If objFile.Exists AndAlso fp_IsInPhotoFolder(objFile.FullName) Then
                objFile.Delete()
                updatemember.user_photo = DBNull.Value.ToString
                updatemember.Update_project_member(Guid.Parse(hdn_MemberId.Value))
            End If
            ImgMember.ImageUrl = ""
            fp_FillGridProjectTeam()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' GetFullPath resolves ".." segments before the prefix test. The added trailing separator
    ''' stops a sibling folder such as "ProjectTeam2" from matching "ProjectTeam".
    ''' </summary>
    Private Function fp_IsInPhotoFolder(ByVal strFullPath As String) As Boolean
        Dim strBase As String = IO.Path.GetFullPath(Server.MapPath("~/AOPhotos/ProjectTeam")).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(strFullPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Protected Sub btnUploadDoc_Click(sender As Object, e As EventArgs) Handles btnUploadDoc.Click
        UploadImage()
    End Sub

    ''' <summary>
    ''' The returned path is not used here; the call is made for its side effects of loading, saving
    ''' and refreshing the HR picture.
    ''' </summary>
    Protected Sub lnkReloadMaster_Click(sender As Object, e As EventArgs) Handles lnkReloadMaster.Click
        Try

            fp_GetReloadMasterPath()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the user's HR picture path. When one exists, it shows the picture, stores the path in
    ''' hdn_imgpath, saves the member record and reloads both the grid and the form, then returns
    ''' the path. An empty result or an exception yields Nothing.
    ''' </summary>
    Private Function fp_GetReloadMasterPath() As String

        Try

            Dim strCriteria As String = ""
            Dim StrPath As String
            strCriteria = ""

            strCriteria = "SELECT picture_image FROM user_hr WHERE user_id='" & Replace(hdn_UserId.Value, "'", "''") & "'"
            strCriteria = mdlData.gf_ExecuteQueryScalar(strCriteria, HttpContext.Current.Session("cnGlobal"))

            If Not strCriteria = "" Then
                ImgMember.ImageUrl = ""
                ImgMember.ImageUrl = strCriteria
                StrPath = fp_GetImagePth()
                Dim objFile As New IO.FileInfo(Server.MapPath(StrPath))
                If objFile.Exists Then
                End If
                hdn_imgpath.Value = strCriteria
                fp_SaveData()
                fp_FillGridProjectTeam()
                ' Reloading from the database makes the form show the values that were actually
                ' stored.
                fp_FillProjectTeamData()
                Return strCriteria
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the member's stored user_photo, or Nothing when the value is empty or the query
    ''' fails.
    ''' </summary>
    Private Function fp_GetImagePth() As String
        Try
            Dim strCriteria As String = ""
            strCriteria = ""
            strCriteria = "SELECT user_photo FROM project_member WHERE project_member_id='" & Replace(hdn_MemberId.Value, "'", "''") & "'"
            strCriteria = mdlData.gf_ExecuteQueryScalar(strCriteria, HttpContext.Current.Session("cnGlobal"))
            If Not strCriteria = "" Then
                Return strCriteria
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


End Class
