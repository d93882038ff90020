' Handles the grid and button events of a project page: contacts, custom fields, team,
' publications, awards, function codes, profile codes and milestones. Most handlers read the
' current project id from Session("pid"), save through an entity class or SQL run on the shared
' Session("cnGlobal") connection, and then rebind the grid they changed. Reordering contacts takes
' two postbacks: the hidden fields hdnContactSortOrderFirst and hdnContactSortOrderSecond carry
' "sortOrder^projectContactId" pairs between them. During data binding, the function- and
' profile-code grids save their footer textbox client ids in ViewState, and Page_PreRender reads
' those ids later. Many handlers catch and discard every exception, so a failure leaves the grid
' showing its previous data.
Option Strict Off
Imports System.Drawing
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

    Private Sub gridInfoprjcontacts_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInfoprjcontacts.ItemCommand


        ' Update copies the edit controls of the clicked row into a new project_contact and saves
        ' it against the row's project_contact id, which is in cell 0.
        If e.CommandName = "Update" Then

            Dim pro_con As New project_contact

            Dim guiditem As Guid

            ' Session("pid") must hold GUID text. This handler has no Try, so a parse failure
            ' reaches the page's error handling.
            guiditem = Guid.Parse(Session("pid"))

            pro_con.project_id = guiditem
            ' Unchecked_project_contact runs for the whole project before this row is saved with
            ' is_default = 1, so its effect on the project's contacts is applied first.
            If CType(e.Item.FindControl("chkisdefault"), CheckBox).Checked = True Then
                pro_con.is_default = 1
                pro_con.Unchecked_project_contact(guiditem)
            Else
                pro_con.is_default = 0
            End If
            pro_con.contact_role = CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Text


            If CType(e.Item.FindControl("chkFlagActive"), CheckBox).Checked = True Then
                pro_con.is_active = 1
            Else
                pro_con.is_active = 0
            End If
            pro_con.Update_project_contact(Guid.Parse(e.Item.Cells(0).Text))

        ElseIf e.CommandName = "Moveupdown" Then

            ' A swap needs two clicks. hdnContactSortOrderFirst holds the first pick as
            ' "sortOrder^id", built from cell 2 (sort order) and cell 0 (project_contact id). If
            ' the second click has the same sort order as the first, the same row was picked
            ' twice, so both fields are cleared and the swap is cancelled.
            If hdnContactSortOrderSecond.Value = "" Then

                If hdnContactSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(2).Text Then 'GetsortOrder
                    hdnContactSortOrderSecond.Value = e.Item.Cells(2).Text & "^" & e.Item.Cells(0).Text 'Get Member ID
                Else
                    hdnContactSortOrderFirst.Value = "" : hdnContactSortOrderSecond.Value = ""
                    Return
                End If
            End If


            If hdnContactSortOrderSecond.Value = "" Then Return

            ' Identical pairs mean nothing would change, so the method returns and leaves the
            ' hidden fields as they are.
            If hdnContactSortOrderFirst.Value = hdnContactSortOrderSecond.Value Then Return

            ' The sort orders are crossed between the two rows. With First = "3^A" and Second =
            ' "5^B", this call gives row A sort order 5 and the next call gives row B sort order
            ' 3.
            fp_UpdateContactSortOrder(hdnContactSortOrderSecond.Value.Split("^")(0), hdnContactSortOrderFirst.Value.Split("^")(1))


            fp_UpdateContactSortOrder(hdnContactSortOrderFirst.Value.Split("^")(0), hdnContactSortOrderSecond.Value.Split("^")(1))

            ' Clearing both fields makes the next Moveupdown click start a new pair.
            hdnContactSortOrderFirst.Value = ""
            hdnContactSortOrderSecond.Value = ""

            ' The grid is rebound so its rows appear in the new sort_order sequence.
            fb_bindGridContact()


        End If
    End Sub

    ''' <summary>
    ''' Sets sort_order for one project_contact row with a parameterized UPDATE. The WHERE clause
    ''' also matches project_id from Session("pid"), so an id belonging to another project updates
    ''' no rows.
    ''' </summary>
    Private Sub fp_UpdateContactSortOrder(ByVal sortOrder As String, ByVal projectContactId As String)
        Dim cn As SqlClient.SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)
        ' The connection is shared across the session. It is opened only if it was closed and, in
        ' Finally, closed only in that case, so it is left in the state the caller had.
        Dim wasClosed As Boolean = (cn.State = ConnectionState.Closed)
        If wasClosed Then cn.Open()
        Try
            Using cmd As New SqlClient.SqlCommand("UPDATE project_contact SET sort_order=@sort_order WHERE project_id=@project_id AND project_contact_id=@project_contact_id", cn)
                cmd.Parameters.AddWithValue("@sort_order", sortOrder)
                cmd.Parameters.AddWithValue("@project_id", Session("pid").ToString)
                cmd.Parameters.AddWithValue("@project_contact_id", projectContactId)
                cmd.ExecuteNonQuery()
            End Using
        Finally
            If wasClosed Then cn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Only data rows (Item, AlternatingItem, SelectedItem) are wired. On keyup and focus, the role
    ''' textbox is cleared if its text contains '[' and then calls GetItems with the
    ''' 'Project_Contacts' list; browser autocomplete is turned off.
    ''' </summary>
    Private Sub gridInfoprjcontacts_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInfoprjcontacts.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contacts',false)")
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtContactMemberRole"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contacts',false)")

            If Not e.Item.FindControl("chkIsDefault") Is Nothing Then
                Dim chk As CheckBox = e.Item.FindControl("chkisdefault")
                ' The onclick returns the result of SelectOnlyOneCheckboxInGrid, so the script can
                ' cancel the click. It is given this checkbox's ClientID so it can tell this box
                ' apart from the others in the grid.
                chk.Attributes.Add("onclick", "return SelectOnlyOneCheckboxInGrid('" + CType(e.Item.FindControl("chkisdefault"), CheckBox).ClientID + "');")
            End If

            ' Cell 4 must hold the contact GUID; Guid.Parse throws on any other text. The parsed
            ' value is written back in standard GUID form before it is put into the URL.
            Dim contactId As Guid = Guid.Parse(e.Item.Cells(4).Text)

            ' Clicking the link sends the parent window to the contact edit page. Returning false
            ' stops the LinkButton from posting back.
            CType(e.Item.FindControl("linkbtnContact_Name"), LinkButton).Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & contactId.ToString & "'; return false;")

        End If

    End Sub

    ''' <summary>
    ''' Saves the edited value of one custom field. The key is the project GUID plus the field row
    ''' id in label lblid, and ol_client_id comes from Session("gs_ol_client"). The grid is then
    ''' refilled.
    ''' </summary>
    Private Sub GridCustomfield_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridCustomfield.ItemCommand

        If e.CommandName = "Update" Then

            Dim project_custFil As New project_custom_field

            Dim guiditem As Guid

            guiditem = Guid.Parse(Session("pid"))

            project_custFil.field_value = CType(e.Item.FindControl("txtfieldvalue"), TextBox).Text
            project_custFil.ol_client_id = Session("gs_ol_client").ToString()

            project_custFil.Update_project_custom_field(guiditem, Guid.Parse(CType(e.Item.FindControl("lblid"), Label).Text))
            fp_FillCustomFieldGrid()
        End If
    End Sub

    ''' <summary>
    ''' A DataGrid does not keep its data across postbacks, so after changing the page index the
    ''' grid must be refilled.
    ''' </summary>
    Private Sub GridCustomfield_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridCustomfield.PageIndexChanged
        Try
            GridCustomfield.CurrentPageIndex = e.NewPageIndex
            fp_FillCustomFieldGrid()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Loads the project team by joining project_member to user_table for clc_user_name. The
    ''' project id is placed inside quotes in the SQL text.
    ''' </summary>
    Protected Sub fp_bindGridTeam()
        Try
            Dim orderstring As String
            orderstring = Session("pid").ToString

            Dim cnDB As New SqlClient.SqlConnection
            Dim dsGrid As New Data.DataSet

            Dim sqlQuery As String

            ' isnull turns a missing flag_use_for_proposal into 0, so the bound column always
            ' receives a value.
            sqlQuery = "select a.project_member_id,a.user_id,b.clc_user_name,a.member_role,isnull(a.flag_use_for_proposal,0)as flag_use_for_proposal from project_member a"

            sqlQuery += " inner join user_table b "
            sqlQuery &= "on a.[user_id]=b.user_id"
            sqlQuery += " where a.project_id= "
            sqlQuery &= "'" & orderstring & "' "
            sqlQuery &= "ORDER BY  sort_order ;"

            Dim dt As New DataTable

            ' gf_GetDataTable2 runs the query on the session-wide connection, the same one the
            ' other queries in this class use.
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlQuery)
            gridTeam.DataSource = dt
            gridTeam.DataBind()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the project's publications in descending project_publication_id order, using the same
    ''' quoted-project-id query pattern as fp_bindGridTeam.
    ''' </summary>
    Protected Sub fp_bindPublications()
        Try

            Dim orderstring As String
            orderstring = Session("pid").ToString

            Dim cnDB As New SqlClient.SqlConnection
            Dim dsGrid As New Data.DataSet

            Dim sqlQuery As String

            sqlQuery = "SELECT project_publication_id,publication_name,publication_year,flag_use FROM project_publication"

            sqlQuery += " WHERE project_id= "
            sqlQuery &= "'" & orderstring & "' "
            sqlQuery &= "ORDER BY project_publication_id desc;"

            Dim dt As New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlQuery)
            gridPublications.DataSource = dt
            gridPublications.DataBind()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the project's awards in descending project_award_id order, built the same way as
    ''' fp_bindPublications.
    ''' </summary>
    Protected Sub fp_bindAwards()
        Try

            Dim orderstring As String
            orderstring = Session("pid").ToString

            Dim cnDB As New SqlClient.SqlConnection
            Dim dsGrid As New Data.DataSet

            Dim sqlQuery As String

            sqlQuery = "SELECT project_award_id,name,award_year,flag_use FROM project_award"

            sqlQuery += " WHERE project_id= "
            sqlQuery &= "'" & orderstring & "' "
            sqlQuery &= "ORDER BY project_award_id desc;"

            Dim dt As New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlQuery)
            gridAward.DataSource = dt
            gridAward.DataBind()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Paging the contacts grid re-runs fb_bindGridContact so the new page has data. Any error is
    ''' discarded and the previous page stays visible.
    ''' </summary>
    Private Sub gridInfoprjcontacts_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridInfoprjcontacts.PageIndexChanged
        Try
            gridInfoprjcontacts.CurrentPageIndex = e.NewPageIndex
            fb_bindGridContact()
        Catch ex As Exception
        End Try

    End Sub

#Region "Profile Functioncodes"

    ''' <summary>
    ''' Cell 0 holds the project_function_code id that is deleted. The grid is rebound so the
    ''' removed row disappears.
    ''' </summary>
    Private Sub gridFunctionCodes_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFunctionCodes.DeleteCommand
        Try
            Dim function_codes As New project_function_codes
            function_codes.Delete_project_function_codes(Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Insert comes from the footer row. HiddenFooterDescription holds the GUID of the function
    ''' code picked in the footer textbox. If it is empty, Exit Try skips both the insert and the
    ''' rebind.
    ''' </summary>
    Private Sub gridFunctionCodes_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFunctionCodes.ItemCommand

        Try

            Dim function_codes As New project_function_codes

            If e.CommandName = "Insert" Then
                If CType(e.Item.FindControl("HiddenFooterDescription"), HiddenField).Value = "" Then Exit Try

                Dim guiditem As Guid
                guiditem = Guid.Parse(Session("pid"))


                function_codes.project_id = guiditem
                ' The new link row gets its id here, before Insert_project_function_codes runs;
                ' ol_client_id is fixed at 1.
                function_codes.project_function_code_id = Guid.NewGuid
                function_codes.ol_client_id = 1

                function_codes.function_code_id = Guid.Parse(CType(e.Item.FindControl("HiddenFooterDescription"), HiddenField).Value)

                function_codes.Insert_project_function_codes()
                fp_bindGridFunctionCode()

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Data rows and the footer textbox get the same clear-on-'[' and GetItems wiring as the
    ''' contacts grid, using the 'Project_Function_Code' list.
    ''' </summary>
    Private Sub gridFunctionCodes_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridFunctionCodes.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
            End If

            'Place Input field in New Row in Footer
            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Function_Code',false)")

                ' The footer textbox's client id is stored for Page_PreRender, which builds the
                ' focus script for the add buttons from it. The value stays in ViewState across
                ' postbacks where the grid is not rebound.
                Me.ViewState("SetFunctionGridFocus") = CType(e.Item.Cells(1).FindControl("txtFooterDescription"), TextBox).ClientID
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' After a page change the data is reloaded, as in the other paging handlers.
    ''' </summary>
    Private Sub gridFunctionCodes_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridFunctionCodes.PageIndexChanged
        Try
            gridFunctionCodes.CurrentPageIndex = e.NewPageIndex
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only function_code_id is changed. It is read from the row's HiddenDescription field and
    ''' applied to the project_function_code id in cell 0.
    ''' </summary>
    Private Sub gridFunctionCodes_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridFunctionCodes.UpdateCommand

        Try
            Dim function_codes As New project_function_codes
            function_codes.function_code_id = Guid.Parse(CType(e.Item.FindControl("HiddenDescription"), HiddenField).Value)
            function_codes.Update_project_function_codes(Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridFunctionCode()
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' PreRender runs after the postback events and any rebinding, so the focus ids saved in
    ''' ViewState during this request's binding are already set here. The AOCulture calls apply
    ''' currency or percentage formatting to the listed labels and textboxes.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Try
            AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyDollarNoCent, lblBBilledToDate, lblBCostToDate, lblBTotalBilled, lblATotBudHours, lblATotOverBudHours, lblATotTotalHours, txtTotalCostToDate, txtNetBillPlusMarkup, txtTotalAccuredProfit)
            AOCulture.gf_ApplyFormat(AOCulture.Format.Percentage, txtComplete, txtDateStarted)
            AOCulture.gf_ApplyFormat(AOCulture.Format.CurrencyDollarNoCent, txtConstrCost)

            'Apply javacript Button click to give oppertunity for copy/paste

            btnAddFunctionCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & Me.ViewState("SetFunctionGridFocus") & "').focus(); return false;")
            ' Both add controls move focus to the footer textbox of their grid and return false,
            ' so they never post back.
            linkbtnAddFunctioncodes.Attributes.Add("onclick", "javascript: document.getElementById('" & Me.ViewState("SetFunctionGridFocus") & "').focus(); return false;")

            btnAddProfileCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & Me.ViewState("SetProfileGridFocus") & "').focus(); return false;")
            lnkAddProfileCodes.Attributes.Add("onclick", "javascript: document.getElementById('" & Me.ViewState("SetProfileGridFocus") & "').focus(); return false;")
        Catch ex As Exception
        End Try
    End Sub

#Region "Profile Profilecodes"

    ''' <summary>
    ''' Deletes the project_profile_code row whose id is in cell 0, then rebinds.
    ''' </summary>
    Private Sub gridProfileCodes_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProfileCodes.DeleteCommand
        Try
            Dim profile_codes As New project_profile_code
            profile_codes.Delete_project_profile_code(Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridProfileCode()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works the same as the function-code insert. An empty HiddenFooterDescription cancels the
    ''' insert; otherwise a new project_profile_code id is generated and ol_client_id is set to 1.
    ''' </summary>
    Private Sub gridProfileCodes_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProfileCodes.ItemCommand
        Try
            Dim profile_codes As New project_profile_code
            If e.CommandName = "Insert" Then
                If CType(e.Item.FindControl("HiddenFooterDescription"), HiddenField).Value = "" Then Exit Try

                Dim guiditem As Guid
                guiditem = Guid.Parse(Session("pid"))

                profile_codes.project_id = guiditem
                profile_codes.project_profile_code_id = Guid.NewGuid
                profile_codes.ol_client_id = 1

                profile_codes.profile_code_id = Guid.Parse(CType(e.Item.FindControl("HiddenFooterDescription"), HiddenField).Value)

                profile_codes.Insert_project_profile_code()
                fp_bindGridProfileCode()

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the autocomplete wiring of the function-code grid, with the 'Project_Profile_Code'
    ''' list.
    ''' </summary>
    Private Sub gridProfileCodes_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProfileCodes.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")

            End If

            'Place Input field in New Row in Footer
            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtFooterDescription"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Profile_Code',false)")

                ' Saved for Page_PreRender, which uses it to focus this footer textbox from
                ' btnAddProfileCodes and lnkAddProfileCodes.
                Me.ViewState("SetProfileGridFocus") = CType(e.Item.Cells(1).FindControl("txtFooterDescription"), TextBox).ClientID
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces profile_code_id with the GUID in HiddenDescription on the row whose id is in cell
    ''' 0.
    ''' </summary>
    Private Sub gridProfileCodes_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProfileCodes.UpdateCommand

        Try
            Dim profile_codes As New project_profile_code
            profile_codes.profile_code_id = Guid.Parse(CType(e.Item.FindControl("HiddenDescription"), HiddenField).Value)
            profile_codes.Update_project_profile_code(Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridProfileCode()
        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' For each entry in ddlMilestones, reads the pref_milestones row (only if add_flag is not 0),
    ''' saves a Pending milestone event for the current project, then adds the current user as an
    ''' attendee. The milestone grid and dropdown are reloaded at the end.
    ''' </summary>
    Protected Sub btnAddAllMilestone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAllMilestone.Click
        Try
            Dim DtMilestone As Data.DataTable
            Dim projectId As String

            projectId = Session("pid").ToString

            Dim Projectname As String
            Projectname = Session("pnum").ToString + ": " + Session("pname").ToString

            Dim clsevent As New clsEvents
            Dim attendees As New clsEvent_Attendees
            DtMilestone = New Data.DataTable
            Dim sqlstring As String

            ' If any step throws, the Catch ends the loop. Milestones saved in earlier iterations
            ' remain, and the grid and dropdown are not reloaded.
            For icount As Integer = 0 To ddlMilestones.Items.Count - 1

                ' Parsing the dropdown value as a GUID and writing it back means only GUID text is
                ' placed into the query.
                sqlstring = "SELECT pref_milestone_id,description from pref_milestones where add_flag<>0 AND pref_milestone_id='" + Guid.Parse(ddlMilestones.Items(icount).Value).ToString + "';"

                DtMilestone = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sqlstring)

                ' One clsevent and one attendees instance are reused on every pass. Each field is
                ' assigned again, including a new GUIDevent_id, so values from the previous
                ' milestone are replaced.
                clsevent.ol_client_id = 1
                clsevent.create_date = Date.Now()
                clsevent.ProjectID = Guid.Parse(projectId)
                clsevent.clc_eventstatus = "Pending"
                ' Rows(0) throws if no row came back, for example when add_flag is 0 for this
                ' milestone. That stops the loop at this entry.
                clsevent.name = DtMilestone.Rows(0).Item("description").ToString
                clsevent.Event_Title = DtMilestone.Rows(0).Item("description").ToString
                clsevent.pref_milestone_id = Guid.Parse(DtMilestone.Rows(0).Item("pref_milestone_id").ToString)
                clsevent.created_by_id = Guid.Parse(Session("gs_user_id"))
                clsevent.Event_Type_ID = Guid.Parse("00000001-0000-0000-0000-000000000000")
                clsevent.EventType = "Milestone"
                clsevent.clc_project_name_full = Projectname
                clsevent.clc_project_name = Session("pname").ToString
                clsevent.clc_project_number = Session("pnum").ToString
                clsevent.clc_eventstatus = "Pending"
                clsevent.sort_order = 0
                clsevent.EventAllDay = False
                clsevent.GUIDevent_id = Guid.NewGuid()
                clsevent.SaveRecord("", "")

                'Get Event ID and create Attendees record
                sqlstring = ""
                ' The numeric event_id is read back using the GUIDevent_id set just before
                ' SaveRecord, and the attendee row is linked to that id.
                sqlstring = "select event_id from event where GUIDevent_id = '" + clsevent.GUIDevent_id.ToString + "';"

                attendees.Event_id_Attendee = mdlData.gf_ExecuteQueryScalar(sqlstring, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                ' The logged-in user id from Session("gs_user_id") is used for both the contact
                ' and the user of the attendee.
                attendees.contact_id_Attendee = Session("gs_user_id")
                attendees.user_id_Attendee = Session("gs_user_id")
                sqlstring = ""
                sqlstring = "SELECT clc_user_name FROM user_table where user_id='" & Session("gs_user_id") & "';"
                attendees.clc_user_name_Attendee = mdlData.gf_ExecuteQueryScalar(sqlstring, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                attendees.ol_client_id_Attendee = 1
                attendees.Insert_AssignProjectContactstoAsAttendee("")

                ' The table is replaced on the next pass anyway. Clearing it means a stale row
                ' cannot stay in DtMilestone after this milestone is done.
                DtMilestone.Rows.Clear()
            Next

            ' The milestone grid and dropdown are reloaded together so the page shows the
            ' milestones just added.
            fb_bindGridMilestone()
            fp_fillDropDownPrefMilestones()
        Catch ex As Exception
        End Try
    End Sub
End Class
