Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Security.Cryptography
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

#Region "Joined events"
    Private Sub lnkSaveMisc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveMisc.Click
        fp_SaveMisc()
    End Sub

    Private Sub imgbtnSaveData_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles imgbtnSaveData.Click
        fp_SaveProjectData()
    End Sub

    ''' <summary>One handler serves both radios, as on ProjectPerformance; refresh decides by radioAccured.Checked.</summary>
    Protected Sub radioAccured_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioAccured.CheckedChanged, radioCash.CheckedChanged
        refresh()
    End Sub
#End Region

#Region "Milestones"
    ''' <summary>The preference milestones that can still be added: flagged for adding and not yet on this project.</summary>
    Private Sub fp_fillDropDownPrefMilestones()
        Dim dt As New DataTable
        ' The IS NOT NULL filter matters because NOT IN against a subquery that returns a NULL
        ' matches no rows, which would empty the list. Preference milestones already used as
        ' events on this project are left out, so the list shrinks as milestones are added.
        Using cmd As New SqlCommand("SELECT pref_milestone_id, description FROM pref_milestones WHERE add_flag<>0 AND pref_milestone_id NOT IN (SELECT pref_milestone_id FROM event WHERE project_id=@pid AND pref_milestone_id IS NOT NULL) ORDER BY sort_order, description", CType(Session("cnGlobal"), SqlConnection))
            ' Session("pid") must hold a GUID string, or Guid.Parse throws before the query runs.
            cmd.Parameters.Add("@pid", SqlDbType.UniqueIdentifier).Value = Guid.Parse(Session("pid").ToString)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        ddlMilestones.DataTextField = "description"
        ' The value is the preference milestone GUID, which btnAddMilestones_Click parses back
        ' with Guid.Parse.
        ddlMilestones.DataValueField = "pref_milestone_id"
        ddlMilestones.DataSource = dt
        ddlMilestones.DataBind()
    End Sub

    ''' <summary>
    ''' Adds one milestone as a Pending event on the project, with the current user as attendee, the
    ''' way btnAddAllMilestone_Click adds each: the name typed in txtMilestones, else the milestone
    ''' picked in ddlMilestones.
    ''' </summary>
    Protected Sub btnAddMilestones_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddMilestones.Click
        Try
            Dim clsevent As New clsEvents
            Dim attendees As New clsEvent_Attendees
            ' Typed text wins over the dropdown. A typed name leaves pref_milestone_id unset, so
            ' that preference milestone stays offered in ddlMilestones.
            If txtMilestones.Text.Trim <> "" Then
                clsevent.name = txtMilestones.Text.Trim
            ElseIf ddlMilestones.SelectedItem IsNot Nothing Then
                clsevent.name = ddlMilestones.SelectedItem.Text
                clsevent.pref_milestone_id = Guid.Parse(ddlMilestones.SelectedValue)
            Else
                ' With no typed name and no dropdown item, nothing is saved and the lists are not
                ' refreshed.
                Exit Sub
            End If
            clsevent.Event_Title = clsevent.name
            clsevent.ol_client_id = 1
            clsevent.create_date = Date.Now()
            clsevent.ProjectID = Guid.Parse(Session("pid").ToString)
            clsevent.clc_eventstatus = "Pending"
            clsevent.created_by_id = Guid.Parse(Session("gs_user_id"))
            clsevent.Event_Type_ID = Guid.Parse("00000001-0000-0000-0000-000000000000")
            clsevent.EventType = "Milestone"
            ' Number and name are joined with ": ", so pnum "P-12" and pname "Library" give "P-12:
            ' Library".
            clsevent.clc_project_name_full = Session("pnum").ToString + ": " + Session("pname").ToString
            clsevent.clc_project_name = Session("pname").ToString
            clsevent.clc_project_number = Session("pnum").ToString
            clsevent.sort_order = 0
            clsevent.EventAllDay = False
            clsevent.GUIDevent_id = Guid.NewGuid()
            clsevent.SaveRecord("", "")

            ' The attendee row needs the event_id created by SaveRecord, so this lookup has to
            ' come after the save.
            attendees.Event_id_Attendee = mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" + clsevent.GUIDevent_id.ToString + "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            attendees.contact_id_Attendee = Session("gs_user_id")
            attendees.user_id_Attendee = Session("gs_user_id")
            attendees.clc_user_name_Attendee = mdlData.gf_ExecuteQueryScalar("SELECT clc_user_name FROM user_table where user_id='" & Session("gs_user_id") & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            attendees.ol_client_id_Attendee = 1
            attendees.Insert_AssignProjectContactstoAsAttendee("")

            ' Rebinding the grid and refilling the dropdown after the save drops the just-used
            ' preference milestone from ddlMilestones through the NOT IN filter.
            txtMilestones.Text = ""
            fb_bindGridMilestone()
            fp_fillDropDownPrefMilestones()
        Catch ex As Exception
            ' Errors are shown to the user as a browser alert and are not rethrown.
            OpenWindow(ex.Message, "ProjectGeneral")
        End Try
    End Sub
#End Region

#Region "Photos"
    ''' <summary>
    ''' Fills gridProjectPhoto (cell 0 document_id, cell 2 file_unc_path) with the files in the
    ''' project's photo folder (a document folder id); with no folder id, the files uploaded to the
    ''' project's Project_Photos folder.
    ''' </summary>
    Private Sub fp_FillProjectPhotoGrid(ByVal pPhotoFolderId As String)
        Dim dt As New DataTable
        Dim folderId As Guid
        Dim sql As String
        ' A parsable folder id selects the folder query. Anything else, including an empty string,
        ' falls back to matching by project and path.
        If Guid.TryParse(pPhotoFolderId, folderId) Then
            sql = "SELECT document_id, file_name, file_unc_path FROM document WHERE parent_id=@folder AND ISNULL(is_folder,0)=0 ORDER BY file_name"
        Else
            sql = "SELECT document_id, file_name, file_unc_path FROM document WHERE clc_project_id=@pid AND ISNULL(is_folder,0)=0 AND REPLACE(file_unc_path,'/','\') LIKE @path ORDER BY file_name"
        End If
        Using cmd As New SqlCommand(sql, CType(Session("cnGlobal"), SqlConnection))
            ' Every parameter is added whichever query was chosen. When TryParse fails, folderId
            ' is Guid.Empty, and that query does not reference it.
            cmd.Parameters.Add("@folder", SqlDbType.UniqueIdentifier).Value = folderId
            cmd.Parameters.Add("@pid", SqlDbType.UniqueIdentifier).Value = Guid.Parse(Session("pid").ToString)
            ' For pid "abc" the pattern is "%\Project_Photos\abc\%". The SQL REPLACE turns "/"
            ' into "\" first, so paths stored with either separator match.
            cmd.Parameters.Add("@path", SqlDbType.NVarChar).Value = "%\Project_Photos\" & Session("pid").ToString & "\%"
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        ' Other handlers read cell 0 as document_id and cell 2 as file_unc_path from this binding.
        gridProjectPhoto.DataSource = dt
        gridProjectPhoto.DataBind()
    End Sub

    ''' <summary>The project's document folders, for picking the photo folder (node value: the folder path with \ separators, as the Documents tab stores folders).</summary>
    Private Sub fp_project_docs()
        ' The tree is cleared first, so an empty result leaves no stale nodes behind.
        tvProjectStructure.Nodes.Clear()
        Dim projectPath As String = Document.get_DocumentPath(Session("pid").ToString, 0)
        ' A project with no document path, or whose folder is missing on disk, gets an empty tree.
        If projectPath = "" OrElse Not IO.Directory.Exists(projectPath) Then Exit Sub
        ' The root value is stored without a trailing separator, so btnOk_Click cuts its parent at
        ' the last "\" just as it does for child folders.
        Dim nodeProject As New TreeNode("Project Documents", projectPath.TrimEnd("\"c, "/"c))
        tvProjectStructure.Nodes.Add(nodeProject)
        fp_AddFolderNodes(nodeProject)
        nodeProject.Expanded = True
    End Sub

    ''' <summary>
    ''' Depth-first recursion builds the whole folder subtree at once. Each child's value, with "/"
    ''' turned into "\", is the path listed on the next level.
    ''' </summary>
    Private Sub fp_AddFolderNodes(ByVal pNode As TreeNode)
        For Each folder As String In IO.Directory.GetDirectories(pNode.Value)
            Dim child As New TreeNode(IO.Path.GetFileName(folder), folder.Replace("/", "\"))
            pNode.ChildNodes.Add(child)
            fp_AddFolderNodes(child)
        Next
    End Sub

    ''' <summary>The folder picked in tvProjectStructure becomes the project's photo folder (project_misc.photo_folder_id: the folder's document_id, whose files the photo grid lists).</summary>
    Protected Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        Try
            ' With no node selected, the photo folder is left unchanged.
            If tvProjectStructure.SelectedNode Is Nothing Then Exit Sub
            Dim folderPath As String = tvProjectStructure.SelectedNode.Value
            Dim folderId As String = Document.gf_GetIdFromPath(folderPath, Session("pid").ToString)
            If folderId = "" Then
                ' A folder the Documents tab has not saved yet is recorded as the project's folder document first.
                Document.gf_SaveDocument(Me, IO.Path.GetFileName(folderPath), folderPath, folderPath.Substring(0, Math.Max(0, folderPath.LastIndexOf("\"c))), "Folder")
                ' The id is read again after the save. If it is still "", Guid.Parse below throws
                ' and the catch shows the message.
                folderId = Document.gf_GetIdFromPath(folderPath, Session("pid").ToString)
            End If
            Dim obj As project_misc
            ' An existing project_misc row is updated. Otherwise one is inserted and its id is
            ' kept in ViewState, so a second pick on the same page updates that row instead of
            ' inserting another.
            If ViewState("projectmiscid") <> Nothing Then
                obj = New project_misc(ViewState("projectmiscid").ToString)
                obj.photo_folder_id = Guid.Parse(folderId)
                obj.Update_project_misc(ViewState("projectmiscid"))
            Else
                obj = New project_misc()
                obj.project_misc_id = Guid.NewGuid
                obj.project_id = Guid.Parse(Session("pid").ToString)
                obj.ol_client_id = 1
                obj.photo_folder_id = Guid.Parse(folderId)
                obj.Insert_project_misc()
                ViewState("projectmiscid") = obj.project_misc_id
            End If
            ' Code that reads this ViewState key must use the same spelling, "ProectPhotoId".
            ViewState("ProectPhotoId") = folderId
            txtFolder.Text = tvProjectStructure.SelectedNode.Text
            ' The new folder id is a GUID, so the grid takes the folder query branch.
            fp_FillProjectPhotoGrid(folderId)
        Catch ex As Exception
            OpenWindow(ex.Message, "ProjectGeneral")
        End Try
    End Sub

    ''' <summary>"Download" sends the photo's file (cell 2).</summary>
    Private Sub gridProjectPhoto_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProjectPhoto.ItemCommand
        If e.CommandName = "Download" Then
            ' Cell 2 holds the file path. Backslashes become "/" and the text is URL-decoded
            ' before the file is sent.
            Document.gf_DownloadFile(Response, Server.UrlDecode(e.Item.Cells(2).Text.Replace("\", "/")))
        End If
    End Sub
#End Region

#Region "Team, publications, awards"
    ''' <summary>"Edit" opens the member in ProjectTeamDetailView; "Update" saves the row's proposal flag.</summary>
    Private Sub gridTeam_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridTeam.ItemCommand
        If e.CommandName = "Edit" Then
            ' Cell 0 carries the member id, which is passed as pass_id to the popup.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "team", "window.open('ProjectTeamDetailView.aspx?pass_id=" & e.Item.Cells(0).Text & "','newwin','height=600,width=900');", True)
        ElseIf e.CommandName = "Update" Then
            Dim obj As New Project_member
            ' Only the proposal flag is set on the new object before the update keyed by the id in
            ' cell 0.
            obj.flag_use_for_proposal = If(CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked, 1, 0)
            obj.Update_project_member(Guid.Parse(e.Item.Cells(0).Text))
            fp_bindGridTeam()
        End If
    End Sub

    Private Sub gridPublications_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridPublications.DeleteCommand
        Dim obj As New project_publication
        ' Deletes by the id in cell 0, then rebinds so the row disappears.
        obj.Delete_project_publication(Guid.Parse(e.Item.Cells(0).Text))
        fp_bindPublications()
    End Sub

    ''' <summary>"Update" saves the row's name, year and use flag, as ProjectPublicationDetailView does (a year that is no number saves nothing).</summary>
    Private Sub gridPublications_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridPublications.ItemCommand
        ' Exceptions are swallowed with no message. For example, CShort overflows on "40000", and
        ' the row then stays as it was.
        Try
            If e.CommandName = "Update" Then
                Dim obj As New project_publication
                obj.publication_name = CType(e.Item.FindControl("txtPublicationName"), TextBox).Text
                If Not String.IsNullOrEmpty(CType(e.Item.FindControl("txtPublicationYear"), TextBox).Text) Then
                    obj.publication_year = CShort(CType(e.Item.FindControl("txtPublicationYear"), TextBox).Text)
                End If
                ' Each inline update resets sort_order to 0.
                obj.sort_order = 0
                obj.flag_use = If(CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked, 1, 0)
                obj.Update_project_publication(Guid.Parse(e.Item.Cells(0).Text))
                fp_bindPublications()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The edit image opens the publication in ProjectPublicationDetailView, which posts "Publication" back here when saved.</summary>
    Private Sub gridPublications_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridPublications.ItemDataBound
        ' Only Item and AlternatingItem rows carry cmd_Edit. Header and footer rows are skipped so
        ' FindControl is not called on them.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' "return false" cancels the ImageButton's postback, so clicking only opens the popup.
            CType(e.Item.FindControl("cmd_Edit"), ImageButton).Attributes.Add("onclick", "window.open('ProjectPublicationDetailView.aspx?pass_id=" & e.Item.Cells(0).Text & "','newwin','height=600,width=900'); return false;")
        End If
    End Sub

    Private Sub gridAward_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridAward.DeleteCommand
        Dim obj As New project_award
        obj.Delete_project_award(Guid.Parse(e.Item.Cells(0).Text))
        fp_bindAwards()
    End Sub

    ''' <summary>"Update" saves the row's name, year and use flag, as ProjectAwardDetailView does (a year that is no number saves nothing).</summary>
    Private Sub gridAward_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridAward.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim obj As New project_award
                ' The id is kept on the object and also passed as the key of the update.
                obj.project_award_id = Guid.Parse(e.Item.Cells(0).Text)
                obj.name = CType(e.Item.FindControl("txtAwardName"), TextBox).Text
                If Not String.IsNullOrEmpty(CType(e.Item.FindControl("txtAwardYear"), TextBox).Text) Then
                    obj.award_year = CType(e.Item.FindControl("txtAwardYear"), TextBox).Text
                End If
                ' Sort order and flag are set as nullable shorts: 1 when the box is checked, 0
                ' when not.
                obj.sort_order = CType(0, Short?)
                obj.flag_use = If(CType(e.Item.FindControl("chkFlagUse"), CheckBox).Checked, CType(1, Short?), CType(0, Short?))
                obj.Update_project_award(obj.project_award_id)
                fp_bindAwards()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The edit image opens the award in ProjectAwardDetailView, which posts "Award" back here when saved.</summary>
    Private Sub gridAward_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridAward.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("cmd_Edit"), ImageButton).Attributes.Add("onclick", "window.open('ProjectAwardDetailView.aspx?pass_id=" & e.Item.Cells(0).Text & "','newwin','height=600,width=900'); return false;")
        End If
    End Sub
#End Region

#Region "Performance"
    ''' <summary>The performance figures, accrued or cash as radioAccured says (the same sums as ProjectPerformance).</summary>
    Private Sub refresh()
        If radioAccured.Checked Then
            fp_AccruedCalculations()
            ' The chosen mode is kept in Session as 1 for accrued and 0 for cash.
            Session("radioAccured") = 1
        Else
            fp_CashCalculations()
            Session("radioAccured") = 0
        End If
    End Sub

    Private Sub fp_AccruedCalculations()
        ' Net accrued is invoiced minus both tax columns. For example, 1100 invoiced with 100 tax
        ' gives 1000. SUM over no invoices returns NULL, which the next line turns into 0.
        Dim dt As DataTable = ff_GetProjectTable("SELECT SUM(ISNULL(invoice_amount,0)) - SUM(ISNULL(tax_amount1, 0))- SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = @pid")
        Dim NetAccruedVal As Double = If(dt.Rows.Count > 0 AndAlso dt.Rows(0)("NetAccurued") IsNot System.DBNull.Value, dt.Rows(0)("NetAccurued"), 0)
        ' Cost is the sum of cost_rate × hours over time entries whose completion_image does not
        ' contain "INCOMPLETE". A NULL completion_image makes the NOT LIKE test unknown, so that
        ' row is not counted.
        dt = ff_GetProjectTable("select SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = @pid AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'")
        Dim TotalCostToDateVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)
        Dim Perc As Double = 0
        ' With net 1000 and cost 750, Perc is 1 − 0.75 = 0.25, shown as "25%". A zero net leaves
        ' 0%.
        If NetAccruedVal <> 0 Then Perc = 1 - (TotalCostToDateVal / NetAccruedVal)
        txtTotalCostToDate.Text = Math.Round(TotalCostToDateVal, 2)
        txtNetBillPlusMarkup.Text = Math.Round(NetAccruedVal, 2)
        txtTotalAccuredProfit.Text = Math.Round(NetAccruedVal - TotalCostToDateVal, 2)
        txtProfitability.Text = Math.Round((Perc * 100), 2) & "%"
    End Sub

    Private Sub fp_CashCalculations()
        Dim dt As DataTable = ff_GetProjectTable("SELECT SUM(ISNULL(ISNULL(cost_rate, 0) * ISNULL(hours, 0), 0)) from time_expense WHERE project_id = @pid AND UPPER(completion_image) NOT LIKE '%INCOMPLETE%'")
        Dim TotalCostToDateVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)
        ' Payments and overpayments add, and refunds subtract. Retainer items count only when
        ' their transaction is flagged as a payment from retainer and is not a retainer refund.
        ' Other types give NULL, which SUM ignores. Each amount is rounded to 2 places before
        ' summing.
        dt = ff_GetProjectTable(" SELECT SUM ( ROUND( CASE WHEN T.trans_type = 'Payment' THEN T.amount WHEN T.trans_type = 'Overpayment' THEN T.amount WHEN T.trans_type = 'Refund' THEN T.amount * -1 WHEN T.trans_type = 'Retainer' AND T1.flag_payment_from_retainer = 1  AND (t.flag_retainer_refund IS NULL OR t.flag_retainer_refund = 0) THEN T.amount ELSE NULL END ,2)) AS 'Payment' FROM  [transaction_items] T LEFT JOIN [transaction_table] t1 ON t.trans_id = t1.trans_id WHERE T.project_id = @pid AND T.ol_client_id = 1 ;")
        ' Despite the alias, this is the total of both invoice tax columns, which is taken out of
        ' the payments below.
        Dim dtDiff As DataTable = ff_GetProjectTable("SELECT  SUM(ISNULL(tax_amount1, 0))+ SUM(ISNULL(tax_amount2, 0)) As NetAccurued from invoice WHERE project_id = @pid")
        ' A DBNull or a missing row becomes "" here, and Val("") is 0.
        Dim BillPaymetRecDifferenceVal As Decimal = Val(If(dtDiff.Rows.Count > 0, dtDiff.Rows(0)(0), "") & "")
        Dim PaymentVal As Double = If(dt.Rows.Count > 0 AndAlso Not dt.Rows(0)(0) Is System.DBNull.Value, CType(dt.Rows(0)(0), Double), 0)
        ' flag flips the sign of the percentage when payments total below zero.
        Dim flag As Double = If(PaymentVal < 0, -1, 1)
        Dim Perc As Double = 0
        If PaymentVal <> 0 Then Perc = (1 - TotalCostToDateVal / (PaymentVal - BillPaymetRecDifferenceVal)) * flag
        txtTotalCostToDate.Text = Math.Round(TotalCostToDateVal, 2)
        ' The gross payment total is shown here. Tax is subtracted only in the profit and
        ' percentage.
        txtNetBillPlusMarkup.Text = Math.Round(PaymentVal, 2)
        txtTotalAccuredProfit.Text = Math.Round(PaymentVal - TotalCostToDateVal - BillPaymetRecDifferenceVal, 2)
        txtProfitability.Text = Math.Round((Perc * 100), 2) & "%"
    End Sub

    Private Function ff_GetProjectTable(ByVal sSQL As String) As DataTable
        Dim dt As New DataTable
        Using cmd As New SqlCommand(sSQL, CType(Session("cnGlobal"), SqlConnection))
            ' @pid is bound as the session's project id in string form, which the SQL compares
            ' against project_id.
            cmd.Parameters.AddWithValue("@pid", Convert.ToString(Session("pid")))
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
#End Region

    ''' <summary>Shows an error message of the named page to the user.</summary>
    Private Sub OpenWindow(ByVal pMessage As String, ByVal pPage As String)
        ' JavaScriptStringEncode escapes quotes and line breaks so the message cannot break the
        ' alert literal. Because the script key is "err", a second alert registered in the same
        ' request is not added.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "err", "alert('" & HttpUtility.JavaScriptStringEncode(pPage & ": " & pMessage) & "');", True)
    End Sub
End Class
