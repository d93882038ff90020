Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Class ProjectLogs
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows one project's four logs (notes, submittals, drawings and RFIs) in pageable, sortable,
    ''' filterable DataGrids, and lets the user add notes and drawings and delete rows. Every query
    ''' is scoped to Session("pid"). Single-character flags in the Session("ProjectSec") string
    ''' decide what the user may do: a "0" at a position restricts the matching action, both in the
    ''' SQL and in the client onclick script. Each fp_FillGrid* method appends a ViewState sort key
    ''' that fp_getGridSortOrder loads on first load and the sort handlers save back through
    ''' gf_WriteSettings. Lookup tables stored in session by fillAjaxSessions feed the autocomplete
    ''' boxes that fp_AddAttributes wires during PreRender.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is compared with the live session id. When they differ, the page writes
        ' the expiry message, and Response.End stops the request, so none of the loading below
        ' runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' The flavor and mode values go to the client as hidden fields. Nothing in this page's
        ' server code reads them back.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Date format info is registered on every request, postbacks included, before any grid
        ' binds or any date text is converted.
        AOCulture.gf_AddDateFormatInfo(Me)

        Try
            Session("ContactId") = Nothing   ' clear the usercontrol contact id when shownew is clicked
            ' Reading pid here means a session without a project id throws at once. The empty
            ' Catch at the end then skips every load and refresh step for this request.
            Dim SESS_PID As String = Session("pid").ToString
            ' An InnerLink query value picks the log panel to open. It is written into
            ' hdnPanelToShow before _showHidePanels runs, so it takes precedence over the panel
            ' remembered in session.
            If Not Request.QueryString("InnerLink") Is Nothing And Not Request.QueryString("InnerLink") Is String.Empty Then
                hdnPanelToShow.Value = Request.QueryString("InnerLink").Trim()
            End If
            ' Runs on first loads and postbacks alike, so the caption follows the posted or
            ' remembered panel on every request.
            _showHidePanels()
            If Not Page.IsPostBack Then
                'call getSecurity function.
                Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
                ' hdnNew packs four flags, taken from positions 35, 41, 47 and 53, into
                ' '&'-separated digits for client script. For example, flags 1, 0, 1, 1 give
                ' "1&0&1&1". Position 41 also drives the add-drawing button in Page_PreRender.
                If Session("ProjectSec")(35) = "0" Then
                    hdnNew.Value = "0"
                Else
                    hdnNew.Value = "1"
                End If
                If Session("ProjectSec")(41) = "0" Then
                    hdnNew.Value &= "&0"
                Else
                    hdnNew.Value &= "&1"
                End If
                If Session("ProjectSec")(47) = "0" Then
                    hdnNew.Value &= "&0"
                Else
                    hdnNew.Value &= "&1"
                End If
                If Session("ProjectSec")(53) = "0" Then
                    hdnNew.Value &= "&0"
                Else
                    hdnNew.Value &= "&1"
                End If
                ' The dropdowns are bound first, each with a blank first row, so the grids filled
                ' below start with no creator, type or status filter.
                fp_fillCombo("All")
                ' Each grid's saved sort is loaded into ViewState before its fill method runs,
                ' because the fill appends that ViewState value as its ORDER BY expression.
                fp_getGridSortOrder(grid, "ProjectNotesSortOrder")
                fp_FillGridNotes()
                fp_getGridSortOrder(gridDrawing, "ProjectDrawingsSortOrder")
                fp_FillGridDrawings()
                fp_getGridSortOrder(gridsubmitals, "ProjectSubmittalsSortOrder")
                fp_FillGridSubmitals()
                fp_getGridSortOrder(gridRFI, "ProjectRFISortOrder")
                fp_FillGridRFI()

                ' get UserName for Add Entry form
                Dim str_Query As String
                str_Query = "SELECT clc_user_name FROM user_table where user_id='" + Session("gs_user_id").ToString() + "';"
                ' The current user's name fills the add-entry form and is made read-only, so a
                ' note is always attributed through Session("gs_user_id") in bt_add_Click rather
                ' than through this text.
                txtUserName.Text = mdlData.gf_ExecuteQueryScalar(str_Query, HttpContext.Current.Session("cnGlobal"))
                txtUserName.ReadOnly = True

                ' TOP(1) with is_default = 1 picks at most one default contact for the project.
                ' When the project has none, the contact box and its hidden id are left as
                ' rendered.
                str_Query = "SELECT TOP(1) contact_name, C.contact_id FROM contact C INNER JOIN project_contact PC ON C.contact_id = PC.contact_id WHERE PC.project_id = '" & Session("pid") & "' AND PC.is_default = 1;"
                Dim dt_Default_Contact As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                If Not dt_Default_Contact Is Nothing AndAlso dt_Default_Contact.Rows.Count > 0 Then
                    txt_Contact_Name.Text = dt_Default_Contact.Rows(0).Item("contact_name").ToString()
                    ' The id goes into Hidden_Contact_Name because bt_add_Click parses the contact
                    ' id from that hidden field, not from the visible name.
                    Hidden_Contact_Name.Value = dt_Default_Contact.Rows(0).Item("contact_id").ToString()
                End If
                ' The autocomplete tables are rebuilt only on first load. The boxes wired in
                ' fp_AddAttributes pass these same session key names to GetItems.
                fillAjaxSessions()
                If Not IsPostBack Then
                    ' Records a view of this page under the projects module, keyed by the current
                    ' project id.
                    Call AOCulture.gf_SaveUserPageView(Me, SecModules.Projects, "ProjectLogs", Session("pid"))
                End If
            End If

            ' On a postback, the form field named by postEventSourceID may name one log: "Notes",
            ' "Submittal", "Drawing" or "RFI". Only that grid is re-queried, so its filters and
            ' sort are reapplied. Any other value refreshes nothing here.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                If Request.Form(postEventSourceID).Trim = "Notes" Then
                    fp_FillGridNotes()
                ElseIf Request.Form(postEventSourceID).Trim = "Submittal" Then
                    fp_FillGridSubmitals()
                ElseIf Request.Form(postEventSourceID).Trim = "Drawing" Then
                    fp_FillGridDrawings()
                ElseIf Request.Form(postEventSourceID).Trim = "RFI" Then
                    fp_FillGridRFI()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the chosen panel across requests. A non-empty hdnPanelToShow is remembered in
    ''' Session("_currwindowLog"), and a blank one is refilled from that session value before the
    ''' caption is set. Example: the user opens pnlRFI, and a later postback arrives with the field
    ''' blank; the value becomes "pnlRFI" again and the caption reads "RFIs".
    ''' </summary>
    Private Sub _showHidePanels()
        If hdnPanelToShow.Value <> String.Empty Then
            Session("_currwindowLog") = hdnPanelToShow.Value
        End If
        If hdnPanelToShow.Value.Trim = String.Empty Then
            hdnPanelToShow.Value = Session("_currwindowLog")
        End If
        ' Any value other than the four panel names falls to the Notes caption. This includes a
        ' session that never stored a panel.
        Select Case hdnPanelToShow.Value
            Case "pnlNotes"
                lblcurrentform.InnerHtml = "Notes"
            Case "pnlSubmitals"
                lblcurrentform.InnerHtml = "Submittals"
            Case "pnlDrawing"
                lblcurrentform.InnerHtml = "Drawings"
            Case "pnlRFI"
                lblcurrentform.InnerHtml = "RFIs"
            Case Else
                lblcurrentform.InnerHtml = "Notes"
        End Select

    End Sub

    ''' <summary>
    ''' Stores three autocomplete lists in session as DataTables. Each row has one column, ID, that
    ''' joins display text and key as "text |. id"; for example, description "Memo" with id 5
    ''' becomes "Memo |. 5". The client side receives both parts in one string.
    ''' </summary>
    Private Sub fillAjaxSessions()
        Try
            Dim SESS_PID As String = Session("pid").ToString
            Dim str_Query As String = ""

            str_Query = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values where vl_id='7';"
            ' Session("MaximumRecords") is passed with the query. The rows come from value list 7
            ' and are stored under Note_Description_ajax, the key txtType uses.
            Session("Note_Description_ajax") = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), str_Query, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

            str_Query = ""
            str_Query = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))  as ID From value_lists_values where vl_id='14';"
            ' Value list 14 is stored under DrawingStatus_ajax, the key txtstatus uses. bt_add and
            ' btnAddDrawing then read the chosen ids from hidden fields.
            Session("DrawingStatus_ajax") = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), str_Query, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

            str_Query = ""
            ' Project contacts are limited to the current project's links with client 1 that are
            ' active. A contact deactivated on the project therefore drops out of the suggestions.
            str_Query = "SELECT C.contact_name + ' |. ' +  CAST(PC.contact_id AS VARCHAR(100))  as ID From project_contact PC  inner join contact C on PC.contact_id=C.contact_id where PC.project_id='" & SESS_PID & "' "
            str_Query &= "AND PC.ol_client_id = 1 AND PC.is_active = 1;"
            Session("Project_Contact_ajax") = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), str_Query, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the filter dropdowns for one log or for all of them. _Log "All" fills every group;
    ''' "Notes", "Submittals" or "Drawings" fill only that group; any other value, including the
    ''' blank default, fills nothing. Each list holds only values found on the project's own
    ''' records, which is why the add handlers call it again after inserting.
    ''' </summary>
    Private Sub fp_fillCombo(Optional ByVal _Log As String = "")
        Try
            Dim SESS_PID As String = Session("pid").ToString
            Dim str_Query As String = ""
            Dim dt As New DataTable
            Dim itm As DataRow
            If _Log = "All" Or _Log = "Notes" Then
                '========================
                ' Notes
                '========================
                str_Query = "SELECT DISTINCT UT.clc_user_name,N.created_by_id FROM note N"
                str_Query &= " INNER JOIN user_table UT ON N.created_by_id = UT.user_id"
                str_Query &= " INNER JOIN note_project NP ON N.note_id = NP.note_id"
                str_Query &= " WHERE NP.project_id='" & SESS_PID & "'"
                str_Query &= " AND N.ol_client_id = 1"
                str_Query &= " ORDER BY UT.clc_user_name ASC"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                ' A blank row with Guid.Empty as its value is inserted at index 0. The fill
                ' methods treat blank text as "no filter", and a DropDownList selects its first
                ' item by default, so this row is the unfiltered state.
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)

                ddlCreatedBy.DataSource = dt
                ddlCreatedBy.DataTextField = "clc_user_name"
                ddlCreatedBy.DataValueField = "created_by_id"
                ddlCreatedBy.DataBind()
                dt.Dispose()

                str_Query = ""
                ' The type list joins on pref_note_type_id, but fp_FillGridNotes filters on the
                ' clc_note_type text. It is the displayed description, not the id, that the filter
                ' compares.
                str_Query = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM note N"
                str_Query &= " INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id"
                str_Query &= " INNER JOIN note_project NP ON N.note_id = NP.note_id"
                str_Query &= " WHERE NP.project_id='" & SESS_PID & "'"
                str_Query &= " AND N.ol_client_id = 1"
                str_Query &= " ORDER BY VLV.description ASC"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)

                ddlLogType.DataSource = dt
                ddlLogType.Items.Add("")
                ddlLogType.DataTextField = "description"
                ddlLogType.DataValueField = "vl_values_id"
                ddlLogType.DataBind()
                dt.Dispose()
            End If    'Notes

            If _Log = "All" Or _Log = "Submittals" Then
                '========================
                ' SUBMITTAL    '
                '========================
                str_Query = ""
                ' The value field is S.submittal_type_id itself, so the selected value is exactly
                ' what fp_FillGridSubmitals compares against that column.
                str_Query = "SELECT DISTINCT VLV.description,S.submittal_type_id FROM submittal S INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id WHERE SP.project_id = '" & SESS_PID & "' AND S.ol_client_id = 1 ORDER BY VLV.description ASC;"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)

                ddlFilterSubmittalType.DataSource = dt
                ddlFilterSubmittalType.DataTextField = "description"
                ddlFilterSubmittalType.DataValueField = "submittal_type_id"
                ddlFilterSubmittalType.DataBind()
                dt.Dispose()

                str_Query = ""
                ' Statuses come from the project's submittals through S.status_id. As with the
                ' type list, only statuses actually in use appear.
                str_Query = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM submittal S INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id INNER JOIN value_lists_values VLV ON S.status_id = VLV.vl_values_id WHERE SP.project_id = '" & SESS_PID & "'" & " " & " AND S.ol_client_id = 1 ORDER BY VLV.description ASC;"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)

                ddlFilterSubmittalStatus.DataSource = dt
                ddlFilterSubmittalStatus.DataTextField = "description"
                ddlFilterSubmittalStatus.DataValueField = "vl_values_id"
                ddlFilterSubmittalStatus.DataBind()
                ddlFilterSubmittalStatus.Dispose()
            End If

            If _Log = "All" Or _Log = "Drawings" Then
                '========================
                ' Drawing   '
                '========================
                str_Query = ""
                ' Drawing creators are listed by display name. The value field created_by_id
                ' matches the column that fp_FillGridDrawings filters on.
                str_Query = "SELECT DISTINCT U.clc_user_name , D.created_by_id " & " FROM drawing D INNER JOIN [user_table] U ON D.created_by_id = U.user_id" & " " & "INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id" & " WHERE DP.project_id = '" & SESS_PID & "' AND D.ol_client_id = 1 ORDER BY u.clc_user_name ASC;"

                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)
                ddlDrwingBy.DataSource = dt
                ddlDrwingBy.DataTextField = "clc_user_name"
                ddlDrwingBy.DataValueField = "created_by_id"
                ddlDrwingBy.DataBind()
                ddlDrwingBy.Dispose()

                str_Query = ""
                ' Drawing statuses actually used on the project fill ddlDrawingStatus. Its value
                ' is the vl_values_id that D.status_id points to.
                str_Query = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM drawing D INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id" & " WHERE DP.project_id = '" & SESS_PID & "'" & " AND D.ol_client_id = 1 ORDER BY VLV.description ASC;"
                dt = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), str_Query)
                itm = dt.NewRow
                itm(1) = Guid.Empty
                itm(0) = ""
                dt.Rows.InsertAt(itm, 0)

                ddlDrawingStatus.DataSource = dt
                ddlDrawingStatus.DataTextField = "description"
                ddlDrawingStatus.DataValueField = "vl_values_id"
                ddlDrawingStatus.DataBind()
                ddlDrawingStatus.Dispose()

            End If    'Drawing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the notes query for the current project and narrows it by the security flag, the date
    ''' range, the creator and the type. It then appends the ViewState sort, binds the grid and
    ''' gives the same table to Search. It also resets the add-entry date and start time, so every
    ''' refill puts the current client date and time back in the form.
    ''' </summary>
    Private Sub fp_FillGridNotes()
        Try
            Dim sqlstr As String
            Dim dt As DataTable
            Dim SESS_PID As String = Session("pid").ToString
            Dim strDateFrom As String
            Dim strDateTo As String
            Dim sqlconn As SqlConnection

            ' create_Time keeps the right 7 characters of style-100 text. For example, "Mar  5
            ' 2024  2:07PM" yields " 2:07PM".
            sqlstr = "SELECT " & " " & "n.note_id,n.create_date," _
            & "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name, " _
            & "n.clc_note_type,n.clc_contact_name,convert(nvarchar,n.note_comment)as note_comment,vlv.description from note n " _
            & "LEFT OUTER JOIN [user_table] ut on n.created_by_id=ut.user_id " _
            & "LEFT OUTER JOIN note_project np on n.note_id=np.note_id " _
            & "INNER JOIN project p ON np.project_id=p.project_id " _
            & "Left Outer Join value_lists_values vlv on vlv.vl_values_id=n.pref_note_type_id " _
            & "WHERE np.project_id='" & SESS_PID & "'"

            'If security is not FULL..
            If Session("ProjectSec")(38) = "0" Then
                ' With position 38 at "0", only notes created by the current user are listed.
                sqlstr = sqlstr & " AND n.created_by_id='" & Session("gs_user_id").ToString & "'"
            End If

            ' The range applies only when both boxes have text. A single filled box is ignored.
            If txtLogFrom.Text <> String.Empty Then
                If txtLogTo.Text <> String.Empty Then
                    Dim dtDateFrom As Date = AOCulture.gf_ConvertToSystemDate(txtLogFrom.Text)
                    ' Zero-padded yyyy/mm/dd text sorts the same way as CONVERT style 111, so
                    ' string BETWEEN works. For example, 5 March 2024 gives "2024/03/05". BETWEEN
                    ' is inclusive, so notes on both end days are kept.
                    strDateFrom = Year(dtDateFrom) & "/" & Month(dtDateFrom).ToString("00") & "/" & Day(dtDateFrom).ToString("00")

                    Dim dtDateTo As Date = AOCulture.gf_ConvertToSystemDate(txtLogTo.Text)
                    strDateTo = Year(dtDateTo) & "/" & Month(dtDateTo).ToString("00") & "/" & Day(dtDateTo).ToString("00")
                    sqlstr = sqlstr & " AND convert(varchar(50),N.create_date,111) BETWEEN '" & strDateFrom & "' AND '" & strDateTo & "'"
                End If
            End If

            ' Blank text means the placeholder row. Guid.Parse re-formats the chosen id, and a
            ' value that is not a GUID throws into the Catch below.
            If ddlCreatedBy.SelectedItem.Text <> "" Then
                sqlstr = sqlstr & " AND N.created_by_id = '" & Guid.Parse(ddlCreatedBy.SelectedItem.Value).ToString() & "'"
            End If

            If ddlLogType.SelectedItem.Text <> "" Then
                ' Matches on the type's text. Single quotes are doubled so the text stays one SQL
                ' string literal.
                sqlstr = sqlstr & " AND N.clc_note_type = '" & ddlLogType.SelectedItem.Text.Replace("'", "''") & "'"
            End If

            ' ViewState("sortNotesBy") is set by fp_getGridSortOrder on first load and by fp_Sort
            ' after a header click. It is appended verbatim after ORDER By.
            If Not Me.ViewState("sortNotesBy") Is Nothing Then
                sqlstr += "ORDER By " & Me.ViewState("sortNotesBy") & ""
            End If
            dt = New DataTable
            sqlconn = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(sqlconn, sqlstr)
            grid.DataSource = dt
            grid.DataBind()
            Search.SearchedDataTable = dt

            ' Session("ClientDate"), when set, gives the add form's default date; otherwise the
            ' server's current date is used.
            If Not Session("ClientDate") Is Nothing Then
                txt_date_Entry.Text = Session("ClientDate").Date
            Else
                txt_date_Entry.Text = Date.Now
            End If

            ' "hh:mm tt" gives 12-hour text such as "02:07 PM". bt_add_Click appends this text to
            ' the entry date.
            If Not Session("ClientDate") Is Nothing Then
                txt_Start.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
            Else
                txt_Start.Text = TimeOfDay.ToString("hh:mm tt")
            End If

        Catch ex As Exception
            ' If filling fails while the grid is past its first page, the index steps back one and
            ' the grid rebinds. For example, after deletions leave two pages, index 2 becomes 1. A
            ' failure on the first page leaves the grid as it was.
            If grid.CurrentPageIndex > 0 Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
                grid.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the submittals grid the same way as the notes grid, with status, type and status-date
    ''' filters. Events are LEFT JOINed, and DISTINCT applies to the whole select list. A submittal
    ''' with several events can therefore show once per distinct event date, status and description.
    ''' </summary>
    Private Sub fp_FillGridSubmitals()

        Try
            Dim sqlstr As String
            Dim dt As DataTable
            Dim SESS_PID As String = Session("pid").ToString
            Dim strDateFrom As String
            Dim strDateTo As String

            ' The project id is also written to hdnProjectIDForSBMTL for the client.
            hdnProjectIDForSBMTL.Value = SESS_PID
            sqlstr = "SELECT  DISTINCT(S.submittal_id), S.created_by_id, E.event_date,E.clc_eventstatus,VLV.description as Type,VLV2.description as status,S.submittal_nr,S.clc_event_description, S.submittal_type_id, S.csi_nr, E.description, S.status_id, " _
            & "S.status_date, S.received_date " _
            & "FROM submittal S " _
            & "INNER JOIN submittal_project SP " _
            & "ON S.submittal_id = SP.submittal_id " _
            & "LEFT JOIN event E ON S.submittal_id = E.submittal_id " _
            & "LEFT JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id " _
            & "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id " _
            & "WHERE SP.project_id='" & SESS_PID & "' " _
            & "AND S.ol_client_id =1 "

            'If security is not FULL..
            If Session("ProjectSec")(50) = "0" Then
                ' With position 50 at "0", only submittals created by the current user are listed.
                sqlstr = sqlstr & "AND S.created_by_id='" & Session("gs_user_id").ToString & "' "
            End If

            'Date filter
            If txtFilterSubmittalFrom.Text <> String.Empty Then
                If txtFilterSubmittalTo.Text <> String.Empty Then
                    ' These parts are not zero-padded, e.g. "2024/3/5". They are compared with
                    ' status_date as a date literal rather than as style-111 text. Each box is
                    ' converted three times, once per part.
                    strDateFrom = Year(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalFrom.Text))
                    strDateTo = Year(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterSubmittalTo.Text))
                    sqlstr = sqlstr & "AND S.status_date BETWEEN '" & strDateFrom & "' AND '" & strDateTo & "'"
                End If
            End If
            'Status filter
            If ddlFilterSubmittalStatus.SelectedItem.Text <> "" Then
                ' The status id from the dropdown value is re-formatted through Guid.Parse before
                ' it is placed in the query.
                sqlstr = sqlstr & "AND S.status_id = '" & Guid.Parse(ddlFilterSubmittalStatus.SelectedItem.Value).ToString() & "' "
            End If
            'Submittal Type filter
            If ddlFilterSubmittalType.SelectedItem.Text <> "" Then
                ' Same pattern for the type filter. The blank placeholder row skips both filters
                ' because its text is blank.
                sqlstr = sqlstr & "AND S.submittal_type_id = '" & Guid.Parse(ddlFilterSubmittalType.SelectedItem.Value).ToString() & "' "
            End If

            ' ViewState("sortSubmittalsBy") is the persisted sort. gridsubmitals_SortCommand also
            ' re-sorts the bound rows in memory right after this fill.
            If Not Me.ViewState("sortSubmittalsBy") Is Nothing Then
                sqlstr += "ORDER By " & Me.ViewState("sortSubmittalsBy") & ""
            End If
            dt = New DataTable
            Dim sqlconn As SqlConnection = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(sqlconn, sqlstr)
            gridsubmitals.DataSource = dt
            gridsubmitals.DataBind()
        Catch ex As Exception
            ' Same page step-back as the notes grid when binding fails past the first page.
            If gridsubmitals.CurrentPageIndex > 0 Then
                gridsubmitals.CurrentPageIndex = gridsubmitals.CurrentPageIndex - 1
                gridsubmitals.DataBind()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills the drawings grid for the project, with an issue-date range, a status filter and a
    ''' creator filter. The query reads Session("pid") directly rather than SESS_PID.
    ''' </summary>
    Private Sub fp_FillGridDrawings()

        Try
            Dim SESS_PID As String = Session("pid").ToString
            Dim sqlstr As String = "SELECT D.drawing_id, D.drawing_nr, D.clc_project_number,D.clc_project_name,D.create_date,D.latest_revision, " & _
                    "D.title,D.created_by_id, D.status_id,VLV.description, D.date_issued,D.comments,D.clc_project_name_full,D.status_id,ut.clc_user_name " _
            & "FROM drawing D " _
            & "INNER JOIN drawing_project DP " _
            & "ON D.drawing_id = DP.drawing_id " _
            & "LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id " _
            & "LEFT JOIN value_lists_values VLV ON D.status_id=VLV.vl_values_id " _
            & "WHERE D.ol_client_id =1 " _
            & "AND DP.project_id = '" & Session("pid") & "'"
            'If security is not FULL..
            If Session("ProjectSec")(44) = "0" Then
                ' With position 44 at "0", only drawings created by the current user are listed.
                sqlstr = sqlstr & " AND D.created_by_id='" & Session("gs_user_id").ToString & "'"

            End If
            'Date filter
            If txtFilterDrawingFrom.Text <> String.Empty Then
                If txtFilterDrawingTo.Text <> String.Empty Then
                    ' Unpadded yyyy/m/d text is compared with date_issued, so the range is
                    ' inclusive of both ends. Both boxes must be filled.
                    Dim strDateFrom As String = Year(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingFrom.Text))
                    Dim strDateTo As String = Year(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text)) & "/" & Month(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text)) & "/" & Day(AOCulture.gf_ConvertToSystemDate(txtFilterDrawingTo.Text))
                    sqlstr = sqlstr & " AND D.date_issued BETWEEN '" & strDateFrom & "' AND '" & strDateTo & "'"
                End If
            End If

            'Status filter
            If ddlDrawingStatus.SelectedItem.Text <> "" Then
                ' The blank first row of ddlDrawingStatus leaves the status unfiltered.
                sqlstr = sqlstr & " AND D.status_id = '" & Guid.Parse(ddlDrawingStatus.SelectedItem.Value).ToString() & "'"
            End If
            'Created By filter
            If ddlDrwingBy.SelectedItem.Text <> "" Then
                ' The creator filter uses the ddlDrwingBy value filled by
                ' fp_fillCombo("Drawings").
                sqlstr = sqlstr & " AND D.created_by_id = '" & Guid.Parse(ddlDrwingBy.SelectedItem.Value).ToString() & "'"
            End If

            If Not Me.ViewState("sortDrawingsBy") Is Nothing Then
                ' ViewState("sortDrawingsBy") comes from saved settings or from
                ' gridDrawing_SortCommand.
                sqlstr += "ORDER By " & Me.ViewState("sortDrawingsBy") & ""
            End If
            Dim dt As New DataTable
            Dim sqlconn As SqlConnection = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(sqlconn, sqlstr)
            gridDrawing.DataSource = dt
            gridDrawing.DataBind()
        Catch ex As Exception
            If gridDrawing.CurrentPageIndex > 0 Then
                gridDrawing.CurrentPageIndex = gridDrawing.CurrentPageIndex - 1
                gridDrawing.DataBind()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills the RFI grid. RFIs have no dropdown filters; only the security flag and a due-date
    ''' range narrow the rows. The description is cast to nvarchar(max) before binding.
    ''' </summary>
    Private Sub fp_FillGridRFI()
        Try
            Dim SESS_PID As String = Session("pid").ToString.Trim()
            Dim dt As DataTable
            Dim sqlstr As String = "SELECT  r.rfi_id,r.date_received,r.clc_due_date," _
                & "r.date_returned,ut.clc_user_name,r.created_by_id, " _
                & "cast(r.description as nvarchar(max)) AS description from rfi r " _
                & "LEFT OUTER JOIN [user_table] ut on r.created_by_id = ut.user_id  " _
                & "LEFT OUTER join rfi_project rp on r.rfi_id = rp.rfi_id " _
                & "WHERE rp.project_id='" & SESS_PID & "'"
            Dim strDateFrom As String
            Dim strDateTo As String

            'If security is not FULL..
            If Session("ProjectSec")(56) = "0" Then
                ' With position 56 at "0", only RFIs created by the current user are listed.
                sqlstr = sqlstr & " AND r.created_by_id='" & Session("gs_user_id").ToString & "'"
            End If

            If txtFilterRFIFrom.Text <> String.Empty Then
                If txtFilterRFITo.Text <> String.Empty Then
                    Dim dtDateFrom As Date = AOCulture.gf_ConvertToSystemDate(txtFilterRFIFrom.Text)
                    strDateFrom = Year(dtDateFrom) & "/" & Month(dtDateFrom).ToString("00") & "/" & Day(dtDateFrom).ToString("00")

                    Dim dtDateTo As Date = AOCulture.gf_ConvertToSystemDate(txtFilterRFITo.Text)
                    strDateTo = Year(dtDateTo) & "/" & Month(dtDateTo).ToString("00") & "/" & Day(dtDateTo).ToString("00")
                    ' Zero-padded text compared with style 111, the same as the notes filter. For
                    ' example, 1 to 15 July 2024 keeps due dates from "2024/07/01" through
                    ' "2024/07/15".
                    sqlstr = sqlstr & " AND CONVERT(varchar(50),r.clc_due_date,111) BETWEEN '" & strDateFrom & "' AND '" & strDateTo & "'"
                End If
            End If
            If Not Me.ViewState("sortRFIBy") Is Nothing Then
                ' ViewState("sortRFIBy") is filled by fp_getGridSortOrder or gridRFI_SortCommand.
                sqlstr += "ORDER By " & Me.ViewState("sortRFIBy") & ""
            End If
            dt = New DataTable
            Dim sqlconn As SqlConnection = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(sqlconn, sqlstr)
            gridRFI.DataSource = dt
            gridRFI.DataBind()
            dt.Dispose()

        Catch ex As Exception
            If gridRFI.CurrentPageIndex > 0 Then
                gridRFI.CurrentPageIndex = gridRFI.CurrentPageIndex - 1
                gridRFI.DataBind()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The server check repeats the rule used in grid_ItemDataBound. Because And binds tighter than
    ''' Or, deletion is refused when position 36 is "0" and the note is the user's own, or when
    ''' position 37 is "0" and it belongs to someone else. The creator comes from the row's
    ''' hdnuserid field and the note id from cell 0.
    ''' </summary>
    Private Sub grid_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grid.DeleteCommand
        Try
            If Session("ProjectSec")(36) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnuserid"), HiddenField).Value _
                     Or ((Session("ProjectSec")(37) = "0") And (Session("gs_user_id") <> CType(e.Item.FindControl("hdnuserid"), HiddenField).Value)) Then
                Exit Sub
            End If
            Dim SESS_PID As Guid = Guid.Parse(Session("pid"))
            Dim ID As Guid = Guid.Parse(e.Item.Cells(0).Text)

            Dim _note As New note
            Dim _note_contact As New note_contact
            Dim _note_project As New note_project

            ' The note is deleted first, then its contact links (the current user id is passed
            ' along), then its project link.
            _note.Delete_note(ID)
            _note_contact.Delete_note_contact(ID, Guid.Parse(Session("gs_user_id")))
            _note_project.Delete_note_project(ID, SESS_PID.ToString)

            fp_FillGridNotes()
            ' After the refill, if only one page remains, the index is reset to 0 and the grid is
            ' filled a second time.
            If grid.PageCount = 1 Then
                grid.CurrentPageIndex = 0
                fp_FillGridNotes()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try
            ' Sets the new page before the refill, because binding uses CurrentPageIndex.
            grid.CurrentPageIndex = e.NewPageIndex
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub grid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Creates a note with a new id, plus a contact link row and a project link row that share that
    ''' id. All GUID parsing and date conversion happen before the first insert, so an empty
    ''' HiddenType or an unreadable date stops before anything is written, and the Catch shows an
    ''' alert. After success, the grid refills, the form clears and the Notes dropdowns are rebuilt.
    ''' </summary>
    Protected Sub bt_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_add.Click
        Try
            Dim SESS_PID As String = Session("pid").ToString
            Dim _note As New note
            _note.clc_project_id = Guid.Parse(SESS_PID)
            _note.note_id = Guid.NewGuid
            ' With no start time, the converted entry date is joined with the server's current
            ' time of day. Otherwise the typed time, e.g. "02:07 PM", is appended to the converted
            ' date and the combined text is converted to DateTime.
            If txt_Start.Text = "" Then
                Dim dt_date As DateTime
                dt_date = AOCulture.gf_ConvertToSystemDate(txt_date_Entry.Text)
                _note.create_date = CStr(dt_date) & " " & TimeOfDay
            Else
                Dim dt_coredate As DateTime
                dt_coredate = AOCulture.gf_ConvertToSystemDate(txt_date_Entry.Text) & " " & txt_Start.Text
                _note.create_date = dt_coredate
            End If
            _note.created_by_id = Guid.Parse(Session("gs_user_id"))
            ' HiddenType holds the type id picked through the txtType autocomplete. The typed text
            ' itself is stored in clc_note_type below, and that text is what the notes type filter
            ' matches.
            _note.pref_note_type_id = Guid.Parse(HiddenType.Value)
            _note.note_comment = txtDescription.Text.Trim
            _note.ol_client_id = 1
            _note.modify_date = AOCulture.gf_ConvertToSystemDate(CStr(Date.Now))
            _note.modified_by_id = Guid.Parse(Session("gs_user_id"))
            _note.clc_project_name = Session("pname").ToString
            _note.clc_project_number = Session("pnum").ToString
            _note.clc_project_id = Guid.Parse(Session("pid").ToString)
            ' The number and name are joined with a space. For example, pnum "1024" and pname
            ' "Library" give "1024 Library", whereas drawings use ": " and give "1024: Library".
            _note.clc_project_name_full = Session("pnum").ToString & " " & Session("pname").ToString
            _note.clc_note_type = txtType.Text

            Dim _note_contact As New note_contact
            _note_contact.note_contact_id = Guid.NewGuid
            _note_contact.note_id = _note.note_id
            ' The contact is optional. Without a name, contact_id is never set, yet the
            ' note_contact row is still inserted.
            If txt_Contact_Name.Text.Trim <> "" Then
                'We can not use ComboboxData.CodeValue here because ajax will populate data in text box.
                'Better to use the global variable (HiddenField).
                _note_contact.contact_id = Guid.Parse(Hidden_Contact_Name.Value)
                _note.clc_contact_name = txt_Contact_Name.Text
            End If
            ' The link rows take their client id from Session("gs_ol_client"), while the note
            ' itself is stored with client 1.
            _note_contact.ol_client_id = Session("gs_ol_client")

            Dim _note_project As New note_project
            _note_project.note_project_id = Guid.NewGuid
            _note_project.note_id = _note.note_id
            _note_project.project_id = Guid.Parse(SESS_PID)
            _note_project.ol_client_id = Session("gs_ol_client")

            ' The note goes in first, then the two link rows that refer to its id.
            _note.Insert_note()
            _note_contact.Insert_note_contact()
            _note_project.Insert_note_project()

            fp_FillGridNotes()
            ' clear_ctrls_notes runs after fp_FillGridNotes, so the start time the fill just
            ' defaulted is blanked. The next add without a typed time then uses the current time
            ' of day.
            clear_ctrls_notes()
            fp_fillCombo("Notes")
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "noteErr", "alert('The note could not be saved. Check its date, time, type and contact.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Wires the three autocomplete boxes. On each key-up and focus, a value containing '[' is
    ''' wiped, then GetItems is called with the session key built in fillAjaxSessions. Browser
    ''' autocomplete is switched off so its own suggestion list does not compete.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Try
            txtType.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Note_Description_ajax',false)")
            txtType.Attributes.Add("autocomplete", "off")
            txtType.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Note_Description_ajax',false);")

            txt_Contact_Name.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contact_ajax',false)")
            txt_Contact_Name.Attributes.Add("autocomplete", "off")
            txt_Contact_Name.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_Contact_ajax',false);")

            txtstatus.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'DrawingStatus_ajax',false)")
            txtstatus.Attributes.Add("autocomplete", "off")
            txtstatus.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'DrawingStatus_ajax',false);")

            ' Applies the short-date format to the entry-date box that bt_add_Click converts with
            ' gf_ConvertToSystemDate.
            AOCulture.gf_ApplyFormat(AOCulture.Format.shortDate, txt_date_Entry)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs after the postback event handlers, so the attributes and the add-drawing click script
    ''' are set for the final render of each request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        Try
            fp_AddAttributes()
            ' With position 41 at "0", the button shows the security message and returns false, so
            ' no postback happens. Otherwise the client result of IsValidTime('txt_Start') decides
            ' whether the postback goes ahead.
            If Session("ProjectSec")(41) = "0" Then
                btnAddDrawing.Attributes.Add("OnClick", "javascript: ShowSecurityMessage('Create Drawings', 'Drawings'); return false;")
            Else
                btnAddDrawing.Attributes.Add("OnClick", "javascript: return IsValidTime('txt_Start')")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only a change to the To date triggers a refill. The notes date filter needs both boxes
    ''' anyway.
    ''' </summary>
    Protected Sub txtLogTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogTo.TextChanged
        Try
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Changing the type refills the notes grid with the new type text as its filter.
    ''' </summary>
    Protected Sub ddlLogType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlLogType.SelectedIndexChanged
        Try
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grid_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grid.SortCommand
        fp_Sort(e)
    End Sub

    ''' <summary>
    ''' Toggles the notes sort and saves it. The first block flips on repeated clicks of the same
    ''' field (DESC, then ASC, then DESC). The header loop below then overrides it from the clicked
    ''' column's CSS class: NoSort becomes DESC, ASC becomes DESC, and DESC becomes ASC. The result
    ''' is saved as "index|class|expression", e.g. "3|gridHeaderSortDESC|create_date DESC", which
    ''' fp_getGridSortOrder splits on a later first load.
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim _SortHeaders As String

        ' fs_LastSortField and fs_LastSortOrder are shared by the sort handlers of all four grids.
        ' Clicking another grid's header in between makes the next click here start again at DESC.
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByNotes") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If


        ' Starts at column 1, so column 0, whose cell text is read as the note id, is never
        ' restyled. Columns without a sort expression keep their style, and every other column is
        ' reset to NoSort.
        For HCId As Integer = 1 To grid.Columns.Count - 1
            If grid.Columns.Item(HCId).SortExpression = "" Then
                'No sort expression defined, typically buttons
            ElseIf e.SortExpression = grid.Columns.Item(HCId).SortExpression Then
                If grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                Else
                    If grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sortByNotes") = e.SortExpression.ToString & " DESC"
                    Else
                        If grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC"
                            _SortHeaders = HCId & "|" & "gridHeaderSortASC"
                            Me.ViewState("sortByNotes") = e.SortExpression.ToString & " ASC"
                        Else
                            ' A clicked column with any other class is reset to NoSort and
                            ' _SortHeaders stays unset. The saved value then has only two parts,
                            ' and fp_getGridSortOrder's Split index 2 throws into its Catch, which
                            ' leaves that grid's sort key unset.
                            grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Else
                grid.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If


        Next

        ' The settings key includes the user id, so each user keeps their own notes sort.
        gf_WriteSettings("", "ProjectNotesSortOrder|" & Session("gs_user_Id").ToString, _SortHeaders & "|" & Me.ViewState("sortByNotes"))
        ' Copies the result into the key that fp_FillGridNotes appends, and the refill applies it
        ' in SQL.
        Me.ViewState("sortNotesBy") = Me.ViewState("sortByNotes")
        fp_FillGridNotes()
    End Sub

    ''' <summary>
    ''' Header cells get "Sort by &lt;HeaderText&gt;" tooltips. Each data row gets client scripts on
    ''' its delete and edit icons, chosen from the security flags and from whether the row's creator
    ''' (hdnuserid) is the current user.
    ''' </summary>
    Protected Sub grid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grid.ItemDataBound
        '*****************************************
        ' Add delete confirmation
        '*****************************************
        If e.Item.ItemType = ListItemType.Header Then
            Dim HCStr As String
            Dim HCell As TableCell
            Dim HCId As Integer

            For HCId = 0 To grid.Columns.Count - 1
                HCStr = "Sort by " & grid.Columns(HCId).HeaderText
                HCell = e.Item.Cells(HCId)
                HCell.ToolTip = HCStr
            Next
        End If

        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim strNoteID As String
            strNoteID = e.Item.Cells(0).Text


            ' The same own-versus-others rule as grid_DeleteCommand. When it blocks, the icon
            ' shows the security message and returns false, so no delete postback is sent.
            If Session("ProjectSec")(36) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnuserid"), HiddenField).Value _
                     Or ((Session("ProjectSec")(37) = "0") And (Session("gs_user_id") <> CType(e.Item.FindControl("hdnuserid"), HiddenField).Value)) Then
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Notes','Notes');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this note?')")
            End If

            ' Positions 39 and 40 gate opening a note, for the user's own notes and for others'
            ' notes respectively.
            If (Session("ProjectSec")(39) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnuserid"), HiddenField).Value) _
                    Or ((Session("ProjectSec")(40) = "0") And (Session("gs_user_id") <> CType(e.Item.FindControl("hdnuserid"), HiddenField).Value)) Then
                CType(e.Item.FindControl("btnEditNote"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes ','Notes');return false;")
            Else
                ' The detail page receives the note id and the creator id in its query string. It
                ' opens in the window named newwin, so a later edit reuses that same window.
                CType(e.Item.FindControl("btnEditNote"), Image).Attributes.Add("onclick", "window.open('ProjectNotesDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Notes&noteID=" & strNoteID & "&createUserID=" & CType(e.Item.FindControl("hdnuserid"), HiddenField).Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If

        End If

    End Sub

    Protected Sub btndopostback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btndopostback.Click
        ' Refills the notes grid with the current filters and sort.
        fp_FillGridNotes()
    End Sub

    ''' <summary>
    ''' The creator id is read from cell 11 text rather than a hidden field. The And/Or rule uses
    ''' positions 48 (own) and 49 (others). The submittal is deleted first, then one project link,
    ''' its status history, its contacts and each of its events.
    ''' </summary>
    Private Sub gridsubmitals_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridsubmitals.DeleteCommand
        Try
            If Session("ProjectSec")(48) = "0" And Session("gs_user_id") = e.Item.Cells(11).Text _
            Or Session("ProjectSec")(49) = "0" And Session("gs_user_id") <> e.Item.Cells(11).Text Then
                Exit Sub
            End If
            Dim SESS_PID As Guid = Guid.Parse(Session("pid"))
            Dim ID As Guid = Guid.Parse(e.Item.Cells(0).Text)

            Dim _submittal As New submittal
            Dim _submittal_contact As submittal_contact
            Dim _submittal_project As New submittal_project
            Dim _submittal_status_history As submittal_status_history

            _submittal.Delete_submittal(ID)

            Dim p_Key As String
            ' p_Key is a single string, so at most one submittal_project link is deleted per call.
            ' An empty result skips this step.
            p_Key = "SELECT submittal_project_id FROM submittal_project WHERE submittal_id='" & ID.ToString & "' "
            p_Key = mdlData.gf_ExecuteQueryScalar(p_Key, HttpContext.Current.Session("cnGlobal"))
            If p_Key <> "" Then
                _submittal_project.Delete_submittal_project(Guid.Parse(p_Key))
            End If

            _submittal_status_history = New submittal_status_history
            _submittal_status_history.Delete_submittal_status_history(ID)

            _submittal_contact = New submittal_contact
            _submittal_contact.Delete_submittal_contact_By_SubmittalID(ID)


            ' Every event row tied to the submittal is deleted one by one. The clsEvents instance
            ' is created only when at least one event exists.
            p_Key = "SELECT event_id FROM event WHERE submittal_id='" & ID.ToString & "';"
            Dim Evt As clsEvents
            Dim dt_events As New DataTable
            dt_events = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), p_Key)
            If Not dt_events Is Nothing AndAlso dt_events.Rows.Count > 0 Then
                Evt = New clsEvents
                For i As Integer = 0 To dt_events.Rows.Count - 1
                    Evt.DeleteEntry(dt_events.Rows(i).Item("event_id"))
                Next
            End If

            ' The refill reapplies filters and sort. The dropdowns are not rebuilt here, so a
            ' status or type no longer used can stay listed.
            fp_FillGridSubmitals()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Header tooltips use each column's HeaderText. For data rows, cell 0 gives the submittal id
    ''' and cell 11 the creator id. Edit access follows positions 51 and 52, and delete access
    ''' follows positions 48 and 49.
    ''' </summary>
    Private Sub gridsubmitals_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridsubmitals.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            For HCId As Integer = 0 To gridsubmitals.Columns.Count - 1
                e.Item.Cells(HCId).ToolTip = "Sort by " & gridsubmitals.Columns.Item(HCId).HeaderText
            Next
        End If

        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim strSubmittalID As String
            Dim strCreatedUserID As String

            strSubmittalID = e.Item.Cells(0).Text
            strCreatedUserID = e.Item.Cells(11).Text

            If Session("ProjectSec")(51) = "0" And (Session("gs_user_id").ToString = strCreatedUserID) Or _
            Session("ProjectSec")(52) = "0" And Session("gs_user_id").ToString <> strCreatedUserID Then
                ' A blocked edit shows the security message and returns false instead of opening
                ' the detail window.
                CType(e.Item.FindControl("cmd_EditSubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal','Submittal');return false;")
            Else
                CType(e.Item.FindControl("cmd_EditSubmittal"), Image).Attributes.Add("onclick", "window.open('ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Submitals&submittalID=" & strSubmittalID & "&createUserID=" & strCreatedUserID & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=666,width=1108,left=80,top=10');")
            End If

            If Session("ProjectSec")(48) = "0" And Session("gs_user_id") = strCreatedUserID _
            Or Session("ProjectSec")(49) = "0" And Session("gs_user_id") <> strCreatedUserID Then
                ' When delete is blocked, the message wording depends on position 48 alone:
                ' "Personal" whenever it is "0", "Others" otherwise.
                If Session("ProjectSec")(48) = "0" Then
                    CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal (Personal)','Submittal');return false;")
                Else
                    CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal (Others)','Submittal');return false;")
                End If
            Else
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this submittal?')")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletion is refused by the same And/Or rule with positions 42 (own) and 43 (others). The
    ''' drawing row goes first, then at most one drawing_project link found by drawing id.
    ''' </summary>
    Private Sub gridDrawing_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDrawing.DeleteCommand
        Try
            If (Session("ProjectSec")(42) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) _
            Or (Session("ProjectSec")(43) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) Then
                Exit Sub
            End If
            Dim SESS_PID As Guid = Guid.Parse(Session("pid"))
            Dim ID As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim _drawing As New drawing
            Dim _drawing_project As New drawing_project
            _drawing.Delete_drawing(ID)
            'delete in cascade the X relation
            Dim p_Key As String
            p_Key = "SELECT drawing_project_id FROM drawing_project WHERE drawing_id='" & ID.ToString & "' "
            p_Key = mdlData.gf_ExecuteQueryScalar(p_Key, HttpContext.Current.Session("cnGlobal"))
            If p_Key <> "" Then
                _drawing_project.Delete_drawing_project(Guid.Parse(p_Key), "")
            End If
            fp_FillGridDrawings()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Drawing header tooltips are built from each header cell's rendered text rather than the
    ''' column's HeaderText. Edit access follows positions 45 and 46; delete access follows
    ''' positions 42 and 43, checked against hdndrawinguserid.
    ''' </summary>
    Private Sub gridDrawing_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDrawing.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            For HCId As Integer = 0 To gridDrawing.Columns.Count - 1
                e.Item.Cells(HCId).ToolTip = "Sort by " & e.Item.Cells(HCId).Text
            Next
        End If

        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim strDrawingID As String
            Dim strMessage As String = ""
            strDrawingID = e.Item.Cells(0).Text

            If Session("ProjectSec")(45) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value _
            Or (Session("ProjectSec")(46) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) Then
                ' When both 45 and 46 are "0", the "Personal" wording wins because 45 is checked
                ' first.
                If Session("ProjectSec")(45) = "0" Then
                    strMessage = "Edit Drawings (Personal)"
                ElseIf Session("ProjectSec")(46) = "0" Then
                    strMessage = "Edit Drawings (Others)"
                End If
                CType(e.Item.FindControl("cmd_EditDrawing"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" & strMessage & "','Drawings');return false;")
            Else
                CType(e.Item.FindControl("cmd_EditDrawing"), Image).Attributes.Add("onclick", "window.open('ProjectDrawingDetailView.aspx?Page=Project&LogPage=Project&cancel=logsTab^^Drawing&drawingID=" & strDrawingID & "&createUserID=" & CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If

            If (Session("ProjectSec")(42) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) _
            Or (Session("ProjectSec")(43) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdndrawinguserid"), HiddenField).Value) Then
                ' The delete wording checks 43 first, so "Others" wins when both flags are "0".
                If Session("ProjectSec")(43) = "0" Then
                    strMessage = "Delete Drawings (Others)"
                ElseIf Session("ProjectSec")(42) = "0" Then
                    strMessage = "Delete Drawings (Personal)"
                End If
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('" & strMessage & "','Drawings');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    Protected Sub txtFilterSubmittalTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterSubmittalTo.TextChanged
        ' Only the To box triggers a submittal refill; the range applies only when both boxes are
        ' filled.
        fp_FillGridSubmitals()
    End Sub

    Protected Sub ddlFilterSubmittalStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlFilterSubmittalStatus.SelectedIndexChanged
        ' Any status change, including back to the blank row, re-queries the submittals grid.
        fp_FillGridSubmitals()
    End Sub

    Protected Sub ddlFilterSubmittalType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlFilterSubmittalType.SelectedIndexChanged
        ' Type changes re-query the grid the same way.
        fp_FillGridSubmitals()
    End Sub

    Protected Sub txtFilterDrawingTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterDrawingTo.TextChanged
        ' Only the To box triggers a drawings refill.
        fp_FillGridDrawings()
    End Sub

    Protected Sub ddlDrawingStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlDrawingStatus.SelectedIndexChanged
        ' Any status change re-queries the drawings grid.
        fp_FillGridDrawings()
    End Sub

    Protected Sub ddlDrwingBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlDrwingBy.SelectedIndexChanged
        ' Changing the creator re-queries the drawings grid.
        fp_FillGridDrawings()
    End Sub

    ''' <summary>
    ''' Inserts a drawing and then its project link. Inside the With block, every value, including
    ''' Guid.Parse of Hiddenstatus and the issue-date conversion, is set before Insert_drawing. A
    ''' missing status id or an unreadable date therefore stops before the drawing row is written,
    ''' and the Catch shows an alert.
    ''' </summary>
    Protected Sub btnAddDrawing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDrawing.Click
        Try
            Dim m_drawing As New drawing
            Dim m_drawing_project As New drawing_project

            'drawing
            With m_drawing
                .drawing_id = Guid.NewGuid
                .drawing_nr = txtdrawing_no.Text
                .ol_client_id = 1
                ' The current time is turned into text and converted back through
                ' gf_ConvertToSystemDate, the same path used for typed dates.
                .create_date = AOCulture.gf_ConvertToSystemDate(Date.Now.ToString)
                .date_issued = AOCulture.gf_ConvertToSystemDate(txtdate_issued.Text)
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_name = Session("pname")
                .clc_project_number = Session("pnum")
                .latest_revision = txtlatestrev.Text
                ' For example, number "1024" and name "Library" give "1024: Library".
                .clc_project_name_full = .clc_project_number & ": " & .clc_project_name
                .title = txttitle.Text
                .status_id = Guid.Parse(Hiddenstatus.Value)
                .Insert_drawing()
            End With

            'drawing_project
            With m_drawing_project
                .drawing_project_id = Guid.NewGuid
                .drawing_id = m_drawing.drawing_id
                .project_id = Guid.Parse(Session("pid"))
                .ol_client_id = 1
                .Insert_drawing_project()
            End With

            ' After the insert, the grid refills, the form text boxes clear and the Drawings
            ' dropdowns are rebuilt so a newly used status or creator appears.
            fp_FillGridDrawings()
            clear_ctrls_drawings()
            fp_fillCombo("Drawings")
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "drawingErr", "alert('The drawing could not be saved. Check its date issued and status.');", True)
        End Try
    End Sub

    Protected Sub gridDrawing_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDrawing.PageIndexChanged
        ' The new page index is set before the refill, because DataBind uses it.
        gridDrawing.CurrentPageIndex = e.NewPageIndex
        fp_FillGridDrawings()
    End Sub

    Private Sub gridsubmitals_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridsubmitals.PageIndexChanged
        ' The same page handling is applied to submittals.
        gridsubmitals.CurrentPageIndex = e.NewPageIndex
        fp_FillGridSubmitals()
    End Sub

    ''' <summary>
    ''' Deletion is refused when position 54 is "0" for the user's own RFI, or position 55 is "0"
    ''' for another user's. Otherwise the RFI is deleted, then its events (by the id text from cell
    ''' 0), its contacts and its project links.
    ''' </summary>
    Private Sub gridRFI_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridRFI.DeleteCommand
        Try
            If Session("ProjectSec")(54) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value _
            Or (Session("ProjectSec")(55) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Then
                Exit Sub
            End If
            Dim SESS_PID As Guid = Guid.Parse(Session("pid"))
            Dim ID As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim _rfi As New rfi
            Dim _event As New clsEvents
            Dim _rfi_contact As New rfi_contact
            Dim _rfi_project As New rfi_project

            'deletes the RFI first
            _rfi.Delete_rfi(ID)
            'call the Delete_Event for a Query with all the RFI events
            _event.DeleteEntry(e.Item.Cells(0).Text)
            'call the Delete_rfi_contact for a Query with all the RFI Contacts
            _rfi_contact.Delete_rfi_contact(ID)
            'call the Delete_rfi_project for a Query with all the rfi-Project
            _rfi_project.Delete_rfi_project(ID)

            fp_FillGridRFI()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' RFI header tooltips come from the header cell text. Edit access follows positions 57 and 58,
    ''' and delete access follows positions 54 and 55, each against the row's hdnRFIuserid.
    ''' </summary>
    Private Sub gridRFI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRFI.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            For HCId As Integer = 0 To gridRFI.Columns.Count - 1
                e.Item.Cells(HCId).ToolTip = "Sort by " & e.Item.Cells(HCId).Text
            Next
        End If

        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim strRFIID As String
            strRFIID = e.Item.Cells(0).Text

            If Session("ProjectSec")(57) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value _
            Or (Session("ProjectSec")(58) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Then
                ' A blocked edit shows the security message and returns false instead of opening
                ' ProjectRFIDetailView.
                CType(e.Item.FindControl("cmd_EditRfi"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit RFI (Personal)','RFI');return false;")
            Else
                CType(e.Item.FindControl("cmd_EditRfi"), Image).Attributes.Add("onclick", "window.open('ProjectRFIDetailView.aspx?Page=Project&LogPage=Project&cancel=logsTab^^RFI&RFI_ID=" & strRFIID & "&createUserID=" & CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If

            If Session("ProjectSec")(54) = "0" And Session("gs_user_id") = CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value _
            Or (Session("ProjectSec")(55) = "0" And Session("gs_user_id") <> CType(e.Item.FindControl("hdnRFIuserid"), HiddenField).Value) Then
                ' A blocked delete returns false, so no delete postback reaches
                ' gridRFI_DeleteCommand.
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Edit RFI (Personal)','RFI');return false;")

            Else
                CType(e.Item.FindControl("cmd_deleteSlip"), Image).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    Private Sub clear_ctrls_notes()
        ' Only the start time, type text and description are reset. The entry date and contact
        ' stay for the next note.
        txt_Start.Text = ""
        txtType.Text = ""
        txtDescription.Text = ""
    End Sub

    Private Sub clear_ctrls_drawings()
        ' Only these four text boxes are reset. txtdate_issued and the hidden status id keep their
        ' values.
        txtdrawing_no.Text = ""
        txttitle.Text = ""
        txtlatestrev.Text = ""
        txtstatus.Text = ""
    End Sub

    Private Sub txtFilterRFITo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterRFITo.TextChanged
        Try
            ' Only the To box triggers an RFI refill; the due-date range needs both boxes.
            fp_FillGridRFI()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refills first, so DataSource is a fresh DataTable in the old SQL order. It then computes the
    ''' new sort with the same toggle and header loop as fp_Sort, saves it, and re-sorts that table
    ''' in memory through a DataView. The new order shows without a second query, and later fills
    ''' apply sortSubmittalsBy in SQL.
    ''' </summary>
    Private Sub gridsubmitals_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridsubmitals.SortCommand
        fp_FillGridSubmitals()

        Dim dt As DataTable
        Dim dv As DataView
        Dim _SortHeaders As String
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        ' Starts at column 1, like fp_Sort. The clicked column's CSS class decides the final
        ' direction; other sortable columns reset to NoSort.
        For HCId As Integer = 1 To gridsubmitals.Columns.Count - 1
            If gridsubmitals.Columns.Item(HCId).SortExpression = "" Then
                'No sort expression defined, typically buttons
            ElseIf e.SortExpression = gridsubmitals.Columns.Item(HCId).SortExpression Then
                If gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                Else
                    If gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " DESC"
                    Else
                        If gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC"
                            _SortHeaders = HCId & "|" & "gridHeaderSortASC"
                            Me.ViewState("sortBySubmittal") = e.SortExpression.ToString & " ASC"
                        Else
                            gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Else
                gridsubmitals.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        ' Saved under "ProjectSubmittalsSortOrder|<user id>" as "index|class|expression", the
        ' format fp_getGridSortOrder reads back.
        gf_WriteSettings("", "ProjectSubmittalsSortOrder|" & Session("gs_user_Id").ToString, _SortHeaders & "|" & Me.ViewState("sortBySubmittal"))
        Me.ViewState("sortSubmittalsBy") = Me.ViewState("sortBySubmittal")

        ' If the fill failed and DataSource is not a DataTable, TryCast gives Nothing and no
        ' rebind happens.
        dt = TryCast(gridsubmitals.DataSource, DataTable)
        If Not dt Is Nothing Then
            dv = New DataView(dt)
            dv.Sort = Me.ViewState("sortBySubmittal")
            gridsubmitals.DataSource = dv
            gridsubmitals.DataBind()
        End If
    End Sub

    Private Sub gridRFI_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridRFI.PageIndexChanged
        ' The new page index is set before the refill.
        gridRFI.CurrentPageIndex = e.NewPageIndex
        fp_FillGridRFI()
    End Sub

    ''' <summary>
    ''' Same refill-then-sort-in-memory flow as gridsubmitals_SortCommand, saving under
    ''' "ProjectRFISortOrder" and persisting the expression in ViewState("sortRFIBy").
    ''' </summary>
    Private Sub gridRFI_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridRFI.SortCommand
        fp_FillGridRFI()

        Dim dt As DataTable
        Dim dv As DataView
        Dim _SortHeaders As String
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByRfi") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        For HCId As Integer = 1 To gridRFI.Columns.Count - 1
            If gridRFI.Columns.Item(HCId).SortExpression = "" Then
                'No sort expression defined, typically buttons
            ElseIf e.SortExpression = gridRFI.Columns.Item(HCId).SortExpression Then
                If gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                Else
                    If gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sortByRfi") = e.SortExpression.ToString & " DESC"
                    Else
                        If gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC"
                            _SortHeaders = HCId & "|" & "gridHeaderSortASC"
                            Me.ViewState("sortByRfi") = e.SortExpression.ToString & " ASC"
                        Else
                            gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Else
                gridRFI.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        ' _SortHeaders stays unset when the clicked column's class is unrecognised. The saved
        ' value then has two parts, which fp_getGridSortOrder cannot split into three.
        gf_WriteSettings("", "ProjectRFISortOrder|" & Session("gs_user_Id").ToString, _SortHeaders & "|" & Me.ViewState("sortByRfi"))
        Me.ViewState("sortRFIBy") = Me.ViewState("sortByRfi")

        dt = TryCast(gridRFI.DataSource, DataTable)
        If Not dt Is Nothing Then
            dv = New DataView(dt)
            dv.Sort = Me.ViewState("sortByRfi")
            gridRFI.DataSource = dv
            gridRFI.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Same flow for drawings. The saved key is "ProjectDrawingsSortOrder", and the expression is
    ''' kept in ViewState("sortDrawingsBy") for later SQL fills.
    ''' </summary>
    Private Sub gridDrawing_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridDrawing.SortCommand
        fp_FillGridDrawings()

        Dim dt As DataTable
        Dim dv As DataView
        Dim _SortHeaders As String
        If Me.ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression.ToString
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        For HCId As Integer = 1 To gridDrawing.Columns.Count - 1
            If gridDrawing.Columns.Item(HCId).SortExpression = "" Then
                'No sort expression defined, typically buttons
            ElseIf e.SortExpression = gridDrawing.Columns.Item(HCId).SortExpression Then
                If gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                Else
                    If gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        _SortHeaders = HCId & "|" & "gridHeaderSortDESC"
                        Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " DESC"
                    Else
                        If gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderSortASC"
                            _SortHeaders = HCId & "|" & "gridHeaderSortASC"
                            Me.ViewState("sortByDrawing") = e.SortExpression.ToString & " ASC"
                        Else
                            gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Else
                gridDrawing.Columns.Item(HCId).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        gf_WriteSettings("", "ProjectDrawingsSortOrder|" & Session("gs_user_Id").ToString, _SortHeaders & "|" & Me.ViewState("sortByDrawing"))
        Me.ViewState("sortDrawingsBy") = Me.ViewState("sortByDrawing")

        dt = TryCast(gridDrawing.DataSource, DataTable)
        If Not dt Is Nothing Then
            dv = New DataView(dt)
            ' The in-memory sort uses the same expression text that later goes after ORDER By.
            dv.Sort = Me.ViewState("sortByDrawing")
            gridDrawing.DataSource = dv
            gridDrawing.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Get GridSortOrder
    ''' </summary>
    ''' <param name="grid_name">Gridname</param>
    ''' <param name="pParam">Parameter name.</param>
    Private Sub fp_getGridSortOrder(ByVal grid_name As WebControls.DataGrid, ByVal pParam As String)
        ' Restores a grid's saved sort for the current user. The stored value is
        ' "headerIndex|cssClass|sortExpression". For example, "3|gridHeaderSortASC|create_date
        ' ASC" sets the ViewState key to "create_date ASC" and gives column 3 the ASC header
        ' class, so the next click continues the toggle from there.
        Dim _OrderStr As String
        Dim _UserId As String = ""
        Dim _Header_Order As Integer
        Dim drawings_Header_Order As Integer
        Dim drawing_Column_Index As Integer
        Try
            ' The key is "<pParam>|<user id>", the same key the sort handlers write with
            ' gf_WriteSettings.
            _OrderStr = gf_GetSettings(_UserId, pParam & "|" + Session("gs_user_Id"), "", "String")
            Select Case pParam
                Case "ProjectNotesSortOrder"
                    ' With nothing saved, each grid defaults to "description ASC".
                    If _OrderStr = "" Then
                        Me.ViewState("sortNotesBy") = "description ASC"
                    Else
                        ' A value with fewer than three parts throws here. The empty Catch then
                        ' leaves the ViewState key unset, and the fill runs without ORDER BY.
                        Me.ViewState("sortNotesBy") = _OrderStr.Split("|")(2)
                        _Header_Order = _OrderStr.Split("|")(0)
                        grid_name.Columns.Item(_Header_Order).HeaderStyle.CssClass = _OrderStr.Split("|")(1)
                    End If
                Case "ProjectSubmittalsSortOrder"
                    If _OrderStr = "" Then
                        Me.ViewState("sortSubmittalsBy") = "description ASC"
                    Else
                        Me.ViewState("sortSubmittalsBy") = _OrderStr.Split("|")(2)
                        _Header_Order = _OrderStr.Split("|")(0)
                        grid_name.Columns.Item(_Header_Order).HeaderStyle.CssClass = _OrderStr.Split("|")(1)
                    End If
                Case "ProjectDrawingsSortOrder"
                    If _OrderStr = "" Then
                        Me.ViewState("sortDrawingsBy") = "description ASC"
                    Else
                        Me.ViewState("sortDrawingsBy") = _OrderStr.Split("|")(2)
                        drawings_Header_Order = _OrderStr.Split("|")(0)
                        grid_name.Columns.Item(drawings_Header_Order).HeaderStyle.CssClass = _OrderStr.Split("|")(1)
                    End If
                Case "ProjectRFISortOrder"
                    If _OrderStr = "" Then
                        Me.ViewState("sortRFIBy") = "description ASC"
                    Else
                        Me.ViewState("sortRFIBy") = _OrderStr.Split("|")(2)
                        ' The RFI branch uses the RFI grid passed as grid_name, even though the
                        ' index variable carries a drawing name.
                        drawing_Column_Index = _OrderStr.Split("|")(0)
                        grid_name.Columns.Item(drawing_Column_Index).HeaderStyle.CssClass = _OrderStr.Split("|")(1)
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub

End Class
