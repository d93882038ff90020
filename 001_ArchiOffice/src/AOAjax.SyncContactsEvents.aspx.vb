Partial Public Class AOAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds one SQL query for the session user's contacts that are flagged for sync, runs it and
    ''' hands the table to fp_MakeMERFileString. The optional contact id and the last-sync date only
    ''' choose which filters are appended, and the client name only chooses which sync id column is
    ''' read.
    ''' </summary>
    Private Function fp_FindContactsToSync(ByRef pMacContacts_Client As String, ByRef pAttachments_Path As String, ByRef pLastSyncDate As String, Optional ByRef pContactID As String = "", Optional ByRef pTimeDiffInSeconds As Double = 0) As String

        Dim ls_Sql As String
        Dim ls_MERContacts As String
        Dim ldt_Contacts As DataTable

        Try
            ls_Sql = ""

            ls_MERContacts = ""

            ls_Sql = "SELECT "
            ls_Sql = ls_Sql & "DISTINCT C.contact_id AS ID, "
            ' %SyncID% and %SyncIDName% are tokens, not SQL. They are swapped for a real column
            ' and alias at the end, after every filter has been appended, and the query cannot run
            ' until that swap is done.
            ls_Sql = ls_Sql & "%SyncID% " & vbTab & vbTab & "  " & vbTab & "  AS %SyncIDName%, "
            ' Style 101 renders the offset modify date as mm/dd/yyyy. The date and time columns
            ' both go through fp_MakeClientSpecficDateTime with pTimeDiffInSeconds, so they stay
            ' consistent with each other.
            ls_Sql = ls_Sql & "CONVERT(varchar," & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ",101) AS Modify_Date,"
            ' Style 9 output puts hh:mi:ss at positions 13 to 20 and the AM/PM marker at 25 to 26.
            ' A time of 3:07:09 PM therefore becomes "3:07:09 PM", with LTRIM removing the space
            ' that pads a single-digit hour.
            ls_Sql = ls_Sql & "LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8) + ' ' + substring(convert(varchar(30)," & fp_MakeClientSpecficDateTime("C.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2))  AS Modify_Time,"
            ' Path and attachments path are literal placeholders. They are filled from
            ' gs_ProductMode and the escaped pAttachments_Path once the query text is complete.
            ls_Sql = ls_Sql & "'%OPath%'             AS PATH, "
            ls_Sql = ls_Sql & "'%APath%'             AS Attachments_Path, "
            ls_Sql = ls_Sql & "NULL                  AS Attachments_Original, "
            ls_Sql = ls_Sql & "NULL                  AS Attachments_Encoded, "
            ls_Sql = ls_Sql & "'IPM.Contact'         AS Message_Class, "
            ls_Sql = ls_Sql & "A.company_name        AS Company," & vbTab
            ls_Sql = ls_Sql & "C.contact_name        AS File_As, "
            ls_Sql = ls_Sql & "A.salutation" & vbTab & "  " & vbTab & "  AS Sal, "
            ls_Sql = ls_Sql & "A.first_name          AS First_Name, "
            ls_Sql = ls_Sql & "A.last_name           AS Last_Name, "
            ls_Sql = ls_Sql & "A.middle_initial      AS Middle_Name, "
            ls_Sql = ls_Sql & "C.job_title           AS Job_Title, "
            ls_Sql = ls_Sql & "A.address1            AS Business_Address, "
            ls_Sql = ls_Sql & "A.city                AS Business_City, "
            ls_Sql = ls_Sql & "A.state" & vbTab & vbTab & vbTab & vbTab & "  AS Business_State, "
            ls_Sql = ls_Sql & "A.zip                 AS Business_Zip, "
            ls_Sql = ls_Sql & "A.country" & vbTab & vbTab & vbTab & "  AS Business_Country, "
            ls_Sql = ls_Sql & "C.misc_comments       AS Notes, "
            ls_Sql = ls_Sql & "C.contact_type" & vbTab & vbTab & "  AS Categories, "
            ' Each value subquery keeps only the communication with the lowest sort_order of its
            ' type for this address. TOP 1 picks a single row when two entries share that
            ' sort_order.
            ls_Sql = ls_Sql & "(SELECT TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 2 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 2)) AS Business_Fax, "
            ls_Sql = ls_Sql & "(SELECT TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 3 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 3)) AS BusinessHomePage, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1)) as Business_Phone1, "
            ' The second phone is the smallest sort_order above the minimum. With phone sort
            ' orders 1, 4 and 7, Phone1 reads order 1 and Phone2 reads order 4, and Phone2 is NULL
            ' when only one phone exists.
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1))) AS Business_Phone2, "
            ' One more nested minimum gives the third-lowest sort_order, so orders 1, 4 and 7 map
            ' to order 7 here. The same pattern repeats for Email2 and Email3.
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 1)))) AS Business_Phone3, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4))) AS Email2, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 4)))) AS Email3, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 CO.description FROM communications CO WHERE CO.address_id = A.address_id AND CO.system_type_id = 6 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 6)) AS Mobile_Phone, "
            ' Labels use the same ranking as the values they describe, so Phone1_Label belongs to
            ' Business_Phone1. The LEFT JOIN leaves a label NULL when the communication type has
            ' no preference row.
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1)) as Phone1_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1))) AS Phone2_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 1 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 1 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 1 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 1)))) AS Phone3_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4)) as Email1_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4))) AS Email2_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 4 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 4 AND CO2.sort_order > (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4 AND CO3.sort_order > (SELECT MIN(CO4.sort_order) from communications CO4 WHERE CO4.address_id = A.address_id and CO4.system_type_id = 4)))) AS Email3_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 2 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 2)) AS Fax_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 3 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 3)) AS URL_Label, "
            ls_Sql = ls_Sql & "(SELECT  TOP 1 PCT.description FROM communications CO LEFT JOIN pref_communication_types PCT ON CO.communication_type_id = PCT.communication_type_id WHERE CO.address_id = A.address_id AND CO.system_type_id = 6 AND CO.sort_order = (SELECT MIN(CO2.sort_order) from communications CO2 WHERE CO2.address_id = A.address_id and CO2.system_type_id = 6)) AS Mobile_Label, "
            ls_Sql = ls_Sql & "A.tab_name AS Address_Label "
            ls_Sql = ls_Sql & "FROM "
            ' Only contacts listed for this user in user_sync_contact are read. Each synced
            ' address gives its own row, because DISTINCT only drops rows that are equal in every
            ' column.
            ls_Sql = ls_Sql & "[user_sync_contact] USC "
            ls_Sql = ls_Sql & "INNER JOIN [contact] C "
            ls_Sql = ls_Sql & "ON USC.contact_id = C.contact_id "
            ls_Sql = ls_Sql & "INNER JOIN [address] A "
            ls_Sql = ls_Sql & "ON C.contact_id = A.contact_id AND "
            ls_Sql = ls_Sql & "   A.sync_flag = 1"
            ' The LEFT JOIN keeps users who have no sync options row. In that case
            ' last_sync_contacts is NULL, which the incremental filter below treats as a reason to
            ' include the row.
            ls_Sql = ls_Sql & "LEFT JOIN [user_sync_options] USO "
            ls_Sql = ls_Sql & "ON USC.user_id = USO.user_id "
            ' The user id comes from the session and is trimmed. A missing session value makes
            ' ToString throw, and the error is handled by the Catch block.
            ls_Sql = ls_Sql & "WHERE USC.user_id = '" & System.Web.HttpContext.Current.Session("gs_user_id").ToString.Trim() & "' "
            ls_Sql = ls_Sql & "AND A.sync_flag=1 AND USC.flag_for_search=1 "

            ' A contact id narrows the query to a single contact. When a contact id is given, the
            ' last-sync filter below is skipped.
            If pContactID <> "" Then
                ' A non-numeric id is quoted with its single quotes doubled. A numeric id instead
                ' adds a condition that matches only rows whose contact id is NULL.
                If Not IsNumeric(pContactID) Then
                    ls_Sql = ls_Sql & "AND USC.Contact_Id='" & pContactID.Replace("'", "''") & "' "
                Else
                    ls_Sql = ls_Sql & "AND USC.Contact_Id IS NULL "
                End If
            End If

            ' The incremental filter is added only when no contact id was passed and the date
            ' parses after conversion. The passed date itself is never put into the SQL, because
            ' the comparison uses the stored last_sync_contacts. A NULL on either modify date or
            ' on the stored sync date includes the row.
            If pContactID = "" AndAlso pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) = True Then
                ls_Sql = ls_Sql & "AND ((C.modify_date > USO.last_sync_contacts OR A.modify_date > USO.last_sync_contacts) OR (C.modify_date IS NULL OR A.modify_date IS NULL OR USO.last_sync_contacts IS NULL)) "
            End If

            ' Only the exact string "Entourage" selects the Entourage sync id. Any other value,
            ' including an empty one, reads the Apple sync id column.
            If pMacContacts_Client = "Entourage" Then
                ls_Sql = ls_Sql.Replace("%SyncID%", "USC.sync_id_entourage")
            Else
                ls_Sql = ls_Sql.Replace("%SyncID%", "USC.sync_id_apple")
            End If

            ' The alias token must be replaced as well, otherwise the literal %SyncIDName% would
            ' remain in the query.
            ls_Sql = ls_Sql.Replace("%SyncIDName%", "SyncID")
            ls_Sql = ls_Sql.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))
            ls_Sql = ls_Sql.Replace("%OPath%", gs_ProductMode)

            ' The placeholders have all been replaced by this point, so the text sent to the
            ' database is complete SQL.
            ldt_Contacts = TypeHelper.gf_GetDataTable(ls_Sql)

            ls_MERContacts = fp_MakeMERFileString(ldt_Contacts)

            Return ls_MERContacts

        Catch ex As Exception
            ' After logging, the function returns Nothing, since no return value was assigned
            ' before the exception.
            Call fp_LogSyncError(ex, "fp_FindContactsToSync", "", "", "")
        End Try

    End Function

    ''' <summary>
    ''' Builds and runs the query for the user's synced events, then fills in the Attendees and
    ''' Attachments_Original columns row by row with one query per event for each. The finished
    ''' table goes to fp_MakeMERFileString.
    ''' </summary>
    Private Function fp_FindEventsToSync(ByRef pMacEvents_Client As String, ByRef pAttachments_Path As String, ByRef pLastSyncDate As String, Optional ByRef pEventID As String = "", Optional ByRef pTimeDiffInSeconds As Double = 0) As String

        Dim ls_Sql As String
        Dim ls_MEREvents As String
        Dim ldt_Events As DataTable
        Dim li_cnt As Integer
        Dim ldt_Attendees As DataTable
        Dim ls_Attendees As String
        Dim li_cnt2 As Integer
        Dim ldt_Attachments As DataTable
        Dim li_cnt3 As Integer
        Dim li_cnt4 As Integer
        Dim ls_Attachments As String

        Try
            ' Setting the return value to "" first means an exception caught below makes the
            ' function return an empty string rather than Nothing.
            fp_FindEventsToSync = ""

            ls_Sql = ""
            ls_MEREvents = ""

            ls_Sql = ""
            ls_Sql = ls_Sql & "SELECT "
            ls_Sql = ls_Sql & "DISTINCT US.event_id    AS ID, "
            ' The quoted alias ends up as 'SyncID' after the token replacement further down, which
            ' matches the unquoted alias used for contacts.
            ls_Sql = ls_Sql & "%SyncID%                AS '%SyncIDName%', "
            ls_Sql = ls_Sql & "CONVERT(varchar," & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ",101) AS Modify_Date,"
            ls_Sql = ls_Sql & "LTRIM(substring(convert(varchar(20), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 13, 8)) + ' ' + substring(convert(varchar(30), " & fp_MakeClientSpecficDateTime("E.modify_date", pTimeDiffInSeconds) & ", 9), 25, 2)  AS Modify_Time,"
            ls_Sql = ls_Sql & "'%OPath%'                AS PATH, "
            ls_Sql = ls_Sql & "'%APath%'               AS Attachments_Path, "
            ' Attachments_Original and Attendees start as empty strings so that later loops have a
            ' column to overwrite for each event. Events with nothing to add keep the empty value.
            ls_Sql = ls_Sql & "''" & vbTab & "                AS Attachments_Original, "
            ls_Sql = ls_Sql & "NULL                    AS Attachments_Encoded, "
            ls_Sql = ls_Sql & "'IPM.Appointment'       AS Message_Class, "
            ls_Sql = ls_Sql & "CASE  "
            ' When project_id is not the all-zero GUID, the subject is prefixed with the project
            ' number and name, giving for example "[P100][Library]: Kickoff". Otherwise it is the
            ' plain event name.
            ls_Sql = ls_Sql & "WHEN E.project_id <> '00000000-0000-0000-0000-000000000000' THEN '[' + P.project_number + '][' + P.project_name + ']: ' + E.name  "
            ls_Sql = ls_Sql & "ELSE E.name "
            ls_Sql = ls_Sql & "END AS Subject,"
            ' Start and end combine style 101 with the same style 9 time slicing used for
            ' Modify_Time, giving "mm/dd/yyyy h:mi:ss AM". Unlike Modify_Date, these columns are
            ' not passed through the time-offset helper.
            ls_Sql = ls_Sql & "CONVERT(varchar,E.start_datetime,101) + ' ' +  " '150306 added
            ls_Sql = ls_Sql & " LTRIM(substring(convert(varchar(20), E.start_datetime, 9), 13, 8)) + ' ' + substring(convert(varchar(30),E.start_datetime, 9), 25, 2) AS StartDate, "
            ls_Sql = ls_Sql & "CONVERT(varchar,E.end_datetime,101) + ' ' +  " '150306 added
            ls_Sql = ls_Sql & " LTRIM(substring(convert(varchar(20), E.end_datetime, 9), 13, 8)) + ' ' + substring(convert(varchar(30), E.end_datetime, 9), 25, 2) AS EndDate, "
            ' Converting to DECIMAL(10,0) rounds the duration to a whole number, so 30.6 becomes
            ' 31.
            ls_Sql = ls_Sql & "CONVERT(DECIMAL(10,0),E.duration) AS Duration, "
            ls_Sql = ls_Sql & "E.description           AS Body, "
            ' Only a flag value of 1 gives '1'. A value of 0, any other value and NULL all give
            ' '0'.
            ls_Sql = ls_Sql & "CASE E.flag_all_day_event "
            ls_Sql = ls_Sql & "WHEN 1 THEN '1' "
            ls_Sql = ls_Sql & "ELSE '0' "
            ls_Sql = ls_Sql & "END AS FullDay, "
            ls_Sql = ls_Sql & "''          " & vbTab & vbTab & vbTab & "AS Attendees "
            ls_Sql = ls_Sql & "FROM "
            ls_Sql = ls_Sql & "[user_sync_event] US "
            ls_Sql = ls_Sql & "INNER JOIN [event] E "
            ls_Sql = ls_Sql & "ON US.event_id = E.event_id "
            ls_Sql = ls_Sql & "LEFT JOIN [user_table] U "
            ls_Sql = ls_Sql & "ON US.user_id = U.user_id "
            ls_Sql = ls_Sql & "LEFT JOIN [contact] C "
            ls_Sql = ls_Sql & vbTab & "ON U.contact_id = C.contact_id "
            ls_Sql = ls_Sql & "LEFT JOIN [user_sync_options] USO "
            ls_Sql = ls_Sql & "ON U.user_id = USO.user_id "
            ' The LEFT JOIN keeps events that have no matching project row.
            ls_Sql = ls_Sql & "LEFT JOIN project P "
            ls_Sql = ls_Sql & "ON E.project_id = P.project_id "
            ls_Sql = ls_Sql & "WHERE "
            ' Only events linked to the session user and flagged for search are returned.
            ls_Sql = ls_Sql & "US.user_id = '" & System.Web.HttpContext.Current.Session("gs_user_id").ToString.Trim() & "' AND US.flag_for_search=1 "

            ' An event id limits the query to that event, and as with contacts it turns off the
            ' incremental filter.
            If pEventID <> "" Then
                ls_Sql = ls_Sql & " AND US.event_id ='" & pEventID.Replace("'", "''") & "' "
            End If

            ' The incremental rule is the same as for contacts. The stored last_sync_events is
            ' compared, and NULL on either side includes the event.
            If pEventID = "" AndAlso pLastSyncDate <> "" AndAlso IsDate(ConvertToUSDateFormat(pLastSyncDate)) = True Then
                ls_Sql = ls_Sql & "AND ((E.modify_date > USO.last_sync_events) OR (E.modify_date IS NULL OR USO.last_sync_events IS NULL));"
            End If

            ' Only the exact string "Entourage" selects the Entourage sync id. Every other client
            ' value reads the Apple sync id.
            If pMacEvents_Client = "Entourage" Then
                ls_Sql = ls_Sql.Replace("%SyncID%", "US.sync_id_entourage")
            Else
                ls_Sql = ls_Sql.Replace("%SyncID%", "US.sync_id_apple")
            End If

            ls_Sql = ls_Sql.Replace("%SyncIDName%", "SyncID")
            ls_Sql = ls_Sql.Replace("%APath%", Replace(pAttachments_Path, "'", "''"))
            ls_Sql = ls_Sql.Replace("%OPath%", gs_ProductMode)

            ldt_Events = TypeHelper.gf_GetDataTable(ls_Sql)

            ' With no events, the empty or missing table goes straight to the formatter and the
            ' per-event loops are skipped.
            If ldt_Events Is Nothing OrElse ldt_Events.Rows.Count = 0 Then

                ls_MEREvents = fp_MakeMERFileString(ldt_Events)

                Return ls_MEREvents

            Else

                '''Create Attendees string for each event

                For li_cnt = 0 To ldt_Events.Rows.Count - 1

                    ' The attendee text is reset for each event, so one event's attendees never
                    ' carry over into the next.
                    ls_Attendees = ""

                    'Get the All Participants From [event_attendee] Table
                    ls_Sql = ""

                    ' The first half of the UNION finds attendees stored as users, reached through
                    ' their contact. The second half finds attendees stored as contacts. Both
                    ' return the first email of the contact's directory address, chosen by lowest
                    ' sort_order.
                    ls_Sql = ls_Sql & "SELECT DISTINCT(EA.user_id), CO.description "
                    ls_Sql = ls_Sql & "FROM [event] E "

                    ls_Sql = ls_Sql & "INNER JOIN [event_attendee] EA "
                    ls_Sql = ls_Sql & "ON E.event_id = EA.event_id "

                    ls_Sql = ls_Sql & "INNER JOIN [user_table] U "
                    ls_Sql = ls_Sql & "ON EA.user_id = U.user_id "

                    ls_Sql = ls_Sql & "INNER JOIN [contact] C "
                    ls_Sql = ls_Sql & "ON U.contact_id = C.contact_id "

                    ls_Sql = ls_Sql & "LEFT JOIN [address] A "
                    ls_Sql = ls_Sql & "ON C.contact_id = A.contact_id AND A.directory_flag = 1 "

                    ls_Sql = ls_Sql & "LEFT JOIN [communications] CO "
                    ls_Sql = ls_Sql & "ON A.address_id = CO.address_id AND CO.communication_id = (SELECT CO2.communication_id FROM communications CO2 WHERE CO2.address_id = A.address_id AND CO2.system_type_id = 4 AND CO2.sort_order = (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4)) "

                    ls_Sql = ls_Sql & "WHERE "
                    ls_Sql = ls_Sql & "E.event_id = " & ldt_Events.Rows(li_cnt).Item("ID") & " AND "
                    ls_Sql = ls_Sql & "EA.user_id IS NOT NULL "

                    ' UNION removes duplicate rows, so an attendee returned the same way by both
                    ' halves is listed once.
                    ls_Sql = ls_Sql & "UNION "

                    ls_Sql = ls_Sql & "SELECT DISTINCT(EA.contact_id), CO.description "
                    ls_Sql = ls_Sql & "FROM [event] E "

                    ls_Sql = ls_Sql & "INNER JOIN [event_attendee] EA "
                    ls_Sql = ls_Sql & "ON E.event_id = EA.event_id "

                    ls_Sql = ls_Sql & "INNER JOIN [contact] C "
                    ls_Sql = ls_Sql & "ON EA.contact_id = C.contact_id "

                    ls_Sql = ls_Sql & "LEFT JOIN [address] A "
                    ls_Sql = ls_Sql & "ON C.contact_id = A.contact_id AND A.directory_flag = 1 "

                    ls_Sql = ls_Sql & "LEFT JOIN [communications] CO "
                    ls_Sql = ls_Sql & "ON A.address_id = CO.address_id AND CO.communication_id = (SELECT CO2.communication_id FROM communications CO2 WHERE CO2.address_id = A.address_id AND CO2.system_type_id = 4 AND CO2.sort_order = (SELECT MIN(CO3.sort_order) from communications CO3 WHERE CO3.address_id = A.address_id and CO3.system_type_id = 4)) "

                    ls_Sql = ls_Sql & "WHERE "
                    ls_Sql = ls_Sql & "E.event_id = " & ldt_Events.Rows(li_cnt).Item("ID") & ""

                    'Load datatable with All Participants for specific event
                    ldt_Attendees = TypeHelper.gf_GetDataTable(ls_Sql)

                    ' A missing table leaves Attendees as the empty string. An empty table simply
                    ' runs the loop zero times.
                    If ldt_Attendees IsNot Nothing Then
                        'Loop through each of the participants
                        For li_cnt2 = 0 To ldt_Attendees.Rows.Count - 1

                            ' Column 1 is the email description. A NULL email adds nothing, so
                            ' attendees A, one without email, and B give "A,,B".
                            ls_Attendees = ls_Attendees & ldt_Attendees(li_cnt2).Item(1) & ""
                            'Append a delimiter to each attendee
                            ls_Attendees = ls_Attendees & ","

                        Next

                        'Strip off the last comma
                        If ls_Attendees <> "" AndAlso ls_Attendees.IndexOf(",") > -1 Then
                            ' Only the trailing comma is removed, turning "A,B," into "A,B". The
                            ' column is written only when at least one attendee was appended.
                            ls_Attendees = ls_Attendees.Remove(ls_Attendees.LastIndexOf(","))
                            ldt_Events.Rows(li_cnt).Item("Attendees") = ls_Attendees
                        End If

                    End If

                Next li_cnt

                'Get the Attachment for Each Event
                For li_cnt3 = 0 To ldt_Events.Rows.Count - 1

                    ' Attachments are collected in a second pass over the same rows, after every
                    ' attendee string has been written.
                    ls_Attachments = ""
                    ls_Sql = ""

                    ls_Sql = ls_Sql & "SELECT "
                    ' Only file_name, column 0, is used to build the text. The other selected
                    ' columns are not read in this method.
                    ls_Sql = ls_Sql & "D.file_name, E.project_id, D.doc_path, D.document_id "
                    ls_Sql = ls_Sql & "FROM "
                    ls_Sql = ls_Sql & "[event_document] ED "
                    ls_Sql = ls_Sql & "INNER JOIN [document] D "
                    ls_Sql = ls_Sql & "ON ED.document_id = D.document_id "
                    ls_Sql = ls_Sql & "INNER JOIN [EVENT] E "
                    ls_Sql = ls_Sql & "ON ED.event_id = E.event_id "
                    ls_Sql = ls_Sql & "WHERE "
                    ls_Sql = ls_Sql & "ED.event_id = " & ldt_Events.Rows(li_cnt3).Item("ID") & ""

                    'Load datatable with All Attachments for specific event
                    ldt_Attachments = TypeHelper.gf_GetDataTable(ls_Sql)

                    ' A missing attachment table leaves Attachments_Original as the empty string
                    ' set in the query.
                    If ldt_Attachments Is Nothing Then

                    Else

                        ls_Attachments = ""

                        'Loop through each attachment and build attachments string
                        For li_cnt4 = 0 To ldt_Attachments.Rows.Count - 1
                            ' File names are joined with a comma and a space, unlike attendees,
                            ' which are joined with a bare comma.
                            ls_Attachments = ls_Attachments & ldt_Attachments(li_cnt4)(0) & ""

                            'Append a delimiter to each attachment
                            ls_Attachments = ls_Attachments & ", "

                        Next

                        'Strip off the last comma
                        If ls_Attachments <> "" AndAlso ls_Attachments.IndexOf(", ") > -1 Then
                            ' LastIndexOf finds the trailing separator even when a file name
                            ' itself contains ", ". For example, "a.pdf, b.doc, " becomes "a.pdf,
                            ' b.doc".
                            ls_Attachments = ls_Attachments.Remove(ls_Attachments.LastIndexOf(", "))
                            ldt_Events.Rows(li_cnt3).Item("Attachments_Original") = ls_Attachments
                        End If

                    End If

                Next li_cnt3

                ' By this point every event row holds its attendee and attachment text, and the
                ' whole table is formatted in a single call.
                ls_MEREvents = fp_MakeMERFileString(ldt_Events)

                Return ls_MEREvents

            End If

        Catch ex As Exception
            ' The error is logged under this label, and the function returns the empty string set
            ' at its start.
            Call fp_LogSyncError(ex, "fp_fincEventsToSync", "", "", "")
        End Try

    End Function

End Class
