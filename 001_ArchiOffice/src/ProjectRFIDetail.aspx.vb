Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Globalization
Imports System.Collections.Generic
'This page also contains methods and functions using in Project/RFI
Public Class ProjectRFIDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each request first checks the session, then fills the form. On a first load, security flags
    ''' become hidden fields and the project id is resolved. An RFI_ID in the query string loads
    ''' that RFI; without one, a new RFI is created and loaded. On a postback, the date boxes are
    ''' unformatted and the posted event-source value chooses an action.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must match the current SessionID; a mismatch means the session was lost or
        ' replaced. The timeout message is written and Response.End stops the request, so nothing
        ' below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Copies the session mode into a hidden field so the client page can read it.
        hdnAOMode.Value = CType(Session("Mode"), String)

        'register product flavor - force set this for new page loads (this actions are in Page_Load).
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        'register product mode.
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try
            ' Date format info is added here and again after the Try block, so it is still
            ' registered when the Try exits through its empty Catch.
            AOCulture.gf_AddDateFormatInfo(Me)

            If Not IsPostBack Then
                ' The RFI security table is cached in the session on first use. The item-bound
                ' handlers for both grids index into Session("RFISec"), so they depend on it being
                ' set here.
                If Session("RFISec") Is Nothing Then Session("RFISec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.RFIs)
                ' Each permission check turns into the string "false" when the object has no
                ' access, and "true" for any other permission code.
                If Session("RFISec")(LorleNia.Security.SecObjects.Contact) = LorleNia.Security.SecPerCode.AllowNoAccess Then
                    hdnAssignRFIContact.Value = "false"
                Else : hdnAssignRFIContact.Value = "true"
                End If

                If Session("RFISec")(LorleNia.Security.SecObjects.Document) = LorleNia.Security.SecPerCode.AllowNoAccess Then
                    hdnAssignRFIDocuments.Value = "false"
                Else : hdnAssignRFIDocuments.Value = "true"
                End If

                ' With no access to the RFI module and no pending ActionMode, the form is locked:
                ' hdnEditRFI is set and the inputs are disabled. fp_Create_New_Record sets
                ' ActionMode to "insert" and calls fp_enableCntrls to undo this lock.
                ' fp_Update_Existing_Record clears ActionMode again, so the lock returns on the
                ' next first load.
                If (Session("RFISec")(LorleNia.Security.SecObjects.RFIModule) = LorleNia.Security.SecPerCode.AllowNoAccess) And _
                   ((Session("ActionMode") Is Nothing) Or (Session("ActionMode") = "")) Then
                    hdnEditRFI.Value = "true"
                    lnkAssignProject.Enabled = False
                    lnkbtnAssignDocs.Enabled = False
                    txtCreateTime.Enabled = False
                    txtCreatedDate.Enabled = False
                    txtDescription.Enabled = False
                    txtDateReceived.Enabled = False
                    txtDueDate.Enabled = False
                    txtDateReturned.Enabled = False
                    lnkbtnAssignDocs.Enabled = False
                End If


                ' Marks the RFI panel as the current window; donBtn_Click sets the same value
                ' before closing.
                Session("_currwindowLog") = "pnlRFI"

                ' The project id comes from the query string first, then from Session("pid"),
                ' otherwise it is empty. Single quotes in the query value are doubled because the
                ' id is later placed inside SQL string literals, so a'b becomes a''b.
                If Request.QueryString("Project_ID") <> Nothing Then
                    'RFIs list window.
                    ViewState("Project_ID") = Request.QueryString("Project_ID").Replace("'", "''") + ""
                ElseIf Session("pid") IsNot Nothing Then
                    'RFI tab in detail project view screen.
                    ViewState("Project_ID") = Session("pid") & ""
                Else
                    ViewState("Project_ID") = ""
                End If

                If ViewState("Project_ID") & "" <> "" Then
                    fp_getProjectdetails()
                End If

                ' Existing RFI: the id is quote-doubled in the same way and kept in ViewState,
                ' where fpfilldata, the contact methods and the document grid all read it.
                If Request.QueryString("RFI_ID") <> Nothing Then
                    ViewState("RFI_ID") = Request.QueryString("RFI_ID").Replace("'", "''")
                    fpfilldata()
                    fp_FillddlprojectContact()
                    fpFillgridContact()
                    ' Appending "" turns Nothing into "". VB compares a string with Nothing as if
                    ' it were "", so this branch runs only when new_pid holds a non-empty value.
                    If Session("new_pid") & "" <> Nothing Then
                        fp_fillAssignedProject()
                    End If
                    fp_fillAssignedDocuments()
                Else
                    ' New RFI: each default date is the date part of Session("ClientDate") when it
                    ' is present, and otherwise the server's current date.
                    If Session("ClientDate") IsNot Nothing Then
                        txtCreatedDate.Text = Session("ClientDate").Date
                    Else
                        txtCreatedDate.Text = Date.Now.Date
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        txtDateReceived.Text = Session("ClientDate").Date
                    Else
                        txtDateReceived.Text = Date.Now.Date
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        txtDueDate.Text = Session("ClientDate").Date
                    Else
                        txtDueDate.Text = Date.Now.Date
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        ' The "hh:mm tt" format gives a 12-hour time, so 14:05 becomes "02:05 PM".
                        txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else
                        txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If
                    ' Creating the record sets ViewState("RFI_ID") at its end. The contact grid
                    ' and fpfilldata need that id, so they are called after the insert.
                    fp_Create_New_Record()
                    'displaying contact fields to add contact.
                    fpFillgridContact()
                    'fill the created record
                    fpfilldata()
                    fpFillgridContact()
                End If
                ' These calls run on both branches, so on the existing-RFI path the dropdown and
                ' the document grid are bound a second time.
                fp_FillddlprojectContact()
                fp_fillAssignedDocuments()
                If ViewState("Project_ID") & "" <> "" Then
                    ' The overload with an explicit id rewrites the project label from the project
                    ' table as "number:name".
                    fp_fillAssignedProject(ViewState("Project_ID"))
                End If
            End If

            If Page.IsPostBack Then
                ' Dates are shown formatted (Page_PreRender applies the format), so on postback
                ' the format is removed before any handler reads or parses these boxes.
                AOCulture.gf_RemoveFormat(AOCulture.Format.DATE, txtDateReceived, txtDateReturned, txtCreatedDate, txtDueDate)
            End If

            Dim sFunction As Object
            ' postEventSourceID names the posted field whose value identifies what raised the
            ' postback. For the three assign functions, the RFI is saved first, and the function
            ' name is passed on so it runs as client script after the save. "OpenDoc" downloads
            ' the document path held in hdnStoreDocPath, and any other value is ignored.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
                sFunction = Request.Form(postEventSourceID).Trim
                If sFunction = "fp_AssignProject()" Or sFunction = "fp_AssignContacts()" Or sFunction = "fp_AssignDocuments()" Then
                    fp_Update_Existing_Record(sFunction)
                ElseIf sFunction = "OpenDoc" Then
                    downLoadFile()
                Else
                    sFunction = ""
                End If
            End If

        Catch ex As Exception
            'prevent unhandle error if page loaded on another window.
        End Try

        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' Hands the path stored by the client in hdnStoreDocPath to Document.gf_DownloadFile. Any
    ''' exception is discarded, so a failed download leaves the page as it was.
    ''' </summary>
    Private Sub downLoadFile()

        Try
            Dim sDocumentPath As String = hdnStoreDocPath.Value
            Document.gf_DownloadFile(Me, sDocumentPath, "")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses Session("new_pid") to set the project label as "number:name", then clears new_pid so
    ''' the value is used only once. The closing fpfilldata call can replace the label with
    ''' clc_project_name_full stored on the RFI row.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim Sql As String
        Sql = "SELECT project_name,project_number FROM project WHERE project_id='" & Session("new_pid") & "';"
        Dim dtPrjName As DataTable = New DataTable
        dtPrjName = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Sql)
        If dtPrjName.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = dtPrjName.Rows(0)("project_number") & ":" & dtPrjName.Rows(0)("project_name")
        End If
        Session("new_pid") = String.Empty
        fpfilldata()
    End Sub
    ''' <summary>
    ''' Sets the label the same way from the given project id, but leaves the session untouched. The
    ''' colon format matters because fp_Update_Existing_Record splits this label on ":".
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        Dim Sql As String
        Sql = "SELECT project_name,project_number FROM project WHERE project_id='" & pid & "';"
        Dim dtPrjName As DataTable = New DataTable
        dtPrjName = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Sql)
        If dtPrjName.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = dtPrjName.Rows(0)("project_number") & ":" & dtPrjName.Rows(0)("project_name")
        End If
    End Sub

    ''' <summary>
    ''' Re-enables every input disabled by the read-only lock in Page_Load. It also queues the
    ''' client function fp_RestoreNewState to run after the page loads.
    ''' </summary>
    Public Sub fp_enableCntrls()
        lnkAssignProject.Enabled = True
        lnkbtnAssignDocs.Enabled = True
        txtCreateTime.Enabled = True
        txtCreatedDate.Enabled = True
        txtDescription.Enabled = True
        txtDateReceived.Enabled = True
        txtDueDate.Enabled = True
        txtDateReturned.Enabled = True
        lnkbtnAssignDocs.Enabled = True
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RestoreNew", "fp_RestoreNewState();", True)
    End Sub

    ''' <summary>
    ''' Inserts a new RFI as four rows in a fixed order: an event, the rfi row, an rfi_project row
    ''' and an rfi_contact row. The event comes first because the rfi row stores the event_id, which
    ''' is read back from the database by the event's GUID. It ends by pointing the parent window at
    ''' the detail view for the new RFI_ID.
    ''' </summary>
    Private Sub fp_Create_New_Record()
        Try
            ' A user with no module access still gets an editable form for the new record:
            ' ActionMode becomes "insert" and the lock is lifted.
            If Session("RFISec")(LorleNia.Security.SecObjects.RFIModule) = LorleNia.Security.SecPerCode.AllowNoAccess Then
                Session("ActionMode") = "insert"
                fp_enableCntrls()
            End If

            ' A non-empty Session("Recall") is moved into ViewState and cleared. It is set again
            ' at the end of this method to the id of the RFI just created.
            If Session("Recall") <> Nothing Then
                ViewState("RFI_ID") = Session("Recall")
                Session("Recall") = Nothing
            End If
            Dim strProjectID As String
            ' The & "" turns a missing value into "", which VB treats as equal to Nothing. So the
            ' ViewState id is used only when it is non-empty, and Session("pid") is used
            ' otherwise.
            If ViewState("Project_ID") & "" <> Nothing Then
                strProjectID = ViewState("Project_ID")
            Else
                strProjectID = Session("pid")
            End If
            Dim sProjectNumber As String
            Dim sProjectName As String
            Dim rfi_varname As New rfi
            Dim ev As New clsEvents
            Dim rfi_project_varName As New rfi_project
            Dim rfi_contact_varname As New rfi_contact
            rfi_varname.rfi_id = System.Guid.NewGuid
            sProjectNumber = ""
            sProjectName = ""
            'Getting project no and project name
            If strProjectID = "" Then
            Else
                Dim strprosql As String
                strprosql = "SELECT project_name,project_number FROM project WHERE project_id='" & strProjectID & "' "
                Dim dtdetail As New DataTable
                dtdetail = gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), strprosql)
                If dtdetail.Rows.Count > 0 Then
                    sProjectName = dtdetail.Rows(0).Item("project_name").ToString()
                    sProjectNumber = dtdetail.Rows(0).Item("project_number").ToString()

                End If
            End If
            'Setting values to event table and inserting 
            'Create event record

            With ev
                If Not Session("ClientDate") Is Nothing Then
                    .EventDate = Session("ClientDate").Date
                Else
                    .EventDate = Date.Now
                End If
                ' The event date starts as the client or server date, and TryParse replaces it
                ' with the created date whenever the text parses.
                Date.TryParse(txtCreatedDate.Text, .EventDate)
                ' CType throws if the created-date text is not a date. The outer Catch then ends
                ' the method before any row has been saved.
                .create_date = CType(txtCreatedDate.Text, Date)
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .modify_date = Date.Now
                ' The same fixed event type id is written by the create, update and due-date paths
                ' in this page.
                .Event_Type_ID = Guid.Parse("00000005-0000-0000-0000-000000000000")
                .EventDescription = "RFI:"
                .rfi_id = rfi_varname.rfi_id
                .EventType = "RFI"
                .ol_client_id = 1
                .EventAllDay = False
                ' The event row needs a start and end time, as the submittal page gives its event.
                .EventStartTime = "12:00 AM"
                .EventEndTime = "12:00 AM"
                ' The event is linked to a project only when a project id is known.
                If (strProjectID & "" <> "") Then
                    .ProjectID = Guid.Parse(strProjectID)
                End If
                ' A fresh GUID is stored on the event so the same row can be found again to read
                ' its event_id.
                .GUIDevent_id = System.Guid.NewGuid
                .SaveRecord("", "")
            End With
            'Setting values to rfi table and inserting 

            With rfi_varname
                .rfi_id = rfi_varname.rfi_id
                ' Reads back the event_id of the event saved above by looking it up through its
                ' GUIDevent_id.
                .event_id = mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" & ev.GUIDevent_id.ToString & "';", HttpContext.Current.Session("cnGlobal"))
                .ol_client_id = 1
                .create_date = CType(txtCreatedDate.Text, Date)
                .user_id = Guid.Parse(Session("gs_user_id"))
                .modify_date = Date.Now
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .created_by = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                .clc_project_name = sProjectName
                .clc_project_number = sProjectNumber
                .clc_project_name_full = txtclcprojectnamefull.Text
                .create_time = txtCreateTime.Text
                .modified_by = Guid.Parse(Session("gs_user_id"))
                .clc_event_id_Selected = CType(.event_id, Short?)
                .clc_due_date = CType(txtDueDate.Text, Date)
                ' The event id is also kept in the session under event_ID; fpfilldata and
                ' fp_CreateRFIForDueDate write the same key.
                Session("event_ID") = .event_id
                .Insert_rfi()
            End With
            'Setting values to rfi_project table and inserting 

            With rfi_project_varName
                .rfi_project_id = System.Guid.NewGuid
                .rfi_id = rfi_varname.rfi_id
                .ol_client_id = 1
                ' An rfi_project row is inserted even without a project; project_id is set only
                ' when a project id is known. In that case the label shows the number and the name
                ' separated by a space.
                If ViewState("Project_ID").ToString() <> "" Then

                    .project_id = Guid.Parse(strProjectID)
                    txtclcprojectnamefull.Text = sProjectNumber + " " + sProjectName
                Else
                    ViewState("Project_ID") = ""
                End If

                .Insert_rfi_project()
            End With
            'Setting values to rfi_contact table and inserting 

            With rfi_contact_varname
                .rfi_contact_id = System.Guid.NewGuid
                .rfi_id = rfi_varname.rfi_id
                'insert Contact id if assigned 
                If Session("ContactId") <> Nothing Then
                    .contact_id = Guid.Parse(Session("ContactId"))
                Else
                    Dim conctctid As String
                    conctctid = "SELECT contact_id FROM project WHERE project_id='" & strProjectID & "'"
                    conctctid = mdlData.gf_ExecuteQueryScalar(conctctid, Session("cnGlobal"))
                    If conctctid <> "" Then
                        rfi_contact_varname.contact_id = Guid.Parse(conctctid)
                    End If
                End If
                .ol_client_id = 1
                'Insert Contact Id into Contact Table 
                .Insert_rfi_contact()
            End With

            'Creating and setting rfi_id into viewstate 
            ViewState("RFI_ID") = rfi_varname.rfi_id
            'Creating and setting Event_id(auto generated) into viewstate 
            ViewState("eventID") = rfi_varname.event_id
            ' LogPage is encoded for use inside a JavaScript string and defaults to "Project". The
            ' same value fills both the Page and the LogPage parameters of the redirect.
            Dim strLogPage As String = HttpUtility.JavaScriptStringEncode(Request.QueryString("LogPage") & "")
            If strLogPage = "" Then
                strLogPage = "Project"
            End If
            ' Sends the parent window to the RFI detail view with the new RFI_ID, so the freshly
            ' created record is what the user sees next.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "keyp3", "parent.window.location='../Project/ProjectRFIDetailView.aspx?Page=" & strLogPage & "&LogPage=" & strLogPage & "&RFI_ID=" & rfi_varname.rfi_id.ToString & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=18'", True)
            ' Keeps the new RFI id in the session so the next call of this method starts from it.
            Session("Recall") = ViewState("RFI_ID")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads one RFI row into the form. The rfi table is left-joined to rfi_project and filtered by
    ''' the client and the RFI id, and also by project when a project id is known. Only non-null
    ''' columns overwrite the text boxes. The event_id is stored in the session and in
    ''' ViewState("eventID"), which the document grid and the update path read.
    ''' </summary>
    Private Sub fpfilldata()

        Try

            ' Without an RFI id nothing is loaded, so the form keeps whatever values it already
            ' has.
            If ViewState("RFI_ID") Is Nothing Or ViewState("RFI_ID") = "" Then Exit Sub

            If ViewState("Project_ID") IsNot Nothing Then
                Dim sql As String
                'Selecting where rfi_id equals to viewstate created 
                sql = "SELECT R.*, right(convert(varchar,r.create_time,100),7) as createTime FROM rfi R LEFT JOIN rfi_project RP "
                sql = sql & "ON R.rfi_id = RP.rfi_id WHERE "
                ' The project filter is added only when a project id is known. Without it, the
                ' client and RFI id alone select the row.
                If ViewState("Project_ID") & "" <> "" Then
                    sql = sql & " RP.project_id='" & ViewState("Project_ID").ToString & "' AND"
                End If
                sql += " R.ol_client_id = '" & Session("gs_ol_client") & "'"
                sql += " AND R.rfi_id='" & ViewState("RFI_ID") & "';"
                Dim dtdetail As New DataTable
                dtdetail = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)
                'fill Created DAte 

                If Not dtdetail.Rows(0)("create_date") Is DBNull.Value Then
                    txtCreatedDate.Text = dtdetail.Rows(0)("create_date")
                End If
                'fill create_time
                If Not dtdetail.Rows(0)("createTime") Is DBNull.Value Then
                    txtCreateTime.Text = dtdetail.Rows(0)("createTime")
                End If
                'fill project no:proj name
                If Not dtdetail.Rows(0)("clc_project_name_full") Is DBNull.Value Then
                    txtclcprojectnamefull.Text = dtdetail.Rows(0)("clc_project_name_full")
                End If
                'fill description
                If Not dtdetail.Rows(0)("description") Is DBNull.Value Then
                    txtDescription.Text = dtdetail.Rows(0)("description")
                End If

                'fill date received
                If Not dtdetail.Rows(0)("date_received") Is DBNull.Value Then
                    txtDateReceived.Text = dtdetail.Rows(0)("date_received")
                End If
                If Not dtdetail.Rows(0)("date_returned") Is DBNull.Value Then
                    txtDateReturned.Text = dtdetail.Rows(0)("date_returned").ToString
                End If


                'fill due date
                If Not dtdetail.Rows(0)("clc_due_date") Is DBNull.Value Then
                    txtDueDate.Text = dtdetail.Rows(0)("clc_due_date")
                End If

                'event id 
                Session("event_ID") = dtdetail.Rows(0)("event_id")
                ViewState("eventID") = dtdetail.Rows(0)("event_id")
            Else
                ' When ViewState holds no project id at all, only the contact grid is refreshed.
                fpFillgridContact()
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves the form, then closes the popup and asks the opener to refresh its RFI list. The
    ''' try/catch in the script keeps a missing opener from raising a client error.
    ''' </summary>
    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles donBtn.Click
        'Updating existing record and saving into database 
        fp_Update_Existing_Record("")
        Session("_currwindowLog") = "pnlRFI"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "parent.window.close();try{parent.window.opener.window.refreshPage('RFI');}catch(e){}", True)
    End Sub
    ''' <summary>
    ''' Saves the form back into the existing event and rfi rows. The event is saved against
    ''' ViewState("eventID"), and the rfi row is updated by ViewState("RFI_ID"). A non-empty
    ''' procName is sent back as a startup script, so a client-side assign function runs only after
    ''' the data is saved. Errors are discarded, which also skips that script.
    ''' </summary>
    Private Sub fp_Update_Existing_Record(Optional ByVal procName As String = "")

        Try
            Dim rfi_varname As New rfi
            Dim ev As New clsEvents
            Dim rfi_project_varName As New rfi_project
            ' The event date follows the due date; when the due date box is empty, EventDate is
            ' left unset.
            If Not txtDueDate.Text.Trim = "" Then
                If Not Session("ClientDate") Is Nothing Then
                    ev.EventDate = Session("ClientDate").Date
                Else
                    ev.EventDate = Date.Now
                End If
                Date.TryParse(txtDueDate.Text, ev.EventDate)
            End If
            With ev
                .EventAllDay = False
                If txtDescription.Text <> "" Then
                    .EventDescription = txtDescription.Text
                End If
                .Event_Type_ID = Guid.Parse("00000005-0000-0000-0000-000000000000")
                If (ViewState("Project_ID") & "" <> "") Then
                    .ProjectID = Guid.Parse(ViewState("Project_ID"))
                End If
                ' Passes the stored event id where the create path passes an empty string.
                .SaveRecord(ViewState("eventID"), "")
            End With
            With rfi_varname
                .ol_client_id = 1
                ' The display format is applied to the created date only around the
                ' gf_getCompleteDate call and removed right after. That leaves the box
                ' unformatted, as the rest of the postback expects.
                If txtCreateTime.Text <> "" Then
                    AOCulture.gf_ApplyFormat(AOCulture.Format.DATE, txtCreatedDate)
                    If txtCreatedDate.Text <> "" Then
                        .create_date = Project.gf_getCompleteDate("create_date", "rfi", "rfi_id", ViewState("RFI_ID").ToString, txtCreatedDate.Text.Trim)
                    End If

                    .create_time = IsDate(txtCreateTime.Text)

                    AOCulture.gf_RemoveFormat(AOCulture.Format.DATE, txtCreatedDate)
                End If
                .user_id = Guid.Parse(Session("gs_user_id"))
                .modify_date = Date.Now
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                ' Project name and number come from Session("pnum") and Session("pname") when both
                ' are set. Otherwise they come from splitting the label.
                If Session("pnum") <> Nothing AndAlso Session("pname") <> Nothing Then
                    .clc_project_name = Session("pnum")
                    .clc_project_number = Session("pname")
                Else
                    If txtclcprojectnamefull.Text.Trim <> "" Then
                        ' The label is split at every colon, so "P-12:Tower" gives the parts
                        ' "P-12" and "Tower". Only the first two parts are used.
                        Dim tempdata() As String = txtclcprojectnamefull.Text.Split(":")
                        .clc_project_name = tempdata(0)
                        .clc_project_number = tempdata(1)
                    End If
                End If
                ' Numbers longer than 50 characters are cut to 47 characters plus "...", so a
                ' 60-character number is stored as exactly 50 characters.
                If .clc_project_number.Length > 50 Then
                    .clc_project_number = .clc_project_number.Remove(47) & "..."
                End If
                If txtclcprojectnamefull.Text.Trim <> "" Then
                    .clc_project_name_full = txtclcprojectnamefull.Text
                End If
                If txtCreateTime.Text <> "" Then
                    .create_time = (txtCreateTime.Text)
                End If
                'Setting Date returned 
                If Not txtDateReturned.Text = "" Then
                    If Not Session("ClientDate") Is Nothing Then
                        .date_returned = Session("ClientDate").Date
                    Else
                        .date_returned = Date.Now
                    End If
                    Date.TryParse(txtDateReturned.Text, .date_returned)
                End If

                'Setting Date Recieved 
                If Not txtDateReceived.Text = "" Then
                    If Not Session("ClientDate") Is Nothing Then
                        .date_received = Session("ClientDate").Date
                    Else
                        .date_received = Date.Now
                    End If
                    Date.TryParse(txtDateReceived.Text, .date_received)
                End If
                ' The description is always written, so clearing the box clears the stored text.
                .description = txtDescription.Text
                .modified_by = Guid.Parse(Session("gs_user_id"))
                .clc_event_id_Selected = CType(.event_id, Short?)
                If txtDueDate.Text <> "" Then
                    If Not Session("ClientDate") Is Nothing Then
                        .clc_due_date = Session("ClientDate").Date
                    Else
                        .clc_due_date = Date.Now
                    End If
                    Date.TryParse(txtDueDate.Text, .clc_due_date)
                End If
                .Update_rfi(Guid.Parse(ViewState("RFI_ID").ToString()))
            End With
            ' Clearing ActionMode restores the read-only lock on the next first load for users
            ' without module access.
            Session("ActionMode") = Nothing
            If procName <> "" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "callProcedures", procName, True)
            End If
        Catch ex As Exception

        End Try

    End Sub
    'Filling Dropdown projectcontact 
    Private Sub fp_FillddlprojectContact()
        ' Fills the contact dropdown with two sets of people. One set is project contacts; the
        ' other is project members, found through their user_id. A role, when present, is appended
        ' as "Name, Role". People already linked to this RFI are excluded, and grouping by
        ' ContactID with MAX(name) leaves one entry per contact. A blank first row is added above
        ' the list.
        Dim Project_id As String = ViewState("Project_ID").ToString()
        Dim _SQLContacts As String = "SELECT ContactID,max(Contact_Name) as Contact_Name  " & _
                                    "from( " & _
                                    "SELECT c.contact_id AS ContactID," & _
                                    "CASE WHEN pc.contact_role IS NOT NULL " & _
                                    "THEN c.contact_name + ', ' + pc.contact_role " & _
                                    "ELSE c.contact_name END AS Contact_Name " & _
                                    "FROM project_contact pc LEFT JOIN contact c " & _
                                    "ON pc.contact_id = c.contact_id " & _
                                    "WHERE pc.ol_client_id = '" & Session("gs_ol_client") & "'" & _
                                    "AND pc.is_active = 1 AND "

        ' Adding a space and comparing with " " is true only for a non-empty id. Without an id, no
        ' project filter is added, and every active contact of the client is offered.
        If (Project_id + " ") <> " " Then
            _SQLContacts &= "pc.project_id = '" & Project_id & "' AND "
        End If
        _SQLContacts &= "pc.contact_id NOT IN " & _
                    "( SELECT dc.contact_id " & _
                    "FROM rfi_contact dc WHERE dc.rfi_id = '" & ViewState("RFI_ID").ToString & "' AND " & _
                    "dc.contact_id IS NOT NULL" & _
                    " ) " & _
                   "UNION ALL SELECT c.contact_id AS ContactID, " & _
                   "CASE WHEN pm.member_role IS NOT NULL " & _
                  "THEN c.contact_name + ', ' + pm.member_role " & _
                    "ELSE c.contact_name END AS Contact_Name " & _
                    "FROM project_member pm LEFT JOIN contact c " & _
                    "ON pm.user_id = c.user_id WHERE pm.ol_client_id = '" & Session("gs_ol_client") & "'" & _
                    " AND pm.flag_active = 1 " & _
                    " AND "
        If (Project_id + " ") <> " " Then
            _SQLContacts &= "pm.project_id = '" & Project_id & "' AND "
        End If
        _SQLContacts &= "pm.user_id NOT IN " & _
                    "( SELECT dc.contact_id " & _
                    "FROM rfi_contact dc WHERE dc.rfi_id = '" & ViewState("RFI_ID").ToString & "' AND " & _
                    " dc.contact_id IS NOT NULL" & _
                    " ) )AS _Table GROUP BY contactID "
        ViewState("_SQLContacts") = _SQLContacts

        Dim dtprojcontacts As New DataTable
        dtprojcontacts = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _SQLContacts)
        'Adding blank row in datatable 
        Dim _Row As DataRow = dtprojcontacts.NewRow()
        _Row.Item(1) = ""
        _Row.Item(0) = Guid.Empty
        dtprojcontacts.Rows.InsertAt(_Row, 0)
        ddlprojectContact.DataSource = dtprojcontacts
        ddlprojectContact.DataTextField = "Contact_Name"
        ddlprojectContact.DataValueField = "ContactID"
        ddlprojectContact.DataBind()
        dtprojcontacts.Dispose()
    End Sub
    'Adding Contact Button
    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddContact.Click
        ' Links the contact chosen in hdn_contact to the RFI only if a COUNT query finds no
        ' existing link for it. The grid and dropdown are then rebound, so the new contact shows
        ' in the grid and drops out of the choices.
        Dim rfi_contact_varname As New rfi_contact
        Dim ssvalue As String
        ssvalue = "SELECT COUNT(r.rfi_id) FROM rfi_contact r " & _
            "WHERE r.ol_client_id = '" & Session("gs_ol_client") & "'" & _
            "AND r.rfi_id = '" & ViewState("RFI_ID").ToString & "'" & _
            " AND r.contact_id = '" & Me.hdn_contact.Value.Replace("'", "''") & "';"
        Dim dl As New DataTable
        ssvalue = mdlData.gf_ExecuteQueryScalar(ssvalue, HttpContext.Current.Session("cnGlobal"))
        ' The scalar result comes back as a value that CType converts to Integer. Zero means the
        ' contact is not yet linked.
        If CType(ssvalue, Integer) = 0 Then
            With rfi_contact_varname
                .rfi_contact_id = System.Guid.NewGuid
                .rfi_id = Guid.Parse(ViewState("RFI_ID").ToString)
                .contact_id = Guid.Parse(Me.hdn_contact.Value)
                .ol_client_id = 1
                .Insert_rfi_contact()
            End With
            fpFillgridContact()
            fp_FillddlprojectContact()
        End If
    End Sub

    ''' <summary>
    ''' Binds the RFI's linked contacts, sorted by name. The inner join leaves out rfi_contact rows
    ''' with no matching contact, such as the one inserted without a contact_id when a new RFI has
    ''' none.
    ''' </summary>
    Private Sub fpFillgridContact()
        Dim sql As String
        sql = "SELECT rc.rfi_contact_id, rc.contact_id, c.contact_name, c.company_name " & _
            "FROM rfi_contact rc INNER JOIN contact c ON rc.contact_id = c.contact_id " + _
            "WHERE rc.rfi_id = '" & ViewState("RFI_ID").ToString & "' ORDER BY Contact_Name ASC ;"
        Dim dt As New DataTable
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sql)

        gridContact.DataSource = dt
        gridContact.DataBind()

        dt.Dispose()
    End Sub
    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
                                            Handles gridContact.DeleteCommand

        Try
            ' The first cell of the row holds the GUID passed to Delete_rfi_contact along with the
            ' RFI id. After the delete, both lists are rebound so the contact becomes selectable
            ' again. A cell that is not a GUID throws, and nothing is deleted.
            Dim ecid As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim EC As New rfi_contact
            EC.Delete_rfi_contact(ecid, Guid.Parse(ViewState("RFI_ID").ToString))
            Call fpFillgridContact()
            fp_FillddlprojectContact()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Links every non-blank dropdown entry that is not yet linked, checking each one with its own
    ''' COUNT query. The same rfi_contact object is reused, but it gets a new rfi_contact_id before
    ''' each insert, so every inserted row has its own key.
    ''' </summary>
    Private Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAllContact.Click
        Dim rfi_contact_varname As New rfi_contact
        For i As Integer = 0 To ddlprojectContact.Items.Count - 1
            If ddlprojectContact.Items(i).Text <> "" Then

                Dim sql As String
                sql = "SELECT COUNT(r.rfi_id) FROM rfi_contact r " & _
                    "WHERE r.ol_client_id = '" & Session("gs_ol_client").ToString & "'" & _
                    "AND r.rfi_id = '" & ViewState("RFI_ID").ToString & "'" & _
                    " AND r.contact_id = '" & ddlprojectContact.Items(i).Value & "';"

                sql = mdlData.gf_ExecuteQueryScalar(sql, HttpContext.Current.Session("cnGlobal"))

                If CType(sql, Integer) = 0 Then
                    With rfi_contact_varname
                        .rfi_contact_id = System.Guid.NewGuid
                        .rfi_id = Guid.Parse(ViewState("RFI_ID").ToString)
                        .contact_id = Guid.Parse(ddlprojectContact.Items(i).Value)
                        .ol_client_id = 1


                        .Insert_rfi_contact()
                    End With
                End If
            End If
        Next
        fpFillgridContact()
        fp_FillddlprojectContact()

    End Sub

    Protected Sub lnkAssignProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssignProject.Click
        ' Reuses the Done handler, which ignores its arguments, so assigning a project saves the
        ' RFI and closes the popup.
        donBtn_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkViewProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewProject.Click
        ' Only runs with a known project. It closes the popup and sends the opener's top window to
        ' that project's detail view.
        If ViewState("Project_ID").ToString <> "" Then
            Dim sScr As String
            sScr = "window.parent.close(); window.parent.opener.parent.parent.location = '../Project/ProjectDetailView.aspx?"
            sScr &= "pid=" & ViewState("Project_ID").ToString & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", sScr, True)
        End If
    End Sub

    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContact.ItemDataBound
        ' Header, footer and other row types are skipped. For each data row, the delete button
        ' either shows the security message and returns false (no postback) or asks for
        ' confirmation first.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            If Session("RFISec")(LorleNia.Security.SecObjects.DeleteContact) = LorleNia.Security.SecPerCode.AllowNoAccess Then
                DirectCast(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete RFI Contacts','RFIs');return false;")
            Else : DirectCast(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the RFI's event to the due date. It finds the event by rfi_id, saves it with the due
    ''' date as EventDate, updates the rfi row with that event id, then opens the calendar detail
    ''' for the event. The event id is looked up first because both the event save and the rfi
    ''' update use it.
    ''' </summary>
    Private Sub fp_CreateRFIForDueDate()
        Try

            ViewState("sEventID") = mdlData.gf_ExecuteQueryScalar("select event_id  from event where rfi_id='" & _
              ViewState("RFI_ID").ToString() & "' ", clsEvents.Connection)
            Dim strProjectID As String

            If ViewState("Project_ID") & "" <> Nothing Then
                strProjectID = ViewState("Project_ID")
            Else
                strProjectID = Session("pid")
            End If

            Dim rfi_varname As New rfi
            Dim ev As New clsEvents
            Dim rfi_project_varName As New rfi_project
            Dim rfi_contact_varname As New rfi_contact
            rfi_varname.rfi_id = Guid.Parse(ViewState("RFI_ID"))
            'Create Event 
            With ev

                'if session is option else current PC Date
                If Not Session("ClientDate") Is Nothing Then
                    .EventDate = Session("ClientDate").Date
                Else
                    .EventDate = Date.Now
                End If
                ' The due date text replaces the default event date whenever it parses.
                Date.TryParse(txtDueDate.Text, .EventDate)

                ' CType throws if the created date is not a date, and the Catch then ends the
                ' method before the event is saved.
                .create_date = CType(txtCreatedDate.Text, Date)

                .Event_Type_ID = Guid.Parse("00000005-0000-0000-0000-000000000000")
                .EventDescription = "RFI:"
                .rfi_id = Guid.Parse(ViewState("RFI_ID"))
                .Event_Title = "RFI:"

                .EventType = "RFI"
                .ol_client_id = 1
                .EventAllDay = False
                .SaveRecord(ViewState("sEventID").ToString, "")
            End With
            'Updating RFI
            With rfi_varname
                .rfi_id = Guid.Parse(ViewState("RFI_ID"))
                ' The rfi row keeps the same event id that was just saved, so the calendar link
                ' below points at this event.
                .event_id = ViewState("sEventID").ToString
                .ol_client_id = 1
                .create_date = CType(txtCreatedDate.Text, Date)
                .user_id = Guid.Parse(Session("gs_user_id"))
                .modify_date = Date.Now
                .created_by_id = Guid.Parse(Session("gs_user_id"))
                .created_by = Guid.Parse(Session("gs_user_id"))
                .modified_by_id = Guid.Parse(Session("gs_user_id"))
                ' Project name and number come straight from Session("pname") and Session("pnum")
                ' here, not from the label.
                .clc_project_name = Session("pname")
                .clc_project_number = Session("pnum")
                .create_time = txtCreateTime.Text
                .modified_by = Guid.Parse(Session("gs_user_id"))
                .clc_event_id_Selected = CType(.event_id, Short?)
                .clc_due_date = CType(txtDueDate.Text, Date)
                Session("event_ID") = .event_id
                .Update_rfi(Guid.Parse(ViewState("RFI_ID").ToString()))
            End With
            ' Closes the popup and navigates the opener's parent to the calendar detail for this
            ' RFI's event, with the event details tab selected.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Todo", "parent.window.close(); parent.opener.parent.window.location = '../cal/CalendarDetailView.aspx?ViewsName=RFI&pEventID=" & rfi_varname.event_id.ToString + "&SelectedTab=EventDetails&Page=Calendar'", True)
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkDueDate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDueDate.Click
        'Set duedate in event and rfi 
        fp_CreateRFIForDueDate()

    End Sub


    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Formatting is applied after all handlers have run, so the user sees formatted dates.
        ' Page_Load removes the format again on the next postback.
        AOCulture.gf_ApplyFormat(AOCulture.Format.DATE, txtCreatedDate, txtDateReceived, txtDateReturned, txtDueDate)
    End Sub

    Private Sub fp_getProjectdetails()

    End Sub


    ''' <summary>
    ''' Binds the documents linked to the RFI's event through event_document; only active documents
    ''' that are not folders are included. The event id comes from ViewState("eventID"), which
    ''' fpfilldata or the create path sets. A null file type icon is shown with a default image
    ''' path.
    ''' </summary>
    Private Sub fp_fillAssignedDocuments()
        Dim sSql As String = ""
        If ViewState("RFI_ID") IsNot Nothing Then
            sSql = "SELECT   ed.event_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            sSql &= "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            sSql &= "FROM document d "
            sSql &= "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            sSql &= "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            sSql &= "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "
            sSql += "WHERE  ed.event_id = '" & ViewState("eventID") & "' "
            sSql &= "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSql)
            ' Binds whenever the table object exists, so an empty result still replaces the grid's
            ' previous rows.
            If (dt IsNot Nothing) Or (dt.Rows.Count > 0) Then
                gridDocs.DataSource = dt
                gridDocs.DataBind()
            End If
        End If


    End Sub

    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
                                            Handles gridDocs.DeleteCommand

        Try
            ' The second cell holds the event_document id that Delete_event_document receives. The
            ' grid is then rebound; a cell that is not a GUID throws, and nothing is deleted.
            Dim EDID As Guid = Guid.Parse(e.Item.Cells(1).Text)
            Dim ED As New event_document
            ED.Delete_event_document(EDID)
            fp_fillAssignedDocuments()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
                    Handles gridDocs.ItemDataBound

        ' Every row type other than header and footer gets links. Cell 0 is used as the document
        ' id, cell 2 as its path, and cell 7 as its file type.
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim sdocId As String = e.Item.Cells(0).Text
            Dim sPath As String = e.Item.Cells(2).Text
            ' An "EMAIL" file type, in any letter case, opens the email info page. Any other type
            ' opens the document info view, with the path URL-encoded as docPath.
            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                DirectCast(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "parent.window.location='../DocumentManagement/EmailInfo.aspx?Id=" & sdocId & "&Page=" & HttpUtility.JavaScriptStringEncode(Request.QueryString("LogPage")) & Session("CancelTo") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5';")
            Else
                DirectCast(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", "parent.window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & sdocId & "&Page=" & HttpUtility.JavaScriptStringEncode(Request.QueryString("LogPage")) & Session("CancelTo") & "&docPath=" & HttpUtility.UrlEncode(sPath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
            End If
            ' The delete button follows the same rule as the contact grid: with no access it shows
            ' the security message, and otherwise it asks for confirmation.
            If Session("RFISec")(LorleNia.Security.SecObjects.DeleteDocument) = LorleNia.Security.SecPerCode.AllowNoAccess Then
                DirectCast(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "javascript:ShowSecurityMessage('Delete RFI Documents','RFIs');return false;")
            Else : DirectCast(e.Item.FindControl("cmd_deleteDoc"), ImageButton).Attributes.Add("onclick", "return confirm('Are you sure you want to delete this link?');")
            End If

        End If
    End Sub
End Class
