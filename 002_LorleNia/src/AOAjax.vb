Imports System.Data.SqlClient
Imports System.Data.DataView
Imports System.Data.DataRowView
Imports Jayrock
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Drawing.Color
Imports System.Web.Script.Serialization
Imports System.Linq
Imports System.Text.RegularExpressions

Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Options that the default branch of ProcessRequest reads from the query string. IsReusable
    ''' returns False, so each request gets a new handler, and these fields start from the values
    ''' set here.
    ''' </summary>
    Private m_ProjectControl As Boolean = False
    Private m_FiltersON As Boolean = False
    Private m_ProjectStatus As Boolean = False
    Private m_MatchbyName As Boolean = False
    Private m_InputDataString As String = String.Empty
    Private m_sql As String = String.Empty
    Private m_CurrentEmployeeID As String = String.Empty
    Private m_ProjectFilterList As String = String.Empty
    Private m_currentUserLoggedIn As String = String.Empty
    ''' <summary>
    ''' The default branch replaces this with the session's "cnGlobal" connection before any lookup
    ''' runs.
    ''' </summary>
    Private m_cn As New SqlClient.SqlConnection
    Private m_DV As System.Data.DataView
    Private m_DV1 As System.Data.DataView
    ''' <summary>
    ''' Holds the lookup list for the default branch. It is read from and written back to the
    ''' session under the key named by SnName, so it lasts between one user's keystrokes.
    ''' </summary>
    Private m_dt As System.Data.DataTable
    Private SnName As String = String.Empty

    ''' <summary>
    ''' GetDateFormatter picks this format only when the input contains AM or PM.
    ''' ConvertToUSDateFormat fixes the parse culture to en-US.
    ''' </summary>
    Private formatterWithTimeMeridian As String = "MM/dd/yyyy h:mm:ss tt"
    Private formatterWithDateOnly As String = "MM/dd/yyyy"

    Private m_MaxRecords As Integer


    ''' <summary>
    ''' Picks the exact format for ConvertToUSDateFormat. Text containing AM or PM gets the
    ''' time-and-meridian format. Everything else gets the date-only format, with or without a
    ''' colon, so a 24-hour time string reaches ParseExact with a format it cannot match and raises
    ''' FormatException.
    ''' </summary>
    Private Function GetDateFormatter(ByVal pDateString As String) As String
        If pDateString.Contains("AM") Or pDateString.Contains("PM") Then
            Return formatterWithTimeMeridian
        Else
            If Not pDateString.Contains(":") Then
                Return formatterWithDateOnly
            Else
                Return formatterWithDateOnly
            End If
        End If
    End Function

    ''' <summary>
    ''' Parsing with a fixed en-US culture keeps month-first order and the AM/PM designators
    ''' independent of the server's regional settings. Text that does not match the chosen format
    ''' exactly throws FormatException.
    ''' </summary>
    Private Function ConvertToUSDateFormat(pDateString As String) As Date
        Return Date.ParseExact(pDateString, GetDateFormatter(pDateString), New Globalization.CultureInfo("en-US"))

    End Function
    
    
    ''' <summary>A query value, "" when absent.</summary>
    Private Shared Function Q(ByVal context As System.Web.HttpContext, ByVal pKey As String) As String
        ' Lets the sync calls below pass query values straight through without checking for
        ' Nothing.
        Return context.Request.QueryString(pKey) & ""
    End Function

    ''' <summary>
    ''' Routes each request by the CustomCall query value. Every Case writes its own reply, and Exit
    ''' Select ends a branch with an empty body. Any value not listed, including a missing
    ''' CustomCall, falls to Case Else, the typeahead lookup over a session-cached list.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim rtn As Integer
        Dim result As String = context.Request.QueryString("CustomCall")
        Dim fldKey As String
        Dim idx As Int16
        Dim writer As JsonTextWriter
        Select Case result
            Case "typeAhead"
                ' The typeahead lists are served only when Session("ID") equals this session's
                ' SessionID; otherwise the reply is empty.
                If Not System.Web.HttpContext.Current.Session("ID") = System.Web.HttpContext.Current.Session.SessionID Then
                    context.Response.Write("")
                Else

                    Dim dt As DataTable = Nothing
                    ' The list comes from one of three sources, tried in this order. First, a
                    ' query built from tableName, textFld and valueFld. Second, a caller-supplied
                    ' sqlQuery that must pass lf_IsListQuery. Third, a list chosen by tableName.
                    If context.Request.QueryString("buildQuery") = "true" Then
                        dt = TypeHelper.gf_GetDataTable(lf_buildSQL(context))
                    ElseIf (Not context.Request.QueryString("sqlQuery") Is Nothing AndAlso context.Request.QueryString("sqlQuery").Length > 0) Then
                        ' Only a list query of the form lf_buildSQL builds is run.
                        If lf_IsListQuery(context.Request.QueryString("sqlQuery")) Then
                            ' A query that fails lf_IsListQuery leaves dt as Nothing, so the Exit
                            ' Select below sends an empty reply.
                            dt = TypeHelper.gf_GetDataTable(context.Request.QueryString("sqlQuery"))
                        End If
                    Else
                        Dim tblName As String = context.Request.QueryString("tableName")
                        Dim queryID As String = context.Request.QueryString("ID")
                        Dim hasParentKey As Boolean = False
                        ' Nothing here is Guid.Empty, which is the value passed on when no parent
                        ' key is parsed.
                        Dim parentKey As Guid = Nothing
                        Dim hasTask As Boolean = False
                        If (Not context.Request.QueryString("Parent_ID") Is Nothing AndAlso context.Request.QueryString("Parent_ID").Length > 0) Then
                            ' A "_1" suffix marks the parent as a task. Every "_1" is removed
                            ' before parsing, and hasParentKey is set even when the parse fails,
                            ' in which case parentKey stays Guid.Empty.
                            If context.Request.QueryString("Parent_ID").Contains("_1") Then
                                Guid.TryParse(context.Request.QueryString("Parent_ID").Replace("_1", ""), parentKey)
                                hasTask = True
                                hasParentKey = True
                            Else
                                ' Without the suffix, the key counts only when it parses as a
                                ' GUID; anything else is treated as no parent.
                                If Guid.TryParse(context.Request.QueryString("Parent_ID"), parentKey) Then
                                    hasParentKey = True
                                End If
                            End If
                        End If
                        ' A list the page put in the session under this name ("name |. id" rows) when no key is given.
                        If queryID & "" = "" AndAlso TypeOf System.Web.HttpContext.Current.Session(tblName) Is DataTable Then
                            dt = System.Web.HttpContext.Current.Session(tblName)
                        Else
                        ' Both sides are upper-cased, so tableName matches without regard to case.
                        ' A name not listed leaves dt as Nothing and gives an empty reply. A
                        ' missing tableName makes ToUpper throw.
                        Select Case tblName.ToUpper.Trim
                            Case "PROJECT_AJAX"
                                Dim CTLParm As TimeAndExpense.UserTESetting
                                ' If the user's preferences hold no project list format, projects
                                ' are shown and ordered by name. Otherwise the preference's format
                                ' and order column are used.
                                CTLParm = TimeAndExpense.gf_GetUserPrefSetting(Nothing, System.Web.HttpContext.Current.Session("UserTEPref"))
                                If String.IsNullOrEmpty(CTLParm.time_project_vl_format) Then
                                    ' Guid.Parse throws FormatException when ID is missing or is
                                    ' not a GUID; nothing in this branch catches it.
                                    dt = Project.gf_getUserProjects(Guid.Parse(queryID), "Project_name", "project_Name")
                                Else
                                    dt = Project.gf_getUserProjects(Guid.Parse(queryID), TimeAndExpense.gf_GetUserPrefSetting(Nothing, System.Web.HttpContext.Current.Session("UserTEPref")).time_project_vl_format, TimeAndExpense.gf_GetUserPrefSetting(Nothing, System.Web.HttpContext.Current.Session("UserTEPref")).time_project_vl_orderBy)

                                End If
                            ' The label is upper-cased so it can be compared with the upper-cased
                            ' tableName.
                            Case "Project_Phase_ajax".ToUpper
                                dt = project_phase.gf_getProjectPhase(Guid.Parse(queryID), hasParentKey, parentKey)
                            Case "ProjectJob_Code_ajax".ToUpper
                                dt = project_job_code.gf_getProjectJobCode(Guid.Parse(queryID), hasParentKey, parentKey)
                            Case "Account_Code_ajax".ToUpper
                                dt = pref_User_functions.gf_getAccountCodes()
                            Case "ProjectJob_Task".ToUpper
                                ' Only the task list also receives hasTask, which comes from the
                                ' "_1" suffix on Parent_ID.
                                dt = project_task.gf_getProjectTaskForAjaxList(Guid.Parse(queryID), hasParentKey, parentKey, hasTask)
                            Case "CSITBL".ToUpper
                                dt = TypeHelper.gf_GetDataTable("SELECT distinct code as text,vl_values_id as value From value_lists_values where vl_id='26';")
                        End Select
                        End If

                    End If

                    ' If no list was found, the branch leaves without writing, so the client gets
                    ' an empty body.
                    If dt Is Nothing Then Exit Select

                    context.Response.ContentType = "application/json"
                    Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                    ' Each item that DataTableToJson returns is serialized on its own and written
                    ' in order, with nothing written between items.
                    Dim dic = JSONHelper.DataTableToJson(dt)
                    For Each d In dic
                        context.Response.Write(serializer.Serialize(d))
                    Next

                End If

            Case "notificationcheck"
                Dim dt As New DataTable
                Dim SQL As String

                ' A per-user setting keyed "<user id>_EventNotificationOff", default False,
                ' switches the check off; the reply is then the word Off.
                If gf_GetSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_EventNotificationOff", False, "String") Then
                    context.Response.Write("Off")
                Else
                    Dim contactuserid As String = ""
                    ' The user's contact id lets the query below also find events where the user
                    ' is listed as an attendee through a contact record.
                    SQL = "SELECT contact_id FROM user_table WHERE user_id='" & Replace(CStr(context.Session("gs_user_id")), "'", "''") & "'"
                    contactuserid = gf_ExecuteQueryScalar(SQL, context.Session("cnGlobal"))

                    ' The look-ahead window in minutes, default 15, taken from the per-user
                    ' "_EventNotificationMinutes" setting.
                    Dim CISet As String = gf_GetSettings("", context.Session("gs_user_id") & "_EventNotificationMinutes", 15, "String")

                    ' Returns up to ten of today's events that start between now and CISet minutes
                    ' ahead and that the user attends by user id or contact id. EventDate is the
                    ' number of minutes left until the start. With CISet 15, an event starting in
                    ' 12 minutes is returned with EventDate 12, while one that began a minute ago
                    ' gives -1 and is left out. Name, project name and project number are cut to
                    ' 50, 20 and 30 characters.
                    SQL = "SELECT TOP 10 E.event_ID, LEFT(name, 50) AS EventName, CASE WHEN project_name IS NOT NULL THEN LEFT(project_name,20) ELSE '' END AS project_name, CASE WHEN project_number IS NOT NULL THEN LEFT(project_number,30) ELSE '' END AS project_number,  DATEDIFF(MINUTE, GETDATE(), start_datetime) As EventDate FROM Event E INNER JOIN event_attendee EA ON E.event_id = EA.event_id LEFT JOIN project p ON e.project_id = p.project_id WHERE DATEDIFF(MINUTE, GETDATE(), start_datetime) <= " & CISet & " AND CONVERT(DATE, event_date) = CONVERT(DATE, GETDATE()) AND DATEDIFF(MINUTE, GETDATE(), start_datetime) >=0 AND (EA.user_id = '" & Replace(CStr(context.Session("gs_user_id")), "'", "''") & "' OR EA.contact_id ='" & Replace(contactuserid, "'", "''") & "')"

                    dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), SQL)

                    If dt Is Nothing Then Exit Select

                    context.Response.ContentType = "application/json"
                    Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                    Dim dic = JSONHelper.DataTableToJson(dt)
                    For Each d In dic
                        context.Response.Write(serializer.Serialize(d))
                    Next
                End If
            ' Without a time parameter, the stored value is returned. With one, the value is saved
            ' and nothing is written back.
            Case "_LASTNOTIFICATIONCHECK"
                If context.Request.QueryString("time") Is Nothing Then
                    context.Response.Write(gf_GetSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_LASTNOTIFICATIONCHECK", "", "String"))
                Else
                    gf_WriteSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_LASTNOTIFICATIONCHECK", context.Request.QueryString("time"))
                End If
            Case "SetSessionsFromAJAX"
                ' Sessions holds "key=value" pairs joined by "^". A missing Sessions value makes
                ' Split throw.
                Dim Sessions() As String = context.Request.QueryString("Sessions").Split("^")
                ' These keys hold the value checked by typeAhead, the user id and the connection,
                ' so this call does not overwrite them. The comparison ignores case.
                Dim protectedKeys() As String = {"ID", "gs_user_id", "cnGlobal"}
                If Sessions.Length > 0 Then
                    For i = 0 To Sessions.Length - 1
                        ' Only the text between the first and second "=" is stored, so "a=b=c"
                        ' sets key a to "b". A pair with no "=" is skipped.
                        Dim tp() As String = Sessions(i).Split("=")
                        If tp.Length > 1 AndAlso Not protectedKeys.Contains(tp(0), StringComparer.OrdinalIgnoreCase) Then
                            Current.Session(tp(0)) = tp(1)
                        End If
                    Next
                End If
            ' Uses the same read-or-write pattern as _LASTNOTIFICATIONCHECK, here for the login
            ' timestamp check.
            Case "_LASTUPDATELOGINTIMESTAMPCHECK"
                If context.Request.QueryString("time") Is Nothing Then
                    context.Response.Write(gf_GetSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_LASTUPDATELOGINTIMESTAMPCHECK", "", "String"))
                Else
                    gf_WriteSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_LASTUPDATELOGINTIMESTAMPCHECK", context.Request.QueryString("time"))
                End If
            Case "_UPDATELOGINTIMESTAMP"
                ' Any database error is swallowed, and this call writes no reply either way.
                Try
                    Dim SQL As String

                    ' Finds the user only if LoginTime is at most 15 minutes old. The SQL variable
                    ' is then reused to hold that scalar result.
                    SQL = "SELECT user_id FROM AOUsers WHERE user_id ='" & Replace(CStr(System.Web.HttpContext.Current.Session("gs_user_id")), "'", "''") & "' AND DATEDIFF(MINUTE, logintime, GETDATE()) <= 15;"
                    SQL = gf_ExecuteQueryScalar(SQL, Current.Session("cnGlobal"))
                    ' If there is no recent stamp, LoginTime is set to the server's current time,
                    ' so this call rewrites the column at most once every 15 minutes per user. The
                    ' time is put into the statement as text formatted by the server's culture.
                    If SQL & "" = "" Then
                        SQL = "UPDATE AOUsers SET LoginTime = '" & System.DateTime.Now & "' WHERE user_id = '" & Replace(CStr(System.Web.HttpContext.Current.Session("gs_user_id")), "'", "''") & "';"
                        gf_ExecuteQuery(Current.Session("cnGlobal"), SQL)
                    End If
                    Exit Select
                Catch ex As Exception
                End Try

            Case "SaveDashboardState"
                SaveDashboardState(context.Request.QueryString("paramValue"))
            Case "SaveDashboardSettings"
                ' CInt throws when flag_checked is missing or not numeric.
                SaveDashboardSettings(context.Request.QueryString("chk_id"), CInt(context.Request.QueryString("flag_checked")))
            Case "GetDashboardFilters"
                GetDashboardFilters(context, context.Request.QueryString("chart_id"), context.Request.QueryString("form_name"))
            Case "getRateTax"
                lf_getRateTax(context)
            Case "GetTaxPref"
                ' CShort throws when From is missing or not numeric; GetTaxPBill below behaves the
                ' same way.
                ff_GetTaxPref(context, CShort(context.Request.QueryString("From")))
            Case "GetTaxPBill"
                ff_GetTaxPBill(context, CShort(context.Request.QueryString("From")))
            Case "TaskInUse"
                context.Response.Write(ff_TaskInUse(context.Request.QueryString("TaskTypeId")))
            Case "DeleteTasksOfType"
                context.Response.Write(ff_DeleteTasksOfType(context.Request.QueryString("TaskTypeId")))
            Case "GetNewProjectNumber"
                context.Response.Write(fp_GetNewProjectNumber(Q(context, "ProjectNumber")))
            ' The sync helper's calls: CustomCall is the member's name without its prefix; the query
            ' keys are the parameter names without their "p"; ClientCurrentTime gives the client's
            ' clock offset (fp_SetDifferenceVariable).
            Case "CheckSyncRequirements"
                context.Response.Write(fp_CheckSyncRequirements())
            Case "FindContactsToSync"
                context.Response.Write(fp_FindContactsToSync(Q(context, "MacContacts_Client"), Q(context, "Attachments_Path"), Q(context, "LastSyncDate"), Q(context, "ContactID"), fp_SetDifferenceVariable(Q(context, "ClientCurrentTime"))))
            Case "FindEventsToSync"
                context.Response.Write(fp_FindEventsToSync(Q(context, "MacEvents_Client"), Q(context, "Attachments_Path"), Q(context, "LastSyncDate"), Q(context, "EventID"), fp_SetDifferenceVariable(Q(context, "ClientCurrentTime"))))
            Case "FindEmailsToSync"
                context.Response.Write(fp_FindEmailsToSync(Q(context, "MacEmail_Client"), Q(context, "Attachments_Path"), Q(context, "LastSyncDate"), Q(context, "EmailID"), Q(context, "AttachmentList"), fp_SetDifferenceVariable(Q(context, "ClientCurrentTime"))))
            Case "PrepAppleScriptControlFile"
                context.Response.Write(PrepAppleScriptControlFile(Q(context, "Type"), Q(context, "LastSyncDate"), Q(context, "ExportFolder"), Q(context, "EmailAttachmentFolder"), Q(context, "ContactApp"), Q(context, "EventApp"), Q(context, "EmailApp"), fp_SetDifferenceVariable(Q(context, "ClientCurrentTime"))))
            Case "PrepDeletedItemsMERFileString"
                context.Response.Write(fp_PrepDeletedItemsMERFileString(Q(context, "Type"), Q(context, "ContactSyncID"), Q(context, "EventSyncID"), Q(context, "EmailSyncID"), Q(context, "ContextSyncApp")))
            Case "Delete_DeletedItems"
                context.Response.Write(fp_Delete_DeletedItems(Q(context, "Type"), Q(context, "ContextSyncApp")))
            Case "FinalizeSync"
                context.Response.Write(fp_FinalizeSync(Q(context, "Type"), Q(context, "FinalMERFile"), Q(context, "SyncApp"), Q(context, "MoreEmailInfo")))
            Case "UpdateLastSyncDate"
                context.Response.Write(fp_UpdateLastSyncDate(Q(context, "Type")))
            Case "UpdateContactTable"
                context.Response.Write(fp_UpdateContactTable(Q(context, "Data")))
            Case "DownloadAttachmentsToClient"
                context.Response.Write(fp_DownloadAttachmentsToClient())
            Case "SaveUploadedFile"
                ' The raw request body is handed over as the file content, and the target path is
                ' taken from the query string.
                context.Response.Write(fp_SaveUploadedFile(context.Request.InputStream, Q(context, "FileNamePath")))
            Case "SaveUploadedEmailAttachment"
                context.Response.Write(fp_SaveUploadedEmailAttachment(context.Request.InputStream, Q(context, "FileNamePath")))
            Case "GenerateJnlp"
                fp_GenerateJnlp(Q(context, "MagicString"), Q(context, "Mode"), Q(context, "BaseURL"))
            Case "SetErrorSystem"
                fp_SetErrorSystem()
            Case Else

                ' Typeahead lookup: ids is the typed text, matched against the ID column of the
                ' list cached in the session under SnName. A missing ids makes Trim throw.
                m_InputDataString = context.Request.QueryString("ids")
                If m_InputDataString.Trim = String.Empty Then Exit Select
                ' Quotes are doubled so the text stays inside the RowFilter string literal.
                ' Brackets are removed because RowFilter expression syntax gives them special
                ' meaning in LIKE patterns.
                m_InputDataString = m_InputDataString.Replace("'", "''")
                m_InputDataString = m_InputDataString.Replace("[", "")
                m_InputDataString = m_InputDataString.Replace("]", "")
                ' Input made only of brackets is empty after the removals and ends the request
                ' with no reply.
                If m_InputDataString.Length <= 0 Then Exit Select
                SnName = context.Request.QueryString("SnName")

                If Not context.Request.QueryString("flts") Is Nothing Then
                    ' The query text converts to Boolean by VB rules: True or False in any case,
                    ' or a number where nonzero is True. Other text throws InvalidCastException.
                    m_FiltersON = context.Request.QueryString("flts")
                End If

                If Not context.Request.QueryString("psts") Is Nothing Then
                    m_ProjectStatus = context.Request.QueryString("psts")
                End If

                ' pc defaults to True when it is absent or empty.
                If Not context.Request.QueryString("pc") Is Nothing AndAlso Not context.Request.QueryString("pc") = "" Then
                    m_ProjectControl = context.Request.QueryString("pc")
                Else
                    m_ProjectControl = True
                End If

                If Not context.Request.QueryString("ceid") Is Nothing Then
                    m_CurrentEmployeeID = context.Request.QueryString("ceid")
                End If

                If Not context.Request.QueryString("culi") Is Nothing Then
                    m_currentUserLoggedIn = context.Request.QueryString("culi")
                End If

                If Not context.Request.QueryString("matchbyname") Is Nothing Then
                    m_MatchbyName = context.Request.QueryString("matchbyname")
                Else
                    m_MatchbyName = False
                End If


                m_cn = context.Session("cnGlobal")
                ' If nothing is cached yet, m_dt is still Nothing at this point. The key then
                ' holds Nothing until a FilterByID load below fills it.
                If context.Session(SnName) Is Nothing Then
                    context.Session(SnName) = m_dt
                Else
                    m_dt = context.Session(SnName)
                End If

                ' FilterByID reloads the list for that key and replaces the cached copy. A value
                ' that is present but blank ends the request with no reply. A SnName that is not
                ' listed keeps the cached table.
                If Not context.Request.QueryString("FilterByID") Is Nothing Then
                    Dim ExistingId As String = context.Request.QueryString("FilterByID")
                    If (String.IsNullOrEmpty(ExistingId) OrElse String.IsNullOrWhiteSpace(ExistingId)) Then
                        Exit Sub
                    End If
                    Select Case SnName.ToUpper
                        Case "PROJECT_AJAX"
                            m_dt = Project.gf_getUserProjects(Guid.Parse(ExistingId), "project_name", "project_Name")
                        Case "Project_Phase_ajax".ToUpper
                            Dim try_split As String
                            ' Only the text before the first " |. " is parsed as the GUID, so "X
                            ' |. Y" uses "X".
                            try_split = Split(ExistingId, " |. ")(0)
                            m_dt = project_phase.gf_getProjectPhase(Guid.Parse(try_split), False, Nothing)
                        Case "Project_Job_Code_ajax".ToUpper
                            m_dt = project_job_code.gf_getProjectJobCode(Guid.Parse(ExistingId), False, Nothing)
                        Case "Account_Code_ajax".ToUpper
                            m_dt = pref_User_functions.gf_getAccountCodes()
                    End Select
                    context.Session(SnName) = m_dt
                End If
                ' Sort throws when the table has no ID column. That error is ignored, and the rows
                ' keep their table order.
                m_DV = New System.Data.DataView(m_dt)
                Try
                    m_DV.Sort = "ID ASC"
                Catch ex As Exception
                End Try

                ' Matching by name looks for the typed text right after a " |. " separator
                ' anywhere in ID; otherwise ID must start with the typed text. Typing ab gives "ID
                ' Like '% |. ab%'" or "ID Like 'ab%'".
                If m_MatchbyName Then
                    m_DV.RowFilter = "ID Like '% |. " & m_InputDataString & "%'"
                Else
                    m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"

                End If
                ' m_DV1 refers to the same view object, so its Count reflects the filter above.
                m_DV1 = m_DV

                ' Streams a JSON array of {"ID": value} objects straight to the response. With no
                ' matching rows the loop is skipped and the reply is [].
                writer = New JsonTextWriter(context.Response.Output)
                writer.WriteStartArray()
                ' The limit check runs after each object is written, so the reply holds one more
                ' row than the limit index allows. With no NoOfAjaxRecords setting, idx 0 to 30
                ' are written, which is 31 rows. With NoOfAjaxRecords 10, writing stops after idx
                ' 11, which is 12 rows. The Int16 conversion throws OverflowException for a view
                ' of more than 32768 rows.
                For idx = 0 To CType(m_DV1.Count - 1, Int16)
                    writer.WriteStartObject()
                    writer.WriteMember("ID")
                    ' A DBNull ID is written as an empty string.
                    If Not IsDBNull(m_DV(idx)("ID")) Then
                        fldKey = m_DV(idx)("ID")
                    Else
                        fldKey = String.Empty
                    End If
                    writer.WriteValue(fldKey)
                    writer.WriteEndObject()
                    Try
                        If context.Session("NoOfAjaxRecords") Is Nothing Then
                            If idx > 29 Then
                                Exit For
                            End If
                        Else
                            ' If NoOfAjaxRecords cannot be compared with a number, the error is
                            ' ignored by the Catch, and the loop then runs without a limit.
                            If idx > context.Session("NoOfAjaxRecords") Then
                                Exit For
                            End If
                        End If
                    Catch
                        'Do nothing
                    End Try
                Next
                writer.WriteEndArray()

                rtn = 1
        End Select
    End Sub

    ''' <summary>
    ''' False makes ASP.NET create a new handler for each request, which the per-request m_ fields
    ''' rely on.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds "SELECT distinct [TOP n ]text as text ,value  as value From table" from the query
    ''' string. For example, tableName=project, textFld=project_name, valueFld=project_id and
    ''' maxRowDisplayCount=20 give "SELECT distinct TOP 20 project_name as text ,project_id  as
    ''' value From project", which also passes lf_IsListQuery. A missing name makes ToString throw.
    ''' </summary>
    Private Function lf_buildSQL(ByVal context As System.Web.HttpContext) As String
        Dim [sTop] As String
        Dim tblName As String = context.Request.QueryString("tableName").ToString
        Dim textFld As String = context.Request.QueryString("textFld").ToString
        Dim valueFld As String = context.Request.QueryString("valueFld").ToString

        ' The table may carry one "WHERE column = number" filter (aocommon.js ProjectTeams_Role).
        If Not lf_IsSqlName(tblName, True) OrElse Not lf_IsSqlName(textFld) OrElse Not lf_IsSqlName(valueFld) Then
            Throw New ArgumentException("Invalid table or field name.")
        End If

        Dim maxRows As Integer
        ' A missing, non-numeric, zero or negative count leaves sTop as Nothing, which joins as
        ' empty text, so no TOP is added.
        If Integer.TryParse(context.Request.QueryString("maxRowDisplayCount"), maxRows) AndAlso maxRows > 0 Then
            [sTop] = "TOP " & maxRows & " "
        End If
        lf_buildSQL = "SELECT distinct " & [sTop] & textFld & " as text ," & valueFld & "  as value From " & tblName
    End Function

    ''' <summary>
    ''' Accepts one or more dot-joined parts. Each part is either a bracketed run of letters,
    ''' digits, underscores and spaces, or a plain identifier starting with a letter or underscore.
    ''' With allowFilter, one trailing "WHERE part = integer" is also accepted, so "dbo.[Project
    ''' Role] WHERE role_type = -1" passes. Anything holding a semicolon, quote or comment mark
    ''' fails. Leading spaces fail and trailing spaces pass, because \z anchors the very end.
    ''' </summary>
    Private Shared Function lf_IsSqlName(ByVal name As String, Optional ByVal allowFilter As Boolean = False) As Boolean
        Dim part As String = "(\[[A-Za-z0-9_ ]+\]|[A-Za-z_][A-Za-z0-9_]*)"
        Dim filter As String = If(allowFilter, "(\s+WHERE\s+" & part & "\s*=\s*-?\d+)?", "")
        Return Regex.IsMatch(name, "^" & part & "(\." & part & ")*" & filter & "\s*\z", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>True for "SELECT [distinct] [TOP n] field as text, field as value From table", the table with
    ''' the filter lf_IsSqlName allows.</summary>
    Private Shared Function lf_IsListQuery(ByVal sql As String) As Boolean
        ' The lazy groups split at the first " as text" and at the " as value From" that follows;
        ' the rest is the table. Each piece must then pass lf_IsSqlName. For example, "SELECT TOP
        ' 5 a as text, b as value From t WHERE x = 3" yields text a, value b and table "t WHERE x
        ' = 3", which passes.
        Dim m As Match = Regex.Match(sql, "^\s*SELECT\s+(distinct\s+)?(TOP\s+\d+\s+)?(?<text>.+?)\s+as\s+text\s*,\s*(?<value>.+?)\s+as\s+value\s+From\s+(?<table>.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return m.Success AndAlso lf_IsSqlName(m.Groups("text").Value) AndAlso lf_IsSqlName(m.Groups("value").Value) AndAlso lf_IsSqlName(m.Groups("table").Value, True)
    End Function

    ''' <summary>
    ''' Stores the user's time and expense defaults in Session("UserTEPref"): the slip options of
    ''' user_hr ("Current Date", "Current User", project "Blank" or "PREV", slip type), is_te_prefilled
    ''' and user_table's project list format. "PREV" takes the project of the user's last slip.
    ''' </summary>
    Public Shared Sub SetsettingforTimeExpesne(ByVal rpage As System.Web.UI.Page)
        Dim setting As New TimeAndExpense.UserTESetting
        Dim userID As String = rpage.Session("gs_user_id") & ""
        Dim dt As New DataTable
        ' The LEFT JOIN still returns a row for a user with no user_hr record, with every slip
        ' option NULL, so the defaults below stay in place for that user.
        Using cmd As New SqlClient.SqlCommand("SELECT h.time_expense_slip_date_option, h.time_expense_slip_proj_option, h.time_expense_slip_emp_option, h.time_expense_slip_type_option, h.is_te_prefilled, u.time_project_vl_format FROM user_table u LEFT JOIN user_hr h ON h.user_id = u.user_id WHERE u.user_id = @user_id", New SqlClient.SqlConnection(New SQLNative().ConnectionString))
            ' Guid.Parse throws when the session has no user id or the id is not a GUID.
            cmd.Parameters.Add("@user_id", SqlDbType.UniqueIdentifier).Value = Guid.Parse(userID)
            Using da As New SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        ' Defaults used when there is no row or a column is empty: today's date, the user as
        ' employee, slip type Time, list format code 1 and a blank project.
        setting.time_expense_slip_date = Today
        setting.time_expense_slip_emp = Guid.Parse(userID)
        setting.time_expense_slip_type = "Time"
        setting.time_project_vl_format_Code = 1
        setting.defaultProject = "Blank"
        setting.flagIsCurrentDate = True
        If dt.Rows.Count > 0 Then
            Dim dr As DataRow = dt.Rows(0)
            If dr("time_expense_slip_type_option") & "" <> "" Then setting.time_expense_slip_type = dr("time_expense_slip_type_option")
            If dr("time_expense_slip_proj_option") & "" <> "" Then setting.defaultProject = dr("time_expense_slip_proj_option")
            ' Any stored value other than "Current Date" turns the current-date flag off.
            If dr("time_expense_slip_date_option") & "" <> "" Then setting.flagIsCurrentDate = (dr("time_expense_slip_date_option") = "Current Date")
            If Not IsDBNull(dr("time_project_vl_format")) Then setting.time_project_vl_format_Code = CByte(dr("time_project_vl_format"))
            ' Only "1" counts as prefilled. NULL becomes "" and gives False.
            setting.flag_prefilledTE = (dr("is_te_prefilled") & "" = "1")
        End If
        setting.time_project_vl_format = Time_Expense.gf_GetProjectDisplayListFormat(setting.time_project_vl_format_Code)
        ' Format codes 2 and 3 order the project list by number. Every other code, including the
        ' default 1, orders it by name.
        setting.time_project_vl_orderBy = If(setting.time_project_vl_format_Code = 2 OrElse setting.time_project_vl_format_Code = 3, "project_number", "project_name")
        If setting.defaultProject = "PREV" Then
            ' "PREV" looks up the project of the user's most recent slip. An empty result leaves
            ' the project unset.
            Dim lastProject As String = lf_CheckUserProject(rpage, userID)
            If lastProject <> "" Then
                setting.time_expense_slip_proj_id = Guid.Parse(lastProject)
                Dim q As New SQLNative
                q.AddParameter("@project_id", SqlDbType.UniqueIdentifier, setting.time_expense_slip_proj_id)
                ' Appending "" turns a missing name into an empty string.
                setting.time_expense_slip_proj_name = q.ExecuteScalar("SELECT project_name FROM project WHERE project_id = @project_id") & ""
            End If
        End If
        rpage.Session("UserTEPref") = setting
    End Sub

    ''' <summary>
    ''' With no projectid, returns the project of the user's newest time_expense row by create_date,
    ''' provided that project has at least one project_member row for any member. With a projectid,
    ''' returns it only when the user is a member of that project.
    ''' </summary>
    Private Shared Function lf_CheckUserProject(ByVal senderPage As System.Web.UI.Page, ByVal userid As String, Optional ByVal projectid As String = "") As String
        Dim sql, retval As String
        If String.IsNullOrEmpty(projectid.Trim()) Then
            sql = "select top (1) p.project_id from time_expense te inner join project p on p.project_id=te.project_id  inner join project_member pm on pm.project_id=p.project_id  where te.user_id='" & Replace(userid, "'", "''") & "'  order by te.create_date desc"
        Else
            sql = " SELECT Project_id FROM project_member WHERE project_member.project_id ='" & Replace(projectid.Trim, "'", "''") & "' AND project_member.user_id ='" & Replace(userid, "'", "''") & "'"
        End If
        retval = gf_ExecuteQueryScalar(sql, senderPage.Session("cnGlobal"))
        ' A Nothing result from the query becomes an empty string, so callers test for "".
        If retval Is Nothing Then retval = String.Empty
        Return retval
    End Function

End Class
