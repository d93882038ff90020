Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.UI.WebControls
''' <summary>
''' Code-behind for the contact log page, which shows four grids (notes, submittals, drawings and
''' RFIs) for the contact id held in Session("ContactId"). Page_Load loads the data, each grid has
''' its own filter dropdowns and date boxes, and the handlers below rebuild a grid through
''' fp_fillgrid whenever one of its filters, pages, sorts or delete commands fires. Per-user rights
''' come from the array stored in Session("SecContact"), which many methods index by fixed
''' positions.
''' </summary>
Public Class Contact_Log
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared SQL text buffer used by the filter-fill and autocomplete methods; fp_fillgrid
    ''' declares a local of the same name, so grid queries never touch this field.
    ''' </summary>
    Dim ls_sql As String = ""

    ''' <summary>
    ''' Checks the session, registers client values and picks the starting panel, then either builds
    ''' everything on first load or refreshes one grid when a client script posts back with a known
    ''' event target name.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session marker no longer matches the current session id, the page writes a
        ' timeout message and Response.End stops the request, so none of the steps below run.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False 'Fix for Infinite scrolling due to hidden relocate to extender
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Hidden fields give client script the product flavor and mode without another request.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' The InnerLink query value selects which grid div the client shows first; the value is
        ' trimmed before comparison, and a value matching none of the four names leaves
        ' hdnShowSelectedDiv untouched.
        If Not Request.QueryString("InnerLink") Is Nothing And Not Request.QueryString("InnerLink") Is String.Empty Then
            If Request.QueryString("InnerLink").Trim = "pnlNotes" Then
                hdnShowSelectedDiv.Value = "div_grid_notes"
            ElseIf Request.QueryString("InnerLink").Trim = "pnlSubmitals" Then
                hdnShowSelectedDiv.Value = "div_grid_submittals"
            ElseIf Request.QueryString("InnerLink").Trim = "pnlDrawing" Then
                hdnShowSelectedDiv.Value = "div_grid_drawings"
            ElseIf Request.QueryString("InnerLink").Trim = "pnlRFI" Then
                hdnShowSelectedDiv.Value = "div_grid_RFI"
            End If
        End If

        ' Date handling runs here in Load so that every event handler later in the request reads
        ' date text after gf_RemoveFormat has processed it.
        AOCulture.gf_AddDateFormatInfo(Me)

        ' These nine date boxes are the same nine that Page_PreRender passes to gf_ApplyFormat, so
        ' any date box added to the page needs to go in both lists.
        AOCulture.gf_RemoveFormat(AOCulture.Format.Date, date_notes,
                        datefrom_filter_drawing, datefrom_filter_RFI,
                        datefrom_notesflter, dateFrom_filter_sub,
                        dateto_filter_drawing, dateto_filter_RFI,
                        dateto_filter_sub, dateTo_Notesfilter)

        ' First request only: load rights, set the default note date, restore each grid's saved
        ' sort, then bind grids, autocomplete lists and filters.
        If Not Page.IsPostBack Then
            ' The rights arrays are stored in Session so later postbacks and the row-bound
            ' handlers can check them without reloading.
            Session("NotesSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Notes)
            HttpContext.Current.Session("SecContact") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Contacts) 'security
            ' When a client date was captured in the session, its date part becomes the default
            ' note date; otherwise the server's current date is used.
            If Not Session("ClientDate") Is Nothing Then
                date_notes.Text = CStr(Session("ClientDate").Date)
            Else
                date_notes.Text = CStr(Date.Today)
            End If
            'Display last applied sort order for notes gridview
            fp_getGridSortOrder(grid_notes, "ContactNotesSortOrder")
            ' fp_getGridSortOrder must run before each fp_fillgrid call, because fp_fillgrid reads
            ' the sort key it writes to ViewState to build the ORDER BY clause.
            fp_fillgrid(grid_notes)
            'Display last applied sort order for Drawing gridview
            fp_getGridSortOrder(grid_Drawings, "ContactDrawingsSortOrder")
            fp_fillgrid(grid_Drawings)
            'Display last applied sort order for Submittal gridview
            fp_getGridSortOrder(grid_Submittals, "ContactSubmittalsSortOrder")
            fp_fillgrid(grid_Submittals)
            'Display last applied sort order for RFI gridview
            fp_getGridSortOrder(grid_RFI, "ContactRFISortOrder")
            fp_fillgrid(grid_RFI)
            ' Loads the autocomplete lists into Session under the keys that fp_AddAttributes
            ' passes to the client GetItems calls.
            fp_GetDatForAjaxSearch()
            ' Filters are filled after the grids are bound; on this first pass every filter is
            ' empty, so the grids start unfiltered.
            fp_FillNotesFilters()
            fp_FillDrawingFilters()
            fp_FillRFIFilters()
            fp_FillSubmittalFilters()
            fp_fillActiveProjects()
            ' Records that the user viewed this contact's log page, keyed by the current contact
            ' id.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Contacts, "Contact_Log", CStr(Session("Contactid")))
        Else
            ' postEventSourceID is the page's event target field, so client script can post back
            ' with a plain name such as "Notes" or "RFI" to rebind a single grid or reload one
            ' filter set; postbacks raised by controls fall through here and are handled by their
            ' own event handlers.
            Select Case Me.Page.Request.Params.Get(postEventSourceID)

                Case "loadsubmfilters"
                    fp_FillSubmittalFilters()
                Case "loaddrawfilters"
                    fp_FillDrawingFilters()
                Case "Notes"
                    fp_fillgrid(grid_notes)
                Case "Submittal"
                    fp_fillgrid(grid_Submittals)
                Case "Drawing"
                    fp_fillgrid(grid_Drawings)
                Case "RFI"
                    fp_fillgrid(grid_RFI)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Binds ddlAssignProject to the active projects linked to the current contact and records a
    ''' default project in hdn_project_Id.
    ''' </summary>
    Private Sub fp_fillActiveProjects()
        Dim ls_sqlActiveProjects As String
        Dim ldt_projects As DataTable
        ls_sqlActiveProjects = "SELECT p.project_name,p.project_id,p.project_number FROM project p " _
                               & "INNER JOIN Project_contact pc on p.project_id=pc.project_id " _
                               & "where p.status='Active'" _
                               & " AND pc.contact_id='" & Session("ContactId") & "'"
        ldt_projects = New DataTable
        ldt_projects = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sqlActiveProjects)
        Dim ldr_row As DataRow
        ' When the query returns nothing, the dropdown is not bound at all and hdn_project_Id
        ' keeps its previous value.
        If Not ldt_projects Is Nothing AndAlso ldt_projects.Rows.Count > 0 Then
            ' A contact linked to exactly one active project gets that project preselected in the
            ' hidden field; with two or more projects the field is cleared so the user has to
            ' choose.
            If ldt_projects.Rows.Count = 1 Then
                hdn_project_Id.Value = ldt_projects.Rows(0).Item("project_id").ToString
            Else
                hdn_project_Id.Value = ""
            End If
            ' A blank first row is inserted by position: Item(0) is project_name and Item(1) is
            ' project_id, following the SELECT column order, and Guid.Empty fills the id so the
            ' typed column accepts the row.
            ldr_row = ldt_projects.NewRow
            ldr_row.Item(0) = ""
            ldr_row.Item(1) = System.Guid.Empty
            ldt_projects.Rows.InsertAt(ldr_row, 0)
            ddlAssignProject.DataSource = ldt_projects
            ddlAssignProject.DataTextField = "project_name"
            ddlAssignProject.DataValueField = "project_id"
            ddlAssignProject.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Fills three session lists used by client autocompletion; each row has a single ID column
    ''' whose parts are joined by " |. ".
    ''' </summary>
    Private Sub fp_GetDatForAjaxSearch()
        ' Rows start with the project number, so typed input matches on numbers; a number "P-12"
        ' and name "Tower" produce "P-12 |. <project guid> |. P-12: Tower".
        ls_sql = "SELECT p.project_number + ' |. ' +  CAST(p.project_id AS VARCHAR(100)) + ' |. ' +   p.project_number + ': ' + p.project_name as ID From Project "
        ' Only active projects where the current user is an active member (flag_active=1) are
        ' offered.
        ls_sql = ls_sql & " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString & "' "
        ls_sql = ls_sql & " AND pm.flag_active=1 ;"
        Session("Project_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
        ' Same list as above, but each row starts with the project name so that typed input
        ' matches on names.
        ls_sql = "SELECT p.project_name + ' |. ' + CAST(p.project_id AS VARCHAR(100)) + ' |. ' + p.project_number + ': ' + p.project_name as ID From Project "
        ls_sql = ls_sql & " p INNER JOIN project_member pm ON p.project_id = pm.project_id WHERE p.status='Active' AND pm.user_id='" & Session("gs_user_id").ToString & "' "
        ls_sql = ls_sql & " AND pm.flag_active=1 ;"

        Session("Projectname_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

        ' Entries of value list 7, sorted by the combined ID text, which begins with the
        ' description.
        ls_sql = "SELECT description + ' |. ' + CAST(vl_values_id AS VARCHAR(100)) as ID FROM value_lists_values  where vl_id = 7 order by ID;"
        Session("Type_ajax_notes") = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, 0, DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)

    End Sub
    ''' <summary>
    ''' Rebuilds the three notes filter dropdowns (creator, project, note type) from notes linked to
    ''' the current contact and limited to the client id in gs_ol_client.
    ''' </summary>
    Private Sub fp_FillNotesFilters()
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ' DISTINCT over name and id returns each creator once, sorted by name.
            ls_sql = "SELECT DISTINCT U.clc_user_name,N.created_by_id FROM 	note N " _
                    & "	INNER JOIN [user_table] U " _
                    & "	ON N.created_by_id = U.user_id " _
                    & "	INNER JOIN note_contact NC " _
                    & "	ON N.note_id = NC.note_id " _
                    & "	WHERE " _
                    & "	NC.contact_id = '" & Session("ContactId").ToString & "' " _
                     & " AND N.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY U.clc_user_name ASC"

            dd_byfilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_byfilter_notes.DataValueField = "created_by_id"
            dd_byfilter_notes.DataTextField = "clc_user_name"
            dd_byfilter_notes.DataBind()
            ' A blank item is inserted at index 0 after binding; fp_fillgrid treats an empty
            ' selection as "no filter", so this item is what turns the filter off.
            dd_byfilter_notes.Items.Insert(CInt("0"), "")

            ' The INNER JOIN to project follows the LEFT JOIN to note_project, so notes with no
            ' project row add nothing to this list.
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name AS project,P.project_id FROM note N INNER JOIN note_contact NC" _
                    & "	ON N.note_id = NC.note_id" _
                    & " LEFT JOIN note_project NP" _
                    & "	ON N.note_id = NP.note_id" _
                    & " INNER JOIN project P " _
                    & " ON NP.project_id = P.project_id" _
                    & " WHERE NC.contact_id = '" & Session("ContactId").ToString & "' AND N.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY P.project_number + ': ' + P.project_name ASC "

            dd_projectfilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_projectfilter_notes.DataValueField = "project_id"
            dd_projectfilter_notes.DataTextField = "project"
            dd_projectfilter_notes.DataBind()
            dd_projectfilter_notes.Items.Insert(CInt("0"), "")

            ' Note types come from value_lists_values through pref_note_type_id, so only types
            ' actually used on this contact's notes appear.
            ls_sql = "SELECT DISTINCT VLV.description, VLV.vl_values_id FROM note N INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id" _
                     & " INNER JOIN note_contact NC ON N.note_id = NC.note_id WHERE " _
                     & "	NC.contact_id = '" & Session("ContactId").ToString & "' AND " _
                     & "	N.ol_client_id = " & CInt(Session("gs_ol_client")) _
                     & " 	ORDER BY VLV.description ASC "

            dd_typefilter_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_typefilter_notes.DataValueField = "vl_values_id"
            dd_typefilter_notes.DataTextField = "description"
            dd_typefilter_notes.DataBind()
            dd_typefilter_notes.Items.Insert(CInt("0"), "")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the submittal status, type and project filter dropdowns from submittals linked to
    ''' the current contact within the current client id.
    ''' </summary>
    Private Sub fp_FillSubmittalFilters()
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM submittal S" _
                      & " LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id" _
                      & " INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id" _
                      & " INNER JOIN value_lists_values VLV ON S.status_id = VLV.vl_values_id" _
                      & " WHERE " _
                      & "	SC.contact_id = '" & Session("ContactId").ToString & "' " _
                       & " AND S.ol_client_id = " & CInt(Session("gs_ol_client")) _
                      & " ORDER BY VLV.description ASC	"

            dd_Status_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Status_filter_sub.DataValueField = "vl_values_id"
            dd_Status_filter_sub.DataTextField = "description"
            dd_Status_filter_sub.DataBind()
            dd_Status_filter_sub.Items.Insert(CInt("0"), "")

            ' The type dropdown's value field is S.submittal_type_id, which equals
            ' VLV.vl_values_id through the join, so fp_fillgrid can compare it straight against
            ' submittal_type_id.
            ls_sql = "SELECT DISTINCT VLV.description,S.submittal_type_id FROM submittal S LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id" _
                     & " INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id INNER JOIN value_lists_values VLV ON S.submittal_type_id = VLV.vl_values_id" _
                      & " WHERE SC.contact_id = '" & Session("ContactId").ToString & "' " _
                       & " AND S.ol_client_id = " & CInt(Session("gs_ol_client")) _
                      & " ORDER BY VLV.description ASC"

            dd_type_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_type_filter_sub.DataValueField = "submittal_type_id"
            dd_type_filter_sub.DataTextField = "description"
            dd_type_filter_sub.DataBind()
            dd_type_filter_sub.Items.Insert(CInt("0"), "")

            ' As with notes, the INNER JOIN to project drops submittals that have no project link,
            ' so only linked projects are listed.
            ls_sql = "SELECT 	DISTINCT P.project_number + ': ' + P.project_name AS project,SP.project_id FROM submittal S" _
                    & " LEFT JOIN submittal_project SP ON S.submittal_id = SP.submittal_id" _
                    & " INNER JOIN submittal_contact SC ON S.submittal_id = SC.submittal_id" _
                    & " INNER JOIN project P ON SP.project_id = P.project_id" _
                    & " WHERE SC.contact_id = '" & Session("ContactId").ToString & "' " _
                     & " AND S.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY P.project_number + ': ' + P.project_name ASC"

            dd_project_filter_sub.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_sub.DataValueField = "project_id"
            dd_project_filter_sub.DataTextField = "project"
            dd_project_filter_sub.DataBind()
            dd_project_filter_sub.Items.Insert(CInt("0"), "")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the drawing creator, project and status filter dropdowns from drawings linked to
    ''' the current contact within the current client id.
    ''' </summary>
    Private Sub fp_FillDrawingFilters()
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ' The INNER JOIN to drawing_project here means only creators of drawings that have a
            ' project link are listed.
            ls_sql = "SELECT 	DISTINCT U.clc_user_name ,D.created_by_id FROM drawing D " _
                    & " INNER JOIN [user_table] U ON D.created_by_id = U.user_id" _
                    & " INNER JOIN drawing_project DP ON D.drawing_id = DP.drawing_id" _
                    & " INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id" _
                    & " WHERE DC.contact_id =  '" & Session("ContactId").ToString & "' " _
                     & " AND D.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY u.clc_user_name ASC	"

            dd_by_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_by_filter_drawing.DataValueField = "created_by_id"
            dd_by_filter_drawing.DataTextField = "clc_user_name"
            dd_by_filter_drawing.DataBind()
            dd_by_filter_drawing.Items.Insert(CInt("0"), "")

            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name AS project,P.project_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id" _
                     & " INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN project P ON DP.project_id = P.project_id	WHERE DC.contact_id = '" & Session("ContactId").ToString & "' AND D.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY P.project_number + ': ' + P.project_name ASC"


            dd_project_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_drawing.DataValueField = "project_id"
            dd_project_filter_drawing.DataTextField = "project"
            dd_project_filter_drawing.DataBind()
            dd_project_filter_drawing.Items.Insert(CInt("0"), "")

            ' The status query is built by appending to ls_sql; its first assignment replaces the
            ' project query text that was held there.
            ls_sql = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id "
            ls_sql += "INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id INNER JOIN value_lists_values VLV ON D.status_id = VLV.vl_values_id "
            ls_sql += "WHERE DC.contact_id = '" & Session("ContactId").ToString & "' AND D.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & "	ORDER BY VLV.description ASC"

            dd_Status_filter_drawing.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_Status_filter_drawing.DataValueField = "vl_values_id"
            dd_Status_filter_drawing.DataTextField = "description"
            dd_Status_filter_drawing.DataBind()
            dd_Status_filter_drawing.Items.Insert(CInt("0"), "")

        End If

    End Sub
    ''' <summary>
    ''' Fills the single RFI filter, the project dropdown, from RFIs linked to the current contact
    ''' and the current client id.
    ''' </summary>
    Private Sub fp_FillRFIFilters()
        If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
            ls_sql = "SELECT DISTINCT P.project_number + ': ' + P.project_name as project, P.project_id FROM 	rfi R" _
                    & " LEFT JOIN rfi_project RP ON R.rfi_id = RP.rfi_id" _
                    & " INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id" _
                    & " INNER JOIN project P ON RP.project_id = P.project_id" _
                    & " WHERE RC.contact_id = '" & Session("ContactId").ToString & "' " _
                     & " AND R.ol_client_id = " & CInt(Session("gs_ol_client")) _
                    & " ORDER BY P.project_number + ': ' + P.project_name ASC"

            dd_project_filter_RFI.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            dd_project_filter_RFI.DataValueField = "project_id"
            dd_project_filter_RFI.DataTextField = "project"
            dd_project_filter_RFI.DataBind()
            dd_project_filter_RFI.Items.Insert(CInt("0"), "")
        End If
    End Sub
    ''' <summary>
    ''' Wires client-side behavior onto the notes entry boxes and turns the rights array into hidden
    ''' flags; it runs from Page_PreRender, so it applies on every request, including postbacks.
    ''' </summary>
    Private Sub fp_AddAttributes()
        txt_description_notes.Attributes.Add("autocomplete", "off")
        ' Each autocomplete box clears itself when its text contains "[" and then calls GetItems
        ' with the session key loaded by fp_GetDatForAjaxSearch; the key names must match exactly.
        txt_type_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Type_ajax_notes',false)")
        txt_type_notes.Attributes.Add("autocomplete", "off")
        txt_type_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Type_ajax_notes',false);")
        txt_project_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax_notes',false)")
        txt_project_notes.Attributes.Add("autocomplete", "off")
        txt_project_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Project_ajax_notes',false)")
        txt_Proj_Name_notes.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax_notes',false)")
        txt_Proj_Name_notes.Attributes.Add("autocomplete", "off")
        txt_Proj_Name_notes.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'Projectname_ajax_notes',false)")

        txt_type_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_type_notes.ToolTip = "Type"
        txt_project_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_project_notes.ToolTip = "Project No"
        txt_Proj_Name_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_Proj_Name_notes.ToolTip = "Project Name"
        txt_description_notes.Attributes.Add("onclick", "javascript:changeColor(this);")
        txt_description_notes.ToolTip = "(Enter Description Here)"


        ' Without a "1" at position 7 the add button shows a security message and returns false,
        ' so the click never posts back; this check runs only in the browser.
        If HttpContext.Current.Session("SecContact")(7).ToString <> "1" Then
            bt_add.Attributes.Add("onclick", "javascript: ShowSecurityMessage('Create','Notes');return false;")
        End If

        ' The four hidden flags carry positions 7, 13, 19 and 25 of the rights array to client
        ' script as "True"/"False" strings for the notes, drawing, submittal and RFI create
        ' actions.
        If HttpContext.Current.Session("SecContact")(7).ToString = "1" Then
            hdnCanCreateNotes.Value = "True"
        Else
            hdnCanCreateNotes.Value = "False"
        End If
        If HttpContext.Current.Session("SecContact")(13).ToString = "1" Then
            hdnCanCreateDra.Value = "True"
        Else
            hdnCanCreateDra.Value = "False"
        End If
        If HttpContext.Current.Session("SecContact")(19).ToString = "1" Then
            hdnCanCreateSub.Value = "True"
        Else
            hdnCanCreateSub.Value = "False"
        End If
        If HttpContext.Current.Session("SecContact")(25).ToString = "1" Then
            hdnCanCreateRFi.Value = "True"
        Else
            hdnCanCreateRFi.Value = "False"
        End If

    End Sub
    ''' <summary>
    ''' Builds and runs the query for the given grid, chosen by its ID, from the current contact,
    ''' that grid's filter controls, the rights array and the sort saved in ViewState, then binds
    ''' the result.
    ''' </summary>
    Private Sub fp_fillgrid(ByVal grid As GridView)
        Dim StartDate As String
        Dim EndDate As DateTime
        Dim ls_temp As String
        Dim ls_sql As String = ""
        ls_temp = ""

        Select Case grid.ID
            Case "grid_notes"
                ' Each branch runs only when a contact id is present in the session; for an
                ' unknown grid ID nothing is bound.
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    ' N.create_date is selected in full, and the time part is also returned as
                    ' hh:mm:ss text through CONVERT style 108.
                    ls_sql = "SELECT 	N.note_id,NP.project_id, N.create_date, N.created_by_id as created_by, "

                    ls_sql &= "CONVERT(VARCHAR(8),N.create_date,108) as create_time,"

                    ls_sql &= "U.clc_user_name,N.pref_note_type_id as note_type,N.clc_note_type,P.project_number,P.project_name,cast(N.note_comment as nvarchar(max)) as note_description, " _
                            & "NP.note_project_id, NC.note_contact_id " _
                            & "FROM note N LEFT JOIN note_project NP " _
                            & "ON N.note_id = NP.note_id " _
                            & " LEFT JOIN project P" _
                            & " ON NP.project_id = P.project_id " _
                            & "INNER JOIN note_contact NC ON N.note_id = NC.note_id " _
                            & "INNER JOIN user_table u on N.created_by_id=u.user_id " _
                            & "WHERE NC.contact_id ='" & Session("ContactId").ToString & "' "

                    ' The start date goes into the SQL as the typed text with quotes doubled, so
                    ' how it is read as a date is decided by the database; a missing start date
                    ' falls back to a fixed early literal.
                    If Not String.IsNullOrEmpty(datefrom_notesflter.Text) Then
                        StartDate = datefrom_notesflter.Text.Replace("'", "''")
                    Else
                        StartDate = "01/01/1990"
                    End If
                    ' The end date is pushed forward one day so that BETWEEN covers the whole of
                    ' the chosen day: a To date of day D becomes midnight at the start of D+1.
                    ' Text that does not convert to a date throws here, and this method does not
                    ' catch it.
                    If Not String.IsNullOrEmpty(dateTo_Notesfilter.Text) Then
                        EndDate = dateTo_Notesfilter.Text
                        Dim dtq As Date
                        dtq = DateAdd(DateInterval.Day, 1, EndDate)
                        EndDate = dtq
                    Else
                        ' With no To date, the fixed far-future literal is converted with the
                        ' current culture, so the upper bound stays open.
                        EndDate = "01/01/2200"
                    End If
                    ' The end bound is always written as invariant yyyy-MM-ddTHH:mm:ss text,
                    ' whatever the display culture.
                    ls_sql = ls_sql & " AND N.create_date BETWEEN '" & StartDate & "' AND '" & EndDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"

                    'Filter By Name
                    If Not dd_byfilter_notes.SelectedItem Is Nothing AndAlso Not dd_byfilter_notes.SelectedItem.Text = "" Then
                        ls_sql = ls_sql & " AND U.clc_user_name = '" & dd_byfilter_notes.SelectedItem.Text.Replace("'", "''") & "' "
                    End If

                    'Filter By Project
                    If dd_projectfilter_notes.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND NP.project_id = '" & dd_projectfilter_notes.SelectedValue.Replace("'", "''") & "' "
                    End If

                    'Filter By Notes Type
                    If dd_typefilter_notes.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND N.pref_note_type_id = '" & dd_typefilter_notes.SelectedValue.Replace("'", "''") & "' "
                    End If

                    ' Without a "1" at position 10 of the rights array, the grid shows only notes
                    ' created by the current user.
                    If Session("SecContact")(10).ToString <> "1" Then
                        ls_sql = ls_sql & " AND N.created_by_id = '" & Session("gs_user_id").ToString & "'"
                    End If
                    ' The saved sort text, such as "note_description ASC", is appended exactly as
                    ' stored, so it must name a column or alias of this SELECT or the query fails.
                    If Not Me.ViewState("sortNotesBy") Is Nothing Then
                        ls_sql += " ORDER BY  " & Me.ViewState("sortNotesBy") & ""
                    End If

                    ' The grid's DataSource is left set after binding; the sorting handlers read
                    ' it back as a DataTable to sort it again in memory.
                    grid_notes.DataSource = Nothing
                    grid_notes.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), ls_sql)
                    grid_notes.DataBind()

                End If
                ' ls_temp only holds the empty-grid message text; nothing in this method uses it
                ' after assignment.
                ls_temp = "No notes for this contact!"
            Case "grid_Submittals"
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    ' The submittal date filter and the grid both use the linked event row's
                    ' event_date; submittals with no event row drop out because of the INNER JOIN.
                    ls_sql = "SELECT S.submittal_id, E.event_date, S.created_by_id, P.project_number as clc_project_number,P.project_name as clc_project_name, S.submittal_type_id, S.csi_nr, S.clc_event_description, S.status_id , SP.project_id FROM submittal S "
                    ls_sql = ls_sql & " LEFT JOIN submittal_project SP"
                    ls_sql = ls_sql & " ON S.submittal_id = SP.submittal_id"
                    ls_sql = ls_sql & " LEFT JOIN project P"
                    ls_sql = ls_sql & " ON SP.project_id = P.project_id"
                    ls_sql = ls_sql & " INNER JOIN submittal_contact SC"
                    ls_sql = ls_sql & " ON S.submittal_id = SC.submittal_id"
                    ls_sql = ls_sql & " INNER JOIN event E ON S.submittal_id = E.submittal_id" _
                    & " WHERE SC.contact_id ='" & Session("ContactId").ToString & "'"

                    ' CInt throws when gs_ol_client is missing or not numeric, before any query
                    ' runs.
                    ls_sql = ls_sql & " AND S.ol_client_id = " & CInt(Session("gs_ol_client"))

                    'filter by submittal type
                    If dd_type_filter_sub.SelectedValue <> "" Then
                        ' Type, status and project filters each add a clause only when their
                        ' dropdown holds a non-blank value; any combination can be active at once.
                        ls_sql = ls_sql & "	AND	S.submittal_type_id = '" & dd_type_filter_sub.SelectedValue.Replace("'", "''") & "'"
                    End If

                    'filter by submittal status 
                    If dd_Status_filter_sub.SelectedValue <> "" Then
                        ls_sql = ls_sql & "	AND	S.status_id = '" & dd_Status_filter_sub.SelectedValue.Replace("'", "''") & "'"
                    End If
                    'filter by project
                    If dd_project_filter_sub.SelectedValue <> "" Then
                        ls_sql = ls_sql & "	AND	SP.project_id = '" & dd_project_filter_sub.SelectedValue.Replace("'", "''") & "'"
                    End If
                    '  filter by Date
                    If Not String.IsNullOrEmpty((dateFrom_filter_sub.Text)) Then
                        StartDate = dateFrom_filter_sub.Text.Replace("'", "''")
                    Else
                        StartDate = "01/01/1990"
                    End If
                    If Not String.IsNullOrEmpty((dateto_filter_sub.Text)) Then
                        EndDate = dateto_filter_sub.Text
                        Dim dtq As Date
                        dtq = DateAdd(DateInterval.Day, 1, EndDate)
                        EndDate = dtq
                    Else
                        EndDate = "01/01/2200"
                    End If
                    ' Both values are set on every path above, so the date clause is always added,
                    ' using the open-ended defaults when the boxes are empty.
                    If EndDate.ToString <> "" And StartDate <> "" Then
                        ls_sql = ls_sql & "	AND	E.event_date BETWEEN" & " '" & StartDate & "' AND '" & EndDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
                    End If
                    ' Position 22 of the rights array decides whether other users' submittals are
                    ' shown; without a "1" only the current user's appear.
                    If Session("SecContact")(22).ToString <> "1" Then
                        ls_sql = ls_sql & " AND S.created_by_id = '" & Session("gs_user_id").ToString & "'"
                    End If
                    If Not Me.ViewState("sortSubmittalsBy") Is Nothing Then
                        ls_sql += " ORDER BY  " & Me.ViewState("sortSubmittalsBy") & ""
                    End If
                    grid_Submittals.DataSource = Nothing
                    ' This call passes a page index, DataRowType.Anyrows and the session's
                    ' MaximumRecords to gf_GetDataTable, while the notes grid uses
                    ' gf_GetDataTable2 without them.
                    grid_Submittals.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, CShort(grid_notes.PageIndex), DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
                    grid_Submittals.DataBind()
                End If
                ls_temp = "No submittals for this contact!"
            Case "grid_Drawings"
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    ' Drawing status text comes from a LEFT JOIN to value_lists_values, so
                    ' drawings with no matching status still appear with an empty description.
                    ls_sql = "SELECT D.drawing_id, D.drawing_nr, P.project_number as clc_project_number,P.project_name as clc_project_name, D.title, D.status_id, VLV.description, D.date_issued, DP.project_id, "
                    ls_sql &= "D.created_by_id FROM drawing D LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id INNER JOIN drawing_contact DC ON D.drawing_id = DC.drawing_id"
                    ls_sql = ls_sql & " LEFT JOIN project P"
                    ls_sql = ls_sql & " ON DP.project_id = P.project_id"
                    ls_sql = ls_sql & " LEFT JOIN value_lists_values VLV"
                    ls_sql = ls_sql & " ON D.status_id=VLV.vl_values_id"
                    ls_sql = ls_sql & "  WHERE" _
                    & " DC.contact_id = '" & Session("ContactId").ToString & "' " _
                    & " AND D.ol_client_id = " & CInt(Session("gs_ol_client")) & ""

                    If dd_Status_filter_drawing.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND	D.status_id = '" & dd_Status_filter_drawing.SelectedValue.Replace("'", "''") & "'"
                    End If
                    ' The drawing creator filter compares by created_by_id, unlike the notes
                    ' creator filter, which compares by name.
                    If dd_by_filter_drawing.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND D.created_by_id = '" & dd_by_filter_drawing.SelectedValue.Replace("'", "''") & "'"
                    End If
                    If dd_project_filter_drawing.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND DP.project_id = '" & dd_project_filter_drawing.SelectedValue.Replace("'", "''") & "'"
                    End If
                    If Not String.IsNullOrEmpty((datefrom_filter_drawing.Text)) Then
                        StartDate = datefrom_filter_drawing.Text.Replace("'", "''")
                    Else
                        StartDate = "01/01/1990"
                    End If
                    If Not String.IsNullOrEmpty(dateto_filter_drawing.Text) Then
                        EndDate = dateto_filter_drawing.Text
                        Dim dtq As Date
                        dtq = DateAdd(DateInterval.Day, 1, EndDate)
                        EndDate = dtq
                    Else
                        EndDate = "01/01/2200"
                    End If
                    ' Drawings are filtered on date_issued with the same open-ended default bounds
                    ' and one-day end extension as the other grids.
                    ls_sql = ls_sql & " AND D.date_issued BETWEEN '" & StartDate & "' AND '" & EndDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
                    ' Position 16 of the rights array decides whether other users' drawings are
                    ' shown.
                    If Session("SecContact")(16).ToString <> "1" Then
                        ls_sql = ls_sql & " AND D.created_by_id = '" & Session("gs_user_id").ToString & "'"
                    End If
                    If Not Me.ViewState("sortDrawingsBy") Is Nothing Then
                        ls_sql += " ORDER BY  " & Me.ViewState("sortDrawingsBy") & ""
                    End If
                    grid_Drawings.DataSource = Nothing
                    grid_Drawings.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, CShort(grid_notes.PageIndex), DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
                    grid_Drawings.DataBind()
                End If
                ls_temp = "No drawings for this contact!"
            Case "grid_RFI"
                If Not Session("ContactId") Is Nothing OrElse Session("ContactId") & "" <> "" Then
                    ' Description is cast to nvarchar(max) in the SELECT, and the event join
                    ' limits the grid to RFIs that have an event row.
                    ls_sql = " SELECT R.rfi_id, E.event_date,RP.project_id, P.project_number,P.project_name, cast(R.description as nvarchar(max)) AS description, R.created_by_id FROM rfi R LEFT JOIN rfi_project RP"
                    ls_sql = ls_sql & " ON R.rfi_id = RP.rfi_id INNER JOIN rfi_contact RC ON R.rfi_id = RC.rfi_id LEFT JOIN project P on RP.project_id = P.project_id INNER JOIN event E ON R.rfi_id = E.rfi_id"
                    ls_sql = ls_sql & " WHERE RC.contact_id ='" & Session("ContactId").ToString & "' " _
                    & " AND R.ol_client_id =  " & CInt(Session("gs_ol_client")) & ""

                    If dd_project_filter_RFI.SelectedValue <> "" Then
                        ls_sql = ls_sql & " AND RP.project_id = '" & dd_project_filter_RFI.SelectedValue.Replace("'", "''") & "'"
                    End If
                    If Not String.IsNullOrEmpty(datefrom_filter_RFI.Text) Then
                        StartDate = datefrom_filter_RFI.Text.Replace("'", "''")
                    Else
                        StartDate = "01/01/1990"
                    End If
                    If Not String.IsNullOrEmpty(dateto_filter_RFI.Text) Then
                        EndDate = dateto_filter_RFI.Text
                        Dim dtq As Date
                        dtq = DateAdd(DateInterval.Day, 1, EndDate)
                        EndDate = dtq
                    Else
                        EndDate = "01/01/2200"
                    End If
                    ls_sql = ls_sql & " AND E.event_date BETWEEN '" & StartDate & "' AND '" & EndDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"


                    ' Position 28 of the rights array decides whether other users' RFIs are shown.
                    If Session("SecContact")(28).ToString <> "1" Then
                        ls_sql = ls_sql & " AND R.created_by_id = '" & Session("gs_user_id").ToString & "'"
                    End If

                    If Not Me.ViewState("sortRFIBy") Is Nothing Then
                        ls_sql += " ORDER BY  " & Me.ViewState("sortRFIBy") & ""

                    End If


                    grid_RFI.DataSource = Nothing
                    grid_RFI.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), SqlConnection), ls_sql, CShort(grid_notes.PageIndex), DataRowType.Anyrows, CInt(Session("MaximumRecords")), True)
                    grid_RFI.DataBind()
                End If

                ls_temp = "No RFI's for this contact!"
        End Select
    End Sub

    ''' <summary>
    ''' Runs after every event handler: dates are formatted again for display, and the client
    ''' attributes and rights flags are set from the session as it stands now.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, date_notes,
                        datefrom_notesflter,
                        dateTo_Notesfilter,
                        dateFrom_filter_sub,
                        dateto_filter_sub,
                        datefrom_filter_drawing,
                        dateto_filter_drawing,
                        datefrom_filter_RFI,
                        dateto_filter_RFI)
        fp_AddAttributes()
    End Sub

    ''' <summary>
    ''' Saves a new note with a link to the current contact and a project link row, then rebinds the
    ''' notes grid and its filters; with no contact in the session it does nothing.
    ''' </summary>
    Private Sub bt_add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_add.Click
        Dim l_note As note
        Dim l_note_contact As note_contact
        Dim l_note_project As note_project

        If Session("ContactId") Is Nothing Then
        Else
            l_note = New note
            l_note.note_id = System.Guid.NewGuid
            ' The stored time combines the chosen day with the time of day from ClientDate: a
            ' chosen day D and a ClientDate at 14:30 give D 14:30. When ClientDate is missing,
            ' server Date.Now is used and the typed date is ignored.
            If Not date_notes.Text.Trim = "" AndAlso Not Session("ClientDate") Is Nothing Then
                l_note.create_date = CDate(date_notes.Text).Date + CDate(Session("ClientDate")).TimeOfDay
            Else
                l_note.create_date = Date.Now
            End If

            ' The type id comes from a hidden field set on the client; Guid.Parse throws on text
            ' that is not a GUID, and no handler here catches it.
            If Not Hidden_type_notes.Value.Trim = "" Then
                l_note.pref_note_type_id = Guid.Parse(Hidden_type_notes.Value)
            End If

            l_note.note_comment = txt_description_notes.Text.Trim
            l_note.ol_client_id = CInt(Session("gs_ol_client"))
            l_note.modify_date = CDate(SqlDateTime.Null)
            l_note.modified_by_id = Guid.Empty
            l_note.clc_project_name = txt_Proj_Name_notes.Text.Trim
            l_note.clc_contact_name = txt_project_notes.Text
            l_note.clc_project_number = txt_project_notes.Text.Trim
            If Not Hidden_Proj_Name_notes.Value.Trim = "" Then
                ' Only the first "|."-separated part of Hidden_Proj_Name_notes is parsed as the
                ' project GUID, so the value placed there has to begin with the id.
                l_note.clc_project_id = Guid.Parse(Split(Hidden_Proj_Name_notes.Value, "|.")(0))
            End If
            l_note.clc_project_name_full = txt_project_notes.Text.Trim & " " & txt_Proj_Name_notes.Text.Trim
            l_note.clc_note_type = txt_type_notes.Text.Trim
            ' Session("gs_user_id") must hold GUID text, or the parse throws before anything is
            ' inserted.
            l_note.created_by_id = System.Guid.Parse(Session("gs_user_id"))

            l_note_contact = New note_contact
            l_note_contact.note_contact_id = System.Guid.NewGuid
            l_note_contact.note_id = l_note.note_id
            l_note_contact.contact_id = System.Guid.Parse(Session("ContactId"))
            l_note_contact.ol_client_id = CInt(Session("gs_ol_client"))

            ' A note_project row is always built and inserted; when no project was chosen, its
            ' project_id is never assigned.
            l_note_project = New note_project
            l_note_project.note_project_id = System.Guid.NewGuid
            l_note_project.note_id = l_note.note_id
            If Not Hidden_Proj_Name_notes.Value.Trim = "" Then
                l_note_project.project_id = Guid.Parse(Split(Hidden_Proj_Name_notes.Value, "|.")(0))
            End If


            l_note_project.ol_client_id = CInt(Session("gs_ol_client"))

            ' The note is inserted before its link rows, which both carry l_note.note_id; this
            ' method catches no failure in any of the three inserts.
            l_note.Insert_note()
            l_note_contact.Insert_note_contact()
            l_note_project.Insert_note_project()
            ' The grid is rebound before the filters are rebuilt, so the new note is listed under
            ' the filters that were active.
            fp_fillgrid(grid_notes)
            fp_FillNotesFilters()
            ' Only the description and type boxes are cleared; the project boxes and their hidden
            ' ids keep their values for the next note.
            txt_description_notes.Text = ""
            txt_type_notes.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Stores the new page index before rebinding so fp_fillgrid queries with the requested page.
    ''' </summary>
    Private Sub grid_notes_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_notes.PageIndexChanging
        grid_notes.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_notes)
    End Sub

    ''' <summary>
    ''' Handles row commands on the notes grid; for "deleterow" it removes the note and its link
    ''' rows, and it rebinds the grid after any command.
    ''' </summary>
    Private Sub grid_notes_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_notes.RowCommand
        Dim lguid_note_id As Guid
        Dim l_note As note
        Dim l_note_contact As note_contact
        Dim l_note_project As note_project

        Try
            If e.CommandName = "deleterow" Then
                ' With an empty argument the id stays Guid.Empty, and the delete calls below still
                ' run with that value.
                If e.CommandArgument <> "" Then
                    lguid_note_id = Guid.Parse(e.CommandArgument.ToString)
                End If
                l_note = New note
                l_note_contact = New note_contact
                l_note_project = New note_project
                ' The note row is deleted first, then its link to the current contact, then its
                ' project links with "" as the second argument.
                l_note.Delete_note(lguid_note_id)
                l_note_contact.Delete_note_contact(lguid_note_id, System.Guid.Parse(Session("ContactId")))
                l_note_project.Delete_note_project(lguid_note_id, "")
            End If
            fp_fillgrid(grid_notes)
            fp_FillNotesFilters()
        Catch ex As Exception
            fp_fillgrid(grid_notes)
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "deleteError", "alert('The record could not be deleted.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds sort tooltips to the header and, for each data row, sets the edit and delete buttons
    ''' either to show a security message or to run the action.
    ''' </summary>
    Private Sub grid_notes_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_notes.RowDataBound
        Dim ls_temp As String
        Dim ls_temp_NoteUserID As String
        Dim ls_temp_noteID As String
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_notes.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & grid_notes.Columns(i).HeaderText
            Next
        End If
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            ' Cells 0, 1 and 5 are read by position as note id, project id and creator id, so
            ' reordering the grid's columns in markup changes what these lines read.
            ls_temp_noteID = e.Row.Cells(0).Text
            ls_temp = e.Row.Cells(1).Text
            ls_temp = ls_temp.Replace("&nbsp;", " ")
            ls_temp_NoteUserID = e.Row.Cells(5).Text
            ' VB evaluates And before Or, so this is (position 11 is "0" and the note is the
            ' user's own) or (position 12 is "0" and the note is someone else's); for example, an
            ' own note with 11="1" and 12="0" fails both parts and gets the open-window handler.
            If HttpContext.Current.Session("SecContact")(11) = "0" And Session("gs_user_id") = (ls_temp_NoteUserID) _
                Or (HttpContext.Current.Session("SecContact")(12) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_temp_NoteUserID)) Then
                If HttpContext.Current.Session("SecContact")(11) = "0" Then
                    CType(e.Row.FindControl("cmd_EditNote"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Note (Personal)','Notes');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditNote"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Notes (Others)','Notes');return false;")
                End If
            Else
                ' The detail popup receives the note id, project id and creator id in its query
                ' string, and its cancel value points back to this page's notes panel.
                CType(e.Row.FindControl("cmd_EditNote"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", _
                                                                                                    "window.open('../Project/ProjectNotesDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Notes" & "&noteID=" & ls_temp_noteID & "&Project_ID=" & ls_temp & " &page=contact&createUserID=" & ls_temp_NoteUserID & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
            ' Delete rights follow the same own/other split using positions 8 and 9; both denial
            ' branches show the same message.
            If HttpContext.Current.Session("SecContact")(8) = "0" And Session("gs_user_id") = (ls_temp_NoteUserID) _
               Or (HttpContext.Current.Session("SecContact")(9) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_temp_NoteUserID)) Then
                If HttpContext.Current.Session("SecContact")(8) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Notes');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete','Notes');return false;")
                End If
            Else
                ' Permitted deletes still ask for confirmation in the browser before posting the
                ' deleterow command.
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current note record?');")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the new page index, then rebinds the drawings grid through fp_fillgrid.
    ''' </summary>
    Private Sub grid_Drawings_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_Drawings.PageIndexChanging
        grid_Drawings.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_Drawings)
    End Sub

    ''' <summary>
    ''' Deletes a drawing along with its project and contact link rows when the command is
    ''' "deleterow".
    ''' </summary>
    Private Sub grid_Drawings_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_Drawings.RowCommand
        Dim lguid_drawing_id As Guid
        Dim l_drawing As drawing
        Dim l_drawing_project As drawing_project
        Dim l_drawing_contact As drawing_contact
        Try
            If e.CommandName = "deleterow" Then
                If e.CommandArgument <> "" Then lguid_drawing_id = Guid.Parse(CType(e.CommandArgument, String))
                l_drawing = New drawing
                l_drawing_project = New drawing_project
                l_drawing_contact = New drawing_contact

                l_drawing.Delete_drawing(lguid_drawing_id)
                ' Both link deletes receive the drawing id twice, once as a GUID and once as its
                ' string form.
                l_drawing_project.Delete_drawing_project(lguid_drawing_id, lguid_drawing_id.ToString)
                l_drawing_contact.Delete_drawing_contact(lguid_drawing_id, lguid_drawing_id.ToString)
                ' Unlike the notes and RFI handlers, this handler rebinds only after a delete and
                ' does not rebuild the drawing filters.
                fp_fillgrid(grid_Drawings)
            End If
        Catch ex As Exception
            fp_fillgrid(grid_Drawings)
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "deleteError", "alert('The record could not be deleted.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets header sort tooltips and chooses, per data row, between security messages and the real
    ''' edit and delete actions for drawings.
    ''' </summary>
    Private Sub grid_Drawings_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Drawings.RowDataBound
        Dim ls_drawingID As String
        Dim ls_drawingUserId As String

        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_Drawings.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & grid_Drawings.Columns(i).HeaderText 'Find the header cell and sets its ToolTip
            Next i
        End If
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then

            ls_drawingID = e.Row.Cells(0).Text
            ' The creator id comes from a hidden field in the row template, not from a cell, so
            ' the rights check does not depend on column order.
            ls_drawingUserId = CType(e.Row.FindControl("hdndrawinguserid"), Global.System.Web.UI.WebControls.HiddenField).Value
            ' Viewing uses positions 17 (own drawings) and 18 (others' drawings) with the same
            ' And-before-Or grouping as the notes grid.
            If HttpContext.Current.Session("SecContact")(17) = "0" And Session("gs_user_id") = (ls_drawingUserId) _
                Or (HttpContext.Current.Session("SecContact")(18) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_drawingUserId)) Then
                If HttpContext.Current.Session("SecContact")(17) = "0" Then
                    CType(e.Row.FindControl("cmd_EditDrawing"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Personal)','Drawing');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditDrawing"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Others)','Drawing');return false;")
                End If
            Else
                ' Ids in this popup URL are URL-encoded; cell 9 is read by position as the project
                ' id.
                CType(e.Row.FindControl("cmd_EditDrawing"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", _
                                                                                   "window.open('../Project/ProjectDrawingDetailView.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Drawing&drawingID=" & HttpUtility.UrlEncode(ls_drawingID) & _
                                                                                   "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(9).Text) & _
                                                                                    "&createUserID=" & HttpUtility.UrlEncode(ls_drawingUserId) & "','Drawingdetails','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If


            ' Deleting uses positions 14 (own) and 15 (others), and the denial message names which
            ' of the two applied.
            If HttpContext.Current.Session("SecContact")(14) = "0" And Session("gs_user_id") = (ls_drawingUserId) _
                            Or (HttpContext.Current.Session("SecContact")(15) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_drawingUserId)) Then
                If HttpContext.Current.Session("SecContact")(14) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawing (Personal)','Drawing');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Drawing (Others)','Drawing');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current Drawing record?');")
            End If
        End If
    End Sub

    Private Sub grid_Submittals_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_Submittals.PageIndexChanging
        grid_Submittals.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_Submittals)
    End Sub

    ''' <summary>
    ''' Deletes a submittal together with all its contact and project links by submittal id, then
    ''' rebinds the grid and rebuilds its filters.
    ''' </summary>
    Private Sub grid_Submittals_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_Submittals.RowCommand
        Dim lguid_submittal_id As Guid
        Dim l_submittal As submittal
        Dim l_submittal_contact As submittal_contact
        Dim l_submittal_project As submittal_project
        Try
            If e.CommandName = "deleterow" Then
                If e.CommandArgument <> "" Then
                    lguid_submittal_id = Guid.Parse(e.CommandArgument.ToString)
                End If
                l_submittal = New submittal
                l_submittal_contact = New submittal_contact
                l_submittal_project = New submittal_project

                l_submittal.Delete_submittal(lguid_submittal_id)
                l_submittal_contact.Delete_submittal_contact_By_SubmittalID(lguid_submittal_id)
                l_submittal_project.Delete_submittal_project_BySubmittalID(lguid_submittal_id)

            End If
            fp_fillgrid(grid_Submittals)
            fp_FillSubmittalFilters()
        Catch ex As Exception
            fp_fillgrid(grid_Submittals)
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "deleteError", "alert('The record could not be deleted.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows value-list descriptions in place of raw ids for two submittal columns and sets each
    ''' row's edit and delete actions from the rights array.
    ''' </summary>
    Private Sub grid_Submittals_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_Submittals.RowDataBound
        Dim ls_temp As String
        Dim ls_SubmittalID As String
        Dim ls_submittalUserId As String
        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_Submittals.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & grid_Submittals.Columns(i).HeaderText
            Next
        End If
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then
            ls_temp = ""
            ' Cells 5 and 8 arrive holding value-list ids; each non-empty one costs one scalar
            ' query per row, so a page of N rows can run up to 2N extra queries.
            If Not e.Row.Cells(5).Text.Trim = "" Then
                ls_temp = "SELECT description FROM value_lists_values WHERE vl_values_id = '" & e.Row.Cells(5).Text.Trim & "'"
                e.Row.Cells(5).Text = mdlData.gf_ExecuteQueryScalar(ls_temp, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                ' The full description goes into the tooltip before the cell text is cut to 13
                ' characters (12 for cell 8), so the whole text stays readable on hover.
                e.Row.Cells(5).ToolTip = e.Row.Cells(5).Text
                e.Row.Cells(5).Text = TypeHelper.TruncateString(e.Row.Cells(5).Text, 13, True)
            End If
            If Not e.Row.Cells(8).Text.Trim = "" Then
                ls_temp = "SELECT description FROM value_lists_values WHERE vl_values_id = '" & e.Row.Cells(8).Text.Trim & "'"
                e.Row.Cells(8).Text = mdlData.gf_ExecuteQueryScalar(ls_temp, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                e.Row.Cells(8).ToolTip = e.Row.Cells(8).Text
                e.Row.Cells(8).Text = TypeHelper.TruncateString(e.Row.Cells(8).Text, 12, True)
            End If
            ls_SubmittalID = e.Row.Cells(0).Text
            ls_submittalUserId = CType(e.Row.FindControl("hdnsubmittaluserid"), Global.System.Web.UI.WebControls.HiddenField).Value
            ' Viewing uses positions 23 (own) and 24 (others); the creator id comes from the row's
            ' hdnsubmittaluserid hidden field.
            If HttpContext.Current.Session("SecContact")(23) = "0" And Session("gs_user_id") = (ls_submittalUserId) _
                Or (HttpContext.Current.Session("SecContact")(24) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_submittalUserId)) Then
                If HttpContext.Current.Session("SecContact")(23) = "0" Then
                    CType(e.Row.FindControl("cmd_EditSubmittal"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittals (Personal)','Submittals');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditSubmittal"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittals (Others)','Submittals');return false;")
                End If

            Else
                ' The project id for the popup is read from cell 10 and URL-encoded; this popup is
                ' 666 pixels tall while the other detail popups are 660.
                CType(e.Row.FindControl("cmd_EditSubmittal"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", _
                                           "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^Submitals&submittalID=" & ls_SubmittalID & _
                                           "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(10).Text) & _
                                           "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=666,width=1108,left=80,top=10');")

            End If

            ' Deleting uses positions 20 (own) and 21 (others).
            If HttpContext.Current.Session("SecContact")(20) = "0" And Session("gs_user_id") = (ls_submittalUserId) _
                Or (HttpContext.Current.Session("SecContact")(21) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_submittalUserId)) Then
                If HttpContext.Current.Session("SecContact")(20) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittals (Personal)','Submittals');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittals (Others)','Submittals');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current submittals record?');")
            End If
        End If
    End Sub

    Private Sub grid_RFI_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grid_RFI.PageIndexChanging
        grid_RFI.PageIndex = e.NewPageIndex
        fp_fillgrid(grid_RFI)
    End Sub

    ''' <summary>
    ''' Deletes an RFI together with its contact and project links when the command is "deleterow",
    ''' then rebinds the grid and rebuilds the RFI project filter.
    ''' </summary>
    Private Sub grid_RFI_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grid_RFI.RowCommand
        Dim lguid_rfi_id As Guid
        Dim l_rfi As rfi
        Dim l_rfi_contact As rfi_contact
        Dim l_rfi_project As rfi_project

        Try
            If e.CommandName = "deleterow" Then
                If e.CommandArgument <> "" Then
                    lguid_rfi_id = Guid.Parse(e.CommandArgument.ToString)
                End If
                l_rfi = New rfi
                l_rfi_contact = New rfi_contact
                l_rfi_project = New rfi_project

                l_rfi.Delete_rfi(lguid_rfi_id)
                l_rfi_contact.Delete_rfi_contact(lguid_rfi_id)
                l_rfi_project.Delete_rfi_project(lguid_rfi_id)
            End If
            fp_fillgrid(grid_RFI)
            fp_FillRFIFilters()
        Catch ex As Exception
            fp_fillgrid(grid_RFI)
            Me.ClientScript.RegisterStartupScript(Me.GetType(), "deleteError", "alert('The record could not be deleted.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets header sort tooltips and, per data row, the RFI edit and delete actions from the rights
    ''' array and the creator hidden field.
    ''' </summary>
    Private Sub grid_RFI_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_RFI.RowDataBound
        Dim ls_RFIusesID As String
        Dim ls_RFIID As String

        If e.Row.RowType = DataControlRowType.Header Then
            For i As Integer = 0 To grid_RFI.Columns.Count - 1
                e.Row.Cells(i).ToolTip = "Sort by " & grid_RFI.Columns(i).HeaderText
            Next
        End If
        If Not (e.Row.RowType = DataControlRowType.Footer Or e.Row.RowType = DataControlRowType.Header Or e.Row.RowType = DataControlRowType.Pager) Then
            ls_RFIID = e.Row.Cells(0).Text
            ls_RFIusesID = CType(e.Row.FindControl("hdnrfiuserid"), Global.System.Web.UI.WebControls.HiddenField).Value
            ' Viewing uses positions 29 (own) and 30 (others), grouped the same way as the other
            ' grids.
            If HttpContext.Current.Session("SecContact")(29) = "0" And Session("gs_user_id") = (ls_RFIusesID) _
                Or (HttpContext.Current.Session("SecContact")(30) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_RFIusesID)) Then
                If HttpContext.Current.Session("SecContact")(29) = "0" Then
                    CType(e.Row.FindControl("cmd_EditRFI"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFIs (Personal)','RFIs');return false;")
                Else
                    CType(e.Row.FindControl("cmd_EditRFI"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View RFIs (Others)','RFIs');return false;")
                End If
            Else
                ' The popup gets the RFI id, the creator id and the project id from cell 7; only
                ' the project id is URL-encoded.
                CType(e.Row.FindControl("cmd_EditRFI"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", _
                                            "window.open('../Project/ProjectRFIDetailView.aspx?LogPage=Contact&cancel=Contact_Log.aspx^^RFI&RFI_ID=" & ls_RFIID & "&createUserID=" & (ls_RFIusesID) & "&Project_ID=" & HttpUtility.UrlEncode(e.Row.Cells(7).Text) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
            ' Deleting uses positions 26 (own) and 27 (others).
            If HttpContext.Current.Session("SecContact")(26) = "0" And Session("gs_user_id") = (ls_RFIusesID) _
                Or (HttpContext.Current.Session("SecContact")(27) = "0" And Not HttpContext.Current.Session("gs_user_id") = (ls_RFIusesID)) Then
                If HttpContext.Current.Session("SecContact")(26) = "0" Then
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete RFIs (Personal)','RFIs');return false;")
                Else
                    CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete RFIs (Others)','RFIs');return false;")
                End If
            Else
                CType(e.Row.FindControl("cmd_delete"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current RFI record?');")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Any change to a notes date box or notes dropdown rebinds the notes grid with all current
    ''' notes filters applied together.
    ''' </summary>
    Protected Sub datefrom_notesflter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles datefrom_notesflter.TextChanged, dateTo_Notesfilter.TextChanged, dd_projectfilter_notes.SelectedIndexChanged, dd_typefilter_notes.SelectedIndexChanged, dd_byfilter_notes.SelectedIndexChanged, dd_byfilter_notes.SelectedIndexChanged
        fp_fillgrid(grid_notes)
    End Sub

    ''' <summary>
    ''' Chooses the drawings sort direction, updates the header CSS classes, saves the choice as a
    ''' user setting and rebinds the grid in the new order.
    ''' </summary>
    Private Sub grid_Drawings_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_Drawings.Sorting

        'Raise when sorting is occured on the gridview 

        Dim HeaderIndex As Integer
        Dim dt As DataTable
        Dim ls_SortDirection As String
        Dim GrididvDataView As DataView
        ' fs_LastSortField and fs_LastSortOrder are shared by all four sorting handlers, so
        ' clicking the same field name on another grid counts as a repeat click and toggles the
        ' direction.
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByDrawing") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByDrawing") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByDrawing") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        ' The loop starts at column 1, so column 0 never gets a sort class; columns without a
        ' SortExpression are skipped.
        For HeaderIndex = 1 To grid_Drawings.Columns.Count - 1
            If grid_Drawings.Columns(HeaderIndex).SortExpression = "" Then
                Continue For
            End If
            If e.SortExpression = grid_Drawings.Columns(HeaderIndex).SortExpression Then
                ' The header class then decides the final direction and overrides the toggle
                ' above: NoSort or ASC becomes DESC, and DESC becomes ASC.
                If grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ' ls_SortDirection records "columnIndex|cssClass", for example
                    ' "3|gridHeaderSortDESC", which fp_getGridSortOrder later splits to restore
                    ' the header.
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortByDrawing") = e.SortExpression & " DESC"
                ElseIf grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortByDrawing") = e.SortExpression & " DESC"
                ElseIf grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortASC"
                    Me.ViewState("sortByDrawing") = e.SortExpression & " ASC"
                Else
                    grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                ' Every other sortable column is reset to the unsorted class, so only one header
                ' shows a direction.
                grid_Drawings.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        Dim ls_GridSort As String
        Dim ls_GridSortValue As String
        ' The setting is stored per user, such as "ContactDrawingsSortOrder|<user id>" with value
        ' "3|gridHeaderSortDESC|title DESC", using the key and part order that fp_getGridSortOrder
        ' reads.
        ls_GridSort = "ContactDrawingsSortOrder|" & Session("gs_user_Id").ToString()
        ls_GridSortValue = ls_SortDirection & "|" & Me.ViewState("sortByDrawing")
        gf_WriteSettings("", ls_GridSort, ls_GridSortValue)


        'This step is to keep the session alive till sort occur for the gridview 
        Me.ViewState("sortDrawingsBy") = Me.ViewState("sortByDrawing")
        ' DataSource is not kept across postbacks, so the grid is normally queried again here;
        ' fp_fillgrid already applies the new ORDER BY from sortDrawingsBy.
        If grid_Drawings.DataSource Is Nothing Then
            fp_fillgrid(grid_Drawings)
        End If
        ' When the source is a DataTable, it is also sorted in memory through a DataView, which
        ' requires the sort expression to name one of its columns.
        dt = TryCast(grid_Drawings.DataSource, DataTable)
        If Not dt Is Nothing Then
            'sort based on clicked column
            GrididvDataView = New DataView(dt)
            GrididvDataView.Sort = CType(Me.ViewState("sortByDrawing"), String)
            grid_Drawings.DataSource = GrididvDataView
            grid_Drawings.DataBind()

        End If


    End Sub
    ''' <summary>
    ''' Same steps as the drawings handler, applied to the notes grid and its sortByNotes and
    ''' sortNotesBy keys.
    ''' </summary>
    Private Sub grid_notes_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_notes.Sorting

        'This sub use for the  sorting the note grid
        'Raise when sorting is occured on the gridview 

        Dim HeaderIndex As Integer
        Dim dt As DataTable
        Dim ls_SortDirection As String
        Dim GrididvDataView As DataView
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByNotes") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByNotes") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByNotes") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        ' Header classes change as in the drawings handler: NoSort or ASC becomes DESC, DESC
        ' becomes ASC, and the other sortable columns are reset.
        For HeaderIndex = 1 To grid_notes.Columns.Count - 1
            If grid_notes.Columns(HeaderIndex).SortExpression = "" Then 'Code added for check the header based on the sort expression
                Continue For
            End If
            If e.SortExpression = grid_notes.Columns(HeaderIndex).SortExpression Then
                If grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortByNotes") = e.SortExpression & " DESC"
                Else
                    If grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                        grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                        ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                        Me.ViewState("sortByNotes") = e.SortExpression & " DESC"
                    Else
                        If grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                            grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC"
                            ls_SortDirection = HeaderIndex & "|gridHeaderSortASC"
                            Me.ViewState("sortByNotes") = e.SortExpression & " ASC"
                        Else
                            grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
                        End If
                    End If
                End If
            Else
                grid_notes.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        Dim ls_GridSort As String
        Dim ls_GridSortValue As String
        ' Saved under "ContactNotesSortOrder|<user id>", the key fp_getGridSortOrder reads on the
        ' next first load.
        ls_GridSort = "ContactNotesSortOrder|" & Session("gs_user_Id").ToString()
        ls_GridSortValue = ls_SortDirection & "|" & Me.ViewState("sortByNotes")
        gf_WriteSettings("", ls_GridSort, ls_GridSortValue)

        'This step is to keep the session alive till sort occur for the gridview 
        Me.ViewState("sortNotesBy") = Me.ViewState("sortByNotes")
        ' On a postback the grid is queried again here with the ORDER BY just stored in
        ' sortNotesBy.
        If grid_notes.DataSource Is Nothing Then
            fp_fillgrid(grid_notes)
        End If
        dt = TryCast(grid_notes.DataSource, DataTable)
        If Not dt Is Nothing Then
            'sort based on clicked column
            GrididvDataView = New DataView(dt)
            GrididvDataView.Sort = CType(Me.ViewState("sortByNotes"), String)
            grid_notes.DataSource = GrididvDataView
            grid_notes.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Same steps as the drawings handler, applied to the RFI grid and its sortByRfi and sortRFIBy
    ''' keys.
    ''' </summary>
    Private Sub grid_RFI_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_RFI.Sorting

        'Raise when sorting is occured on the gridview 

        Dim HeaderIndex As Integer
        Dim dt As DataTable
        Dim ls_SortDirection As String
        Dim GrididvDataView As DataView
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortByRfi") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortByRfi") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortByRfi") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        For HeaderIndex = 1 To grid_RFI.Columns.Count - 1
            If grid_RFI.Columns(HeaderIndex).SortExpression = "" Then 'Code added for check the header based on the sort expression
                Continue For
            End If
            If e.SortExpression = grid_RFI.Columns(HeaderIndex).SortExpression Then
                If grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortByRfi") = e.SortExpression & " DESC"
                ElseIf grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortByRfi") = e.SortExpression & " DESC"
                ElseIf grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortASC"
                    Me.ViewState("sortByRfi") = e.SortExpression & " ASC"
                Else
                    grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grid_RFI.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        Dim ls_GridSort As String
        Dim ls_GridSortValue As String
        ' Saved under "ContactRFISortOrder|<user id>", with the same index|class|expression
        ' layout.
        ls_GridSort = "ContactRFISortOrder|" & Session("gs_user_Id").ToString()
        ls_GridSortValue = ls_SortDirection & "|" & Me.ViewState("sortByRfi")
        gf_WriteSettings("", ls_GridSort, ls_GridSortValue)

        'This step is to keep the session alive till sort occur for the gridview 
        Me.ViewState("sortRFIBy") = Me.ViewState("sortByRfi")
        If grid_RFI.DataSource Is Nothing Then
            fp_fillgrid(grid_RFI)
        End If
        dt = TryCast(grid_RFI.DataSource, DataTable)
        If Not dt Is Nothing Then
            'sort based on clicked column
            GrididvDataView = New DataView(dt)
            GrididvDataView.Sort = CType(Me.ViewState("sortByRfi"), String)
            grid_RFI.DataSource = GrididvDataView
            grid_RFI.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Same steps as the drawings handler, applied to the submittals grid and its sortBySubmittal
    ''' and sortSubmittalsBy keys.
    ''' </summary>
    Private Sub grid_Submittals_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_Submittals.Sorting

        'Raise when sorting is occured on the gridview 

        Dim HeaderIndex As Integer
        Dim dt As DataTable
        Dim ls_SortDirection As String
        Dim GrididvDataView As DataView
        If Me.ViewState("fs_LastSortField") = e.SortExpression Then
            If Me.ViewState("fs_LastSortOrder") = "ASC" Then
                Me.ViewState("sortBySubmittal") = e.SortExpression & " DESC"
                Me.ViewState("fs_LastSortOrder") = "DESC"
            Else
                Me.ViewState("sortBySubmittal") = e.SortExpression & " ASC"
                Me.ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            Me.ViewState("sortBySubmittal") = e.SortExpression & " DESC"
            Me.ViewState("fs_LastSortField") = e.SortExpression
            Me.ViewState("fs_LastSortOrder") = "DESC"
        End If

        For HeaderIndex = 1 To grid_Submittals.Columns.Count - 1
            If grid_Submittals.Columns(HeaderIndex).SortExpression = "" Then 'Code added for check the header based on the sort expression
                Continue For
            End If
            If e.SortExpression = grid_Submittals.Columns(HeaderIndex).SortExpression Then
                If grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortBySubmittal") = e.SortExpression & " DESC"
                ElseIf grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortDESC"
                    Me.ViewState("sortBySubmittal") = e.SortExpression & " DESC"
                ElseIf grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderSortASC"
                    ls_SortDirection = HeaderIndex & "|gridHeaderSortASC"
                    Me.ViewState("sortBySubmittal") = e.SortExpression & " ASC"
                Else
                    grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grid_Submittals.Columns(HeaderIndex).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        Dim ls_GridSort As String
        Dim ls_GridSortValue As String
        ' Saved under "ContactSubmittalsSortOrder|<user id>", with the same index|class|expression
        ' layout.
        ls_GridSort = "ContactSubmittalsSortOrder|" & Session("gs_user_Id").ToString()
        ls_GridSortValue = ls_SortDirection & "|" & Me.ViewState("sortBySubmittal")
        gf_WriteSettings("", ls_GridSort, ls_GridSortValue)

        'This step is to keep the session alive till sort occur for the gridview 
        Me.ViewState("sortSubmittalsBy") = Me.ViewState("sortBySubmittal")
        If grid_Submittals.DataSource Is Nothing Then
            fp_fillgrid(grid_Submittals)
        End If
        dt = TryCast(grid_Submittals.DataSource, DataTable)
        If Not dt Is Nothing Then
            'sort based on clicked column
            GrididvDataView = New DataView(dt)
            GrididvDataView.Sort = CType(Me.ViewState("sortBySubmittal"), String)
            grid_Submittals.DataSource = GrididvDataView
            grid_Submittals.DataBind()

        End If
    End Sub

    ''' <summary>
    ''' Any submittal filter change rebinds the submittals grid with all submittal filters applied
    ''' together.
    ''' </summary>
    Private Sub dd_project_filter_sub_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_project_filter_sub.SelectedIndexChanged, _
                                                                                                    dd_type_filter_sub.SelectedIndexChanged, _
                                                                                                    dateFrom_filter_sub.TextChanged, _
                                                                                                    dateto_filter_sub.TextChanged, _
                                                                                                    dd_Status_filter_sub.SelectedIndexChanged
        fp_fillgrid(grid_Submittals)
    End Sub

    ''' <summary>
    ''' The drawing creator filter has its own handler, but it does the same rebind as the other
    ''' drawing filters.
    ''' </summary>
    Private Sub dd_by_filter_drawing_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_by_filter_drawing.SelectedIndexChanged
        fp_fillgrid(grid_Drawings)
    End Sub

    Private Sub datefrom_filter_drawing_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles datefrom_filter_drawing.TextChanged, _
                                                                                                            dateto_filter_drawing.TextChanged, _
                                                                                                            dd_project_filter_drawing.SelectedIndexChanged, _
                                                                                                            dd_Status_filter_drawing.SelectedIndexChanged
        fp_fillgrid(grid_Drawings)
    End Sub

    ''' <summary>
    ''' Only the two date boxes are cleared; the notes dropdown filters stay as selected while the
    ''' grid is rebound.
    ''' </summary>
    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        datefrom_notesflter.Text = ""
        dateTo_Notesfilter.Text = ""
        fp_fillgrid(grid_notes)
    End Sub

    ''' <summary>
    ''' Clears only the submittal date range; the type, status and project filters stay active in
    ''' the rebind.
    ''' </summary>
    Protected Sub clr_filter_submittals_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter_submittals.Click
        dateFrom_filter_sub.Text = ""
        dateto_filter_sub.Text = ""
        fp_fillgrid(grid_Submittals)
    End Sub

    ''' <summary>
    ''' Clears only the drawing date range before rebinding the drawings grid.
    ''' </summary>
    Protected Sub clr_filter_drawing_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter_drawing.Click, clr_filter_drawing.Click
        datefrom_filter_drawing.Text = ""
        dateto_filter_drawing.Text = ""
        fp_fillgrid(grid_Drawings)
    End Sub

    ''' <summary>
    ''' Clears only the RFI date range; the project filter stays applied.
    ''' </summary>
    Protected Sub clr_filter_RFI_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter_RFI.Click
        datefrom_filter_RFI.Text = ""
        dateto_filter_RFI.Text = ""
        fp_fillgrid(grid_RFI)
    End Sub

    ''' <summary>
    ''' A change to either RFI date box or the RFI project filter rebinds the RFI grid.
    ''' </summary>
    Private Sub datefrom_filter_RFI_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles datefrom_filter_RFI.TextChanged, dateto_filter_RFI.TextChanged, dd_project_filter_RFI.SelectedIndexChanged
        fp_fillgrid(grid_RFI)
    End Sub

    ''' <summary>
    ''' Restores one grid's last saved sort for the current user into the ViewState key fp_fillgrid
    ''' reads, and sets the saved header CSS class.
    ''' </summary>
    Private Sub fp_getGridSortOrder(ByVal grid_name As System.Web.UI.WebControls.GridView, ByVal pParam As String)
        Dim ls_GridSortSettings As String
        'Check the user last updated sort order for the grid, ls_GridSortSettings= SortFieldIndex|SortDirection|SortExpression
        Try
            ' The stored value is "columnIndex|cssClass|sortExpression"; when nothing is stored,
            ' the call returns "" and a default sort is used instead.
            ls_GridSortSettings = gf_GetSettings("", pParam & "|" + Session("gs_user_Id"), "", "String")
            Select Case pParam
                Case "ContactNotesSortOrder" 'Notes
                    ' With no saved setting, notes sort by note_description ascending and the
                    ' other three grids by description ascending.
                    If ls_GridSortSettings = "" Then
                        Me.ViewState("sortNotesBy") = "note_description ASC"
                    Else
                        ' Part 2 is written to ViewState before the header is updated, so a bad
                        ' column index still leaves the saved ORDER BY in place.
                        Me.ViewState("sortNotesBy") = ls_GridSortSettings.Split("|")(2)
                        ' Part 0 is a column index, not a row index; it must be a valid index into
                        ' the grid's Columns.
                        Dim rowIndex As Integer = CInt(ls_GridSortSettings.Split("|")(0))
                        grid_name.Columns(rowIndex).HeaderStyle.CssClass = ls_GridSortSettings.Split("|")(1)

                    End If
                Case "ContactSubmittalsSortOrder" 'Submittals
                    If ls_GridSortSettings = "" Then
                        Me.ViewState("sortSubmittalsBy") = "description ASC"
                    Else
                        Me.ViewState("sortSubmittalsBy") = ls_GridSortSettings.Split("|")(2)
                        Dim rowIndex As Integer = CInt(ls_GridSortSettings.Split("|")(0))
                        grid_name.Columns(rowIndex).HeaderStyle.CssClass = ls_GridSortSettings.Split("|")(1)
                    End If
                Case "ContactDrawingsSortOrder" 'Drawings
                    If ls_GridSortSettings = "" Then
                        Me.ViewState("sortDrawingsBy") = "description ASC"
                    Else
                        Me.ViewState("sortDrawingsBy") = ls_GridSortSettings.Split("|")(2)
                        Dim rowIndex As Integer = CInt(ls_GridSortSettings.Split("|")(0))
                        grid_name.Columns(rowIndex).HeaderStyle.CssClass = ls_GridSortSettings.Split("|")(1)
                    End If
                Case "ContactRFISortOrder" 'RFI
                    If ls_GridSortSettings = "" Then
                        Me.ViewState("sortRFIBy") = "description ASC"
                    Else
                        Me.ViewState("sortRFIBy") = ls_GridSortSettings.Split("|")(2)
                        Dim rowIndex As Integer = CInt(ls_GridSortSettings.Split("|")(0))
                        grid_name.Columns(rowIndex).HeaderStyle.CssClass = ls_GridSortSettings.Split("|")(1)
                    End If
            End Select
        Catch ex As Exception

        End Try

    End Sub
End Class
