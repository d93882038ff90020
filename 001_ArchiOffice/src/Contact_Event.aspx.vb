Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Mail

Imports System.Configuration
Imports System.Web.UI.HtmlControls

Public Class Contact_Event
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared query buffer that the lookup loaders and bt_add_Click overwrite before each database
    ''' call. fp_fillgrid declares its own local of the same name, so building the grid query does
    ''' not touch this field.
    ''' </summary>
    Dim ls_sql As String = ""

#Region "System Generated code"
    ''' <summary>
    ''' Ends the response when the session marker does not match. On the first request it seeds the
    ''' entry form and loads the saved sort order, the grid, the filter lists and the autocomplete
    ''' tables. On every request it adjusts the date filter boxes.
    ''' </summary>
    Private Sub Contact_Event_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") has to equal the current SessionID. On a mismatch Response.End stops the
        ' request, so no code below runs and no handler fires.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not IsPostBack Then
            txt_hrs.Text = "1"
            ' Order matters here. fp_getGridSortOrder puts ViewState("OrderBy") in place before
            ' fp_fillgrid appends it to the query. The filter dropdowns are still unbound during
            ' this first fill, so no assignee, project or type filter is applied.
            fp_getGridSortOrder()
            fp_fillgrid()
            fp_FillEventFilters()
            fp_GetDatForAjaxSearch()
            fp_GetLogedUser()
            ' The entry date comes from the client date kept in session when there is one, and
            ' from the server's current date otherwise.
            If Session("ClientDate") IsNot Nothing Then
                date_Entry.Text = AOCulture.ApplyFormat(CStr(Session("ClientDate")), AOCulture.Format.AODate)
            Else
                date_Entry.Text = AOCulture.ApplyFormat(CStr(DateTime.Today), AOCulture.Format.AODate)
            End If
            If Session("ClientDate") IsNot Nothing Then
                ' The same session value is formatted as 12-hour time, so a client time of 14:05
                ' shows as "02:05 PM".
                txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
            Else
                txt_Start.Text = TimeOfDay.ToString("hh:mm tt")
            End If

            ' Log the view access
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Event", Session("Contactid"))

        End If

        ' This runs on postbacks too. gf_RemoveFormat runs on the filter date boxes before the
        ' event handlers read them, and Contact_Event_PreRender calls gf_ApplyFormat on the same
        ' boxes before rendering.
        AOCulture.gf_AddDateFormatInfo(Me)
        AOCulture.gf_RemoveFormat(AOCulture.Format.NoFormat, EventFilter_FromDate, EventFilter_ToDate)


    End Sub
#End Region

#Region " Declaration "
    ''' <summary>
    ''' The box is read-only on the server, so bt_add_Click stores the logged-in user's name as the
    ''' assigned user.
    ''' </summary>
    Private Sub fp_GetLogedUser()
        txt_assignedto.Text = Session("UserName").ToString()
        txt_assignedto.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Builds three tables and keeps them in session. The client autocomplete reads them by the key
    ''' names passed to GetItems in fp_AddAttributes. Each row has a single ID column whose parts
    ''' are joined by ' |. '. The project lists include only active projects on which the current
    ''' user is an active member.
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()

        '_________Get Data Table for Project Ajax Search________
        ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_name as ID From Project "
        ls_sql += " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString() & "' "
        ls_sql += " AND pm.flag_active=1 ;"

        Session("Project_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
        '________Get Data Table for Project Name Ajax Search_________
        ls_sql = "SELECT p.project_name + ' |. ' + CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_number as ID From Project "
        ls_sql += " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString() & "' "
        ls_sql += " AND pm.flag_active=1 ;"

        Session("Projectname_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

        '________Get Data Table for Event Type Ajax Search_________
        ls_sql = "SELECT name + ' |. ' + CAST(event_type_id AS VARCHAR(100)) as ID FROM event_type order by sort_order;"

        Session("dt_eventtype") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

    End Sub
    ''' <summary>
    ''' Binds the type filter and, when a contact is in session, the project autocomplete list, the
    ''' assignee filter and the project filter. Each dropdown gets a blank item at index 0, and
    ''' fp_fillgrid reads that blank value as "no filter".
    ''' </summary>
    Private Sub fp_FillEventFilters()

        ls_sql = "SELECT name, event_type_id FROM event_type order by sort_order;"
        Session("dt_typefilter") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
        dd_typefilter.DataSource = CType(Session("dt_typefilter"), DataTable)
        dd_typefilter.DataValueField = "event_type_id"
        dd_typefilter.DataTextField = "name"
        dd_typefilter.DataBind()
        dd_typefilter.Items.Insert("0", "")

        If Session("ContactId") IsNot Nothing Then

            ' This list joins number and name with ':' and leaves the id part after ' |. ' empty.
            ls_sql = "SELECT project_number  + ':' + project_name + ' |. ' + '' as ID From Project "
            ls_sql += "WHERE contact_id='" & Session("ContactId").ToString & "';"

            Session("Projectfilter_ajax") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

            ' Lists every user who is an attendee on any event, not only on this contact's events,
            ' paired with the name of the contact linked to that user.
            ls_sql = " SELECT DISTINCT C.contact_name,EA2.user_id FROM	contact C,	[user_table] U, event_attendee EA2 " & _
                    "WHERE C.contact_id = U.contact_id AND EA2.user_id = U.user_id ORDER BY C.contact_name ASC ;"
            Session("dd_Assigned") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
            dd_Assigned.DataSource = CType(Session("dd_Assigned"), DataTable)
            dd_Assigned.DataValueField = "user_id"
            dd_Assigned.DataTextField = "contact_name"
            dd_Assigned.DataBind()
            dd_Assigned.Items.Insert("0", "")

            ' Projects of events that this contact attends. The not-null test drops events that
            ' have no project.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project,P.project_id " & _
                      " FROM  [event] E LEFT JOIN  event_attendee EA 	ON E.event_id = EA.event_id" & _
                      "	LEFT JOIN project P ON E.project_id = P.project_id " & _
                      "WHERE EA.contact_id= '" & Session("ContactId").ToString & "'  AND P.Project_ID is not null"
            dd_Events_projectfilter.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Events_projectfilter.DataValueField = "project_id"
            dd_Events_projectfilter.DataTextField = "project"
            dd_Events_projectfilter.DataBind()
            dd_Events_projectfilter.Items.Insert("0", "")


        End If
    End Sub
    ''' <summary>
    ''' Reformats the filter dates and adds the client-side attributes after all handlers have run,
    ''' so they are present on every rendered page.
    ''' </summary>
    Private Sub Contact_Event_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        AOCulture.gf_ApplyFormat(AOCulture.Format.NoFormat, EventFilter_FromDate, EventFilter_ToDate)
        fp_AddAttributes()

    End Sub

    ''' <summary>
    ''' Validates the form and saves a new event. It then finds the event's integer id through the
    ''' GUID it was given and adds attendees. Finally it refreshes the grid and filters and clears
    ''' the title and project boxes.
    ''' </summary>
    Protected Sub bt_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_add.Click
        'Create instance of Event Class and set the properties
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() = "BASIC" Then
            If Me.txt_Type.Text.ToUpper() = "SUBMITTAL" OrElse Me.txt_Type.Text.ToUpper() = "RFI" Then
                Alert.Show("You cannot add \'Submittals\' and RFI\'s in the Basic version.")
                Return
            End If
        End If
        ' If any required field is empty, the page-side validation script is registered and
        ' nothing is saved.
        If date_Entry.Text = "" Or txt_Start.Text = "" Or txt_hrs.Text = "" Or txt_Type.Text = "" Then
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, "", "javascript: validation();", True)
            Return

        ElseIf Session("ContactId") Is Nothing Then
            Return
        Else
            Dim myEventsRecord As New clsEvents
            ' The first space-separated token of the hidden project value is taken as the project
            ' GUID. An empty value leaves ProjectID unset.
            Dim sprojectid As String = Hidden_project.Value.Split(" ")(0)
            Dim seventid As String = Hidden_Type.Value
            ' The current maximum event_id, or 1 when the table is empty, is placed in Event_id.
            ' The id used for the attendees is looked up after the save by GUIDevent_id instead.
            ls_sql = "Select Max(event_id) as maxeventid from event"
            Dim s_maxevent As String = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
            Dim eventid As Integer = 1
            Dim b_return As Boolean = False

            With myEventsRecord
                If s_maxevent <> "" Then
                    .Event_id = s_maxevent
                Else
                    .Event_id = eventid
                End If
                .userid = Guid.Parse(CStr(Session("gs_user_id")))
                .created_by_id = Guid.Parse(CStr(Session("gs_user_id")))
                .ol_client_id = Session("gs_ol_client").ToString
                .EventDate = AOCulture.gf_ConvertToSystemDate(date_Entry.Text.Trim())
                ' The "Hrs" placeholder or a blank gives 0 hours. The end time is the start time
                ' plus these hours, so a start of "09:00 AM" with "1.5" ends at 10:30 AM.
                .EventHrs = IIf(txt_hrs.Text.Trim() = "Hrs" Or txt_hrs.Text.Trim() = "", 0, txt_hrs.Text.Trim())

                ' The "Type" placeholder falls back to Appointment. Only To Do and Milestone,
                ' compared without case, get the status "Pending".
                If txt_Type.Text.Trim() <> "Type" Then
                    .EventType = txt_Type.Text.Trim
                    ' clc_Status field was added to the Event table to be only used for To Dos and Milestones.
                    If txt_Type.Text.Trim().ToUpper() = "TO DO" Or txt_Type.Text.Trim().ToUpper() = "MILESTONE" Then
                        .clc_eventstatus = "Pending"
                    End If

                Else
                    .EventType = "Appointment"
                End If
                .StartDate = AOCulture.gf_ConvertToSystemDate(date_Entry.Text.Trim())
                .EventStartTime = txt_Start.Text.Trim()
                .EventEndTime = CDate(.EventStartTime).AddHours(.EventHrs)
                .ProjectName = txt_Proj_Name.Text.Trim()
                .ProjectNumber = txt_project.Text.Trim()
                .clc_assigned_user = txt_assignedto.Text.Trim()

                If sprojectid Is Nothing OrElse sprojectid = "" Then
                Else
                    .ProjectID = Guid.Parse(sprojectid)
                End If

                ' When the hidden field carries no type id, the type from the first row of
                ' dt_eventtype (the lowest sort_order) is used. Its GUID is parsed from the text
                ' after the last space. If that table is not in session, Event_Type_ID is left
                ' unset.
                If seventid Is Nothing OrElse seventid = "" Then
                    If Session("dt_eventtype") IsNot Nothing Then
                        Dim dt As DataTable
                        dt = CType(Session("dt_eventtype"), DataTable)
                        .Event_Type_ID = Guid.Parse((dt(0)(0)).ToString.Substring((dt(0)(0)).ToString.LastIndexOf(" ") + 1))
                    End If
                Else
                    .Event_Type_ID = Guid.Parse(seventid)
                End If

                .create_date = DateTime.UtcNow
                .modify_date = Date.Now
                .Event_Title = txt_title.Text
                .EventAllDay = False
                ' A new GUID is assigned so the saved row can be found again and its integer
                ' event_id read back for the attendee records.
                myEventsRecord.GUIDevent_id = Guid.NewGuid

                ' The result of the save decides whether any attendees are added. On failure the
                ' method returns before the grid is refreshed.
                Dim flag As Boolean = .SaveRecord("", "")

                If flag = True Then
                    b_return = True
                Else
                    b_return = False
                End If

            End With
            ' Insert attendee record
            Dim rec As New clsEvent_Attendees
            If b_return = True Then
                ' Looks up the stored row's integer id by the GUID that was set before the save.
                ls_sql = "select event_id from event where GUIDevent_id = '" & myEventsRecord.GUIDevent_id.ToString & "';"
                eventid = CInt(mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal")))
                eventid = eventid
            Else
                Return
            End If

            With rec

                ' The first attendee is always the logged-in user, inserted with "Team".
                .Event_id_Attendee = eventid
                .user_id_Attendee = HttpContext.Current.Session("gs_user_id")
                .clc_user_name_Attendee = HttpContext.Current.Session("UserName")
                .ol_client_id_Attendee = Session("gs_ol_client").ToString
            End With
            rec.Insert_AssignProjectContactstoAsAttendee("Team")

            ' The user id linked to the contact, with & "" turning a missing value into an empty
            ' string. When that user is the logged-in user, the second insert is skipped so the
            ' same person is not added twice.
            Dim creatdeby As String = mdlData.gf_ExecuteQueryScalar("SELECT User_ID From Contact WHERE Contact_ID='" & Session("ContactId").ToString & "';" _
                                                            , HttpContext.Current.Session("cnGlobal")) & ""

            If HttpContext.Current.Session("gs_user_id").ToString() <> creatdeby Then
                Dim rec3 As New clsEvent_Attendees
                With rec3
                    .Event_id_Attendee = eventid
                    ' The second attendee is the contact itself, named by its Contact_Name.
                    .contact_id_Attendee = Session("ContactId").ToString()
                    .clc_user_name_Attendee = mdlData.gf_ExecuteQueryScalar("SELECT Contact_Name FROM Contact WHERE Contact_ID='" & Session("ContactId").ToString() & "'", Session("cnGlobal")) & ""

                End With

                rec3.Insert_AssignProjectContactstoAsAttendee("")
            End If


            ' The filter lists are rebuilt so that a project used by the new event can appear in
            ' the project filter.
            fp_fillgrid()
            fp_FillEventFilters()
            txt_title.Text = ""
            txt_Proj_Name.Text = ""
            txt_project.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Lists events in which the session contact is an attendee, either as the contact or as its
    ''' linked user. The list is narrowed by date range, the dropdown filters and the user's
    ''' permission, then sorted by ViewState("OrderBy"). The final query is kept in
    ''' Session("strSQL") and bound at the grid's current page.
    ''' </summary>
    Private Sub fp_fillgrid()
        Dim ls_sql As String = ""
        If Session("ContactId") IsNot Nothing Then

            Dim lcontact_id As String = ""
            ' An empty result means the contact has no linked user, and then only the contact_id
            ' match is used.
            lcontact_id = mdlData.gf_ExecuteQueryScalar("SELECT User_id FROM Contact WHERE Contact_ID='" & Session("ContactId").ToString & "'", _
                                                            Session("cnGlobal")) & ""

            ls_sql = "SELECT  E.Event_id, E.event_date  as [Date], CONVERT(VARCHAR(8),E.start_time,108) AS  Start_time, E.duration, E.name as Title, "
            ls_sql += "P.project_number, P.project_name,"
            ls_sql += "C.Contact_Name as assigned_to,	E.event_type as Type , E.clc_eventstatus as status 	FROM  [event] E "
            ls_sql += "LEFT JOIN  event_attendee EA 	ON E.event_id = EA.event_id	LEFT JOIN project P "
            ls_sql += "ON E.project_id = P.project_id "
            ' The assigned_to column shows the contact linked to the event's creator, not to the
            ' attendee.
            ls_sql += "LEFT JOIN Contact C ON C.User_id=E.Created_by_id "
            If lcontact_id.Trim() = "" Then
                ls_sql += "WHERE EA.contact_id ='" & Session("ContactId").ToString() & "'"
            Else
                ls_sql += "WHERE (EA.contact_id ='" & Session("ContactId").ToString() & "' " & _
                " OR EA.User_id='" & lcontact_id & "')"
            End If


            ' A blank or unparsable from-date becomes 200 years before today, which leaves the
            ' lower bound effectively open.
            Dim fromdate As Date
            If Not String.IsNullOrEmpty(EventFilter_FromDate.Text) Then
                If Not Date.TryParse(EventFilter_FromDate.Text, fromdate) Then
                    fromdate = DateTime.Now.AddYears(-200).Date
                End If
            Else
                fromdate = DateTime.Now.AddYears(-200).Date
            End If

            ' A blank to-date becomes 100 years ahead. An unparsable one becomes Date.MaxValue
            ' minus 500 years, which is 31 Dec 9499.
            Dim todate As Date
            If Not String.IsNullOrEmpty(EventFilter_ToDate.Text) Then
                If Not Date.TryParse(EventFilter_ToDate.Text, todate) Then
                    todate = Date.MaxValue.AddYears(-500).Date
                End If
            Else
                todate = DateTime.Now.AddYears(100).Date
            End If

            ' Dates are written as invariant yyyyMMdd, so 5 Mar 2024 becomes '20240305' whatever
            ' the page culture is.
            ls_sql += " AND E.event_date BETWEEN '" & fromdate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & todate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "'"

            ' The filter is skipped when the dropdown is unbound (SelectedItem Is Nothing on first
            ' load) or when the blank item is chosen.
            If dd_Assigned.SelectedItem Is Nothing OrElse dd_Assigned.SelectedItem.Value.Trim() = "" Then

            Else
                ls_sql += " AND	EA.user_id = '" & dd_Assigned.SelectedItem.Value.Replace("'", "''") & "' "
            End If

            If dd_Events_projectfilter.SelectedValue <> "" Then
                ls_sql += " AND P.project_id = '" & dd_Events_projectfilter.SelectedValue.Replace("'", "''") & "' "
            End If
            If dd_typefilter.SelectedValue <> "" Then
                ls_sql += " AND E.event_type_id = '" & dd_typefilter.SelectedValue.Replace("'", "''") & "' "
            End If

            ' When element 33 of Session("SecContact") is not "1", rows are limited to events that
            ' the logged-in user attends.
            If Session("SecContact")(33).ToString() <> "1" Then
                ls_sql += " AND EA.user_id = '" & Session("gs_user_id").ToString() & "'"
            End If

            'Get the order by clause
            If Me.ViewState("OrderBy") IsNot Nothing Then
                ' The clause is either the value restored by fp_getGridSortOrder or the one set by
                ' grid_event_Sorting.
                ls_sql += " ORDER BY  " & Me.ViewState("OrderBy") & ""
            End If

            Session("strSQL") = ls_sql

            grid_event.DataSource = Nothing
            ' The grid's PageIndex is passed along with the query, and the row count is bounded by
            ' Session("MaximumRecords").
            grid_event.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, grid_event.PageIndex, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

            grid_event.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Each autocomplete box clears itself if its text contains '[' and then calls GetItems with
    ''' the session key of the table that fp_GetDatForAjaxSearch built.
    ''' </summary>
    Private Sub fp_AddAttributes()
        txt_project.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax',false)")
        txt_project.Attributes.Add("autocomplete", "off")
        txt_project.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax',false);")

        txt_Proj_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax',false)")
        txt_Proj_Name.Attributes.Add("autocomplete", "off")
        txt_Proj_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax',false)")
        txt_Type.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'dt_eventtype',false)")
        txt_Type.Attributes.Add("autocomplete", "off")
        txt_Type.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'dt_eventtype',false)")

        txt_hrs.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Type.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_project.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Proj_Name.Attributes.Add("onclick", "javascript:changeColor(this);")
        lnk_list.Attributes.Add("OnClick", "javascript: parent.window.location = '../Cal/EventList.aspx?Page=Calendar'")
        ' The New link opens the calendar detail page in the parent window and passes the current
        ' contact as ContactAttendee.
        lnk_New.Attributes.Add("OnClick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&ContactAttendee=" & Session("ContactId") & "'")

    End Sub
#End Region

#Region " Grid Event "

    ''' <summary>
    ''' The new page index is stored before refilling, because fp_fillgrid reads
    ''' grid_event.PageIndex.
    ''' </summary>
    Private Sub grid_event_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_event.PageIndexChanging
        grid_event.PageIndex = e.NewPageIndex
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' Deletes the event whose id is in the command argument, then refreshes the grid. Both
    ''' permission elements 31 and 32 must be "1"; otherwise it returns silently, matching the
    ''' client-side block set in grid_event_RowDataBound.
    ''' </summary>
    Protected Sub grid_event_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_event.RowCommand
        ' Check for the custom command name from the Button control
        If e.CommandName = "Delete" Then
            If Not (Session("SecContact")(31).ToString() = "1" And Session("SecContact")(32).ToString() = "1") Then
                Return
            End If
            'Get the Event ID from the gridview
            Dim eventId As Integer = e.CommandArgument
            'Delete the event.
            Dim myEventRecord As New clsEvents
            myEventRecord.Event_id = eventId
            myEventRecord.Delete_Event()

            'Refresh Grid
            fp_fillgrid()
        End If

    End Sub
    Private Sub grid_event_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_event.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            Dim cellIndex As Integer
            ' The tooltip is set on every header cell, including columns that cannot be sorted.
            For cellIndex = 0 To grid_event.Columns.Count - 1
                e.Row.Cells(cellIndex).ToolTip = "Sort by " & grid_event.Columns(cellIndex).HeaderText
            Next
        End If

        ' Data rows only. Users without both delete permissions get the security message, and the
        ' click returns false.
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            If Session("SecContact")(31).ToString() = "1" And Session("SecContact")(32).ToString() = "1" Then
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current event?');")
            Else
                CType(e.Row.FindControl("cmd_delete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Calendar');return false;")
            End If

            ' The edit link reads the event id from cell 1, so the grid's second column must show
            ' Event_id.
            CType(e.Row.FindControl("cmd_editEvent"), ImageButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & e.Row.Cells(1).Text & "'; return false;")

        End If
    End Sub

    ''' <summary>
    ''' Handling this event stops GridView from throwing when the "Delete" command fires without a
    ''' data source control. The real delete happens in grid_event_RowCommand.
    ''' </summary>
    Private Sub grid_event_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grid_event.RowDeleting

    End Sub

    ''' <summary>
    ''' Sets the new ORDER BY and header styles, saves them as a user setting and refills the grid.
    ''' The saved value has the form "column|cssClass|orderBy", for example
    ''' "3|gridHeaderSortDESC|event_date DESC", which fp_getGridSortOrder later splits on "|".
    ''' </summary>
    Private Sub grid_event_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_event.Sorting
        ' The next statements are needed to display a small image in the column header indicating the sort orders

        Dim ls_ColNo As String
        Dim LAstSortExpression As String
        Dim LastSortDirection As String
        Dim li_count As Integer

        'See if we are reverses the current sort order
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("OrderBy") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        ' Column 0 and columns without a SortExpression are skipped. For the clicked column the
        ' header class decides the final order, and it overrides the ViewState choice above:
        ' NoSort and ASC go to DESC, and DESC goes to ASC.
        For li_count = 1 To grid_event.Columns.Count - 1

            If grid_event.Columns(li_count).SortExpression = "" Then
                Continue For
            End If

            If e.SortExpression = grid_event.Columns(li_count).SortExpression Then
                If grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_ColNo = CStr(li_count) & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_ColNo = CStr(li_count) & "|gridHeaderSortDESC"
                    Me.ViewState("OrderBy") = e.SortExpression & " DESC"
                ElseIf grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderSortASC"
                    ls_ColNo = CStr(li_count) & "|gridHeaderSortASC"
                    Me.ViewState("OrderBy") = e.SortExpression & " ASC"
                Else
                    ' If the clicked column has none of the three known classes it is reset to
                    ' NoSort, ls_ColNo stays unset, and the saved setting starts with an empty
                    ' column part.
                    grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grid_event.Columns(li_count).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        ' Write setting to DB
        LAstSortExpression = "ContactEventSortOrder|" & Session("gs_user_Id").ToString()
        LastSortDirection = ls_ColNo & "|" & Me.ViewState("OrderBy")
        gf_WriteSettings("", LAstSortExpression, LastSortDirection)

        fp_fillgrid()
    End Sub
    ''' <summary>
    ''' One handler for every filter change, whether a date box or a dropdown, since fp_fillgrid
    ''' reads all the filters itself.
    ''' </summary>
    Protected Sub EventFilter_FromDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_Events_projectfilter.SelectedIndexChanged, dd_Assigned.SelectedIndexChanged, dd_typefilter.SelectedIndexChanged, EventFilter_FromDate.TextChanged, EventFilter_ToDate.TextChanged
        fp_fillgrid()
    End Sub

    ''' <summary>
    ''' Clears only the date range. The dropdown filters keep their selections.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        EventFilter_FromDate.Text = ""
        EventFilter_ToDate.Text = ""
        fp_fillgrid()
    End Sub

    'Reading Grid sorting order
    Private Sub fp_getGridSortOrder()
        ' Restores the user's saved sort. With no setting the grid sorts by event_date. Otherwise
        ' part 2 is the ORDER BY text, part 0 the column index and part 1 that column's header
        ' class.
        Dim ls_order As String
        Dim li_colNo As Integer

        ' Any failure here, such as a bad index or too few parts, is swallowed.
        ' ViewState("OrderBy") then keeps whatever was set before the failure.
        Try
            'Get the last sort order from the table User_Settings
            ls_order = gf_GetSettings("", "ContactEventSortOrder|" + Session("gs_user_Id"), "", "String")
            If ls_order = "" Then
                Me.ViewState("OrderBy") = "event_date"
            Else
                Me.ViewState("OrderBy") = ls_order.Split("|")(2)
                li_colNo = CInt(ls_order.Split("|")(0))
                grid_event.Columns.Item(li_colNo).HeaderStyle.CssClass = ls_order.Split("|")(1)
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
