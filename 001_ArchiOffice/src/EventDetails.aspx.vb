Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.Page
Imports System.Globalization

''' <summary>
''' Code-behind for the event details page. It loads one calendar event named by pEventID into the
''' form, builds three attendee grids (current attendees, project contacts, project team) and saves
''' new or changed events through clsEvents. ViewState("Mode") tracks the page state: "New" on first
''' load, "Edit" when pEventID is given, and "Update" after a new event is saved; lnkSave_Click
''' inserts only when the mode is "New". ViewState("sEventID") holds the integer event id that every
''' attendee query and delete uses, and Session("CalenderSec") is a string of "0"/non-"0" flags
''' indexed by position.
''' </summary>
Public Class EventDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared, so one value serves every request in the application. Only fp_GetEventDetailsInGrid
    ''' reads it, to choose ASC or DESC. No member here assigns it, so it stays False and that sort
    ''' is DESC.
    ''' </summary>
    Private Shared toggle As Boolean
    ''' <summary>
    ''' Column name used to sort the view in fp_GetEventDetailsInGrid; "Description" matches the
    ''' first column added to its DataTable.
    ''' </summary>
    Private sortfield As String = "Description"
    Private objEvents As clsEvents
    Private duration As TimeSpan
    ''' <summary>
    ''' created_by_id of the requested event, read in Page_Load. Page_PreRender compares it with the
    ''' session user id to decide whether to lock the form; an empty value (no pEventID) skips that
    ''' lock entirely.
    ''' </summary>
    Private fsEventCreatedUserID As String = ""
    ''' <summary>
    ''' Set by fp_FillDetails to the one-row detail table; as an instance field it lives only for
    ''' the current request.
    ''' </summary>
    Private tblEventDetails As DataTable = Nothing

    ''' <summary>
    ''' Runs on every request in this order: session check, creator-based view permission,
    ''' date-format setup, then either the first-load fill (dropdowns, event details, attendee
    ''' grids) or the postback status-label restore, and finally the assign-link security and the
    ''' first-load page-view log. Handlers for control events run after this, so they see the
    ''' controls already filled here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ls_sql As String
        Dim ls_flag_sync_txt As String
        Dim ls_status As String


        ' A logged-in session stores its own SessionID under "ID". On a mismatch the timeout
        ' message is written and Response.End stops the request, so nothing below runs for an
        ' expired session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)


            Response.End()
        End If

        ' Copies the session mode to a hidden field for client script.
        hdnAOMode.Value = Session("Mode")

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Request.Params("pEventID") Is Nothing AndAlso _
         Request.Params("pEventID").ToString.Trim <> "" Then

            ' Val takes the leading number of pEventID ("12abc" gives 12, text with no digits
            ' gives 0), so only a number reaches the SQL text. The scalar is the creator's id as a
            ' string, compared below with the session user id.
            fsEventCreatedUserID = mdlData.gf_ExecuteQueryScalar("SELECT created_by_id FROM event" & _
            " WHERE event_id = " & Val(Request.Params("pEventID")) & ";", Session("cnGlobal"))

            'Security Check: If the Event Id is NOT created by the logged in user and the Logged in user has no
            '                security to VIEW the details (Cal Profile security), disable the CONTENT page.
            If Session("CalenderSec")(9) = "0" And _
             fsEventCreatedUserID <> (Session("gs_user_id").ToString & "") Then

                ' Flag 9 is checked only when the viewer is not the creator. The request then ends
                ' with the permission text, so the rest of the page is never built.
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert Message", "<script language=Javascript> ShowSecurityMessage('View Event Details (others)', 'Calendar') </script>")
                Response.Write("You do not have following security permission 'View Event Details (others)'. Please contact your System Administrator")
                Response.End()

                'Security Check: If the Event Id is created by the logged in user and the Logged in user has no
                '                security to VIEW the details (Cal Profile security), disable the CONTENT page.
            ElseIf Session("CalenderSec")(8) = "0" And _
                fsEventCreatedUserID = (Session("gs_user_id").ToString & "") Then

                Response.Write("You do not have following security permission 'View Event Details (personal)'. Please contact your System Administrator")
                Response.End()
            End If
        Else
            ' No event requested: the empty creator id makes Page_PreRender skip its read-only
            ' lock.
            fsEventCreatedUserID = ""
        End If


        '+-------------------------------------------------
        'Bind date picker formatting
        '+------------------------------------------------
        AOCulture.gf_AddDateFormatInfo(Me)
        ' Strips the display format from txtDate so the server code that follows reads a plain
        ' date. Page_PreRender applies the format again when it runs as the real PreRender
        ' (pFinalCall True).
        AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtDate)

        ' Runs on every request, not only the first. With no pEventID, Val gives 0 and the query
        ' looks up event 0. lnkSave_Click treats a value of nothing, "" or "0" as a non-repeating
        ' event, and Page_PreRender passes this value to the repeat-event popup.
        hdnRepeating.Value = mdlData.gf_ExecuteQueryScalar("SELECT event_recurrence_id FROM event WHERE event_id = " & Val(Request.Params("pEventID")) & ";", Session("cnGlobal"))
        If Not IsPostBack Then

            '------------------------------------------------------------
            'Populate syncoption value acc toroutlook
            '----------------------------------------------------------
            If InStr(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT"), "Mac OS X") Then
                ' Only for Mac OS X user agents: the user's mac_events_client sync setting becomes
                ' the caption of the Outlook checkbox.
                ls_flag_sync_txt = "SELECT mac_events_client FROM [user_sync_options] WHERE user_id = '" & Session("gs_User_ID") & "';"
                ls_flag_sync_txt = mdlData.gf_ExecuteQueryScalar(ls_flag_sync_txt, Session("cnGlobal"))

                chkOutlook.Text = ls_flag_sync_txt
            End If

            '---------------------------
            ' Here i am Disabling ddpjmember control if security not Full Access
            '--------------------------------------------------------------------------------------------------------

            If Session("CalenderSec")(0) = "0" Then
                hdnChkassignuser.Value = "false"
            Else
                hdnChkassignuser.Value = "true"
            End If

            '--------------------------
            ' Here i am Disabling Delete if security not Full Access
            '--------------------------------------------------------------------------------------------------------

            If Session("CalenderSec")(3) = "0" Then
                HiddenDeleteAttendee.Value = "false"
            Else
                HiddenDeleteAttendee.Value = "true"
            End If

            '------------------------------------------------------------------
            'Fill combos
            '------------------------------------------------------------------------------------------------------------
            chkActiveOnly.Checked = gf_GetSettings(Session("gs_user_id").ToString, "ACTIVE_EVENT_FLAG", False, "String")

            ' Fills both DDProjectID and ddProjectName from one query. On this first call Mode is
            ' not yet "Edit", so an inactive project of the event is not added.
            fp_FillDropDowns(DDProjectID)

            '-------------------------------------------------
            ' Fill Type DropDownList.
            '-------------------------------------------------
            fp_FillDropDowns(DDType)

            If Not Request.QueryString("pEventType") Is Nothing AndAlso _
                Request.QueryString("pEventType") <> "" Then

                ' FindByText returns Nothing when no type has that text, and IndexOf(Nothing)
                ' gives -1. The handler is then called directly so the status label matches the
                ' preselected type.
                DDType.SelectedIndex = DDType.Items.IndexOf(DDType.Items.FindByText(Request.QueryString("pEventType")))
                DDType_SelectedIndexChanged(Nothing, Nothing)

            End If
            '-------------------------------------------------
            ' Fill Time DropDownList.
            '-------------------------------------------------
            PopulateValueListWithTimes()
            '-------------------------------------------------
            'Populate data in Documents DataGrid
            '-------------------------------------------------
            AssignSampleDataToDocs()

            '--------------------------------------------------------
            ' Call fp_FillAssignedDocuments to display the 
            ' docments for the selected EVENT
            '------------------------------------------------------
            fp_fillAssignedDocuments()

            '-------------------------------------------------
            ' Add Javascript Attributes to controls.
            '-------------------------------------------------
            fp_AttachJavascriptAttributes()

            '-------------------------------------------------
            'Have to set mode to New for first load, in case if user
            'does not add anything in the page so that it could create
            'the save a new record. .ie will not get a postback event
            'so mode will.
            '-------------------------------------------------
            ViewState("Mode") = "New"
            ' The repeat link stays off until an event id exists; the Edit branch below and a
            ' successful new save turn it on.
            LnkRepeatEvent.Enabled = False


            If Not Request.Params("pEventID") Is Nothing AndAlso _
                Request.Params("pEventID").ToString.Trim <> "" Then
                ' Setting "Edit" before the refill below is what lets fp_FillDropDowns add the
                ' event's own project to an active-only list.
                ViewState("Mode") = "Edit"

                '-------------------------------------------------
                ' Function to display selected Events Data.
                '-------------------------------------------------
                fp_FillDetails(Request.Params("pEventID"))

                ' fp_FillDetails has just set hdnEventId and Mode is "Edit". Refilling now brings
                ' in the event's project even if it is no longer active. For example, an event
                ' tied to a closed project would be missing from the first, active-only fill.
                If chkActiveOnly.Checked And (hdnEventId.Value <> String.Empty And DDProjectID.SelectedValue <> String.Empty) Then
                    fp_FillDropDowns(DDProjectID)
                End If

                ' Normalises the id through Val, so "0012" is stored as "12". Every later attendee
                ' query and delete uses this value.
                ViewState("sEventID") = Val(Request.Params("pEventID")).ToString

                LnkRepeatEvent.Enabled = True
                'Pass the picked attendees to the Assign Team and Assign Contact grids
                Assign_DatasourcesToAssignGrids()
            End If

        Else
            ' Client script can post "BindDocumentGrid" as the event source to rebind the
            ' documents grid, for example after documents are assigned in another window.
            If Request.Form(postEventSourceID).Trim = "BindDocumentGrid" Then
                fp_fillAssignedDocuments()
            End If

            ' The status label is set by a startup script, and a startup script does not survive a
            ' postback, so it is registered again on every postback. When the box is checked and
            ' the type is neither To Do nor Milestone, ls_status stays Nothing and the label is
            ' written as empty text.
            If chkstatus.Checked = True Then

                If DDType.SelectedItem.Text = "To Do" Then
                    ls_status = "Done"
                End If
                If DDType.SelectedItem.Text = "Milestone" Then
                    ls_status = "Achieved"
                End If
                If DDType.SelectedItem.Text = "Appointment" Then
                    ls_status = ""
                    chkstatus.Visible = False
                Else
                    ' Example: checkbox checked and type "Milestone" gives the label "Achieved";
                    ' an unchecked To Do gives "Pending" through the Else branch below.
                    restoreStatus(ls_status)
                End If

            Else
                If DDType.SelectedItem.Text = "Appointment" Then
                    ls_status = ""
                    chkstatus.Visible = False
                Else
                    ls_status = "Pending"
                    chkstatus.Visible = True
                    restoreStatus(ls_status)
                End If
            End If

        End If ''end (NOT, Ispostabck)

        ' The hours box is read-only in the browser, but a read-only input is still posted, so
        ' lnkSave_Click can still read txtHrs.Text.
        txtHrs.Attributes.Add("readonly", "readonly")

        '-----------------------------------------------------------------
        'Disable all assign buttons if user does not have full access
        '-----------------------------------------------------------------
        If Session("CalenderSec")(0) = "0" Then
            ' Without full access the assign-others link loses both its enabled state and its
            ' click script. Page_PreRender re-enables it outside New mode but gives it only a
            ' security-message script while flag 0 is "0".
            LnkAssignOthersC.Enabled = False
            LnkAssignOthersC.Attributes.Remove("OnClick")


        End If


        If Not IsPostBack Then
            ' Logged only on first load. In New mode sEventID has not been set yet, so no event id
            ' is logged.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Calendar, "EventDetails", ViewState("sEventID"))
        End If
    End Sub

    Private Sub downLoadFile(ByVal filename As String)
        Try
            Document.gf_DownloadFile(Me, filename, "")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Keeps maxLength - 3 characters and appends " ..." (four characters), so a cut result is
    ''' maxLength + 1 long. Example: "abcdefghij" with maxLength 8 gives "abcde ..." (9 characters).
    ''' maxLength must be at least 3, or Substring raises ArgumentOutOfRangeException.
    ''' </summary>
    Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            'Take the length you want of the string and append the "..."
            Return strText.Substring(0, maxLength - 3) & " ..."
        Else
            Return strText
        End If

    End Function

    ''' <summary>
    ''' Rebinds all three attendee grids from sEventID and the selected project, then refreshes the
    ''' slip link. With no event id, or no project, the added "1=2" conditions make the matching
    ''' query return no rows, so the grids render empty rather than fail. It is called after every
    ''' change that affects attendees or the project.
    ''' </summary>
    Private Sub Assign_DatasourcesToAssignGrids()
        Dim ds As DataTable
        Dim ldt_projectteammembers As DataTable
        Dim cmd As String
        Dim condition As String
        Dim where As String
        Dim sqlconn As SqlConnection

        'BUILD THE DYNAMIC WHERE CONDITION
        condition = "Select event_attendee_id, MAX(clc_user_name) AS clc_user_name, " & _
                    "MAX(EA.description) AS description, " & _
                    "MAX(CONVERT(VARCHAR(50), CASE WHEN EA.user_id IS NOT NULL OR EA.user_id <> '00000000-0000-0000-0000-000000000000' " & _
                    "THEN C.contact_id ELSE EA.contact_id END)) AS linkContact, " & _
                    "MAX(CONVERT(VARCHAR(50),EA.user_id)) AS user_id, " & _
                    "MAX(CASE WHEN EA.user_id IS NOT NULL OR EA.user_id <> '00000000-0000-0000-0000-000000000000' " & _
                    "THEN 'UserID' ELSE 'ContactType' END) as IDType, " & _
                    "MAX(CASE WHEN (E.start_datetime >= TBL.start_datetime AND E.start_datetime <= TBL.end_datetime) " & _
                    "OR (E.end_datetime >= TBL.start_datetime AND E.end_datetime <= TBL.end_datetime) " & _
                    "THEN 1 ELSE 0 END) AS clc_event_conflict " & _
                    " FROM event_attendee EA" & _
                    " LEFT JOIN event E ON E.event_id = EA.event_id " & _
                    "Left Join (" & _
                    "SELECT USER_ID, start_datetime, end_datetime " & _
                    "FROM event E" & _
                    " LEFT JOIN event_attendee EA ON E.event_id = EA.event_id WHERE "

        If Me.ViewState("sEventID") & "" = "" Then
            condition = condition & " 1=2"
        Else
            ' Excludes this event from its own conflict check; otherwise every attendee would
            ' overlap with it.
            condition = condition & " E.event_id <> " & Me.ViewState("sEventID")
        End If

        condition = condition & ") TBL ON TBL.user_id = EA.user_id" & _
                    " LEFT JOIN contact C ON EA.user_id = C.user_id " & _
                    " WHERE "

        If Me.ViewState("sEventID") & "" = "" Then
            condition = condition & " 1=2"
        Else
            ' Restricts the outer rows to this event's attendees.
            condition = condition & " EA.event_id = " & Me.ViewState("sEventID")
        End If
        condition = condition & " GROUP BY event_attendee_id"


        sqlconn = Session("cnGlobal")
        ds = gf_GetDataTable2(sqlconn, condition)

        gridEventAttendee.DataSource = ds
        gridEventAttendee.DataBind()

        ' EAID is non-null when the contact already attends this event, either directly by
        ' contact_id or through the user linked to the contact. The two halves are joined by
        ' UNION. gridProjectContacts_ItemDataBound reads that column to pre-check each row.
        cmd = "SELECT c.contact_id as contact_id,c.contact_name as contact_name, c.clc_contact_name_display ,pc.contact_role as contact_role, EAID"
        cmd = cmd & " from contact c inner join project_contact pc on c.contact_id=pc.contact_id "
        cmd = cmd & " LEFT JOIN ("
        cmd = cmd & " SELECT [contact_id] AS EAID FROM [event_attendee]"
        ' -1 stands in for a missing event id, so the attendee subquery needs no separate branch.
        cmd = cmd & " WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID"))
        cmd = cmd & " UNION "
        cmd = cmd & " SELECT contact.[contact_id] AS EAID FROM [event_attendee] INNER JOIN contact ON event_attendee.user_id = contact.user_id "
        cmd = cmd & " WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID"))
        cmd = cmd & " ) EA ON c.contact_id =  EA.EAID"

        cmd = cmd & " where "
        If DDProjectID.SelectedValue & "" = "" Then
            cmd = cmd & " 1=2 "
        Else
            ' The project GUID is wrapped in braces inside a quoted string; SQL Server accepts
            ' that form when converting to uniqueidentifier.
            cmd = cmd & "project_id='{" & DDProjectID.SelectedValue & "}'"
        End If
        cmd = cmd & ";"


        sqlconn = Session("cnGlobal")
        ldt_projectteammembers = gf_GetDataTable2(sqlconn, cmd)

        gridProjectContacts.DataSource = ldt_projectteammembers
        gridProjectContacts.DataBind()

        ' Project members with their logon and linked contact. EAID marks members who already
        ' attend, matched by user_id directly or through their contact.
        ' gridteam_projects_ItemDataBound uses it to pre-check the box.
        cmd = "select distinct ut.user_id,ut.user_logon,ut.project_default,pm.member_role,pm.project_id as ID, contact.contact_id, EAID "
        cmd = cmd + " from  project_member pm "
        cmd = cmd + " inner join user_table ut on ut.user_id=pm.user_id LEFT JOIN contact on ut.user_id = contact.user_id "

        cmd = cmd & " LEFT JOIN ("
        cmd = cmd & " SELECT [user_id] AS EAID FROM [event_attendee]"
        cmd = cmd & " WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID"))
        cmd = cmd & " UNION "
        cmd = cmd & " SELECT contact.[user_id] AS EAID FROM [event_attendee] INNER JOIN contact ON event_attendee.contact_id = contact.contact_id "
        cmd = cmd & " WHERE [event_id]=" & If(ViewState("sEventID") & "" = "", -1, ViewState("sEventID"))
        cmd = cmd & " ) EA ON ut.user_id =  EA.EAID"


        cmd = cmd & " where "
        If DDProjectID.SelectedValue & "" = "" Then
            cmd = cmd & " 1=2 "
        Else
            cmd = cmd & " pm.project_id='{" & DDProjectID.SelectedValue & "}'"
        End If
        cmd = cmd & ";"

        sqlconn = Session("cnGlobal")
        ldt_projectteammembers = gf_GetDataTable2(sqlconn, cmd)


        gridteam_projects.DataSource = ldt_projectteammembers
        gridteam_projects.DataBind()
        ' Must run after gridEventAttendee is bound, because the slip link reads that grid's item
        ' count.
        fp_SetSlipAttribute()
    End Sub
    Private Sub fp_checkConflict(ByVal tbl As Object)

        Dim dr As DataRow
        Dim ltb_conflict As DataTable
        Dim tblEventconflict As DataTable
        Dim cmd, sqlCmd, header, contact_id, clc_contact_name_display, description, type, sDate, eDate As String
        Dim ls_event_type_id, linktxt, contactid, ls_totalCount, lookup_id As String
        Dim linksql, sd, flag_all_day As String
        Dim ls_totDurations As Double
        Dim evenstartdate, eventenddate, eventdate, eventactualstartdate, eventactualenddate As Date
        Dim results As Boolean
        Dim userid, eachrow As Object
        Dim contactGuid As Guid
        Dim lb_IHholidayhours As Boolean
        Dim ln_IHholidayhour As Integer
        Dim ln_dholidayhours As Double
        Dim eventconflictdifidaily, eventconflictdifidaily_newhri As Double
        Dim uname As Object
        Dim linkcondition As String

        Try
            Dim dateCondition As String
            ltb_conflict = New DataTable
            tblEventconflict = New DataTable

            ltb_conflict = tbl


            linktxt = String.Empty
            linkcondition = " ea.contact_id "

            cmd = "select MIN(start_datetime) AS SDT, MAX(end_datetime) AS EDT FROM event e inner join event_attendee ea " & _
                   "on ea.event_id=e.event_id where ea.user_id ='" & Session("gs_user_id").ToString & "'"
            tblEventconflict = gf_GetDataTable2(clsEvents.Connection, cmd)
            If tblEventconflict Is Nothing Then GoTo endof
            evenstartdate = CDate(IIf(tblEventconflict.Rows(0)("SDT").ToString = "", Now, tblEventconflict.Rows(0)("SDT").ToString))
            eventenddate = CDate(IIf(tblEventconflict.Rows(0)("EDT").ToString = "", Now, tblEventconflict.Rows(0)("EDT").ToString))

            cmd = "SELECT  project_id, clc_project_number, clc_project_name, name, event_type_id, event_type, event_date, start_dateTime, end_datetime, created_by_id,"
            cmd = cmd & "start_time, end_time, all_day_event, (select COUNT(*) from user_sync_event usc where  usc.event_id=event.event_id and usc.user_id='" & Session("gs_user_id").ToString & "' and usc.flag_for_search=1) as flag_sync, flag_all_day_event,flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus, duration, description, rfi_id, submittal_id "
            cmd = cmd & " FROM event WHERE event_id = " & Val(Request.Params("pEventID"))
            tblEventconflict = gf_GetDataTable2(clsEvents.Connection, cmd)
            If tblEventconflict.Rows.Count = 0 Then GoTo endof

            If Not tblEventconflict Is Nothing Then

                Date.TryParse(tblEventconflict(0)("event_date").ToString, eventdate)
                Date.TryParse(tblEventconflict(0)("start_datetime").ToString, eventactualstartdate)
                Date.TryParse(tblEventconflict(0)("end_datetime").ToString, eventactualenddate)

                For Each eachrow In ltb_conflict.Rows
                    linktxt = String.Empty
                    If eachrow("IDType").ToString = "UserID" Then
                        linkcondition = " ea.user_id "
                    End If
                    If Guid.TryParse(eachrow("linkcontact").ToString, contactGuid) Then
                        sqlCmd = "select count(*) from event e inner join event_attendee ea on ea.event_id=e.event_id where " & linkcondition & "='" & contactGuid.ToString & "' and (e.start_datetime>='" & evenstartdate & "' or e.end_datetime<='" & eventenddate & "')"
                        linktxt = mdlData.gf_ExecuteQueryScalar(sqlCmd, Session("cnGlobal"))
                        If IsNumeric(linktxt) AndAlso Integer.Parse(linktxt) > 1 Then
                            eachrow("clc_event_conflict") = "1"
                        End If
                    End If
                Next
            End If
endof:

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Chooses the click script of the create-slip link. With no attendees, or no date, it only
    ''' shows an alert. Otherwise it counts attendees who are members of the selected project: up to
    ''' one (or an unknown count) opens the slip popup directly, and more than one shows a
    ''' confirmation dialog first.
    ''' </summary>
    Private Sub fp_SetSlipAttribute()
        Dim ls_SQL, ls_NoofRec As String
        'Setting enable/disable of Slip 

        If gridEventAttendee.Items.Count = 0 Then
            'If there are no project team members, the user will not be able to enter slips. 
            'See the message at the bottom of the slip screen/
            LnkCreateSlip.Attributes.Add("OnClick", _
                "javascript: alert('There are no project team members assigned to this event.');  return false;")

        ElseIf txtDate.Text.Trim = "" Then
            LnkCreateSlip.Attributes.Add("OnClick", _
                "javascript: alert('Please save date first.');  return false;")
        Else
            ls_SQL = "SELECT count(event_attendee.user_id) FROM event_attendee, project_member"
            ls_SQL = ls_SQL + " WHERE project_member.project_id = '" & DDProjectID.SelectedValue & "'" & _
            " AND event_attendee.event_id = " & ViewState("sEventID") & _
            " AND event_attendee.user_id = project_member.user_id;"

            ' The count query runs only when an event id exists. Without one the count stays ""
            ' and is handled like zero.
            If ViewState("sEventID") & "" <> "" Then
                ls_NoofRec = mdlData.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            Else
                ls_NoofRec = ""
            End If

            If ls_NoofRec = "" Or ls_NoofRec = "0" Or ls_NoofRec = "1" Then
                ' Example: project P and event 12 give the query argument "P+,12". The popup is
                ' then focused and the postback cancelled.
                LnkCreateSlip.Attributes.Add("OnClick", _
                    "javascript: var Nwnd= window.open('../Cal/CalendarSlips.aspx?arguments=" & DDProjectID.SelectedValue & "+," & ViewState("sEventID") & "','calenderslipDailogue','status=0,top=120,left=70,toolbar=0,width=630,height=350,scrollbars=0,resizable=0');Nwnd.focus(); return false;")

            Else
                LnkCreateSlip.Attributes.Add("OnClick", "javascript: ShowConfirmationDialog(this);  return false;")

            End If

        End If

    End Sub

    Private Sub fp_CheckAssigned(ByVal pgridAttendee As DataGrid, ByVal pgridOtherThanAttendee As DataGrid, ByVal ChkBxName As String, ByVal firstcellID As String)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim namesMatch As Boolean
        Try

            If pgridAttendee.Items.Count > pgridOtherThanAttendee.Items.Count Then
                For i = 0 To pgridAttendee.Items.Count - 1
                    If pgridOtherThanAttendee.Items.Count > 0 Then
                        For j = 0 To pgridOtherThanAttendee.Items.Count - 1
                            namesMatch = CType(pgridAttendee.Items(i).FindControl("txtclc_user_name"), TextBox).Text = CType(pgridOtherThanAttendee.Items(j).FindControl(firstcellID), TextBox).Text
                            If namesMatch = True Then
                                CType(pgridOtherThanAttendee.Items(j).FindControl(ChkBxName), CheckBox).Checked = True
                            End If
                        Next
                    End If
                Next
            Else
                For k = 0 To pgridOtherThanAttendee.Items.Count - 1
                    If pgridAttendee.Items.Count > 0 Then
                        For m = 0 To pgridAttendee.Items.Count - 1
                            namesMatch = CType(pgridAttendee.Items(m).FindControl("txtclc_user_name"), TextBox).Text = CType(pgridOtherThanAttendee.Items(k).FindControl(firstcellID), TextBox).Text
                            If namesMatch = True Then
                                CType(pgridOtherThanAttendee.Items(k).FindControl(ChkBxName), CheckBox).Checked = True
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_AttachJavascriptAttributes()
        '------------------------------------------------------------------------------------------------------------
        '15 : Onchange functionality of project dropdown OnChangeProjectID from javascriptfunctions.js added
        '------------------------------------------------------------------------------------------------------------
        DDProjectID.Attributes.Add("onchange", "javascript:OnChangeProjectID('1');")
    End Sub

    ''' <summary>
    ''' Copies one event row into the form: project, type, title, date, times, hours, flags, status
    ''' and notes. It also adds the RFI or submittal link and registers the client Save() call. An
    ''' id with no row leaves every control as it was. It relies on fp_FillDropDowns(DDType) having
    ''' run earlier in the same request, because it reads DDType.DataSource.
    ''' </summary>
    Private Sub fp_FillDetails(ByVal pEventID As Object)
        Dim ls_sql As String
        Dim ldt_Details As DataTable
        Dim dr As DataRow()
        Dim lb_found As Boolean
        Dim li_ctr As Integer
        Dim lc_selDisabled As Boolean
        Dim ldv_event_type As DataView
        Dim ldt_event_type As DataTable
        Dim ln_foundid As Integer

        ls_sql = "SELECT  project_id,"
        ls_sql = ls_sql + "clc_project_number,"
        ls_sql = ls_sql + "clc_project_name,"
        ls_sql = ls_sql + "name,"
        ls_sql = ls_sql + "event_type_id,"
        ls_sql = ls_sql + "event_type,"
        ls_sql = ls_sql + "event_date,"
        ls_sql = ls_sql + "start_dateTime,"
        ls_sql = ls_sql + "end_datetime,"
        ls_sql = ls_sql + "created_by_id,"
        ls_sql = ls_sql + "start_time,"
        ls_sql = ls_sql + "end_time,"
        ls_sql = ls_sql + "all_day_event,"
        ls_sql = ls_sql + " (select COUNT(*) from user_sync_event usc where  usc.event_id=event.event_id and usc.user_id='" & Session("gs_user_id").ToString & "' and usc.flag_for_search=1) as flag_sync, "
        ls_sql = ls_sql + "flag_all_day_event,flag_repeating_event,flag_progress_done,clc_flag_outlook,clc_eventstatus,"
        ls_sql = ls_sql + "duration,"
        ls_sql = ls_sql + "description "
        ls_sql = ls_sql + " ,rfi_id, submittal_id "
        ls_sql = ls_sql + " FROM event "
        ls_sql = ls_sql + " WHERE event_id = " & Val(pEventID) & ""

        ' The connection comes from clsEvents.Connection; the other queries here use
        ' Session("cnGlobal").
        ldt_Details = gf_GetDataTable2(clsEvents.Connection, ls_sql)

        If ldt_Details.Rows.Count = 0 Then
            'An Invalid EventID was entered.
        Else
            '15 : Set project id to project no and project name dropdown
            DDProjectID.SelectedValue = ldt_Details.Rows(0)("project_id").ToString
            ' Both project lists share project_id as their value, so one id selects the same
            ' project in each.
            ddProjectName.SelectedValue = ldt_Details.Rows(0)("project_id").ToString

            tblEventDetails = ldt_Details

            '-------------------------------------------------
            ' 1. Check if EventTypeID already exist in DropDown.
            '-------------------------------------------------
            dr = CType(DDType.DataSource, DataTable).Select("event_type_id = '" & ldt_Details.Rows(0)("event_type_id").ToString & "'")
            ' fp_FillDropDowns leaves Submittal and RFI types out of DDType, so events of those
            ' types arrive here. Their name is then looked up in event_type and added as an item,
            ' so the selection below can find the value.
            If dr Is Nothing OrElse dr.Length = 0 Then
                ldt_event_type = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), "SELECT * FROM event_type;")
                dr = ldt_event_type.Select("event_type_id = '" & ldt_Details.Rows(0)("event_type_id").ToString & "'")
                If Not dr Is Nothing AndAlso dr.Length > 0 Then
                    'This case should not happen since the v_event_type view does not return the inactive records.
                    '    Just in case:
                    'Append the inactive value to the DDType if it does not exist.
                    Dim myListItem As ListItem = New ListItem(dr(0)("name").ToString, dr(0)("event_type_id").ToString)
                    DDType.Items.Add(myListItem)
                Else
                    'If the Event Type does not exist in event_type table, the name is not known.
                    'So, dynamically loading it with Empty Name.
                    Dim myListItem As ListItem = New ListItem("", ldt_Details.Rows(0)("event_type_id").ToString)
                    ' An id missing from event_type still gets a blank-named item, so FindByValue
                    ' below does not return Nothing.
                    DDType.Items.Add(myListItem)
                End If

            End If
            '------------------------------------------------------------------------------------------------------------
            '8: LinkView submittal added if event created from a submittal
            '------------------------------------------------------------------------------------------------------------
            If (ldt_Details.Rows(0)("rfi_id") IsNot System.DBNull.Value AndAlso _
             CType(ldt_Details.Rows(0)("rfi_id"), Guid) <> Guid.Empty) Then

                lnkViewSubmittal.Style.Add("display", "block")

                lnkViewSubmittal.Text = "View RFI"

                lnkViewSubmittal.ToolTip = "View the RFI for this event"

                ' pEventID is JavaScript-string-encoded because it is placed inside the quoted URL
                ' of window.open.
                lnkViewSubmittal.Attributes("onclick") = "window.open('../Project/ProjectRFIDetailView.aspx?LogPage=Calendar&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" + HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) + "&EventID=" + HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) + "&RFI_ID=" + ldt_Details.Rows(0)("rfi_id").ToString + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');"

            Else
                If (ldt_Details.Rows(0)("submittal_id") IsNot System.DBNull.Value AndAlso _
                 CType(ldt_Details.Rows(0)("submittal_id"), Guid) <> Guid.Empty) Then

                    lnkViewSubmittal.Style.Add("display", "block")

                    lnkViewSubmittal.Text = "View Submittal"
                    lnkViewSubmittal.ToolTip = "View the Submittal for this event"

                    lnkViewSubmittal.Attributes("onclick") = "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Calendar&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" + HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) + "&EventID=" + HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) + "&submittalID=" + ldt_Details.Rows(0)("submittal_id").ToString + "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=109.5');"
                End If
            End If

            ' A DropDownList raises an error when more than one item is marked Selected, so the
            ' current selection is cleared before the event's type is marked.
            DDType.SelectedItem.Selected = False
            DDType.Items.FindByValue(ldt_Details.Rows(0)("event_type_id").ToString).Selected = True

            '-------------------------------------------------
            ' Assign Event Title.
            '-------------------------------------------------
            txtEventID.Text = ldt_Details.Rows(0)("name").ToString

            '-------------------------------------------------
            ' Assign Event Date.
            '-------------------------------------------------

            If ldt_Details.Rows(0)("event_date").ToString <> "" Then
                ' "d" is the short-date pattern of the current culture; Page_PreRender later
                ' applies the page's date format to this box.
                txtDate.Text = Format(CDate(ldt_Details.Rows(0)("event_date").ToString), "d")
            End If


            '7: Assign Event Start Time.
            '-------------------------------------------------
            If ldt_Details.Rows(0)("start_time").ToString <> "" Then
                ' 12-hour clock with AM/PM, for example 14:05 becomes "02:05 PM".
                txtStartTime.Text = Format(CDate(ldt_Details.Rows(0)("start_time").ToString), "hh:mm tt")


            End If
            '-------------------------------------------------
            ' Assign Event End Time.
            '-------------------------------------------------
            If ldt_Details.Rows(0)("end_time").ToString <> "" Then
                txtEndTime.Text = Format(CDate(ldt_Details.Rows(0)("end_time").ToString), "hh:mm tt")


            End If
            '-------------------------------------------------
            ' Assign Event Hours.
            '-------------------------------------------------
            txtHrs.Text = ldt_Details.Rows(0)("duration") & ""
            '-------------------------------------------------
            ' Assign Event AllDay flag.
            '-------------------------------------------------
            If ldt_Details.Rows(0)("flag_all_day_event") & "" = "1" Then
                ' All-day events get read-only time boxes; Page_PreRender in New mode also fills
                ' them with 12:00 AM and 24 hours.
                ChkAllDay.Checked = True
                txtStartTime.Attributes.Add("readonly", "true")
                txtEndTime.Attributes.Add("readonly", "true")
            Else
                ChkAllDay.Checked = False
                txtStartTime.Attributes.Remove("readonly")
                txtEndTime.Attributes.Remove("readonly")
            End If

            '-------------------------------------------------
            ' Assign Event outlook flag.
            '-------------------------------------------------
            If ldt_Details.Rows(0)("flag_sync") & "" = "1" Then
                ' flag_sync is the count of this user's user_sync_event rows for the event that
                ' have flag_for_search = 1. Only a count of exactly 1 checks the box; 0 or 2
                ' leaves it unchecked.
                chkOutlook.Checked = True
            Else
                chkOutlook.Checked = False
            End If

            If ldt_Details.Rows(0)("flag_repeating_event") & "" = "1" Then
                ' The hidden flag carries a trailing "&" after the digit, for example "1&", for
                ' client script to read.
                hdnchkflag.Value = "1" & "&"
            Else
                hdnchkflag.Value = "0" & "&"
            End If

            If ldt_Details.Rows(0)("flag_progress_done") & "" = "1" Then
                chkstatus.Checked = True
            Else
                chkstatus.Checked = False
            End If

            hdnSavedEvent_id.Value = pEventID.ToString

            ' Ordinary types show the checkbox and the stored status text. Submittal and RFI keep
            ' their stored status in ViewState for DDType_SelectedIndexChanged and hide the
            ' checkbox. An event whose type id equals the fixed GUID in the condition matches
            ' neither branch, so the checkbox keeps its current visibility.
            If ldt_Details.Rows(0)("event_type_id").ToString <> "00000003-0000-0000-0000-000000000000" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then
                chkstatus.Visible = True

                restoreStatus(ldt_Details.Rows(0)("clc_eventstatus").ToString)

            ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then
                ViewState("SUBRFIclc_eventstatus") = ldt_Details.Rows(0)("clc_eventstatus").ToString
                ' A blank or "Pending" stored status shows "Pending"; any other stored status
                ' shows an empty label.
                If (ViewState("SUBRFIclc_eventstatus") & "" = "" Or ViewState("SUBRFIclc_eventstatus") = "Pending") Then
                    restoreStatus("Pending")
                Else
                    restoreStatus("")
                End If

                chkstatus.Visible = False
            End If

            '-------------------------------------------------
            ' Assign Event Notes.
            '-------------------------------------------------
            txtDescription.Text = ldt_Details.Rows(0)("description") & ""


            ' Creator id for client script.
            hdnuserid.Value = ldt_Details.Rows(0)("created_by_id").ToString


            ' hdnEventId is what fp_FillDropDowns and Page_Load check to tell that an event is
            ' loaded. The startup script then calls the client Save() function.
            hdnEventId.Value = pEventID
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "key", "Save()", True)
        End If
    End Sub
    ''' <summary>
    ''' Fills one of the two lists, chosen by control ID. "DDProjectID" fills both project lists
    ''' (number and name) from one query, each with a blank first item. "DDType" fills the event
    ''' types without Submittal and RFI, in sort_order, and selects the first.
    ''' </summary>
    Private Sub fp_FillDropDowns(ByVal pDropDown As DropDownList)
        Dim ls_SQL As String = String.Empty
        Dim ls_TextField As String = String.Empty
        Dim ls_ValueField As String = String.Empty
        Dim ldt_Table As DataTable
        Dim vw_DropDownView As DataView

        Select Case pDropDown.ID

            Case "DDProjectID"

                ' --------------------------------------------------------------------------------------------------------------------------------
                ' If the calendar event is already assigned to the selected project but the project is not active now,
                ' still display the selected project in the drop list.
                ' --------------------------------------------------------------------------------------------------------------------------------
                If chkActiveOnly.Checked Then
                    ls_SQL = "SELECT project_id, project_number, project_name FROM Project WHERE status = 'Active'"

                    'If the Event Id is already assigned and a Proj ID exists for the Event Id, retain the Proj ID on the drop down.
                    If Me.ViewState("Mode") IsNot Nothing AndAlso _
                     Me.ViewState("Mode").ToString.ToUpper = "EDIT" AndAlso _
                     hdnEventId.Value <> String.Empty Then

                        Dim ls_projId As String

                        ls_projId = "SELECT project_id FROM [event] WHERE event_id = '" & hdnEventId.Value.Replace("'", "''") & "'"

                        ls_projId = mdlData.gf_ExecuteQueryScalar(ls_projId, clsEvents.Connection)

                        ' Skips the OR clause when the event has no project (the empty GUID) or
                        ' the lookup returns nothing.
                        If ls_projId <> Guid.Empty.ToString And ls_projId <> String.Empty Then
                            ls_SQL &= " OR project_id = '" & ls_projId & "'"
                        End If

                    End If

                Else
                    ls_SQL = "SELECT project_id, project_number, project_name FROM Project"
                End If

                ls_TextField = "project_number"
                ls_ValueField = "project_id"

                ddProjectName.DataTextField = "project_name"
                ddProjectName.DataValueField = "project_id"

                'Create View to handle sort.
                ldt_Table = gf_GetDataTable2(clsEvents.Connection, ls_SQL)
                vw_DropDownView = New DataView(ldt_Table)
                pDropDown.DataTextField = ls_TextField
                pDropDown.DataValueField = ls_ValueField

                'sort the view here based upon the list to get sorted dropdown list.
                vw_DropDownView.Sort = "project_number ASC"

                pDropDown.DataSource = vw_DropDownView
                pDropDown.DataBind()

                vw_DropDownView.Sort = "project_name ASC"
                ddProjectName.DataSource = vw_DropDownView
                ddProjectName.DataBind()

                ' The blank item lets "no project" be chosen; lnkSave_Click then stores the empty
                ' GUID as the project for a new event.
                pDropDown.Items.Insert(0, "")
                ddProjectName.Items.Insert(0, "")

            Case "DDType"
                ' Submittal and RFI are left out; fp_FillDetails adds them back only for an event
                ' that already has one of those types.
                ls_SQL = "SELECT event_type_id, name FROM event_type WHERE name not in ('Submittal', 'RFI') order by sort_order"
                ls_TextField = "name"
                ls_ValueField = "event_type_id"

                ldt_Table = gf_GetDataTable2(clsEvents.Connection, ls_SQL)
                pDropDown.DataTextField = ls_TextField
                pDropDown.DataValueField = ls_ValueField

                pDropDown.DataSource = ldt_Table
                pDropDown.DataBind()

                ' A new event starts with the first type in sort_order.
                pDropDown.SelectedIndex = 0

        End Select

    End Sub
    ''' <summary>
    ''' Lists the event's active, non-folder documents. A missing file-type icon falls back to a
    ''' fixed close image. When the query returns no rows the grid is not rebound.
    ''' </summary>
    Private Sub fp_fillAssignedDocuments()
        Dim ls_sql As String
        Dim ldt_events As DataTable
        Dim sqlconn As SqlConnection

        ls_sql = ""

        If Not Request.QueryString("pEventID") Is Nothing Then

            ls_sql = "SELECT ed.event_document_id,  d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',d.file_unc_path,d.clc_project_number, d.clc_project_name, "
            ls_sql = ls_sql & "d.clc_file_type ,d.document_date as 'Date', d.created_by_id "
            ls_sql = ls_sql & "FROM document d "
            ls_sql = ls_sql & "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            ls_sql = ls_sql & "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "
            ' pEventID is used as text with apostrophes doubled, unlike the Val conversion used
            ' elsewhere in the page.
            ls_sql = ls_sql & "WHERE  ed.event_id = '" & Request.QueryString("pEventID").Replace("'", "''") & "' "
            ls_sql = ls_sql & "and d.document_status = 'Active' and (d.is_folder is null or d.is_folder=0);"


            ldt_events = New DataTable
            sqlconn = Session("cnGlobal")
            ldt_events = gf_GetDataTable2(sqlconn, ls_sql)
            If Not ldt_events Is Nothing AndAlso ldt_events.Rows.Count > 0 Then
                grid_Documents.DataSource = ldt_events
                grid_Documents.DataBind()
            End If
        End If

    End Sub
    Private Sub PopulateValueListWithTimes()
    End Sub
    Private Sub AssignSampleDataToDocs()

    End Sub
    ''' <summary>
    ''' The image button shares the link's save logic; sender and e are not used there.
    ''' </summary>
    Protected Sub ImageBtnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageBtnSave.Click
        '-------------------------------------------------
        ' Save Record to Datebase.
        '-------------------------------------------------
        lnkSave_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' "New" mode inserts the event, adds the current user (and an optional ContactAttendee) as
    ''' attendees, stores the new id and redirects the parent window. Any other mode updates the
    ''' event, spreads the Outlook flag over its recurrence series and rebinds the attendee grids.
    ''' The success message is registered at the end of both paths.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        Dim lClsEvents As clsEvents
        Dim lclc_eventstatus As String
        Dim lclsAttendee As clsEvent_Attendees
        Dim lclsAttendee1 As clsEvent_Attendees
        Dim lastEventID As String
        Dim ln_id As Integer

        ' The same -1 is written by the type and project change handlers; client script reads this
        ' hidden value.
        hdnBufferState.Value = -1

        '-------------------------------------------------
        'Instantiate the object and assign properties.
        '-------------------------------------------------
        lClsEvents = New clsEvents

        If Me.ViewState("Mode") = "New" Then
            '-------------------------------------------------
            'Saving New Record.
            '-------------------------------------------------
            '-------------------------------------------------
            'Generate a unique Event Id for the event.
            '-------------------------------------------------
            With lClsEvents

                ' The new id is one more than the highest existing event_id. Example: MAX 41 gives
                ' 42. With no events the scalar is blank, lastEventID becomes 1, and the first id
                ' is 2.
                lastEventID = mdlData.gf_ExecuteQueryScalar("Select MAX(event_id) FROM event", clsEvents.Connection)
                If lastEventID.Trim = "" Then
                    lastEventID = 1
                End If

                ln_id = CInt(lastEventID) + 1
                .Event_id = ln_id

                If DDProjectID.SelectedValue <> "" Then
                    .ProjectID = Guid.Parse(DDProjectID.SelectedValue)
                Else
                    .ProjectID = guid.Empty
                End If

                .ol_client_id = Session("gs_ol_client")
                ' The session user id must be a GUID string, or Guid.Parse raises an error before
                ' anything is saved.
                .userid = Guid.Parse(Session("gs_user_id"))

                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .Event_Title = txtEventID.Text

                '-------------------------------------------------
                ' Validate String Length
                '-------------------------------------------------
                .EventDescription = If((txtDescription.Text & "").Length <= 1000, txtDescription.Text, txtDescription.Text.Substring(0, 1000))
                .EventType = DDType.SelectedItem.Text


                '9: Assign Event Dates.
                '-------------------------------------------------
                .flag_progress_done = IIf(chkstatus.Checked = False, 0, 1)

                ' for notification binding purpose
                If chkstatus.Checked = True Then
                    If DDType.SelectedItem.Text = "To Do" Then

                        .clc_eventstatus = "Done"

                    End If
                    If DDType.SelectedItem.Text = "Milestone" Then
                        .clc_eventstatus = "Achieved"
                    End If

                Else

                    .clc_eventstatus = "Pending"
                End If
                ' Ordinary types refresh the label. Submittal and RFI are forced back to "Pending"
                ' when the status came out as Done, Achieved or empty. The remaining case,
                ' Appointment, stores an empty status.
                If DDType.SelectedItem.Text <> "Appointment" AndAlso DDType.SelectedItem.Text <> "Submittal" AndAlso DDType.SelectedItem.Text <> "RFI" Then
                    chkstatus.Visible = True

                    restoreStatus(.clc_eventstatus)

                ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then


                    If .clc_eventstatus = "Done" Or .clc_eventstatus = "Achieved" Or .clc_eventstatus = "" Then
                        .clc_eventstatus = "Pending"
                    End If

                Else
                    .clc_eventstatus = ""

                End If

                .EventDate = Date.Now
                Date.TryParse(txtDate.Text, .EventDate)

                '-------------------------------------------------
                'EventDate sometimes gets TimeInfo as 12:00.  -- Not a problem but ugly.
                '-------------------------------------------------
                .EventStartTime = txtStartTime.Text
                .EventEndTime = txtEndTime.Text


                '-------------------------------------------------
                ' Assign Calculated value of Hrs.
                '-------------------------------------------------
                If txtHrs.Text <> "" Then
                    ' CDbl converts with the current culture, so the hours text must use that
                    ' culture's decimal separator.
                    .EventHrs = CDbl(txtHrs.Text)
                Else
                    .EventHrs = 0
                End If

                .EventAllDay = ChkAllDay.Checked
                '-------------------------------------------------
                ' Assign Project Name and Project# from the Project DD.
                '-------------------------------------------------
                .ProjectName = ddProjectName.SelectedItem.Text
                .ProjectNumber = DDProjectID.SelectedItem.Text

                'c - Since a conflict within repeating event series can not be addressed at this point,
                '  it needs to be stripped out.
                .IsEventRepeating = False

                If DDType.SelectedValue & "" <> "" Then
                    .Event_Type_ID = Guid.Parse(DDType.SelectedValue)
                End If

                .create_date = Date.Now
                .modify_date = Date.Now

                .clc_flag_outlook = IIf(chkOutlook.Checked = False, 0, 1)
                '-------------------------------------------------
                ' Save Record and get Primary Key.
                '-------------------------------------------------
                .GUIDevent_id = Guid.NewGuid


                ''Ending if Trailing space "" was being sent to the sub being used both by 
                '   New or Insert mode...
                If .SaveRecord("", "") = False Then

                    Exit Sub
                End If

                hdnSavedEvent_id.Value = .Event_id

                ' The stored event_id is read back through the GUID and becomes sEventID for the
                ' attendee inserts and redirect below.
                ViewState("sEventID") = mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & lClsEvents.GUIDevent_id.ToString & "';", clsEvents.Connection)
                '-------------------------------------------------
                ' So that the repeat link gets enabled without change to the existing code 
                ViewState("Mode") = "Update"
                ' hdnEventId now marks the event as loaded for fp_FillDropDowns.
                hdnEventId.Value = ViewState("sEventID").ToString
                ' Called directly so the Outlook sync option is stored for the new event id.
                chkOutlook_CheckedChanged(Nothing, Nothing)

                'make it enabled.
                LnkRepeatEvent.Enabled = True

                '-------------------------------------------------
                ' release object.
                '-------------------------------------------------
                lClsEvents = Nothing
            End With


            ' The creator is added as a "Team" attendee of the new event.
            lclsAttendee = New clsEvent_Attendees

            With lclsAttendee
                .Event_id_Attendee = ViewState("sEventID").ToString
                .user_id_Attendee = HttpContext.Current.Session("gs_user_id")
                .clc_user_name_Attendee = HttpContext.Current.Session("UserName")
            End With

            lclsAttendee.Insert_AssignProjectContactstoAsAttendee("Team")

            ' A ContactAttendee query value adds that contact as a second attendee; its name is
            ' read from Contact, and a missing contact gives an empty name.
            If Not Request.QueryString("ContactAttendee") Is Nothing AndAlso _
            Request.QueryString("ContactAttendee") <> "" Then

                lclsAttendee1 = New clsEvent_Attendees

                With lclsAttendee1
                    .Event_id_Attendee = ViewState("sEventID").ToString
                    .contact_id_Attendee = Request.QueryString("ContactAttendee")
                    .clc_user_name_Attendee = mdlData.gf_ExecuteQueryScalar("SELECT Contact_Name FROM Contact WHERE Contact_ID='" & Request.QueryString("ContactAttendee").Replace("'", "''") & "'", Session("cnGlobal")) & ""
                End With

                lclsAttendee1.Insert_AssignProjectContactstoAsAttendee("")

            End If


            ' Builds a "|."-separated list of ids saved in this session, for example "5" and then
            ' "5|.6".
            If Session("EventListIDs") & "" <> "" Then
                Session("EventListIDs") += "|." & ViewState("sEventID").ToString
            Else
                Session("EventListIDs") = ViewState("sEventID").ToString
            End If

            'Redirect to the saved event when the page reloads.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "refreshparent", "window.close; window.parent.location ='../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&pEventID=" & ViewState("sEventID").ToString & "&Page=Calendar'", True)

        Else
            '-------------------------------------------------
            'Updating existing record.
            '-------------------------------------------------
            With lClsEvents
                'Since we allow the project to be optional
                '(old code didnt save the project id if the
                'project never is selected) the below code
                'will be safer.
                If DDProjectID.SelectedValue IsNot Nothing AndAlso DDProjectID.SelectedValue <> "" Then
                    .ProjectID = Guid.Parse(DDProjectID.SelectedValue)
                End If

                .Event_Title = txtEventID.Text

                '-------------------------------------------------
                ' Validate String Length
                '-------------------------------------------------
                .EventDescription = If((txtDescription.Text & "").Length <= 1000, txtDescription.Text, txtDescription.Text.Substring(0, 1000))
                .EventType = DDType.SelectedItem.Text

                '9: Assign Event Dates.
                '-------------------------------------------------
                .EventDate = Date.Now
                Date.TryParse(txtDate.Text, .EventDate)

                .EventStartTime = txtStartTime.Text
                .EventEndTime = txtEndTime.Text

                '-------------------------------------------------
                ' Assign Calculated value of Hrs.
                '-------------------------------------------------
                If txtHrs.Text <> "" Then
                    .EventHrs = CDbl(txtHrs.Text)
                Else
                    .EventHrs = 0
                End If

                .EventAllDay = ChkAllDay.Checked


                If chkstatus.Checked = True Then
                    If DDType.SelectedItem.Text = "To Do" Then

                        .clc_eventstatus = "Done"

                    End If
                    If DDType.SelectedItem.Text = "Milestone" Then
                        .clc_eventstatus = "Achieved"
                    End If

                Else
                    .clc_eventstatus = "Pending"
                End If

                If DDType.SelectedItem.Text <> "Appointment" AndAlso DDType.SelectedItem.Text <> "Submittal" AndAlso DDType.SelectedItem.Text <> "RFI" Then
                    chkstatus.Visible = True

                    restoreStatus(.clc_eventstatus)

                Else
                    .clc_eventstatus = ""

                End If
                .flag_progress_done = IIf(chkstatus.Checked = False, 0, 1)
                '-------------------------------------------------
                ' Assign Project Name and Project# from the Project DD.
                '-------------------------------------------------
                .ProjectName = ddProjectName.SelectedItem.Text
                .ProjectNumber = DDProjectID.SelectedItem.Text

                .modify_date = Date.Now
                'c - Generally, the conflict within repeating event series is retained and addressed at the same time.
                If IsNothing(hdnRepeating.Value) Or hdnRepeating.Value = "" Or hdnRepeating.Value = "0" Then
                    .IsEventRepeating = False
                Else
                    .IsEventRepeating = True
                End If

                If DDType.SelectedValue & "" = "" Then
                Else
                    .Event_Type_ID = Guid.Parse(DDType.SelectedValue)
                End If

                ' A repeating event is always saved as a change to its whole series.
                If .IsEventRepeating Then
                    .IsUpdateWholeEventSeries = True
                Else
                    .IsUpdateWholeEventSeries = False
                End If

                .clc_flag_outlook = IIf(chkOutlook.Checked = False, 0, 1)

                ' pSelectedDate from the request is passed through to SaveRecord along with the
                ' event id.
                .SaveRecord(ViewState("sEventID").ToString, Request.Params("pSelectedDate"))
                hdnSavedEvent_id.Value = ViewState("sEventID").ToString

                chkOutlook_CheckedChanged(Nothing, Nothing)

                ' Copies the Outlook flag to every event in the same recurrence series. When
                ' event_recurrence_id is NULL, the IN list contains only NULL and no rows match.
                gf_ExecuteQuery(clsEvents.Connection(), "UPDATE event SET clc_flag_outlook = " & lClsEvents.clc_flag_outlook & " WHERE event_recurrence_id in (select event_recurrence_id from event where event_id=" & ViewState("sEventID").ToString & ")")




                fp_SetSlipAttribute()

                ' Rebinds the attendee grids, whose conflict flags depend on the saved times.
                Assign_DatasourcesToAssignGrids()


            End With
        End If
        '------------------------------------------------------------------------------------------------------------

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & If(ViewState("Mode") <> "New", "Event Updated Successfully.", "Event Saved Successfully.") & "','MID'); </script>")
    End Sub
    ''' <summary>
    ''' DBNull gives False; anything else is converted with CType, and a failed conversion is caught
    ''' and also gives False. Example: 1 gives True, "abc" gives False.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        '-------------------------------------------------
        'Function to check if Parameter is Null or not,
        'if Null - it returns False, else returns the 
        'boolean value of the object.
        '-------------------------------------------------
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds an eight-column table for one date: first the non-repeating events from one query,
    ''' then the repeating events whose ids ff_getRecurringCalDetails found for that date. It then
    ''' sorts the table's default view by sortfield, in the direction set by toggle. The Finally
    ''' block releases the table, the dataset and the reader.
    ''' </summary>
    Public Sub fp_GetEventDetailsInGrid(ByVal dDate As Date, Optional ByVal PageNumber As Integer = 0)
        Dim strSQL As String
        Dim dtrFetchRec As SqlDataReader
        Dim cmdFetchRec As SqlCommand
        Dim lb_found As Boolean
        Dim rowCalDetails() As DataRow
        Dim dvMain As DataView
        Dim windowStart As Integer = 0
        Dim windowEnd As Integer = 0

        Dim li_ctr As Integer
        Dim dsCalDetails As DataSet = New DataSet
        Dim dt As DataTable

        Dim dSDate As Date
        Dim fetchRowForGrid As DataRow
        Dim lds_EventDetails As DataSet
        Try
            If dDate = CDate("#12:00:00 AM#") Then dDate = Today
            'Setting suitable ShowDay of DataTime..increment on every click
            If PageNumber = 0 Then

            Else

            End If

        Catch ex As Exception

        End Try

        'Creating datatable and composing datatable columns.
        dt = New DataTable
        ' Columns are filled by position (0 to 7) in both read loops below, so this order must
        ' match those index assignments.
        dt.Columns.Add("Description", Type.GetType("System.String"))
        dt.Columns.Add("StartTime", Type.GetType("System.String"))
        dt.Columns.Add("EndTime", Type.GetType("System.String"))
        dt.Columns.Add("Busy", Type.GetType("System.Boolean"))
        dt.Columns.Add("Repeated", Type.GetType("System.Boolean"))
        dt.Columns.Add("CalendarDetailID", Type.GetType("System.String"))
        dt.Columns.Add("StartDate", Type.GetType("System.DateTime"))
        dt.Columns.Add("EndDate", Type.GetType("System.DateTime"))

        li_ctr = 0
        windowStart = 0
        windowEnd = 0

        'Create datatable for Calendar Details
        Dim dtCalID() As Integer
        Dim ls_text As String
        Dim ln_id As Integer
        Dim lb_repeating As Boolean
        Dim ldr_Solid As DataRow
        Dim ls_arr As String
        Dim pobjConnection As SqlConnection
        'Get the Repeating CalendarDetailIDs if anything repeats on dDate
        lb_repeating = ff_getRecurringCalDetails(dDate, "abc", dtCalID)
        Try
            'Get single event details which are not repeating
            strSQL = "SELECT Event.*, " & _
                   " Events_Recurrence.Events_Recurrence_id FROM Events "
            strSQL = strSQL & "LEFT JOIN  Events_Recurrence ON Events.Recurrence_id=Events_Recurrence.Recurrence_id"


            strSQL = strSQL & "Where Events.start_datetime=" & dDate.ToOADate - 2 & ""

            cmdFetchRec = New SqlCommand(strSQL, clsEvents.Connection)
            dtrFetchRec = cmdFetchRec.ExecuteReader

            While dtrFetchRec.Read

                ' Rows flagged isRepeated are skipped here, because the repeating pass below adds
                ' them.
                If Not dtrFetchRec("isRepeated") Then
                    fetchRowForGrid = dt.NewRow
                    fetchRowForGrid(0) = dtrFetchRec("Description")
                    fetchRowForGrid(1) = Format(dtrFetchRec("StartTime"), "T")
                    fetchRowForGrid(2) = Format(dtrFetchRec("EndTime"), "T")
                    fetchRowForGrid(3) = dtrFetchRec("Busy")
                    fetchRowForGrid(4) = dtrFetchRec("isRepeated")
                    fetchRowForGrid(5) = dtrFetchRec("CalendarDetailID")
                    fetchRowForGrid(6) = dtrFetchRec("StartDate")
                    fetchRowForGrid(7) = dtrFetchRec("EndDate")
                    'Default
                    dt.Rows.Add(fetchRowForGrid)
                End If
            End While


            dtrFetchRec.Close()
            cmdFetchRec = Nothing

            'Repeating Details
            'IF there are any repeating events, then get the info about them..
            If lb_repeating = True Then
                strSQL = "Select Events.*,Events_Recurrence.* From Events,Events_Recurrence " & _
                "Where Events.Event_id IN ("
                ' Builds a comma-separated id list, for example ids {3, 7} give "IN (3,7)"; no
                ' comma follows the last id.
                For li_ctr = 0 To UBound(dtCalID)
                    strSQL = strSQL & dtCalID(li_ctr)
                    If li_ctr <> UBound(dtCalID) Then strSQL = strSQL & ","
                Next
                strSQL = strSQL & ") And Events_Recurrence.Event_Recurrence_id=Events.Event_Recurrence_id"

                cmdFetchRec = New SqlCommand(strSQL, clsEvents.Connection)
                dtrFetchRec = cmdFetchRec.ExecuteReader

                While dtrFetchRec.Read
                    fetchRowForGrid = dt.NewRow
                    fetchRowForGrid(0) = dtrFetchRec("Description")
                    fetchRowForGrid(1) = Format(dtrFetchRec("StartTime"), "T")
                    fetchRowForGrid(2) = Format(dtrFetchRec("EndTime"), "T")
                    fetchRowForGrid(3) = dtrFetchRec("Busy")
                    fetchRowForGrid(4) = dtrFetchRec("isRepeated")
                    fetchRowForGrid(5) = dtrFetchRec("Event_id")
                    fetchRowForGrid(6) = dtrFetchRec("StartDate")
                    fetchRowForGrid(7) = dtrFetchRec("EndDate")
                    'Default
                    dt.Rows.Add(fetchRowForGrid)
                End While

            End If

            'Assigning datatable into dataset.
            lds_EventDetails = New DataSet
            lds_EventDetails.Tables.Add(dt)

            dvMain = dt.DefaultView

            ' With toggle False the view sorts Description descending.
            If sortfield <> "" Then

                If toggle Then
                    dvMain.Sort = sortfield + " " + "ASC"

                Else
                    dvMain.Sort = sortfield + " " + "DESC"

                End If


            End If


        Catch ex As Exception

        Finally
            dt = Nothing
            lds_EventDetails = Nothing
            fetchRowForGrid = Nothing
            cmdFetchRec = Nothing
            dtrFetchRec.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Picks out the repeating events whose date span contains ldt_Date, tests each against its
    ''' recurrence pattern, and appends the id of each match to pl_calID. pl_calID is grown by one
    ''' with ReDim Preserve for every match. The function returns True if at least one event
    ''' matched; with none, pl_calID is left as passed in.
    ''' </summary>
    Public Function ff_getRecurringCalDetails(ByVal ldt_Date As Date, ByVal ls_CalendarID As String, ByRef pl_calID() As Integer, Optional ByVal pBusyOption As Short = 0) As Boolean
        Dim ls_sql As String
        Dim ldt_RecurringCalDetails As DataTable
        Dim ldr_Details As DataRow
        Dim lb_repeats As Boolean
        Dim li_RecPattern As Integer
        Dim lb_calculationDone As Boolean
        Dim lb_ConstraintsCheckPassed As Boolean
        Dim li_counter As Integer
        Dim li_dateDiff As Short
        Dim li_dayStart As Short
        Dim li_pValue As Short
        Dim li_weekday As Short
        Dim ldt_TempDate As DateTime
        Dim ls_Dayvar As String
        Dim li_weekOffset As Short
        Dim li_mnthOffset As Short
        Dim li_perOffset As Short

        ls_sql = "Select Event.*,Event_Recurrence.* From Event,Event_Recurrence " & _
                "Where Event.Start_datetime <= " & ldt_Date.ToOADate & _
                " And Event.end_datetime >= " & ldt_Date.ToOADate

        ls_sql = ls_sql & " And Event.flag_repeating_event <> 0 And Event.Recurrence_id=Event_Recurrence.Recurrence_id "


        ldt_RecurringCalDetails = gf_GetDataTable2(clsEvents.Connection, ls_sql)
        lb_repeats = False
        For li_counter = 0 To ldt_RecurringCalDetails.Rows.Count - 1
            lb_ConstraintsCheckPassed = False
            Select Case ldt_RecurringCalDetails.Rows(li_counter)("pattern")
                Case "Daily"
                    'Pattern is Daily
                    If ldt_RecurringCalDetails.Rows(li_counter)("patternType") = 1 Then
                        '1. Daily Event Recur after n days
                        li_mnthOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("frequency"))
                        ' A frequency of 1 repeats every day. Otherwise the day gap from the start
                        ' must divide evenly: start on the 1st, frequency 3, date on the 7th gives
                        ' a gap of 6 and 6 Mod 3 = 0, so it matches.
                        If li_mnthOffset = 1 Then
                            lb_ConstraintsCheckPassed = True
                        Else
                            li_dateDiff = DateDiff(DateInterval.Day, ldt_RecurringCalDetails.Rows(li_counter)("start_datetime"), ldt_Date)
                            If (li_dateDiff Mod li_mnthOffset) = 0 Then
                                lb_ConstraintsCheckPassed = True
                            Else
                                lb_ConstraintsCheckPassed = False
                            End If
                        End If
                    Else
                        '2. Daily Every Weekday..Getting actual day number for weekday
                        li_dayStart = Weekday(ldt_Date)
                        ' With the default Sunday-first numbering, Weekday gives 1 for Sunday and
                        ' 7 for Saturday, so only Monday to Friday pass.
                        If li_dayStart <> vbSunday And li_dayStart <> vbSaturday Then
                            lb_ConstraintsCheckPassed = True
                        Else
                            lb_ConstraintsCheckPassed = False
                        End If
                    End If
                Case "Weekly"

                    'pattern = Weekly
                    li_weekOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("frequency"))

                    ' A frequency in weeks becomes a cycle length in days, and only the first 7
                    ' days of each cycle qualify. Example: frequency 2 gives 14; a gap of 15 days
                    ' gives 15 Mod 14 = 1, which is in the active week, while a gap of 8 is not.
                    li_weekOffset = li_weekOffset * 7
                    li_dateDiff = DateDiff(DateInterval.Day, ldt_RecurringCalDetails.Rows(li_counter)("start_datetime"), ldt_Date)
                    If (li_dateDiff Mod li_weekOffset) < 7 Then
                        'First Check if we are supposed to show this instance of Weekly Recurring event..by checking for
                        'the weekday in question
                        li_weekday = Weekday(ldt_Date)
                        ls_Dayvar = ldt_RecurringCalDetails.Rows(li_counter)("days_of_week")
                        If Mid(ls_Dayvar, li_weekday, 1) <> "" Then
                            'Alright..We need to show this day..Second Check.. are we supposed to show a week?
                            'This is done because in the Recurrence class every weekday specified has a global scope
                            'ie suppose monday, tuesday is selected..then it is repeated for every cycle,cycle measured
                            'in week, and so on until end date
                            lb_ConstraintsCheckPassed = True
                        Else
                            lb_ConstraintsCheckPassed = False
                        End If
                    Else
                        lb_ConstraintsCheckPassed = False
                    End If
                Case "monthly"
                    If (ldt_RecurringCalDetails.Rows(li_counter)("patterntype")) = 1 Then
                        '1.Monthly Pattern that repeats every so many months on a day           
                        li_dayStart = ldt_RecurringCalDetails.Rows(li_counter)("frequency")
                        li_perOffset = Day(ldt_Date)
                        ' frequency holds the day of the month and Value2 the month interval.
                        ' Example: day 15, interval 3, start in January; April 15 is 3 months on
                        ' and 3 Mod 3 = 0, so it matches.
                        If li_dayStart = li_perOffset Then
                            li_mnthOffset = ldt_RecurringCalDetails.Rows(li_counter)("Value2")
                            li_weekOffset = DateDiff(DateInterval.Month, ldt_RecurringCalDetails.Rows(li_counter)("StartDate"), ldt_Date)
                            If (li_weekOffset Mod li_mnthOffset) = 0 Then
                                lb_ConstraintsCheckPassed = True
                            Else
                                lb_ConstraintsCheckPassed = False
                            End If
                        Else
                            lb_ConstraintsCheckPassed = False
                        End If
                    Else
                        '2. Monthly Pattern that repeats every so many months on nth occurence of a day of week
                        li_dayStart = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value1"))

                        li_mnthOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value2"))
                        li_weekOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value3"))
                        li_perOffset = DateDiff(DateInterval.Month, ldt_RecurringCalDetails.Rows(li_counter)("StartDate"), ldt_Date)
                        If (li_perOffset Mod li_weekOffset) = 0 Then
                            ' Value1 plus Value2 forms the two-digit code that
                            ' ValidateMonthlyValue compares with the date's week slot and weekday;
                            ' Value3 is the month interval here.
                            li_dayStart = li_dayStart + li_mnthOffset
                            'Check if this is it
                            lb_ConstraintsCheckPassed = ValidateMonthlyValue(ldt_Date, li_dayStart)
                        Else
                            lb_ConstraintsCheckPassed = False
                        End If
                    End If
                Case Else
                    'Yearly pattern
                    If ldt_RecurringCalDetails.Rows(li_counter)("RepeatType") = 4 Then
                        ' OptionSelected 1 means a fixed day and month: Value2 is the day and
                        ' Value1 the month, so it matches once a year.
                        If ldt_RecurringCalDetails.Rows(li_counter)("OptionSelected") = 1 Then
                            'our code assumes that if the yearly calendar repeats every yr on the 'n'th day
                            'for example, i book an event for the 4th feb 1998, repeated yearly, no end date
                            'This will show up to you every 4th feb, in the next 30 years onward
                            li_dayStart = ldt_RecurringCalDetails.Rows(li_counter)("Value2")

                            li_perOffset = Day(ldt_Date)
                            If li_dayStart = li_perOffset Then
                                li_perOffset = Month(ldt_Date)

                                li_pValue = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value1"))
                                If li_perOffset = li_pValue Then
                                    lb_ConstraintsCheckPassed = True
                                Else
                                    lb_ConstraintsCheckPassed = False
                                End If
                            Else
                                lb_ConstraintsCheckPassed = False
                            End If

                        Else
                            'We assume that if a yearly event repeats on only one month during the year, it repeats only on this month
                            'During every year..
                            li_perOffset = Month(ldt_Date)

                            ' Value3 is the month, and Value1 plus Value2 forms the same
                            ' week-and-weekday code used for the monthly pattern.
                            If li_perOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value3")) Then
                                'This for example says repeats the february month, the 2nd day
                                li_dayStart = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value1"))

                                li_weekOffset = Val(ldt_RecurringCalDetails.Rows(li_counter)("Value2"))
                                'This for example repeats every Thursday of last week occurring in month 'February'
                                li_dayStart = li_dayStart + li_weekOffset
                                'Check if the aforementioned condition is true
                                lb_ConstraintsCheckPassed = ValidateMonthlyValue(ldt_Date, li_dayStart)
                            Else
                                lb_ConstraintsCheckPassed = False
                            End If
                        End If
                    End If
            End Select

            If lb_ConstraintsCheckPassed = True Then
                li_RecPattern = li_RecPattern + 1
                ReDim Preserve pl_calID(li_RecPattern - 1)
                ' The id column is named differently depending on the session's data provider:
                ' "CalendarDetailID" for "SQL", otherwise the table-qualified name.
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    pl_calID(li_RecPattern - 1) = ldt_RecurringCalDetails.Rows(li_counter)("CalendarDetailID")
                Else
                    pl_calID(li_RecPattern - 1) = ldt_RecurringCalDetails.Rows(li_counter)("CalendarDetails.CalendarDetailID")
                End If
                lb_repeats = True
            End If
        Next


        Return lb_repeats
    End Function
    ''' <summary>
    ''' Encodes pDate as a two-digit number and compares it with pValue. The tens digit is a week
    ''' slot from 10 to 50, found by counting week boundaries from a reference day just before the
    ''' month. The units digit is Weekday + 3, giving 4 for Sunday through 10 for Saturday. Example:
    ''' slot 20 and a Wednesday (Weekday 4) give 20 + 7 = 27. An exact match is True; otherwise the
    ''' fallbacks below decide.
    ''' </summary>
    Public Function ValidateMonthlyValue(ByVal pDate As Date, ByVal pValue As Short) As Boolean
        '-------------------------------------------------
        'This function checks if a value is a valid monthly date value..if we take a value 21
        'this value can be translated as 2 fields, we take the first digit as the
        'DayList and second digit as the DayValue....DayList specifies if the dayvalue
        'can be specified adhoc..that is, any date can be specified, if the daylist is blank
        'or, if it is a valid list denoting last to first e.g. 1,2,3,4,5 then 1=last,2=2nd_last 3=3rd_last till 5= 1st
        Dim ldt_RefDate As Date = DateAdd(DateInterval.Day, -(Day(pDate) + 1), pDate)
        Dim li_wkStart As Short
        Dim li_Value As Short
        Dim li_valStart As Short
        Dim li_weekday As Short
        Dim lb_Valid As Boolean
        Dim li_ComputedValue As Short

        'Week num of the 'Value to be tested'
        Select Case DateDiff(DateInterval.WeekOfYear, ldt_RefDate, pDate)
            ' The IIf choices move a date into the next slot when its weekday number is not below
            ' the reference day's weekday number.
            Case 5
                'Meaning this is the last Week of Month...First We get the first date of the next month
                li_valStart = 50
            Case 4
                'Check if in the next month the '4th week..ie last week has already started
                li_valStart = IIf(Weekday(ldt_RefDate) > Weekday(pDate), 40, 50)
            Case 3
                li_valStart = IIf(Weekday(ldt_RefDate) > Weekday(pDate), 30, 40)
            Case 2
                li_valStart = IIf(Weekday(ldt_RefDate) > Weekday(pDate), 20, 30)
            Case 1
                li_valStart = IIf(Weekday(ldt_RefDate) > Weekday(pDate), 10, 20)
            Case 0
                li_valStart = 10
        End Select
        If li_valStart = 40 Or li_valStart = 50 Then
            'Check Month to determine if the month has 31 days
            'inconsequential in years which start with Jan
            If Month(pDate) <> Month(DateAdd(DateInterval.Day, 7, pDate)) Then
                ' A date in the last seven days of its month gets li_wkStart = -1, which allows
                ' the one-slot tolerance below.
                li_wkStart = -1
            End If
        End If
        li_weekday = Weekday(pDate) + 3
        li_ComputedValue = li_valStart + li_weekday
        If li_ComputedValue = pValue Then
            'Alright..everything is in place..our very conventional date fits the generated clue
            ValidateMonthlyValue = True
        Else
            ' A code exactly one slot away is accepted when pValue is above 40 and the date is in
            ' the month's last week.
            If Math.Abs(li_ComputedValue - pValue) = 10 Then
                'This takes care of instances, where for example the correct val is 10, (it is 10 when the wkstart is 0 ie the
                'day has come to pass in the month) but is stated as 40 but as condition of last 8 or 9 day of month for example-
                'day0 9 and day0=40 are acceptable values
                If pValue > 40 And li_wkStart = -1 Then
                    ValidateMonthlyValue = True
                    Exit Function
                End If
            End If
            If (li_ComputedValue \ 10) <> (pValue \ 10) Then
                'Does Not point to same day..so can be safely rejected
                ValidateMonthlyValue = False
            Else
                ' pValue 11, 21, 31 or 41 match when the day of month equals pValue's tens digit.
                ' 51 matches only the last day of the month. 12 through 52 need a units digit from
                ' 5 to 9, and 13 through 53 need 4 or 0. Any other pValue reaches no branch and
                ' the function returns its default False.
                Select Case pValue - 11
                    Case 0, 10, 20, 30
                        'This caters to the condition where day of month and week start have common divisor...
                        'Just checking if this condition applies to the pvalue input
                        li_Value = Day(pDate)
                        If li_Value = (pValue \ 10) Then
                            ValidateMonthlyValue = True
                        Else
                            ValidateMonthlyValue = False
                        End If

                    Case 40
                        'This caters to the condition of accepting last date of month in short months Feb, Sep,  April etc..
                        li_Value = Month(pDate)
                        If li_Value <> Month(DateAdd(DateInterval.Day, 1, pDate)) Then
                            ValidateMonthlyValue = True
                        Else
                            ValidateMonthlyValue = False
                        End If

                    Case 1, 11, 21, 31, 41
                        'In the cases of 1,11,21,31,41 Both Monthly pattern..(First our pattern) and Second Pattern facility
                        'Dictates that pvalue > 4 but < 10 or also last date of month (first pattern)
                        'In the particular case of the first pattern, p is set to 40
                        li_Value = li_ComputedValue Mod 10
                        If (li_Value > 4) And (li_Value < 10) Then
                            ValidateMonthlyValue = True
                        Else
                            ValidateMonthlyValue = False
                        End If

                    Case 2, 12, 22, 32, 42
                        'Similar to the above Condition
                        li_Value = li_ComputedValue Mod 10
                        If (li_Value = 4) Or (li_Value = 0) Then
                            ValidateMonthlyValue = True
                        Else
                            ValidateMonthlyValue = False
                        End If

                End Select
            End If
        End If
    End Function
    Private Sub gridEventAttendee_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEventAttendee.DeleteCommand
        Dim sql As String
        ' Cell 0 holds the event_attendee_id, wrapped in braces as a GUID literal. The grids are
        ' rebound afterwards so the deleted row disappears.
        sql = "delete from event_attendee where event_attendee_id='{" & e.Item.Cells(0).Text & "}'"
        gf_ExecuteQuery(Session("cnGlobal"), sql)
        Assign_DatasourcesToAssignGrids()
    End Sub
    Private Sub gridEventAttendee_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEventAttendee.UpdateCommand
        Dim sql As String
        ' Apostrophes in the description are doubled for the SQL text. The grid is not rebound
        ' here.
        sql = "update event_attendee set description='" & CType(e.Item.FindControl("txtdescription"), TextBox).Text.Replace("'", "''") & "' where event_attendee_id='{" & e.Item.Cells(0).Text & "}'"
        gf_ExecuteQuery(Session("cnGlobal"), sql)

    End Sub

    ''' <summary>
    ''' Syncs team attendance with the checkboxes: each checked member is inserted as a "Team"
    ''' attendee, and each unchecked member has their rows removed by user id (cell 0). One
    ''' clsEvent_Attendees object is reused, with its fields overwritten before each insert.
    ''' </summary>
    Protected Sub LnkAssignTeam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkAssignTeam.Click
        Dim lclsAttendee As New clsEvent_Attendees

        Dim ls_Backup As String
        Dim li_ctr As Integer
        Dim role As String
        Dim backuprequired As Boolean
        Dim countr As Integer
        Dim rowcurr As Integer
        Dim role1 As String
        Dim time As String
        Dim msgFlag As Boolean = False
        Dim ChkBxName As String
        Dim firstcellID As String
        Dim currFlag As Boolean
        Dim lsType As String

        'Adding team members from Project Overview

        For li_ctr = 0 To gridteam_projects.Items.Count - 1
            If CType(gridteam_projects.Items(li_ctr).FindControl("chkAssignTeam"), CheckBox).Checked = True Then
                With lclsAttendee
                    .Event_id_Attendee = ViewState("sEventID").ToString
                    .user_id_Attendee = gridteam_projects.Items(li_ctr).Cells(0).Text
                    .clc_user_name_Attendee = CType(gridteam_projects.Items(li_ctr).FindControl("txtuser_logon"), TextBox).Text

                End With
                lclsAttendee.Insert_AssignProjectContactstoAsAttendee("Team")
            Else
                fp_DeleteAttendee(gridteam_projects.Items(li_ctr).Cells(0).Text)
            End If
        Next

        Assign_DatasourcesToAssignGrids()


    End Sub
    ''' <summary>
    ''' Same pattern for project contacts: checked rows are inserted with the contact id from cell 0
    ''' and the display name from cell 4, and unchecked rows are deleted by contact id.
    ''' </summary>
    Protected Sub LnkAssignProjectContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkAssignProjectContact.Click
        Dim lclsAttendee As New clsEvent_Attendees

        Dim li_ctr As Integer

        For li_ctr = 0 To gridProjectContacts.Items.Count - 1
            If CType(gridProjectContacts.Items(li_ctr).FindControl("chkProjContact"), CheckBox).Checked = True Then
                With lclsAttendee
                    .Event_id_Attendee = ViewState("sEventID").ToString
                    .description_Attendee = ""

                    .contact_id_Attendee = gridProjectContacts.Items(li_ctr).Cells(0).Text
                    .clc_user_name_Attendee = gridProjectContacts.Items(li_ctr).Cells(4).Text

                End With
                lclsAttendee.Insert_AssignProjectContactstoAsAttendee("")
            Else
                fp_DeleteAttendee(gridProjectContacts.Items(li_ctr).Cells(0).Text)
            End If
        Next

        Assign_DatasourcesToAssignGrids()

    End Sub
    Sub fp_DeleteAttendee(ByVal pEAID As String)
        ' One id is matched against both contact_id and user_id, so it removes the event's
        ' attendee rows of either kind.
        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM event_attendee WHERE event_id = " & ViewState("sEventID").ToString & " AND (contact_id = '{" & pEAID & "}' OR user_id = '{" & pEAID & "}');")

    End Sub
    ''' <summary>
    ''' Also called directly by the two project-change handlers with pFinalCall False, so the date
    ''' format is applied only once, in the real PreRender. It sets defaults for a new event, turns
    ''' the assign links on or off by mode, applies the project_id query value, and locks the form
    ''' when the CalenderSec flags deny editing.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs, Optional pFinalCall As Boolean = True) Handles Me.PreRender

        Dim linktxt As Boolean = False
        Dim ls_Parameters As String
        Dim subdate, subdateend As Date
        'enable/disable assign team, contact and number of logged hours link
        '-------------------------------------------------
        ' 1 Window Open Info.
        '-------------------------------------------------


        If ViewState("Mode") = "New" Then
            ' No posted event source means this is not a control postback, so the date is
            ' defaulted from the session's client date.
            If Request.Form(postEventSourceID) Is Nothing Then
                txtDate.Text = Session("ClientDate").Date
            End If
            ' All-day events show midnight to midnight and 24 hours.
            If ChkAllDay.Checked = True Then
                txtStartTime.Text = "12:00 AM"
                txtEndTime.Text = "12:00 AM"
                txtHrs.Text = "24"
            ElseIf Request.Form(postEventSourceID) Is Nothing Then
                txtHrs.Text = "0.5"

                If Not Session("ClientDate") Is Nothing Then

                    ' Defaults to a 30-minute slot starting on the client's current hour. Example:
                    ' client time 14:37 gives 2:00 PM to 2:30 PM and 0.5 hours.
                    subdate = New Date(Session("ClientDate").Year, Session("ClientDate").Month, Session("ClientDate").Day, String.Format("{0:HH}", Session("ClientDate")), 0, 0)
                    txtStartTime.Text = String.Format("{0:t}", subdate)
                    txtEndTime.Text = String.Format("{0:t}", subdate.AddMinutes(30))


                Else

                    subdateend = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, Date.Now.Hour, 0, 0)
                    txtStartTime.Text = String.Format("{0:t}", subdateend)

                    txtEndTime.Text = String.Format("{0:t}", subdateend.AddMinutes(30))


                End If
            End If

            linktxt = False

            ' In New mode there is no event id yet, so the links that need one are switched off.
            LnkAssignOthersC.Enabled = False
            LnkAssignOthersC.Attributes.Remove("OnClick")

            lnkAssignDoc.Enabled = False
            lnkAssignDoc.Attributes.Remove("OnClick")


        Else
            linktxt = True
            LnkAssignOthersC.Enabled = True
            ' The click script is added only when none is present, so repeated calls in one
            ' request do not stack handlers.
            If LnkAssignOthersC.Attributes.Count = 0 OrElse _
             LnkAssignOthersC.Attributes("OnClick") Is Nothing Then


                If Session("CalenderSec")(0) <> "0" Then
                    LnkAssignOthersC.Attributes.Add("OnClick", "fpRedirect('../Search/ContactSearch.aspx?Page=Calendar&pEventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "~Page=Calendar'); return false;")
                Else
                    LnkAssignOthersC.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Assign Users to New Event', 'Calendar');return false;")
                End If
            End If

            lnkAssignDoc.Enabled = True
            If lnkAssignDoc.Attributes.Count = 0 OrElse _
             lnkAssignDoc.Attributes("OnClick") Is Nothing Then

                ' The document-assign script is added only when the product flavor is not BASIC.
                If gs_ProdFlavorFullName.ToUpper <> "BASIC" Then
                    lnkAssignDoc.Attributes.Add("onclick", "fpRedirect('../Search/DocumentsSearch.aspx?Page=Calendar&LogPage=Events&AssignDocument=y&LogID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "&PName=EventDetails.aspx&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "~Page=Calendar'); return false;")
                End If
            End If

        End If
        If pFinalCall = True Then
            AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtDate)
        End If


        '-------------------------------------------------
        ' Enable or disable Assign Documents Link.
        '-------------------------------------------------

        LnkAssignTeam.Enabled = linktxt
        LnkAssignProjectContact.Enabled = linktxt
        LnkCreateSlip.Enabled = linktxt
        gridEventAttendee.Enabled = linktxt
        gridProjectContacts.Enabled = linktxt
        gridteam_projects.Enabled = linktxt

        ' Turns a missing value into "" so the ToString call below always has a string.
        ViewState("sEventID") = ViewState("sEventID") & ""

        ' Passes the date, times, event id, recurrence id, enabled state and hours to the client
        ' popup; the date appears twice in the argument list.
        LnkRepeatEvent.Attributes("onclick") = "javascript:OpenRepeatEventPopUpWindow('" & txtDate.Text & "','" & txtStartTime.Text & "','" & txtEndTime.Text & "','" & ViewState("sEventID").ToString() & "','" & hdnRepeating.Value & "','" & LnkRepeatEvent.Enabled & "','" & txtHrs.Text & "','" & txtDate.Text & "'); return false"

        '-------------------------------------------------
        ' Assign Project Id and select as required.
        '-------------------------------------------------
        If Not String.Concat(Request.QueryString("project_id"), "") = "" Then
            ' A project_id in the query string overrides the selected project on every render.
            DDProjectID.SelectedValue = Request.QueryString("project_id")
            ddProjectName.SelectedValue = Request.QueryString("project_id")

        End If

        'Security Check: If no security to ADD and Event Creator, disable this page's Save button.
        If fsEventCreatedUserID & "" <> "" AndAlso (Not Request.Params("pEventID") Is Nothing) AndAlso _
        Request.Params("pEventID").ToString.Trim <> "" Then


            ' Editing is denied when a non-creator lacks flag 6, or the creator lacks flag 5.
            ' Every editing control and link is then disabled.
            If Session("CalenderSec")(6) = "0" And _
              fsEventCreatedUserID <> (Session("gs_user_id").ToString & "") Or _
             (Session("CalenderSec")(5) = "0" And _
             fsEventCreatedUserID = (Session("gs_user_id").ToString & "")) Then

                lnkSave.Enabled = False

                'Code added to prevent the rest of the stuff on this page after the Save button
                DDProjectID.Enabled = False
                ddProjectName.Enabled = False

                txtEventID.ReadOnly = True
                txtDescription.ReadOnly = True

                DDType.Enabled = False
                txtDate.ReadOnly = True
                LnkRepeatEvent.Enabled = False
                LnkRepeatEvent.Attributes.Remove("OnClick")

                txtStartTime.ReadOnly = True
                txtEndTime.ReadOnly = True

                ChkAllDay.Enabled = False

                gridEventAttendee.Enabled = False

                gridteam_projects.Enabled = False

                gridProjectContacts.Enabled = False


                lnkAssignDoc.Enabled = False
                lnkAssignDoc.Attributes.Remove("OnClick")

                LnkAssignOthersC.Enabled = False

                lnkAssignDoc.Attributes.Remove("OnClick")


                LnkAssignTeam.Enabled = False
                LnkAssignTeam.Attributes.Remove("OnClick")


                LnkCreateSlip.Enabled = False
                LnkCreateSlip.Attributes.Remove("OnClick")

                'Remove existing links.
                LnkAssignProjectContact.Enabled = False
                LnkAssignProjectContact.Attributes.Remove("OnClick")
                btnDeleteAttendeeContact.Enabled = False
                btnDeleteAttendeeTeam.Enabled = False

                grid_Documents.Columns(9).Visible = False

                ' DataSource is set only when a grid was bound in this request, so on other
                ' requests this row-level disabling is skipped. Only the first row of each grid is
                ' disabled.
                If Not gridEventAttendee.DataSource Is Nothing AndAlso CType(gridEventAttendee.DataSource, DataTable).Rows.Count > 0 Then
                    gridEventAttendee.Items(0).Enabled = False
                    gridEventAttendee.Columns(3).Visible = False
                    gridEventAttendee.Columns(4).Visible = False
                End If

                If Not gridProjectContacts.DataSource Is Nothing AndAlso CType(gridProjectContacts.DataSource, DataTable).Rows.Count > 0 Then
                    gridProjectContacts.Items(0).Enabled = False
                End If

                If Not gridteam_projects.DataSource Is Nothing AndAlso CType(gridteam_projects.DataSource, DataTable).Rows.Count > 0 Then
                    gridteam_projects.Items(0).Enabled = False
                End If
            End If
        End If


        ' Labels the form with the selected type followed by a colon, for example "Milestone:";
        ' with no selection the label is empty.
        lblAppointment.Text = If(DDType.SelectedItem Is Nothing, "", DDType.SelectedItem.Text.Trim() & ":")

    End Sub
    ''' <summary>
    ''' Keeps both project lists on the same value, rebinds the attendee grids for the new project,
    ''' reruns the PreRender link logic without formatting, and then restores the status label,
    ''' which a postback would otherwise lose.
    ''' </summary>
    Protected Sub DDProjectID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDProjectID.SelectedIndexChanged
        ddProjectName.SelectedValue = DDProjectID.SelectedValue
        Assign_DatasourcesToAssignGrids()
        Page_PreRender(Nothing, Nothing, False)
        Dim ls_status As String


        If chkstatus.Checked = True Then

            If DDType.SelectedItem.Text = "To Do" Then
                ls_status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                ls_status = "Achieved"
            End If
        Else

            ls_status = "Pending"
        End If

        If DDType.SelectedItem.Text <> "Appointment" Then
            restoreStatus(ls_status)

        Else
            ls_status = ""
            chkstatus.Visible = False

        End If
        hdnBufferState.Value = -1
    End Sub
    ''' <summary>
    ''' Makes the checkbox visible and registers the label script under the key "status".
    ''' Registrations that repeat a type and key are ignored, so the first status registered in a
    ''' request is the one shown. Callers that hide the checkbox must do so after calling this, as
    ''' DDType_SelectedIndexChanged does.
    ''' </summary>
    Sub restoreStatus(ByVal status As String)
        chkstatus.Visible = True

        Dim jscript As String = "document.getElementById('lnkStatus').innerHTML='" & status & "'; document.getElementById('lnkStatus').style.display='block';"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "status", jscript, True)
    End Sub

    Protected Sub gridEventAttendee_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEventAttendee.ItemDataBound
        'c: To add the onclick attributes for Assign Team Member grid
        If e.Item.ItemType = ListItemType.Item Or _
         e.Item.ItemType = ListItemType.EditItem Or _
         e.Item.ItemType = ListItemType.SelectedItem Or _
         e.Item.ItemType = ListItemType.AlternatingItem Then
            'Added Code for Deleting without confirmation IF there is no Event Security
            '-------------------------------------------------------------------------------------------------------------
            If Session("CalenderSec")(3) = "0" Then
                ' Flag 3 decides whether the delete button shows a security message or asks for
                ' confirmation before posting.
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Contacts','Calendar');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: skipWarning = true; return confirm('Are you sure you want to Delete the attendee?');")
            End If
            ' Double-clicking a row opens the contact in the parent window, using the contact id
            ' in cell 6.
            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(6).Text & "'")

            ' The hidden field holds clc_event_conflict from the attendee query; "1" shows the
            ' conflict icon.
            If CType(e.Item.FindControl("hndconflict"), HiddenField).Value = "1" Then
                CType(e.Item.FindControl("imgconflictdate"), Image).Visible = True
            Else
                CType(e.Item.FindControl("imgconflictdate"), Image).Visible = False
            End If
        End If
    End Sub

    Protected Sub ddProjectName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjectName.SelectedIndexChanged
        '17.As ID breaks grid is developed ddProjectNameIndexChange event has to written for ddlProjectID.
        '-------------------------------------------------
        ' Assign Project Id and select as required.
        '-------------------------------------------------
        DDProjectID.SelectedValue = ddProjectName.SelectedValue

        Assign_DatasourcesToAssignGrids()

        Page_PreRender(Nothing, Nothing, False)




        Dim ls_status As String


        If chkstatus.Checked = True Then

            If DDType.SelectedItem.Text = "To Do" Then
                ls_status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                ls_status = "Achieved"
            End If
        Else

            ls_status = "Pending"
        End If

        If DDType.SelectedItem.Text <> "Appointment" Then
            restoreStatus(ls_status)

        Else
            ls_status = ""
            chkstatus.Visible = False

        End If
        hdnBufferState.Value = -1
    End Sub


    ''' <summary>
    ''' Sets the status label for the new type. Ordinary types get Done, Achieved or Pending from
    ''' the checkbox. Submittal and RFI show "Pending" only when the status fp_FillDetails stored is
    ''' blank or Pending, and always hide the checkbox. Any other type, including Appointment and
    ''' blank, hides the checkbox with no label.
    ''' </summary>
    Protected Sub DDType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDType.SelectedIndexChanged
        Dim ls_status, eventid, activeflag, locallogon As String
        Dim results As Boolean

        If chkstatus.Checked = True Then

            If DDType.SelectedItem.Text = "To Do" Then
                ls_status = "Done"
            End If
            If DDType.SelectedItem.Text = "Milestone" Then
                ls_status = "Achieved"
            End If
        Else

            ls_status = "Pending"
        End If

        If DDType.SelectedItem.Text <> "Appointment" And DDType.SelectedItem.Text <> "" And DDType.SelectedItem.Text <> "Submittal" And DDType.SelectedItem.Text <> "RFI" Then


            restoreStatus(ls_status)


        ElseIf DDType.SelectedItem.Text = "Submittal" Or DDType.SelectedItem.Text = "RFI" Then

            results = (ViewState("SUBRFIclc_eventstatus") & "" = "" Or ViewState("SUBRFIclc_eventstatus") = "Pending")

            If results Then
                ls_status = "Pending"
                restoreStatus(ls_status)
            Else
                ls_status = ""
            End If

            ' This must come after restoreStatus, which always makes the checkbox visible.
            chkstatus.Visible = False


        Else

            ls_status = ""


            chkstatus.Visible = False

        End If

        hdnBufferState.Value = -1
    End Sub


    Private Sub btnDeleteTeam_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteAttendeeTeam.Click

        If ViewState("sEventID").ToString = "" Then Exit Sub

        ' Team attendees are the rows with no contact_id, so this clears every team attendee of
        ' the event and keeps the contacts. CInt requires sEventID to be numeric.
        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM event_attendee WHERE contact_id IS NULL AND event_id = " & CInt(ViewState("sEventID").ToString) & ";")
        Assign_DatasourcesToAssignGrids()

    End Sub

    Private Sub btnDeleteContact_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteAttendeeContact.Click

        If ViewState("sEventID").ToString = "" Then Exit Sub

        ' The opposite filter removes every contact attendee and keeps the team members.
        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM event_attendee WHERE contact_id IS NOT NULL AND event_id = " & CInt(ViewState("sEventID").ToString) & ";")
        Assign_DatasourcesToAssignGrids()

    End Sub

    Protected Sub grid_Documents_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_Documents.DeleteCommand
        Dim lclsEventDocument As event_document = New event_document

        ' Cell 0 holds the event_document_id GUID, which is then removed before the list is
        ' refilled.
        lclsEventDocument.Delete_event_document(Guid.Parse(e.Item.Cells(0).Text))
        fp_fillAssignedDocuments()

    End Sub
    Private Sub grid_Documents_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid_Documents.ItemCommand
        'c: This code is copied from ProjectList
        If e.CommandName = "cmdOpenDoc" Then
        End If
    End Sub
    Private Sub grid_Documents_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid_Documents.ItemDataBound


        If Not e.Item.ItemType = ListItemType.Header And Not e.Item.ItemType = ListItemType.Footer Then
            ' Flag 4 decides whether deleting a document shows a security message or asks for
            ' confirmation.
            If Session("CalenderSec")(4) = "0" Then
                Dim obj As Object
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Assigned Documents','Calendar'); return false; ")

            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Document?');")
            End If
            Dim p_DocumentID As String = e.Item.Cells(1).Text
            Dim p_docPath As String = e.Item.Cells(2).Text
            ' Email documents (file type in cell 7) open the email info page through an Image
            ' control; all other documents open the document info page through an ImageButton,
            ' with backslashes in the path changed to slashes.
            If (e.Item.Cells(7).Text & "").ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes("onclick") = "window.open('../DocumentManagement/EmailInfo.aspx?Id=" & p_DocumentID & "&Page=Calendar&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" + HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) + "~Page=Calendar&EventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "&cancel=EventDetails','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5');"

            Else
                CType(e.Item.FindControl("lnkEditDoc"), ImageButton).Attributes("onclick") = "window.open('../Project/ProjectDocumentInfoView.aspx?docId=" & p_DocumentID & "&docPath=" & p_docPath.Replace("\", "/") & "&requestFrom=../cal/CalendarDetailView.aspx&headerPage=SelectedTab=EventDetails&pEventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "~Page=Calendar&EventID=" & HttpUtility.JavaScriptStringEncode(Request.Params("pEventID")) & "&cancel=EventDetails','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=109.5');"

            End If


        End If

    End Sub
    '8: funtion call inside if condition . when the checkbox is checked in the event detailview then this function is called
    'it updates the event_user table of denormalized table flag_for_search as 1 . Based on this bit the events are fetched in fp_get_useractivities.

    Protected Sub chkOutlook_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOutlook.CheckedChanged
        Try
            Dim userid As Guid = New Guid(Session("gs_user_id").ToString)
            pref_User_functions.gf_AddUpdateUserSyncOptions(userid, ViewState("sEventID").ToString, UserSync.event, chkOutlook.Checked)

            'update sync options for recurring events
            Dim l_table As DataTable

            Dim sqlStatement As String = _
             "select event_id,event_recurrence_id from	event where event_recurrence_id in " & _
                    "(select event_recurrence_id from event e where e.event_id='" & ViewState("sEventID").ToString & "')"
            l_table = TypeHelper.gf_GetDataTable(sqlStatement)

            For Each record In l_table.Rows
                userid = New Guid(Session("gs_user_id").ToString)

                pref_User_functions.gf_AddUpdateUserSyncOptions(userid, record("event_id").ToString, UserSync.event, chkOutlook.Checked)
            Next


            If Not l_table Is Nothing AndAlso l_table.Rows.Count > 0 Then
                sqlStatement = "select isnull(range_type,0) from event_recurrence  where event_recurrence_id='" & l_table.Rows(0)("event_recurrence_id").ToString & "'"

                sqlStatement = mdlData.gf_ExecuteQueryScalar(sqlStatement, clsEvents.Connection)

                ' A series with range_type 1 is rewritten to range_type 2, with
                ' number_of_occurrences set to the number of events in the series.
                If sqlStatement = "1" Then
                    sqlStatement = "update event_recurrence set range_type=2 ,number_of_occurrences=" & _
                             "(select count(*) from event where event.event_recurrence_id='" & _
                             l_table.Rows(0)("event_recurrence_id").ToString & "') where event_recurrence_id='" & _
                             l_table.Rows(0)("event_recurrence_id").ToString & "'"

                    sqlStatement = mdlData.gf_ExecuteQueryScalar(sqlStatement, clsEvents.Connection)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub gridProjectContacts_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProjectContacts.ItemDataBound
        If e.Item.ItemType = ListItemType.Item _
          Or e.Item.ItemType = ListItemType.EditItem _
         Or e.Item.ItemType = ListItemType.SelectedItem _
         Or e.Item.ItemType = ListItemType.AlternatingItem _
            Then

            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(0).Text & "'")


            ' DataGrid renders an empty or null bound cell as "&nbsp;", so only a real EAID (the
            ' contact already attends) pre-checks the box.
            If e.Item.Cells(5).Text <> "" And e.Item.Cells(5).Text <> "&nbsp;" Then
                CType(e.Item.FindControl("chkProjContact"), CheckBox).Checked = True
            End If


        End If
    End Sub

    Private Sub gridteam_projects_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridteam_projects.ItemDataBound

        If e.Item.ItemType = ListItemType.Item _
          Or e.Item.ItemType = ListItemType.EditItem _
         Or e.Item.ItemType = ListItemType.SelectedItem _
         Or e.Item.ItemType = ListItemType.AlternatingItem _
           Then
            ' Cell 5 holds the member's contact id for the double-click link, and cell 6 holds
            ' EAID for the check below.
            e.Item.Attributes.Add("ondblclick", "javascript:window.parent.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & e.Item.Cells(5).Text & "'")


            'Checks for user_id while the gridteam_projects rows are bound on project id change or page load.
            If e.Item.Cells(6).Text <> "" And e.Item.Cells(6).Text <> "&nbsp;" Then
                CType(e.Item.FindControl("chkAssignTeam"), CheckBox).Checked = True

            End If


        End If

    End Sub

    ''' <summary>
    ''' Saves the active-only setting, refills the project lists and keeps the previous selection if
    ''' it is still listed. lDD stays Nothing when no project was selected, and Contains then
    ''' returns False. Contains compares both the text and the value of the list item.
    ''' </summary>
    Private Sub chkActiveOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActiveOnly.CheckedChanged
        '8: Change Switched.

        Dim lDD As ListItem
        If DDProjectID.SelectedValue <> String.Empty Then
            lDD = DDProjectID.SelectedItem
        End If

        gf_WriteSettings(Session("gs_user_id").ToString, "ACTIVE_EVENT_FLAG", chkActiveOnly.Checked)

        fp_FillDropDowns(DDProjectID)

        If DDProjectID.Items.Contains(lDD) Then
            DDProjectID.SelectedValue = lDD.Value
            ddProjectName.SelectedValue = lDD.Value
        End If
    End Sub

End Class
