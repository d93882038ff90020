' Code-behind for a page that lists application users in a filterable grid and edits the selected
' user's dashboard settings: default home screen, chart categories and home portal items.
' Page_Load checks the session, restores filter values kept in Session and binds the group list
' before the user grid. Each refresh rebinds the grid through pref_User_functions and then fills
' the right-hand controls from the selected row. The selected row's first cell holds the user id,
' which the dashboard queries and updates read directly. The loaded group table is kept in
' ViewState so that every grid row's group dropdown can bind to it.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Public Class UsersDashboards
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' True while Page_Load runs and set to False at its end; it is passed to bindGridUser, so
    ''' refreshes started inside Page_Load see True and grid events raised after Load see False.
    ''' </summary>
    Dim bFirstLoad As Boolean = True

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Ends the response when the stored session marker no longer matches the current
        ' SessionID, so no later code runs without a valid session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' On the first request, each filter control is restored only when its Session key holds a
        ' value; appending "" turns a missing key into an empty string so it is skipped.
        If Not IsPostBack Then
            If (Session("gridUser_Filter_txtStartText") & "") <> "" Then _
                  txtStart.Text = Session("gridUser_Filter_txtStartText")

            If (Session("gridUser_Filter_ddOrAnd") & "") <> "" Then _
                  ddOrAnd.SelectedValue = Session("gridUser_Filter_ddOrAnd")

            If (Session("gridUser_Filter_txtContains") & "") <> "" Then _
                  txtContains.Text = Session("gridUser_Filter_txtContains")

            If (Session("gridUser_Filter_chkActive") & "") <> "" Then _
                 chkActive.Checked = Session("gridUser_Filter_chkActive")

            If (Session("gridUser_Filter_chkOnLeave") & "") <> "" Then _
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            If (Session("gridUser_Filter_chkOnLeave") & "") <> "" Then _
                chkOnLeave.Checked = Session("gridUser_Filter_chkOnLeave")

            If (Session("gridUser_Filter_chkTerminated") & "") <> "" Then _
                chkTerminated.Checked = Session("gridUser_Filter_chkTerminated")

            ' The empty Guid string stands for the blank first entry that fp_fillGroupDropDown
            ' adds, so it is not restored as a selection.
            If (Session("gridUser_Filter_ddFGroup") & "") <> "" Then _
                If Session("gridUser_Filter_ddFGroup") <> Guid.Empty.ToString Then _
                  ddFGroup.SelectedValue = Session("gridUser_Filter_ddFGroup")

            If (Session("gridUser_Filter_chkFilter") & "") <> "" Then _
                 chkFilter.Checked = Session("gridUser_Filter_chkFilter")

            ' The group table must be in ViewState before fp_Refresh binds the grid, because
            ' gridUser_ItemDataBound binds each row's group dropdown from it.
            fp_fillGroupDropDown()

            ' The default sort order is stored once; bindGridUser reads it on every refresh,
            ' including on postbacks.
            Me.ViewState("OrderBy") = "clc_user_name ASC"

            fp_Refresh()

            fp_CheckForDefaultGroup()

            'to disable the Dashboards in AcessPreference
            If Session("AccessPreferences") = False Then
                btnGoToContact.Visible = False
                btnNew.Visible = False
                divDashFilterUsers.Visible = False
            End If

        Else
            ' A client-side postback whose posted event source equals "ApplyFilter" reruns the
            ' same refresh as toggling the filter checkbox.
            If Request.Form(postEventSourceID) = "ApplyFilter" Then
                chkFilter_CheckedChanged(Nothing, Nothing)
            End If
        End If

        bFirstLoad = False

    End Sub

#Region "fill group dropdown"

    ''' <summary>
    ''' Loads every security group, stores the table in ViewState and puts a blank row first, so the
    ''' filter list begins with an empty choice. Because the row is added to the table held in
    ''' ViewState, the per-row ddGroup lists bound later in the same request also begin with it.
    ''' </summary>
    Protected Sub fp_fillGroupDropDown()

        Dim ssql As String
        Dim GroupDataTable As DataTable
        Dim newRow As DataRow
        ssql = "SELECT [security_group_id], [name] FROM security_group;"

        Me.ViewState("GroupDataTable") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ssql)
        GroupDataTable = Me.ViewState("GroupDataTable")
        newRow = GroupDataTable.NewRow()
        newRow(0) = Guid.Empty
        newRow(1) = ""
        GroupDataTable.Rows.InsertAt(newRow, 0)

        ddFGroup.DataTextField = "name"
        ddFGroup.DataValueField = "security_group_id"
        ddFGroup.DataSource = Me.ViewState("GroupDataTable")
        ddFGroup.DataBind()


    End Sub
#End Region

#Region "Expire"
    ''' <summary>
    ''' Default Group Check
    ''' </summary>
    ''' <remarks></remarks>
    Sub fp_CheckForDefaultGroup()

        Dim ls_CheckSql As String

        ' Counts the groups flagged as default; the scalar comes back as a string.
        ls_CheckSql = "SELECT COUNT(*) FROM [security_group] WHERE [is_default] <> 0;"
        ls_CheckSql = mdlData.gf_ExecuteQueryScalar(ls_CheckSql, HttpContext.Current.Session("cnGlobal"))

        ' hdnSecChk is True only when no default group exists (empty or "0"); a count of 2, for
        ' example, sets it to False.
        If ls_CheckSql = "" Or ls_CheckSql = "0" Then
            hdnSecChk.Value = True
        Else
            hdnSecChk.Value = False
        End If


    End Sub
#End Region

    ''' <summary>
    ''' Returns the Boolean value of the argument, with False for DBNull and for any value CBool
    ''' cannot convert. For example, 1 gives True and "abc" gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try

            If IsDBNull(objParam) Then
                Return False
            Else
                Return CBool(objParam)
            End If


        Catch ex As Exception
            Return False
        End Try
    End Function
#Region "bindGrid"

    Protected Sub bindGridUser()

        ' Passes every filter control, the first-load flag and the stored sort order to the shared
        ' binding routine; ViewState("OrderBy") must already be set, which the first load ensures.
        pref_User_functions.bindGridUser(gridUser, chkFilter, txtStart, txtContains, ddOrAnd, chkActive, chkOnLeave, chkTerminated, ddFGroup, bFirstLoad, Me.ViewState("OrderBy").ToString)

    End Sub

#End Region

#Region "GridUser Events"

    Private Sub gridUser_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridUser.DeleteCommand

        ' The grid is rebound only when the shared delete routine returns 1.
        If pref_User_functions.gridUser_DeleteCommand(e) = 1 Then
            fp_Refresh()
        End If


    End Sub

    Private Sub gridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridUser.ItemDataBound
        Dim ls_ToolTip As String
        Dim loTableCell As TableCell

        '--Start Add Tooltip to the Grid 
        For i As Integer = 0 To gridUser.Columns.Count - 1
            ls_ToolTip = "Sort by " & gridUser.Columns(i).HeaderText

            loTableCell = e.Item.Cells(i)
            loTableCell.ToolTip = ls_ToolTip
        Next


        'Group
        If e.Item.ItemType = ListItemType.Item Or _
          e.Item.ItemType = ListItemType.AlternatingItem Or _
          e.Item.ItemType = ListItemType.SelectedItem Then

            ' Data rows bind their group dropdown in the third cell to the shared group table,
            ' then select the group id carried as text in the second cell.
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataTextField = "name"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataValueField = "security_group_id"
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataSource = Me.ViewState("GroupDataTable")
            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).DataBind()

            CType(e.Item.Cells(2).FindControl("ddGroup"), DropDownList).SelectedValue = e.Item.Cells(1).Text

        End If

    End Sub


    Private Sub gridUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUser.SelectedIndexChanged

        ' The selected index and user id are kept in Session, and the user id also in ViewState,
        ' before the dashboard controls are filled for that user.
        Session("gridUser_SelectedIndex") = gridUser.SelectedIndex

        Session("gridUser_SelectedUserID") = gridUser.SelectedItem.Cells(0).Text
        fp_FillControls(gridUser.SelectedItem.Cells(0).Text)
        Me.ViewState("user_id") = gridUser.SelectedItem.Cells(0).Text

    End Sub

    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click

        Dim ls_ErrMsg As String
        ' hdnUserDetails holds four caret-separated fields (Chr(94)); for "a^b^c^d", InsertUser
        ' receives a, b, c and d in that order, but only after validation returns an empty
        ' message.
        ls_ErrMsg = pref_User_functions.gf_ValidateUser(hdnUserDetails.Value)
        If ls_ErrMsg = "" Then

            pref_User_functions.InsertUser(hdnUserDetails.Value.Split(Chr(94))(0), hdnUserDetails.Value.Split(Chr(94))(1),
                       hdnUserDetails.Value.Split(Chr(94))(2), hdnUserDetails.Value.Split(Chr(94))(3))

            fp_Refresh()
        Else
            Alert.Show(ls_ErrMsg)
        End If

    End Sub
#End Region

    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged

        fp_Refresh()

    End Sub

    ''' <summary>
    ''' Rebinds the user grid and, when it has rows, fills the dashboard from the grid's selected
    ''' row after gp_gridUserRefresh; an empty grid leaves the dashboard controls unchanged.
    ''' </summary>
    Protected Sub fp_Refresh()
        bindGridUser()

        If gridUser.Items.Count > 0 Then

            Call gp_gridUserRefresh(gridUser)
            fp_FillControls(gridUser.SelectedItem.Cells(0).Text)

        End If

    End Sub

    Private Sub UsersDashBoards_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' With a row selected, the contact button is wired to send the parent window to the
        ' contact edit page using the id in the tenth cell; "return false" stops the button from
        ' posting back.
        If Me.gridUser.SelectedIndex <> -1 Then
            If Me.gridUser.Items.Count = 0 Then Exit Sub

            Me.btnGoToContact.Attributes.Add("onclick", "javascript: parent.window.location = '../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & Me.gridUser.SelectedItem.Cells(9).Text & "'; return false;")
        End If

    End Sub

#Region "Grid Dashboard"

    ''' <summary>
    ''' Fills the dashboard for one user: home list, saved default home, name label and the two
    ''' membership grids. pID drives only the two home queries; the two grids read the user id from
    ''' the grid's selected row.
    ''' </summary>
    Protected Sub fp_FillControls(ByVal pID As String)
        ' ddHomeDefault
        Dim ssql As String
        Dim oDataTable As DataTable

        ' Lists the user's homes for the current client, and system homes are shown with a leading
        ' '*'.
        ssql = "SELECT DISTINCT(h.home_id) AS home_id, (CASE WHEN flag_system = 1 THEN '*' + h.home_name ELSE h.home_name END) AS home_name " & _
               "FROM home h " & _
               "WHERE h.ol_client_id = " & Session("gs_ol_client") & _
               " AND h.user_id = '" & pID.Replace("'", "''") & "';"

        oDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ssql)

        With Me.ddHomeDefault
            .DataTextField = "home_name"
            .DataValueField = "home_id"
            .DataSource = oDataTable
            .DataBind()
        End With


        Dim ds As String
        ' Preselects the user's saved home screen when one exists; any error, such as a value
        ' missing from the list, is ignored and the list keeps its default selection.
        Try
            ssql = "SELECT home_screen_id FROM user_table WHERE user_id ='" & pID.Replace("'", "''") & "';"
            ds = mdlData.gf_ExecuteQueryScalar(ssql, HttpContext.Current.Session("cnGlobal"))
            If ds <> "" Then
                ddHomeDefault.SelectedValue = ds
            End If
        Catch ex As Exception
            'do nothing
        End Try

        Me.lblUserName.Text = Me.gridUser.SelectedItem.Cells(4).Text
        Me.btnGoToContact.ToolTip = "Go to the contact record of " & Me.lblUserName.Text

        fp_bindChartCategoryGrid()
        fp_bindHomePortalsGrid()
    End Sub
    ''' <summary>
    ''' Binds every chart category with flag_active set to 1 when the selected user is linked to it.
    ''' The LEFT JOIN filters the link table to this user first, and the WHERE keeps linked rows and
    ''' unlinked (NULL) rows. System names get a '*' unless they already start with one, so "Sales"
    ''' becomes "*Sales" and "*Sales" stays as it is.
    ''' </summary>
    Private Sub fp_bindChartCategoryGrid()
        Dim ssql As String
        Dim oDataTable As DataTable

        ssql = " Select [chart_categories].[chart_category_id]"
        ssql = ssql & ",(CASE WHEN flag_system = 1 and LEFT(name,1) <> '*' THEN '*' + name ELSE name END) as name"
        ssql = ssql & ",[sort_order]"
        ssql = ssql & ",[shuffle]"
        ssql = ssql & ",[chart_categories].[ol_client_id]"
        ssql = ssql & ",[flag_system]"
        ssql = ssql & ",(CASE WHEN user_id IS NULL THEN 0 ELSE 1 END) as flag_active"
        ssql = ssql & " FROM [chart_categories] "
        ssql = ssql & " LEFT JOIN (SELECT chart_category_id, user_id FROM [user_chart_categories] WHERE [user_id]='" & Me.gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "') AS user_chart_categories " & _
                      " ON [chart_categories].[chart_category_id] = [user_chart_categories].[chart_category_id]"
        ssql = ssql & " WHERE [user_id]='" & Me.gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "' or [user_id] IS NULL"

        oDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ssql)

        Me.gridChartCategory.DataSource = oDataTable
        Me.gridChartCategory.DataBind()
    End Sub
    ''' <summary>
    ''' Same pattern as the chart categories for home portal items: all items, with flag_active
    ''' marking those linked to the selected user, and no name prefixing.
    ''' </summary>
    Private Sub fp_bindHomePortalsGrid()
        Dim ssql As String
        Dim oDataTable As DataTable

        ssql = " Select [home_master_items].[home_master_item_id]"
        ssql = ssql & ",[sort_order]"
        ssql = ssql & ",[shuffle]"
        ssql = ssql & ",[item_type]"
        ssql = ssql & ",[description]"
        ssql = ssql & ",(CASE WHEN user_id IS NULL THEN 0 ELSE 1 END) as flag_active"
        ssql = ssql & " FROM [home_master_items] "
        ssql = ssql & " LEFT JOIN (SELECT home_master_item_id, user_id FROM [user_home_master_items] WHERE [user_id]='" & Me.gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "') AS user_home_master_items " & _
                      " ON [home_master_items].[home_master_item_id] = [user_home_master_items].[home_master_item_id]"
        ssql = ssql & " WHERE [user_id]='" & Me.gridUser.SelectedItem.Cells(0).Text.Replace("'", "''") & "' or [user_id] IS NULL"

        oDataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ssql)

        Me.gridHomePortals.DataSource = oDataTable
        Me.gridHomePortals.DataBind()
    End Sub

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDefault.Click
        ' Opens the default-home setup page for the selected user in a named pop-up window;
        ' nothing happens when no row is selected.
        If Me.gridUser.SelectedIndex <> -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(UsersDashboards), "MyWin", "<script language=Javascript>var Nwnd=window.open('UsersDashBoardsDefault.aspx?UserID=" & _
                                                        Me.gridUser.SelectedItem.Cells(0).Text & "','Setup_Selected_Users_Home_Screens" & _
                                                        "','status=0," & _
                                                        "top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();</script>")

        End If
    End Sub

    Private Sub gridChartCategory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridChartCategory.DeleteCommand
        Dim oChartCategories As New chart_categories
        ' The first cell must hold a Guid; System.Guid.Parse throws a FormatException otherwise.
        oChartCategories.Delete_chart_categories(System.Guid.Parse(e.Item.Cells(0).Text))
        Call fp_bindChartCategoryGrid()
    End Sub

    Private Sub gridChartCategory_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridChartCategory.ItemCommand
        ' The footer "Insert" command creates a category with a new id, sort order 0 and the
        ' current client; no user link is created here.
        If e.CommandName = "Insert" Then
            Dim oChartCategories As New chart_categories
            oChartCategories.chart_category_id = Guid.NewGuid
            oChartCategories.name = CType(e.Item.FindControl("txtFooterChartCategory"), TextBox).Text
            oChartCategories.sort_order = 0
            oChartCategories.ol_client_id = Session("gs_ol_client")
            oChartCategories.Insert_chart_categories()
            fp_bindChartCategoryGrid()
        End If
    End Sub

    Private Sub gridChartCategory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridChartCategory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem Then

            ' Rows whose second cell reads "1" get a read-only name box and no delete button.
            If (e.Item.Cells(1).Text & "") = "1" Then
                CType(e.Item.Cells(2).FindControl("txtChartCategory"), TextBox).ReadOnly = True
                CType(e.Item.Cells(2).FindControl("lnkChartCategoryDelete"), ImageButton).Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves the edited name, then adds or removes the selected user's link to the category
    ''' according to the row's checkbox. The delete call receives only the category id.
    ''' </summary>
    Private Sub gridChartCategory_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridChartCategory.UpdateCommand
        Dim oChartCategories As New chart_categories
        oChartCategories.name = CType(e.Item.FindControl("txtChartCategory"), TextBox).Text()
        oChartCategories.Update_chart_categories(System.Guid.Parse(e.Item.Cells(0).Text))

        Dim oUserChartCategories As New user_chart_categories
        If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = True Then
            oUserChartCategories.user_chart_categorie_id = System.Guid.NewGuid
            oUserChartCategories.ol_client_id = Session("gs_ol_client")
            oUserChartCategories.user_id = System.Guid.Parse(Me.gridUser.SelectedItem.Cells(0).Text)
            oUserChartCategories.chart_category_id = System.Guid.Parse(e.Item.Cells(0).Text)
            oUserChartCategories.Insert_user_chart_categories()
        Else
            oUserChartCategories.Delete_user_chart_categories_by_chart_category_id(System.Guid.Parse(e.Item.Cells(0).Text))
        End If

        Call fp_bindChartCategoryGrid()
    End Sub

    ''' <summary>
    ''' Handles both save buttons; home_screen_id is assigned only when the list has a selection,
    ''' then the user record is updated and a confirmation script is queued.
    ''' </summary>
    Protected Sub cmdSaveHomeDefault_Click1(sender As Object, e As EventArgs) Handles cmdSaveHomeDefault.Click, cmdSaveHomeDefault1.Click
        Dim oUsers As New users
        If ddHomeDefault.SelectedValue <> "" Then
            oUsers.home_screen_id = System.Guid.Parse(ddHomeDefault.SelectedValue)
        End If

        oUsers.Update_users(System.Guid.Parse(Me.gridUser.SelectedItem.Cells(0).Text))

        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    ''' <summary>
    ''' Follows the same checkbox rule as the chart category update, for the selected user's link to
    ''' a home portal item, then rebinds the grid.
    ''' </summary>
    Private Sub gridHomePortals_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridHomePortals.UpdateCommand
        Dim oUserHomeMasterItem As New user_home_master_item
        If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = True Then
            oUserHomeMasterItem.user_home_master_item_id = System.Guid.NewGuid
            oUserHomeMasterItem.ol_client_id = Session("gs_ol_client")
            oUserHomeMasterItem.user_id = System.Guid.Parse(Me.gridUser.SelectedItem.Cells(0).Text)
            oUserHomeMasterItem.home_master_item_id = System.Guid.Parse(e.Item.Cells(0).Text)
            oUserHomeMasterItem.Insert_user_home_master_items()
        Else
            oUserHomeMasterItem.Delete_user_home_master_items_by_home_master_item_id(System.Guid.Parse(e.Item.Cells(0).Text))
        End If

        Call fp_bindHomePortalsGrid()
    End Sub
#End Region

End Class
