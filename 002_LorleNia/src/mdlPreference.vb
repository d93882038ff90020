Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Public Module mdlPreference

    ''' <summary>
    ''' Saves an uploaded picture as pID plus its original extension inside pFolderPath and returns
    ''' that virtual path. It returns the placeholder "~/images/empty.PNG" when the name has no dot,
    ''' the extension is not accepted, or any exception is raised.
    ''' </summary>
    Function gp_AddPicture(ByRef pPicture As System.Web.UI.WebControls.FileUpload, ByVal pID As String, Optional ByVal pFolderPath As String = "~\AOPhotos\") As String
        Try
            ' The folder and pID are joined by plain concatenation, so the trailing backslash must
            ' be present. "~\AOPhotos" becomes "~\AOPhotos\", and "~\AOPhotos\" & "42" & ".png"
            ' gives "~\AOPhotos\42.png".
            If Not pFolderPath.EndsWith("\") Then
                pFolderPath = pFolderPath & "\"
            End If
            If Not Directory.Exists(HttpContext.Current.Server.MapPath(pFolderPath)) Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath(pFolderPath))
            End If

            ' Setting the return value to the placeholder first means every Exit Function below
            ' hands back the empty image rather than Nothing.
            gp_AddPicture = "~/images/empty.PNG"
            Dim sFilePath As String
            Dim _FileInfo As System.IO.FileInfo
            Dim sfileExt As String
            Dim pics As String()

            If Not pPicture.FileName.Contains(".") Then
                Exit Function
            Else
                ' Both all-lower and all-upper forms are listed because the Contains check below
                ' is case-sensitive. A mixed-case extension such as ".Png" matches neither and
                ' falls through to the placeholder.
                pics = New String() {".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".psd", ".PNG", ".JPG", ".JPEG", ".BMP", ".GIF", ".TIF", ".TIFF", ".PSD"}
                sfileExt = pPicture.FileName
                _FileInfo = New System.IO.FileInfo(pPicture.FileName)
                sfileExt = _FileInfo.Extension
                If Not pics.Contains(sfileExt) Then Exit Function
                sFilePath = HttpContext.Current.Server.MapPath(pFolderPath & pID & sfileExt)
                ' Any earlier file with the same pID and extension is removed so SaveAs writes a
                ' fresh copy. A file for the same pID with a different extension is left in place.
                If File.Exists(sFilePath) Then File.Delete(sFilePath)
                pPicture.SaveAs(HttpContext.Current.Server.MapPath(pFolderPath & pID & sfileExt))
                gp_AddPicture = pFolderPath & pID & sfileExt
            End If
        Catch ex As Exception
            Return "~/images/empty.PNG"
        End Try
    End Function


    ''' <summary>
    ''' Deletes the file behind an Image control's ImageUrl and then blanks the URL. Any exception
    ''' is swallowed, and if it happens before the URL is cleared the control keeps pointing at the
    ''' old file.
    ''' </summary>
    Sub gp_DeletePicture(ByRef pPicture As Image)
        Try
            ' MapPath turns the control's virtual ImageUrl, such as one returned by gp_AddPicture,
            ' into a physical path on the server.
            Dim objFile As New IO.FileInfo(HttpContext.Current.Server.MapPath(pPicture.ImageUrl))
            If objFile.Exists Then
                objFile.Delete()
            End If
            pPicture.ImageUrl = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stages the upload in the temp folder and shrinks it to fit the limits set for pField. It
    ''' then writes it out as pField.bmp, copies that into ~/AOPhotos/Logos/, and stores both the
    ''' bitmap bytes and the logo path on the session's ol_client row. It returns Nothing on success
    ''' or when there is nothing to save, and a user-facing message on failure.
    ''' </summary>
    Function fp_AddLogo(ByVal pField As String, ByRef myFile As System.Web.UI.HtmlControls.HtmlInputFile, ByRef imgLogo As System.Web.UI.WebControls.Image) As String
        Dim iWidth As Integer
        Dim iHeight As Integer
        ' Only these five pField values set limits. Any other value leaves both at 0, which makes
        ' the resize below collapse the image to 1x1.
        If pField = "home_logo" Then
            iWidth = 280
            iHeight = 310
        ElseIf pField = "report_header" Or pField = "invoice_header" Then
            iWidth = 144
            iHeight = 723
        ElseIf pField = "report_footer" Or pField = "invoice_footer" Then
            iWidth = 80
            iHeight = 723
        End If

        Dim sDestination As String = ""
        Dim sFileName As String = ""
        If myFile.PostedFile Is Nothing Then
            Exit Function
        Else
            Dim file As HttpPostedFile = myFile.PostedFile
            ' An empty file name means nothing was posted. sDestination stays "", so the check
            ' after this block exits with Nothing.
            If Not (file.FileName = "") Then
                Dim x As Integer
                ' The temp folder path is forced to end in a separator so the base file name can
                ' be appended directly.
                Dim sName As String = System.IO.Path.GetTempPath()
                If Not sName.EndsWith(System.IO.Path.DirectorySeparatorChar) Then sName = sName & System.IO.Path.DirectorySeparatorChar
                Dim sBaseFileName As String = System.IO.Path.GetFileName(file.FileName),
                    sfileExtension As String,
                    strSaveLocAndName As String = sName & sBaseFileName,
                    sFileNameOnly As String

                sfileExtension = System.IO.Path.GetExtension(sBaseFileName)
                If sfileExtension = "" Then
                    Return "This file does not have a program associated with it and therefore cannot be attached."
                End If
                sFileNameOnly = System.IO.Path.GetFileNameWithoutExtension(sBaseFileName)
                ' Avoids clobbering an existing temp file by appending a counter to the bare name.
                ' If "logo.png" exists it tries "logo1.png", then "logo2.png", and so on until a
                ' free name is found.
                While System.IO.File.Exists(strSaveLocAndName)
                    sFileName = sFileNameOnly
                    sfileExtension = System.IO.Path.GetExtension(sBaseFileName)
                    x = x + 1
                    sFileName = sFileName & x
                    sBaseFileName = sFileName & sfileExtension
                    strSaveLocAndName = sName & sBaseFileName
                End While
                Try
                    file.SaveAs(strSaveLocAndName)
                    sDestination = strSaveLocAndName
                Catch exp As Exception
                    Return "Selected file does not have proper permissions or file has been removed."
                End Try
            End If
        End If
        ' Reached with an empty destination only when the posted file had no name.
        If sDestination = "" Then Exit Function

        Dim cmdDB As SqlClient.SqlDataAdapter = Nothing
        Dim dtTable As DataTable = Nothing
        Dim dtCmdBld As SqlClient.SqlCommandBuilder = Nothing
        Dim drRow As DataRow = Nothing
        Dim imgStream As System.Drawing.Image = Nothing
        ' The original temp path is kept because sDestination is rewritten to the .bmp name later,
        ' and the Finally block must delete both files.
        Dim sTempUpload As String = sDestination

        Try
            ' Mid is 1-based, so LastIndexOf (0-based) plus 2 starts just after the dot. For
            ' example, "C:\Temp\a.png" yields "png".
            Dim sExtension As String = Mid(sDestination, sDestination.LastIndexOf(".") + 2)
            ' GDI+ raises OutOfMemoryException when the file is not a readable image, which the
            ' outer Catch turns into the picture-format message.
            imgStream = System.Drawing.Image.FromFile(sDestination)
            Dim tempHgt As Integer = imgStream.Height
            Dim tempWdt As Integer = imgStream.Width
            Dim usrDocWidth As Integer = 0
            Dim usrDocHeight As Integer = 0

            Dim bUpdateImage As Boolean = False
            ' The rendered width is capped at iHeight and the height at iWidth, each step keeping
            ' the aspect ratio. For report_header, a 1446x500 image becomes 723x250, and then,
            ' because 250 exceeds 144, it becomes 416x144 (723*0.576, rounded on assignment to
            ' Integer).
            usrDocWidth = imgStream.Width
            usrDocHeight = imgStream.Height
            'assign width

            If usrDocWidth > iHeight Then
                Dim ratio As Double = (iHeight / usrDocWidth) * 100
                usrDocHeight = (usrDocHeight * (ratio / 100))
                usrDocHeight = usrDocHeight
                usrDocWidth = iHeight
                bUpdateImage = True
            End If

            ' This second check runs on the height already reduced by the width check, so the two
            ' scalings compound.
            If usrDocHeight > iWidth Then
                Dim ratio As Double = (iWidth / usrDocHeight) * 100
                usrDocWidth = (usrDocWidth * (ratio / 100))
                usrDocWidth = usrDocWidth
                usrDocHeight = iWidth
                bUpdateImage = True
            End If

            ' The original image is disposed as soon as the shrunk copy replaces it. Math.Max(1,
            ' …) keeps both dimensions at least one pixel for Bitmap.
            If bUpdateImage Then
                Dim imgShrunk As System.Drawing.Image = ff_ShrinkLogoImage(imgStream, Math.Max(1, usrDocWidth), Math.Max(1, usrDocHeight), CInt(imgStream.HorizontalResolution), CInt(imgStream.VerticalResolution))
                imgStream.Dispose()
                imgStream = imgShrunk
            End If

            Dim ms As New System.IO.MemoryStream()
            ' The control is pointed at a display page keyed by pField rather than at a file, so
            ' it shows whatever bytes end up stored in the database column.
            imgLogo.ImageUrl = "~/Preference/frmDisplayImage.aspx?pField=" & pField
            ' The temp copy is renamed to pField plus ".bmp", so a home_logo upload becomes
            ' "home_logo.bmp" in the temp folder regardless of the original format.
            sDestination = sDestination.Replace(System.IO.Path.GetFileName(sDestination), pField & ".bmp")

            If Not (System.IO.Directory.Exists(HttpContext.Current.Server.MapPath("~/AOPhotos/Logos/"))) Then
                System.IO.Directory.CreateDirectory(HttpContext.Current.Server.MapPath("~/AOPhotos/Logos/"))
            End If
            Dim sLogoSavePath As String = HttpContext.Current.Server.MapPath("~/AOPhotos/Logos/")
            ' Any existing bitmap and logo copy are deleted first so Save and File.Copy do not
            ' fail on an existing file. Errors are rethrown to the outer handler.
            Try
                If System.IO.File.Exists(sDestination) Then
                    System.IO.File.Delete(sDestination)
                End If
                imgStream.Save(sDestination, System.Drawing.Imaging.ImageFormat.Bmp)

                If System.IO.File.Exists(sLogoSavePath & System.IO.Path.GetFileName(sDestination)) Then
                    System.IO.File.Delete(sLogoSavePath & System.IO.Path.GetFileName(sDestination))
                End If
                System.IO.File.Copy(sDestination, System.IO.Path.Combine(sLogoSavePath, System.IO.Path.GetFileName(sDestination)))
                sLogoSavePath = sLogoSavePath & System.IO.Path.GetFileName(sDestination)
            Catch exc As Exception
                Throw
            End Try

            ' The bytes are read from the saved BMP, so the database column holds the resized
            ' bitmap, not the original upload.
            Dim bytes As Byte() = System.IO.File.ReadAllBytes(sDestination)
            Try
                ' The table and column names are built from pField, so pField must name a real
                ' column on ol_client that also has a matching "_Path" column. The
                ' SqlCommandBuilder needs the id column in the select to generate the UPDATE.
                cmdDB = New SqlClient.SqlDataAdapter("SELECT id, " & pField & ", " & pField & "_Path FROM ol_client WHERE ol_client_id =" & HttpContext.Current.Session("gs_ol_client") & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                dtTable = New DataTable
                dtCmdBld = New SqlClient.SqlCommandBuilder(cmdDB)
                cmdDB.Fill(dtTable)

                ' If the session's client has no row, Rows(0) throws and the inner Catch returns
                ' "The logo could not be saved."
                drRow = dtTable.Rows(0)

                With drRow
                    .BeginEdit()
                    drRow.Item(pField) = bytes
                    drRow.Item(pField & "_Path") = sLogoSavePath
                    .EndEdit()
                End With
                cmdDB.Update(dtTable)
            Catch exp As Exception
                Return "The logo could not be saved."
            End Try
        Catch ex As Exception
            ' Format problems from Image.FromFile surface as OutOfMemoryException or
            ' BadImageFormatException. Every other failure reports a permissions or missing-file
            ' message.
            If ex.GetType() Is (New BadImageFormatException()).GetType() OrElse ex.GetType() Is (New OutOfMemoryException()).GetType() Then
                Return "Please select a correct picture format."
            End If
            Return "Selected file does not have proper permissions or file has been removed."
        Finally
            If Not cmdDB Is Nothing Then cmdDB.Dispose()
            cmdDB = Nothing
            dtTable = Nothing
            If Not dtCmdBld Is Nothing Then dtCmdBld.Dispose()
            dtCmdBld = Nothing
            drRow = Nothing
            If Not imgStream Is Nothing Then imgStream.Dispose()
            imgStream = Nothing
            ' Both the original upload and the temp BMP are removed whether saving worked or not.
            ' Only the copy in ~/AOPhotos/Logos/ remains.
            Try
                If System.IO.File.Exists(sTempUpload) Then System.IO.File.Delete(sTempUpload)
                If System.IO.File.Exists(sDestination) Then System.IO.File.Delete(sDestination)
            Catch exDel As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns a new 24-bit bitmap of the requested size with the whole source image scaled into
    ''' it. The caller owns and must dispose the result. The source image is left open.
    ''' </summary>
    Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer, ByVal pHRes As Integer, ByVal pVRes As Integer) As System.Drawing.Image
        Dim drawBmpImage As System.Drawing.Bitmap
        Dim drawObjPic As System.Drawing.Graphics
        Dim drawSectionHeight As Integer, drawSectionWidth As Integer
        Dim drawOrgHeight As Integer, drawOrgWidth As Integer
        Dim drawSrcLeft As Integer, drawSrcTop As Integer
        Dim drawDestLeft As Integer = 0, drawDestTop As Integer = 0

        drawOrgHeight = pImgSource.Height
        drawOrgWidth = pImgSource.Width
        drawSrcLeft = 0
        drawSrcTop = 0
        drawSectionWidth = pImgWidth
        drawSectionHeight = pImgHeight
        ' Using Format24bppRgb drops any alpha channel, and the source's DPI is copied so the
        ' printed size stays consistent.
        drawBmpImage = New System.Drawing.Bitmap(pImgWidth, pImgHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        drawBmpImage.SetResolution(pHRes, pVRes)
        drawObjPic = System.Drawing.Graphics.FromImage(drawBmpImage)
        ' Clearing to white first means transparent areas of the source come out white rather than
        ' black.
        drawObjPic.Clear(System.Drawing.Color.White)
        drawObjPic.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        ' The first rectangle is the destination, covering the full new bitmap, and the second is
        ' the source, covering the full original. The whole picture is therefore resampled with
        ' bicubic interpolation rather than cropped.
        drawObjPic.DrawImage(pImgSource, New System.Drawing.Rectangle(drawSrcLeft, drawSrcTop, drawSectionWidth, drawSectionHeight), New System.Drawing.Rectangle(drawDestLeft, drawDestTop, drawOrgWidth, drawOrgHeight), System.Drawing.GraphicsUnit.Pixel)
        drawObjPic.Dispose()
        ff_ShrinkLogoImage = drawBmpImage
    End Function
    ''' <summary>
    ''' Clears the pField image column on the session's client row and blanks the preview control.
    ''' The matching "_Path" column written by fp_AddLogo is left unchanged.
    ''' </summary>
    Sub fp_RemoveLogo(ByVal pField As String, ByRef imgLogo As System.Web.UI.WebControls.Image)

        Dim cmdDB As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter("SELECT id," & pField & " FROM ol_client WHERE ol_client_id =" & HttpContext.Current.Session("gs_ol_client") & ";", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        Dim dtTable As DataTable = New DataTable
        Dim dtCmdBld As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(cmdDB)
        cmdDB.Fill(dtTable)

        Dim drRow As DataRow = Nothing
        ' With no existing row, a new row is built but never added to dtTable, so Update has no
        ' change to send in that case.
        If dtTable.Rows.Count < 1 Then
            drRow = dtTable.NewRow
        Else
            drRow = dtTable.Rows(0)
        End If

        Try
            With drRow
                .BeginEdit()
                drRow.Item(pField) = DBNull.Value
                .EndEdit()
            End With
            cmdDB.Update(dtTable)
            imgLogo.ImageUrl = ""
        Catch ex As Exception
            'Do nothing.
        Finally
            ' The URL is blanked in Finally as well, so the preview is cleared even if the update
            ' failed silently.
            imgLogo.ImageUrl = ""
            cmdDB.Dispose()
            cmdDB = Nothing
            dtTable = Nothing
            dtCmdBld.Dispose()
            dtCmdBld = Nothing
            drRow = Nothing
        End Try
    End Sub
    ' bring more column for to using condition
    Sub gpAddIn_sync_deleted_items(ByVal pID As String, Optional ByVal pIsRecurrence As Boolean = False, Optional ByVal pExcludeEID As String = "", Optional ByVal isoutlookItem As Boolean = False, Optional ByVal ismasterRecord As Boolean = False)
        ' Records deletion markers in sync_deleted_items for events the current user has synced.
        ' Each marker carries the Outlook, Apple and Entourage sync ids taken from
        ' user_sync_event, so other clients can remove their copies.
        Dim drFound() As DataRow
        Dim dtDeletedEvent As DataTable
        Dim dtSyncEvent As DataTable
        Dim cmdCommand As SqlClient.SqlCommandBuilder
        Dim daDeletedEvent As SqlClient.SqlDataAdapter
        Dim dtDel As DataTable
        Dim drDel As DataRow
        Dim sSQL As String
        If Not ismasterRecord Then
            sSQL = "SELECT event_id, [sync_id_outlook], [sync_id_apple] ,[sync_id_entourage] FROM [user_sync_event] WHERE [user_id] = '" + HttpContext.Current.Session("gs_user_id").ToString() + "' "
            ' For a single event only its own sync row is fetched. For a recurrence, every sync
            ' row of the user is loaded and matched per event below.
            If Not pIsRecurrence Then sSQL = sSQL & " AND event_id = " & pID & ""
            If isoutlookItem Then sSQL = sSQL + " And sync_id_outlook is not null "

            dtSyncEvent = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)


            ' Picks the events being deleted: either the single pID, or every occurrence whose
            ' event_recurrence_id equals pID, optionally excluding one event id.
            sSQL = "SELECT event_id from event where"
            If Not pIsRecurrence Then
                sSQL = sSQL & " event_id = " & pID & ";"
            Else
                If Not pExcludeEID = "" Then
                    sSQL = sSQL & " event_id <> " & pExcludeEID & " AND "
                End If
                sSQL = sSQL & " event_recurrence_id = '" & pID & "';"
            End If
        Else

        End If

        dtDeletedEvent = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' The always-false filter returns no rows but gives the empty table the real column
        ' schema. The SqlCommandBuilder needs that schema to generate the INSERT used by Update.
        sSQL = "SELECT * FROM sync_deleted_items WHERE 1 = 2;"
        daDeletedEvent = New SqlClient.SqlDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        dtDel = New DataTable()
        daDeletedEvent.Fill(dtDel)
        cmdCommand = New SqlClient.SqlCommandBuilder(daDeletedEvent)

        If Not dtDeletedEvent Is Nothing AndAlso dtDeletedEvent.Rows.Count > 0 Then
            For Each drIN As DataRow In dtDeletedEvent.Rows
                ' Only events with a sync record for this user get a marker. When several sync
                ' rows match, the first one supplies the ids.
                drFound = dtSyncEvent.Select("event_id =" & drIN("event_id"))
                If Not drFound Is Nothing AndAlso drFound.Length > 0 Then

                    drDel = dtDel.NewRow()
                    drDel("sync_deleted_item_id") = Guid.NewGuid()
                    drDel("ol_client_id") = HttpContext.Current.Session("gs_ol_client")
                    drDel("item_type") = "Event"
                    drDel("path") = ""
                    drDel("sync_id_outlook") = drFound(0)("sync_id_outlook")
                    drDel("sync_id_entourage") = drFound(0)("sync_id_entourage")
                    drDel("sync_id_apple") = drFound(0)("sync_id_apple")
                    drDel("event_id") = drIN("event_id")
                    ' The date and time of deletion are stored in separate columns: the date part
                    ' of Now, and the time as a short string.
                    drDel("delete_date") = Now.Date
                    drDel("delete_time") = Now.ToShortTimeString
                    drDel("user_id") = HttpContext.Current.Session("gs_user_id").ToString()

                    dtDel.Rows.Add(drDel)
                End If
            Next

        End If

        ' Update inserts every row added above in one call. An empty table sends nothing.
        daDeletedEvent.Update(dtDel)
    End Sub
    ''' <summary>
    ''' Restores the user grid's selected row across postbacks using the index and user id kept in
    ''' session, and then writes the final choice back to session.
    ''' </summary>
    Sub gp_gridUserRefresh(ByRef gridUser As DataGrid)
        '-- Refresh grid USER NAME
        Dim iCurrentIndex As Integer = -1, iUserIndex As Integer = -1, iFoundIDX As Integer = -1, iSelectedIdx As Integer = -1
        ' The saved index is reused only while it is in range and the first cell of that row still
        ' holds the saved user id. If rows shifted after rebinding, it falls through to a search
        ' by id.
        If HttpContext.Current.Session("gridUser_SelectedIndex") > -1 AndAlso gridUser.Items.Count > HttpContext.Current.Session("gridUser_SelectedIndex") AndAlso HttpContext.Current.Session("gridUser_SelectedUserID").ToString() = gridUser.Items(HttpContext.Current.Session("gridUser_SelectedIndex")).Cells(0).Text Then
            iSelectedIdx = HttpContext.Current.Session("gridUser_SelectedIndex")
        Else

            iCurrentIndex = -1
            iUserIndex = -1
            ' The search stops as soon as the saved user is found. Reaching the logged-in user's
            ' row first only records it as a fallback and keeps looking.
            For iFoundIDX = 0 To gridUser.Items.Count - 1
                If gridUser.Items(iFoundIDX).Cells(0).Text = HttpContext.Current.Session("gridUser_SelectedUserID").ToString() Then
                    iUserIndex = gridUser.Items(iFoundIDX).ItemIndex
                    Exit For
                ElseIf gridUser.Items(iFoundIDX).Cells(0).Text = HttpContext.Current.Session("gs_user_id").ToString() Then
                    iCurrentIndex = gridUser.Items(iFoundIDX).ItemIndex
                    If iUserIndex > -1 Then Exit For
                End If
            Next iFoundIDX

            If iUserIndex > -1 Then
                iSelectedIdx = iUserIndex
            ElseIf iCurrentIndex > -1 Then
                iSelectedIdx = iCurrentIndex
            End If
        End If

        ' An empty grid leaves both session values as they were. Otherwise selection falls back to
        ' the first row when neither user was found.
        If gridUser.Items.Count = 0 Then Exit Sub
        If iSelectedIdx = -1 Then iSelectedIdx = 0
        gridUser.SelectedIndex = iSelectedIdx
        HttpContext.Current.Session("gridUser_SelectedIndex") = gridUser.Items(iSelectedIdx).ItemIndex
        HttpContext.Current.Session("gridUser_SelectedUserID") = gridUser.Items(iSelectedIdx).Cells(0).Text
    End Sub
    ''' <summary>
    ''' Saves an uploaded file under pFolderPath without overwriting anything and reports the
    ''' outcome through pReturnMsg. It returns True only when the file was written.
    ''' </summary>
    Function gp_AddFile(ByRef pFile As System.Web.UI.WebControls.FileUpload, Optional ByVal pExt As String = "", Optional ByVal pFolderPath As String = "~\Reports\Custom", Optional ByRef pReturnMsg As String = "") As Boolean
        Try
            If Not pFolderPath.EndsWith("\") Then
                pFolderPath = pFolderPath & "\"
            End If
            ' A virtual path for MapPath takes "/" (Mono refuses "\" in one).
            If HttpContext.Current.Session("Mode") <> "HOST" Then pFolderPath = pFolderPath.Replace("\", "/")
            ' In HOST mode pFolderPath is used as a physical folder as given. In every other mode
            ' it is treated as a virtual path and mapped through Server.MapPath.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                If Not Directory.Exists(pFolderPath) Then
                    Directory.CreateDirectory(pFolderPath)
                End If
            Else
                If Not Directory.Exists(HttpContext.Current.Server.MapPath(pFolderPath)) Then
                    Directory.CreateDirectory(HttpContext.Current.Server.MapPath(pFolderPath))
                End If
            End If

            Dim sFilePath As String
            If Not pFile.FileName.Contains(".") Then
                pReturnMsg = "Please select a file of type " & pExt & ""
                Return False
            End If
            Dim _FileInfo As System.IO.FileInfo = New System.IO.FileInfo(pFile.FileName)
            Dim sfileExt As String = _FileInfo.Extension
            ' pExt must end with the upload's extension, and the comparison is case-sensitive.
            ' With pExt ".rpc", "Bill.rpc" passes and "Bill.RPC" is rejected. An empty pExt
            ' accepts any extension.
            If Not pExt = "" AndAlso Not pExt.EndsWith(sfileExt) Then
                pReturnMsg = "Please select a file of type " & pExt & ""
                Return False
            End If
            ' Dropping the last four characters removes ".rpc", so "Invoice Type A.rpc" is
            ' compared as "invoice type a" and refused as a reserved name.
            If pExt = ".rpc" Then
                Dim sFileName As String = pFile.FileName.Substring(0, pFile.FileName.Length - 4)
                If sFileName.ToLower = "invoice type a" Or sFileName.ToLower = "invoice type b" Then
                    pReturnMsg = sFileName & " is a reserved name, please choose some other name."
                    Return False
                End If
            End If
            ' The limit applies to the whole file name, extension included.
            If pFile.FileName.Length > 50 Then
                pReturnMsg = "File name is too big, please rename it or use another file."
                Return False
            End If
            If HttpContext.Current.Session("Mode") = "HOST" Then
                sFilePath = pFolderPath & pFile.FileName
            Else
                sFilePath = HttpContext.Current.Server.MapPath(pFolderPath & pFile.FileName)
            End If

            ' An existing file with the same name is never replaced. The user must rename the
            ' upload.
            If File.Exists(sFilePath) Then
                pReturnMsg = "File with such name already exists in folder."
                Return False
            End If
            If HttpContext.Current.Session("Mode") = "HOST" Then
                pFile.SaveAs(pFolderPath & pFile.FileName)
            Else
                pFile.SaveAs(HttpContext.Current.Server.MapPath(pFolderPath & pFile.FileName))
            End If
            pReturnMsg = "File saved in Custom folder."
            Return True

        Catch ex As Exception
            ' Any I/O or permission error is reported through the exception's own message rather
            ' than a fixed text.
            pReturnMsg = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the file at a physical path after calling gp_ApplyFolderFilePermission on it.
    ''' Failures are swallowed, so callers get no sign whether the file was removed.
    ''' </summary>
    Sub gp_DeleteFile(ByVal pPath As String)
        Try
            Dim objFile As New IO.FileInfo(pPath)
            gp_ApplyFolderFilePermission(pPath)
            If objFile.Exists Then objFile.Delete()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' pDDTemplate is late-bound. Whatever is passed in must expose DataSource, DataValueField,
    ''' DataTextField and DataBind, or the call fails at run time.
    ''' </summary>
    Sub gp_FillTemplateDD(ByRef pDDTemplate As Object)
        Dim sSQL As String
        Dim dt As DataTable
        ' Lists only the session client's templates whose is_invoice is 1 or 2. A NULL
        ' is_system_folder counts as 0, so those rows are kept and only rows flagged 1 are
        ' dropped.
        sSQL = "SELECT file_title, [file_name], pref_document_template_id FROM pref_document_template WHERE ol_client_id = " & HttpContext.Current.Session("gs_ol_client") & " AND (is_invoice = 1 OR is_invoice = 2)" & " AND ISNULL([is_system_folder],0) <> 1"
        dt = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)
        ' Each item shows file_title and carries pref_document_template_id as its value.
        pDDTemplate.DataSource = dt
        pDDTemplate.DataValueField = "pref_document_template_id"
        pDDTemplate.DataTextField = "file_title"
        pDDTemplate.DataBind()
    End Sub
End Module
