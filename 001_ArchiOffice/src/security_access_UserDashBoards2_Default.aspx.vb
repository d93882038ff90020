Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UsersDashBoardsDefault
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        
        Dim strSQL As String

        ' Every request first checks that the session value "ID" equals the current session id. On
        ' a mismatch the time-out message is written and Response.End stops the page, so nothing
        ' below runs for that request.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' These hidden fields are registered on every request, postbacks included, so client
        ' script can always read them.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The query string is read only on the first load. After that, every method gets the user
        ' through ViewState("user_id"), so postbacks keep working on the same user.
        If Not Me.IsPostBack Then
            Dim gUserID As Guid
            ' The value is stored only when it parses as a Guid, which also lets later
            ' Guid.Parse(ViewState("user_id")) calls succeed.
            If Guid.TryParse(Request.QueryString("UserID"), gUserID) Then
                ViewState("user_id") = Request.QueryString("UserID")
            End If
            'Fill User Name 
            strSQL = "SELECT clc_user_name FROM user_table WHERE user_id ='" & fp_SqlText(ViewState("user_id")) & "';"
            ' strSQL is reused here to hold the scalar result, the user's name, rather than a
            ' query.
            strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            lblUserName.Text = strSQL

            ' The grid must be bound before fp_Refresh, because fp_Refresh decides what to show
            ' from gridExisting.Items.
            fp_fillDefaultDropDownNExistingGrid()
            fp_Refresh()
        End If


    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil. A Nothing value is turned into a string by Convert.ToString before
    ''' the replace.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal pValue As Object) As String
        Return Convert.ToString(pValue).Replace("'", "''")
    End Function

    Private Sub fp_Refresh()

        ' The layout dropdown is filled before the grid selection handler runs, because that
        ' handler sets ddLayoutUsed.SelectedValue and needs the layout items to already be bound.
        If gridExisting.Items.Count > 0 Then    'If there is a dashboard, assumed that there is only one per user
            gridExisting.SelectedIndex = 0
            ' The grid's cells follow the columns this code reads: cell 0 is home_id, cell 2 is
            ' home_name, cell 3 is home_desc and cell 4 is home_master_id.
            fp_fillLayOutUsedDD(gridExisting.SelectedItem.Cells(4).Text)            'Layout used is 4th Col 
            gridExisting_SelectedIndexChanged(Nothing, Nothing)
            ' Passing False recomputes the allowed-element count and rebinds gridElements without
            ' writing anything to home_elements or home.
            ddLayoutUsed_SelectedIndexChanged(Nothing, Nothing, False)      'False because the UserChanged
        Else
            ' With no dashboard for this user, the edit fields and the element grid are cleared so
            ' nothing from an earlier selection stays on screen.
            txtName.Text = ""
            txtDesc.Text = ""
            gridElements.DataSource = Nothing
            gridElements.DataBind()

        End If

    End Sub
    'Fill all the home screens as user access 
    Protected Sub fp_fillDefaultDropDownNExistingGrid(Optional ByVal pGridOnly As Boolean = False)
        Dim strSQL As String
        Dim dt As DataTable
        Dim strUser_home_screen_id As String

        ' Loads every home row belonging to the user. One DataTable feeds both the
        ' existing-dashboards grid and the default-home dropdown.
        strSQL = "Select [home_id],[home_name],[home_desc],[home_master_id] FROM [home] WHERE user_id='" & fp_SqlText(ViewState("user_id")) & "';"
        ddHomeDefault.DataTextField = "home_name"
        ddHomeDefault.DataValueField = "home_id"

        dt = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        gridExisting.DataSource = dt
        gridExisting.DataBind()

        ' With pGridOnly True, only the grid is rebound, and the dropdown keeps its current items
        ' and selection.
        If pGridOnly Then Exit Sub
        ddHomeDefault.DataSource = dt
        ddHomeDefault.DataBind()
        ' Setting SelectedValue to a value that is not among the dropdown items throws. The empty
        ' Catch lets the page continue with the dropdown's default selection in that case.
        Try

            strSQL = "SELECT home_screen_id FROM user_table WHERE user_id ='" & fp_SqlText(ViewState("user_id")) & "';"
            strUser_home_screen_id = mdlData.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            'Now selected the Value 
            If strUser_home_screen_id <> "" Then
                ddHomeDefault.SelectedValue = strUser_home_screen_id
            End If
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub
    'Fill Which Elements on the Dashboard 
    Protected Sub fp_fillLayOutUsedDD(pID As String)

        ' Binds the layout dropdown and selects pID in it. It then builds the list of choosable
        ' elements and caches that list in ViewState, where gridElements_ItemDataBound binds it
        ' into each row's dropdown.
        Dim strSQL As String
        Dim dtLayout As DataTable
        Dim dr As DataRow
        strSQL = "Select description, home_master_id  FROM [home_master] ORDER BY description ASC "
        ddLayoutUsed.DataTextField = "description"
        ddLayoutUsed.DataValueField = "home_master_id"

        ddLayoutUsed.DataSource = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        ddLayoutUsed.DataBind()
        ddLayoutUsed.SelectedValue = pID
        'Pick the Selected value

        strSQL = " SELECT C.chart_name + ' [' + [chart_type] + ']' AS Chart_Name, C.chart_id AS ID FROM  "
        ' The first half of the UNION picks charts owned by the user whose category is among the
        ' user's chart categories for the current ol_client. Each display name gets its type
        ' appended in brackets, so a chart Sales of type Bar shows as "Sales [Bar]".
        strSQL += "chart C INNER JOIN chart_categories cc "
        strSQL += "ON C.chart_category = cc.name "
        strSQL += "WHERE 	CC.chart_category_id IN ( "
        strSQL += "SELECT ucc.chart_category_id FROM "
        strSQL += "user_chart_categories ucc "
        strSQL += " WHERE ucc.ol_client_id = '" & fp_SqlText(Session("gs_ol_client")) & "' AND ucc.user_id = '" & fp_SqlText(ViewState("user_id")) & "' ) AND C.user_id = '" & fp_SqlText(ViewState("user_id")) & "'"

        ' The second half adds the home_master_items assigned to the user for the same ol_client.
        ' Both halves return the same two columns, Chart_Name and ID, which the row dropdowns bind
        ' to.
        strSQL += "Union "
        strSQL += "SELECT HMI.description + ' [' + [item_type] + ']' AS Chart_Name, HMI.home_master_item_id AS ID "
        strSQL += "FROM home_master_items HMI "
        strSQL += "WHERE HMI.home_master_item_id IN "
        strSQL += "( SELECT hm.home_master_item_id FROM user_home_master_items hm "
        strSQL += "WHERE hm.ol_client_id = '" & fp_SqlText(Session("gs_ol_client")) & "' AND hm.user_id = '" & fp_SqlText(ViewState("user_id")) & "' ) "
        ' ORDER BY 1 sorts the combined result by display name across both halves of the UNION.
        strSQL += "ORDER BY 1 ASC "

        dtLayout = gf_GetDataTable2(Session("cnGlobal"), strSQL)

        ' A blank row is inserted at index 0, so it is listed first in every row dropdown, ahead
        ' of the sorted names.
        dr = dtLayout.NewRow()

        dr(0) = ""
        dr(1) = Guid.Empty

        ' add it to the table
        dtLayout.Rows.InsertAt(dr, 0)

        'Save it in Viewstate
        ViewState("ddSelectedElement_dt") = dtLayout
    End Sub
    'Bind the Possible Elements  on the Dashboard 
    Protected Sub bindGridElements()

        Dim strSQL As String
        ' Both a layout and a dashboard must be selected, because the query needs the home id and
        ' the master item id.
        If ddLayoutUsed.SelectedItem Is Nothing OrElse gridExisting.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' Only elements whose master_item_id matches the selected layout are listed. Elements
        ' reset by ddLayoutUsed_SelectedIndexChanged therefore drop out of this grid.
        strSQL = "SELECT * FROM home_elements WHERE [home_id] = '" & fp_SqlText(gridExisting.SelectedItem.Cells(0).Text) & "' AND master_item_id ='" & fp_SqlText(ddLayoutUsed.SelectedItem.Value) & "';"
        gridElements.DataSource = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        gridElements.DataBind()

    End Sub

    ''' <summary>
    ''' Copies the selected row's name, description and layout into the edit controls.
    ''' </summary>
    Private Sub gridExisting_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridExisting.SelectedIndexChanged
        'reinitialize the screen
        txtName.Text = gridExisting.SelectedItem.Cells(2).Text
        txtDesc.Text = gridExisting.SelectedItem.Cells(3).Text
        ddLayoutUsed.SelectedValue = gridExisting.SelectedItem.Cells(4).Text

        ' Passing False keeps this switch of selection from rewriting the dashboard's elements in
        ' the database.
        ddLayoutUsed_SelectedIndexChanged(Nothing, Nothing, False)      'False because the UserChanged
    End Sub

    Private Sub ddLayoutUsed_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, Optional pUserChanged As Boolean = True) Handles ddLayoutUsed.SelectedIndexChanged
        ' pUserChanged defaults to True, so the value is True when the dropdown raises the event.
        ' Code that only wants a display refresh passes False.
        Dim strsql As String
        'Display the number of possible Elements 
        strsql = "SELECT SUM([nr_windows]) FROM [home_master_tabs] WHERE [home_master_id] = '" & fp_SqlText(ddLayoutUsed.SelectedValue) & "'"
        ' The allowed element count is the sum of nr_windows over all tabs of the chosen layout.
        strsql = mdlData.gf_ExecuteQueryScalar(strsql, Session("cnGlobal"))
        txtallowedElements.Text = strsql
        ' When the sum comes back as empty text, the count falls back to "0", which keeps the CInt
        ' conversion below from failing.
        If txtallowedElements.Text = "" Then
            txtallowedElements.Text = "0"
        End If

        If pUserChanged AndAlso gridExisting.SelectedItem IsNot Nothing Then
            'Now we have to update the Dashboard that is changed to the new Dashboard
            Dim dt As DataTable
            Dim rw As Object
            Dim intNumberOfElementAllowed As Integer
            ' This reads every element of the selected dashboard, whatever its current
            ' master_item_id, so all of them are reassigned.
            strsql = "SELECT * FROM home_elements WHERE home_id = '" & fp_SqlText(gridExisting.SelectedItem.Cells(0).Text) & "'"
            dt = gf_GetDataTable2(Session("cnGlobal"), strsql)
            intNumberOfElementAllowed = CInt(txtallowedElements.Text)

            ' One instance is reused for every row. Each pass only changes the fields it assigns,
            ' and the others keep what earlier passes set on the object.
            Dim HomeElements As New home_elements

            ' The first rows, up to the allowed count, get the new layout's id, and the rest are
            ' cleared. Example: with 4 allowed and 6 elements, rows 1 to 4 run while the counter
            ' is 4, 3, 2 and 1, and rows 5 and 6 see 0 and -1. The query has no ORDER BY, so which
            ' elements keep a slot follows the order the rows come back in.
            For Each rw In dt.Rows
                If intNumberOfElementAllowed <= 0 Then
                    HomeElements.master_item_id = Guid.Empty
                    HomeElements.element_form_id = Guid.Empty.ToString
                    HomeElements.element_type = String.Empty
                Else
                    HomeElements.master_item_id = Guid.Parse(ddLayoutUsed.SelectedValue)
                End If
                intNumberOfElementAllowed -= 1
                HomeElements.Update_home_elements(rw("home_element_id"))
            Next
            'Change the Default Dashboard
            Dim home As New home
            ' The dashboard itself is also pointed at the new layout.
            home.home_master_id = Guid.Parse(ddLayoutUsed.SelectedValue)
            home.Update_home(Guid.Parse(gridExisting.SelectedItem.Cells(0).Text))

            ' Writing the new id into cell 4 lets later reads of the grid, such as the selection
            ' handler, see the new layout without rebinding the grid.
            gridExisting.SelectedItem.Cells(4).Text = ddLayoutUsed.SelectedValue
        End If

        bindGridElements()
    End Sub

    Private Sub gridElements_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridElements.ItemDataBound

        ' Only data rows carry the ddSelectedElement dropdown, so header and footer rows are
        ' skipped.
        If e.Item.ItemType = ListItemType.Item Or _
         e.Item.ItemType = ListItemType.AlternatingItem Or _
         e.Item.ItemType = ListItemType.SelectedItem Then

            ' Each row's dropdown is bound to the list cached by fp_fillLayOutUsedDD, so there is
            ' no per-row query.
            CType(e.Item.Cells(2).FindControl("ddSelectedElement"), DropDownList).DataTextField = "Chart_Name"
            CType(e.Item.Cells(2).FindControl("ddSelectedElement"), DropDownList).DataValueField = "ID"
            CType(e.Item.Cells(2).FindControl("ddSelectedElement"), DropDownList).DataSource = ViewState("ddSelectedElement_dt")
            CType(e.Item.Cells(2).FindControl("ddSelectedElement"), DropDownList).DataBind()


            ' The row's current element is then selected, using the text of cell 1 of the element
            ' row.
            CType(e.Item.Cells(2).FindControl("ddSelectedElement"), DropDownList).SelectedValue = e.Item.Cells(1).Text
        End If

    End Sub

    ''' <summary>
    ''' Saves the element chosen in the row's dropdown, together with the row's hidden element type,
    ''' to the home element whose id is in cell 0. The grid is then rebound.
    ''' </summary>
    Private Sub gridElements_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridElements.UpdateCommand
        'Update Home_elemnt
        Dim home_elements As New home_elements

        home_elements.element_form_id = CType(e.Item.FindControl("ddSelectedElement"), DropDownList).SelectedItem.Value
        home_elements.element_type = CType(e.Item.FindControl("hiddenElementType"), HiddenField).Value

        home_elements.Update_home_elements(Guid.Parse(e.Item.Cells(0).Text))

        bindGridElements()

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        'Save the Default HomeScreen 
        Dim ouser As New users

        ' Concatenating with "" turns a Nothing value into an empty string, so the save is skipped
        ' both when there is no selection and when the value is empty.
        If ddHomeDefault.SelectedValue & "" = "" Then
            Exit Sub
        End If
        ' The chosen dashboard is stored as the user's default home screen.
        ouser.home_screen_id = Guid.Parse(ddHomeDefault.SelectedValue)
        ouser.Update_users(Guid.Parse(ViewState("user_id")))

        ' Name, description and layout are saved only when a dashboard row is selected.
        If gridExisting.SelectedItem IsNot Nothing Then
            Dim ohome As New home
            ohome.home_name = txtName.Text
            ohome.home_desc = txtDesc.Text
            ohome.home_master_id = Guid.Parse(ddLayoutUsed.SelectedValue)
            ohome.Update_home(Guid.Parse(gridExisting.SelectedItem.Cells(0).Text))
        End If

        ' The grid and dropdown are reloaded so the new name and description are shown.
        fp_fillDefaultDropDownNExistingGrid()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The save runs with the image button's handler, and afterwards the client-side message is
        ' registered to show once the postback completes.
        cmdSave_Click(Nothing, Nothing)
        'Display the Success Message .
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        'Delete a home
        Dim home As New home
        If gridExisting.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' The home whose id is in cell 0 of the selected row is deleted.
        home.Delete_home(Guid.Parse(gridExisting.SelectedItem.Cells(0).Text))
        fp_fillDefaultDropDownNExistingGrid()
        ' fp_Refresh then selects the first remaining dashboard, or clears the edit controls if
        ' none is left.
        fp_Refresh()

    End Sub

    ''' <summary>
    ''' Creates a dashboard with placeholder name and description, based on the home_master row
    ''' described as '3x2 Grid'. Six home_elements rows are added to it.
    ''' </summary>
    Private Sub btnAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNew.Click

        'Add a new home
        Dim home As New home
        Dim home_elements As home_elements
        Dim strHome_master_id As String
        Dim strSQL As String

        'Always read default template that is being populated now . 
        strSQL = "SELECT home_master_id FROM home_master WHERE description = '3x2 Grid';"
        strHome_master_id = mdlData.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        'Create a new home in Home table pointing to home_master_id 

        home.home_id = Guid.NewGuid
        home.home_name = "Please input name"
        home.home_desc = "Please input description"
        home.user_id = Guid.Parse(ViewState("user_id"))
        home.ol_client_id = Session("gs_ol_client")
        ' If no such template is found, home_master_id is left unset here. The same applies to
        ' each element's master_item_id below.
        If strHome_master_id <> "" Then
            home.home_master_id = Guid.Parse(strHome_master_id)
        End If

        home.Insert_home()

        'Create a new home_elements poiting to home_master_id_items 

        home_elements = New home_elements
        ' The same home_elements instance is reused for all six inserts. Each insert gets a fresh
        ' home_element_id, so it writes a new row for the same home.
        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        home_elements.home_element_id = Guid.NewGuid
        home_elements.home_id = home.home_id

        If strHome_master_id <> "" Then
            home_elements.master_item_id = Guid.Parse(strHome_master_id)
        End If

        home_elements.Insert_home_elements()

        ' The grid is reloaded and fp_Refresh selects its first row, which is not necessarily the
        ' home just added.
        fp_fillDefaultDropDownNExistingGrid()
        fp_Refresh()


    End Sub

    Private Sub btnDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click

        'Duplicate a home
        Dim dtHome As DataTable
        Dim strSQL As String
        Dim rwHome As DataRow
        Dim rwHome_element As DataRow
        Dim dtHome_elements As DataTable
        Dim home As home
        Dim home_elements As home_elements

        ' Copies the selected dashboard and all its elements under new ids. Each copy keeps every
        ' non-null column value.
        If gridExisting.SelectedItem Is Nothing Then
            Exit Sub
        End If

        ' Limiting the query to the current user means nothing is copied unless the selected home
        ' belongs to that user.
        strSQL = "SELECT * FROM home WHERE user_id = '" & fp_SqlText(ViewState("user_id")) & "' AND home_id = '" & fp_SqlText(gridExisting.SelectedItem.Cells(0).Text) & "'"
        dtHome = gf_GetDataTable2(Session("cnGlobal"), strSQL)

        If dtHome.Rows.Count = 0 Then
            Exit Sub
        End If

        home = New home
        rwHome = dtHome.Rows(0)

        ' The copy gets a new id, while the user comes from ViewState. Columns that are DBNull are
        ' skipped, leaving those properties at their defaults.
        home.home_id = Guid.NewGuid
        If rwHome("home_name") IsNot DBNull.Value Then home.home_name = rwHome("home_name")
        If rwHome("home_desc") IsNot DBNull.Value Then home.home_desc = rwHome("home_desc")
        If rwHome("ol_client_id") IsNot DBNull.Value Then home.ol_client_id = rwHome("ol_client_id")
        home.user_id = Guid.Parse(ViewState("user_id"))
        If rwHome("flag_system") IsNot DBNull.Value Then home.flag_system = rwHome("flag_system")
        If rwHome("home_master_formname") IsNot DBNull.Value Then home.home_master_formname = rwHome("home_master_formname")
        If rwHome("home_master_id") IsNot DBNull.Value Then home.home_master_id = rwHome("home_master_id")
        If rwHome("home_divider_location") IsNot DBNull.Value Then home.home_divider_location = rwHome("home_divider_location")

        home.Insert_home()

        'Add the Home_elements 

        strSQL = "SELECT * FROM home_elements WHERE home_id = '" & fp_SqlText(gridExisting.SelectedItem.Cells(0).Text) & "'"
        ' The elements are read using the original home id, and each copy is linked to the new
        ' home below.
        dtHome_elements = gf_GetDataTable2(Session("cnGlobal"), strSQL)

        home_elements = New home_elements

        For Each rwHome_element In dtHome_elements.Rows
            ' A new instance per row keeps values from one element from carrying over into the
            ' next copy, which matters because null columns are skipped.
            home_elements = New home_elements

            home_elements.home_element_id = Guid.NewGuid
            If rwHome_element("element_name") IsNot DBNull.Value Then home_elements.element_name = rwHome_element("element_name")
            If rwHome_element("element_desc") IsNot DBNull.Value Then home_elements.element_desc = rwHome_element("element_desc")
            If rwHome_element("element_form_name") IsNot DBNull.Value Then home_elements.element_form_name = rwHome_element("element_form_name")
            If rwHome_element("element_type") IsNot DBNull.Value Then home_elements.element_type = rwHome_element("element_type")
            If rwHome_element("chart_id") IsNot DBNull.Value Then home_elements.chart_id = rwHome_element("chart_id")
            home_elements.home_id = home.home_id
            If rwHome_element("sort_order") IsNot DBNull.Value Then home_elements.sort_order = rwHome_element("sort_order")
            If rwHome_element("shuffle") IsNot DBNull.Value Then home_elements.shuffle = rwHome_element("shuffle")
            If rwHome_element("element_form_id") IsNot DBNull.Value Then home_elements.element_form_id = rwHome_element("element_form_id")
            If rwHome_element("master_item_id") IsNot DBNull.Value Then home_elements.master_item_id = rwHome_element("master_item_id")

            home_elements.Insert_home_elements()

        Next
        ' The grid is reloaded and fp_Refresh selects its first row, which is not necessarily the
        ' duplicate.
        fp_fillDefaultDropDownNExistingGrid()
        fp_Refresh()


    End Sub
End Class
