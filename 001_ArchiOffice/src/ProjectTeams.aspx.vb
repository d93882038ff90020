Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class ProjectTeams
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the id text of a member row inserted in this request. While the member grid binds,
    ''' gridMembers_ItemDataBound swaps it for that row's item index, so afterwards IsNumeric shows
    ''' whether the new row was bound. A page field lives only for one request, and the add handlers
    ''' clear it before they return.
    ''' </summary>
    Dim lsAddedRecordMember As String
    ''' <summary>
    ''' Team-grid counterpart of lsAddedRecordMember. btnAddRecordTeam_Click sets it to the new team
    ''' id, and gridTeams_ItemDataBound swaps it for the bound row's index.
    ''' </summary>
    Dim lsAddedRecordTeam As String

    ''' <summary>
    ''' Runs on every request. A stale session writes the expiry message and ends the response, so
    ''' nothing below runs. On first load it sets default sort strings and then lets the saved
    ''' per-user settings overwrite them. Only after that does it bind the team grid, pick a team,
    ''' bind its members and cache the autocomplete lookup tables in session. Custom postbacks whose
    ''' event target is "FillBillRate" are routed to fp_setBillrate.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session value stored under "ID" no longer equals the current session id,
        ' Response.End stops the request here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()  ' code-behind Global Procs
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Call JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' Runs on postbacks too, so event handlers always see radProject checked, whatever was
        ' posted.
        radProject.Checked = True


        If Not IsPostBack Then
            ' Both values are raw ORDER BY text, with the column and direction together. "OrderBy"
            ' feeds bindTeamGrid and "sSortDir" feeds bindMemberGrid.
            ViewState("OrderBy") = "sort_order DESC"
            ViewState("sSortDir") = "sort_order DESC"

            ' Must run before bindTeamGrid and fp_Refresh, because both binds read the sort text
            ' from ViewState.
            fp_getGridTeamSortOrder()
            fp_getGridMemberSortOrder()
            bindTeamGrid()
            ' Picks the last team when none is selected and binds that team's members.
            fp_Refresh()
            ' Fills the session tables that the client GetItems calls name. fp_setBillrate later
            ' reads "ProjectTeams_Members" from this cache.
            fillAjaxSessions()
        End If
        If Not IsPostBack Then
            ' On first load the shown code has not yet stored ViewState("SelectedTeamsId"), so the
            ' key ends right after "Teams:ProjectTeams:".
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Teams:ProjectTeams:" & ViewState("SelectedTeamsId"), "")
        End If

        ' A script-raised postback carries its target in the event-target form field and its
        ' argument in the event-argument field. For "FillBillRate" the argument is the user id
        ' picked in a member row.
        If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

            Select Case Request.Form(postEventSourceID).ToString()
                Case "FillBillRate"
                    fp_setBillrate(Request.Form(postEventArgumentID).ToString())
            End Select

        End If
    End Sub
    ''' <summary>
    ''' First counts whether the user is already on the selected team. If so, it alerts and rebinds.
    ''' Otherwise it takes the user's rate and status from the cached "ProjectTeams_Members" table
    ''' and writes them to each grid row whose HiddenMember value equals the id. Any exception ends
    ''' the method silently, with no message.
    ''' </summary>
    Private Sub fp_setBillrate(ByVal uId As String)
        Try
            Dim strSql As String = ""
            Dim blResult As Boolean = False
            Dim strResult As String = ""

            ' Single quotes in the id are doubled before it goes into the SQL text. Cells(0) of
            ' the selected team row holds the team id.
            strSql = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & uId.Replace("'", "''") & "'"
            strSql += " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "';"

            strResult = mdlData.gf_ExecuteQueryScalar(strSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' An empty or "0" scalar means the user is not on the team. For example, "2" means two
            ' rows already hold that user.
            If (strResult = "" OrElse strResult = "0") Then
                blResult = False
            Else
                blResult = True
            End If

            If (blResult = True) Then
                Alert.Show("User is already added")

                ' The selection handler is called directly, with no sender or args, to rebind the
                ' current team's members and store the selected index.
                gridTeams_SelectedIndexChanged(Nothing, Nothing)
            Else
                Dim oDataTable As New DataTable
                Dim oDataRows() As DataRow
                oDataTable = CType(Session("ProjectTeams_Members"), DataTable)

                ' If the session table was never filled, the cast yields Nothing and reading Rows
                ' throws. The catch below then ends the method.
                If oDataTable.Rows.Count > 0 Then
                    ' Finds the cached user row. If none matches, oDataRows(0) below throws and
                    ' the method exits through the catch.
                    oDataRows = oDataTable.Select("user_id = '" & uId.Replace("'", "''") & "'")

                    Dim dgItem As System.Web.UI.WebControls.DataGridItem
                    Dim di As Integer
                    Dim strId As Integer
                    Dim strUId As String
                    ' Scans every rendered member row to find the ones bound to this user. Each
                    ' matching row is updated.
                    For Each dgItem In gridMembers.Items
                        di = dgItem.ItemIndex
                        strId = di.ToString
                        strUId = CType(gridMembers.Items(strId).FindControl("HiddenMember"), HiddenField).Value
                        If strUId = uId Then
                            Dim pr_tm As New pref_project_team_member
                            pr_tm.user_id = System.Guid.Parse(uId)
                            ' Column 1 is bill_rate and column 3 is status, by the order of the
                            ' SELECT in fillAjaxSessions. A status of exactly "Active" gives
                            ' flag_active 1, and any other text gives 0.
                            pr_tm.billing_rate = CDbl(oDataRows(0)(1))
                            If oDataRows(0)(3).ToString() = "Active" Then
                                pr_tm.flag_active = 1
                            Else
                                pr_tm.flag_active = 0
                            End If
                            ' Cells(0) of a member row holds that record's
                            ' pref_project_team_member_id as GUID text.
                            pr_tm.Update_pref_project_team_member(System.Guid.Parse(gridMembers.Items(strId).Cells(0).Text))

                            ' Rebinds after the update so the grid shows the stored rate and
                            ' active flag.
                            gridTeams_SelectedIndexChanged(Nothing, Nothing)


                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            ' Every failure, including a missing session table or no selected team, leaves the
            ' page unchanged and shows nothing.
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the single member whose id sits in Cells(0) of the clicked row, then rebinds through
    ''' fp_Refresh. Afterwards it puts back the team selection index remembered by
    ''' gridTeams_SelectedIndexChanged.
    ''' </summary>
    Private Sub gridMembers_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridMembers.DeleteCommand
        '++ 10.35 project team change - added delete member code 

        Dim pr_tm As New pref_project_team_member
        ' With empty mode and team arguments, this call removes just the member id given.
        ' gridTeams_DeleteCommand and the remove buttons pass a mode and a team id instead.
        pr_tm.Delete_pref_project_team_member(System.Guid.Parse(e.Item.Cells(0).Text), "", "")

        fp_Refresh()

        ' Appending "" turns a missing ViewState entry into an empty string, so one test covers
        ' both missing and empty. "-1" means nothing was selected.
        If ViewState("SelectedTeamsId") & "" <> "" AndAlso ViewState("SelectedTeamsId") <> "-1" Then
            gridTeams.SelectedIndex = CInt(ViewState("SelectedTeamsId"))
        End If

    End Sub

    ''' <summary>
    ''' Saves pending row edits first, passing True so lnkSave_Click skips its own rebind. Rebinding
    ''' would replace the grid rows holding the unsaved values. It then inserts a blank member for
    ''' the selected team, rebinds, and selects and focuses the new row.
    ''' </summary>
    Private Sub btnAddRecordMember_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecordMember.Click
        lnkSave_Click(lnkSave, New System.EventArgs(), True)

        Dim pr_tm As New pref_project_team_member()

        pr_tm.pref_project_team_member_id = System.Guid.NewGuid()
        pr_tm.pref_project_team_id = System.Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

        ' New rows take max(sort_order) + 1 over rows with ol_client_id 1. For example, a max of 7
        ' gives 8, and an empty scalar gives 0.
        Dim strSql As String = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
        Dim strResult As String = mdlData.gf_ExecuteQueryScalar(strSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If (strResult = "") Then
            pr_tm.sort_order = 0
        Else
            pr_tm.sort_order = CInt(strResult) + 1
        End If
        ' The record's client id comes from session.
        pr_tm.ol_client_id = Session("gs_ol_client")

        pr_tm.Insert_pref_project_team_member()

        ' Set before binding so gridMembers_ItemDataBound can recognise the new row by its id and
        ' replace this with its index.
        lsAddedRecordMember = pr_tm.pref_project_team_member_id.ToString()

        'Refresh the member list grid with the new record
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

        If gridMembers.Items.Count > 0 Then
            ' If the new row bound at index 3, the field now reads "3" and that row is selected.
            ' If it was not bound, the field still holds GUID text, which is not numeric, so row 0
            ' is selected.
            gridMembers.SelectedIndex = IIf(IsNumeric(lsAddedRecordMember), lsAddedRecordMember, 0)
            ' SelectedItem exists once SelectedIndex is set, which lets the new row's member box
            ' take focus.
            gridMembers.SelectedItem.FindControl("txtMember").Focus()
        End If

        ' Cleared so later binds in the same request cannot match or rewrite it.
        lsAddedRecordMember = ""

    End Sub
    ''' <summary>
    ''' Gives each header cell a "Sort by" tooltip. Each data row's member and role boxes get client
    ''' autocomplete. Every editable control is hooked to fpSetRowChangedState, and lnkSave_Click
    ''' saves only rows whose hdnRowChanged value is "RowChanged". It also turns the id held in
    ''' lsAddedRecordMember into the matching item index.
    ''' </summary>
    Private Sub gridMembers_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMembers.ItemDataBound
        Dim tcHeader As TableCell
        Dim i As Integer
        Dim strToolTip As String

        If e.Item.ItemType = ListItemType.Header Then
            ' Header cell i lines up with column i. A column headed "Role" gets the tooltip "Sort
            ' by Role".
            For i = 0 To gridMembers.Columns.Count - 1
                strToolTip = "Sort by " & gridMembers.Columns(i).HeaderText
                tcHeader = e.Item.Cells(i)
                tcHeader.ToolTip = strToolTip
            Next
        End If

        ' Covers every kind of data row, including the selected row, so all rows get the same
        ' client hooks.
        If e.Item.ItemType = ListItemType.AlternatingItem Or
           e.Item.ItemType = ListItemType.Item Or
           e.Item.ItemType = ListItemType.SelectedItem Then
            ' On key up and on focus, a value containing "[" is cleared first. GetItems is then
            ' called with the session key 'ProjectTeams_Members', which fillAjaxSessions fills.
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                              "GetItems(this,event,'ProjectTeams_Members',false);")
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                           "GetItems(this,event,'ProjectTeams_Members',false);")
            ' Role boxes use the 'ProjectTeams_Role' session list, the value list with vl_id 4.
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                          "GetItems(this,event,'ProjectTeams_Role',false)")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                          "GetItems(this,event,'ProjectTeams_Role',false)")
            ' Blur on the text boxes, change on the rate and click on the checkboxes all call the
            ' same row-change hook.
            CType(e.Item.FindControl("txtMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onblur", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onblur", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("txtBillRate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkApprove"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkActive"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' When this row's id in Cells(0) equals the just-inserted id, the field is replaced
            ' with the row index. For example, a match at index 2 stores "2".
            If (String.Concat(lsAddedRecordMember, "") <> "" AndAlso lsAddedRecordMember = e.Item.Cells(0).Text) Then
                lsAddedRecordMember = e.Item.ItemIndex
            End If
        End If

        ' Footer boxes get autocomplete but no row-change hook. DataGrid.Items holds only data
        ' rows, so lnkSave_Click never reads the footer.
        If e.Item.ItemType = ListItemType.Footer Then

            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                                      "GetItems(this,event,'ProjectTeams_Members',false)")
            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtFooterMember"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                                      "GetItems(this,event,'ProjectTeams_Members',false)")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                                      "GetItems(this,event,'ProjectTeams_Role',false)")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtFooterRole"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';" &
                                                                                                                      "GetItems(this,event,'ProjectTeams_Role',false)")
        End If
    End Sub
    ''' <summary>
    ''' Removes all of the team's member rows first, using mode "All" with the team id, and then the
    ''' team itself. It then rebinds the teams and reselects a team with its members through
    ''' fp_Refresh.
    ''' </summary>
    Private Sub gridTeams_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTeams.DeleteCommand

        Dim pr_tm As New pref_project_team_member
        pr_tm.Delete_pref_project_team_member(Nothing, "All", e.Item.Cells(0).Text)

        Dim pr_t As New pref_project_team
        pr_t.Delete_pref_project_team(System.Guid.Parse(e.Item.Cells(0).Text))

        'Refresh the team list grid
        bindTeamGrid()
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Saves pending edits without a rebind, then inserts a team with an empty description and the
    ''' next sort order. It rebinds, selects and focuses the new row through the lsAddedRecordTeam
    ''' index swap, and binds that team's members.
    ''' </summary>
    Private Sub btnAddRecordTeam_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecordTeam.Click
        lnkSave_Click(lnkSave, New System.EventArgs(), True)

        Dim pr_t As New pref_project_team()

        pr_t.pref_project_team_id = System.Guid.NewGuid()
        pr_t.description = ""

        ' A max of 4 gives sort_order 5. An empty scalar gives 1 for teams, whereas new members
        ' start at 0.
        Dim strSql As String = "SELECT max(sort_order) FROM pref_project_team WHERE ol_client_id = 1;"
        Dim strResult As String = mdlData.gf_ExecuteQueryScalar(strSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If (strResult = "") Then
            pr_t.sort_order = 1
        Else
            pr_t.sort_order = CInt(strResult) + 1
        End If

        pr_t.ol_client_id = Session("gs_ol_client")

        pr_t.Insert_pref_project_team()

        lsAddedRecordTeam = pr_t.pref_project_team_id.ToString()
        'Refresh the team list grid with  the new record
        bindTeamGrid()

        If gridTeams.Items.Count > 0 Then
            ' The selection is the bound index of the new team when found, otherwise row 0.
            gridTeams.SelectedIndex = IIf(IsNumeric(lsAddedRecordTeam), lsAddedRecordTeam, 0)
            gridTeams.SelectedItem.FindControl("txtname").Focus()
            ' Runs only when the grid has rows. It binds the members of the newly selected team.
            fp_Refresh()
        End If

        lsAddedRecordTeam = ""

    End Sub
    ''' <summary>
    ''' Same header tooltips as the member grid. The name box and both checkboxes get the row-change
    ''' hook used by lnkSave_Click, and the index swap for the just-inserted team id runs here.
    ''' </summary>
    Private Sub gridTeams_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTeams.ItemDataBound
        Dim tcHeader As TableCell
        Dim i As Integer
        Dim strToolTip As String

        If e.Item.ItemType = ListItemType.Header Then
            For i = 0 To gridTeams.Columns.Count - 1
                strToolTip = "Sort by " & gridTeams.Columns(i).HeaderText
                tcHeader = e.Item.Cells(i)
                tcHeader.ToolTip = strToolTip
            Next
        End If
        If e.Item.ItemType = ListItemType.Item Or
            e.Item.ItemType = ListItemType.AlternatingItem Or
            e.Item.ItemType = ListItemType.SelectedItem Then

            CType(e.Item.FindControl("txtname"), System.Web.UI.WebControls.TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkis_active"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            CType(e.Item.FindControl("chkAdd"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")

            ' For example, if the new team binds at index 0 under "sort_order DESC", the field
            ' becomes "0".
            If (String.Concat(lsAddedRecordTeam, "") <> "" AndAlso lsAddedRecordTeam = e.Item.Cells(0).Text) Then
                lsAddedRecordTeam = e.Item.ItemIndex
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the selected index, not the team id. Delete and save use it to restore the selection,
    ''' and the page-view log uses it as well. fp_setBillrate calls this directly, so a team must be
    ''' selected at that point or SelectedItem is Nothing.
    ''' </summary>
    Private Sub gridTeams_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTeams.SelectedIndexChanged
        ViewState("SelectedTeamsId") = gridTeams.SelectedIndex

        'Refresh the member list grid
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
    End Sub
    ''' <summary>
    ''' A first pass toggles the clicked field between ASC and DESC in ViewState. Then the header
    ''' loop cycles the clicked column's CSS class: no sort to DESC, ASC to DESC, DESC to ASC. It
    ''' rewrites "OrderBy" to match, so the header class decides the final direction. The result is
    ''' saved per user as "column|class|order" and the teams are rebound.
    ''' </summary>
    Private Sub gridTeams_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTeams.SortCommand
        Dim sSortOrder As String
        Dim sSetting As String
        Dim sValue As String

        If ViewState("fs_LastSortField") = e.SortExpression.ToString() Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString()
            ViewState("fs_LastSortOrder") = "ASC"
        End If

        ' Column 0 is skipped.
        For i = 1 To gridTeams.Columns.Count - 1
            ' Columns without a sort expression keep their header class.
            If gridTeams.Columns(i).SortExpression = "" Then
            ElseIf e.SortExpression = gridTeams.Columns(i).SortExpression Then
                If gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ElseIf gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " DESC"
                ElseIf gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortASC"
                    ViewState("OrderBy") = e.SortExpression.ToString() & " ASC"
                Else
                    ' A clicked column with an unknown class is reset to no sort, and OrderBy
                    ' keeps the direction from the first pass.
                    gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                gridTeams.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next i

        'save the setting to DB.
        sSetting = "PrefProjectTeamSortOrder|" & Session("gs_user_Id").ToString()
        ' For example, "2|gridHeaderSortDESC|description DESC". fp_getGridTeamSortOrder splits on
        ' "|" and reads parts 0, 1 and 2. If no column matched, part 0 is empty.
        sValue = sSortOrder & "|" & ViewState("OrderBy")
        ' Persists the value under a key that includes the user id, so each user's sort survives
        ' new sessions.
        gf_WriteSettings("", sSetting, sValue)

        'Refresh the team list grid
        bindTeamGrid()
        fp_Refresh()

    End Sub
    Private Sub ProjectTeams_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub
    ''' <summary>
    ''' First rebinds the selected team's members so DataSource holds a fresh DataTable. It cycles
    ''' the header class and sort text as the team sort does, and saves the setting. It then
    ''' re-sorts that already-loaded table through a DataView instead of querying again.
    ''' </summary>
    Private Sub gridMembers_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridMembers.SortCommand
        'our sort order field is a string member whereas the underlying data object (a datatable oject) contains this field as an integer
        'hence we have to do something a little more clever in terms of sorting so..

        Dim sSortOrder As String
        Dim sSetting As String
        Dim sValue As String

        'Rebind the grid
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

        'ViewState("sSortDir") MUST get set to the reverse order prior to being set and passed into the function
        If ViewState("sSortDir") IsNot Nothing AndAlso ViewState("sSortDir").ToString() = "Asc" Then
            ' sSortDir normally holds text like "sort_order DESC", which is not "Asc", so this
            ' usually yields "Asc". A matched column in the loop below then overwrites it with
            ' "column ASC" or "column DESC".
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ' Same header class cycle as gridTeams_SortCommand, applied to the member columns from
        ' index 1 on.
        For i = 1 To gridMembers.Columns.Count - 1
            If gridMembers.Columns(i).SortExpression = "" Then
            ElseIf e.SortExpression = gridMembers.Columns(i).SortExpression Then
                If gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                    ViewState("sSortDir") = e.SortExpression.ToString() & " DESC"
                ElseIf gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortDESC"
                    ViewState("sSortDir") = e.SortExpression.ToString() & " DESC"
                ElseIf gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    sSortOrder = CStr(i) & "|" & "gridHeaderSortASC"
                    ViewState("sSortDir") = e.SortExpression.ToString() & " ASC"
                Else
                    gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                gridMembers.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next i

        'save the setting to DB.
        sSetting = "PrefProjectTeamMemberSortOrder|" & Session("gs_user_Id").ToString()
        ' Saved as "column|class|sort", for example "3|gridHeaderSortASC|billing_rate ASC", which
        ' fp_getGridMemberSortOrder splits back apart.
        sValue = sSortOrder & "|" & ViewState("sSortDir")
        gf_WriteSettings("", sSetting, sValue)

        'HERE IS THE SHOW STOPPER WITH UNDERLYING STRING FIELDS TO SORT  BY...
        Dim dt As DataTable = TryCast(gridMembers.DataSource, System.Data.DataTable)
        ' DataSource is still the DataTable bound above. The DataView applies the sort text and
        ' the grid binds to the view.
        If dt IsNot Nothing Then
            Dim dv = New DataView(dt)
            dv.Sort = ViewState("sSortDir").ToString()
            gridMembers.DataSource = dv
            gridMembers.DataBind()
        End If

    End Sub
    ''' <summary>
    ''' Does nothing without a selected team. Otherwise it shows the assign panel labelled with the
    ''' team's name, loads the project and project-type lists, and sets HiddenDialog to 1.
    ''' </summary>
    Private Sub btnAssignProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssignProject.Click
        If gridTeams.SelectedItem Is Nothing Then Exit Sub


        pnlAssignProject.Style.Add("display", "block")
        lblTN.Text = "Use team '" & CType(gridTeams.SelectedItem.FindControl("txtname"), TextBox).Text & "' to... "
        fp_fillDropdowns()
        HiddenDialog.Value = 1

    End Sub
    Private Sub btnAPCancel_Click(sender As Object, e As EventArgs) Handles btnAPCancel.Click

    End Sub
    ''' <summary>
    ''' Copies the selected team's members into project_member. When hdnType is "Project Type",
    ''' every project of the chosen type gets the copies; otherwise only the one chosen project
    ''' does. Per project, only team users that exist in user_table and are not already members are
    ''' inserted. Rates, flags and role are taken from the team rows.
    ''' </summary>
    Private Sub btnAPOK_Click(sender As Object, e As EventArgs) Handles btnAPOK.Click
        Dim strsql As String = ""


        ' These are the role values with vl_id 4, the same list the role autocomplete uses. Each
        ' insert looks up the role's description here.
        strsql = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= 4 ;"
        Dim oDataTabl = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

        ' Depending on hdnType, hdnprojectLst holds the chosen project type id or project id.
        ' Blank means nothing was chosen, so nothing is inserted.
        If hdnprojectLst.Value.Trim() = "" Then
            Exit Sub
        End If

        ' check if project type is selected if promary page is project type. 
        If hdnType.Value = "Project Type" Then


            ' Loads the selected team's member rows. These rows are both the source of the user id
            ' list and the data copied into each insert.
            strsql = "SELECT pref_project_team_member.user_id,  pref_project_team_member.billing_rate, pref_project_team_member.flag_approve_slips, pref_project_team_member.role_id, "
            strsql = strsql & "pref_project_team_member.flag_active FROM pref_project_team_member WHERE pref_project_team_member.pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "'"

            Dim strUIDs As String = ""
            ' build the string here. 

            Dim strUIDs1 As String = ""
            Dim oDataTab = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

            If Not (oDataTab Is Nothing) AndAlso oDataTab.Rows.Count > 0 Then

                For index As Int16 = 0 To oDataTab.Rows.Count - 1
                    ' Builds a quoted list for SQL IN. For example, two users give 'id1','id2',
                    ' and the trailing comma is trimmed below.
                    strUIDs = strUIDs & "'" & oDataTab.Rows(index)(0).ToString & "',"
                Next

                If strUIDs.EndsWith(",") Then strUIDs = strUIDs.TrimEnd(",")
            End If

            ' Every project whose project_type_id equals the chosen type id.
            strsql = "SELECT project.project_id, project_name FROM project WHERE project.project_type_id = '" & hdnprojectLst.Value.Replace("'", "''") & "'"
            Dim oDataTableA = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

            If Not (oDataTableA Is Nothing) AndAlso oDataTableA.Rows.Count > 0 Then

                For index As Int16 = 0 To oDataTableA.Rows.Count - 1


                    ' Per project, keeps the team users present in user_table who have no
                    ' project_member row for that project yet. Users already on the project are
                    ' skipped.
                    strsql = "SELECT u.user_id FROM [user_table] u WHERE u.user_id IN (" & strUIDs & ") AND NOT EXISTS (Select Project_member.user_id FROM project_member WHERE" &
                        " project_member.user_id IN (" & strUIDs & ") AND project_member.project_id = '" & oDataTableA.Rows(index)("project_id").ToString() & "' " &
                    " AND project_member.user_id = u.user_id )"

                    Dim oDataTable As DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

                    ' Reset for each project so the previous project's missing users do not carry
                    ' over.
                    strUIDs1 = ""

                    If Not (oDataTable Is Nothing) AndAlso oDataTable.Rows.Count > 0 Then

                        For index1 As Int16 = 0 To oDataTable.Rows.Count - 1
                            strUIDs1 = strUIDs1 & "'" & oDataTable.Rows(index1)(0).ToString & "',"
                        Next

                        If strUIDs1.EndsWith(",") Then strUIDs1 = strUIDs1.TrimEnd(",")
                    End If

                    If strUIDs1 <> "" Then
                        Dim dr() As DataRow
                        ' Converting user_id to string lets it compare against the quoted GUID
                        ' text in the IN list. The result is the team rows of the missing users.
                        dr = oDataTab.Select("Convert([user_id], 'System.String') in (" & strUIDs1 & ")")
                        If dr.Length > 0 Then
                            For recordIndex As Int16 = 0 To dr.Length - 1
                                ''Insert code

                                Dim pm As New Project_member

                                pm.user_id = System.Guid.Parse(dr(recordIndex)("user_id").ToString())

                                pm.project_member_id = System.Guid.NewGuid()

                                ' An empty or bad role_id makes Guid.Parse throw, and a role id
                                ' absent from the value list makes the (0) lookup throw. Either
                                ' way the insert still happens. In the second case role_id is
                                ' already set but member_role is not.
                                Try
                                    pm.role_id = System.Guid.Parse(dr(recordIndex)("role_id").ToString())
                                    pm.member_role = oDataTabl.Select("vl_values_id = '" & pm.role_id.ToString() & "'")(0)("description")


                                Catch ex As Exception

                                End Try

                                pm.ol_client_id = Session("gs_ol_client")

                                ' Every copied member gets sort_order 0.
                                pm.sort_order = 0
                                ' A null rate turns into "" through ToString, so the rate is left
                                ' unset in that case.
                                If dr(recordIndex)("billing_rate").ToString() <> "" Then
                                    pm.bill_rate = dr(recordIndex)("billing_rate").ToString()
                                End If
                                ' A null flag becomes 0. Otherwise the stored value's text is
                                ' assigned.
                                pm.flag_active = IIf((dr(recordIndex)("flag_active").ToString()) <> "", dr(recordIndex)("flag_active").ToString(), 0)
                                pm.flag_approve_slips = IIf((dr(recordIndex)("flag_approve_slips").ToString()) <> "", dr(recordIndex)("flag_approve_slips").ToString(), 0)


                                ' The project comes from the current row of the project-type loop.
                                pm.project_id = System.Guid.Parse(oDataTableA.Rows(index)("project_id").ToString())
                                pm.Insert_project_member()
                            Next
                        End If
                    End If
                Next
            End If

        Else
            ' if project is selected to assign the teams.
            strsql = "SELECT pref_project_team_member.user_id,  pref_project_team_member.billing_rate, pref_project_team_member.flag_approve_slips, pref_project_team_member.role_id, "
            ' Single-project branch: the same team query, with one target project taken from
            ' hdnprojectLst.
            strsql = strsql & "pref_project_team_member.flag_active FROM pref_project_team_member WHERE pref_project_team_member.pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "'"

            Dim strUIDs0 As String = ""
            ' build the string here. 

            Dim oDataTab0 = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

            If Not (oDataTab0 Is Nothing) AndAlso oDataTab0.Rows.Count > 0 Then

                For index As Int16 = 0 To oDataTab0.Rows.Count - 1
                    strUIDs0 = strUIDs0 & "'" & oDataTab0.Rows(index)(0).ToString & "',"
                Next

                If strUIDs0.EndsWith(",") Then strUIDs0 = strUIDs0.TrimEnd(",")
            End If

            ' Same NOT EXISTS filter as the type branch, against the single chosen project.
            strsql = "SELECT u.user_id FROM [user_table] u WHERE u.user_id IN (" & strUIDs0 & ") AND NOT EXISTS (Select Project_member.user_id FROM project_member WHERE" &
                          " project_member.user_id IN (" & strUIDs0 & ") AND project_member.project_id = '" & hdnprojectLst.Value.Replace("'", "''") & "' " &
                      " AND project_member.user_id = u.user_id )"

            Dim oDataTable0 As DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strsql)

            ' strUIDs0 is reused for the missing-user list, while oDataTab0 still holds every team
            ' row to copy from.
            strUIDs0 = ""
            ' build the string here. 

            If Not (oDataTable0 Is Nothing) AndAlso oDataTable0.Rows.Count > 0 Then

                For index As Int16 = 0 To oDataTable0.Rows.Count - 1
                    strUIDs0 = strUIDs0 & "'" & oDataTable0.Rows(index)(0).ToString & "',"
                Next

                If strUIDs0.EndsWith(",") Then strUIDs0 = strUIDs0.TrimEnd(",")
            End If

            If strUIDs0 <> "" Then
                Dim dr() As DataRow
                dr = oDataTab0.Select("Convert([user_id], 'System.String') in (" & strUIDs0 & ")")
                If dr.Length > 0 Then
                    For recordIndex As Int16 = 0 To dr.Length - 1
                        ''Insert code

                        Dim pm As New Project_member

                        pm.user_id = System.Guid.Parse(dr(recordIndex)("user_id").ToString())

                        pm.project_member_id = System.Guid.NewGuid()

                        Try
                            pm.role_id = System.Guid.Parse(dr(recordIndex)("role_id").ToString())
                            pm.member_role = oDataTabl.Select("vl_values_id = '" & pm.role_id.ToString() & "'")(0)("description")


                        Catch ex As Exception

                        End Try

                        pm.ol_client_id = Session("gs_ol_client")

                        pm.sort_order = 0
                        If dr(recordIndex)("billing_rate").ToString() <> "" Then
                            pm.bill_rate = dr(recordIndex)("billing_rate").ToString()
                        End If
                        pm.flag_active = IIf((dr(recordIndex)("flag_active").ToString()) <> "", dr(recordIndex)("flag_active").ToString(), 0)
                        pm.flag_approve_slips = IIf((dr(recordIndex)("flag_approve_slips").ToString()) <> "", dr(recordIndex)("flag_approve_slips").ToString(), 0)


                        ' hdnprojectLst must hold GUID text here, or Parse throws.
                        pm.project_id = System.Guid.Parse(hdnprojectLst.Value)
                        pm.Insert_project_member()

                    Next
                End If
            End If
        End If
        ' Re-enables pnlAll once the copying has finished.
        pnlAll.Disabled = False

    End Sub

    ''' <summary>
    ''' Overwrites billing_rate on every team member row in all teams, not only the selected team,
    ''' with the user's rate from user_hr. Rows without a user_hr match keep their rate. The member
    ''' grid is then rebound. With no team selected, bindMemberGrid returns at once.
    ''' </summary>
    Private Sub btnUpdateRates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateRates.Click
        Dim strSql As String
        ' Updating the Hrly Billing rate of the Project team members from user_hr.
        strSql = "Update pref_project_team_member set billing_rate = hr.bill_rate from user_hr hr , pref_project_team_member where pref_project_team_member.user_id = hr.user_id;"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
        If gridTeams.SelectedIndex = -1 Then 'nothing is selected
            'Refresh the member list grid
            bindMemberGrid()
        Else
            'Refresh the member list grid
            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        End If
    End Sub
    ''' <summary>
    ''' If teams exist, a missing or out-of-range selection moves to the last row. For example, with
    ''' 5 rows and SelectedIndex 7 the selection becomes 4. The selected team's members are then
    ''' bound. With no teams, the member grid keeps whatever it last bound.
    ''' </summary>
    Private Sub fp_Refresh()
        If gridTeams.Items.Count > 0 Then
            If gridTeams.SelectedIndex = -1 OrElse gridTeams.SelectedIndex > gridTeams.Items.Count - 1 OrElse gridTeams.Items.Count <= 0 Then
                gridTeams.SelectedIndex = gridTeams.Items.Count - 1
            End If
            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        End If
    End Sub
    ''' <summary>
    ''' Binds every team, ordered by the ViewState "OrderBy" text. That text must be a column and
    ''' direction, such as "sort_order DESC", because it is appended to the SQL as is.
    ''' </summary>
    Protected Sub bindTeamGrid()

        Dim strSql As String

        strSql = "SELECT [pref_project_team_id], [description], [is_active], [add_to_project] FROM pref_project_team ORDER BY " & ViewState("OrderBy") & ";"
        gridTeams.DataSource = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strSql)
        gridTeams.DataBind()

    End Sub

    ''' <summary>
    ''' Binds the members of team pGroupID with each user's name and role description, ordered by
    ''' ViewState "sSortDir". It then copies the selected team's name into txtTeam. Without a
    ''' selected team it returns first, leaving both the grid and txtTeam untouched.
    ''' </summary>
    Protected Sub bindMemberGrid(Optional ByVal pGroupID As String = "")
        If gridTeams.SelectedIndex = -1 Then Exit Sub 'No team is present; no member exists or shall be exist

        Dim strSql As String

        strSql = " SELECT a.*, b.clc_user_name, c.[description]"
        strSql += " FROM ((pref_project_team_member a LEFT JOIN user_table b"
        strSql += " ON  b.user_id = a.user_id) LEFT JOIN value_lists_values c ON c.vl_values_id = a.role_id) "
        strSql += " WHERE a.pref_project_team_id = '" & pGroupID & "' ORDER BY " & ViewState("sSortDir") & ""
        strSql += " ;"

        Dim dtMember As DataTable = gf_GetDataTable2(System.Web.HttpContext.Current.Session("cnGlobal"), strSql)

        gridMembers.DataSource = dtMember
        gridMembers.DataBind()

        txtTeam.Text = CType(gridTeams.SelectedItem.FindControl("txtname"), TextBox).Text
    End Sub
    ''' <summary>
    ''' Returns False for DBNull and for any value that cannot convert to Boolean. Otherwise it
    ''' returns the converted value. For example, 1 gives True and "abc" gives False.
    ''' </summary>
    Public Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) = True Then Return False
            Return CBool(objParam)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Caches two lookup tables in session as "text |. id" strings. Role values are from vl_id 4.
    ''' Users must be non-deleted and have a user_hr row, since the query uses an inner join. The
    ''' user table also keeps bill_rate, user_id and status in columns 1 to 3, which fp_setBillrate
    ''' reads by position.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Session("ProjectTeams_Role") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), "Select [description] + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) AS ID FROM [value_lists_values] WHERE vl_id=4 ORDER BY description;")
        Session("ProjectTeams_Members") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), " Select  ut.clc_user_name + ' |. ' + CAST(ut.user_id AS VARCHAR(100)) AS ID, uh.bill_rate,ut.user_id,status FROM user_table ut inner join user_hr uh on ut.user_id=uh.user_id WHERE ISNULL(ut.is_deleted,0) <> 1 ORDER BY ut.clc_user_name;")
    End Sub
    ''' <summary>
    ''' Fills the assign dialog: every project by name, and the project types from value list 3.
    ''' </summary>
    Private Sub fp_fillDropdowns()
        Dim strSql As String = "SELECT project_id, project_name FROM project ORDER BY project_name;"
        Dim dtProjects As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)

        ddListProject.DataSource = dtProjects
        ddListProject.DataTextField = "project_name"
        ddListProject.DataValueField = "project_id"
        ddListProject.DataBind()

        strSql = "SELECT vl_values_id, description FROM value_lists_values WHERE vl_id = 3;"
        Dim dtProjectTypes As DataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)

        ddListProjectTypes.DataSource = dtProjectTypes
        ddListProjectTypes.DataTextField = "description"
        ddListProjectTypes.DataValueField = "vl_values_id"
        ddListProjectTypes.DataBind()
    End Sub
    ''' <summary>
    ''' Reads the saved "column|class|order" setting. For example, "2|gridHeaderSortASC|description
    ''' ASC" sets OrderBy to "description ASC" and gives column 2 that header class. Any failure is
    ''' swallowed, possibly after OrderBy was already set. That happens when part 0 is empty or not
    ''' a number.
    ''' </summary>
    Private Sub fp_getGridTeamSortOrder()
        Try
            Dim sDefault As String = ""
            Dim sSetting As String = ""
            Dim sSortOrder As String = ""
            Dim iSortOrder As Integer

            sSetting = "PrefProjectTeamSortOrder|" + Session("gs_user_Id")
            sSortOrder = gf_GetSettings(sDefault, sSetting, "", "String")

            If sSortOrder = "" Then
                ViewState("OrderBy") = "sort_order DESC"
            Else
                ViewState("OrderBy") = sSortOrder.Split("|")(2)
                iSortOrder = sSortOrder.Split("|")(0)
                gridTeams.Columns(iSortOrder).HeaderStyle.CssClass = sSortOrder.Split("|")(1)
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Member-grid counterpart: restores "sSortDir" and one column's header class. With no saved
    ''' setting the sort is "sort_order DESC".
    ''' </summary>
    Private Sub fp_getGridMemberSortOrder()
        Try
            Dim sDefault As String = ""
            Dim sSetting As String = ""
            Dim sSortOrder As String = ""
            Dim iSortOrder As Integer

            sSetting = "PrefProjectTeamMemberSortOrder|" + Session("gs_user_Id")
            sSortOrder = gf_GetSettings(sDefault, sSetting, "", "String")

            If sSortOrder = "" Then
                ViewState("sSortDir") = "sort_order DESC"
            Else
                ViewState("sSortDir") = sSortOrder.Split("|")(2)
                iSortOrder = sSortOrder.Split("|")(0)
                gridMembers.Columns(iSortOrder).HeaderStyle.CssClass = sSortOrder.Split("|")(1)
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves only the grid rows flagged "RowChanged" and clears each flag before its update. Team
    ''' rows are saved first, then member rows. A member whose user already sits on the team in
    ''' another record is skipped and triggers a single alert. Add handlers pass pFromCode True to
    ''' skip the rebind and success message.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional ByVal pFromCode As Boolean = False) Handles lnkSave.Click
        ' One object serves every changed team row. Each field is set again before each update.
        Dim dtTeams As New pref_project_team


        For i = 0 To gridTeams.Items.Count - 1
            If String.Concat(CType(gridTeams.Items(i).FindControl("hdnRowChanged"), HiddenField).Value, "") <> "RowChanged" Then
            Else
                CType(gridTeams.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""

                dtTeams.description = CType(gridTeams.Items(i).FindControl("txtname"), TextBox).Text
                ' In VB a checked box converts to -1. Math.Abs turns that into 1, and unchecked
                ' stays 0.
                dtTeams.is_active = Math.Abs(CType(CType(gridTeams.Items(i).FindControl("chkis_active"), CheckBox).Checked, Integer))
                dtTeams.add_to_project = Math.Abs(CType(CType(gridTeams.Items(i).FindControl("chkAdd"), CheckBox).Checked, Integer))
                dtTeams.Update_pref_project_team(System.Guid.Parse(gridTeams.Items(i).Cells(0).Text))
            End If
        Next

        Dim flag_bool As Boolean = False
        For i = 0 To gridMembers.Items.Count - 1
            ' A new object for each row, so values from the previous row never carry over.
            Dim dtMembers As New pref_project_team_member

            If String.Concat(CType(gridMembers.Items(i).FindControl("hdnRowChanged"), HiddenField).Value, "") <> "RowChanged" Then
            Else

                CType(gridMembers.Items(i).FindControl("hdnRowChanged"), HiddenField).Value = ""

                Dim strSql As String = ""
                Dim blResult As Boolean = False
                Dim strResult As String = ""

                ' The check excludes this row's own record id, so a user counts as a duplicate
                ' only if another record on the same team already holds them.
                strSql = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value.Replace("'", "''") & "'"
                strSql += " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "'" & " AND pref_project_team_member_id <> '" & gridMembers.Items(i).Cells(0).Text & "';"

                strResult = mdlData.gf_ExecuteQueryScalar(strSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                If (strResult = "" OrElse strResult = "0") Then
                    blResult = False
                Else
                    blResult = True
                End If

                If (blResult = True) Then
                    ' The alert shows once per save. For example, three duplicate rows give one
                    ' alert, and all three stay unsaved.
                    If flag_bool = False Then
                        Alert.Show("User is already added")
                        flag_bool = True
                    End If
                Else
                    ' Empty hidden ids leave user_id and role_id unset on the update object.
                    If CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value <> "" Then
                        dtMembers.user_id = System.Guid.Parse(CType(gridMembers.Items(i).FindControl("HiddenMember"), HiddenField).Value)
                    End If

                    If CType(gridMembers.Items(i).FindControl("HiddenRole"), HiddenField).Value <> "" Then
                        dtMembers.role_id = System.Guid.Parse(CType(gridMembers.Items(i).FindControl("HiddenRole"), HiddenField).Value)
                    End If

                    ' Turns the culture-formatted currency text into a plain decimal string. Only
                    ' a numeric result sets billing_rate.
                    Dim Bill As String = CStr(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(CType(gridMembers.Items(i).FindControl("txtBillRate"), TextBox).Text))
                    If (IsNumeric(Bill) = True) Then
                        dtMembers.billing_rate = CDbl(Bill)
                    End If
                    dtMembers.flag_approve_slips = Math.Abs(CType(CType(gridMembers.Items(i).FindControl("chkApprove"), CheckBox).Checked, Integer))
                    dtMembers.flag_active = Math.Abs(CType(CType(gridMembers.Items(i).FindControl("chkActive"), CheckBox).Checked, Integer))

                    dtMembers.Update_pref_project_team_member(System.Guid.Parse(gridMembers.Items(i).Cells(0).Text))
                End If
            End If

        Next

        ' Code callers rebind on their own after inserting, so only a user click rebinds and shows
        ' the message.
        If pFromCode = False Then

            'Refresh the team list grid
            bindTeamGrid()
            fp_Refresh()

            '++ 10.35 project team change - call from the delete to set selection of grid 

            If ViewState("SelectedTeamsId") & "" <> "" AndAlso ViewState("SelectedTeamsId") <> "-1" Then
                ' Restores the team selection index remembered by gridTeams_SelectedIndexChanged.
                gridTeams.SelectedIndex = CInt(ViewState("SelectedTeamsId"))
            End If

            ' ContactEdit's type only serves as the key type for registering the script.
            Call ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('" & "Information saved successfully." & "','MID');", True)

        End If

    End Sub

    ''' <summary>
    ''' Same insert-and-focus steps as btnAddRecordMember_Click, but pending edits are not saved
    ''' first. It does nothing when no team is selected.
    ''' </summary>
    Protected Sub lnkbtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnAdd.Click
        If gridTeams.SelectedIndex = -1 Then Exit Sub

        Dim pr_tm As New pref_project_team_member()

        pr_tm.pref_project_team_member_id = System.Guid.NewGuid()
        pr_tm.pref_project_team_id = System.Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

        Dim strSql As String = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
        Dim strResult As String = mdlData.gf_ExecuteQueryScalar(strSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
        If (strResult = "") Then
            pr_tm.sort_order = 0
        Else
            pr_tm.sort_order = CInt(strResult) + 1
        End If

        pr_tm.ol_client_id = Session("gs_ol_client")

        pr_tm.Insert_pref_project_team_member()

        lsAddedRecordMember = pr_tm.pref_project_team_member_id.ToString()

        'Refresh the member list grid with the new record
        bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)

        If gridMembers.Items.Count > 0 Then
            gridMembers.SelectedIndex = IIf(IsNumeric(lsAddedRecordMember), lsAddedRecordMember, 0)
            gridMembers.SelectedItem.FindControl("txtMember").Focus()
        End If

        lsAddedRecordMember = ""

    End Sub
    ''' <summary>
    ''' Adds each active, non-deleted user that has an HR row to the selected team. A null HR rate
    ''' becomes 0. Users already on the team are skipped. One object is reused, and its fields are
    ''' reassigned for each insert. Any exception ends the loop silently, keeping the rows already
    ''' inserted.
    ''' </summary>
    Protected Sub lnkbtnAddALLActive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnAddALLActive.Click
        ''Insert code
        Try
            Dim pr_tm As New pref_project_team_member()

            Dim strsql As String = "SELECT ut.user_id, ut.clc_user_name,isnull(uh.bill_rate,0)as bill_rate FROM user_table ut inner join user_hr uh on ut.user_id = uh.user_id WHERE ut.status='Active' AND ISNULL(ut.is_deleted,0) <> 1 ORDER BY ut.clc_user_name;"
            Dim oDataTable As DataTable = New DataTable()
            oDataTable = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strsql)


            If Not (oDataTable Is Nothing) AndAlso oDataTable.Rows.Count > 0 Then
                For index As Integer = 0 To oDataTable.Rows.Count - 1

                    pr_tm.pref_project_team_member_id = System.Guid.NewGuid()
                    pr_tm.pref_project_team_id = System.Guid.Parse(gridTeams.SelectedItem.Cells(0).Text)

                    ' Re-read for each user, so consecutive inserts count up. For example, a max
                    ' of 10 gives 11, then 12.
                    strsql = "SELECT max(sort_order) FROM pref_project_team_member WHERE ol_client_id = 1;"
                    Dim strResult As String = mdlData.gf_ExecuteQueryScalar(strsql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If (strResult = "") Then
                        pr_tm.sort_order = 0
                    Else
                        pr_tm.sort_order = CInt(strResult) + 1
                    End If

                    ' A nonzero count means the user is already on this team, so the loop moves on
                    ' to the next user.
                    strsql = "SELECT COUNT(*) FROM pref_project_team_member WHERE user_id ='" & oDataTable.Rows(index)("user_id").ToString() & "'"
                    strsql = strsql & " AND pref_project_team_id = '" & gridTeams.SelectedItem.Cells(0).Text & "';"

                    strResult = mdlData.gf_ExecuteQueryScalar(strsql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

                    If (strResult = "" OrElse strResult = "0") Then
                    Else
                        Continue For
                    End If

                    pr_tm.user_id = System.Guid.Parse(oDataTable.Rows(index)("user_id").ToString())



                    ' Every added member starts with approval off, active on and client id 1.
                    pr_tm.billing_rate = CDbl(oDataTable.Rows(index)("bill_rate"))

                    pr_tm.flag_approve_slips = 0
                    pr_tm.flag_active = 1
                    pr_tm.ol_client_id = 1

                    pr_tm.Insert_pref_project_team_member()
                Next

                ' Refreshes only when the user query returned rows.
                fp_Refresh()
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Deletes the selected team's members in mode "InActive" and then rebinds. With no team
    ''' selected, SelectedItem is Nothing, and the exception is swallowed.
    ''' </summary>
    Protected Sub lnkbtnRemoveInactive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnRemoveInactive.Click
        ''Delete code
        Try
            Dim pr_tm As New pref_project_team_member()
            pr_tm.Delete_pref_project_team_member(Nothing, "InActive", gridTeams.SelectedItem.Cells(0).Text)

            fp_Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as the inactive removal but with mode "Terminated", for the selected team only.
    ''' </summary>
    Protected Sub lnkbtnRemoveTerminated_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnRemoveTerminated.Click
        ''Delete Code
        Try

            Dim pr_tm As New pref_project_team_member()
            pr_tm.Delete_pref_project_team_member(Nothing, "Terminated", gridTeams.SelectedItem.Cells(0).Text)

            fp_Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same rate refresh as btnUpdateRates_Click. Every team's member rates are overwritten from
    ''' user_hr, then the member grid is rebound for the selected team.
    ''' </summary>
    Protected Sub lnkbtnUpdateRates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnUpdateRates.Click

        Dim strSql As String
        ' For the HR Hourly Billing rate change.
        strSql = "Update pref_project_team_member set billing_rate = hr.bill_rate from user_hr hr , pref_project_team_member where pref_project_team_member.user_id = hr.user_id;"
        gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), strSql)
        If gridTeams.SelectedIndex = -1 Then 'nothing is selected
            'Refresh the member list grid
            bindMemberGrid()
        Else
            'Refresh the member list grid
            bindMemberGrid(gridTeams.SelectedItem.Cells(0).Text)
        End If

    End Sub
End Class
