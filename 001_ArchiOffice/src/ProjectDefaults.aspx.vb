' Shows and saves a client's project defaults: the preference fields and one editable list of
' values chosen in ddList, shown in gridDefault. Page_Load checks the session. On first load it
' sets the default sort, fills the grid and loads the preference fields. The grid is refilled
' after any change of list, page, sort, delete, add or save. The sort order is kept in ViewState
' and appended to the grid's query in bindGrid. Changed grid rows are found through a hidden flag
' that the browser sets, and cmdSave_Click writes back only those rows.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class ProjectDefaults
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the id of a newly added row, which gridDefault_ItemDataBound replaces with that row's
    ''' item index. It starts empty on each request.
    ''' </summary>
    Private lsAddedRecord As String

#Region "Control Events"

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        'Security: check if page has not been viewed by calling function before
        If Session("ID") <> Session.SessionID Then
            'Security Error: Display error message and end response
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            'Send empty response
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        'Set hidden field for client size product flavor access
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Page 1st load event
        If Not IsPostBack Then
            ' bindGrid appends this value after ORDER BY, so it must be set before the first bind.
            ViewState("orderby") = "description ASC"
            bindGrid()
            fp_fillControls()
        End If

        If Not IsPostBack Then
            ' Records the page view once, on the first load only.
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Defaults:ProjectDefaults", "")
        End If
    End Sub
    ''' <summary>
    ''' Only four list names change the grid's second header. Any other list keeps the header that
    ''' is already showing before the grid is refilled.
    ''' </summary>
    Private Sub ddList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddList.SelectedIndexChanged
        If ddList.SelectedItem.Text = "Drawing Status" Then
            gridDefault.Columns(1).HeaderText = "Status"
        End If

        If ddList.SelectedItem.Text = "Note Types" Then
            gridDefault.Columns(1).HeaderText = "Type"
        End If

        If ddList.SelectedItem.Text = "Project Types" Then
            gridDefault.Columns(1).HeaderText = "Type"
        End If

        If ddList.SelectedItem.Text = "Departments" Then
            gridDefault.Columns(1).HeaderText = "Department"
        End If

        bindGrid()
    End Sub
    Private Sub gridDefault_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDefault.PageIndexChanged
        gridDefault.CurrentPageIndex = e.NewPageIndex
        bindGrid()
    End Sub
    Private Sub gridDefault_SortCommand(source As Object, e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDefault.SortCommand
        'The the pages display and sorts the data
        fp_Sort(e)
    End Sub
    ''' <summary>
    ''' The grid's first cell holds the row's vl_values_id. Only Drawing Status and Note Types are
    ''' checked for use. For other lists sCount stays Nothing, which compares equal to "", so it
    ''' becomes "0" and the delete goes ahead.
    ''' </summary>
    Private Sub gridDefault_DeleteCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDefault.DeleteCommand
        Dim dao As New value_lists_values()
        Dim sCount As String
        Dim itemId As Guid = Guid.Parse(e.Item.Cells(0).Text)
        If ddList.SelectedItem.Text = "Drawing Status" Then
            sCount = "SELECT COUNT(status_id) FROM drawing WHERE status_id='" & itemId.ToString() & "';"
            sCount = mdlData.gf_ExecuteQueryScalar(sCount, HttpContext.Current.Session("cnGlobal"))
        End If

        If ddList.SelectedItem.Text = "Note Types" Then
            sCount = "SELECT COUNT(pref_note_type_id) FROM note WHERE pref_note_type_id='" & itemId.ToString() & "';"
            sCount = mdlData.gf_ExecuteQueryScalar(sCount, HttpContext.Current.Session("cnGlobal"))
        End If

        If sCount = "" Then sCount = "0"

        ' For example, if three drawings use this status, the count is 3 and the row is kept with
        ' an alert.
        If CInt(sCount) > 0 Then
            Alert.Show("Selected item is being used in project logs cannot be deleted!")
            Exit Sub
        End If

        dao.Delete_value_lists_values(itemId)
        bindGrid()

    End Sub
    ''' <summary>
    ''' Saving first keeps edits already typed in the grid, because the rebind below redraws the
    ''' grid from the database.
    ''' </summary>
    Private Sub btnAddRecord_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnAddRecord.Click

        'Save 1st
        lnkSave_Click(lnkSave, New System.EventArgs, True)

        'Add new record with default values
        Dim dao As New value_lists_values()
        dao.vl_values_id = Guid.NewGuid()
        dao.sort_order = 0
        dao.description = ""
        dao.ol_client_id = Session("gs_ol_client")
        dao.vl_id = CInt(ddList.SelectedItem.Value)
        dao.Insert_value_lists_values()

        'Track added record for later scroll position and focus set in ItemDataBound event
        lsAddedRecord = dao.vl_values_id.ToString

        'Refresh
        bindGrid()


        If gridDefault.Items.Count > 0 Then
            ' During bindGrid, ItemDataBound replaces the new id with the row's item index when
            ' that row is on the current page. If the row is not found, the value is still a Guid,
            ' which is not numeric, so row 0 is selected.
            gridDefault.SelectedIndex = CInt(If(IsNumeric(lsAddedRecord), lsAddedRecord, 0))

            'Set focus on added item
            gridDefault.SelectedItem.FindControl("txtDescription").Focus()
        End If

        ' Clears the field so that later binds in this request do not match the row again.
        lsAddedRecord = ""
    End Sub
    Private Sub gridDefault_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDefault.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
        e.Item.ItemType = ListItemType.AlternatingItem Or _
        e.Item.ItemType = ListItemType.SelectedItem Then
            'Attach onchange event needed for tracking changed rows on save 
            CType(e.Item.FindControl("txtDescription"), TextBox).Attributes.Add("onchange", "fpSetRowChangedState(this)")

            ' Compares the new record's id with the first cell. On a match, the field takes the
            ' row's index, which btnAddRecord_Click then uses to select the row.
            If lsAddedRecord & "" <> "" AndAlso lsAddedRecord = e.Item.Cells(0).Text Then
                lsAddedRecord = e.Item.ItemIndex()
            End If
        End If
    End Sub
    Private Sub ProjectDefaults_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
    End Sub
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        Dim prefDao As New preferences()

        prefDao.project_number = txtProjectNumber.Text
        prefDao.default_area_unit_of_measure = txtDefaultUnit.Text
        If txtDepartment.Text.Trim = "" Then txtDepartment.Text = "Department"
        prefDao.department = txtDepartment.Text
        ' CInt(True) is -1 in VB, so a checked box stores 1 and an unchecked box stores 0.
        prefDao.use_contact_address = CInt(chkUseContactsAddress.Checked) * -1

        'Check If record Exists ol_client_id
        Dim sSQL As String = "SELECT pref_id FROM preferences WHERE ol_client_id = '" & Session("gs_ol_client") & "';"
        ' The query returns the client's pref_id, or an empty string when there is none. An empty
        ' result inserts a new preferences row; otherwise that id is updated.
        sSQL = mdlData.gf_ExecuteQueryScalar(sSQL, HttpContext.Current.Session("cnGlobal"))
        If sSQL = "" Then
            prefDao.ol_client_id = CInt(Session("gs_ol_client"))
            prefDao.pref_id = Guid.NewGuid()
            prefDao.Insert_preferences()

        Else
            prefDao.Update_preferences(Guid.Parse(sSQL))
        End If


        Dim vlDao As New value_lists_values()
        Dim w As Integer

        ' Only rows whose hidden flag reads "RowChanged" are written. The flag is set in the
        ' browser by the onchange handler added in gridDefault_ItemDataBound. The one vlDao is
        ' reused for each row, with only its description set.
        For w = 0 To gridDefault.Items.Count - 1
            ' find child control hdnRowChanged
            If Not (CType(gridDefault.Items(w).FindControl("hdnRowChanged"),  _
                    HiddenField).Value & "" = "RowChanged") Then
                Continue For 'saves time the evaluation 
            End If

            'Clear checker flag
            CType(gridDefault.Items(w).FindControl("hdnRowChanged"), HiddenField).Value = ""

            'Update record
            vlDao.description = CType(gridDefault.Items(w).FindControl("txtDescription"), TextBox).Text
            vlDao.Update_value_lists_values(Guid.Parse(gridDefault.Items(w).Cells(0).Text))
        Next
    End Sub
    ''' <summary>
    ''' When btnAddRecord_Click calls this with pFromCode True, the rebind and the success message
    ''' are skipped, because that caller rebinds the grid itself.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As EventArgs, Optional pFromCode As Boolean = False) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)

        If Not pFromCode Then
            bindGrid()
            ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), _
            "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        End If
    End Sub
#End Region

#Region "Grid Events"
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        'Set the direction
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            'The user has clicked on the same column twice in a row so we sort the column 
            'in the opposite direction
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = e.SortExpression.ToString & " " & "DESC"
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = e.SortExpression.ToString & " " & "ASC"
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            'If the user has just clicked on another column then rather than pick up the sort order
            'from the view state we set the sort order to the default

            ViewState("orderby") = e.SortExpression.ToString & " " & "ASC"
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"

        End If

        bindGrid()

    End Sub
#End Region

#Region "Custom Functions"
    Protected Sub fp_fillControls()
        'Purpose: Fill Control with server data
        Dim dt As DataTable


        ' Reads the first preferences row for the client. If no row is found, the controls keep
        ' their current values.
        Dim lsSQL As String = "Select project_number, default_area_unit_of_measure, use_contact_address, department FROM preferences WHERE ol_client_id = " & Session("gs_ol_client") & ";"
        dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

            txtProjectNumber.Text = dt.Rows(0)("project_number")
            txtDefaultUnit.Text = dt.Rows(0)("default_area_unit_of_measure")
            txtDepartment.Text = dt.Rows(0)("department")
            chkUseContactsAddress.Checked = dt.Rows(0)("use_contact_address")

        End If


    End Sub
    Protected Sub bindGrid()
        Dim lsSQL As String
        ' The list's vl_id comes from the selected value of ddList, so the dropdown must have a
        ' selected item before binding.
        Dim vlId As Integer = CInt(ddList.SelectedItem.Value)
        lsSQL = "Select [vl_values_id], [description] FROM [value_lists_values] WHERE vl_id= " & vlId.ToString() & " ORDER BY " & ViewState("orderby") & ";"


        'Get total number of records from database
        Dim ls_item_countSQL As String = "SELECT COUNT(*) FROM [value_lists_values] WHERE vl_id= " & vlId.ToString() & ";"
        Dim lsTotalRecs As String = ""
        ' Appending "" turns a Nothing result into an empty string. Empty or "0" both give a
        ' virtual count of 0.
        lsTotalRecs = mdlData.gf_ExecuteQueryScalar(ls_item_countSQL, HttpContext.Current.Session("cnGlobal")) & ""
        If lsTotalRecs <> "" And lsTotalRecs <> "0" Then
            gridDefault.VirtualItemCount = CInt(lsTotalRecs)
        Else
            gridDefault.VirtualItemCount = 0
        End If


        ' The grid's source is the id and description of each value in the selected list, in
        ' ViewState("orderby") order. Binding it raises gridDefault_ItemDataBound for each row.
        gridDefault.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), lsSQL)
        gridDefault.DataBind()

    End Sub
#End Region

End Class
