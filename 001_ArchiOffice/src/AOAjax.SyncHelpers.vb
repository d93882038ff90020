Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Supports the same sync and dashboard handler, reading the user and connection from Session
    ''' throughout. The time helpers pair up: fp_SetDifferenceVariable turns the client's reported
    ''' clock into a seconds offset, and fp_MakeClientSpecficDateTime embeds that offset in SQL so
    ''' columns come back in client time, as fp_FindEmailsToSync does.
    ''' fp_DownloadAttachmentsToClient lists what fp_AddToDownloadFolder staged in ~/Sync/Landings,
    ''' while fp_SaveUploadedFile writes incoming streams to disk. The rest read or write per-user
    ''' preferences and dashboard settings; some log failures through fp_LogSyncError, while others
    ''' swallow them. fp_GetNewProjectNumber returns "" for internal projects and otherwise the
    ''' client's stored project or RFP number.
    ''' </summary>
    Private Function fp_GetNewProjectNumber(ByRef pProjectNumber As String) As String

        Try

            Dim lsSql As String = ""

            ' Only a flag value of 1 marks the project internal.
            If gf_ExecuteQueryScalar("SELECT ISNULL(flag_internal,0) FROM Project WHERE Project_Number='" & Replace(pProjectNumber, "'", "''") & "';", HttpContext.Current.Session("cnGlobal")) = "1" Then
                Return ""
            End If

            ' A nonzero flag_rfp reads rfp_number aliased as project_number, so the read below
            ' uses one column name for both cases.
            Dim lFlag_rfp As Integer = gf_ExecuteQueryScalar("SELECT ISNULL(flag_rfp,0) FROM Project WHERE Project_Number='" & Replace(pProjectNumber, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))

            If lFlag_rfp = 0 Then
                lsSql = "SELECT pref_id,project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
            Else
                lsSql = "SELECT pref_id,rfp_number as project_number FROM preferences WHERE ol_client_id='" & HttpContext.Current.Session("gs_ol_client") & "';"
            End If


            Dim lsProjectNumber As String = String.Empty
            Dim lrPreference As System.Data.DataTable
            Dim lnPrefID As Guid


            lrPreference = New Data.DataTable

            lrPreference = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSql)

            ' Takes the first preferences row; when there is none, the exception is swallowed and
            ' the function returns Nothing.
            lsProjectNumber = lrPreference.Rows(0).Item("project_number").ToString()
            lnPrefID = lrPreference.Rows(0).Item("pref_id")

            Return lsProjectNumber

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Stores paramValue as the session user's DashboardState setting.
    ''' </summary>
    Private Sub SaveDashboardState(ByVal paramValue As String)
        Dim _result As String,
               lsUserID As String = HttpContext.Current.Session("gs_user_id"),
               userSettings As String = "DashboardState"

        _result = gf_GetSettings(lsUserID, userSettings, "", "String")
        gf_WriteSettings(lsUserID, "DashboardState", paramValue)

    End Sub

    ''' <summary>
    ''' Returns the names, without folders, of files staged in ~/Sync/Landings as one
    ''' comma-separated string, or "" when the folder is missing or listing fails.
    ''' </summary>
    Private Function fp_DownloadAttachmentsToClient() As String
        Dim lsFileList As String

        Try
            lsFileList = ""
            If System.IO.Directory.Exists(HttpContext.Current.Server.MapPath("~/Sync/Landings")) = False Then
                lsFileList = ""
                ' Exit Try skips to the Return with the empty list.
                Exit Try
            End If

            Dim Files() As String = System.IO.Directory.GetFiles(HttpContext.Current.Server.MapPath("~/Sync/Landings"))
            Dim file As String
            For Each file In Files
                lsFileList = lsFileList & System.IO.Path.GetFileName(file) & ","
            Next

            If lsFileList <> "" AndAlso lsFileList.IndexOf(",") > -1 Then
                ' Strips the trailing comma: "a.pdf,b.doc," becomes "a.pdf,b.doc".
                lsFileList = lsFileList.Remove(lsFileList.LastIndexOf(","))
            End If

        Catch ex As Exception

        End Try

        Return lsFileList
    End Function

    ''' <summary>
    ''' Reads the whole stream into memory, creates any missing parent folders of pFileNamePath and
    ''' writes the bytes, replacing an existing file. A zero-length stream writes nothing and leaves
    ''' the stream open; errors are logged.
    ''' </summary>
    Private Function fp_SaveUploadedFile(ByRef pInputStr As System.IO.Stream, _
                                     pFileNamePath As String) As String


        Try

            Dim lnFileLen As Long
            lnFileLen = pInputStr.Length
            Dim fs As System.IO.FileStream

            If lnFileLen > 0 Then
                Dim InputByteArr(lnFileLen - 1) As Byte
                pInputStr.Read(InputByteArr, 0, lnFileLen)
                pInputStr.Close()

                'Create the directory if it is not there already
                pFileNamePath = pFileNamePath.Replace("/", "\")
                ' Segment 0 (e.g. a drive such as C:) is the root and the last segment is the file
                ' name, so only the folders in between are created: "C:\Sync\In\a.txt" creates
                ' C:\Sync, then C:\Sync\In. Creation errors are ignored and surface when the file
                ' is opened.
                Dim lsPath As String = pFileNamePath.Split("\")(0)
                For i As Integer = 0 To pFileNamePath.Split("\").Length - 2
                    If i <> 0 Then
                        lsPath = lsPath & "\" & pFileNamePath.Split("\")(i)

                        Try
                            If System.IO.Directory.Exists(lsPath) = False Then
                                MkDir(lsPath)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'Write the file to the disk
                fs = New System.IO.FileStream(pFileNamePath, IO.FileMode.Create)
                Try
                    fs.Write(InputByteArr, 0, InputByteArr.Length)
                Finally
                    ' Closing in Finally releases the file even when the write throws.
                    fs.Close()
                End Try
            End If

        Catch ex As Exception
            fp_LogSyncError(ex, "fp_SaveUploadedFile", "", "", "")
        End Try

    End Function

    ''' <summary>
    ''' Returns the seconds to add to a server time to get the client's time. DateDiff gives server
    ''' minus client, so a client reporting 10:00:00 while the server reads 10:05:00 yields 300, and
    ''' the result is -300. An unparseable time or an error returns 0.
    ''' </summary>
    Private Function fp_SetDifferenceVariable(ByRef pClientCurrentTime As String) As Double
        Try

            fp_SetDifferenceVariable = 0
            Dim ldServersTime As Date
            ldServersTime = Nothing

            If IsDate(pClientCurrentTime) Then

                ldServersTime = pClientCurrentTime
                Dim Difference As Double
                ' Date.Now is the server's local clock.
                Difference = DateDiff(DateInterval.Second, ldServersTime, Date.Now)
                Return -Difference
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Produces T-SQL text, not a value: with -300 and E.create_date it returns
    ''' DateAdd("S",-300,E.create_date), which is evaluated by the database.
    ''' </summary>
    Private Function fp_MakeClientSpecficDateTime(ByRef pDateTimeField As String, ByRef pDateDiffInSec As Double) As String
        Try
            Return "DateAdd(""S""," & pDateDiffInSec & "," & pDateTimeField & ")"
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Checks the user's sync options in a fixed order (sync enabled, then contact, event and mail
    ''' apps) and returns the message for the first gap. Nothing is returned when all pass, when the
    ''' user has no options row, or after a logged error.
    ''' </summary>
    Private Function fp_CheckSyncRequirements() As String
        Try
            Dim lsSQL As String
            Dim lrSyncOptions As DataTable

            lsSQL = "SELECT * "
            lsSQL &= " FROM [user_sync_options]" _
                & " WHERE user_id = '" & HttpContext.Current.Session("gs_user_id").ToString.Trim & "';"
            lrSyncOptions = TypeHelper.gf_GetDataTable(lsSQL)
            If Not lrSyncOptions Is Nothing AndAlso lrSyncOptions.Rows.Count > 0 Then


                ' & "" turns DBNull into "", so an unset value counts as missing.
                If lrSyncOptions(0)("use_sync_flag") & "" <> "1" Then
                    Return "You have turned off Sync for the current User in Preferences." & vbCrLf & "Sync cannot continue."
                End If

                If lrSyncOptions(0)("mac_contacts_client") & "" = "" Then
                    Return "You have not specified what Mac App to use for Contact Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                End If

                If lrSyncOptions(0)("mac_events_client") & "" = "" Then
                    Return "You have not specified what Mac App to use for Event Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                End If

                If lrSyncOptions(0)("mac_email_client") & "" = "" Then
                    Return "You have not specified what Mac App to use for Mail Sync in Preferences. " & vbCrLf & "Sync cannot continue."
                End If

            End If


        Catch ex As Exception
            fp_LogSyncError(ex, "fp_CheckSyncRequirements", "", "", "")
        End Try

    End Function


    ''' <summary>
    ''' Maps a dashboard checkbox id to its home_name and stores flag_checked as that row's
    ''' flag_system for the session user. An unknown id leaves chkFieldName empty, so the update
    ''' targets home_name ''.
    ''' </summary>
    Private Sub SaveDashboardSettings(ByVal chk_id As String, ByVal flag_checked As Integer)
        Dim lsSQL As String
        Dim chkFieldName As String = ""

        Select Case chk_id
            Case "chkTE"
                chkFieldName = "TimeExpense"
            Case "chkAandM"
                chkFieldName = "Appointments"
            Case "chkToDo"
                chkFieldName = "ToDo"
            Case "chkNews"
                chkFieldName = "News"
            Case "chkContacts"
                chkFieldName = "Contacts"
            Case "chkProjects"
                chkFieldName = "Projects"
            Case "chkInvoicing"
                chkFieldName = "Invoicing"
            Case "chkProfitability"
                chkFieldName = "Profitability"
            Case "chkAR"
                chkFieldName = "AccountsRecievable"
            Case "chkRealization"
                chkFieldName = "Realization"
            Case "chkTEChart"
                chkFieldName = "TEChart"
            Case "chkHours"
                chkFieldName = "Hours"
            Case "chkProjectsPerformance"
                chkFieldName = "ProjecctPerformance"
            Case "chkConnectedUsers"
                chkFieldName = "Connected Users"
            Case "chkPayments"
                chkFieldName = "Payments"
        End Select

        ' ol_client_id is fixed at 1 here rather than read from the session.
        lsSQL = "UPDATE home set flag_system=" & flag_checked & " " _
 & "WHERE user_id='" & HttpContext.Current.Session("gs_user_id") & "' " _
 & "AND ol_client_id=1 " _
 & "AND home_name='" & chkFieldName & "';"

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

    End Sub

    ''' <summary>
    ''' Writes the user's saved Dashboard filters for one chart as JSON, or "0" when none exist;
    ''' ChargeStatus and reimbStatus default to 2 when null. Guid.Parse throws on a chart id that is
    ''' not a GUID, and nothing here catches it.
    ''' </summary>
    Private Sub GetDashboardFilters(ByVal context As System.Web.HttpContext, ByVal pChart_id As String, ByVal pForm_name As String)
        Dim sqlstr = "SELECT dateFrom, dateTo, userfilter, flagExcludeCurMonth, departmentfilter,flagActiveProjects,filter_range, isnull(ChargeStatus,2) as ChargeStatus,isnull(reimbStatus,2) as reimbStatus, leaderFilter " _
            & " FROM ChartFilters WHERE chart_id = '" & Guid.Parse(pChart_id).ToString _
            & "' AND user_id = '" & HttpContext.Current.Session("gs_user_id") & "'" _
            & " AND form_name = 'Dashboard'"

        Dim dt = TypeHelper.gf_GetDataTable(sqlstr)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            'fix for changing date type settings to static ranges instead of using relative type saving in datetype variables
            If dt.Rows(0).Item("filter_range") & "" <> "" AndAlso dt.Rows(0).Item("filter_range") & "" <> "Custom" AndAlso dt.Rows(0).Item("filter_range") & "" <> "-None-" Then
                Dim ldDateFrom As Date
                Dim ldDateTo As Date

                Call mdlGlobalProcs.gp_selStaticDate(dt.Rows(0).Item("filter_range") & "", ldDateFrom, ldDateTo)
                dt.Rows(0).Item("dateFrom") = ldDateFrom
                dt.Rows(0).Item("dateTo") = ldDateTo

            End If
            dt.TableName = "DashboardChartFilters"
            Dim js As New System.Web.Script.Serialization.JavaScriptSerializer
            Dim JSODT As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(dt)
            context.Response.Write(js.Serialize(JSODT))
        Else
            context.Response.Write("0")
        End If

    End Sub
End Class
