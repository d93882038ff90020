' Helpers for an HTTP handler that shares session state: they reset sync error state, check and
' delete tasks of a task type, store an uploaded email attachment on disk and write a per-user
' JNLP launch file. They share the session entries "cnGlobal" (a SqlConnection), "HasErrors" and
' "gs_user_id", and read paths under ~/Sync. Saving an attachment runs in a fixed order: read the
' stream, pick a project or contact folder from the database, build the folder from the
' preferences root and the record's filepath, then write the file. Two plain data types at the end
' carry tax preference and bill rate values.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Text
Imports System.IO
Imports System.Linq
Imports System.Web
#End Region
Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region "        System Error"
    ''' <summary>
    ''' Removes ~/Sync/ErrorLog.txt, clears Session("HasErrors") and empties and removes
    ''' ~/Sync/Landings; every exception is swallowed, so a failure part way leaves the rest of the
    ''' cleanup undone.
    ''' </summary>
    Private Function fp_SetErrorSystem()
        Try
            Dim eFile As New System.IO.FileInfo(System.Web.HttpContext.Current.Server.MapPath("~/Sync/ErrorLog.txt"))
            If eFile.Exists Then
                eFile.Delete()
            End If
            ' The flag is reset before the Landings folder is touched, so it stays False even if a
            ' later delete throws.
            System.Web.HttpContext.Current.Session("HasErrors") = False
            Dim dirLandings As String = System.Web.HttpContext.Current.Server.MapPath("~/Sync/Landings")
            If System.IO.Directory.Exists(dirLandings) Then
                ' Only top-level files are deleted; Directory.Delete without the recursive flag
                ' throws on a folder that still holds a subfolder, and the catch absorbs that.
                Dim filesToDelete As String() = System.IO.Directory.GetFiles(dirLandings)
                Dim flToDel As String
                For Each flToDel In filesToDelete
                    System.IO.File.Delete(flToDel)
                Next
                System.IO.Directory.Delete(dirLandings)
            End If
        Catch ex As Exception

        End Try

    End Function
#End Region
#Region " Pref & Admin Task types"
    ''' <summary>
    ''' A task type is in use when any time_expense row points at a task of that type; an exception
    ''' returns True, the same answer as in use.
    ''' </summary>
    Private Function ff_TaskInUse(ByVal pTaskTypeId As String) As Boolean
        Dim sQry As String
        Dim sCount As String
        Try
            sQry = "SELECT COUNT(project_task_id) FROM project_task PT INNER JOIN time_expense TE ON PT.project_task_id = TE.task_id "
            sQry += "WHERE PT.project_task_type_id = '" & Replace(pTaskTypeId, "'", "''") & "'"
            sCount = mdlData.gf_ExecuteQueryScalar(sQry, System.Web.HttpContext.Current.Session("cnGlobal"))
            ' An empty scalar result and "0" both mean no time entries reference the type.
            If sCount = "" Or sCount = "0" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Deletes every task of the type, removing each task's contact and user links before the task
    ''' row; no matching tasks returns True, and an exception returns False after any tasks already
    ''' processed have been deleted.
    ''' </summary>
    Public Function ff_DeleteTasksOfType(ByVal pTaskTypeId As String) As Boolean
        Dim sQry As String
        Dim dtTasks As New Data.DataTable
        Dim objTask As New project_task
        Dim objTaskCont As New project_task_contact
        Dim objTaskUser As New project_task_user
        sQry = "SELECT project_task_id FROM project_task WHERE project_task_type_id = '" & Replace(pTaskTypeId, "'", "''") & "'"
        Try
            dtTasks = mdlData.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sQry)
            If dtTasks Is Nothing OrElse dtTasks.Rows.Count = 0 Then Return True
            For Each dr As Data.DataRow In dtTasks.Rows
                objTaskCont.DeletePTCUsingTask(dr.Item("project_task_id").ToString)
                objTaskUser.DeletePTUUsingTask(dr.Item("project_task_id").ToString)
                objTask.Delete_project_task(dr.Item("project_task_id"))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region
    ''' <summary>
    ''' pFileNamePath is expected as "EmailID_&lt;email id&gt;^&lt;original file name&gt;"; index 0
    ''' after the split on "^" is the email id and index 1 is the file name. Returns False when no
    ''' project or contact is linked or the target escapes its folder.
    ''' </summary>
    Private Function fp_SaveUploadedEmailAttachment(ByRef pInputStr As Stream, ByVal pFileNamePath As String) As Boolean
        Try
            Dim wr As FileStream
            ' The whole stream is read into one buffer sized to its length; a zero-length stream
            ' skips all lookups and writing yet still returns True.
            Dim fileLength As Long = pInputStr.Length
            If (fileLength > 0) Then
                Dim fileData(fileLength - 1) As Byte
                pInputStr.Read(fileData, 0, fileLength)
                pInputStr.Close()

                ' Create a FileStream object to write a file with it.
                Dim fullstoragePath As String
                Dim fName As String
                ' The untouched original is kept here because the final file name is taken from it
                ' with its case intact.
                Dim storagePath As String = pFileNamePath

                ' Upper-casing the whole string lets the prefix be removed case-insensitively and
                ' matches the UPPER(FILENAME_ORIGINAL) comparison in the queries.
                pFileNamePath = pFileNamePath.ToUpper().Replace("EmailID_".ToUpper(), "").Trim()
                Dim fileStoragePath As String = ""
                fName = "Project Docs"
                Dim CmdEx As String = "SELECT P.FOLDER FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID INNER JOIN DOCUMENT_PROJECT DP ON DP.DOCUMENT_ID=E.DOCUMENT_ID INNER JOIN PROJECT P ON P.PROJECT_ID =DP.PROJECT_ID " _
                                 & " WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" & pFileNamePath.Split("^")(1).ToUpper.Replace("'", "''") & "' AND E.EMAIL_ID  ='" & pFileNamePath.Split("^")(0).ToUpper.Replace("'", "''") & "'"
                Dim projFolder As String
                projFolder = gf_ExecuteQueryScalar(CmdEx, New SqlConnection(New SQLNative().ConnectionString))

                Dim projFolderName As String = String.Empty
                Dim isContact As Boolean = False
                Dim ds As Data.DataTable = Nothing
                ' A non-empty project folder sends the file to Project Docs; otherwise the email's
                ' contact links are used, sorted so a default contact (IS_DEFAULT_CONTACT = 1)
                ' comes first.
                If projFolder IsNot DBNull.Value AndAlso projFolder IsNot Nothing AndAlso Not String.IsNullOrEmpty(projFolder) Then
                    projFolderName = projFolder
                    fName = "Project Docs"
                Else
                    CmdEx = "SELECT DP.CONTACT_ID,DP.IS_DEFAULT_CONTACT FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID INNER JOIN DOCUMENT_CONTACT DP ON DP.DOCUMENT_ID=E.DOCUMENT_ID " _
                              & " WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" & pFileNamePath.Split("^")(1).ToUpper.Replace("'", "''") & "' AND E.EMAIL_ID  ='" & pFileNamePath.Split("^")(0).Replace("'", "''") & "' order by DP.IS_DEFAULT_CONTACT desc "
                    ds = TypeHelper.gf_GetDataTable(CmdEx)
                    ' With neither a project folder nor a linked contact there is nowhere to store
                    ' the file.
                    If ds Is Nothing OrElse ds.Rows.Count = 0 Then
                        Return False
                    Else
                        isContact = True
                        fName = "Contact Docs"
                    End If

                End If

                CmdEx = "SELECT doc_link_path_win, doc_storage_path_mac, doc_link_path_win, doc_link_path_mac,project_folder_prefix FROM [preferences] ;"
                Dim dt As Data.DataTable = TypeHelper.gf_GetDataTable(CmdEx)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' The root is the first preferences row's doc_link_path_win with backslashes
                    ' turned into slashes and one trailing slash dropped; with no row the root
                    ' stays empty.
                    fileStoragePath = dt.Rows(0).Item("doc_link_path_win").ToString.Replace("\", "/")
                    fileStoragePath = If(fileStoragePath.EndsWith("/"), fileStoragePath.Substring(0, fileStoragePath.Length - 1), fileStoragePath)
                    fileStoragePath = If(fileStoragePath.EndsWith("\"), fileStoragePath.Substring(0, fileStoragePath.Length - 1), fileStoragePath)
                End If
                ' Contact paths keep the "[DocTypeNO]" placeholder until a contact id is chosen.
                ' Example: root "D:/Docs" and project folder "P1" give "D:/Docs/Storage/Project
                ' Docs/P1".
                If isContact Then
                    fullstoragePath = fileStoragePath + "/Storage/" + fName + "/" + "[DocTypeNO]"
                Else
                    fullstoragePath = fileStoragePath + "/Storage/" + fName + "/" + projFolderName
                End If
                ' The attachment record supplies "filepath", a subfolder appended under the
                ' storage folder.
                CmdEx = "SELECT * FROM EMAIL_ATTACHMENT EA INNER JOIN EMAIL E ON E.EMAIL_ID=EA.EMAIL_ID " _
              & " WHERE UPPER(EA.FILENAME_ORIGINAL)  ='" & pFileNamePath.Split("^")(1).ToUpper.Replace("'", "''") & "' AND E.EMAIL_ID  ='" & pFileNamePath.Split("^")(0).Replace("'", "''") & "'"
                Dim dtRecord As Data.DataTable = TypeHelper.gf_GetDataTable(CmdEx)
                Dim dr As DataRow = Nothing
                If dtRecord IsNot Nothing AndAlso dtRecord.Rows.Count > 0 Then
                    dr = dtRecord(0)
                End If
                Dim filePath As String = String.Empty
                ' Continuing the example, this yields "D:\Docs\Storage\Project Docs\P1\", ready to
                ' have filepath appended.
                fullstoragePath = fullstoragePath.Replace("/", "\") & "\"
                If dr IsNot Nothing Then
                    filePath = dr("filepath") & ""
                    If Not String.IsNullOrEmpty(filePath) Then
                        filePath = filePath.Replace("/", "\")
                        If Not filePath.Trim().EndsWith("\") Then
                            filePath = filePath & "\"
                        End If

                        ' The placeholder is filled from the first row, which the sort makes the
                        ' default contact when one exists; later passes find no placeholder left,
                        ' and the loop stops at the default contact.
                        If isContact Then
                            For Each contdr As Object In ds.Rows
                                fullstoragePath = fullstoragePath.Replace("[DocTypeNO]", "C" & contdr("contact_id").ToString())
                                If contdr("IS_DEFAULT_CONTACT").ToString = "1" Then
                                    If Not Directory.Exists(fullstoragePath & filePath) Then
                                        Directory.CreateDirectory(fullstoragePath & filePath)
                                    End If
                                    Exit For
                                Else
                                    If Not Directory.Exists(fullstoragePath & filePath) Then
                                        Directory.CreateDirectory(fullstoragePath & filePath)
                                    End If
                                End If
                            Next
                        Else
                            If Not Directory.Exists(fullstoragePath & filePath) Then
                                Directory.CreateDirectory(fullstoragePath & filePath)
                            End If
                        End If

                    End If
                End If
                ' Fills the placeholder when the filepath branch did not run, using the first
                ' (default-first) contact row.
                If isContact Then
                    fullstoragePath = fullstoragePath.Replace("[DocTypeNO]", "C" & ds.Rows(0)("contact_id").ToString())
                End If
                Dim strPath As String = fullstoragePath
                ' Makes sure the target folder exists even when filepath is empty.
                If Not Directory.Exists(strPath & filePath) Then
                    Directory.CreateDirectory(strPath & filePath)
                End If
                ' The trailing separator stops a sibling folder that shares the prefix from
                ' passing the check, e.g. "D:\Docs\P1\" does not prefix "D:\Docs\P10\a.pdf".
                Dim targetDir As String = Path.GetFullPath(strPath & filePath).TrimEnd("\"c, Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                ' GetFullPath resolves any ".." segments in the file name, so a name that climbs
                ' out of targetDir fails the check below and nothing is written.
                Dim targetFile As String = Path.GetFullPath(strPath & filePath & "\" + storagePath.Split("^")(1))
                If Not targetFile.StartsWith(targetDir, StringComparison.OrdinalIgnoreCase) Then
                    Return False
                End If
                ' FileMode.Create replaces an existing file of the same name.
                wr = New FileStream(targetFile, FileMode.Create)
                wr.Write(fileData, 0, fileData.Length)
                wr.Close()
            End If
            Return True
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_SaveUploadedEmailAttachment", "", "", "")
        End Try
    End Function
    ''' <summary>
    ''' Writes a per-user JNLP file from the SyncHelperAppMaster.jnlp template, filling its argument
    ''' placeholders with the magic string, mode and base URL; errors are logged, not thrown.
    ''' </summary>
    Private Sub fp_GenerateJnlp(ByVal pMagicString As String, ByVal pMode As String, ByVal pBaseURL As String)
        Try
            ' The user id in the file name gives each user one launch file, which each new call
            ' replaces.
            Dim strJnlpScriptPath As String = System.Web.HttpContext.Current.Server.MapPath("~/Sync/JavaWebStart/Temp/SyncHelperApp_" & CStr(System.Web.HttpContext.Current.Session("gs_user_id")) & ".jnlp")
            ' Scheme, host and port plus the application path, so the template's codebase points
            ' at this site's JavaWebStart folder.
            Dim strUrl As String = System.Web.HttpContext.Current.Request.Url.GetLeftPart(System.UriPartial.Authority) & _
                                   System.Web.HttpContext.Current.Request.ApplicationPath & _
                                   "/Sync/JavaWebStart/"
            Dim jnlpScript As String = ""
            Dim strMagicString() As String
            Dim bytesMagicString() As Byte
            ' The magic string is a "~"-separated list; in QBSync mode each piece's text after the
            ' first "?" is the part inspected.
            strMagicString = pMagicString.Split("~")

            For Each em As String In strMagicString
                If pMode = "QBSync" Then
                    If em.Split("?").Length > 1 Then
                        em = em.Split("?")(1)
                    End If
                End If
                ' Only the first piece carrying the encrypted-connection prefix is rewritten: the
                ' prefix is removed, the rest decrypted, and the UTF-8 bytes of the result
                ' base64-encoded in place of that piece within the full string.
                If em.StartsWith("AO_ENCRYPTED_CONNECTION") Then
                    bytesMagicString = System.Text.Encoding.UTF8.GetBytes(DoDecryptSafeMode(em.Replace("AO_ENCRYPTED_CONNECTION_", "")))
                    pMagicString = pMagicString.Replace(em, Convert.ToBase64String(bytesMagicString))
                    Exit For
                End If
            Next

            If Not Directory.Exists(System.Web.HttpContext.Current.Server.MapPath("~/Sync/JavaWebStart/Temp")) Then
                Directory.CreateDirectory(System.Web.HttpContext.Current.Server.MapPath("~/Sync/JavaWebStart/Temp"))
            End If

            ' Without the master template no file is written and no error is logged.
            If System.IO.File.Exists(System.Web.HttpContext.Current.Server.MapPath("~/Sync/JavaWebStart/SyncHelperAppMaster.jnlp")) Then
                jnlpScript = System.IO.File.ReadAllText(System.Web.HttpContext.Current.Server.MapPath("~/Sync/JavaWebStart/SyncHelperAppMaster.jnlp"))
                jnlpScript = jnlpScript.Replace("SAMPLEARGUMENT1", pMagicString)
                jnlpScript = jnlpScript.Replace("SAMPLEARGUMENT2", pMode)
                jnlpScript = jnlpScript.Replace("SAMPLEARGUMENT3", pBaseURL)
                jnlpScript = jnlpScript.Replace("SAMPLEURL", strUrl)

                ' The old file is deleted first because AppendAllText would otherwise add to its
                ' contents.
                If System.IO.File.Exists(strJnlpScriptPath) Then
                    System.IO.File.Delete(strJnlpScriptPath)
                End If

                System.IO.File.AppendAllText(strJnlpScriptPath, jnlpScript)
            End If
        Catch ex As Exception
            Call fp_LogSyncError(ex, "fp_ModifyJnlp", "", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Tax preference values; the two rates are held as strings, paired with their labels and
    ''' checkbox states.
    ''' </summary>
    Public Structure stPrefTax
        Public Property taxLabel1 As String
        Public Property taxLabel2 As String
        Public Property chkPSTChecked As Boolean
        Public Property chkGSTChecked As Boolean
        Public Property taxRate1 As String
        Public Property taxRate2 As String
        Public Property isSlipSpecific As Boolean
    End Structure
    ''' <summary>
    ''' Bill rate row shape with rates and quantity held as strings and two boolean flags.
    ''' </summary>
    Public Class billrate
        Public Property billRate As String
        Public Property costrate As String
        Public Property role As String
        Public Property roleid As String
        Public Property ratetype As String
        Public Property quantity As String
        Public Property mark_up As Boolean
        Public Property emp_reinb As Boolean
    End Class
End Class
