#Region "Imports"
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports System.Data.SqlClient

#End Region
#Region "Detail"
'*******************************************************************************
' Name: ProjectDrawingDetail
' Object Type: aspx page
' Tables: drawing, drawing_project, drawing_contact
' Purpose: Create and Update information about Drawing
'*******************************************************************************
#End Region
Partial Public Class ProjectDrawingDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs every request. It first checks the session, then on the first load builds the form, and
    ''' on postbacks routes posted commands. On the first load it sets permission flags, resolves
    ''' the project id, and fills the status list. If the query string carries a drawingID it loads
    ''' that drawing; otherwise it inserts a new drawing straight away and loads it back. Exceptions
    ''' inside the Try are caught and dropped, so a failing step leaves the rest of the page partly
    ''' filled.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'SECURITY**************************************************************        '
        If Not (Session("ID") = Session.SessionID) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Copies the session mode into a hidden field so the rendered page carries it, alongside
        ' the flavor and product-mode fields registered next.
        hdnAOMode.Value = CStr(Session("Mode"))

        'Register special flavor for Javascript access
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        '***********************************************************************

        Try
            ' Records pnlDrawing in Session("_currwindowLog") on every request, postback or not.
            Session("_currwindowLog") = "pnlDrawing"
            If Not IsPostBack Then
                'Assign drawing Permision
                If Session("DrawingSec")(0) = "0" Then
                    hdnAssignDrawingContact.Value = "false"
                Else
                    hdnAssignDrawingContact.Value = "true"
                End If
                If Session("DrawingSec")(1) = "0" Then
                    hdnAssignDrawingDocuments.Value = "false"
                Else
                    hdnAssignDrawingDocuments.Value = "true"
                End If

                ' Project id precedence is: the Project_ID query value, otherwise Session("pid").
                ' A non-empty Session("new_pid") then overrides both. Appending "" turns a missing
                ' value into an empty string. For example, Project_ID=A in the query and new_pid=B
                ' in the session yields B.
                If Request.QueryString("Project_ID") <> Nothing Then
                    Me.ViewState("Project_ID") = Request.QueryString("Project_ID") & ""
                Else
                    Me.ViewState("Project_ID") = Session("pid") & ""
                End If

                ' In VB a string compared with Nothing is compared with "", so this holds only
                ' when new_pid is non-empty.
                If Session("new_pid") & "" <> Nothing Then
                    Me.ViewState("Project_ID") = Session("new_pid") & ""
                End If

                ' The status list must be bound before fp_fillDrawingData sets
                ' ddlStatus.SelectedValue and before fp_Create_New_Record reads
                ' ddlStatus.SelectedItem.
                Call fp_fillCombo()

                ' Edit path. The drawing id comes from the query string and is kept in ViewState
                ' for later postbacks. The drawing fields, project label, contact dropdown,
                ' contacts grid and documents grid are then loaded from it.
                If Request.QueryString("drawingID") <> Nothing Then
                    Me.ViewState("DrawingID") = Request.QueryString("drawingID")
                    Call fp_fillDrawingData()
                    Call fp_fillAssignedProject()
                    Call fp_Fill_Project_Contact_Dropdownlist()
                    Call fp_fillAssignedContacts()
                    Call fp_fillAssignedDocuments()

                Else
                    ' New-drawing path. Created date, created time and issue date default from
                    ' Session("ClientDate") when present, otherwise from the server clock.
                    ' txtDateIssued must hold a parseable date, because fp_Create_New_Record
                    ' converts it with CType.
                    If Not Session("ClientDate") Is Nothing Then
                        txtCreatedDate.Text = Session("ClientDate").Date()
                    Else
                        txtCreatedDate.Text = Now().Date
                    End If

                    If Not Session("ClientDate") Is Nothing Then
                        txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else
                        txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If

                    If Not Session("ClientDate") Is Nothing Then
                        txtDateIssued.Text = Session("ClientDate").Date()
                    Else
                        txtDateIssued.Text = Now().Date
                    End If

                    ' Builds the label as "pnum: pname". When both session values are empty the
                    ' text is ": ", which trims to ":" and is cleared.
                    txtclcprojectnamefull.Text = Session("pnum") & ":" & " " & Session("pname")
                    If txtclcprojectnamefull.Text.Trim = ":" Then txtclcprojectnamefull.Text = ""

                    ' The drawing row and its project and contact link rows are inserted here,
                    ' before the user has entered anything. This sets ViewState("DrawingID"), so
                    ' the fills below have an id to query. It also queues script that sends the
                    ' parent window to the detail view for the new id.
                    Call fp_Create_New_Record()
                    Call fp_fillAssignedContacts()
                    Call fp_Fill_Project_Contact_Dropdownlist()

                    ' Reads back the row just inserted, so the form shows what was stored.
                    Call fp_fillDrawingData()
                    Call fp_fillAssignedContacts()
                End If
                ' Runs after both branches so the contact dropdown reflects the current project
                ' and the links already on this drawing.
                Call fp_Fill_Project_Contact_Dropdownlist()

                Call fp_fillAssignedDocuments()

                'Validation for new drawing
                If Me.ViewState("Project_ID").ToString.ToUpper = "" Then
                    Call fp_fillAssignedProject(Me.ViewState("Project_ID"))
                End If

                'Validation for edit drawing View 
                If Request.QueryString("drawingID") <> Nothing Or Request.QueryString("drawingID") IsNot String.Empty Then
                    ' fp_ValidateEditSecurity compares the creator id passed in the query string
                    ' with the current user. It then uses DrawingSec elements 7 and 8 to decide
                    ' whether the fields are locked.
                    Call fp_ValidateEditSecurity()
                End If
            End If

            If Me.Page.IsPostBack Then
                ' This is the counterpart of Page_PreRender, which applies the date format to the
                ' same two boxes before each render. Here the format is removed again at the start
                ' of every postback.
                AOCulture.gf_RemoveFormat(AOCulture.Format.Dates, txtCreatedDate, txtDateIssued)

            End If

            ' The form field named by postEventSourceID carries a command string posted by the
            ' page. One of the three assign-procedure names saves the drawing first and then
            ' echoes that name back as startup script, so the browser calls the function after the
            ' save. "OpenDoc" streams the file whose path is in hdnStoreDocPath. Any other value
            ' is ignored.
            If Me.Page.IsPostBack AndAlso IsNothing(Request.Form(postEventSourceID)) = False Then
                Dim param As Object = Request.Form(postEventSourceID).Trim
                If param = "fp_AssignProject()" Or param = "fp_AssignContacts()" Or param = "fp_AssignDocuments()" Then
                    Call fp_Update_Existing_Record(param)
                ElseIf param = "OpenDoc" Then
                    downLoadFile()
                Else
                    param = ""
                End If
            End If
            AOCulture.gf_AddDateFormatInfo(Me)
        Catch ex As Exception
        End Try
        ' Sits outside the Try, so the date format info is still registered when an exception
        ' skipped the end of the block.
        AOCulture.gf_AddDateFormatInfo(Me)
    End Sub

    ''' <summary>
    ''' VB's And binds tighter than Or, so the test groups as (creator And element 7 = 0) Or (not
    ''' creator And element 8 = 0). Example: with element 7 = 0 and element 8 = 1, the creator gets
    ''' a locked form and any other user does not. When locked, the flag is passed to the browser
    ''' and every editable field is disabled.
    ''' </summary>
    Public Sub fp_ValidateEditSecurity()
        If (Session("DrawingSec")(7) = 0 And Session("gs_user_id") = Request.QueryString("createUserID") & "") Or Session("DrawingSec")(8) = 0 And Not Session("gs_user_id") = Request.QueryString("createUserID") & "" Then
            hdnEditSecurity.Value = "true"
            txtCreatedDate.Enabled = False
            txtCreateTime.Enabled = False
            txtDateIssued.Enabled = False
            txtDrawingNo.Enabled = False
            txtDrawingTitle.Enabled = False
            txtLatestRevision.Enabled = False
            ddlStatus.Enabled = False
            txtComments.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Hands the path held in hdnStoreDocPath to Document.gf_DownloadFile, which writes the
    ''' response for this page. Any exception is dropped, so a failed download posts back silently.
    ''' </summary>
    Private Sub downLoadFile()
        Try
            Dim path_file As String = hdnStoreDocPath.Value

            Document.gf_DownloadFile(Me, path_file, "")

        Catch ex As Exception

        End Try
    End Sub

#Region "Link and Display Project with Drawing"
    ''' <summary>
    ''' Loads number and name for ViewState("Project_ID") and shows them as "number:name". The text
    ''' is also cached in ViewState("FullProjectName"), which fp_fillDrawingData prefers over the
    ''' name stored on the drawing. When no row is found, the cache is reset to Nothing. A blank
    ''' project id exits before any query.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim SQLstring As String = ""
        Dim projectID As String = ""
        If Not Me.ViewState("Project_ID") = Nothing Then
            projectID = CType(Me.ViewState("Project_ID"), String)
        Else
            projectID = ""
        End If
        projectID = projectID.Trim
        If projectID = "" Then Exit Sub

        ' Single quotes in the id are doubled so the value stays inside the SQL string literal.
        SQLstring = "SELECT project_name,project_number FROM project" & " WHERE project_id='" & Replace(projectID, "'", "''") & "';"
        Dim DataTable_Projects As New DataTable
        Dim cn As SqlConnection
        cn = System.Web.HttpContext.Current.Session("cnGlobal")
        DataTable_Projects = mdlData.gf_GetDataTable2(cn, SQLstring)

        If DataTable_Projects.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = DataTable_Projects.Rows(0)("project_number") & ":" & DataTable_Projects.Rows(0)("project_name")
            Me.ViewState("FullProjectName") = txtclcprojectnamefull.Text.Trim
        Else
            Me.ViewState("FullProjectName") = Nothing
        End If

        ' Clearing new_pid stops it from overriding Project_ID on a later first load of this page.
        ' This only runs when a project id was present.
        Session("new_pid") = String.Empty
    End Sub
    ''' <summary>
    ''' Same lookup as the parameterless overload, but the id is given by the caller and
    ''' Session("new_pid") is left untouched.
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        If pid = "" Then Exit Sub

        Dim SQLstring As String = "SELECT project_name,project_number FROM project" & " WHERE project_id='" & Replace(pid, "'", "''") & "';"
        Dim DataTable_Projects As New DataTable
        Dim cn As SqlConnection
        cn = System.Web.HttpContext.Current.Session("cnGlobal")

        DataTable_Projects = mdlData.gf_GetDataTable2(cn, SQLstring)

        If DataTable_Projects.Rows.Count > 0 Then
            txtclcprojectnamefull.Text = DataTable_Projects.Rows(0)("project_number") & ":" & DataTable_Projects.Rows(0)("project_name")
            Me.ViewState("FullProjectName") = txtclcprojectnamefull.Text.Trim
        Else
            Me.ViewState("FullProjectName") = Nothing
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Inserts three rows in order: the drawing, a drawing_project link and a drawing_contact link.
    ''' All share the new drawing_id, so the drawing must be inserted first. Any exception, for
    ''' example an unparseable issue date or a user id that is not a Guid, ends the method with the
    ''' rows inserted so far.
    ''' </summary>
    Private Sub fp_Create_New_Record()
        Try
            ' A pending Session("Recall") id is moved into ViewState and cleared from the session.
            ' The end of this method sets it again to the new drawing id.
            If Session("Recall") <> Nothing Then
                Me.ViewState("DrawingID") = Session("Recall")
                Session("Recall") = Nothing
            End If

            Dim projectid As String = ""
            Dim contactid As String = ""
            Dim drawingid As String = ""
            Dim SQLstring As String

            Dim drawing As New drawing
            Dim drawing_project As New drawing_project
            Dim drawing_contact As New drawing_contact

            projectid = Me.ViewState("Project_ID") & ""

            With drawing
                .drawing_id = System.Guid.NewGuid()
                .ol_client_id = 1

                If Not Session("ClientDate") Is Nothing Then
                    ' Session("ClientDate").Date keeps only the day, at midnight. The server
                    ' fallback Now keeps the full time of day.
                    .create_date = Session("ClientDate").Date()
                Else
                    .create_date = System.DateTime.Now
                End If

                .date_issued = CType(txtDateIssued.Text, DateTime)
                ' On creation the same session user id is both creator and modifier. Guid.Parse
                ' throws if the session value is not a Guid.
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                .modified_by_id = System.Guid.Parse(Session("gs_user_id"))

                'Assigning projectnumber, projectname to variables from Project table
                'And combining the projectnumber and projectname into a variable
                Dim clc_project_name As String = ""
                Dim clc_project_number As String = ""
                Dim fullname As String = ""

                ' The project lookup runs only for a non-empty id. Here the full name joins number
                ' and name with a space, unlike the colon used by fp_fillAssignedProject. For
                ' example, number 100 and name Library give "100 Library" here, but "100:Library"
                ' there.
                SQLstring = "SELECT project_name,project_number FROM project" & " WHERE project_id='" & Replace(projectid, "'", "''") & "' "
                If projectid <> "" Then

                    Dim DataTable_Projects As New DataTable
                    Dim cn As SqlConnection
                    cn = Session("cnGlobal")
                    DataTable_Projects = mdlData.gf_GetDataTable2(cn, SQLstring)
                    If DataTable_Projects.Rows.Count > 0 Then
                        .clc_project_name = DataTable_Projects.Rows(0)("project_name").ToString()
                        .clc_project_number = DataTable_Projects.Rows(0)("project_number").ToString()
                        .clc_project_name_full = .clc_project_number & " " & .clc_project_name
                        txtclcprojectnamefull.Text = .clc_project_name_full
                    End If

                End If
                ' The blank first row that fp_fillCombo adds carries Guid.Empty as its value, so
                ' choosing it still parses.
                .status_id = System.Guid.Parse(ddlStatus.SelectedItem.Value)

                .Insert_drawing()
            End With
            With drawing_project
                .drawing_project_id = System.Guid.NewGuid()
                .drawing_id = drawing.drawing_id

                ' The project link gets a project_id only when one is known. Otherwise the link
                ' row is inserted without it.
                If Me.ViewState("Project_ID").ToString <> "" Then
                    .project_id = System.Guid.Parse(projectid)
                Else
                    Me.ViewState("Project_ID") = ""
                End If
                .ol_client_id = 1
                .Insert_drawing_project()
            End With

            With drawing_contact
                .drawing_contact_id = System.Guid.NewGuid()
                .drawing_id = drawing.drawing_id
                ' The first contact link uses Session("ContactId") when set. Otherwise it uses the
                ' project's own contact_id from the project table. If neither exists, the row is
                ' inserted without a contact_id.
                If Session("ContactId") <> Nothing Then
                    .contact_id = System.Guid.Parse(Session("ContactId"))
                Else

                    SQLstring = "SELECT contact_id FROM project" & _
                      " WHERE project_id='" & Replace(projectid, "'", "''") & "'"
                    contactid = mdlData.gf_ExecuteQueryScalar(SQLstring, System.Web.HttpContext.Current.Session("cnGlobal"))
                    If Not contactid = "" Then
                        .contact_id = System.Guid.Parse(contactid)
                    End If
                End If
                .ol_client_id = 1
                .Insert_drawing_contact()
            End With

            ' The new id replaces any value taken from Session("Recall") above.
            Me.ViewState("DrawingID") = drawing.drawing_id
            ' LogPage defaults to "Project" and is URL-encoded into both the Page and LogPage
            ' parameters. The drawing id is a Guid, so it is added as is.
            Dim currPage As String = Request.QueryString("LogPage") & ""
            If currPage = "" Then
                currPage = "Project"
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyp3", "parent.window.location='../Project/ProjectDrawingDetailView.aspx?Page=" & HttpUtility.UrlEncode(currPage) & _
                                            "&LogPage=" & HttpUtility.UrlEncode(currPage) & "&drawingID=" & drawing.drawing_id.ToString & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=705,width=1120,left=80,top=18'", True)
            Session("Recall") = Me.ViewState("DrawingID")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the drawing named by ViewState("DrawingID") into the form. When a project id is known,
    ''' the LEFT JOIN to drawing_project restricts the row to that project; a drawing not linked to
    ''' it returns nothing, and the fields keep their earlier values. Only non-null columns
    ''' overwrite a field, so defaults set by Page_Load survive nulls.
    ''' </summary>
    Private Sub fp_fillDrawingData()
        Dim SQLstring As String = ""
        Dim projectID As String = ""

        Try
            If Not Me.ViewState("Project_ID") = Nothing Then
                projectID = CType(Me.ViewState("Project_ID"), String)
            Else
                projectID = ""
            End If
            projectID = projectID.Trim

            SQLstring = "SELECT D.drawing_id, D.drawing_nr, D.clc_project_number,D.clc_project_name,D.create_date,D.latest_revision, D.title, D.status_id," & _
             " D.date_issued,D.comments,D.clc_project_name_full,ut.clc_user_name" & " FROM drawing D" & " LEFT JOIN drawing_project DP ON D.drawing_id = DP.drawing_id LEFT OUTER JOIN [user_table] ut on D.created_by_id=ut.user_id" & _
             " WHERE D.ol_client_id =1" & " AND D.drawing_id='" & Replace(Me.ViewState("DrawingID").ToString, "'", "''") & "'" '7/6/2008 added colum status_id as d.status_id
            If projectID <> "" Then
                SQLstring = SQLstring + " AND DP.project_id='" & Replace(projectID, "'", "''") & "'"
            End If

            SQLstring += " ORDER BY D.date_issued DESC;"
            Dim DataTable_Drawing As New DataTable
            Dim cn As SqlConnection
            cn = System.Web.HttpContext.Current.Session("cnGlobal")
            DataTable_Drawing = mdlData.gf_GetDataTable2(cn, SQLstring)

            If DataTable_Drawing.Rows.Count > 0 Then

                If Not DataTable_Drawing.Rows(0)("drawing_id") Is DBNull.Value Then
                    ' The id is replaced by the value from the row, which is a Guid object rather
                    ' than the query-string text.
                    Me.ViewState("DrawingID") = DataTable_Drawing.Rows(0)("drawing_id")
                End If
                If Not DataTable_Drawing.Rows(0)("create_date") Is DBNull.Value Then
                    txtCreatedDate.Text = CType(DataTable_Drawing.Rows(0)("create_date"), DateTime).Date()
                End If
                If Not DataTable_Drawing.Rows(0)("create_date") Is DBNull.Value Then
                    txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                End If
                If Not DataTable_Drawing.Rows(0)("date_issued") Is DBNull.Value Then
                    txtDateIssued.Text = DataTable_Drawing.Rows(0)("date_issued")
                End If
                If Not DataTable_Drawing.Rows(0)("drawing_nr") Is DBNull.Value Then
                    txtDrawingNo.Text = DataTable_Drawing.Rows(0)("drawing_nr").ToString
                End If
                If Not DataTable_Drawing.Rows(0)("latest_revision") Is DBNull.Value Then
                    txtLatestRevision.Text = DataTable_Drawing.Rows(0)("latest_revision").ToString
                End If
                If Not DataTable_Drawing.Rows(0)("Title") Is DBNull.Value Then
                    txtDrawingTitle.Text = DataTable_Drawing.Rows(0)("Title").ToString
                End If
                If Not DataTable_Drawing.Rows(0)("comments") Is DBNull.Value Then
                    txtComments.Text = DataTable_Drawing.Rows(0)("comments").ToString
                End If
                ' A project name cached by fp_fillAssignedProject takes precedence over the
                ' clc_project_name_full stored on the drawing.
                If Not Me.ViewState("FullProjectName") Is Nothing Then
                    txtclcprojectnamefull.Text = Me.ViewState("FullProjectName")
                Else
                    If Not DataTable_Drawing.Rows(0)("clc_project_name_full") Is DBNull.Value Then
                        txtclcprojectnamefull.Text = DataTable_Drawing.Rows(0)("clc_project_name_full").ToString
                    End If
                End If

                If Not DataTable_Drawing.Rows(0)("status_id") Is DBNull.Value Then
                    ' Setting SelectedValue depends on fp_fillCombo having bound the status list
                    ' already.
                    ddlStatus.SelectedValue = DataTable_Drawing.Rows(0)("status_id").ToString
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills the status dropdown from value_lists_values rows of one value list, sorted by
    ''' description. A row with Guid.Empty as value and blank text is inserted at index 0, so the
    ''' list opens on an empty choice whose value still parses as a Guid.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try
            Dim sqlStr As String = ""
            Dim tb As New DataTable
            Dim dr As DataRow

            sqlStr = ""

            sqlStr = "SELECT DISTINCT vl_values_id," & _
               "description" & _
               " FROM value_lists_values" & _
               " WHERE vl_id='14' order by description;"

            Dim cn As SqlConnection = HttpContext.Current.Session("cnGlobal")
            tb = gf_GetDataTable2(cn, sqlStr)

            dr = tb.NewRow
            dr(0) = System.Guid.Empty.ToString
            dr(1) = ""

            tb.Rows.InsertAt(dr, 0)
            ddlStatus.Items.Add("")
            ddlStatus.DataSource = tb
            ddlStatus.DataTextField = "description"
            ddlStatus.DataValueField = "vl_values_id"
            ddlStatus.DataBind()
            tb.Dispose()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Binds the documents linked to this drawing through drawing_document, keeping only active
    ''' documents that are not folders. clc_file_type_icon falls back to ../AO_Images/Close.gif when
    ''' null. Nothing is bound while ViewState("DrawingID") is unset. gridDocs_DeleteCommand and
    ''' gridDocs_ItemDataBound read cells by position, so the grid's column order matters.
    ''' </summary>
    Private Sub fp_fillAssignedDocuments()
        Dim query As String = ""
        If Not ViewState("DrawingID") Is Nothing Then
            query = "SELECT  dd.drawing_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description,file_unc_path,"
            query += "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            query += "FROM document d "
            query += "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            query += "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            query += "LEFT JOIN drawing_document dd  ON  d.document_id= dd.document_id "
            query += "WHERE  dd.drawing_id = '" & Replace(Me.ViewState("DrawingID").ToString(), "'", "''") & "' "
            query += "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"

            Dim DataTable_Documents As New DataTable
            Dim cn As SqlConnection
            cn = System.Web.HttpContext.Current.Session("cnGlobal")
            DataTable_Documents = mdlData.gf_GetDataTable2(cn, query)
            If Not (DataTable_Documents Is Nothing) Or DataTable_Documents.Rows.Count > 0 Then
                gridDocs.DataSource = DataTable_Documents
                gridDocs.DataBind()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the form into a drawing object and updates the row keyed by ViewState("DrawingID").
    ''' Latest revision, title, comments, full project name and status are set only when their boxes
    ''' are non-empty. Project name and number come from the session, not from the form. Any
    ''' exception drops the update and skips the startup script.
    ''' </summary>
    Private Sub fp_Update_Existing_Record(Optional ByVal procName As String = "")
        Try
            Dim drawing As New drawing

            With drawing

                '***************************************************************       
                .ol_client_id = 1
                '***************************************************************

                AOCulture.gf_ApplyFormat(AOCulture.Format.Dates, txtCreatedDate, txtDateIssued)
                ' The date format is applied just for this step. The entered text goes to
                ' Project.gf_getCompleteDate together with the table, column and key of the stored
                ' value, and the result is assigned as the date. The format is removed again right
                ' after.
                .create_date = Project.gf_getCompleteDate("create_date", "drawing", "drawing_id", Me.ViewState("DrawingID").ToString(), txtCreatedDate.Text.Trim)
                .date_issued = Project.gf_getCompleteDate("date_issued", "drawing", "drawing_id", Me.ViewState("DrawingID").ToString(), txtDateIssued.Text.Trim)


                AOCulture.gf_RemoveFormat(AOCulture.Format.Dates, txtCreatedDate, txtDateIssued)
                .drawing_nr = txtDrawingNo.Text
                If txtLatestRevision.Text <> "" Then .latest_revision = txtLatestRevision.Text
                If txtDrawingTitle.Text <> "" Then .title = txtDrawingTitle.Text
                If txtComments.Text <> "" Then .comments = txtComments.Text
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                .modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                .clc_project_name = Session("pname")
                .clc_project_number = Session("pnum")

                If txtclcprojectnamefull.Text <> "" Then .clc_project_name_full = txtclcprojectnamefull.Text
                If ddlStatus.Text <> Nothing Then .status_id = System.Guid.Parse(ddlStatus.SelectedItem.Value)
                .Update_drawing(Me.ViewState("DrawingID"))

            End With


            ' When called for an assign command, the procedure name, for example
            ' "fp_AssignContacts()", is registered as startup script so the browser runs it once
            ' the save has posted back.
            If procName <> "" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "callProcedures", procName, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

#Region " BUTTON EVENTS"
    ''' <summary>
    ''' Links the contact in hdn_contact to this drawing. It first counts existing links for that
    ''' pair and inserts only when the count is 0, so clicking twice adds one row. The grid and
    ''' dropdown are then rebuilt, which removes the contact from the dropdown.
    ''' </summary>
    Protected Sub btnAddContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddContact.Click
        Try
            Dim Drawing_contact As New drawing_contact
            Dim SQLstring As String = ""
            Dim countDrawingContact As String = ""
            SQLstring = "SELECT COUNT(d.drawing_id)" & " FROM  drawing_contact d" & " WHERE d.ol_client_id = 1" & _
                        " AND d.drawing_id = '" & Replace(Me.ViewState("DrawingID").ToString, "'", "''") & _
                        "' AND d.contact_id = '" & Replace(hdn_contact.Value, "'", "''") & "'"
            countDrawingContact = mdlData.gf_ExecuteQueryScalar(SQLstring, System.Web.HttpContext.Current.Session("cnGlobal"))

            If CType(countDrawingContact, Integer) = 0 Then
                With Drawing_contact
                    .drawing_contact_id = System.Guid.NewGuid()
                    .contact_id = System.Guid.Parse(hdn_contact.Value)
                    .ol_client_id = 1
                    .drawing_id = System.Guid.Parse(Me.ViewState("DrawingID").ToString)
                    .Insert_drawing_contact()
                    Call fp_fillAssignedContacts()
                    Call fp_Fill_Project_Contact_Dropdownlist()
                End With
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Re-runs the SQL that fp_Fill_Project_Contact_Dropdownlist last saved in
    ''' ViewState("_SQLContacts"), that is, the project's contacts and members not yet linked when
    ''' the list was built. It then inserts a link for each row with a non-empty contactid. One
    ''' drawing_contact object is reused, with a fresh drawing_contact_id for each insert.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAllContact.Click
        Try
            Dim projectid As String = Me.ViewState("Project_ID").ToString
            Dim Drawing_contact As New drawing_contact
            Dim SQLstring As String = ""
            Dim countDrawingContact As String = ""
            SQLstring = CType(Me.ViewState("_SQLContacts"), String)

            Dim Data_table As New DataTable
            Dim cn As SqlConnection
            cn = System.Web.HttpContext.Current.Session("cnGlobal")
            Data_table = mdlData.gf_GetDataTable2(cn, SQLstring)
            If Not (Data_table Is Nothing) Or Data_table.Rows.Count > 0 Then
                For i As Integer = 0 To Data_table.Rows.Count - 1
                    SQLstring = ""
                    SQLstring = "SELECT COUNT(drawing_id) FROM drawing_contact WHERE drawing_id='" & Replace(Me.ViewState("DrawingID").ToString, "'", "''") & "' AND contact_id='" & _
                    Replace(Data_table.Rows(i)("contactid").ToString, "'", "''") & "';"
                    countDrawingContact = mdlData.gf_ExecuteQueryScalar(SQLstring, System.Web.HttpContext.Current.Session("cnGlobal"))
                    If Not Data_table.Rows(i)("contactid").ToString = "" Then
                        With Drawing_contact
                            .drawing_contact_id = System.Guid.NewGuid()
                            .contact_id = Data_table.Rows(i)("contactid")
                            .ol_client_id = 1
                            .drawing_id = System.Guid.Parse(Me.ViewState("DrawingID").ToString)
                            .Insert_drawing_contact()
                        End With
                    End If
                Next
                Call fp_fillAssignedContacts()
                Call fp_Fill_Project_Contact_Dropdownlist()
            End If
        Catch ex As Exception
        End Try


    End Sub
#End Region

#Region "Bind Data Grids for Contacts and Dies"
    ''' <summary>
    ''' Binds the contacts linked to this drawing. The INNER JOIN hides links whose contact row is
    ''' missing. drawing_contact_id is the first column, and gridContact_DeleteCommand reads it back
    ''' from cell 0.
    ''' </summary>
    Private Sub fp_fillAssignedContacts()
        Dim query As String = ""
        If Not ViewState("DrawingID") Is Nothing Then
            query = "SELECT dc.drawing_contact_id,c.contact_name,c.company_name FROM drawing_contact dc INNER JOIN contact c on dc.contact_id=c.contact_id" & _
            " Where dc.drawing_id='" & Replace(Me.ViewState("DrawingID").ToString(), "'", "''") & "';"

            Dim Data_table As New DataTable
            Dim cn As SqlConnection
            cn = System.Web.HttpContext.Current.Session("cnGlobal")
            Data_table = mdlData.gf_GetDataTable2(cn, query)
            If Not (Data_table Is Nothing) Or Data_table.Rows.Count > 0 Then
                gridContact.DataSource = Data_table
                gridContact.DataBind()
            End If

        End If
    End Sub

#Region " GRID EVENTS"
    ''' <summary>
    ''' Cell 0 holds the drawing_contact_id of the link, not the contact's own id. That link is
    ''' deleted, and the grid and dropdown are rebuilt so the contact is offered again.
    ''' </summary>
    Private Sub gridContact_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        Try


            Dim contactID As Guid = System.Guid.Parse(e.Item.Cells(0).Text)

            Dim drawing_contact As New drawing_contact
            drawing_contact.Delete_drawing_contact(contactID, "")


            Call fp_fillAssignedContacts()
            Call fp_Fill_Project_Contact_Dropdownlist()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the list of project people who are not yet linked to this drawing. The project id
    ''' comes from ViewState, then Session("pid"); with neither, the method exits. Active project
    ''' contacts and active project members (matched to contact by user_id) are combined with UNION
    ''' ALL. A role is appended as "name, role". GROUP BY ContactID with max(Contact_Name) keeps one
    ''' row per person: for "X" and "X, Architect", max keeps "X, Architect", because the longer
    ''' string with the same prefix sorts higher.
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()

        Dim projectid As String
        If Not (Me.ViewState("Project_ID").ToString.ToUpper = "") Then
            projectid = CType(Me.ViewState("Project_ID"), String)
        ElseIf Session("pid") = Nothing Then
            Exit Sub
        Else
            projectid = Session("pid").ToString
        End If

        If projectid.Trim() = "" Then Exit Sub
        Dim SQLstring As String = ""

        '*********************************************
        'added two sql's to pick up contacts on project Members
        '*********************************************
        SQLstring = "SELECT ContactID,max(Contact_Name) as Contact_Name " & _
                    " from( " & _
                    "SELECT c.contact_id AS ContactID,CASE WHEN pc.contact_role IS NOT NULL THEN c.contact_name + ', ' + pc.contact_role ELSE c.contact_name END AS Contact_Name " & _
                    "FROM project_contact pc" & _
                    " LEFT JOIN contact c ON pc.contact_id = c.contact_id" & _
                    " WHERE pc.ol_client_id = 1" & _
                    " AND pc.is_active = 1" & _
                    " AND pc.project_id = '" & Replace(projectid, "'", "''") & "'" & _
                    " AND  pc.contact_id NOT IN (SELECT dc.contact_id FROM drawing_contact dc" & _
                    " WHERE dc.drawing_id = '" & Replace(Me.ViewState("DrawingID").ToString, "'", "''") & "'" & _
                    " AND   dc.contact_id IS NOT NULL) " & _
                    "UNION ALL " & _
                    "SELECT c.contact_id AS ContactID,CASE WHEN pm.member_role IS NOT NULL THEN c.contact_name + ', ' + pm.member_role ELSE c.contact_name END AS Contact_Name" & _
                    " FROM project_member pm" & _
                    " LEFT JOIN contact c ON pm.user_id = c.user_id" & _
                    " WHERE pm.ol_client_id = 1" & _
                    " AND pm.flag_active = 1" & _
                    " AND pm.project_id ='" & Replace(projectid, "'", "''") & "'" & _
                    " AND pm.user_id NOT IN (SELECT dc.contact_id FROM drawing_contact dc" & _
                    " WHERE dc.drawing_id = '" & Replace(Me.ViewState("DrawingID").ToString, "'", "''") & "'" & _
                    " AND dc.contact_id IS NOT NULL) " & _
                    ")AS _Table" & _
                    " GROUP BY contactID "
        ' Saved so btnAddAllContact can re-run exactly the same selection on a later postback.
        Me.ViewState("_SQLContacts") = SQLstring

        Dim tb As New DataTable
        Dim dr As DataRow
        dr = tb.NewRow
        Dim cn As SqlConnection = System.Web.HttpContext.Current.Session("cnGlobal")
        tb = gf_GetDataTable2(cn, SQLstring)

        ' A blank row with Guid.Empty is put at index 0, so the list opens on an empty choice.
        dr = tb.NewRow
        dr(1) = ""
        dr(0) = Guid.Empty

        tb.Rows.InsertAt(dr, 0)
        ddlprojectContact.Items.Add("")
        ddlprojectContact.DataSource = tb
        ddlprojectContact.DataTextField = "Contact_Name"
        ddlprojectContact.DataValueField = "ContactID"
        ddlprojectContact.DataBind()
        tb.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the form, then closes the parent window. The script also asks the opener to refresh
    ''' its Drawing list, and the client-side try/catch ignores an opener that lacks refreshPage.
    ''' </summary>
    Protected Sub donBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles donBtn.Click

        Call fp_Update_Existing_Record()
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "parent.window.close();try{parent.window.opener.window.refreshPage('Drawing');}catch(e){}", True)
    End Sub
    Protected Sub lnlkAssingProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnlkAssingProject.Click
        ' Assigning a project goes through the same save-and-close path as the done button.
        Call donBtn_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Only acts when a project id is known. The script closes the parent window and points the
    ''' opener's parent at the project detail page, with the id URL-encoded.
    ''' </summary>
    Protected Sub lnkbtnviewproject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkbtnviewproject.Click
        If Not Me.ViewState("Project_ID").ToString = "" Then
            Dim js As String = "window.parent.close();  window.parent.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            js = js & "pid=" & HttpUtility.UrlEncode(Me.ViewState("Project_ID").ToString) & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", js, True)
        End If
    End Sub


#Region " GRID EVENTS"
    ''' <summary>
    ''' For item rows only, DrawingSec element 5 decides the delete button's click handler. With "0"
    ''' it shows the security message and returns false, cancelling the postback; otherwise the user
    ''' must confirm the delete.
    ''' </summary>
    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContact.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            If Session("DrawingSec")(5) = "0" Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add(
                        "onclick", "javascript: ShowSecurityMessage('Delete Drawings Contacts','Drawings');return false;")
            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add(
                        "onclick", "return confirm('Are you sure you want to delete this contact?');")
            End If
        End If
    End Sub
#End Region

#End Region

#End Region

#Region "prerender"
    ''' <summary>
    ''' Applies the date format to both date boxes before every render. Page_Load removes it again
    ''' on the next postback.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Call AOCulture.gf_ApplyFormat(AOCulture.Format.Dates, txtCreatedDate, txtDateIssued)
    End Sub
#End Region

    ''' <summary>
    ''' Reads the drawing_document link id from cell 1 and deletes that link row, then rebinds the
    ''' documents grid. A cell that does not parse as a Guid throws, and the exception is dropped.
    ''' </summary>
    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        Try


            Dim drawing_document_id As Guid = System.Guid.Parse(e.Item.Cells(1).Text)

            Dim drawing_document As New drawing_document
            drawing_document.Delete_drawing_document(drawing_document_id)


            Call fp_fillAssignedDocuments()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cell 0 holds the document id, cell 2 its path and cell 7 its file type. EMAIL documents open
    ''' EmailInfo.aspx; all others open ProjectDocumentInfoView.aspx, which also receives the
    ''' URL-encoded path. Session("CancelTo") is appended unencoded after the Page value. DrawingSec
    ''' element 6 decides whether delete shows the security message or a confirm box.
    ''' </summary>
    Private Sub gridDocs_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim docID As String = e.Item.Cells(0).Text
            Dim docPath As String = e.Item.Cells(2).Text
            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add(
                    "onclick", _
                    "parent.window.location='../DocumentManagement/EmailInfo.aspx?Id=" & docID & "&" & "Page=" & HttpUtility.UrlEncode(Request.QueryString("LogPage")) & Session("CancelTo") & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=640,width=920,left=80,top=109.5';")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add(
                    "onclick", _
                    "parent.window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & docID & "&" & "Page=" & HttpUtility.UrlEncode(Request.QueryString("LogPage")) & Session("CancelTo") & "&docPath=" & HttpUtility.UrlEncode(docPath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';" _
                )

            End If
            If Session("DrawingSec")(6) = "0" Then
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add(
                        "onclick", "javascript: ShowSecurityMessage('Delete Drawing Documents','Drawings');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add(
                        "onclick", "javascript: return confirm('Are you sure you want to delete this document?');")
            End If
        End If
    End Sub

End Class
