Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Net.Mail
Imports System.Web.HttpServerUtility

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

#Region "Synchronization"

    ''' <summary>
    ''' Builds the sync payload for a single email that a mail client asked for. With an email id,
    ''' it first records a user_sync_email row for the session user. It then selects that email with
    ''' its dates shifted to client time, and fills Attachments_Original either from the client's
    ''' list or from email_attachment, copying each file into ~/Sync/Landings through
    ''' fp_AddToDownloadFolder. Next it derives a PATH from the linked project or default contact
    ''' and hands the table to fp_MakeMERFileString. Both routines here send failures to
    ''' fp_LogSyncError, and Session values gs_user_id, gs_ol_client and cnGlobal must be set first.
    ''' </summary>
    Private Function fp_FindEmailsToSync(ByRef pMacEmail_Client As String, ByRef pAttachments_Path As String, ByRef pLastSyncDate As String, Optional ByRef pEmailID As String = "", Optional ByRef pAttachmentList As String = "", Optional ByRef pTimeDiffInSeconds As Double = 0.0) As String

        Try
            ' Preset so that when the Catch below swallows an exception the caller gets an empty
            ' string rather than Nothing.
            fp_FindEmailsToSync = ""
            Dim iStr As String
            ' The insert has to come before the select because the main query inner-joins
            ' user_sync_email; without a row for this email the select would return nothing. Each
            ' call adds a new row with a fresh GUID, and Guid.Parse throws (and is logged) if the
            ' session user id is not a GUID.
            If pEmailID <> "" Then
                iStr = "INSERT INTO user_sync_email ([user_sync_email_id] ,[user_id]  ,[email_id] ,[ol_client_id] ,[sync_id_apple]  ) "
                iStr += "Values('" + Guid.NewGuid.ToString() + "','" + Guid.Parse(HttpContext.Current.Session("gs_user_id")).ToString + "','" + Replace(pEmailID, "'", "''") + "'," & CInt(HttpContext.Current.Session("gs_ol_client")) & ","
                iStr += "null );"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), iStr)
            End If

            'Here in this sub we are creating a datatable With emails, that will be downloaded On Client side
            Dim oDtResults As DataTable
            Dim iAttachmentList As String
            Dim iSQLSelect As String = "", iSQLJoin As String = ""
            iSQLSelect = ""
            iSQLSelect += "SELECT "
            ' DISTINCT collapses the copies that the one-to-many left joins to projects,
            ' attachments and sync options produce, since none of their columns are selected.
            iSQLSelect += "DISTINCT E.email_id     AS ID, "
            ' %SyncID% and %SyncIDName% are placeholders, swapped further down once the mail
            ' client is known; the column ends up aliased SyncID.
            iSQLSelect += "%SyncID%                AS '%SyncIDName%', "
            ' Falls back to create_date when modify_date is null. Either value is moved by
            ' pTimeDiffInSeconds through fp_MakeClientSpecficDateTime and formatted with style 101
            ' (mm/dd/yyyy).
            iSQLSelect += "CASE WHEN E.modify_date IS NULL THEN CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ",101) ELSE CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ",101) END AS Modify_Date,"
            ' Style 9 yields text shaped like 'mon dd yyyy hh:mi:ss:mmmAM'. Characters 13-20 hold
            ' the time with any leading space, and 25-26 hold the AM/PM marker, so a value ending
            ' ' 3:07:09:123PM' becomes '3:07:09 PM'.
            iSQLSelect += "CASE WHEN E.modify_date IS NULL THEN LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ", 9), 13, 8)) ELSE LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8)) END + ' ' + CASE WHEN E.modify_date IS NULL THEN substring(convert(varchar(30),  " & fp_MakeClientSpecficDateTime("E.create_date", pTimeDiffInSeconds) & ", 9), 25, 2) ELSE substring(convert(varchar(30),  " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2) END  AS Modify_Time,"
            ' PATH and Attachments_Original start empty and are filled in row 0 further down.
            iSQLSelect += "''	                AS PATH, "
            ' Replaced once the query is assembled with pAttachments_Path, quotes doubled, so
            ' every row carries the client's attachment folder.
            iSQLSelect += "'%APath%'               AS Attachments_Path, "
            iSQLSelect += "''	                AS Attachments_Original, "
            iSQLSelect += "NULL                    AS Attachments_Encoded, "
            iSQLSelect += "'IPM.Mail'       		AS Message_Class, "
            iSQLSelect += "NULL                    AS Attachments, "
            iSQLSelect += "E.email_bcc             AS Email_BCC, "
            iSQLSelect += "CONVERT(varchar(MAX),E.email_text_body)       AS Email_TextBody, "
            iSQLSelect += "E.category              AS Category, "
            iSQLSelect += "CONVERT(varchar(MAX),E.email_html_body)       AS Email_HTMLBody, "
            iSQLSelect += "E.email_from            AS Email_From, "
            iSQLSelect += "E.email_sent_on         AS Email_SentOn, "
            iSQLSelect += "E.email_subject         AS Email_Subject, "
            iSQLSelect += "E.email_to              AS Email_To, "
            iSQLSelect += "E.email_cc				AS Email_CC "
            iSQLSelect += "FROM "
            iSQLSelect += "[email] E "
            iSQLSelect += "INNER JOIN [document] D "
            iSQLSelect += "ON E.document_id = D.document_id "
            iSQLSelect += "INNER JOIN [user_sync_email] US "
            iSQLSelect += "ON E.email_id = US.email_id "
            iSQLSelect += "LEFT JOIN document_project DP "
            iSQLSelect += "ON D.document_id = DP.document_id "
            iSQLSelect += "LEFT JOIN [project] P "
            iSQLSelect += "ON DP.project_id = P.project_id "
            iSQLSelect += "LEFT JOIN email_attachment EA "
            iSQLSelect += "ON E.email_id = EA.email_id "
            iSQLSelect += "LEFT JOIN [user_sync_options] USO "
            iSQLSelect += "ON US.user_id = USO.user_id "
            iSQLSelect += "WHERE 1=1 "
            ' With no email id, the 1=2 clause makes the query match nothing, so the early return
            ' below fires and only the single-email path produces data.
            If pEmailID <> "" Then
            Else
                iSQLSelect += " AND 1=2 "
            End If
            If pEmailID <> "" Then
                iSQLSelect += " AND E.email_id = '" + Replace(pEmailID, "'", "''") + "' "
            Else
                ' This only checks that the supplied date parses; the comparison itself uses the
                ' stored last_sync_emails, and a null on either side lets the email through.
                If pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) = True Then
                    iSQLSelect += "AND ((E.modify_date > USO.last_sync_emails) OR (E.modify_date IS NULL OR USO.last_sync_emails IS NULL)) "
                End If
                iSQLSelect += " AND US.User_id='" & HttpContext.Current.Session("gs_user_id") & "' "
            End If
            ' Entourage clients read sync_id_entourage; any other value, including an empty one,
            ' reads sync_id_apple.
            If pMacEmail_Client = "Entourage" Then
                iSQLSelect = iSQLSelect.Replace("%SyncID%", "US.sync_id_entourage")
            Else
                iSQLSelect = iSQLSelect.Replace("%SyncID%", "US.sync_id_apple")
            End If
            iSQLSelect = iSQLSelect.Replace("%SyncIDName%", "SyncID")
            iSQLSelect = iSQLSelect.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))
            oDtResults = TypeHelper.gf_GetDataTable(iSQLSelect)
            ' Nothing or an empty table is still passed to fp_MakeMERFileString, so the caller
            ' receives its rendering of an empty result.
            If oDtResults Is Nothing OrElse oDtResults.Rows.Count = 0 Then
                Return fp_MakeMERFileString(oDtResults)
            End If
            '*********************************************************************************************
            'Finding attachment for email
            'If I have an attachment name list given from client side
            iAttachmentList = ""
            ' A client-supplied list is stored verbatim, and no files are copied to Landings in
            ' that case.
            If pAttachmentList <> "" Then
                oDtResults(0)("Attachments_Original") = pAttachmentList
            Else
                iSQLSelect = ""
                iSQLSelect += "SELECT "
                ' DISTINCT applies to the whole row, so two attachments sharing a file name but
                ' with different ids both come back.
                iSQLSelect += "DISTINCT(EA.filename_used), "
                iSQLSelect += "DP.project_id, "
                iSQLSelect += "D.doc_path, "
                iSQLSelect += "DC.contact_id, "
                iSQLSelect += "EA.email_id, "
                iSQLSelect += "D.default_contact_id, D.document_id,EA.email_attachment_id,EA.filepath "
                iSQLSelect += "FROM "
                iSQLSelect += "[email] E "
                iSQLSelect += "INNER JOIN [email_attachment] EA "
                iSQLSelect += "ON E.email_id = EA.email_id "
                iSQLSelect += "INNER JOIN [document] D "
                iSQLSelect += "ON E.document_id = D.document_id "
                iSQLSelect += "LEFT JOIN [document_project] DP "
                iSQLSelect += "ON D.document_id = DP.document_id "
                iSQLSelect += "LEFT JOIN [document_contact] DC "
                iSQLSelect += "ON D.document_id = DC.document_id AND DC.is_default_contact = 1 "
                If pEmailID <> "" Then
                    iSQLSelect += "WHERE "
                    iSQLSelect += "E.email_id ='" + Replace(pEmailID, "'", "''") + "' "
                End If
                Dim iDtAttachments As DataTable = TypeHelper.gf_GetDataTable(iSQLSelect)
                If Not iDtAttachments Is Nothing AndAlso iDtAttachments.Rows.Count > 0 Then
                    iAttachmentList = ""
                    For i As Integer = 0 To iDtAttachments.Rows.Count - 1
                        ' Column 0 is filename_used; & "" turns DBNull into an empty name.
                        iAttachmentList += iDtAttachments(i)(0) & "" & ", "
                        If pEmailID <> "" Then
                            ' Each file is copied to ~/Sync/Landings now; a failed copy is logged
                            ' inside fp_AddToDownloadFolder and the loop goes on.
                            fp_AddToDownloadFolder(pEmailID, iDtAttachments(i)("document_id").ToString, iDtAttachments(i)(0) & "", iDtAttachments(i)("email_attachment_id").ToString, iDtAttachments(i)("filepath") & "")
                        End If
                    Next
                    If iAttachmentList <> "" AndAlso iAttachmentList.IndexOf(", ") > -1 Then
                        ' Drops the trailing separator: "a.pdf, b.doc, " becomes "a.pdf, b.doc".
                        iAttachmentList = iAttachmentList.Remove(iAttachmentList.LastIndexOf(", "))
                        ' Only row 0 is updated, which is the requested email's row.
                        oDtResults(0)("Attachments_Original") = iAttachmentList
                    End If
                End If
            End If
            '*********************************************************************************************
            'Clientspecific Path is created
            Dim tmpFP As String
            ' PATH is only derived for a single email; otherwise the column stays empty.
            If pEmailID <> "" Then
                tmpFP = ""
                iSQLSelect = ""
                iSQLSelect += "SELECT "
                iSQLSelect += "DP.project_id, "
                iSQLSelect += "P.project_number, "
                iSQLSelect += "P.project_name, "
                iSQLSelect += "DC.contact_id, "
                iSQLSelect += "C.last_name, "
                iSQLSelect += "C.first_name, "
                iSQLSelect += "C.company_name, "
                iSQLSelect += "A.last_name, "
                iSQLSelect += "A.first_name, "
                iSQLSelect += "A.company_name "
                iSQLSelect += "FROM "
                iSQLSelect += "[email] E "
                iSQLSelect += "INNER JOIN [document] D "
                iSQLSelect += "ON E.document_id = D.document_id "
                iSQLSelect += "LEFT JOIN document_project DP "
                iSQLSelect += "ON E.document_id = DP.document_id "
                iSQLSelect += "LEFT JOIN [project] P "
                iSQLSelect += "ON DP.project_id = P.project_id "
                iSQLSelect += "LEFT JOIN document_contact DC "
                iSQLSelect += "ON E.document_id = DC.document_id "
                iSQLSelect += "LEFT JOIN [contact] C "
                iSQLSelect += "ON DC.contact_id = C.contact_id "
                iSQLSelect += "LEFT JOIN address A "
                iSQLSelect += "ON C.contact_id = A.contact_id AND A.sync_flag = 1 "
                If pEmailID <> "" Then
                    iSQLSelect += "WHERE "
                    iSQLSelect += "E.email_id = '" & Replace(pEmailID, "'", "''") & "' "
                    ' Because this test sits in the WHERE clause, an email whose document has no
                    ' default contact yields no row and takes the bare product-mode path below,
                    ' even when a project is linked.
                    iSQLSelect += "AND DC.is_default_contact = 1 "
                End If
                Dim iDT As DataTable = TypeHelper.gf_GetDataTable(iSQLSelect)
                If Not (iDT Is Nothing) AndAlso (iDT.Rows.Count > 0) Then
                    ' Column order is 0 project_id, 1 project_number, 2 project_name, 4-6 contact
                    ' last, first and company name, and 7-9 the same from the sync-flagged
                    ' address. A linked project with a number wins, e.g. number 1203 and name
                    ' Library give "\Project eMails\1203: Library".
                    If iDT(0)(0).ToString & "" <> "" AndAlso iDT(0)(1) & "" <> "" Then
                        tmpFP = "\Project eMails\" & iDT(0)(1) & "" & ": " + iDT(0)(2) & ""
                    Else
                        ' Company names come next, the contact's before the address's.
                        If iDT(0)(6) & "" <> "" OrElse iDT(0)(9) & "" <> "" Then 'If company eMail exists
                            If iDT(0)(6) & "" <> "" Then
                                tmpFP = "\Company eMails\" & iDT(0)(6) & ""
                            Else
                                tmpFP = "\Company eMails\" & iDT(0)(9) & ""
                            End If
                        ElseIf (iDT(0)(4) & "" <> "" AndAlso iDT(0)(5) & "" <> "") OrElse (iDT(0)(7) & "" <> "" AndAlso iDT(0)(8) & "" <> "") Then 'Contact first name and last name
                            If iDT(0)(4) & "" <> "" AndAlso iDT(0)(5) & "" <> "" Then
                                tmpFP = "\Contact eMails\" & iDT(0)(4) & "" & iDT(0)(5) & ""
                            Else
                                tmpFP = "\Contact eMails\" & iDT(0)(7) & "" & iDT(0)(8) & ""
                            End If
                        Else
                            ' The fallback uses the contact's last name alone, which may be empty
                            ' and leave just "\Contact eMails\".
                            tmpFP = "\Contact eMails\" & iDT(0)(4) & ""
                        End If
                    End If
                    oDtResults(0)("PATH") = "" & gs_ProductMode & "" & tmpFP
                Else
                    oDtResults(0)("PATH") = gs_ProductMode
                End If
            End If
            Return fp_MakeMERFileString(oDtResults)

        Catch ex As Exception
            ' Logged under this procedure name; the function then returns the empty string preset
            ' at the start.
            fp_LogSyncError(ex, "fp_findEmailsToSync")
        End Try

    End Function

    ''' <summary>
    ''' Copies one attachment from server storage into ~/Sync/Landings under pFileName, where
    ''' fp_DownloadAttachmentsToClient lists it. When the email's document has a project row, the
    ''' source is looked up under the document's clc_project_id folder via
    ''' Document.gf_GetProjectDocPath. Otherwise it is looked up in the default contact's folder
    ''' under doc_link_path_win. Every failure is logged as "fp_findEmailsToSync" and swallowed.
    ''' </summary>
    Public Shared Function fp_AddToDownloadFolder(ByRef pEmailID As String, ByRef pDocID As String, ByRef pFileName As String, ByRef pAttachmentID As String, ByRef pFilePath As String, Optional ByVal isOutlookMail As Boolean = False)
        Try
            ' Guarantees a leading backslash so the subfolders join the base folder with a
            ' separator, e.g. "Mail\Att" becomes "\Mail\Att".
            If Not pFilePath.StartsWith("\") Then
                pFilePath = "\" & pFilePath
            End If

            Dim iDt As New DataTable
            Dim iSQLSelect As String
            Dim iSearchedFilePath As String
            Dim iProjectID As String
            Dim oDtPath As New DataTable
            Dim iSearchedProjectFolder As String
            iSQLSelect = "select p.folder from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_project dp on dp.document_id=e.document_id inner join project p on p.project_id =dp.project_id where ea.email_attachment_id ='" + Replace(pAttachmentID, "'", "''") + "'"
            oDtPath = TypeHelper.gf_GetDataTable(iSQLSelect)
            ' No project row means the contact storage tree is used instead.
            If oDtPath Is Nothing OrElse oDtPath.Rows.Count = 0 Then
                iSQLSelect = "select dp.contact_id ,contact_id,dp.is_default_contact from email_attachment ea inner join email e on e.email_id=ea.email_id inner join document_contact dp on dp.document_id=e.document_id where ea.email_attachment_id ='" + Replace(pAttachmentID, "'", "''") + "'"
                Try
                    iDt = TypeHelper.gf_GetDataTable(iSQLSelect)

                    iSearchedFilePath = gf_ExecuteQueryScalar("SELECT doc_link_path_win FROM Preferences", HttpContext.Current.Session("cnGlobal"))
                    ' Column 0 is the contact id. If no row has is_default_contact=1, the index
                    ' throws, the inner Catch rethrows, and nothing is copied.
                    Dim contactId As String = iDt.Select("is_default_contact=1")(0)(0).ToString
                    ' Yields <doc_link_path_win>\Storage\Contact
                    ' Docs\C<contactId>\<subfolders>\<pFileName>, with the subfolders taken from
                    ' pFilePath.
                    iSearchedFilePath = iSearchedFilePath & "\Storage\Contact Docs\C" & contactId & pFilePath & "\" & pFileName

                Catch ex As Exception
                    Throw
                End Try
            Else

                ' The project comes from the document's clc_project_id, not from the folder value
                ' read above, which only decides the branch.
                iSQLSelect = "SELECT clc_project_id from document WHERE document_id='" & Replace(pDocID, "'", "''") & "';"
                iProjectID = gf_ExecuteQueryScalar(iSQLSelect, HttpContext.Current.Session("cnGlobal"))
                iSearchedProjectFolder = Document.gf_GetProjectDocPath(iProjectID)
                iSearchedFilePath = iSearchedProjectFolder + pFilePath + "\" + pFileName

            End If
            iSearchedFilePath = iSearchedFilePath.Replace("/", "\")
            Dim iFileInfo As New FileInfo(iSearchedFilePath)
            gp_ApplyFolderFilePermission(HttpContext.Current.Server.MapPath("~/Sync"))
            If Not Directory.Exists(HttpContext.Current.Server.MapPath("~/Sync/Landings")) Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath("~/Sync/Landings"))
            End If
            ' CopyTo without overwrite throws when Landings already holds a file of that name, so
            ' the earlier copy is kept and the clash is logged; a missing source file is logged
            ' the same way.
            iFileInfo.CopyTo(HttpContext.Current.Server.MapPath("~/Sync/Landings") + "\" + pFileName)
        Catch ex As Exception
            fp_LogSyncError(ex, "fp_findEmailsToSync")
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to ~/Sync/ErrorLog.txt, creating the file on first use. An empty
    ''' pOrginator writes a server entry from the exception's base error and stack trace; otherwise
    ''' the caller's originator, pErrorLog and pMessage are written and pEx is not read.
    ''' Session("HasErrors") is set only after a successful write.
    ''' </summary>
    Private Shared Function fp_LogSyncError(ByRef pEx As Exception, ByRef pProcedureName As String, Optional ByRef pOrginator As String = "", Optional ByVal pErrorLog As String = "", Optional ByVal pMessage As String = "")

        Dim iSW As StreamWriter = Nothing
        Try
            Dim iFI As New FileInfo(HttpContext.Current.Server.MapPath("~/Sync/ErrorLog.txt"))
            If iFI.Exists = False Then
                iSW = iFI.CreateText
            Else
                iSW = iFI.AppendText
            End If
            ' WriteLine of vbCrLf emits the pair plus a line terminator, leaving blank lines
            ' between entries.
            iSW.WriteLine(vbCrLf)
            If pOrginator = "" Then
                iSW.WriteLine("Server side")
                iSW.WriteLine("----------------------------------------------")
                iSW.WriteLine("Procedure Name: " + pProcedureName)
                iSW.WriteLine("Base error: " + pEx.GetBaseException.ToString)
                iSW.WriteLine("Stack Trace: " + pEx.StackTrace)
                iSW.WriteLine("----------------------------------------------")
                iSW.WriteLine(vbCrLf)
            Else
                iSW.WriteLine(pOrginator)
                iSW.WriteLine("----------------------------------------------")
                iSW.WriteLine("Procedure Name: " + pProcedureName)
                iSW.WriteLine("Stack Trace: " + pErrorLog)
                iSW.WriteLine("Error Message: " + pMessage)
                iSW.WriteLine("----------------------------------------------")
                iSW.WriteLine(vbCrLf)
            End If
            iSW.Flush()
            iSW.Close()

            HttpContext.Current.Session("HasErrors") = True

        Catch ex As Exception
            ' A logging failure is reported nowhere; the writer is closed and HasErrors stays
            ' unset.
            If iSW IsNot Nothing Then
                iSW.Flush()
                iSW.Close()
            End If
        End Try
    End Function

#End Region
End Class
