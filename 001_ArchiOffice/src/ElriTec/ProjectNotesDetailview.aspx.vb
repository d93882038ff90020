Imports ArchiOffice
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.ElriTec
Partial Public Class ProjectNotesDetailview_aspx
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set only by the Catch in fp_SaveData and read by donBtn_Click right after the save; ASP.NET
    ''' builds a new page object for each request, so the flag starts False every time.
    ''' </summary>
    Private saveFailed As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim postEventSource As Object
        ' A request whose stored Session("ID") differs from the current SessionID gets the
        ' time-out text, and Response.End stops the page here, before any control is filled.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' The mode kept in session is copied to the hidden field on every request, postbacks
        ' included.
        hdnAOMode.Value = CStr(Session("Mode"))


        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' Recorded on every request, and recorded again after each save in fp_SaveData.
            Session("_currwindowLog") = "pnlNotes"
            If Not IsPostBack Then


                'CLEAR SESSION VALUES
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    ' Reached only when neither Page nor LogPage is "Project". The remembered
                    ' project is dropped, so the ViewState fallback below and fp_fillCombo see no
                    ' project.
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If

                ' The rights array is cached in session on the first request only. fp_SaveData,
                ' LnkDel_Click, lnkbtnviewproject_Click and both grid ItemDataBound handlers later
                ' index into this cached copy.
                Session("NotesSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Notes)
                If Session("NotesSec")(0) = 0 Then
                    hdnAssignNotesContact.Value = "false"
                Else
                    hdnAssignNotesContact.Value = "true"
                End If
                If Session("NotesSec")(1) = 0 Then
                    hdnAssignNotesDocument.Value = "false"
                Else
                    hdnAssignNotesDocument.Value = "true"
                End If
                ' False when the query string has no noteID. For a brand-new note, hdnDelNotes
                ' therefore comes out "true" and the edit lock below does not apply.
                Dim isCreator As Boolean = fp_IsNoteCreator(Request.QueryString("noteID"))
                If Session("NotesSec")(3) = 0 And isCreator Then
                    hdnDelNotes.Value = "false"
                Else
                    hdnDelNotes.Value = "true"
                End If
                ' Index 3 is tested only for the creator and index 4 only for other users.
                ' LnkDel_Click repeats this pairing on the server before it deletes anything.
                If Session("NotesSec")(4) = 0 And Not isCreator Then
                    hdnDelNotesall.Value = "false"
                Else
                    hdnDelNotesall.Value = "true"
                End If

                'apply security only for edit
                If Session("NotesSec")(AppEnum.NotesSecurity.Noteedit) = 0 And isCreator Then
                    ' The lock applies only when the edit flag is zero and the current user
                    ' created the note. fp_SaveData builds mayEdit from the same condition, so a
                    ' save then skips Update_note.
                    hdnEditSecurity.Value = "true"
                    txtComments.Enabled = False
                    txtCreatedDate.Enabled = False
                    txtCreateTime.Enabled = False
                    ddlNoteType.Enabled = False

                End If


                'Create a session to mainind the project id (SO THERE IS NO NEED TO ADD FURTHER SYSTEMS OF DECLARATION
                If Not Request.QueryString("Project_ID") Is Nothing AndAlso Not Request.QueryString("Project_ID").Trim = "" Then
                    ' A non-blank Project_ID in the query string wins; whitespace alone counts as
                    ' absent. Otherwise the session pid is used, possibly just cleared above, so
                    ' ViewState can end up holding Nothing.
                    Me.ViewState("Project_ID") = Request.QueryString("Project_ID")
                Else
                    Me.ViewState("Project_ID") = Session("pid")
                End If

                'Create a session to maintaind the parent
                If Request.QueryString("page") = "contact" Then
                    ' Only the value "contact" is stored. fp_create_New_Record checks it to leave
                    ' the project fields off a note started from a contact page.
                    Me.ViewState("Parent_Page") = Request.QueryString("page")
                End If


                'Check if a record exists if query string is empty create a record
                If Request.QueryString("noteID") = Nothing Then
                    ' A note opened without noteID is inserted right away, and that also puts its
                    ' id into ViewState. The fill methods below need that id. fpfilldata exits
                    ' because the query string has no noteID, so the default date and time set
                    ' here stay in place.
                    fp_create_New_Record()
                    If Session("ClientDate") IsNot Nothing Then
                        txtCreatedDate.Text = Session("ClientDate").Date
                    Else
                        txtCreatedDate.Text = Date.Now().Date
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        ' hh:mm tt is a 12-hour clock with AM/PM, so a client time of 14:30 shows
                        ' as 02:30 PM. fp_SaveData later joins this text with the date and parses
                        ' the two back together.
                        txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else
                        txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If
                Else
                    'save the serial varibale to the current session id
                    Me.ViewState("noteID") = Request.QueryString("noteID")
                End If
                ' The order matters: fp_fillCombo must bind ddlNoteType before fpfilldata looks up
                ' the note's type in it by text.
                fp_fillCombo()
                fp_Fill_Project_Contact_Dropdownlist()
                fpfilldata()
                fp_FillGridNotes()
                fp_fillAssignedContacts()
                fp_fillAssignedDocuments()

                ' When oldProjectId is present, the session pid takes that value, while the
                ' parameterless overload fills the text box from newProjectId.
                If Not Request.QueryString("oldProjectId") = Nothing Then
                    Session("pid") = Request.QueryString("oldProjectId")
                    fp_fillAssignedProject()
                End If

                ' This runs after the block above, so a project held in ViewState overwrites the
                ' name shown from newProjectId.
                If Me.ViewState("Project_ID") <> Nothing Then fp_fillAssignedProject(Me.ViewState("Project_ID"))

            End If

            ' Runs on every request. Page_PreRender calls gf_ApplyFormat on the same three text
            ' boxes.
            AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtCreatedDate, txtfilterNoteFrom, txtfilterNoteTo)

            ' Only the three assignment callbacks named here cause a save on postback. The save
            ' then emits the callback name as a startup script, so the client routine runs after
            ' the note is stored.
            If Me.Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                postEventSource = Request.Form(postEventSourceID).Trim
                If postEventSource = "fp_AssignProject()" Or postEventSource = "fp_AssignContacts()" Or postEventSource = "fp_AssignDocuments()" Then
                    fp_SaveData(postEventSource) 'To save the asigned project, documents and contacts

                Else
                    postEventSource = ""
                End If 'for performance in other cases when save is not called it would reperform again
            End If


        Catch ex As Exception

        End Try
        'Date format
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub
    ''' <summary>
    ''' Reads newProjectId from the query string rather than taking a parameter, and shows the
    ''' project as number:name. When no row comes back, the text box is left unchanged.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim Query As String
        Dim dt As New DataTable
        Query = "SELECT project_name,project_number FROM project WHERE project_id='" _
        & fp_SqlText(Request.QueryString("newProjectId")) & "';"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
        If dt.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = dt.Rows(0).Item("project_number") & ":" & dt.Rows(0).Item("project_name")
        End If
    End Sub
    ''' <summary>
    ''' For example, number P-12 and name Office show as P-12:Office. fp_create_New_Record and
    ''' fp_SaveData join the same two parts with a space instead of a colon.
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        Dim Query As String
        Dim dt As New DataTable
        Query = "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(pid) & "';"
        dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
        If dt.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = dt.Rows(0).Item("project_number") & ":" & dt.Rows(0).Item("project_name")
        End If
    End Sub

    Private Sub fp_fillCombo()
        Dim Query As String
        Dim wo_dt As DataTable
        Dim row As DataRow

        ' Stays Nothing when the session has no pid. In Visual Basic, comparing Nothing with ""
        ' gives True, so the project condition is left out and all notes with ol_client_id 1 feed
        ' both filter lists.
        Dim currpid As String
        Try
            'Get current project id
            If Session("pid") <> Nothing Then currpid = Session("pid").ToString

            '' Fill created by combo
            Query = ""
            ' A user appears here only after creating at least one note that has a note_project
            ' row, and DISTINCT lists each such user once.
            Query = "SELECT DISTINCT UT.clc_user_name,N.created_by_id FROM note N"
            Query = Query & " INNER JOIN user_table UT ON N.created_by_id = UT.user_id"
            Query = Query & " INNER JOIN note_project NP ON N.note_id = NP.note_id"
            Query = Query & " WHERE N.ol_client_id = 1 "
            If Not currpid = "" Then Query = Query & "AND NP.project_id = '" & fp_SqlText(currpid) & "' "
            Query = Query & " ORDER BY UT.clc_user_name ASC"

            wo_dt = New DataTable
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            row = wo_dt.NewRow
            row(1) = Guid.Empty
            row(0) = ""
            ' The blank first row carries Guid.Empty as its value. fp_FillGridNotes treats that
            ' value, like an empty one, as no filter.
            wo_dt.Rows.InsertAt(row, 0)
            ddlfilterCreatedBy.DataSource = wo_dt
            ddlfilterCreatedBy.DataTextField = "clc_user_name"
            ddlfilterCreatedBy.DataValueField = "created_by_id"
            ddlfilterCreatedBy.DataBind()
            wo_dt.Dispose()

            ''Fill type combo
            Query = ""
            ' Like the creator list, this offers only the note types already used by the project's
            ' notes.
            Query = "SELECT DISTINCT VLV.description,VLV.vl_values_id FROM note N"
            Query = Query & " INNER JOIN value_lists_values VLV ON N.pref_note_type_id = VLV.vl_values_id"
            Query = Query & " INNER JOIN note_project NP ON N.note_id = NP.note_id"
            Query = Query & " WHERE N.ol_client_id = 1 "
            If Not currpid = "" Then Query = Query & "AND NP.project_id = '" & fp_SqlText(currpid) & "' "
            Query = Query & " ORDER BY VLV.description ASC"


            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            row = wo_dt.NewRow
            row(1) = Guid.Empty
            row(0) = ""
            wo_dt.Rows.InsertAt(row, 0)
            ddlfilterType.DataSource = wo_dt
            ddlfilterType.Items.Add("")
            ddlfilterType.DataTextField = "description"
            ddlfilterType.DataValueField = "vl_values_id"
            ddlfilterType.DataBind()
            wo_dt.Dispose()

            ''Fill Note Type Combo
            Query = ""
            ' The editing combo lists every value of that value list, not only the types in use,
            ' so a new note can take any type.
            Query = "SELECT description,vl_values_id FROM value_lists_values WHERE vl_id='7';"
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            row = wo_dt.NewRow
            row.Item(0) = ""
            row(1) = Guid.Empty
            wo_dt.Rows.InsertAt(row, 0)
            ddlNoteType.Items.Add("")
            ddlNoteType.DataSource = wo_dt
            ddlNoteType.DataTextField = "description"
            ddlNoteType.DataValueField = "vl_values_id"
            ddlNoteType.DataBind()
            wo_dt.Dispose()

        Catch ex As Exception

        End Try
    End Sub


    'Verify on the initial hit if the main project has a selected project and select the related contacts
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        Dim Query As String
        Dim wo_dt As DataTable
        Dim row As DataRow
        Try
            Dim CurrentProjectId As String = ""
            ' Appending "" turns a missing ViewState entry into an empty string, so no project
            ' condition is added to the query.
            If Me.ViewState("Project_ID") & "" <> "" Then
                CurrentProjectId = Me.ViewState("Project_ID").ToString
            End If
            Query = ""
            ' UNION ALL combines project contacts with project members, each shown as the name
            ' plus the role when a role exists. GROUP BY ContactID with max(Contact_Name) keeps
            ' one row per id. For example, rows 'Name' and 'Name, Role' collapse to 'Name, Role',
            ' the greater string.
            Query = "SELECT ContactID,max(Contact_Name) as Contact_Name " & _
                    " from( " & _
                    "SELECT DISTINCT c.contact_id AS ContactID," & _
                    "CASE WHEN pc.contact_role IS NOT NULL THEN" & _
                    " c.contact_name + ', ' + pc.contact_role " & _
                    "	ELSE c.contact_name" & _
                    " END AS Contact_Name" & _
                    " FROM project_contact pc" & _
                    " LEFT JOIN contact c ON pc.contact_id = c.contact_id" & _
                    " WHERE pc.ol_client_id = 1" & _
                    " AND pc.is_active = 1" & _
                    " AND "
            'If an pid is passed filter based on it
            If CurrentProjectId <> "" Then Query &= " pc.project_id = '" & fp_SqlText(CurrentProjectId) & "' AND "
            ' Both halves of the union carry a NOT IN test against the note's note_contact rows:
            ' project contacts by contact_id, project members by user_id. ViewState("noteID") must
            ' be set here. If it is Nothing, ToString raises and the Catch leaves the drop-down
            ' unbound.
            Query = Query & "pc.contact_id " & _
                            "NOT " & _
                            "IN(SELECT dc.contact_id FROM note_contact dc WHERE dc.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'" & _
                            " AND dc.contact_id IS NOT NULL" & _
                            ") UNION ALL" & _
                            " SELECT DISTINCT c.contact_id AS ContactID," & _
                            "CASE WHEN pm.member_role IS NOT NULL THEN" & _
                            " c.contact_name + ', ' + pm.member_role " & _
                            "ELSE c.contact_name" & _
                            " END AS Contact_Name" & _
                            " FROM project_member pm" & _
                            " LEFT JOIN contact c ON pm.user_id = c.user_id" & _
                            " WHERE pm.ol_client_id = 1 AND pm.flag_active = 1 AND "
            If CurrentProjectId <> "" Then Query &= "pm.project_id = '" & fp_SqlText(CurrentProjectId) & "' AND "
            Query = Query & "pm.user_id " & _
                            "NOT " & _
                            "IN " & _
                            "( SELECT dc.contact_id FROM note_contact dc WHERE dc.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'" & _
                            " AND dc.contact_id IS NOT NULL" & _
                            ") )AS _Table GROUP BY contactID "
            'ViewState to carry on the SQL with the datarow insertion to create the combo
            Me.ViewState("_SQLContacts") = Query
            wo_dt = New DataTable
            row = wo_dt.NewRow
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            row = wo_dt.NewRow
            row(1) = ""
            ' This query returns ContactID first and Contact_Name second, so the placeholder's
            ' Guid.Empty goes into column 0, the reverse of the other combos.
            row(0) = Guid.Empty
            wo_dt.Rows.InsertAt(row, 0)
            ddlprojectContact.Items.Add("")
            ddlprojectContact.DataSource = wo_dt
            ddlprojectContact.DataTextField = "Contact_Name"
            ddlprojectContact.DataValueField = "ContactID"
            ddlprojectContact.DataBind()
            wo_dt.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_FillGridNotes()
        Dim Query As String
        Dim wo_dt As DataTable
        Try

            'wrote a bad patch for the catch all if null is passed
            Dim subpid As String = String.Empty
            subpid = Me.ViewState("Project_ID")
            ' No real project is known when ViewState holds Nothing, an empty string, Guid.Empty
            ' text or "&nbsp;". All of these become empty, and the grid then shows notes whose
            ' note_project row has a NULL project_id.
            If subpid = Guid.Empty.ToString Or subpid = Nothing Or subpid = "&nbsp;" Then
                subpid = ""
            End If
            Query = "SELECT  n.note_id,n.create_date,"
            ' SQL Server style 100 ends with the time as hh:miAM. The right seven characters of a
            ' value ending in 10:05PM give 10:05PM, and a morning time keeps its leading space, as
            ' in " 9:05AM".
            Query = Query & "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name,"
            Query = Query & "n.clc_note_type,n.clc_contact_name,n.note_comment from note n "
            Query = Query & " INNER JOIN [user_table] ut on n.created_by_id=ut.user_id  "
            Query = Query & " INNER JOIN note_project np on n.note_id=np.note_id "
            If subpid = "" Or subpid = Nothing Then
                Query = Query & " WHERE  np.project_id IS NULL"
            Else
                Query = Query & " WHERE np.project_id='" & fp_SqlText(subpid) & "'"
            End If

            Dim FromDate As Date
            ' Without a From date the range starts at a fixed early date, so older notes still
            ' match.
            If Not String.IsNullOrEmpty(txtfilterNoteFrom.Text) Then FromDate = CDate(txtfilterNoteFrom.Text.Trim) _
            Else FromDate = "01/01/1990"


            Dim ToDate As Date

            If Not String.IsNullOrEmpty(txtfilterNoteTo.Text) Then
                ToDate = CDate(txtfilterNoteTo.Text.Trim)
                'Add a day one because the time is 12:00
                ToDate = DateAdd(DateInterval.Day, 1, ToDate)
            Else
                ' Without a To date the range ends at the midnight that starts tomorrow, so notes
                ' created today are included.
                ToDate = DateAdd(DateInterval.Day, 1, Date.Today)
            End If
            ' Both bounds are written as yyyy-MM-ddTHH:mm:ss with the invariant culture, a form
            ' SQL Server reads the same way under any language setting. BETWEEN includes both
            ' ends, so a note stamped exactly at the upper midnight also matches.
            Query = Query & " AND	n.create_date BETWEEN '" & FromDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & ToDate.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' "
            'Filters
            If ddlfilterCreatedBy.Text <> "" AndAlso ddlfilterCreatedBy.Text <> Guid.Empty.ToString Then Query = Query & " AND N.created_by_id = '" & _
                                                                                            fp_SqlText(ddlfilterCreatedBy.SelectedItem.Value) & "'"
            ' A list control's Text is its selected value, which lets the placeholder be skipped.
            ' The filter then compares the selected item's text with clc_note_type, because the
            ' note row stores its type as text.
            If ddlfilterType.Text <> "" AndAlso ddlfilterType.Text <> Guid.Empty.ToString Then Query = Query & " AND N.clc_note_type = '" & _
                                                                                            fp_SqlText(ddlfilterType.SelectedItem.Text) & "'"

            wo_dt = New DataTable
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            gridNotes.DataSource = wo_dt
            gridNotes.DataBind()
            wo_dt.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fpfilldata()
        Dim Query As String
        Dim wo_dt As DataTable
        Try
            Dim noteID As String
            ' Only an existing note named in the query string is loaded. A new note keeps the
            ' defaults that Page_Load set.
            If Request.QueryString("noteID") Is Nothing Or Request.QueryString("noteID") = "" Then Exit Sub
            noteID = Request.QueryString("noteID")

            Dim currpid As String = ""
            If Me.ViewState("Project_ID") <> Nothing Then currpid = Me.ViewState("Project_ID").ToString

            Query = "SELECT  n.note_id,n.create_date,"
            Query = Query & "right(convert(varchar,n.create_date,100),7) as create_Time,n.created_by_id,ut.clc_user_name,"
            Query = Query & "n.clc_note_type,n.clc_contact_name,n.note_comment,p.project_number +':'+ p.project_name as "
            Query = Query & "project_fullname " & " FROM note n "
            Query = Query & " LEFT OUTER JOIN [user_table] ut on n.created_by_id=ut.user_id  "
            Query = Query & " LEFT OUTER JOIN note_project np on n.note_id=np.note_id "
            Query = Query & " LEFT OUTER JOIN project p on np.project_id=p.project_id "
            Query = Query & " WHERE n.note_id='" & fp_SqlText(noteID) & "'"
            ' With a project in ViewState, a note not linked to that project returns no row.
            If currpid <> "" Then Query = Query & " AND np.project_id='" & fp_SqlText(currpid) & "'"

            wo_dt = New DataTable
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)

            ' When no row came back, Rows(0) raises and the empty Catch leaves all fields as they
            ' were.
            txtCreatedDate.Text = CDate(wo_dt.Rows(0).Item("create_date")).ToString + ""
            txtCreateTime.Text = wo_dt.Rows(0).Item("create_Time") & ""
            txtclcprojectnamefull.Text = wo_dt.Rows(0).Item("project_fullname") & ""
            txtComments.Text = wo_dt.Rows(0).Item("note_comment") & ""
            ' The note stores its type as text, so the item is found by text and then selected by
            ' its value. A text with no matching item leaves the selection unchanged.
            Dim noteTypeItem As ListItem = ddlNoteType.Items.FindByText(wo_dt.Rows(0).Item("clc_note_type") & "")
            If noteTypeItem IsNot Nothing Then ddlNoteType.SelectedValue = noteTypeItem.Value

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles donBtn.Click

        ' fp_SaveData reports failure only through saveFailed. On success, the popup closes and
        ' the script tries the opener's refreshPage('Notes'), ignoring any script error.
        fp_SaveData()
        If saveFailed Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "savefailed", "alert('The note could not be saved.');", True)
        Else
            'refresh the grid 
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Notes');}catch(e){}", True)
        End If
    End Sub
    ''' <summary>
    ''' procName is the postback source handed over by Page_Load; it is empty when the done button
    ''' calls this method.
    ''' </summary>
    Private Sub fp_SaveData(Optional ByVal procName As String = "")
        Try
            'Project Section
            'Get the project Id
            Dim Project_ID As String = Me.ViewState("Project_ID")

            'Create note object
            Dim noteObj As New note
            'Create Note Contact
            Dim noteContactsObj As note_contact
            'Create Note Project Object
            Dim noteProjectsObj As note_project

            Dim sqlProjectInfo As String
            Dim dtProjectInfo As DataTable

            'Check if the project section is filled prior to apply inforamiton to cubic


            If Project_ID & "" <> "" Then noteObj.clc_project_id = Guid.Parse(Project_ID)

            ' The id comes from ViewState when the first request set it. Otherwise a fresh GUID is
            ' used, which the insert branch below stores.
            If Me.ViewState("noteID") <> Nothing Then
                noteObj.note_id = Guid.Parse(Me.ViewState("noteID").ToString)
            Else
                noteObj.note_id = Guid.NewGuid()
            End If

            ' With a date but no time, gf_getCompleteDate supplies the date. With both, the date
            ' text plus " 02:30 PM", for example, is parsed as one value. If that parse fails, the
            ' note gets the client's date at midnight, or the server's date when the session has
            ' none. With no date at all, create_date is left unset.
            If txtCreateTime.Text = "" And txtCreatedDate.Text <> "" Then
                'fix time zone
                noteObj.create_date = Project.gf_getCompleteDate("create_date", "note", "note_id", noteObj.note_id.ToString, txtCreatedDate.Text.Trim)
            ElseIf txtCreatedDate.Text <> "" Then
                Dim ClientDateTime As Object
                If Not Session("ClientDate") Is Nothing Then
                    ClientDateTime = Session("ClientDate").Date
                Else
                    ClientDateTime = Date.Now().Date
                End If
                Dim parsedDateTime As Date
                If Date.TryParse(txtCreatedDate.Text.Trim & " " & txtCreateTime.Text, parsedDateTime) Then ClientDateTime = parsedDateTime
                noteObj.create_date = ClientDateTime
            End If

            ' Guid.Parse raises for a value that is not a GUID, which ends the save with
            ' saveFailed set. The blank placeholder row carries Guid.Empty, so it parses.
            noteObj.pref_note_type_id = Guid.Parse(ddlNoteType.SelectedItem.Value)

            noteObj.note_comment = txtComments.Text.Trim
            noteObj.ol_client_id = 1
            noteObj.modify_date = AOCulture.gf_ConvertToSystemDate(Date.Now)
            ' Session gs_user_id must hold a GUID string, or the save fails in the same way.
            noteObj.modified_by_id = Guid.Parse(Session("gs_user_id"))
            'Get project name/number for concatenation
            If Me.ViewState("Project_ID") & "" <> "" Then
                sqlProjectInfo = "SELECT project_name,project_number FROM project WHERE project_id='" _
                & fp_SqlText(Me.ViewState("Project_ID").ToString) & "' "
                dtProjectInfo = New DataTable
                dtProjectInfo = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), sqlProjectInfo)
                If dtProjectInfo.Rows.Count > 0 Then
                    noteObj.clc_project_name = dtProjectInfo.Rows(0).Item("project_name").ToString
                    noteObj.clc_project_number = dtProjectInfo.Rows(0).Item("project_number").ToString
                    noteObj.clc_project_id = Guid.Parse(Me.ViewState("Project_ID").ToString)
                    ' Number and name are joined with a space here, as in fp_create_New_Record.
                    noteObj.clc_project_name_full = noteObj.clc_project_number & " " & noteObj.clc_project_name
                End If
            End If


            ' The type text is stored alongside its id, because fp_FillGridNotes filters on this
            ' text and fpfilldata selects by it.
            noteObj.clc_note_type = ddlNoteType.SelectedItem.Text

            'Create Note Contact Object
            noteContactsObj = New note_contact
            noteContactsObj.note_contact_id = Guid.NewGuid()

            ' contact_id is never set on this object. This object and noteProjectsObj are inserted
            ' only in the insert branch below.
            If Not Me.ViewState("noteID") Is Nothing Then noteContactsObj.note_id() = Guid.Parse(Me.ViewState("noteID").ToString)


            noteContactsObj.ol_client_id = Session("gs_ol_client")

            'Create Note Project Object and feed information
            noteProjectsObj = New note_project
            noteProjectsObj.note_project_id = Guid.NewGuid()
            noteProjectsObj.note_id = noteObj.note_id
            If Me.ViewState("Project_ID") & "" <> "" Then noteProjectsObj.project_id = Guid.Parse(Project_ID)
            noteProjectsObj.ol_client_id = Session("gs_ol_client")
            'An existing note is changed only by the rule that enables its edit controls
            Dim mayEdit As Boolean = Not (Session("NotesSec")(AppEnum.NotesSecurity.Noteedit) = 0 And LorleNia.Security.gf_IsCreator("note", "note_id", noteObj.note_id))
            'If note ID is null then Insert


            If Me.ViewState("noteID") Is Nothing Then

                'No Query string means there is no real note yet, therefore the insert-on-close route
                If Request.QueryString("noteID") Is Nothing Or Request.QueryString("noteID") = "" Then

                    ' Reached when neither ViewState nor the query string holds a note id. The
                    ' note and its two link rows are inserted here, using the id chosen above.
                    noteObj.Insert_note()
                    noteContactsObj.Insert_note_contact()
                    noteProjectsObj.Insert_note_project()
                Else
                    noteObj.note_id = Guid.Parse(Request.QueryString("noteID"))
                    ' mayEdit is False when the edit flag is zero and the current user created the
                    ' note, which matches the lock set in Page_Load.
                    If mayEdit Then noteObj.Update_note(noteObj.note_id)
                End If

            Else
                ' The usual postback path: the note created or opened on the first request is
                ' updated in place.
                noteObj.note_id = Guid.Parse(Me.ViewState("noteID").ToString)
                If mayEdit Then noteObj.Update_note(noteObj.note_id)
            End If

            ' Rebinding here puts the saved changes into the grid before the page returns.
            fp_FillGridNotes()

            Session("_currwindowLog") = "pnlNotes"

            ' The postback source text, such as fp_AssignProject(), runs as client script once the
            ' save has finished.
            If procName <> "" Then ScriptManager.RegisterStartupScript(Me, Me.GetType, "callProcedures", procName, True)

        Catch ex As Exception
            ' Any exception ends the save at that step, and steps already done are not undone.
            saveFailed = True
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a note row at once, together with its note_contact and note_project rows, so
    ''' contacts and documents can be linked before the user saves. The new id goes into ViewState
    ''' only after all three inserts have succeeded.
    ''' </summary>
    Private Sub fp_create_New_Record()
        Dim Query As String
        Dim wo_dt As DataTable

        Try
            'Make sure that the textboxes are blanks otherwise all will be duplicated 
            clear_ctrls()

            'Get the project Id
            Dim Project_ID As String = ""
            Dim projname As String = ""
            Dim projnum As String = ""


            ' Project_ID starts from ViewState, and the project name lookup uses that value. For a
            ' note not opened from a contact page, the session pid may replace it below.
            Project_ID = Me.ViewState("Project_ID")
            'Get project name/number for concatenation
            If Project_ID & "" <> "" Then
                Query = "SELECT project_name,project_number FROM project WHERE project_id='" _
                & fp_SqlText(Project_ID) & "' "
                wo_dt = New DataTable
                wo_dt = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), Query)
                If wo_dt.Rows.Count > 0 Then
                    projname = wo_dt.Rows(0).Item("project_name").ToString
                    projnum = wo_dt.Rows(0).Item("project_number").ToString
                    txtclcprojectnamefull.Text = projnum & " " & projname
                    'In order to save the data throw a view state
                    Me.ViewState("Project_Number") = projnum
                    Me.ViewState("Project_Name") = projname
                End If
            End If
            'Create note object
            Dim noteObj As New note

            'Project Section
            If Me.ViewState("Parent_Page") <> "contact" Then
                ' A note started from a contact page gets no project fields. The note_project row
                ' below still uses whatever Project_ID holds at that point.
                If Session("pid") <> Nothing Then Project_ID = Session("pid").ToString
                If Project_ID & "" <> "" Then noteObj.clc_project_id = Guid.Parse(Project_ID)
                noteObj.clc_project_name = projname
                noteObj.clc_project_number = projnum
                If Project_ID & "" <> "" Then noteObj.clc_project_id = Guid.Parse(Project_ID)
                noteObj.clc_project_name_full = projnum & " " & projname
            End If
            'End section

            noteObj.note_id = Guid.NewGuid()
            ' create_date here comes from the server clock, while the text boxes show the client
            ' date kept in session.
            noteObj.create_date = Date.Now
            noteObj.created_by_id = Guid.Parse(Session("gs_user_id"))
            noteObj.ol_client_id = 1
            noteObj.modify_date = AOCulture.gf_ConvertToSystemDate(Date.Now)
            noteObj.modified_by_id = Guid.Parse(Session("gs_user_id"))


            'Create Note Contact Object
            Dim noteContactsObj As New note_contact
            With noteContactsObj
                .note_contact_id = Guid.NewGuid()
                .note_id = noteObj.note_id
                ' A contact in session wins. Otherwise the project's own contact_id is used, and
                ' that contact's name is copied into clc_contact_name. If neither exists,
                ' contact_id stays unset.
                If Session("ContactId") <> Nothing Then
                    .contact_id = Guid.Parse(Session("ContactId"))
                    Query = "SELECT contact_name FROM contact WHERE contact_id='" & .contact_id.ToString & "'"
                    noteObj.clc_contact_name = mdlData.gf_ExecuteQueryScalar(Query, CType(Session("cnGlobal"), SqlConnection))
                Else
                    Query = "SELECT contact_id FROM project WHERE project_id='" & fp_SqlText(Project_ID) & "'"
                    Query = mdlData.gf_ExecuteQueryScalar(Query, CType(Session("cnGlobal"), SqlConnection))
                    ' An empty scalar means the project has no contact.
                    If Query <> "" Then
                        .contact_id = Guid.Parse(Query)
                        Query = "SELECT contact_name FROM contact WHERE contact_id='" & .contact_id.ToString & "'"
                        noteObj.clc_contact_name = mdlData.gf_ExecuteQueryScalar(Query, CType(Session("cnGlobal"), SqlConnection))
                    End If
                End If
                .ol_client_id = 1
                'Administrate the trigger/store-procedure from SQL for better control
                .Insert_note_contact() 'There is sql code to insert this on new note creation 
            End With

            Dim noteProjectsObj As New note_project
            noteProjectsObj.note_project_id = Guid.NewGuid()
            noteProjectsObj.note_id = noteObj.note_id
            If Not Project_ID & "" = "" Then noteProjectsObj.project_id = Guid.Parse(Project_ID)
            noteProjectsObj.ol_client_id = Session("gs_ol_client")


            ' The note row is inserted after its note_contact row and before its note_project row.
            noteObj.Insert_note()
            noteProjectsObj.Insert_note_project()
            Me.ViewState("noteID") = noteObj.note_id
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both filter combos and both date boxes. Any change rebinds the grid with
    ''' all current filters.
    ''' </summary>
    Protected Sub ddlfilterType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlfilterCreatedBy.SelectedIndexChanged _
    , ddlfilterType.SelectedIndexChanged, txtfilterNoteFrom.TextChanged, txtfilterNoteTo.TextChanged
        Try
            fp_FillGridNotes()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddContact.Click
        Try
            Dim projcontactObj As New note_contact
            Dim noteObj As New note


            ' The note id must already be in ViewState. hdn_contact holds the chosen contact id
            ' posted from the page.
            Dim existingQuery As String = ""
            existingQuery = "SELECT 	COUNT(n.note_id) FROM  note_contact n" &
                                " WHERE n.ol_client_id = 1 AND n.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'" &
                                " AND n.contact_id = '" & fp_SqlText(hdn_contact.Value) & "'"
            Dim strDublicateCheck As String
            strDublicateCheck = mdlData.gf_ExecuteQueryScalar(existingQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' A zero count means the link is new. After inserting it, the grid and drop-down are
            ' rebound, and the note's contact name is set from hdnContactName.
            If CInt(strDublicateCheck) = 0 Then


                projcontactObj.note_contact_id = Guid.NewGuid()
                projcontactObj.contact_id = Guid.Parse(hdn_contact.Value)
                projcontactObj.ol_client_id = 1

                projcontactObj.note_id = Guid.Parse(Me.ViewState("noteID").ToString)
                projcontactObj.Insert_note_contact()
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()


                'UpdateNote Contact
                noteObj.note_id = projcontactObj.note_id
                noteObj.clc_contact_name = hdnContactName.Value
                noteObj.Update_note(projcontactObj.note_id)

            End If

            'Check is greater than 1
            existingQuery = "SELECT 	COUNT(n.note_id) FROM  note_contact n" &
                                " WHERE n.ol_client_id = 1 AND n.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"

            existingQuery = mdlData.gf_ExecuteQueryScalar(existingQuery, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' A second count over all of the note's links decides the summary name. For example,
            ' adding B to a note already linked to A gives 2, so clc_contact_name becomes
            ' "Multiple", overriding the name set above.
            If CInt(existingQuery) > 1 Then
                noteObj.note_id = Guid.Parse(Me.ViewState("noteID").ToString)
                noteObj.clc_contact_name = "Multiple"
                noteObj.Update_note(noteObj.note_id)
            End If


        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAllContact.Click
        Try
            Dim _pid As String
            If Me.ViewState("Project_ID") <> Nothing Then
                _pid = Me.ViewState("Project_ID")
            Else
                _pid = Session("pid").ToString()
            End If

            Dim projcontactObj As New note_contact
            Dim Query As String = ""
            ' Reruns the query last used to fill the drop-down, so the rows inserted match that
            ' list without its placeholder row.
            Query = Me.ViewState("_SQLContacts")
            Dim dt_contacts As New DataTable

            dt_contacts = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            If Not dt_contacts Is Nothing Or dt_contacts.Rows.Count > 0 Then

                'The sql string manipulation removed the duplication items therefore a CustomValidator is not needed
                For i As Integer = 0 To dt_contacts.Rows.Count - 1
                    Query = ""
                    ' Each contact is counted against note_contact again and skipped when a link
                    ' already exists.
                    Query = "SELECT COUNT(note_id) FROM note_contact WHERE note_id='" _
                    & fp_SqlText(Me.ViewState("noteID").ToString) & "' AND contact_id='" & dt_contacts.Rows(i).Item("contactid").ToString() _
                    & "';"
                    Query = mdlData.gf_ExecuteQueryScalar(Query, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If Query <> "" AndAlso CInt(Query) > 0 Then Continue For
                    ' One object is reused for every insert, so each pass sets a fresh
                    ' note_contact_id before inserting.
                    projcontactObj.note_contact_id = Guid.NewGuid()
                    If Not dt_contacts.Rows(i).Item("contactid").ToString = "" Then projcontactObj.contact_id = dt_contacts.Rows(i).Item("contactid")
                    projcontactObj.note_id = Guid.Parse(Me.ViewState("noteID").ToString)
                    projcontactObj.ol_client_id = 1
                    projcontactObj.Insert_note_contact()
                Next
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
            End If
            Dim noteObj As New note

            'Check is greater than 1
            Query = "SELECT 	COUNT(n.note_id) FROM  note_contact n" &
                                " WHERE n.ol_client_id = 1 AND n.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"

            Query = mdlData.gf_ExecuteQueryScalar(Query, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' As in btnAddContact_Click, more than one link sets the name to "Multiple". With one
            ' link or none, the name is left as it is.
            If CInt(Query) > 1 Then
                noteObj.clc_contact_name = "Multiple"
                noteObj.Update_note(Guid.Parse(Me.ViewState("noteID").ToString))
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_fillAssignedContacts()
        Dim Query As String = ""
        If Not Me.ViewState("noteID") Is Nothing Then
            ' note_contact_id is the first selected column. gridContact_DeleteCommand parses a
            ' GUID from the first cell of a row.
            Query = "SELECT nc.note_contact_id,c.contact_name,c.company_name FROM note_contact nc INNER JOIN contact c on nc.contact_id=c.contact_id "
            Query = Query & "Where nc.note_id='" & fp_SqlText(Me.ViewState("noteID").ToString) & "';"
            Dim wo_dt As New DataTable
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            ' Nothing is bound when no note id exists, so the grid keeps its earlier content.
            If Not wo_dt Is Nothing Or wo_dt.Rows.Count > 0 Then
                gridContact.DataSource = wo_dt
                gridContact.DataBind()
            End If
        End If
    End Sub

    Private Sub fp_fillAssignedDocuments()
        Dim Query As String = ""
        If Not Me.ViewState("noteID") Is Nothing Then

            'the previous query had a problem when there is a document assigned to a project and a note but not on the contact spot there migth be null for the contact
            Query = "SELECT nd.note_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            Query = Query & "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            Query = Query & "FROM document d "
            Query = Query & "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            Query = Query & "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            Query = Query & "LEFT JOIN note_document nd  ON  d.document_id= nd.document_id "
            Query += "WHERE  nd.note_id = '" & fp_SqlText(Me.ViewState("noteID") & "") & "' "
            Query += "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim wo_dt As New DataTable
            wo_dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            If Not wo_dt Is Nothing Or wo_dt.Rows.Count > 0 Then
                gridDocs.DataSource = wo_dt
                gridDocs.DataBind()
            End If
        End If
    End Sub

    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        Try
            ' The first cell must parse as a GUID. Otherwise Parse raises and the empty Catch
            ' leaves the link in place.
            Dim noteContactId As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim noteContactObj As New note_contact
            noteContactObj.Delete_note_contact(noteContactId)

            Dim Query As String
            Query = "SELECT 	COUNT(n.note_id) FROM  note_contact n" &
                          " WHERE n.ol_client_id = 1 AND n.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"

            Query = mdlData.gf_ExecuteQueryScalar(Query, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' After the delete, the summary name is recomputed. Two or more remaining links give
            ' "Multiple", one gives that contact's name, and none gives an empty name, because the
            ' Nothing scalar plus "" is empty.
            If CInt(Query) > 1 Then
                Query = "Update Note Set clc_contact_name='Multiple' WHERE note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"
                gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            Else
                Query = "Select Contact_name  from note_contact NC INNER JOIN Contact C  ON NC.Contact_id=C.Contact_ID WHERE NC.note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"
                Dim ContactName As String
                ContactName = mdlData.gf_ExecuteQueryScalar(Query, CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection)) & ""
                Query = "Update Note Set clc_contact_name='" & fp_SqlText(ContactName) & "' WHERE note_id = '" & fp_SqlText(Me.ViewState("noteID").ToString) & "'"
                gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), Query)
            End If

            ' The drop-down is rebuilt against the links that remain.
            fp_fillAssignedContacts()
            fp_Fill_Project_Contact_Dropdownlist()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkDel.Click

        Try

            ' Variables
            Dim myNoteID As Guid
            Dim myNewNote As New note
            Dim myNewNoteProject As New note_project
            Dim myNewNoteContact As New note_contact
            Dim myargs As New EventArgs()

            ' Set myNoteID
            myNoteID = Guid.Parse(ViewState("noteID").ToString)

            ' Delete rights follow the same rules as the delete links
            Dim isCreator As Boolean = LorleNia.Security.gf_IsCreator("note", "note_id", myNoteID)
            ' Exits without deleting when index 3 is zero for the creator or index 4 is zero for
            ' another user. Page_Load used the same pairing for hdnDelNotes and hdnDelNotesall.
            If (isCreator AndAlso Session("NotesSec")(3) = 0) OrElse (Not isCreator AndAlso Session("NotesSec")(4) = 0) Then Exit Sub

            ' Delete note, note_project, note_contact
            myNewNote.Delete_note(myNoteID)
            ' The note and its project and contact links are all removed by note id, before the
            ' popup closes and the opener reloads.
            myNewNoteProject.Delete_note_project(myNoteID, "")
            myNewNoteContact.Delete_note_contact(myNoteID)

            ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "window.close(); parent.window.opener.document.location.reload();", True)

        Catch ex As Exception
        End Try

    End Sub

    Private Sub clear_ctrls()

    End Sub


    Protected Sub lnlkAssingProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnlkAssingProject.Click
        ' Runs the same save, and the same close or failure alert, as the done button.
        donBtn_Click(Nothing, Nothing)
    End Sub

    Protected Sub clr_filter_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles clr_filter.Click
        ' Only the date filters are cleared. Both drop-down filters keep their selection and still
        ' apply to the rebound grid.
        txtfilterNoteFrom.Text = ""
        txtfilterNoteTo.Text = ""
        fp_FillGridNotes()
    End Sub

    Protected Sub lnkbtnviewproject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnviewproject.Click

        ' Only index 1 is checked here. It can set hdnAssignNotesDocument to "false" but never
        ' back to "true".
        If Session("NotesSec")(1) = 0 Then
            hdnAssignNotesDocument.Value = "false"
        End If

        'Check the current noteID and send it back
        If Me.ViewState("Project_ID") Is Nothing OrElse Me.ViewState("Project_ID") = "" Then Me.ViewState("Project_ID") = mdlData.gf_ExecuteQueryScalar("SELECT Project_Id from Note_Project WHERE Note_Id='" & fp_SqlText(Request.QueryString("NoteID")) & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))

        ' When ViewState has no project, the note's note_project row supplies one. QueryString
        ' lookups ignore case, so "NoteID" reads the same value as noteID. If still no project is
        ' found, the click does nothing.
        If Not Me.ViewState("Project_ID") Is Nothing AndAlso Not Me.ViewState("Project_ID").ToString.Trim = "" Then
            Dim tmpp As String

            tmpp = "window.close(); window.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            ' The project id is URL-encoded before it is placed in the script.
            tmpp = tmpp & "pid=" & HttpUtility.UrlEncode(Me.ViewState("Project_ID").ToString) & "&Page=Project';"

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", tmpp, True)
        End If


    End Sub

    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContact.ItemDataBound
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            ' When index 5 is zero, the delete button shows the security message and returns
            ' false, which stops the click from posting back. Otherwise the user must confirm the
            ' delete.
            If Session("NotesSec")(5) = 0 Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Note Contacts','Notes');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' FromList adds a requestFrom that points back to the notes list. With neither FromList
        ' nor LogPage present, hdnModule is left unchanged.
        If Not Request.QueryString("FromList") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/NotesList.aspx"
        ElseIf Not Request.QueryString("LogPage") Is Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage")
        End If

        ' Counterpart of the gf_RemoveFormat call in Page_Load, applied just before rendering.
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtCreatedDate, txtfilterNoteFrom, txtfilterNoteTo)


    End Sub

    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        Try
            ' Delete reads its id from the second cell, while ItemDataBound takes the row id from
            ' the first. Text that is not a GUID raises, and the Catch leaves the link in place.
            Dim notedocumentId As Guid = Guid.Parse(e.Item.Cells(1).Text)
            Dim notedoculentObj As New note_document
            notedoculentObj.Delete_note_document(notedocumentId)
            fp_fillAssignedDocuments()

        Catch ex As Exception
        End Try
    End Sub


    Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then
            Dim RowId As String = e.Item.Cells(0).Text
            Dim rowUNCPath As String = e.Item.Cells(2).Text
            ' Rows whose eighth cell reads EMAIL, in any case, open the e-mail view with the first
            ' cell as Id. Other rows open the document view with it as docId, plus the URL-encoded
            ' path from the third cell.
            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.location='../DocumentManagement/EmailInfo.aspx?" & _
                                                    "Id=" & RowId & "&Page=" & HttpUtility.UrlEncode(Request.QueryString("LogPage")) & "&cancel=" & HttpUtility.UrlEncode(Request.QueryString("cancel")) & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=920,left=80,top=109.5';")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.location='../Project/ProjectDocumentInfoView.aspx?" & _
                                                    "docId=" & RowId & "&Page=" & HttpUtility.UrlEncode(Request.QueryString("LogPage")) & "&cancel=" & HttpUtility.UrlEncode(Request.QueryString("cancel")) & "&docPath=" & HttpUtility.UrlEncode(rowUNCPath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
            End If
            ' Index 6 gates the deletion of document links in the same way index 5 gates contact
            ' links.
            If Session("NotesSec")(6) = 0 Then
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete Note Documents','Notes');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If
        End If
    End Sub

    Private Sub lnkPrintNote_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintNote.Click
        Try
            Dim relationID As String
            Dim wherestr As String
            Dim ReportSessionName As String
            Dim para As String
            Dim errstr As String
            'Print Parameters
            Dim ReportName As String

            relationID = "Note Detail"
            ' The report filter doubles any double quote inside the id, while para doubles single
            ' quotes through fp_SqlText.
            wherestr = " {Report_DataTable.NOTEID} = """ & (Request.QueryString("noteID") & "").Replace("""", """""") & """"
            ReportSessionName = "ReportDocument_" & relationID
            para = "NOTEID = '" & fp_SqlText(Request.QueryString("noteID")) & "'"

            errstr = report.PrintReport(relationID, 0, wherestr, Nothing, Nothing, Nothing, False, para, "")

            ' Success needs both an empty error string and a session entry named
            ' ReportDocument_Note Detail. Server.UrlEncode turns that name into
            ' ReportDocument_Note+Detail in the URL.
            If errstr = String.Empty Then
                If Not Session(ReportSessionName) Is Nothing Then
                    ' This overload adds no script tags of its own, so the text carries them.
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(ReportSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>True when the note of the id was created by the logged-in user (read from the note row).</summary>
    Private Function fp_IsNoteCreator(ByVal noteID As String) As Boolean
        ' An empty or non-GUID id returns False, and AndAlso then skips the creator lookup.
        Dim id As Guid
        Return Guid.TryParse(noteID & "", id) AndAlso LorleNia.Security.gf_IsCreator("note", "note_id", id)
    End Function

    'Doubles single quotes so a value can stand inside a quoted SQL literal
    Private Function fp_SqlText(ByVal value As String) As String
        ' Nothing becomes an empty string, so the caller's quotes still form a valid literal. For
        ' example, it's becomes it''s.
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function


End Class
End Namespace
