' Loads and saves the general details of one project, using the project id in Session("pid") and
' the connection in Session("cnGlobal") for every query. The fill methods run SQL through
' gf_GetDataTable2 and bind the results to grids, text boxes, Session value-list caches and
' ViewState. ViewState("projectmiscid") links loading and saving: fp_FillMiscControls records the
' id of the stored Project_misc row, and both save methods insert when it is unset and update when
' it is set. The grid event handlers act on one row and then call the matching bind method again,
' so the grid shows the database state after the change.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A non-empty hidden-field value is stored in Session first, then Session is copied back into
    ''' the field, so a panel chosen on an earlier request survives postbacks where the field comes
    ''' back empty. The label then shows that panel's caption, and empty or unknown values fall back
    ''' to "Info". Example: the field is "" and the session holds "pnlSF330", so the field becomes
    ''' "pnlSF330" and the label shows "SF330".
    ''' </summary>
    Private Sub _showHidePanels()
        If hdnPanelToShow.Value <> String.Empty Then
            Session("_currwindowGeneral") = hdnPanelToShow.Value
        End If

        'This will happen on a postback due  to a user action and not due to a screen click.
        If Not Session("_currwindowGeneral") Is Nothing Then
            hdnPanelToShow.Value = CStr(Session("_currwindowGeneral"))
        End If
        Select Case hdnPanelToShow.Value
            Case "pnlInfo"
                lblcurrentform.InnerHtml = "Info"
            Case "pnlMisc"
                lblcurrentform.InnerHtml = "Misc"
            Case "pnlData"
                lblcurrentform.InnerHtml = "Data"
            Case "pnlCharts"
                lblcurrentform.InnerHtml = "Charts"
            Case "pnlSF330"
                lblcurrentform.InnerHtml = "SF330"
            ' The quick-view panel is captioned "Performance", not "Quickview".
            Case "pnlQuickview"
                lblcurrentform.InnerHtml = "Performance"
            Case Else
                lblcurrentform.InnerHtml = "Info"
        End Select

    End Sub

  
    ''' <summary>
    ''' The LEFT JOIN still returns the project row when it has no contact, with the contact columns
    ''' null. A null contact_name shows as "". DBNull.ToString gives "", so in that case the link
    ''' opens the contact page with an empty ContactId.
    ''' </summary>
    Private Sub fp_FillQuickViewData()
        Dim sSQL As String
        Dim dt As DataTable

        ' Single quotes in the id are doubled before it is placed inside the SQL literal, e.g. O'x
        ' becomes O''x. Every query in this class builds the project filter the same way.
        sSQL = "SELECT p.project_number,p.project_name,c.contact_id,c.contact_name" _
            & " FROM project p LEFT JOIN contact c ON p.contact_id=c.contact_id" _
            & " WHERE p.project_id='" & Session("pid").ToString.Replace("'", "''") & "';"

        dt = New DataTable
        dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)
        ' When no row comes back, the three text boxes and the link keep whatever they held
        ' before.
        If dt.Rows.Count > 0 Then
            txtProjNo.Text = dt.Rows(0)("project_number")
            txtProjName.Text = dt.Rows(0)("project_name")
            txtBillingClient.Text = If(Not IsDBNull(dt.Rows(0)("contact_name")), dt.Rows(0)("contact_name"), "")

            lnkBillingClient.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" + dt.Rows(0)("contact_id").ToString() + "'; return false;")
        End If
    End Sub

    ''' <summary>
    ''' Caches four value lists (vl_id 15, 16, 5 and 6) in Session, each as a single ID column. Its
    ''' text ends in " |. " followed by vl_values_id, so a reader can split on that marker to get
    ''' the key. Example: code "A1", description "Office" and id 7 give "A1: Office |. 7". If one
    ''' query throws, the keys after it are not assigned and keep their earlier values.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Try
            Session("Project_Function_Code") = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), "Select [code]+': '+[description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=15;")
            Session("Project_Profile_Code") = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), "Select [code]+': '+[description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=16;")
            Session("Project_Contacts") = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=5;")
            Session("Project_Milestones") = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=6;")
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Lists the project's function codes with value-list 15 entries, shown as "code: description".
    ''' Rows whose function_code_id is null are excluded. The width is set after binding.
    ''' </summary>
    Private Sub fp_bindGridFunctionCode()
        Dim sPid, sSQL As String

        Try
            sPid = Session("pid").ToString
            sSQL = "SELECT PFC.project_function_code_id,VLV.code +': '+ VLV.[description]as [description],VLV.vl_values_id FROM value_lists_values VLV INNER JOIN project_function_codes PFC"
            sSQL &= " ON PFC.function_code_id = VLV.vl_values_id WHERE VLV.vl_id='15' AND PFC.function_code_id IS NOT NULL"
            sSQL &= " AND PFC.project_id="
            sSQL &= "'" & sPid.Replace("'", "''") & "' ;"
            gridFunctionCodes.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)
            gridFunctionCodes.DataBind()
            gridFunctionCodes.Width = 400
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Unlike the function-code query, this join matches profile_code_id against vl_values_id
    ''' without restricting vl_id.
    ''' </summary>
    Private Sub fp_bindGridProfileCode()
        Dim sPid, sSQL As String

        Try
            sPid = Session("pid").ToString
            sSQL = "SELECT PFC.project_profile_code_id,VLV.code +': '+ VLV.[description]as [description],VLV.vl_values_id FROM value_lists_values VLV INNER JOIN project_profile_code PFC"
            sSQL &= " ON PFC.profile_code_id = VLV.vl_values_id WHERE PFC.profile_code_id IS NOT NULL"
            sSQL &= " AND PFC.project_id="
            sSQL &= "'" & sPid.Replace("'", "''") & "';"
            gridProfileCodes.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)
            gridProfileCodes.DataBind()
            gridProfileCodes.Width = 400
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the contact-role list from value list 5 and puts a blank entry first. Both the role
    ''' table and the fixed status choices are kept in ViewState for later requests of this page.
    ''' </summary>
    Private Sub fp_fillDropDown()
        Dim dtContactRole As DataTable
        Dim EventStatus() As String
        Dim sSQLContactRole As String
        Try
            dtContactRole = New DataTable

            sSQLContactRole = "SELECT description,vl_values_id FROM value_lists_values WHERE vl_id=5 "
            dtContactRole = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQLContactRole)

            Dim dr As DataRow
            dr = dtContactRole.NewRow
            ' Column 1 is vl_values_id and column 0 is description, following the SELECT order.
            ' The blank entry therefore carries an empty Guid as its value.
            dr(1) = System.Guid.Empty
            dr(0) = ""
            dtContactRole.Rows.InsertAt(dr, 0)
            ViewState("ContactRoleDataTable") = dtContactRole

            EventStatus = {" ", "Pending", "Achieved"}
            ' The key is spelled "Event_staus", and anything reading it must use that exact
            ' spelling.
            ViewState("Event_staus") = EventStatus

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Fills the misc text boxes from the project's Project_misc row. A null column leaves its
    ''' control untouched, and both dates go through AOCulture for display. When no row exists, only
    ''' ViewState("id") gets a new Guid; projectmiscid stays unset, so the next save inserts. When
    ''' the row names a photo folder, the folder id is stored and the photo grid is filled.
    ''' </summary>
    Private Sub fp_FillMiscControls()
        Dim dt As DataTable
        Dim sPid, sSQL As String
        Try
            sPid = Session("pid").ToString

            sSQL = "SELECT * FROM Project_misc"
            sSQL &= " WHERE project_id= "
            sSQL &= "'" & sPid.Replace("'", "''") & "' ;"

            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)

            ' A Nothing result exits without touching any control or ViewState entry.
            If dt Is Nothing Then
                Exit Sub
            ElseIf dt.Rows.Count = 0 Then
                ViewState("id") = System.Guid.NewGuid
            Else

                If dt.Rows(0).Item("notes_secure") IsNot DBNull.Value Then
                    txtNotes.Text = dt.Rows(0).Item("notes_secure")
                End If
                If dt.Rows(0).Item("description_short") IsNot DBNull.Value Then
                    txtDiscShort.Text = dt.Rows(0).Item("description_short")
                End If
                If dt.Rows(0).Item("description_long") IsNot DBNull.Value Then
                    txtDiscLong.Text = dt.Rows(0).Item("description_long")
                End If
                If dt.Rows(0).Item("start_date") IsNot DBNull.Value Then
                    txtDateStarted.Text = AOCulture.gf_ConvertToSystemDate(dt.Rows(0).Item("start_date").ToString)
                End If
                If dt.Rows(0).Item("completion_date") IsNot DBNull.Value Then
                    txtComplete.Text = AOCulture.gf_ConvertToSystemDate(dt.Rows(0).Item("completion_date").ToString)
                End If
                If dt.Rows(0).Item("construction_cost") IsNot DBNull.Value Then
                    txtConstrCost.Text = dt.Rows(0).Item("construction_cost")
                End If
                If dt.Rows(0).Item("sitework_measurement") IsNot DBNull.Value Then
                    txtSiteArea.Text = dt.Rows(0).Item("sitework_measurement")
                End If
                If dt.Rows(0).Item("sitework_unit") IsNot DBNull.Value Then
                    txtSiteAreaUnits.Text = dt.Rows(0).Item("sitework_unit")
                End If
                If dt.Rows(0).Item("construction_measure") IsNot DBNull.Value Then
                    txtBuildArea.Text = dt.Rows(0).Item("construction_measure")
                End If
                If dt.Rows(0).Item("construction_unit") IsNot DBNull.Value Then
                    txtBuildAreaUnits.Text = dt.Rows(0).Item("construction_unit")
                End If
                If dt.Rows(0).Item("misc") IsNot DBNull.Value Then
                    txtMisc.Text = dt.Rows(0).Item("misc")
                End If
                ' fp_SaveMisc and fp_SaveProjectData test this value to choose an update over an
                ' insert.
                ViewState("projectmiscid") = dt.Rows(0).Item("project_misc_id")

                If dt.Rows(0).Item("photo_folder_id") IsNot DBNull.Value Then

                    ' The key is spelled "ProectPhotoId", and readers must use that spelling.
                    ViewState("ProectPhotoId") = dt.Rows(0).Item("photo_folder_id").ToString()
                    fp_FillProjectPhotoGrid(dt.Rows(0).Item("photo_folder_id").ToString())

                End If


            End If
        Catch ex As Exception

        End Try
       
    End Sub

    ''' <summary>
    ''' The same query is run twice and bound to both contact grids, ordered by sort_order. A null
    ''' is_default reads as 0, and a null or empty role reads as a single space.
    ''' </summary>
    Protected Sub fb_bindGridContact()
        Dim sPrjid, sSQL As String
        Try
            sPrjid = Session("pid").ToString

            sSQL = "SELECT PC.project_contact_id,ISNULL(PC.is_default, 0) as is_default,PC.contact_id,C.contact_name,ISNULL(NULLIF(PC.contact_role,''),' ') as contact_role,PC.is_active,PC.sort_order FROM project_contact PC"
            sSQL &= " INNER JOIN contact C on PC.contact_id=C.contact_id "
            sSQL &= " where PC.project_id= "
            sSQL &= "'" & sPrjid.Replace("'", "''") & "' ORDER BY PC.sort_order;"

            gridInfoprjcontacts.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)
            gridInfoprjcontacts.DataBind()
            gridInfoprjcontacts.Width = 400

            grid_active.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)
            grid_active.DataBind()

        Catch ex As Exception
            ' A DataGrid throws when CurrentPageIndex is past its last page, e.g. after the only
            ' row on the last page is removed. Stepping back one page and binding again shows the
            ' new last page instead.
            gridInfoprjcontacts.CurrentPageIndex = gridInfoprjcontacts.CurrentPageIndex - 1
            
            gridInfoprjcontacts.DataBind()
        End Try

    End Sub

    ''' <summary>
    ''' The inner join returns only custom fields that have a value row for this project. A Nothing
    ''' result leaves the grid as it was, and the Catch steps back a page as the contact grid does.
    ''' </summary>
    Private Sub fp_FillCustomFieldGrid()
        Dim dt As DataTable
        Dim sPid, sSQL As String
        Try
            sPid = Session("pid").ToString

            sSQL = "SELECT PPC.pref_project_custom_field_id,PPC.field_name,PC.ol_client_id,PC.field_value from pref_project_custom_field PPC"
            sSQL &= " inner join project_custom_field PC on PPC.pref_project_custom_field_id=PC.pref_project_custom_field_id "
            sSQL &= " WHERE project_id= "
            sSQL &= "'" & sPid.Replace("'", "''") & "';"

            dt = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQL)

            If dt Is Nothing Then
                Exit Sub
            Else
                GridCustomfield.DataSource = dt
                GridCustomfield.DataBind()
            End If

        Catch ex As Exception
            GridCustomfield.CurrentPageIndex = GridCustomfield.CurrentPageIndex - 1
            GridCustomfield.DataBind()
        End Try


    End Sub
    ''' <summary>
    ''' The LEFT JOIN keeps events that have no preferred milestone, and their sort_order is null.
    ''' Rows are ordered by sort_order, then newest event_date first, then name.
    ''' </summary>
    Protected Sub fb_bindGridMilestone()
        Dim dtmilestone As DataTable
        Dim sPrjid, sSQLMilestone As String

        Try
            dtmilestone = New DataTable
            sPrjid = Session("pid").ToString
            sSQLMilestone = "SELECT PM.sort_order , event_date,[name],clc_eventstatus,event_id FROM event E LEFT JOIN "
            sSQLMilestone &= "pref_milestones PM ON E.pref_milestone_id = PM.pref_milestone_id where project_id = "
            sSQLMilestone &= "'" & sPrjid.Replace("'", "''") & "'"
            ' Only events of this event type are listed. It is the same id the update handler
            ' writes, so edited rows stay in the list.
            sSQLMilestone &= " AND event_type_id='00000001-0000-0000-0000-000000000000' ORDER BY sort_order ASC, event_date DESC,[name];"
            dtmilestone = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), sSQLMilestone)

            ' Paging is turned on only when at least one row exists.
            If IsNothing(dtmilestone) OrElse dtmilestone.Rows.Count = 0 Then
                gridInfoprjMilestone.AllowPaging = False
            Else
                gridInfoprjMilestone.AllowPaging = True
            End If
            gridInfoprjMilestone.DataSource = dtmilestone
            gridInfoprjMilestone.DataBind()
            gridInfoprjMilestone.Width = 400

        Catch ex As Exception
            gridInfoprjMilestone.CurrentPageIndex = gridInfoprjMilestone.CurrentPageIndex - 1
            gridInfoprjMilestone.DataBind()
        End Try

    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

    End Sub

    ''' <summary>
    ''' Writes the misc record in two steps. First it inserts a blank record under a new Guid, or
    ''' updates the stored id. It then builds a fresh project_misc from that id, sets only
    ''' project_id and notes_secure, and updates again. Example: with no stored id, Guid G is
    ''' inserted, then G gets the project id and notes.
    ''' </summary>
    Private Sub fp_SaveMisc()
        Dim pid As String
        Try
            pid = Session("pid").ToString
            Dim obj As New project_misc
            ' Comparing the ViewState Object with Nothing is True when no id has been stored yet.
            If ViewState("projectmiscid") = Nothing Then
                obj.project_misc_id = System.Guid.NewGuid
                obj.Insert_project_misc()
            Else
                obj.project_misc_id = ViewState("projectmiscid")
                obj.Update_project_misc(ViewState("projectmiscid"))
            End If
            obj = New project_misc(obj.project_misc_id.ToString)
            obj.project_id = System.Guid.Parse(pid)
            obj.notes_secure = txtNotes.Text.Trim
            obj.Update_project_misc(System.Guid.Parse(obj.project_misc_id.ToString))

            ' Storing the id here makes the next save on the same page update this record
            ' instead of inserting a new one.
            ViewState("projectmiscid") = obj.project_misc_id
            ' RegisterClientScriptBlock emits only one block per type and key pair. On a request
            ' that registers this key twice, only the first message reaches the browser.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Saved successfully.','MID'); </script>")
        Catch ex As Exception
            ' The exception is passed on to the caller, and no success message is registered.
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Copies every misc field from the form into a project_misc built from the stored id, or from
    ''' a new Guid when none is stored. It inserts or updates by the same ViewState test as
    ''' fp_SaveMisc.
    ''' </summary>
    Private Sub fp_SaveProjectData()
        Dim obj As project_misc
        Dim pid As String
        Dim projMiscID As Guid = System.Guid.NewGuid
        Try
            pid = Session("pid").ToString

            If ViewState("projectmiscid") <> Nothing Then
                projMiscID = ViewState("projectmiscid")
            End If
            obj = New project_misc(projMiscID.ToString)


            With obj
                ' For a Guid, Nothing equals Guid.Empty, so this branch runs when the constructed
                ' object has no id. The object then takes projMiscID.
                If .project_misc_id = Nothing Or .project_misc_id = System.Guid.Empty Then
                    .project_misc_id = projMiscID
                End If
                .project_id = System.Guid.Parse(pid)
                .notes_secure = txtNotes.Text.Trim

                .description_short = txtDiscShort.Text
                .description_long = txtDiscLong.Text
                If txtDateStarted.Text <> "" Then
                    .start_date = AOCulture.gf_ConvertToSystemDate(txtDateStarted.Text)
                Else
                    ' Blank date text clears the date instead of keeping the old value.
                    .start_date = Nothing
                End If
                If txtComplete.Text <> "" Then
                    .completion_date = AOCulture.gf_ConvertToSystemDate(txtComplete.Text)
                Else
                    .completion_date = Nothing
                End If
                .construction_cost = System.Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtConstrCost.Text.Trim))
                If txtSiteArea.Text.Trim <> "" Then
                    ' CDbl parses with the current culture. Text that is not a number throws, and
                    ' the outer Catch then passes the error on, so no insert, update or message
                    ' happens.
                    .sitework_measurement = CDbl(txtSiteArea.Text)
                Else
                    .sitework_measurement = Nothing
                End If
                .sitework_unit = txtSiteAreaUnits.Text
                If txtBuildArea.Text.Trim <> "" Then
                    .construction_measure = CDbl(txtBuildArea.Text)
                Else
                    .construction_measure = Nothing
                End If
                .construction_unit = txtBuildAreaUnits.Text
                .misc = txtMisc.Text
                ' Each branch registers its own message under the same "Alert Message" key.
                If ViewState("projectmiscid") = Nothing Then
                    .Insert_project_misc()
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('New record created successfully.','MID'); </script>")
                Else
                    .Update_project_misc(ViewState("projectmiscid"))
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Existing record updated successfully.','MID'); </script>")
                End If
                ' After an insert, storing the id makes the next save on this page update the same
                ' row.
                ViewState("projectmiscid") = .project_misc_id
            End With
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the event whose id is in cell 4, the cell the other milestone handlers also read. It
    ''' then refreshes the grid and the milestone dropdown. Any exception is ignored, and the grid
    ''' is left as it was.
    ''' </summary>
    Private Sub gridInfoprjMilestone_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjMilestone.DeleteCommand
        Try


            Dim obj As New clsEvents
            obj.DeleteEntry(e.Item.Cells(4).Text)

            'bind Milestone grid
            fb_bindGridMilestone()

            'Bind filtered pref_milestone dropdown
            fp_fillDropDownPrefMilestones()


            ' When only one page is left, the index is reset to 0 and the grid is bound again, so
            ' it shows that page.
            If gridInfoprjMilestone.PageCount = 1 Then
                gridInfoprjMilestone.CurrentPageIndex = 0

                fb_bindGridMilestone()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Saves the edited milestone row as an event of the fixed event type. The project id is parsed
    ''' as a Guid from Session, and no Try surrounds this handler, so a parse or save error goes to
    ''' the caller.
    ''' </summary>
    Private Sub gridInfoprjMilestone_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjMilestone.ItemCommand

        If e.CommandName = "Update" Then
            Dim objEvents As New clsEvents
            Dim projID As Guid

            '/ The update command was issued
            'Read the record fields into the object
            projID = System.Guid.Parse(CStr(Session("pid")))
            objEvents.clc_project_id = projID

            objEvents.ProjectID = projID


            objEvents.Event_id = CLng(e.Item.Cells(4).Text)
            objEvents.modify_date = System.DateTime.Now()
            objEvents.name = CType(e.Item.FindControl("txtname"), TextBox).Text()
            objEvents.Event_Title = CType(e.Item.FindControl("txtname"), TextBox).Text()
            objEvents.clc_eventstatus = CType(e.Item.FindControl("txtEventStatus"), TextBox).Text()

            ' The status check ignores case. Example: "achieved" marks progress done (1), while
            ' "Pending" or blank gives 0.
            If Not String.IsNullOrEmpty(objEvents.clc_eventstatus) AndAlso objEvents.clc_eventstatus.ToUpper = "ACHIEVED" Then
                objEvents.flag_progress_done = 1
            Else
                objEvents.flag_progress_done = 0
            End If

            objEvents.Event_Type_ID = Guid.Parse("00000001-0000-0000-0000-000000000000")
            objEvents.EventAllDay = False
            ' In VB, comparing a string with Nothing treats Nothing as "", so this checks that a
            ' date was typed. Without one, the date and time fields are not set here.
            If CType(e.Item.FindControl("txtdate"), TextBox).Text <> Nothing Then
                objEvents.EventDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text())
                objEvents.StartDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text())
                objEvents.EndDate = AOCulture.gf_ConvertToSystemDate(CType(e.Item.FindControl("txtdate"), TextBox).Text())
                ' The start is the current clock time and the end is 30 minutes later, e.g. 14:10
                ' gives 14:40, matching EventHrs of 0.5.
                objEvents.EventStartTime = TimeOfDay
                objEvents.EventEndTime = TimeOfDay.AddMinutes(30)
                objEvents.EventHrs = 0.5
            End If

            objEvents.SaveRecord(objEvents.Event_id, "")

            'binding grid
            fb_bindGridMilestone()

        End If
    End Sub

    ''' <summary>
    ''' The header gets a tooltip on cell 2. Each data row gets a click script on its status box,
    ''' and typing in the box is blocked, so the status changes only through Eventstatus.
    ''' </summary>
    Private Sub gridInfoprjMilestone_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInfoprjMilestone.ItemDataBound
        Dim eventid As Integer
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "Click the Status for a MileStone to change it"

        ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            Dim txt_Status As TextBox = CType(e.Item.FindControl("txteventStatus"), TextBox)
            Dim eventStatus As String
            eventStatus = txt_Status.Text()
            txt_Status.Attributes.Add("onclick", "return Eventstatus('" + CType(e.Item.FindControl("txteventStatus"), TextBox).ClientID + "');")
            txt_Status.Attributes.Add("onkeypress", "return false;")

            eventid = CInt(e.Item.Cells(4).Text)
            ' The edit button sends the parent window to the calendar detail view for this event.
            ' Returning false stops the button from posting back.
            CType(e.Item.FindControl("cmd_EditMilestone"), ImageButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Cal/CalendarDetailView.aspx?SelectedTab=EventDetails&Page=Calendar&pEventID=" & eventid & "'; return false;")
        End If
    End Sub
    Private Sub gridInfoprjMilestone_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridInfoprjMilestone.PageIndexChanged

        Try
            ' A DataGrid shows the new page only after it is bound again, which is why the grid is
            ' rebound after the index changes.
            gridInfoprjMilestone.CurrentPageIndex = e.NewPageIndex
            'bind Milestone grid
            fb_bindGridMilestone()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub gridInfoprjcontacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjcontacts.DeleteCommand
        Try

            Dim obj As New project_contact
            ' Cell 0 must hold the project_contact_id as Guid text. If parsing fails, the Catch
            ' ignores the error and nothing is deleted.
            obj.Delete_project_contact(System.Guid.Parse(e.Item.Cells(0).Text))
            ' Rebinding refreshes both contact grids, which share one query.
            fb_bindGridContact()
        Catch ex As Exception

        End Try

    End Sub

End Class
