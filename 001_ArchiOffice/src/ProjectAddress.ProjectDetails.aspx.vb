' Code-behind for a project details page: it saves the project record and its address from the
' form, renames the project's document folder when the number changes, fills the page's dropdowns,
' and runs the team-member grid (edit, delete, swap order). Every step finds the project through
' Session("pid"). ViewState carries the address row id, the document path and the lookup tables
' between requests. fp_UpdateProjectFolder moves the folder on disk and rewrites stored document
' paths first, then calls fp_UpdateProject for the rest of the form, then fp_ValidateProjectNumber
' to store the new path. PreRender sets the client-side scripts and turns off controls according
' to the character flags in Session("ProjectSec").
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.IO
Imports System.Web.HttpContext
Imports System.Xml.Serialization

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

#Region "Project -> Detail Tabs"

    ''' <summary>
    ''' Copies the form into a new Project and project_address, saves the project, then inserts or
    ''' updates the address. On success it refreshes the session number and name, shows a message
    ''' and rebinds.
    ''' </summary>
    Private Sub fp_UpdateProject()
        ' An exception anywhere in this method ends it with an error alert, so neither the success
        ' message nor BindData runs after a failed save.
        Try
            ''For setting activity log
            Dim l_objproject_address As New project_address
            Dim l_objproject As New Project
            Dim l_prjId As Guid = Guid.Parse(Session("pid"))
            l_objproject.project_id = l_prjId
            l_objproject.project_name = txtPrjName.Text.Trim
            l_objproject.ol_client_id = 1
            l_objproject.project_number = txtPrjNo.Text.Trim
            ' In VB a String compared with Nothing is compared as an empty string, so both halves
            ' test the same thing: the type name is copied only when the selected value is not
            ' empty.
            If ddPrjType.SelectedItem.Value <> Nothing Or ddPrjType.SelectedItem.Value <> "" Then
                l_objproject.clc_project_type_name = ddPrjType.SelectedItem.Text
            End If
            ' This parse runs even when the test above fails, so a value that is not a GUID throws
            ' into the catch before anything is saved.
            l_objproject.project_type_id = Guid.Parse(ddPrjType.SelectedItem.Value)
            l_objproject.department = txtDepartment.Text.Trim
            l_objproject.status = ddPrjStatus.SelectedItem.Text

            ' The full name joins number and name with a colon, e.g. "200" and "Tower" give
            ' "200:Tower".
            l_objproject.clc_project_name_full = l_objproject.project_number + ":" + l_objproject.project_name
            ' The three radio checks run one after another, each setting only its own flag to 1 or
            ' 0. When one is checked, its block sets the display text, the category and
            ' hdnProjectType; when none is checked, those stay unset.
            If radBillable.Checked Then
                l_objproject.flag_billable = 1
                hdnProjectType.Value = "Billable"
                l_objproject.project_type_display = "Billable"
                l_objproject.clc_category = "Billable"
            Else
                l_objproject.flag_billable = 0
            End If

            If radRFP.Checked Then
                l_objproject.flag_rfp = 1
                hdnProjectType.Value = "RFP"
                l_objproject.project_type_display = "RFP"
                l_objproject.clc_category = "RFP"
            Else
                l_objproject.flag_rfp = 0
            End If

            If radInternal.Checked Then
                l_objproject.flag_internal = 1
                hdnProjectType.Value = "Internal"
                l_objproject.project_type_display = "Internal"
                l_objproject.clc_category = "Internal"
            Else
                l_objproject.flag_internal = 0
            End If


            ' An empty hidden field leaves its id unset; text that is not a GUID throws and ends
            ' the save with the failure alert.
            If HiddenOriginator.Value <> "" Then
                l_objproject.originator_id = Guid.Parse(HiddenOriginator.Value)
            End If

            If HiddenPrincipal.Value <> "" Then
                l_objproject.principle_id = Guid.Parse(HiddenPrincipal.Value)
            End If

            If HiddenProjectLeader.Value <> "" Then
                l_objproject.project_leader_id = Guid.Parse(HiddenProjectLeader.Value)
                ' The leader's name is stored only together with a picked id, so a name typed
                ' without picking a leader is not saved.
                l_objproject.clc_project_leader_name = txtProjectLeader.Text
            End If

            l_objproject_address.project_address1 = txtAddress1.Text.Trim
            l_objproject_address.project_address2 = txtAddress2.Text.Trim
            l_objproject_address.project_city = txtCity.Text.Trim
            l_objproject_address.project_state = txtState.Text.Trim
            l_objproject_address.project_zip = txtZip.Text.Trim
            l_objproject_address.project_country = txtCountry.Text.Trim
            ' The project is written before the address. If the address write then throws, the
            ' project change is already stored, but the user still sees the failure alert.
            l_objproject.Update_project(l_prjId, True)
            ' A missing or empty address id means the project has no address row yet, so a new row
            ' gets a fresh GUID and is inserted; otherwise the stored id picks the row to update.
            If ViewState("prj_address_id") = "" Or ViewState("prj_address_id") = Nothing Then
                l_objproject_address.project_id = l_prjId
                l_objproject_address.project_address_id = System.Guid.NewGuid()
                l_objproject_address.Insert_project_address()
            Else
                l_objproject_address.project_address_id = Guid.Parse(ViewState("prj_address_id").ToString())
                l_objproject_address.Update_project_address(Guid.Parse(ViewState("prj_address_id")))
            End If

            ' The session copies of number and name change only here, after both writes have
            ' succeeded.
            Session("pnum") = txtPrjNo.Text.Trim   ''updating session

            Session("pname") = txtPrjName.Text.Trim

            ' Success and failure use the same type and key, and a block already registered under
            ' a type and key is not added again, so at most one of these alerts is sent per
            ' request.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" + "Project detail updated successfully." + "','MID'); </script>")
            BindData()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> alert('Project detail could not be updated.'); </script>")
        End Try
    End Sub


    ''' <summary>
    ''' Moves the project's document folder to a name built from the preference prefix and the new
    ''' number, rewrites the document paths, saves the folder, then saves the rest of the form and
    ''' stores the new path for the next request.
    ''' </summary>
    Private Sub fp_UpdateProjectFolder()
        Try
            Dim l_oProject As New Project
            Dim l_StrSql As String = ""
            Dim l_DsResult As DataTable
            Dim l_strOldpath As String
            Dim l_strNewpath As String
            Dim l_prefdocpath As String
            Dim olddirinfo As DirectoryInfo
            l_StrSql = "SELECT folder FROM project " & _
                       " WHERE project_id ='" & Session("pid") & "';"
            l_DsResult = New DataTable
            l_DsResult = gf_GetDataTable2(Current.Session("cnGlobal"), l_StrSql)

            ' With no row for this project, Rows(0) throws and the folder alert shows before
            ' anything changes.
            l_strOldpath = l_DsResult.Rows(0)("folder")

            l_StrSql = "SELECT project_folder_prefix,doc_storage_path_win FROM preferences " & _
                       " WHERE ol_client_id =1;"
            l_prefdocpath = mdlData.gf_ExecuteQueryScalar(l_StrSql, Current.Session("cnGlobal"))

            ' The folder is the prefix with the trimmed number appended, e.g. prefix "P" and
            ' number "200" give "P200".
            l_oProject.folder = l_prefdocpath + txtPrjNo.Text.Trim
            l_strNewpath = Document.DocumentPath(Session("pid"), 0)
            ' Every occurrence of the old folder text in the current path is swapped, e.g.
            ' "D:\Docs\P100\" with old "P100" and new "P200" becomes "D:\Docs\P200\".
            l_strNewpath = l_strNewpath.Replace(l_strOldpath, l_oProject.folder)
            ' ViewState("pDocPath") comes from fp_ValidateProjectNumber on an earlier request. If
            ' that directory does not exist, only the database changes and nothing on disk moves.
            If System.IO.Directory.Exists(ViewState("pDocPath")) Then

                olddirinfo = New DirectoryInfo(ViewState("pDocPath"))

                ' Rename moves the directory. It must come before the path rewrite so the rewrite
                ' can be undone by moving it back.
                Rename(ViewState("pDocPath"), l_strNewpath)

                ' If rewriting the document rows fails, the directory is renamed back and the
                ' error rethrown. Disk and database then still agree, and the outer catch shows
                ' the alert without saving the folder.
                Try
                    UpdateFileUncPath(l_strOldpath, l_oProject.folder)
                Catch
                    Rename(l_strNewpath, ViewState("pDocPath"))
                    Throw
                End Try

            End If
            ' The new folder is saved only after the disk move and the path rewrite have both
            ' succeeded, or when there was no directory to move.
            l_oProject.Update_project(Guid.Parse(Session("pid")), False)

            ' fp_UpdateProject catches its own errors, so a failed form save shows its own alert
            ' and does not undo the folder change made above.
            fp_UpdateProject()

            ' Stores the new path in ViewState so a later rename starts from the moved directory.
            fp_ValidateProjectNumber()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> alert('Project folder could not be updated.'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' REPLACE changes every occurrence of the old text inside each path, e.g. "\\srv\P100\a.pdf"
    ''' with old "P100" and new "P200" becomes "\\srv\P200\a.pdf". The catch rethrows so
    ''' fp_UpdateProjectFolder can move the directory back.
    ''' </summary>
    Private Sub UpdateFileUncPath(ByVal OldpNum As String, ByVal NewpNum As String)
        Dim l_strSql As String
        Try
            ' Quotes are doubled for the SQL literals. Only this project's documents (its own or
            ' linked to it) are rewritten: another project's folder may contain the old folder text.
            l_strSql = "UPDATE document SET file_unc_path=REPLACE(file_unc_path,'" & Replace(OldpNum, "'", "''") & "','" & Replace(NewpNum, "'", "''") & "')" & _
                       " WHERE clc_project_id=@pid OR document_id IN (SELECT document_id FROM document_project WHERE project_id=@pid)"
            ' SqlCommand needs a SqlConnection, and ExecuteNonQuery needs it open, so
            ' Session("cnGlobal") must hold an open connection. Using disposes the command only,
            ' not the connection.
            Using l_cmd As New SqlCommand(l_strSql, Current.Session("cnGlobal"))
                l_cmd.Parameters.AddWithValue("@pid", Guid.Parse(Session("pid")))
                l_cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the project's document path in ViewState for fp_UpdateProjectFolder. Errors are
    ''' swallowed, which leaves the earlier ViewState value in place.
    ''' </summary>
    Private Sub fp_ValidateProjectNumber()
        Try
            Dim folderpath As String
            folderpath = Document.gf_GetProjectDocPath(Session("pid"))
            If folderpath <> "" Then
                ' All backslashes become slashes, then "//" goes back to "\\", restoring only a
                ' leading share prefix: "\\srv\docs\P100" becomes "//srv/docs/P100" and then
                ' "\\srv/docs/P100".
                ViewState("pDocPath") = folderpath.Replace("\", "/")
                ViewState("pDocPath") = ViewState("pDocPath").Replace("//", "\\")
            Else
                ViewState("pDocPath") = ""
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Loads the lookup lists for the detail form: the member roles kept in ViewState, the project
    ''' types, the fixed statuses and the active teams. Each list that can be left empty gets a
    ''' blank first row. Any error is swallowed and leaves the lists as they were.
    ''' </summary>
    Private Sub fp_fillDropDown()
        Try
            Dim l_StrSql As String
            Dim l_DtRate, l_dataTable As DataTable
            Dim l_dataRow As DataRow
            Dim l_pid As String
            'Storing the MemberRole data table in viewstate
            l_StrSql = "SELECT description,vl_values_id" & _
                        " FROM value_lists_values" & _
                        " WHERE vl_id=4 "
            l_dataTable = gf_GetDataTable2(Current.Session("cnGlobal"), l_StrSql)
            l_dataRow = l_dataTable.NewRow
            ' The column indexes follow the SELECT order. This query puts description first, so
            ' the id is column 1; the project type query below lists the id first.
            l_dataRow(1) = Guid.Empty 'Making the blank cell value as Guid.Empty
            l_dataRow(0) = ""
            l_dataTable.Rows.InsertAt(l_dataRow, 0)
            ViewState("MemberRoleDataTable") = l_dataTable

            l_pid = Session("pid").ToString
            l_StrSql = "SELECT vl_values_id,description" & _
                            " FROM value_lists_values" & _
                            " WHERE vl_id=3 "
            l_StrSql = l_StrSql + "ORDER BY  description;"
            l_DtRate = New DataTable
            ViewState("PrjTypeDataTable") = gf_GetDataTable2(Current.Session("cnGlobal"), l_StrSql)
            ' This is the same table object that was just put in ViewState, so the blank row
            ' inserted here also appears as the first item in ddPrjType.
            l_DtRate = ViewState("PrjTypeDataTable")
            l_dataRow = l_DtRate.NewRow
            l_dataRow(0) = Guid.Empty 'Making the blank cell value as Guid.Empty
            l_dataRow(1) = ""
            l_DtRate.Rows.InsertAt(l_dataRow, 0)
            ddPrjType.DataTextField = "description"
            ddPrjType.DataValueField = "vl_values_id"
            ddPrjType.DataSource = ViewState("PrjTypeDataTable")
            ddPrjType.DataBind()

            ' New String(7) with an initializer holds eight items, indexes 0 to 7. With empty text
            ' and value fields, each string is used as both the text and the value.
            Dim l_prjStatus As String() = New String(7) {"Active", "Inactive", "Cancelled", "Completed", "Awarded", "Awarded to Competitor", "Open", "Template"}
            ddPrjStatus.Items.Clear()
            ddPrjStatus.DataSource = l_prjStatus
            ddPrjStatus.DataTextField = ""
            ddPrjStatus.DataValueField = ""
            ddPrjStatus.DataBind()

            Dim l_dtProjectsTeam As New DataTable
            l_StrSql = ""
            l_StrSql = "SELECT PT.description, PT.pref_project_team_id FROM pref_project_team PT "
            l_StrSql = l_StrSql & " WHERE  PT.is_active = 1 AND PT.ol_client_id =1"
            ' Only active teams are listed, ordered by sort_order and then by description.
            l_StrSql = l_StrSql & " ORDER BY PT.sort_order,PT.description;"

            l_dtProjectsTeam = gf_GetDataTable2(Current.Session("cnGlobal"), l_StrSql)
            ddlTeam.DataSource = l_dtProjectsTeam
            ddlTeam.DataTextField = "description"
            ddlTeam.DataValueField = "pref_project_team_id"
            ddlTeam.DataBind()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Lists active, not-deleted users who are not yet members of this project, sorted by user
    ''' name. It is run again after a member is deleted so that user can be picked again.
    ''' </summary>
    Private Sub fp_fill_Employee_Dropdown()
        Try
            Dim l_pid As String
            Dim l_StrSql As String
            Dim l_dt_User As New DataTable 'for employee dropdown list
            l_pid = Session("pid").ToString
            l_StrSql = ""
            l_StrSql = "SELECT C.contact_name,U.user_id FROM [user_table]U"
            l_StrSql = l_StrSql & " INNER JOIN contact C ON U.contact_id = C.contact_id "
            l_StrSql = l_StrSql & " WHERE U.status = 'Active' AND U.ol_client_id = 1 "
            l_StrSql = l_StrSql & " AND (U.is_deleted IS NULL OR U.is_deleted = 0) "
            l_StrSql = l_StrSql & " AND U.user_id NOT IN (SELECT PM.user_id FROM project_member PM WHERE PM.project_id = '" + l_pid + "' "
            l_StrSql = l_StrSql & "  AND PM.ol_client_id = 1 ) "
            l_StrSql = l_StrSql & "ORDER BY  U.clc_user_name Asc;"

            l_dt_User = gf_GetDataTable2(Current.Session("cnGlobal"), l_StrSql)

            ddlEmployees.DataSource = l_dt_User
            ddlEmployees.DataTextField = "contact_name"
            ddlEmployees.DataValueField = "user_id"
            ddlEmployees.DataBind()

            l_dt_User.Dispose()


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Cells(2) holds the member's user id and Cells(0) the project_member id. A member with any
    ''' time or expense rows on this project is not deleted, e.g. a count of "3" shows the alert and
    ''' "0" deletes and refreshes.
    ''' </summary>
    Private Sub grid_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grid.DeleteCommand
        Try
            Dim l_ObjProjMember As New Project_member
            Dim str As String
            Dim l_pid As String = Session("pid").ToString

            ' Guid.Parse throws on cell text that is not a GUID, and that error is swallowed, so
            ' nothing is deleted.
            str = "SELECT COUNT(user_id)FROM time_expense WHERE user_id='" & Guid.Parse(e.Item.Cells(2).Text).ToString() & "' AND project_id='" & l_pid & "'"

            str = mdlData.gf_ExecuteQueryScalar(str, Current.Session("cnGlobal"))
            If CInt(str) > 0 Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "msg", "AlertProjectTeamMemberDelete();", True)
            Else
                l_ObjProjMember.Delete_project_member(Guid.Parse(e.Item.Cells(0).Text))
                bindGrid()
                fp_fill_Employee_Dropdown()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves a member row's role, bill rate and flags, or swaps the sort order of two picked
    ''' members. Errors are swallowed, leaving the grid unchanged.
    ''' </summary>
    Private Sub grid_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grid.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim ObjProjMember As New Project_member
                ObjProjMember.member_role = CType(e.Item.FindControl("txtRole"), TextBox).Text

                ' The bill rate is typed in the page's currency format and converted to a system
                ' decimal before becoming a Double.
                ObjProjMember.bill_rate = Convert.ToDouble(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(e.Item.FindControl("txtBillRate"), TextBox).Text))
                If CType(e.Item.FindControl("chkFlagActive"), CheckBox).Checked = True Then
                    ObjProjMember.flag_active = 1
                Else
                    ObjProjMember.flag_active = 0
                End If
                If CType(e.Item.FindControl("chkFlagApproveslips"), CheckBox).Checked = True Then
                    ObjProjMember.flag_approve_slips = 1
                Else
                    ObjProjMember.flag_approve_slips = 0
                End If
                ObjProjMember.Update_project_member(Guid.Parse(e.Item.Cells(0).Text))
                bindGrid()

            ElseIf e.CommandName = "Moveupdown" Then
                If hdnSortOrderSecond.Value = "" Then
                    If hdnSortOrderFirst.Value.Split("^")(0) <> e.Item.Cells(4).Text Then
                        hdnSortOrderSecond.Value = e.Item.Cells(4).Text + "^" + e.Item.Cells(0).Text
                    Else
                        hdnSortOrderFirst.Value = ""
                        hdnSortOrderSecond.Value = ""
                        Exit Sub
                    End If
                End If
                If hdnSortOrderSecond.Value = "" Then Exit Sub
                If hdnSortOrderFirst.Value = hdnSortOrderSecond.Value Then Exit Sub
                Dim l_Strsql As String
                ' The first member gets the second's sort order and the second member gets the
                ' first's. E.g. first "2^A" and second "5^B" give A order 5 and B order 2.
                l_Strsql = "UPDATE project_member SET sort_order='" & Replace(hdnSortOrderSecond.Value.Split("^")(0), "'", "''") & "' WHERE project_id='" & Session("pid") & "' " _
               & "AND project_member_id='" & Replace(hdnSortOrderFirst.Value.Split("^")(1), "'", "''") & "'"
                gf_ExecuteQuery(Current.Session("cnGlobal"), l_Strsql)
                l_Strsql = "UPDATE project_member SET sort_order='" & Replace(hdnSortOrderFirst.Value.Split("^")(0), "'", "''") & "' WHERE project_id='" & Session("pid") & "' " _
               & "AND project_member_id='" & Replace(hdnSortOrderSecond.Value.Split("^")(1), "'", "''") & "'"
                gf_ExecuteQuery(Current.Session("cnGlobal"), l_Strsql)
                ' Both picks are cleared after the swap, so the next click starts a new pair.
                hdnSortOrderFirst.Value = ""
                hdnSortOrderSecond.Value = ""
                bindGrid()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets up each data row from single-character flags in Session("ProjectSec"), where "0" at a
    ''' position turns controls off. Header and footer rows are skipped.
    ''' </summary>
    Private Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles grid.ItemDataBound
        Try
            If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
                If Session("ProjectSec")(23) = "0" Then
                    CType(e.Item.FindControl("txtRole"), TextBox).Enabled = False
                    CType(e.Item.FindControl("chkFlagApproveslips"), CheckBox).Enabled = False
                    CType(e.Item.FindControl("chkFlagActive"), CheckBox).Enabled = False
                    CType(e.Item.FindControl("lnkDelete"), ImageButton).Enabled = False
                Else
                    ' The client handlers clear any text containing "[" and ask GetItems for
                    ' suggestions under 'ProjectTeams_Role'. Turning off autocomplete stops the
                    ' browser's own list from covering them.
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false);")
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("autocomplete", "off")
                    CType(e.Item.FindControl("txtRole"), TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectTeams_Role',false);")
                End If
                If Session("ProjectSec")(24) = "0" Then
                    CType(e.Item.FindControl("txtBillRate"), TextBox).Enabled = False
                End If

                'Hide billing rates for team members
                If Session("ProjectSec")(29) = "0" Then
                    CType(e.Item.FindControl("txtBillRate"), TextBox).Style.Add("display", "none")
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The grid is rebound after the page index changes, because the new index only shows once data
    ''' is bound again.
    ''' </summary>
    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try
            grid.CurrentPageIndex = e.NewPageIndex
            bindGrid()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Gives each lookup text box the same three attributes: clear text containing "[", fetch
    ''' suggestions under the box's own key, and turn off browser autocomplete. The department box
    ''' also calls _hids on keyup.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Try
            txtDepartment.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Department_ajax',false); _hids();")
            txtDepartment.Attributes.Add("autocomplete", "off")
            txtDepartment.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Department_ajax',false);")

            txtCountry.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Country_ajax',false,'','txtOriginator')")
            txtCountry.Attributes.Add("autocomplete", "off")
            txtCountry.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Country_ajax',false);")

            txtOriginator.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Originator_ajax',false)")
            txtOriginator.Attributes.Add("autocomplete", "off")
            txtOriginator.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Originator_ajax',false);")

            txtPrincipal.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Principal_ajax',false)")
            txtPrincipal.Attributes.Add("autocomplete", "off")
            txtPrincipal.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Principal_ajax',false);")

            txtProjectLeader.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ProjectLeader_ajax',false)")
            txtProjectLeader.Attributes.Add("autocomplete", "off")
            txtProjectLeader.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ProjectLeader_ajax',false);")

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub grid_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grid.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs on every request before output. It applies number and text formats, adds confirmation
    ''' and navigation scripts, and turns off controls whose flag in Session("ProjectSec") is "0".
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Amount, txtBillRate)
        AOCulture.gf_ApplyFormat(AOCulture.Format.Text, txtStartDate, txtEndDate)
        Try
            fp_AddAttributes()
            Dim m As String = "Are you sure you want to delete this job code?"
            ' The warning grows when the selected node has children, e.g. a job code with three
            ' sub-codes shows the "and all the sub-codes" message.
            If treeviewJobCodes.SelectedNode Is Nothing = False AndAlso treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then m = "Are you sure you want to delete this job code and all the sub-codes?"
            btnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" + m + "');")

            Dim n As String = "Are you sure you want to delete this phase?"
            If treeviewPhases.SelectedNode Is Nothing = False AndAlso treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then n = "Are you sure you want to delete this phase and all the sub-phases?"
            imgbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" + n + "');")
            btnCancel.Attributes.Add("onclick", "javascript:document.getElementById('pnlAssignEmployee').style.display='none';return false;")

            'Adding script on Billing Client button
            btnBillingClient.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & ViewState("contactId") & "'; return false;")
            If Session("ProjectSec")(26) = "1" Then
                btnReassign.Attributes.Add("onclick", "javascript: parent.window.location = '../Search/ContactSearch.aspx?Page=Project&LogPage=Project&_setTab=ProjectDetails&AssignContact=y&requestFrom=../Project/ProjectDetailView.aspx&ContactId=" & ViewState("contactId") & "'; return false;")
            Else
                btnReassign.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Reassign Contact with Bills','Projects'); return false;")
            End If

            If Session("ProjectSec")(17) = "0" Then
                divProjectDetail.Enabled = False
            End If

            If Session("ProjectSec")(24) = "0" Then
                btnupdaterates.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Team - Edit Billing Rates','Projects');return false;")
            Else
                btnupdaterates.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to update all project team member\'s billing rates with their rates defined in preferences?');")
            End If

            If Session("ProjectSec")(6) = "0" Then
                ' A Boolean assigned to the string Value converts to the text "False".
                hdnCanAssignTeam.Value = False
            End If
            If Session("ProjectSec")(21) = "0" Then
                txtPrjNo.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region 'Project -> Detail Tabs   

End Class
