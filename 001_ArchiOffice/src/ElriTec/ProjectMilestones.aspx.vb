Imports ArchiOffice
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Control
Imports BQTimeLock2015Netx64

Namespace Global.ElriTec
    Public Class ProjectMilestones
        Inherits Page

        ''' <summary>
        ''' Holds the new record's GUID between the insert and the rebind in btnAddRecord_Click;
        ''' gridMilestones_ItemDataBound swaps it for that row's item index, and it is reset to an
        ''' empty string once the row is selected.
        ''' </summary>
        Private lsAddedRecord As String


        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' A request whose stored Session("ID") no longer matches the current SessionID gets
            ' the timeout message, and Response.End stops the page, so none of the code below
            ' runs.
            If Session("ID") <> Session.SessionID Then
                MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot) : Response.End()
            End If


            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            If Not IsPostBack Then
                ' A query-string ID of 1 selects the billable project type; any other value, or
                ' none, selects RFP. ViewState("ID") then scopes every query, insert and reset on
                ' this page.
                If Request.QueryString("ID") = 1 Then
                    ViewState("ID") = Session("constant_projectTypeBillable")
                Else
                    ViewState("ID") = Session("constant_projectTypeRFP")
                End If
                ' Rows start in stored sort order; fp_Sort replaces this value when a column
                ' header is clicked.
                ViewState("orderby") = "sort_order"
                bindGrid()
            End If

            ' The page view is logged only on the first load, tagged with the project type in use.
            If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Milestones:ProjectMilestones:" & ViewState("ID").ToString(), "")

        End Sub

        Private Sub ProjectMilestones_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        End Sub

        ''' <summary>
        ''' Swaps the sort order of two rows. Each hidden field holds "sort^id", built from Cells(1)
        ''' and Cells(0). For example, if First is "3^A" and the clicked row has sort 5 and id B,
        ''' Second becomes "5^B". Row A then gets sort 5 and row B gets sort 3. Clicking the row
        ''' already held in First clears both fields instead.
        ''' </summary>
        Private Sub gridMilestones_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridMilestones.ItemCommand
            Dim ls_sql As String

            If hdnSortOrderSecond.Value = "" Then
                If hdnSortOrderFirst.Value.Split("^"c)(0) <> e.Item.Cells(1).Text Then
                    hdnSortOrderSecond.Value = e.Item.Cells(1).Text & "^" & e.Item.Cells(0).Text
                Else
                    hdnSortOrderFirst.Value = ""
                    hdnSortOrderSecond.Value = ""
                    Exit Sub
                End If
            End If

            ' Nothing is swapped until two distinct rows are held.
            If hdnSortOrderSecond.Value = "" Then Exit Sub
            If hdnSortOrderFirst.Value = hdnSortOrderSecond.Value Then Exit Sub

            ls_sql = "UPDATE pref_milestones SET sort_order='" & hdnSortOrderSecond.Value.Split("^"c)(0).Replace("'", "''") & "' WHERE pref_milestone_id='" & hdnSortOrderFirst.Value.Split("^"c)(1).Replace("'", "''") & "' "
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), ls_sql)

            ls_sql = "UPDATE pref_milestones SET sort_order='" & hdnSortOrderFirst.Value.Split("^"c)(0).Replace("'", "''") & "' WHERE pref_milestone_id='" & hdnSortOrderSecond.Value.Split("^"c)(1).Replace("'", "''") & "' "
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), ls_sql)

            ' Clearing both fields lets the next click start a new pair.
            hdnSortOrderFirst.Value = ""
            hdnSortOrderSecond.Value = ""

            bindGrid()

        End Sub

        Private Sub gridMilestones_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridMilestones.SortCommand
            fp_Sort(e)
        End Sub

        Private Sub gridMilestones_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridMilestones.DeleteCommand
            Dim myMilestones As New pref_milestones
            ' Cells(0) carries the row's GUID, which is used as the key for deletion.
            myMilestones.Delete_pref_milestones(Guid.Parse(e.Item.Cells(0).Text))

            bindGrid()
        End Sub

        Private Sub btnAddRecord_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnAddRecord.Click
            ' Unsaved edits are written first because bindGrid would overwrite the text boxes.
            ' Passing True skips the rebind and the success message inside lnkSave_Click.
            lnkSave_Click(lnkSave, New EventArgs, True)

            Dim myMilestones As New pref_milestones
            myMilestones.pref_milestone_id = Guid.NewGuid
            ' A sort order of 0 places the new row ahead of any row with a higher sort order under
            ' the default ordering.
            myMilestones.sort_order = 0
            myMilestones.description = ""
            myMilestones.ol_client_id = Session("gs_ol_client")
            myMilestones.add_flag = 0
            myMilestones.pref_project_types_id = ViewState("ID")
            myMilestones.Insert_pref_milestones()

            lsAddedRecord = myMilestones.pref_milestone_id.ToString

            bindGrid()
            If gridMilestones.Items.Count > 0 Then
                ' If ItemDataBound found the new row, lsAddedRecord now holds its numeric index.
                ' Otherwise it still holds the GUID, which is not numeric, so the first row is
                ' selected.
                gridMilestones.SelectedIndex = If(IsNumeric(lsAddedRecord), lsAddedRecord, 0)
                gridMilestones.SelectedItem.FindControl("txtDescription").Focus()
            End If
            lsAddedRecord = ""

        End Sub

        Private Sub gridMilestones_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridMilestones.ItemDataBound

            If e.Item.ItemType = ListItemType.Item Or _
                e.Item.ItemType = ListItemType.AlternatingItem Or _
                e.Item.ItemType = ListItemType.SelectedItem Then

                ' These client handlers set the row's hdnRowChanged marker, which lnkSave_Click
                ' checks to decide which rows to write.
                CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
                CType(e.Item.FindControl("chkAddFlag"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

                ' Runs during the rebind in btnAddRecord_Click. It matches the GUID in Cells(0)
                ' and stores the index of that row in its place.
                If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                    lsAddedRecord = e.Item.ItemIndex
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads milestones for the current project type and client, ordered by the
        ''' ViewState("orderby") expression that fp_Sort maintains.
        ''' </summary>
        Protected Sub bindGrid()
            Dim Sql As String = "Select [pref_milestone_id], " _
            & "[description], " _
            & "[add_flag], " _
            & "[sort_order] " _
            & "FROM [pref_milestones] " _
            & "WHERE pref_project_types_id = '" & ViewState("ID").ToString() & "' " _
            & "AND ol_client_id = " & Session("gs_ol_client") & " ORDER BY " & ViewState("orderby") & ";"

            gridMilestones.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session.Item("cnGlobal"), SqlConnection), Sql)
            gridMilestones.DataBind()
        End Sub

        Private Sub fp_Sort(ByVal e As DataGridSortCommandEventArgs)
            'Sort grid on column selected:
            If ViewState("fs_LastSortField") = e.SortExpression Then
                If ViewState("fs_LastSortOrder") = "ASC" Then
                    ViewState("orderby") = e.SortExpression & " DESC"
                    ViewState("fs_LastSortOrder") = "DESC"
                Else
                    ViewState("orderby") = e.SortExpression & " ASC"
                    ViewState("fs_LastSortOrder") = "ASC"
                End If
            Else
                ViewState("orderby") = e.SortExpression & " ASC"
                ViewState("fs_LastSortField") = e.SortExpression
                ViewState("fs_LastSortOrder") = "ASC"
            End If

            bindGrid()
        End Sub

        Protected Sub btnDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDefaults.Click
            Dim myPreferences As New preferences
            ' Every milestone for this project type and client is removed before the system
            ' defaults are loaded, so the defaults replace the rows rather than being added to
            ' them.
            Dim lsSql As String = "DELETE FROM pref_milestones WHERE pref_project_types_id='" & ViewState("ID").ToString() & "' AND ol_client_id = " & Session("gs_ol_client")
            gf_ExecuteQuery(HttpContext.Current.Session.Item("cnGlobal"), lsSql)
            myPreferences.gp_LoadSystemDefaults("pref_milestones", "WHERE pref_project_types_id={" & ViewState("ID").ToString() & "}")
            bindGrid()
        End Sub

        Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
            Dim myMilestones As New pref_milestones
            ' Only rows whose hdnRowChanged is "RowChanged" are written. The marker is cleared so
            ' a later save does not write the row again.
            For i As Integer = 0 To gridMilestones.Items.Count - 1 Step 1
                If CType(gridMilestones.Items(i).FindControl("hdnRowChanged"), HiddenField).Value & "" <> "RowChanged" Then Continue For

                CType(gridMilestones.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""

                myMilestones.description = CType(gridMilestones.Items(i).FindControl("txtDescription"), TextBox).Text
                ' A checked box is stored as -1 and an unchecked one as 0.
                myMilestones.add_flag = If(CType(gridMilestones.Items(i).FindControl("chkAddFlag"), CheckBox).Checked, -1, 0)
                ' The same object is reused for every row. Only description and add_flag are set
                ' before the update, which is keyed by the GUID in Cells(0).
                myMilestones.Update_pref_milestones(Guid.Parse(gridMilestones.Items(i).Cells(0).Text))
            Next

            ' When the save is called from code, the caller handles rebinding, so the rebind and
            ' the confirmation script are skipped here.
            If Not pFromCode Then
                bindGrid()
                ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
            End If

        End Sub
    End Class
End Namespace
