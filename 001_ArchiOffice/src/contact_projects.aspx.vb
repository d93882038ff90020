' Lists the projects a contact is linked to in a paged, sortable grid. The grid can be filtered by
' category and status, the contact can be linked to another active project of the same client, and
' a link can be removed. On first load Page_Load checks the session and reads permission flags
' from Session("SecContact"). It then restores the saved sort and binds the grid and the filter
' dropdowns. Every later postback handler rebuilds the grid through fp_getprojectdetails, and
' ViewState("OrderBy") carries the ORDER BY text between requests.
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

Public Class contact_projects
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared query buffer that each query method overwrites before use, so its value between calls
    ''' carries no meaning.
    ''' </summary>
    Dim ls_SQL As String = ""
    Dim data_set As New DataSet
    Dim sqlnative As SQLNative

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Kill the page if the session ID does not match (occurs in Chrome when hitting the back button).
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Ending the response here stops the rest of Page_Load, so nothing is bound or posted
            ' back for a mismatched session.
            Response.End()
        End If
        ' Registered on every request, postbacks included, so the client always sees these values.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            'Obtain permissions for this user and page
            If (Session("SecContact")(36).ToString = "1") Then
                hdnCanCreatePro.Value = True
            Else
                hdnCanCreatePro.Value = False
            End If
            ' Must run before fp_getprojectdetails, because the grid query appends whatever
            ' ViewState("OrderBy") holds at that moment.
            fp_getGridSortOrder()

            Call fp_getprojectdetails()
            ' The dropdowns are still empty when the grid is first queried, so their SelectedIndex
            ' is not above 0 and no filter is applied on first load.
            Call fp_populatefilterdropdowns()
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Projects", Session("Contactid"))

        Else
            ' A delete arrives as a postback whose event target is "delete" and whose event
            ' argument is the project id; both must be present.
            If Request.Form(postEventSourceID).Trim = "delete" And String.Concat(Request.Form(postEventArgumentID), "") <> String.Empty Then
                gridproject_DeleteCommand(Request.Form(postEventArgumentID))
            End If

        End If

        ' ListItem attributes are not kept in view state, so the Title hover text is re-added on
        ' each request; Text is the selected value, so this runs only while a project is selected.
        If ddprjname.Text IsNot Nothing AndAlso ddprjname.Text <> "" Then
            For Each pitem As System.Web.UI.WebControls.ListItem In ddprjname.Items
                pitem.Attributes.Add("Title", pitem.Text)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds the query for the contact's projects within the current client and adds category and
    ''' status filters only when a non-blank item is chosen. Index 0 is the blank item inserted by
    ''' fp_populatefilterdropdowns. The saved ORDER BY is appended before the grid is bound.
    ''' </summary>
    Private Sub fp_getprojectdetails()
        Try
            sqlnative = New SQLNative
            Dim dt As DataTable
            If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
                ls_SQL = " SELECT DISTINCT PJ.project_id,PJ.project_number,PJ.project_name,pj.status,PJ.project_type_display as clc_category,PJ.project_leader_id,PJ.principle_id,PJ.clc_project_type_name   from project PJ inner join project_contact pc on pc.project_id = PJ.project_id AND PJ.project_id IN (SELECT DISTINCT(pc.project_id) FROM project_contact pc  WHERE pc.contact_id = '" & Session("ContactId").ToString & "'  AND PJ.ol_client_id =" & Session("gs_ol_client").ToString & ")"

                If DDcategory.SelectedIndex > 0 Then
                    ' Doubling apostrophes lets a value such as O'Neil match literally inside the
                    ' quoted SQL text.
                    ls_SQL = ls_SQL & " AND pj.project_type_display='" & DDcategory.SelectedItem.Text.Replace("'", "''") & "'"
                End If
                If DDproj_status.SelectedIndex > 0 Then
                    ls_SQL = ls_SQL & " AND pj.status ='" & DDproj_status.SelectedItem.Text.Replace("'", "''") & "'"
                End If
                If Not ViewState("OrderBy") Is Nothing Then
                    ' OrderBy holds text such as "project_name" or "project_number DESC", taken
                    ' from fp_getGridSortOrder or gridproject_SortCommand.
                    ls_SQL = ls_SQL + " ORDER BY  " & ViewState("OrderBy") & ""
                End If
                dt = sqlnative.ExecuteSqlDatatable(ls_SQL)

                gridproject.DataSource = dt
                gridproject.DataBind()
            End If

        Catch ex As Exception When gridproject.CurrentPageIndex > 0
            gridproject.CurrentPageIndex -= 1
            gridproject.DataBind()

        End Try
    End Sub

    Private Sub gridproject_DeleteCommand(ByVal pid As String)
        'Only users with delete permission may remove a project link
        If Session("SecContact")(37).ToString <> "1" Then
            Exit Sub
        End If
        Dim projcont As New project_contact
        ' Both ids go through Guid.Parse, so an argument that is not a Guid throws a
        ' FormatException before anything is deleted.
        projcont.Delete_project_contact(Guid.Parse(pid), Guid.Parse(CStr(Session("ContactId"))))
        Call fp_getprojectdetails()
    End Sub
    Private Sub fp_populatefilterdropdowns()
        'populate project category,project status dropdowns
        sqlnative = New SQLNative
        Dim dt As DataTable

        ' Each list gets its blank item at index 0 after DataBind, which would otherwise clear it.
        ' When a query returns no rows, that dropdown is left as it was.
        If Session("ContactId") IsNot Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_SQL = " SELECT DISTINCT P.project_type_display  as clc_category FROM project P inner join project_contact pc on pc.project_id = p.project_id" & vbTab & "WHERE pc.contact_id ='" & Session("ContactId").ToString & "'  AND P.ol_client_id =" & Session("gs_ol_client").ToString & " ORDER BY P.project_type_display ASC "


            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                DDcategory.DataSource = dt
                DDcategory.DataTextField = dt.Columns("clc_category").ToString()
                DDcategory.DataValueField = dt.Columns("clc_category").ToString()
                DDcategory.DataBind()
                DDcategory.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If

            ls_SQL = " select DISTINCT PJ.status  from project PJ inner join project_contact pc on pc.project_id = PJ.project_id  where PC.contact_id ='" & Session("ContactId").ToString & "' AND PJ.ol_client_id =" & Session("gs_ol_client").ToString & " ORDER BY PJ.status ASC "
            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                DDproj_status.DataSource = dt
                DDproj_status.DataTextField = dt.Columns("status").ToString()
                DDproj_status.DataValueField = dt.Columns("status").ToString()
                DDproj_status.DataBind()
                DDproj_status.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If


            ' Unlike the two filters, the number and name lists hold every active project of the
            ' client, because they supply candidates for a new link.
            ls_SQL = " select DISTINCT P.project_name, P.project_number,P.project_id from project P  where P.ol_client_id=" & Session("gs_ol_client").ToString & "  AND P.status ='Active'   ORDER BY P.project_name ASC "
            dt = sqlnative.ExecuteSqlDatatable(ls_SQL)
            If dt.Rows.Count > 0 Then
                ' Binding a DataTable reads its DefaultView, and DataBind fills the list right
                ' away. So ddprjno is ordered by number before the sort is switched to name for
                ' ddprjname.
                dt.DefaultView.Sort = "project_number"
                ddprjno.DataSource = dt
                ddprjno.DataTextField = dt.Columns("project_number").ToString()
                ' Both lists use project_id as the value, which lets the two change handlers
                ' select the same project in the other list.
                ddprjno.DataValueField = dt.Columns("project_id").ToString()
                ddprjno.DataBind()
                ddprjno.Items.Insert(0, "")

                dt.DefaultView.Sort = "project_name"
                ddprjname.DataSource = dt
                ddprjname.DataTextField = dt.Columns("project_name").ToString()
                ddprjname.DataValueField = dt.Columns("project_id").ToString()
                ddprjname.DataBind()
                ddprjname.Items.Insert(0, "")
                ls_SQL = String.Empty
                dt = Nothing
            End If
        End If
    End Sub

    Private Sub DDcategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDcategory.SelectedIndexChanged
        fp_getprojectdetails()
    End Sub

    Private Sub ddprjno_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddprjno.SelectedIndexChanged
        ' Choosing the blank item copies the empty value, so the name list also returns to blank.
        ddprjname.SelectedValue = ddprjno.SelectedItem.Value
        Call fp_getprojectdetails()
        If ddprjname.SelectedItem IsNot Nothing Then
            ddprjname.ToolTip = ddprjname.SelectedItem.Text
        End If
    End Sub

    Private Sub DDproj_status_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDproj_status.SelectedIndexChanged
        fp_getprojectdetails()
    End Sub

    Private Sub ddprjname_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddprjname.SelectedIndexChanged
        ddprjno.SelectedValue = ddprjname.SelectedItem.Value
        Call fp_getprojectdetails()
        If ddprjno.SelectedItem IsNot Nothing Then
            ddprjno.ToolTip = ddprjno.SelectedItem.Text
        End If
    End Sub

    'Add Project
    Protected Sub cmd_addProject_Click(sender As Object, e As EventArgs) Handles cmd_addProject.Click
        Dim ls_sql As String
        Dim contactproject As project_contact
        ' With no project number chosen the click does nothing, and no message is shown.
        If ddprjno.SelectedItem Is Nothing OrElse ddprjno.SelectedItem.Value.Trim = "" Then
            Exit Sub
        End If
        ' Counts existing links between this contact and project. The scalar result is stored back
        ' into ls_sql, so a result of 0 means the link is new.
        ls_sql = "SELECT COUNT(project_id) FROM project_contact WHERE contact_id='" & Guid.Parse(CStr(Session("ContactId"))).ToString & "' AND project_id='" & Guid.Parse(ddprjno.SelectedItem.Value).ToString & "'"
        ls_sql = mdlData.gf_ExecuteQueryScalar(ls_sql, HttpContext.Current.Session("cnGlobal"))
        If CInt(ls_sql) <> 0 Then
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "alertme", "alert('This contact has already been added to the selected project')", True)
            Exit Sub
        End If
        contactproject = New project_contact
        With contactproject
            .project_contact_id = Guid.NewGuid
            .is_active = 1
            .contact_id = Guid.Parse(CStr(Session("ContactId")))
            .project_number = ddprjno.SelectedItem.Text
            .project_id = Guid.Parse(ddprjno.SelectedItem.Value)
            ' The client id is converted to Short, so a value outside the Short range throws an
            ' OverflowException before the insert.
            .ol_client_id = CShort(Session("gs_ol_client").ToString)
            .Insert_project_contact()
            fp_getprojectdetails()
        End With
        ' Repopulated because the new link may bring a category or status that the filter lists
        ' did not yet contain.
        fp_populatefilterdropdowns()
    End Sub

    Private Sub gridproject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridproject.ItemDataBound
        Dim ls_Sql As String = ""
        ' Header, footer and pager rows are skipped, since only data rows carry the id cells and
        ' the delete button.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If String.Concat(e.Item.Cells(7).Text, "") <> "" Then
                ' Cells 7 and 8 hold user ids and are replaced by contact names through one query
                ' per non-empty cell. A 10-row page can therefore issue up to 20 lookups.
                ls_Sql = "SELECT contact_name from contact where user_id = '" & e.Item.Cells(7).Text & "'"
                ' Passed through TypeHelper.TruncateString with a limit of 15 here and 14 for cell
                ' 8.
                e.Item.Cells(7).Text = TypeHelper.TruncateString(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")), 15, True)
            End If
            If String.Concat(e.Item.Cells(8).Text, "") <> "" Then
                ls_Sql = "SELECT contact_name from contact where user_id = '" & e.Item.Cells(8).Text & "'"
                e.Item.Cells(8).Text = TypeHelper.TruncateString(mdlData.gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal")), 14, True)
            End If
            e.Item.Attributes.Add("onmouseover", "javascript:this.style.cursor='pointer';")

            'Only users with delete permission get the delete action
            If Session("SecContact")(37).ToString = "1" Then
                CType(e.Item.FindControl("cmdDelete"), ImageButton).Attributes.Add("onclick", "javascript: fp_Delete(this)")
            Else
                CType(e.Item.FindControl("cmdDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Projects'); return false;")
            End If

        End If
    End Sub
    Private Sub gridproject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridproject.PageIndexChanged
        gridproject.CurrentPageIndex = e.NewPageIndex
        Call fp_getprojectdetails()
    End Sub
    Protected Sub gridproject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridproject.SortCommand
        'When specific column headings are clicked, sort the grid
        Dim gridSortInfo As String
        Dim SortSetting As String
        ' The first pass uses the last sort in view state: the same field toggles direction, and a
        ' new field starts at DESC.
        If ViewState("fs_LastSortField") = e.SortExpression Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression & " DESC"
            ViewState("fs_LastSortField") = e.SortExpression
            ViewState("fs_LastSortOrder") = "DESC"
        End If
        'Highlight the column being sorted
        For col As Integer = 1 To gridproject.Columns.Count - 1
            If gridproject.Columns(col).SortExpression = "" Then
                'Don't change the formatting for columns with no sort expression
            Else
                If e.SortExpression = gridproject.Columns(col).SortExpression Then
                    If gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                        gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        gridSortInfo = col & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression & " DESC"
                    ElseIf gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        gridSortInfo = col & "|" & "gridHeaderSortDESC"
                        ViewState("OrderBy") = e.SortExpression & " DESC"
                    ElseIf gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                        gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderSortASC"
                        gridSortInfo = col & "|" & "gridHeaderSortASC"
                        ViewState("OrderBy") = e.SortExpression & " ASC"
                    Else
                        gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                    End If
                Else
                    gridproject.Columns(col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            End If
        Next
        'Save the grid sort settings
        SortSetting = "ContactProjectSortOrder|" & Session("gs_user_Id").ToString
        ' Saved as column|class|orderby, for example "3|gridHeaderSortDESC|project_name DESC",
        ' under a key that is specific to each user.
        gridSortInfo = gridSortInfo & "|" & ViewState("OrderBy")
        gf_WriteSettings("", SortSetting, gridSortInfo)
        If ViewState("griddatasource") Is Nothing Then
            fp_getprojectdetails()
        End If

    End Sub

    ''' <summary>
    ''' Restores the saved column|class|orderby string. For "3|gridHeaderSortDESC|project_name
    ''' DESC", OrderBy becomes "project_name DESC" and column 3 gets the DESC header class. With no
    ''' saved setting the grid sorts by project_name. Any parse or index failure is swallowed,
    ''' leaving whatever was set before it failed.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim ReadSetting As String
        Dim sortcolumn As Integer
        Try
            ReadSetting = gf_GetSettings("", "ContactProjectSortOrder|" + Session("gs_user_Id"), "", "String")
            If ReadSetting = "" Then
                ViewState("OrderBy") = "project_name"
            Else
                ViewState("OrderBy") = ReadSetting.Split("|")(2)
                sortcolumn = CInt(ReadSetting.Split("|")(0))
                gridproject.Columns(sortcolumn).HeaderStyle.CssClass = ReadSetting.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
