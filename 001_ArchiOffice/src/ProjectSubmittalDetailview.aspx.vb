Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

''' <summary>
''' Code-behind for the submittal detail popup. The first request resolves which submittal, project
''' and contact it works on, or inserts a new submittal when no SubmittalID is given. It then fills
''' the dropdowns, grids and fields and turns the Session("Submittal") rights into hidden fields and
''' disabled controls. Later postbacks are routed either by the posted event-source value or by
''' button handlers. ViewState keys (SubmittalID, Project_ID, Contact_ID, eventId, sEventID,
''' created_by_id, _SQLContacts) carry the working ids between postbacks.
''' </summary>
Public Class ProjectSubmittalDetailview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Status index saved on first load when the user lacks the status-change right (position 2 of
    ''' Session("Submittal") is "0"). ddlStatus_SelectedIndexChanged puts the dropdown back to this
    ''' index when such a user changes the status.
    ''' </summary>
    Public Shared index As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Session("ID") must equal the current SessionID. If it doesn't, the timeout message is
        ' written and Response.End stops the request, so none of the steps below run.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        hdnAOMode.Value = CType(Session("Mode"), String)

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            If (Not (Page.IsPostBack)) Then
                ' When the page is opened from somewhere other than the project page (neither Page
                ' nor LogPage is "Project"), the cached project id, number and name are cleared.
                ' fp_Update_Existing_Record then takes the project number and name from the text
                ' box instead of the session.
                If Request.QueryString("Page") <> "Project" And Request.QueryString("LogPage") <> "Project" Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If
                ' Rights for this module, read below by position. Positions 0 to 5 feed the client
                ' flags. Position 6 guards contact delete, 7 document delete, 8 history delete and
                ' 9 field editing. Position 2 also guards status changes, and positions 4 and 5
                ' also guard submittal delete.
                Session("Submittal") = gf_getSecurity(SecModules.Submittals)
                hdnCurrentDate.Value = AOCulture.gf_ApplyDateFormat(CStr(Session("ClientDate")))

                Dim sSQLQuery As String
                ' Both keys start as "" rather than Nothing, so the later comparisons with "" and
                ' the .ToString calls work when no value is found.
                Me.ViewState("Contact_ID") = ""
                Me.ViewState("Project_ID") = ""
                ' String.Concat with "" turns a missing query key into "", so an absent
                ' SubmittalID takes the new-record branch.
                If String.Concat(Request.QueryString("SubmittalID"), "") <> "" Then
                    Me.ViewState("SubmittalID") = Request.QueryString("SubmittalID")
                    ' The scalar result is written back into the same variable. An empty result
                    ' leaves Contact_ID as "".
                    sSQLQuery = "SELECT contact_id FROM [submittal_contact] WHERE [submittal_id] = '" & fp_SqlText(Me.ViewState("SubmittalID")) & "';"
                    sSQLQuery = mdlData.gf_ExecuteQueryScalar(sSQLQuery, clsEvents.Connection())
                    If sSQLQuery <> "" Then
                        Me.ViewState("Contact_ID") = sSQLQuery.Trim
                    End If
                    sSQLQuery = "SELECT [project_id] FROM [submittal_project] WHERE [submittal_id] = '" & fp_SqlText(Me.ViewState("SubmittalID")) & "';"
                    sSQLQuery = mdlData.gf_ExecuteQueryScalar(sSQLQuery, clsEvents.Connection())
                    If sSQLQuery <> "" Then
                        Me.ViewState("Project_ID") = sSQLQuery.Trim
                    End If


                    ' Highest event_id of this fixed event type linked to the submittal. The same
                    ' type id is counted in fpfilldata to label lnkCreateToDo, and a non-empty
                    ' sEventID stops fp_CreateToDo from creating another event.
                    Me.ViewState("sEventID") = mdlData.gf_ExecuteQueryScalar("select max(event_id) from event WHERE event_type_id = '00000002-0000-0000-0000-000000000000' AND  Submittal_ID = '" & fp_SqlText(Me.ViewState("SubmittalID")) & "';", clsEvents.Connection())

                    If (Me.ViewState("sEventID") & "") <> "" Then
                        ' With an event, the link closes this popup and sends the opener's parent
                        ' window to that event's calendar page. Without one, the script shows an
                        ' alert and returns false, which cancels the click.
                        lnkViewToDo.Attributes.Add("onclick", "window.close();parent.opener.parent.window.location = '../cal/CalendarDetailView.aspx?pEventID=" & Me.ViewState("sEventID") & "&SelectedTab=EventDetails&Page=Calendar'")
                    Else
                        lnkViewToDo.Attributes.Add("onclick", "alert('No To Do item exists for this submittal.'); return false;")
                    End If
                    ' Dropdowns are filled before fpfilldata (called later) so that its
                    ' SelectedValue assignments find matching items.
                    fp_fillCombo()
                Else
                    ' New-record path: the project and contact come from the query string. The
                    ' project id is trimmed because it is later parsed as a Guid and compared with
                    ' session values.
                    Me.ViewState("Contact_ID") = String.Concat(Request.QueryString("Contact_ID"), "")
                    Me.ViewState("Project_ID") = String.Concat(Request.QueryString("Project_ID"), "")
                    Me.ViewState("Project_ID") = Me.ViewState("Project_ID").ToString.Trim
                    fp_fillCombo()
                    If Session("ClientDate") IsNot Nothing Then

                        ' Session("ClientDate") is read late-bound; its Date part becomes the text
                        ' through VB's implicit Date-to-String conversion.
                        txtCreatedDate.Text = Session("ClientDate").Date

                    Else

                        txtCreatedDate.Text = DateTime.Now.ToString("MM/dd/yyyy")
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        txtReceived.Text = Session("ClientDate").Date
                    Else

                        txtReceived.Text = DateTime.Now.ToString("MM/dd/yyyy")
                    End If
                    If Session("ClientDate") IsNot Nothing Then
                        ' 12-hour time with AM/PM, e.g. a client time of 14:05 gives "02:05 PM".
                        ' fp_Create_New_Record appends this text to the created date.
                        txtCreateTime.Text = String.Format("{0:hh:mm tt}", Session("ClientDate"))
                    Else

                        txtCreateTime.Text = TimeOfDay.ToString("hh:mm tt")
                    End If
                    ' The database rows are inserted right away, while the page first loads.
                    ' Opening the page without a SubmittalID therefore already creates a
                    ' submittal, its event and its links.
                    fp_Create_New_Record()
                    lnkViewToDo.Attributes.Add("onclick", "alert('No To Do item exists for this submittal.'); return false;")

                End If
                ' Fill order matters. fpfilldata sets ViewState eventId, which
                ' fp_fillAssignedDocuments filters on, and created_by_id, which the delete flags
                ' below compare with the current user.
                fp_FillSessions()
                fp_FillGridSubmittals()
                Call fpfilldata()
                fp_fillAssignedContacts()
                fp_fillGridHistory()

                fp_Fill_Project_Contact_Dropdownlist()
                fp_fillAssignedDocuments()
                ' Replaces the project text with "number:name" read from the project table.
                ' fp_Update_Existing_Record and fp_CreateToDo later split this text on the colon.
                If Me.ViewState("Project_ID") <> Nothing Then
                    fp_fillAssignedProject(Me.ViewState("Project_ID"))
                End If
                ' With oldProjectId present, Project_ID becomes that id, while the parameterless
                ' overload shows the name of the project given by newProjectId.
                If Request.QueryString("oldProjectId") <> Nothing Then
                    Me.ViewState("Project_ID") = Request.QueryString("oldProjectId")
                    fp_fillAssignedProject()

                End If


                ' hdnsecurity collects six "&"-separated flags in the order of positions 0, 1, 4,
                ' 5, 3, 2. For example, rights with positions 0,1,2,3,4,5 = 1,1,0,0,1,1 give
                ' "1&1&1&1&0&0".
                If Session("Submittal")(0) = "0" Then
                    hdnsecurity.Value = "0"
                Else
                    hdnsecurity.Value = "1"
                End If

                If Session("Submittal")(1) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                ' Delete of the user's own submittal is shown as forbidden only when position 4 is
                ' "0" and the current user created the record. LnkDel_Click applies the same rule
                ' on the server.
                If Session("Submittal")(4) = "0" And Session("gs_user_id") = Me.ViewState("created_by_id") Then
                    hdnDelSubmittal.Value = "false"
                Else
                    hdnDelSubmittal.Value = "true"
                End If

                If Session("Submittal")(4) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                ' Delete of another user's submittal is shown as forbidden only when position 5 is
                ' "0" and the user is not the creator.
                If Session("Submittal")(5) = "0" And Not Session("gs_user_id") = Me.ViewState("created_by_id") Then
                    hdnDelSubmittalall.Value = "false"
                Else
                    hdnDelSubmittalall.Value = "true"

                End If

                If Session("Submittal")(5) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                If Session("Submittal")(3) = "0" Then
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If

                If Session("Submittal")(2) = "0" Then
                    ' Captured after fpfilldata has selected the stored status, so the index
                    ' restored later is the saved status, not the blank first row.
                    index = ddlStatus.SelectedIndex
                    hdnsecurity.Value = hdnsecurity.Value & "&0"
                Else
                    hdnsecurity.Value = hdnsecurity.Value & "&1"
                End If
                fp_VaidateEditSecurity()

            End If
            If Me.Page.IsPostBack Then
                ' On postbacks the culture formatting is removed from the date boxes before any
                ' handler reads them. The PreRender handler applies it again for display.
                AOCulture.gf_RemoveFormat(AOCulture.Format.ApplyCultureOnly, txtCreatedDate, txtReceived, txtReturned, txtReturnedGC, txtReferred, txtPlanned)
            End If
            ' 1 when this postback carries a value in the form field named by postEventSourceID.
            ' That value is a client-side procedure name or a command word.
            Dim Check_Postback As Integer = IIf(Page.IsPostBack AndAlso Not (IsNothing(Request.Form(postEventSourceID))), 1, 0)
            If Check_Postback Then
                Dim Event_Procedures As Object = Request.Form(postEventSourceID).Trim
                ' For the three assign procedures the record is saved first.
                ' fp_Update_Existing_Record then registers the same text, e.g.
                ' "fp_AssignProject()", as a startup script, so the client procedure runs against
                ' saved data.
                If Event_Procedures = "fp_AssignProject()" Or Event_Procedures = "fp_AssignContacts()" Or Event_Procedures = "fp_AssignDocuments()" Then
                    fp_Update_Existing_Record(Event_Procedures)
                ElseIf Event_Procedures = "OpenDoc" Then
                    ' "OpenDoc" downloads the file whose path the client placed in
                    ' hdnStoreDocPath.
                    downLoadFile()
                Else
                    Event_Procedures = ""
                End If


            End If
        Catch ex As Exception

        End Try
        ' Outside the Try, so the date format information is added on every request, even when a
        ' step above threw and the Catch swallowed it.
        AOCulture.gf_AddDateFormatInfo(Me)

    End Sub
    ''' <summary>
    ''' Disables the editable controls and sets hdndisablelink when position 9 is "0". A non-empty
    ''' ActionMode (set to "Insert" by fp_Create_New_Record) skips the lock, so a freshly inserted
    ''' record stays editable until donBtn_Click clears ActionMode. fp_EnableCtrls undoes these
    ''' settings.
    ''' </summary>
    Sub fp_VaidateEditSecurity()
        Try
            If Session("Submittal")(9) = "0" And (Session("ActionMode") Is Nothing Or Session("ActionMode") = "") Then
                ''Edit security access
                hdndisablelink.Value = "true"
                lnkbtnAssignDoc.Enabled = False
                lnkbtnassignproject.Enabled = False
                txtCreatedDate.Enabled = False
                txtCreateTime.Enabled = False
                txtSbmittalno.Enabled = False
                ddlType.Enabled = False
                ddlStatus.Enabled = False
                txtdescription.Enabled = False
                txtCSICode.Enabled = False
                txtCSIName.Enabled = False
                txtColorSel.Enabled = False
                txtMatSel.Enabled = False
                txtReceived.Enabled = False
                txtReturned.Enabled = False
                txtReferred.Enabled = False
                txtReturnedGC.Enabled = False
                txtCopyReceived.Enabled = False
                txtCopyReturned.Enabled = False
                txtCopyReferred.Enabled = False
                txtCopyGC.Enabled = False
                txtPlanned.Enabled = False
                ddlSubmittedby.Enabled = False
                ddlResponsibleuser.Enabled = False
                txtReferredto.Enabled = False
                txtComments.Enabled = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub downLoadFile()
        Try
            Dim docPath As String = hdnStoreDocPath.Value
            Call Document.gf_DownloadFile(Me, docPath, "")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Looks up the project whose id is in the newProjectId query key and shows it as
    ''' "number:name". Nothing changes when no row matches.
    ''' </summary>
    Private Sub fp_fillAssignedProject()
        Dim sSQLQuery As String


        sSQLQuery = "SELECT project_name,project_number FROM project WHERE project_id='" + fp_SqlText(Request.QueryString("newProjectId")) + "';"

        Dim mytable As New DataTable
        mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)

        If mytable.Rows.Count > 0 Then

            txtclcprojectnamefull.Text = mytable.Rows(0)("project_number") & ":" & mytable.Rows(0)("project_name")
        End If
    End Sub
    ''' <summary>
    ''' Same lookup for a given project id. An id with no project row leaves the text box unchanged.
    ''' </summary>
    Private Sub fp_fillAssignedProject(ByVal pid As String)
        Dim sSQLQuery As String


        sSQLQuery = "SELECT project_name,project_number FROM project WHERE project_id='" + fp_SqlText(pid) + "';"

        Dim mytable As New DataTable
        mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)

        If mytable.Rows.Count > 0 Then

            txtclcprojectnamefull.Text = mytable.Rows(0)("project_number") & ":" & mytable.Rows(0)("project_name")
        End If
    End Sub
    ''' <summary>
    ''' Empties the text boxes and unbinds the contact, history and submittal grids before
    ''' lnkNew_Click starts a new record. Dropdowns, the document grid and the ViewState ids are not
    ''' reset here.
    ''' </summary>
    Private Sub clear_Ctrls()
        txtCreatedDate.Text = ""
        txtCreateTime.Text = ""
        txtclcprojectnamefull.Text = ""
        txtCSICode.Text = ""
        txtCSIName.Text = ""
        txtColorSel.Text = ""
        txtMatSel.Text = ""
        txtReturned.Text = ""
        txtReferred.Text = ""
        txtReturnedGC.Text = ""
        txtReceived.Text = ""
        txtPlanned.Text = ""
        txtCopyReceived.Text = ""
        txtCopyReturned.Text = ""
        txtCopyReferred.Text = ""
        txtCopyGC.Text = ""
        txtReferredto.Text = ""
        txtComments.Text = ""
        txtSbmittalno.Text = ""
        gridContact.DataSource = Nothing
        gridContact.DataBind()
        Gridhistory.DataSource = Nothing
        Gridhistory.DataSource = Nothing
        Gridhistory.DataBind()
        gridSubmittals.DataSource = Nothing
        gridSubmittals.DataBind()

    End Sub
    ''' <summary>
    ''' Binds the status history of the current submittal, oldest first by status_date. With no rows
    ''' the grid is not rebound and keeps its earlier items. A missing SubmittalID throws on
    ''' ToString and ends in the Catch.
    ''' </summary>
    Private Sub fp_fillGridHistory()
        Try
            Dim sSQLQuery As String


            ' Column order matters to Gridhistory_DeleteCommand. It parses Cells(0) as the history
            ' row id and copies Cells(1) as a status id into ddlStatus.
            sSQLQuery = "SELECT SH.submittal_status_history_id,SH.status_id,SH.is_system,SH.status_date,VLV.description as status,UT.clc_user_name FROM submittal_status_history SH INNER JOIN value_lists_values VLV ON SH.status_id=VLV.vl_values_id LEFT JOIN user_table UT ON SH.user_id=UT.user_id WHERE SH.submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString) + "' ORDER BY SH.status_date;"

            Dim mytable As New DataTable
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)

            If mytable.Rows.Count > 0 Then
                Gridhistory.DataSource = mytable
                Gridhistory.DataBind()
            End If
            mytable.Dispose()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Loads one submittal into the form. It needs a SubmittalID plus either a Project_ID or a
    ''' Contact_ID, and the project is used when both are present. The INNER JOIN on the link table
    ''' means a submittal not linked to that key returns no row, and the method exits with the
    ''' controls as they were.
    ''' </summary>
    Private Sub fpfilldata()

        Dim oSubmittal As submittal
        Dim SUBMITTALTable As DataTable

        Dim key_id As String
        Dim useProjectId As Boolean
        Dim sSQLQuery As String
        Dim myConnection As SqlConnection
        Try
            If Me.ViewState("SubmittalID") IsNot Nothing AndAlso Me.ViewState("SubmittalID").ToString <> "" Then
            Else
                Exit Sub
            End If
            If Me.ViewState("Project_ID") = "" Then
                If Me.ViewState("Contact_ID") = "" Then
                    Exit Sub
                End If
                key_id = Me.ViewState("Contact_ID")
            Else
                useProjectId = True
                key_id = Me.ViewState("Project_ID")
            End If
            ' Style 100 ends with the time as "h:miAM", so the right 7 characters are the time,
            ' e.g. " 9:30AM" or "10:05PM".
            sSQLQuery = "SELECT S.*,right(convert(varchar,S.create_date,100),7) as createTime, E.event_date,E.clc_eventstatus, E.description,VLV.description as csi_name FROM submittal S LEFT JOIN value_lists_values VLV ON S.csi_nr=VLV.code  INNER JOIN "
            If useProjectId Then
                sSQLQuery &= "submittal_project SP ON S.submittal_id = SP.submittal_id LEFT JOIN event E ON S.submittal_id = E.submittal_id WHERE SP.project_id='" & fp_SqlText(key_id) & "' "
            Else
                sSQLQuery &= "submittal_contact SC ON S.submittal_id = SC.submittal_id LEFT JOIN event E ON S.submittal_id = E.submittal_id WHERE SC.contact_id='" & fp_SqlText(key_id) & "' "
            End If
            sSQLQuery &= " AND S.ol_client_id =1 "
            sSQLQuery &= " AND S.submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString) + "';"

            SUBMITTALTable = New DataTable
            myConnection = HttpContext.Current.Session("cnGlobal")

            SUBMITTALTable = gf_GetDataTable2(myConnection, sSQLQuery)

            ' No matching row leaves every control as it was.
            If SUBMITTALTable Is Nothing Or SUBMITTALTable.Rows.Count = 0 Then
                Exit Sub
            Else

                txtCreatedDate.Text = CDate(SUBMITTALTable.Rows(0)("create_date")).Date

                txtCreateTime.Text = SUBMITTALTable.Rows(0)("createTime")

                txtclcprojectnamefull.Text = SUBMITTALTable.Rows(0)("clc_project_name_full").ToString()
                txtCSICode.Text = SUBMITTALTable.Rows(0)("csi_nr").ToString()

                txtCSIName.Text = SUBMITTALTable.Rows(0)("csi_name").ToString()
                txtColorSel.Text = SUBMITTALTable.Rows(0)("color_selected").ToString()
                txtMatSel.Text = SUBMITTALTable.Rows(0)("material_selected").ToString()

                ' Appending "" turns DBNull into "". A null date therefore leaves the box as it
                ' was, e.g. the default received date set on a new record.
                If (SUBMITTALTable.Rows(0)("date_returned") & "") <> "" Then


                    txtReturned.Text = SUBMITTALTable.Rows(0)("date_returned").ToString()

                End If
                If (SUBMITTALTable.Rows(0)("date_referred") & "") <> "" Then


                    txtReferred.Text = SUBMITTALTable.Rows(0)("date_referred").ToString()
                End If
                If (SUBMITTALTable.Rows(0)("date_returned_to_gc") & "") <> "" Then
                    txtReturnedGC.Text = SUBMITTALTable.Rows(0)("date_returned_to_gc").ToString()
                End If
                If (SUBMITTALTable.Rows(0)("received_date") & "") <> "" Then
                    txtReceived.Text = SUBMITTALTable.Rows(0)("received_date").ToString()
                End If
                If (SUBMITTALTable.Rows(0)("planned_submittal_date") & "") <> "" Then
                    txtPlanned.Text = SUBMITTALTable.Rows(0)("planned_submittal_date").ToString()
                End If

                txtCopyReceived.Text = SUBMITTALTable.Rows(0)("nr_copies_rcvd").ToString()
                txtCopyReturned.Text = SUBMITTALTable.Rows(0)("nr_copies_returned").ToString()
                txtCopyReferred.Text = SUBMITTALTable.Rows(0)("nr_copies_referred").ToString()
                txtCopyGC.Text = SUBMITTALTable.Rows(0)("nr_copies_returned_to_gc").ToString()

                ' Selecting by value requires fp_fillCombo to have bound ddlResponsibleuser first.
                ' A value not in the list throws and skips the remaining fields through the Catch.
                If (SUBMITTALTable.Rows(0)("responsible_user_id") IsNot DBNull.Value) Then
                    ddlResponsibleuser.SelectedValue = SUBMITTALTable.Rows(0)("responsible_user_id").ToString()
                End If

                txtReferredto.Text = SUBMITTALTable.Rows(0)("referred_to").ToString()
                txtComments.Text = SUBMITTALTable.Rows(0)("comments").ToString()
                txtSbmittalno.Text = SUBMITTALTable.Rows(0)("submittal_nr").ToString()

                If (SUBMITTALTable.Rows(0)("submittal_type_id") IsNot DBNull.Value) Then
                    ddlType.SelectedValue = SUBMITTALTable.Rows(0)("submittal_type_id").ToString()
                End If
                If (SUBMITTALTable.Rows(0)("status_id") IsNot DBNull.Value) Then
                    ddlStatus.SelectedValue = SUBMITTALTable.Rows(0)("status_id").ToString()
                End If

                oSubmittal = New submittal
                txtclcprojectnamefull.Text = SUBMITTALTable.Rows(0)("clc_project_name_full").ToString()

                txtdescription.Text = SUBMITTALTable.Rows(0)("clc_event_description").ToString()
                If (SUBMITTALTable.Rows(0)("responsible_user_id") IsNot DBNull.Value) Then
                    ddlResponsibleuser.SelectedItem.Value = SUBMITTALTable.Rows(0)("responsible_user_id").ToString()
                End If
                If (SUBMITTALTable.Rows(0)("submitted_by") IsNot DBNull.Value) Then
                    ' Setting a list control's Text selects the item with that value, so
                    ' submitted_by holds the value-list id. fp_Update_Existing_Record reads it
                    ' back the same way through ddlSubmittedby.Text.
                    ddlSubmittedby.Text = SUBMITTALTable.Rows(0)("submitted_by").ToString()
                End If

                sSQLQuery = "SELECT Count(s.submittal_id) FROM submittal s inner join  event e on s.submittal_id=e.submittal_id  WHERE s.submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString) + "' AND e.event_type_id = '00000002-0000-0000-0000-000000000000';"
                sSQLQuery = mdlData.gf_ExecuteQueryScalar(sSQLQuery, clsEvents.Connection())
                If Integer.Parse(sSQLQuery) > 0 Then
                    chkToDo.Checked = True
                    chkToDo.Enabled = False
                    lnkCreateToDo.Text = "View Todo"
                    chkToDo.Visible = False
                Else
                    chkToDo.Checked = False
                    chkToDo.Enabled = True
                    lnkCreateToDo.Text = "Create Todo"
                    chkToDo.Visible = False
                End If

                ' eventId selects the documents in fp_fillAssignedDocuments. created_by_id drives
                ' the delete flags set in Page_Load.
                Me.ViewState("eventId") = SUBMITTALTable.Rows(0)("event_id")
                Me.ViewState("created_by_id") = SUBMITTALTable.Rows(0)("created_by_id").ToString

            End If


        Catch ex As Exception
            'populating the form

        End Try

    End Sub
    ''' <summary>
    ''' Fills ddlprojectContact with the project's active contacts and active members who are not
    ''' yet linked to this submittal. Each entry is labelled "contact_name, role" when a role
    ''' exists. GROUP BY ContactID with MAX keeps one entry per contact id, choosing the larger
    ''' label when someone appears both as contact and as member. Without a project it returns
    ''' before building anything.
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        Dim mytable As DataTable
        Dim newrow As DataRow

        Dim _project_id As String
        Dim sSQLQuery As String
        _project_id = Me.ViewState("Project_ID").ToString()

        If _project_id = "" Then Exit Sub
        sSQLQuery = ""

        sSQLQuery = "SELECT ContactID,max(Contact_Name) as Contact_Name " & _
         " from( " & _
        "SELECT DISTINCT c.contact_id AS ContactID," & _
            "CASE WHEN pc.contact_role IS NOT NULL " & _
            "THEN c.contact_name + ', ' + pc.contact_role " & _
            "ELSE c.contact_name END AS Contact_Name " & _
        "FROM project_contact pc " & _
        "LEFT JOIN contact c ON pc.contact_id = c.contact_id " & _
        "WHERE pc.ol_client_id = 1 " & _
        "AND pc.is_active = 1 " & _
        "AND pc.project_id = '" + fp_SqlText(_project_id) + "' " & _
        "AND  pc.contact_id NOT IN (SELECT dc.contact_id FROM submittal_contact dc WHERE dc.submittal_id = '" & fp_SqlText(Me.ViewState("SubmittalID").ToString) & "' AND   dc.contact_id IS NOT NULL) " & _
        "UNION ALL " & _
        "SELECT DISTINCT c.contact_id AS ContactID," & _
          "CASE WHEN pm.member_role IS NOT NULL " & _
          "THEN c.contact_name + ', ' + pm.member_role" & _
          " ELSE c.contact_name END AS Contact_Name " & _
        "FROM project_member pm" & _
        " LEFT JOIN contact c ON pm.user_id = c.user_id " & _
        "WHERE pm.ol_client_id = 1 " & _
        "AND pm.flag_active = 1 " & _
        "AND pm.project_id ='" + fp_SqlText(_project_id) + "' " & _
        "AND pm.user_id NOT IN (SELECT dc.contact_id FROM submittal_contact" & _
        " dc WHERE dc.submittal_id = '" & fp_SqlText(Me.ViewState("SubmittalID").ToString) & "' AND dc.contact_id IS NOT NULL)" & _
        " )" & _
        "AS _Table" & _
        " GROUP BY contactID "

        ' The query text is kept so btnAddAllContact_Click can run the same selection without
        ' rebuilding it.
        Me.ViewState("_SQLContacts") = sSQLQuery

        mytable = New DataTable
        newrow = mytable.NewRow()
        mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
        ' Column 0 is ContactID and column 1 is Contact_Name. The inserted row becomes the blank
        ' first choice, with Guid.Empty as its value.
        newrow = mytable.NewRow()
        newrow(1) = ""
        newrow(0) = System.Guid.Empty
        mytable.Rows.InsertAt(newrow, 0)
        ddlprojectContact.Items.Add("")
        ddlprojectContact.DataSource = mytable
        ddlprojectContact.DataTextField = "Contact_Name"
        ddlprojectContact.DataValueField = "ContactID"
        ddlprojectContact.DataBind()
        mytable.Dispose()


    End Sub
    ''' <summary>
    ''' Binds the active, non-folder documents linked to this submittal's event through
    ''' event_document. An empty eventId matches no rows. gridDocs_ItemDataBound and
    ''' gridDocs_DeleteCommand read the bound cells by index (0 document id, 1 link id, 2 path, 7
    ''' file type).
    ''' </summary>
    Private Sub fp_fillAssignedDocuments()
        Dim sSqlQuery As String = ""
        If Me.ViewState("SubmittalID") IsNot Nothing Then
            sSqlQuery = "SELECT  ed.event_document_id, d.document_id , isNull(d.clc_file_type_icon,'../AO_Images/Close.gif')as clc_file_type_icon , d.title as 'Title', d.description as 'Description',file_unc_path,"
            sSqlQuery += "d.clc_file_type ,d.document_date as 'Date', d.created_by_id,ut.clc_user_name "
            sSqlQuery += "FROM document d "
            sSqlQuery += "LEFT JOIN document_project b ON  d.document_id = b.document_id "
            sSqlQuery += "LEFT JOIN user_table ut ON  d.created_by_id= ut.user_id "
            sSqlQuery += "LEFT JOIN event_document ed  ON  d.document_id= ed.document_id "
            sSqlQuery += "WHERE  ed.event_id = '" & Me.ViewState("eventId") & "' "
            sSqlQuery += "and d.document_status = 'active' and (d.is_folder is null or d.is_folder=0);"
            Dim mytable As DataTable = New DataTable
            Dim myConnection As SqlConnection = HttpContext.Current.Session("cnGlobal")
            mytable = gf_GetDataTable2(myConnection, sSqlQuery)

            If mytable IsNot Nothing Or mytable.Rows.Count > 0 Then

                gridDocs.DataSource = mytable
                gridDocs.DataBind()

            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds the two lookup tables that the CSI text boxes' GetItems script reads by the session
    ''' keys CSI_Code_ajax and CSI_Name_ajax. The preference flag picks value list 13 for 0 and 26
    ''' for "1"; any other flag leaves id unset. Each entry is "code |. id : description" for the
    ''' code box and "description |. id : code" for the name box.
    ''' </summary>
    Private Sub fp_FillSessions()
        Try
            Dim user_language As String = ""
            Dim strQuery As String
            strQuery = ""
            Dim id As String
            strQuery = "Select flag_csi_format FROM preferences;"
            user_language = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            If user_language = 0 Then
                id = 13
            ElseIf user_language = "1" Then
                id = 26
            End If


            strQuery = ""

            strQuery = "SELECT distinct code, code + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))+ ' : ' + description  as ID From value_lists_values where vl_id='" & id & "';"
            Session("CSI_Code_ajax") = gf_GetDataTable(Session("cnGlobal"), strQuery, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
            strQuery = ""

            strQuery = "SELECT distinct description + ' |. ' +  CAST(vl_values_id AS VARCHAR(100))+ ' : ' + code  as ID From value_lists_values where vl_id='" & id & "';"
            Session("CSI_Name_ajax") = gf_GetDataTable(Session("cnGlobal"), strQuery, 0, DataRowType.Anyrows, Session("MaximumRecords"), True)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Binds the type, status, responsible-user and submitted-by dropdowns, each with a blank first
    ''' row (text "", value Guid.Empty) at index 0. Without a project, the responsible-user query
    ''' matches only project_member rows whose project_id is null. An exception in any query skips
    ''' the dropdowns after it.
    ''' </summary>
    Private Sub fp_fillCombo()
        Try
            Dim _project_id As String

            Dim mytable As DataTable
            Dim newrow As DataRow

            _project_id = Me.ViewState("Project_ID")

            Dim sSQLQuery As String
            sSQLQuery = ""

            'fill the type drop down list
            sSQLQuery = "SELECT DISTINCT vl_values_id,description From value_lists_values where vl_id='12';"

            mytable = New DataTable
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
            newrow = mytable.NewRow()
            newrow(0) = System.Guid.Empty
            newrow(1) = ""
            mytable.Rows.InsertAt(newrow, 0)
            ddlType.DataSource = mytable
            ddlType.DataTextField = "description"
            ddlType.DataValueField = "vl_values_id"
            ddlType.DataBind()
            mytable.Dispose()

            'Status
            sSQLQuery = "SELECT DISTINCT vl_values_id,description From value_lists_values where vl_id='17';"

            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
            newrow = mytable.NewRow()
            newrow(0) = System.Guid.Empty
            newrow(1) = ""
            mytable.Rows.InsertAt(newrow, 0)
            ddlStatus.DataSource = mytable
            ddlStatus.DataTextField = "description"
            ddlStatus.DataValueField = "vl_values_id"
            ddlStatus.DataBind()
            mytable.Dispose()

            '--- fill the to do drop down list
            sSQLQuery = "SELECT pm.user_id,u.clc_user_name FROM project_member pm LEFT JOIN [user_table] u ON pm.user_id = u.user_id WHERE pm.ol_client_id = 1 "
            If _project_id = "" Then
                sSQLQuery = sSQLQuery & " AND pm.project_id is null "
            Else
                sSQLQuery = sSQLQuery & " AND pm.project_id = '" + fp_SqlText(_project_id) + "'"
            End If
            sSQLQuery = sSQLQuery & " ORDER BY u.clc_user_name Asc;"
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
            newrow = mytable.NewRow()
            newrow(0) = System.Guid.Empty
            newrow(1) = ""
            mytable.Rows.InsertAt(newrow, 0)
            ddlResponsibleuser.DataSource = mytable
            ddlResponsibleuser.DataTextField = "clc_user_name"
            ddlResponsibleuser.DataValueField = "user_id"
            ddlResponsibleuser.DataBind()
            mytable.Dispose()

            ''SUBMITTED BY

            sSQLQuery = "SELECT vl_values_id,description  FROM value_lists_values WHERE vl_id='23' AND ol_client_id = 1 ORDER BY description Asc;"
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
            newrow = mytable.NewRow()
            newrow(0) = System.Guid.Empty
            newrow(1) = ""
            mytable.Rows.InsertAt(newrow, 0)
            ddlSubmittedby.DataSource = mytable
            ddlSubmittedby.DataTextField = "description"
            ddlSubmittedby.DataValueField = "vl_values_id"
            ddlSubmittedby.DataBind()
            mytable.Dispose()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new submittal. The event is saved first, its database event_id is fetched by
    ''' GUIDevent_id, and then the submittal row, project link, optional contact link and first
    ''' status-history row are written. Finally the ViewState ids are set and the form is reloaded
    ''' from the database. It needs txtCreatedDate and txtCreateTime to hold values that convert to
    ''' dates, as Page_Load sets them.
    ''' </summary>
    Private Sub fp_Create_New_Record()
        Try

            Session("ActionMode") = "Insert"
            ' Users with position 9 = "0" always get controls enabled and SubmittalID cleared, so
            ' a new row is inserted. For other users an existing SubmittalID makes the method
            ' return without inserting (e.g. lnkNew_Click after clear_Ctrls).
            If Session("Submittal")(9) = "0" Then
                Call fp_EnableCtrls()
                Me.ViewState("SubmittalID") = Nothing
            End If

            If Me.ViewState("SubmittalID") IsNot Nothing AndAlso Me.ViewState("SubmittalID").ToString.Trim <> "" Then
                'Update
                Exit Sub
            End If
            Dim strQuery As String
            Dim _to_do As String
            Dim _project_id As String
            Dim _project_name_full As String
            Dim oSubmittal As submittal

            strQuery = ""
            _to_do = ""
            _project_id = ""
            _project_name_full = ""

            oSubmittal = New submittal

            Dim clsEvent As New clsEvents
            Dim oSubmittal_Project As New submittal_project
            Dim oSubmittal_Contact As New submittal_contact
            Dim oSubmittal_StatusHistory As New submittal_status_history

            oSubmittal.submittal_id = System.Guid.NewGuid

            Dim myTable As New DataTable

            If (Me.ViewState("Project_ID") & "") <> "" Then
                Dim myConnection As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")

                myTable = gf_GetDataTable2(myConnection, "SELECT project_name,project_number FROM project WHERE project_id='" & fp_SqlText(Me.ViewState("Project_ID")) & "' ")
            End If
            'Event Insert

            'event table
            With clsEvent
                If Session("ClientDate") IsNot Nothing Then
                    .EventDate = Session("ClientDate").Date
                Else
                    .EventDate = DateTime.Now
                End If
                ' VB passes the property ByRef by copy-in/copy-out. Whatever TryParse returns
                ' replaces the default above: the parsed date, or DateTime.MinValue when the text
                ' does not parse.
                DateTime.TryParse(txtCreatedDate.Text, .EventDate)
                ' Converting an unparsable date text throws here, before anything is saved, and
                ' the outer Catch leaves no new rows.
                .create_date = CType(txtCreatedDate.Text, Date)
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                ' fp_Update_Existing_Record finds this event again by the same fixed type id plus
                ' submittal_id, so the two constants must stay equal.
                .Event_Type_ID = System.Guid.Parse("00000004-0000-0000-0000-000000000000")
                .submittal_id = oSubmittal.submittal_id
                .name = "Submittal"
                .clc_eventstatus = "Pending"
                .StartDate = CType(txtCreatedDate.Text, Date)
                If (Me.ViewState("Project_ID") & "") <> "" Then
                    .ProjectID = System.Guid.Parse(Me.ViewState("Project_ID"))
                Else
                    .ProjectID = System.Guid.Empty
                End If

                .EventType = "Submittal"
                .ol_client_id = 1
                If (Not (myTable Is Nothing)) Then
                    If (myTable.Rows.Count > 0) Then
                        .ProjectNumber = myTable.Rows(0)("project_number").ToString()
                        .ProjectName = myTable.Rows(0)("project_name").ToString()
                    End If
                End If

                ' SaveRecord is not used to return the new event_id. The fresh GUID lets the
                ' select below find the row that was just written.
                .GUIDevent_id = System.Guid.NewGuid()
                .EventStartTime = "12:00 AM"
                .EventEndTime = "12:00 AM"
                .duration = 24
                .EventAllDay = True
                .SaveRecord("", "")
            End With

            strQuery = "SELECT event_id FROM [event] where GUIDevent_id = '" + clsEvent.GUIDevent_id.ToString + "';"
            oSubmittal.event_id = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            With oSubmittal
                .ol_client_id = 1
                ' The date part of the created date is joined with the time text, e.g. the date
                ' followed by " 02:05 PM", to form the full creation timestamp.
                .create_date = CType(txtCreatedDate.Text, Date).Date & " " & txtCreateTime.Text
                .user_id = System.Guid.Parse(Session("gs_user_id"))
                .modify_date = DateTime.Now
                If Session("ClientDate") IsNot Nothing Then
                    .status_date = Session("ClientDate").Date
                Else
                    .status_date = DateTime.Now
                End If
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                .modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                If Session("ClientDate") IsNot Nothing Then
                    .clc_event_date = Session("ClientDate").Date
                Else
                    .clc_event_date = DateTime.Now
                End If

                _project_id = Me.ViewState("Project_ID")
                ' Fixed initial status id, written again as the first history row below.
                .status_id = System.Guid.Parse("0003D61B-0000-0000-0000-000000000000")

                If _project_id <> "" Then
                    If myTable.Rows.Count > 0 Then
                        .clc_project_name = myTable.Rows(0)("project_name").ToString
                        .clc_project_number = myTable.Rows(0)("project_number").ToString
                        ' "number:name" is the format that fp_Update_Existing_Record and
                        ' fp_CreateToDo split on the colon.
                        .clc_project_name_full = .clc_project_number & ":" & .clc_project_name
                        'if we have SubmittalDetail page    
                        txtclcprojectnamefull.Text = .clc_project_name_full
                    End If

                End If
                ' Changes the label of the selected item, which after fp_fillCombo is the blank
                ' first row, to "Pending". The selected value is left unchanged.
                ddlStatus.SelectedItem.Text = "Pending"


                .Insert_submittal()

            End With


            ' A project link row is inserted even without a project, with project_id left at its
            ' default.
            With oSubmittal_Project

                .submittal_project_id = System.Guid.NewGuid
                .submittal_id = oSubmittal.submittal_id
                If Me.ViewState("Project_ID").ToString <> "" Then
                    .project_id = System.Guid.Parse(Me.ViewState("Project_ID"))
                End If
                .ol_client_id = 1
                .Insert_submittal_project()

            End With

            With oSubmittal_Contact
                .submittal_contact_id = System.Guid.NewGuid
                .submittal_id = oSubmittal.submittal_id
                ' The contact link uses Session("ContactId"), not the Contact_ID taken from the
                ' query string, and is skipped when the session has none.
                If Session("ContactId") <> Nothing Then
                    .contact_id = System.Guid.Parse(Session("ContactId"))
                    .ol_client_id = 1
                    .Insert_submittal_contact()
                End If
            End With
            ' Only when no history exists for the new id is a first row written. is_system = 1
            ' marks it as generated here, unlike the rows with 0 that
            ' ddlStatus_SelectedIndexChanged adds for user changes.
            strQuery = "SELECT COUNT(submittal_id) FROM submittal_status_history Where submittal_id='" + oSubmittal.submittal_id.ToString + "'"
            strQuery = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            If CType(strQuery, Integer) = 0 Then
                With oSubmittal_StatusHistory
                    .submittal_status_history_id = System.Guid.NewGuid
                    .user_id = System.Guid.Parse(Session("gs_user_id"))
                    .submittal_id = oSubmittal.submittal_id
                    .status_id = System.Guid.Parse("0003D61B-0000-0000-0000-000000000000")
                    .status_date = oSubmittal.status_date
                    .is_system = 1
                    .ol_client_id = 1
                    .Insert_submittal_status_history()
                End With
            End If
            ' Later postbacks update this record because SubmittalID and eventId now point to it.
            Me.ViewState("SubmittalID") = oSubmittal.submittal_id
            Me.ViewState("eventId") = oSubmittal.event_id
            chkToDo.Checked = False
            chkToDo.Enabled = True
            Call fpfilldata()
            fp_fillGridHistory()
            fp_FillGridSubmittals()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Saves the form back to the submittal's event (when one of the fixed type exists) and then to
    ''' the submittal row. procName, when given, is registered as a client startup script after the
    ''' save. The created-date box is formatted for reading and unformatted again on both the normal
    ''' and the exception path.
    ''' </summary>
    Private Sub fp_Update_Existing_Record(Optional ByVal procName As String = "")

        Try
            Dim oSubmittal As New submittal
            Dim oEvent As New clsEvents
            Dim oSubmittal_Project As New submittal_project
            Dim sEventId As String
            AOCulture.gf_ApplyFormat(AOCulture.Format.ApplyCultureOnly, txtCreatedDate)
            ' With no event of this type the event update is skipped. oEvent keeps its default
            ' project values, which the submittal update below copies.
            sEventId = mdlData.gf_ExecuteQueryScalar("SELECT event_id FROM event where event_type_id = '00000004-0000-0000-0000-000000000000' AND submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString()) + "';", HttpContext.Current.Session("cnGlobal"))
            If sEventId <> "" Then
                With oEvent
                    If txtCreatedDate.Text <> "" Then
                        .create_date = AOCulture.gf_ConvertToSystemDate(txtCreatedDate.Text)
                    End If
                    If txtPlanned.Text <> "" Then
                        .EventDate = AOCulture.gf_ConvertToSystemDate(txtPlanned.Text)
                    Else
                        .EventDate = Nothing
                    End If
                    ' The blank first row has empty text, so an unselected type leaves the event
                    ' name unchanged. The same holds for the status below.
                    If ddlType.SelectedItem.Text <> "" Then
                        .name = ddlType.SelectedItem.Text
                    End If
                    .Event_Type_ID = System.Guid.Parse("00000004-0000-0000-0000-000000000000")
                    .EventType = "Submittal"
                    .EventDescription = txtdescription.Text
                    .Event_Title = txtdescription.Text
                    .submittal_id = System.Guid.Parse(Me.ViewState("SubmittalID").ToString())
                    If ddlStatus.SelectedItem.Text <> "" Then
                        .clc_eventstatus = ddlStatus.SelectedItem.Text
                    End If
                    .EventStartTime = "12:00 AM"
                    .EventEndTime = "12:00 AM"
                    .duration = 24
                    .EventAllDay = True
                    .ol_client_id = 1

                    ' The session's project number and name are taken only when it is the submittal's
                    ' own project: a submittal opened from the list keeps the project that is open in
                    ' the main window in the session.
                    If (Session("pnum") <> Nothing AndAlso Session("pname") <> Nothing AndAlso String.Equals((Session("pid") & "").Trim, (Me.ViewState("Project_ID") & "").Trim, StringComparison.OrdinalIgnoreCase)) Then
                        .ProjectNumber = Session("pnum")
                        .ProjectName = Session("pname")

                    Else


                        ' Split with a count of 2 keeps later colons in the name: "A:B:C" gives
                        ' number "A" and name "B:C". A text with neither a colon nor a space gives
                        ' one element, ArrItems(1) throws, and the Catch skips the submittal
                        ' update.
                        If (txtclcprojectnamefull.Text <> "") Then
                            Dim DelimiterCharacters() As Char

                            ReDim DelimiterCharacters(0)


                            DelimiterCharacters(0) = Microsoft.VisualBasic.ChrW(58)
                            ' A name stored with number and name joined by a space (as the insert
                            ' once wrote it) has no colon: it is split at its first space.
                            If Not txtclcprojectnamefull.Text.Contains(DelimiterCharacters(0)) Then DelimiterCharacters(0) = " "c

                            Dim ArrItems As String()
                            ArrItems = txtclcprojectnamefull.Text.Split(DelimiterCharacters, 2)

                            .ProjectNumber = ArrItems(0)
                            .ProjectName = ArrItems(1)
                        End If

                    End If
                    If (Me.ViewState("Project_ID") & "") <> "" Then
                        .ProjectID = System.Guid.Parse(Me.ViewState("Project_ID"))

                    End If
                    .update_Start_DateTime_Anyways = True
                    .SaveRecord(sEventId, "")
                End With
            End If

            With oSubmittal
                .ol_client_id = 1
                ' The submittal's stored create_date location (table, key column, id) is passed
                ' with the edited date text. The result is reused below for status_date and
                ' clc_event_date.
                .create_date = Project.gf_getCompleteDate("create_date", "submittal", "submittal_id", Me.ViewState("SubmittalID").ToString(), txtCreatedDate.Text.Trim())
                If txtCSICode.Text <> "" Then
                    .csi_nr = txtCSICode.Text
                End If
                .color_selected = txtColorSel.Text
                .material_selected = txtMatSel.Text
                If txtReturned.Text <> "" Then
                    .date_returned = CType(txtReturned.Text, Date)
                End If
                If txtReferred.Text <> "" Then
                    .date_referred = CType(txtReferred.Text, Date)
                End If
                If txtReturnedGC.Text <> "" Then
                    .date_returned_to_gc = CType(txtReturnedGC.Text, Date)
                End If

                ' Empty or non-numeric text stores 0. Numeric text outside the Short range, e.g.
                ' "40000", passes IsNumeric but overflows in CType, and the Catch skips the
                ' update.
                If IsNumeric(txtCopyReceived.Text) Then
                    .nr_copies_rcvd = CType(txtCopyReceived.Text, Short)
                Else
                    .nr_copies_rcvd = 0
                End If
                If IsNumeric(txtCopyReturned.Text) Then
                    .nr_copies_returned = CType(txtCopyReturned.Text, Short)
                Else
                    .nr_copies_returned = 0
                End If
                If IsNumeric(txtCopyReferred.Text) Then
                    .nr_copies_referred = CType(txtCopyReferred.Text, Short)
                Else
                    .nr_copies_referred = 0
                End If
                If IsNumeric(txtCopyGC.Text) Then
                    .nr_copies_returned_to_gc = CType(txtCopyGC.Text, Short)
                Else
                    .nr_copies_returned_to_gc = 0
                End If
                If txtPlanned.Text <> "" Then
                    .planned_submittal_date = CType(txtPlanned.Text, Date)
                Else
                    .planned_submittal_date = Nothing
                End If
                .user_id = System.Guid.Parse(Session("gs_user_id"))
                .referred_to = txtReferredto.Text
                .comments = txtComments.Text
                .submittal_nr = txtSbmittalno.Text
                .modify_date = DateTime.Now
                If txtCreatedDate.Text <> "" Then
                    .status_date = .create_date
                End If
                ' ddlType.Text returns the selected value. After binding the list always has a
                ' selection, so the blank row's Guid.Empty value is parsed when no type is chosen.
                If ddlType.Text <> Nothing Then
                    .submittal_type_id = System.Guid.Parse(ddlType.SelectedItem.Value)
                End If
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                .modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                If txtCreatedDate.Text <> "" Then
                    .clc_event_date = .create_date
                End If

                ' Project name and number come from the event object filled above, so they are
                ' defaults when no event was found.
                .clc_project_name = oEvent.ProjectName
                .clc_project_number = oEvent.ProjectNumber
                If ddlStatus.Text <> Nothing Then
                    .status_id = System.Guid.Parse(ddlStatus.SelectedItem.Value)
                End If
                If txtclcprojectnamefull.Text <> "" Then
                    .clc_project_name_full = txtclcprojectnamefull.Text
                End If
                .clc_event_description = txtdescription.Text
                If ddlSubmittedby.Text <> Nothing Then
                    .submitted_by = ddlSubmittedby.Text
                End If
                If ddlResponsibleuser.Text <> Nothing Then
                    .responsible_user_id = System.Guid.Parse(ddlResponsibleuser.SelectedItem.Value)
                End If
                If txtReceived.Text <> "" Then
                    .received_date = CType(txtReceived.Text, Date)
                End If
                .Update_submittal(System.Guid.Parse(Me.ViewState("SubmittalID").ToString()))

            End With
            'Assign Document & Project not reqiure the upadte of columns
            If procName <> "" Then
                ' Runs the client procedure named by the postback, e.g. fp_AssignProject(), after
                ' the save has completed.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "callProcedures", "" & procName & "", True)
            End If

            ' Undoes the formatting applied at the start so later reads of the boxes see the
            ' unformatted value.
            AOCulture.gf_RemoveFormat(AOCulture.Format.ApplyCultureOnly, txtCreatedDate, txtReceived)
        Catch ex As Exception
            AOCulture.gf_RemoveFormat(AOCulture.Format.ApplyCultureOnly, txtCreatedDate, txtReceived)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on every request before rendering. It wires the CSI boxes to the GetItems autocomplete
    ''' using the session tables built by fp_FillSessions, builds hdnModule's return query string,
    ''' and formats the date boxes for display.
    ''' </summary>
    Private Sub ProjectSubmittalDetailview_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try


            ' A value containing '[' is cleared before the lookup on each key press and on focus.
            txtCSICode.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Code_ajax',false);")

            txtCSICode.Attributes.Add("autocomplete", "off")

            txtCSICode.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Code_ajax',false);")
            txtCSIName.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Name_ajax',false);")

            txtCSIName.Attributes.Add("autocomplete", "off")

            txtCSIName.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'CSI_Name_ajax',false);")

        Catch ex As Exception

        End Try

        ' FromList adds the submittal list page as the return target; otherwise only the LogPage
        ' value is passed on.
        If Request.QueryString("FromList") IsNot Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/SubmittalsList.aspx"
        ElseIf Request.QueryString("LogPage") IsNot Nothing Then
            hdnModule.Value = "?page=" & Request.QueryString("LogPage")

        End If

        AOCulture.gf_ApplyFormat(AOCulture.Format.ApplyCultureOnly, txtCreatedDate, txtReceived, txtReferred, txtReturnedGC, txtPlanned, txtReturned)
    End Sub

    ''' <summary>
    ''' Clears ActionMode so the position-9 edit lock applies again, saves the form, then closes the
    ''' popup and asks the opener to refresh its submittal panel. The opener call sits in a script
    ''' try/catch, so a missing opener function causes no error.
    ''' </summary>
    Protected Sub donBtn_Click(sender As Object, e As EventArgs) Handles donBtn.Click
        Session("ActionMode") = Nothing
        fp_Update_Existing_Record()
        Session("_currwindowLog") = "pnlSubmitals"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();try{window.opener.window.refreshPage('Submittal');}catch(e){}", True)
    End Sub


    ''' <summary>
    ''' Links the contact whose id the client put in hdn_contact, unless that pair already exists.
    ''' Afterwards the grid and dropdown are refreshed, and the dropdown then leaves that contact
    ''' out. An id that is not a Guid throws and is swallowed.
    ''' </summary>
    Protected Sub btnAddContact_Click(sender As Object, e As EventArgs) Handles btnAddContact.Click
        Try

            Dim oSubmittal_Contact As New submittal_contact
            Dim cmd_get As String
            Dim Result As String = ""

            cmd_get = "SELECT COUNT(s.submittal_id) FROM " & _
             " submittal_contact s WHERE " & _
            "s.ol_client_id = 1 AND " & _
            "s.submittal_id = '" + fp_SqlText(Me.ViewState("SubmittalID").ToString()) + "' AND " & _
            "s.contact_id = '" + fp_SqlText(hdn_contact.Value) & "'"

            Result = mdlData.gf_ExecuteQueryScalar(cmd_get, HttpContext.Current.Session("cnGlobal"))

            If CType(Result, Integer) = 0 Then
                With oSubmittal_Contact
                    .submittal_contact_id = System.Guid.NewGuid
                    .contact_id = System.Guid.Parse(hdn_contact.Value)
                    .ol_client_id = 1
                    .submittal_id = System.Guid.Parse(Me.ViewState("SubmittalID").ToString())
                    .Insert_submittal_contact()
                    fp_fillAssignedContacts()
                    fp_Fill_Project_Contact_Dropdownlist()
                End With
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Runs the query that fp_Fill_Project_Contact_Dropdownlist last stored and links every
    ''' returned contact not yet on the submittal. One submittal_contact object is reused with a
    ''' fresh id per row.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(sender As Object, e As EventArgs) Handles btnAddAllContact.Click
        Try

            Dim _project_id As String
            _project_id = Me.ViewState("Project_ID")

            Dim oSubmittal_Contact As New submittal_contact
            Dim cmd_get As String

            Dim iContactCount As Integer

            cmd_get = ""
            cmd_get = Me.ViewState("_SQLContacts")

            Dim mytable As New DataTable
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), cmd_get)

            If mytable IsNot Nothing Or mytable.Rows.Count > 0 Then
                For iContactCount = 0 To mytable.Rows.Count - 1

                    ' A null ContactID, e.g. a project member without a matching contact row under
                    ' the LEFT JOIN, converts to "" and is skipped.
                    If mytable.Rows(iContactCount).Item(0).ToString() = "" Then

                    Else
                        cmd_get = ""

                        cmd_get = "SELECT COUNT(submittal_id) FROM submittal_contact WHERE submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString()) + "' AND contact_id='" + fp_SqlText(mytable.Rows(iContactCount)("contactid").ToString()) + "';"

                        cmd_get = mdlData.gf_ExecuteQueryScalar(cmd_get, HttpContext.Current.Session("cnGlobal"))

                        ' Checked per row in the database, so contacts linked since the query text
                        ' was stored are not inserted twice.
                        If CType(cmd_get, Integer) > 0 Then
                            Continue For
                        End If

                        If mytable.Rows(iContactCount)("contactid").ToString() <> "" Then
                            With oSubmittal_Contact
                                .submittal_contact_id = System.Guid.NewGuid
                                .contact_id = mytable.Rows(iContactCount)("contactid")
                                .ol_client_id = 1
                                .submittal_id = System.Guid.Parse(Me.ViewState("SubmittalID").ToString())
                                .Insert_submittal_contact()

                            End With
                        End If
                    End If

                Next
                fp_fillAssignedContacts()
                fp_Fill_Project_Contact_Dropdownlist()
                fp_Fill_Project_Contact_Dropdownlist()


            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Binds the contacts linked to the current submittal. The INNER JOIN drops links whose contact
    ''' row no longer exists. gridContact_DeleteCommand parses Cells(0) as the submittal_contact id.
    ''' </summary>
    Private Sub fp_fillAssignedContacts()

        Dim cmd_get As String = ""
        If Me.ViewState("SubmittalID") IsNot Nothing Then
            cmd_get = "SELECT sc.submittal_contact_id,c.contact_name,c.company_name FROM submittal_contact sc INNER JOIN contact c on sc.contact_id=c.contact_id Where sc.submittal_id='" + fp_SqlText(Me.ViewState("SubmittalID").ToString()) + "';"
            Dim mytable As New DataTable
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), cmd_get)
            gridContact.DataSource = mytable
            gridContact.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' Removes only the link row, not the contact. Refilling the dropdown afterwards makes the
    ''' contact selectable again. The position-6 right is applied in gridContact_ItemDataBound's
    ''' onclick script, not in this handler.
    ''' </summary>
    Private Sub gridContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridContact.DeleteCommand
        Try

            Dim wcid As Guid = Guid.Parse(e.Item.Cells(0).Text)

            Dim oSub_Contact As New submittal_contact

            oSub_Contact.Delete_submittal_contact(wcid)

            fp_fillAssignedContacts()
            fp_Fill_Project_Contact_Dropdownlist()

        Catch
        End Try
    End Sub


    ''' <summary>
    ''' With a project, lists every submittal of that project; without one, only the current
    ''' submittal. Events of the fixed type counted in fpfilldata are excluded, while submittals
    ''' with no event at all stay. DISTINCT applies to the whole select list, so a submittal with
    ''' several differing events can appear more than once.
    ''' </summary>
    Private Sub fp_FillGridSubmittals()

        Try

            Dim mytable As DataTable
            Dim sSQLQuery As String
            Dim _project_id As String

            _project_id = Me.ViewState("Project_ID").ToString()

            If _project_id <> "" Then


                sSQLQuery = "SELECT  DISTINCT(S.submittal_id),S.received_date,E.clc_eventstatus,S.submittal_nr, S.submittal_type_id,VLV.description as submittal_type,VLV2.description as status, S.csi_nr, E.description, S.status_id, S.status_date "
                sSQLQuery = sSQLQuery & "FROM submittal S "
                sSQLQuery = sSQLQuery & "INNER JOIN submittal_project SP  "
                sSQLQuery = sSQLQuery & "ON S.submittal_id = SP.submittal_id "
                sSQLQuery = sSQLQuery & "LEFT JOIN event E ON S.submittal_id = E.submittal_id "
                sSQLQuery = sSQLQuery & "LEFT JOIN value_lists_values VLV ON  S.submittal_type_id = VLV.vl_values_id "
                sSQLQuery = sSQLQuery & "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id "
                sSQLQuery = sSQLQuery & "WHERE SP.project_id='" + fp_SqlText(_project_id) + "' "
                sSQLQuery = sSQLQuery & "AND S.ol_client_id =1 "
                sSQLQuery = sSQLQuery & " AND (E.event_type_id <> '00000002-0000-0000-0000-000000000000' OR E.event_type_id IS NULL);"

            Else

                sSQLQuery = "SELECT  DISTINCT(S.submittal_id),S.received_date,E.clc_eventstatus,S.submittal_nr, S.submittal_type_id,VLV.description as submittal_type,VLV2.description as status, S.csi_nr, E.description, S.status_id, S.status_date "
                sSQLQuery = sSQLQuery & "FROM submittal S "
                sSQLQuery = sSQLQuery & "LEFT JOIN event E ON S.submittal_id = E.submittal_id "
                sSQLQuery = sSQLQuery & "LEFT JOIN value_lists_values VLV ON  S.submittal_type_id = VLV.vl_values_id "
                sSQLQuery = sSQLQuery & "LEFT JOIN value_lists_values VLV2 ON S.status_id = VLV2.vl_values_id "
                sSQLQuery = sSQLQuery & "WHERE S.submittal_id ='" + fp_SqlText(Me.ViewState("SubmittalID").ToString()) + "' "
                sSQLQuery = sSQLQuery & "AND S.ol_client_id =1 "
                sSQLQuery = sSQLQuery & " AND (E.event_type_id <> '00000002-0000-0000-0000-000000000000' OR E.event_type_id IS NULL);"

            End If

            mytable = New DataTable
            mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQLQuery)
            gridSubmittals.DataSource = mytable
            gridSubmittals.DataBind()

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Without the status right and outside insert mode, the client shows a security message and
    ''' the previous index is restored. Otherwise the new status is recorded as a user history row
    ''' (is_system = 0) dated with the client date when known. The submittal row itself is written
    ''' later by a save.
    ''' </summary>
    Protected Sub ddlStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlStatus.SelectedIndexChanged
        If (Session("Submittal")(2) = 0) And ((Session("ActionMode") Is Nothing) Or (Session("ActionMode") = "")) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SecurityCheck", "javascript:SecurityStatus();", True)
            ddlStatus.SelectedIndex = index
        Else
            With New submittal_status_history
                .submittal_status_history_id = System.Guid.NewGuid
                .user_id = System.Guid.Parse(Session("gs_user_id"))
                .submittal_id = System.Guid.Parse(Me.ViewState("SubmittalID").ToString())
                .status_id = System.Guid.Parse(ddlStatus.SelectedItem.Value)
                If Session("ClientDate") IsNot Nothing Then
                    .status_date = Session("ClientDate").Date
                Else
                    .status_date = DateTime.Now
                End If
                .is_system = 0
                .ol_client_id = 1
                .Insert_submittal_status_history()
            End With
            fp_fillGridHistory()
        End If


    End Sub


    ''' <summary>
    ''' After deleting a history row, the status is re-derived from what remains, and the whole
    ''' record is then saved so the submittal's status_id follows. Example: with history A, B, C by
    ''' date and C selected, deleting C leaves no row for C, so the status becomes A, the first row.
    ''' </summary>
    Protected Sub Gridhistory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles Gridhistory.DeleteCommand
        Try

            Dim whid As Guid = Guid.Parse(e.Item.Cells(0).Text)

            With New submittal_status_history

                Dim wstatus As String

                .Delete_submittal_status_history_Byissystem(whid)
                fp_fillGridHistory()
                If Gridhistory.Items.Count = 1 Then
                    ddlStatus.SelectedValue = Gridhistory.Items(0).Cells(1).Text
                End If


                wstatus = "SELECT COUNT(status_id) from submittal_status_history WHERE submittal_id='" & fp_SqlText(Me.ViewState("SubmittalID")) & "' and status_id='" & fp_SqlText(ddlStatus.SelectedValue) & "'"
                wstatus = mdlData.gf_ExecuteQueryScalar(wstatus, clsEvents.Connection())
                ' An empty scalar result is treated as a count of 0.
                If wstatus = "" Then
                    wstatus = "0"
                End If
                If CInt(wstatus) = 0 Then
                    ddlStatus.SelectedValue = Gridhistory.Items(0).Cells(1).Text
                End If
                fp_Update_Existing_Record()

            End With

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to the submittal chosen on the client. Contacts, history and fields are
    ''' reloaded. fpfilldata only finds it when it is linked to the current Project_ID, or to
    ''' Contact_ID when there is no project.
    ''' </summary>
    Protected Sub btnBindData_Click(sender As Object, e As EventArgs) Handles btnBindData.Click
        Me.ViewState("SubmittalID") = hdn_selected_subID.Value
        fp_fillAssignedContacts()
        fp_fillGridHistory()
        Call fpfilldata()
    End Sub


    ''' <summary>
    ''' Assigning a project saves and closes exactly as the Done button does.
    ''' </summary>
    Protected Sub lnkbtnassignproject_Click(sender As Object, e As EventArgs) Handles lnkbtnassignproject.Click
        donBtn_Click(Nothing, Nothing)
    End Sub
    Protected Sub lnkbtnviewproject_Click(sender As Object, e As EventArgs) Handles lnkbtnviewproject.Click
        ' Closes the popup and sends the opener's parent to the project page. The id is
        ' script-encoded because it is placed inside a quoted script string.
        If Me.ViewState("Project_ID").ToString() <> "" Then

            Dim javaStr As String
            javaStr = "window.close(); window.opener.parent.location = '../Project/ProjectDetailView.aspx?"
            javaStr = javaStr & "pid=" + System.Web.HttpUtility.JavaScriptStringEncode(Me.ViewState("Project_ID").ToString()) & "&Page=Project';"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", javaStr, True)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the current submittal, its contact and project links, and then every event that
    ''' still carries its submittal_id, before telling the client to refresh its parent.
    ''' </summary>
    Private Sub LnkDel_Click(sender As Object, e As EventArgs) Handles LnkDel.Click
        'submittal contact

        Dim strid As Guid
        Dim osub As New submittal()
        Dim oSub_Contact As New submittal_contact
        Dim oSub_Project As New submittal_project
        Dim mytable As DataTable

        strid = Guid.Parse(Me.ViewState("SubmittalID").ToString())

        ' The rule of the page's delete flags: the delete right for the user's own submittal, delete all for another's
        Dim isCreator As Boolean = LorleNia.Security.gf_IsCreator("submittal", "submittal_id", strid)
        ' Example: a creator whose position 4 is "0" stops here, while a non-creator whose
        ' position 5 is "1" goes on to delete.
        If (isCreator And Session("Submittal")(4) = "0") Or (Not isCreator And Session("Submittal")(5) = "0") Then Exit Sub

        osub.Delete_submittal(strid)

        oSub_Contact.Delete_submittal_contact_By_SubmittalID(strid)

        oSub_Project.Delete_submittal_project_BySubmittalID(strid)

        'Need to check if event is associated with any event. if yes delete all the events
        'as well as event status history.

        Dim strqueryEVent As String : strqueryEVent = ""
        ' The events are found by submittal_id alone, so events of every type linked to this
        ' submittal are deleted.
        strqueryEVent = "SELECT event_id FROM event WHERE submittal_id='" + Me.ViewState("SubmittalID").ToString + "';"

        mytable = New DataTable
        mytable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strqueryEVent)

        If Not (mytable Is Nothing) AndAlso (mytable.Rows.Count > 0) Then
            Dim oEventDel As New clsEvents
            Dim intCount As Integer
            For intCount = 0 To (mytable.Rows.Count - 1)
                oEventDel.DeleteEntry(mytable.Rows(intCount)("event_id"))
            Next
        End If
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "_RefreshParent()", True)

    End Sub

    ''' <summary>
    ''' Each data row's delete button either shows the security message and cancels (position 6 =
    ''' "0") or asks for confirmation before posting back.
    ''' </summary>
    Protected Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridContact.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item _
           Or e.Item.ItemType = ListItemType.SelectedItem Then
            If Session("Submittal")(6) = 0 Then
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", _
                    "javascript: ShowSecurityMessage('Delete Submittal Contacts','Submittal');return false;")

            Else
                CType(e.Item.FindControl("lnkDelete"), ImageButton).Attributes.Add("onclick", _
                    "return confirm('Are you sure you want to delete this Contact?');")
            End If
        End If
    End Sub


    Protected Sub lnkCreateToDo_Click(sender As Object, e As EventArgs) Handles lnkCreateToDo.Click
        If lnkCreateToDo.Text = "Create Todo" Then
            Call fp_CreateToDo("ToDo")
        End If
    End Sub

    ''' <summary>
    ''' Creates one event for the submittal, of type "To Do" or "Submittal" by event_type name, and
    ''' makes the responsible user an attendee. It does so only when no sEventID is known yet and
    ''' both a planned date and a responsible user are chosen. Afterwards the whole record is saved.
    ''' </summary>
    Private Sub fp_CreateToDo(ByVal _type As String)


        ' Not binds looser than the comparison, so this reads Not (sEventID & "" <> ""). It is
        ' true only when no event id is stored, and a second call after a successful one does
        ' nothing.
        If Not Me.ViewState("sEventID") & "" <> "" Then
            If txtPlanned.Text = "" Or ddlResponsibleuser.SelectedItem.Text = "" Then
                Exit Sub
            End If
            Dim oEvent As New clsEvents
            With oEvent
                If (Me.ViewState("Project_ID") & "") <> "" Then
                    .ProjectID = System.Guid.Parse(Me.ViewState("Project_ID"))
                    ' Splits "number:name" on the colon: "P-12:Office" gives number "P-12" and
                    ' name "Office". A text without a colon has no element 1 and throws; this
                    ' method has no Try of its own.
                    .ProjectName = txtclcprojectnamefull.Text.Split(Microsoft.VisualBasic.ChrW(58))(1)
                    .ProjectNumber = txtclcprojectnamefull.Text.Split(Microsoft.VisualBasic.ChrW(58))(0)
                    .clc_project_name = .ProjectName
                    .clc_project_number = .ProjectNumber
                    .clc_project_name_full = txtclcprojectnamefull.Text

                End If
                .clc_eventstatus = ddlStatus.SelectedItem.Text
                .ol_client_id = Session("gs_ol_client")
                .userid = System.Guid.Parse(Session("gs_user_id"))
                .created_by_id = System.Guid.Parse(Session("gs_user_id"))

                .Event_Title = "Submittal:"

                If _type = "ToDo" Then
                    oEvent.EventType = "To Do"
                Else
                    oEvent.EventType = "Submittal"
                End If

                If Session("ClientDate") IsNot Nothing Then
                    .EventDate = Session("ClientDate").Date
                Else
                    .EventDate = DateTime.Now
                End If


                ' The planned date replaces the client date when it parses. The event runs for one
                ' hour from the current time of day.
                DateTime.TryParse(txtPlanned.Text, .EventDate)
                .EventStartTime = TimeOfDay
                .EventEndTime = TimeOfDay.AddHours(1)
                .EventHrs = 1

                .EventAllDay = False


                .IsEventRepeating = False


                .submittal_id = System.Guid.Parse(Me.ViewState("SubmittalID").ToString)
                Dim eventtype_ID As String
                ' The type id is looked up by name. If no event_type has that name, Guid.Parse
                ' fails on the empty result.
                eventtype_ID = "SELECT event_type_id from event_type WHERE [name]='" & .EventType & "'"
                eventtype_ID = mdlData.gf_ExecuteQueryScalar(eventtype_ID, clsEvents.Connection())

                .Event_Type_ID = System.Guid.Parse(eventtype_ID)

                .create_date = DateTime.Now
                .GUIDevent_id = System.Guid.NewGuid()
                .SaveRecord("", "")
                ' The new event_id is fetched by GUIDevent_id and kept in sEventID. This makes the
                ' guard above skip further calls from both lnkCreateToDo and lnkreceived.
                Me.ViewState("sEventID") = mdlData.gf_ExecuteQueryScalar("select event_id from event where GUIDevent_id = '" + oEvent.GUIDevent_id.ToString() + "';", clsEvents.Connection())
                chkToDo.Checked = True
                chkToDo.Enabled = False

            End With


            Dim objEventAttendee As New clsEvent_Attendees
            ' The attendee row needs the event id as an Int32, taken from the id just looked up.
            objEventAttendee.Event_id_Attendee = System.Convert.ToInt32(Me.ViewState("sEventID"))
            objEventAttendee.clc_user_name_Attendee = ddlResponsibleuser.SelectedItem.Text
            objEventAttendee.user_id_Attendee = ddlResponsibleuser.SelectedItem.Value

            objEventAttendee.ol_client_id_Attendee = Session("gs_ol_client")
            objEventAttendee.Insert_AssignProjectContactstoAsAttendee("Team")

            lnkCreateToDo.Text = "View Todo"
            If _type = "ToDo" Then
                If Me.ViewState("SubmittalID").ToString <> String.Empty Then
                    Dim objEvent As New clsEvents
                    ' The lookup filters only by submittal_id, and the returned event is removed
                    ' with Delete_Event.
                    Dim wdstr As String = mdlData.gf_ExecuteQueryScalar("SELECT event_id FROM [event] where submittal_id = '" & Me.ViewState("SubmittalID").ToString & "'", HttpContext.Current.Session("cnGlobal"))
                    If wdstr <> String.Empty Then
                        objEvent.Event_id = CLng(wdstr)
                        objEvent.Delete_Event()
                    End If
                End If
            End If

            fp_Update_Existing_Record()
        End If

    End Sub


    Private Sub fp_ViewToDo()


    End Sub
    Protected Sub lnkViewToDo_Click(sender As Object, e As EventArgs) Handles lnkViewToDo.Click
        fp_ViewToDo()

    End Sub
    ''' <summary>
    ''' Clears the form, re-enables controls for users with position 9 = "0", and inserts a new
    ''' record through fp_Create_New_Record. Users without that lock who already have a SubmittalID
    ''' get cleared controls but no new row.
    ''' </summary>
    Protected Sub lnkNew_Click(sender As Object, e As EventArgs) Handles lnkNew.Click
        clear_Ctrls()
        If Session("Submittal")(9) = "0" Then
            Call fp_EnableCtrls()
        End If
        fp_Create_New_Record()

    End Sub
    ''' <summary>
    ''' Counterpart of fp_VaidateEditSecurity. It also enables the three grids and asks the client
    ''' to run fp_restorelinks, which restores the links the lock script disabled.
    ''' </summary>
    Sub fp_EnableCtrls()
        gridContact.Enabled = True
        Gridhistory.Enabled = True
        gridSubmittals.Enabled = True
        lnkbtnAssignDoc.Enabled = True
        lnkbtnassignproject.Enabled = True
        txtCreatedDate.Enabled = True
        txtCreateTime.Enabled = True
        txtSbmittalno.Enabled = True
        ddlType.Enabled = True
        ddlStatus.Enabled = True
        txtdescription.Enabled = True
        txtCSICode.Enabled = True
        txtCSIName.Enabled = True
        txtColorSel.Enabled = True
        txtMatSel.Enabled = True
        txtReceived.Enabled = True
        txtReturned.Enabled = True
        txtReferred.Enabled = True
        txtReturnedGC.Enabled = True
        txtCopyReceived.Enabled = True
        txtCopyReturned.Enabled = True
        txtCopyReferred.Enabled = True
        txtCopyGC.Enabled = True
        txtPlanned.Enabled = True
        ddlSubmittedby.Enabled = True
        ddlResponsibleuser.Enabled = True
        txtReferredto.Enabled = True
        txtComments.Enabled = True
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RestoreLinks", "fp_restorelinks();", True)


    End Sub

    ''' <summary>
    ''' Each data row's history delete button either shows the security message and cancels
    ''' (position 8 = "0") or calls check_issystemStatus before the postback.
    ''' </summary>
    Private Sub Gridhistory_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles Gridhistory.ItemDataBound
        If Not ((e.Item.ItemType = ListItemType.Header) Or (e.Item.ItemType = ListItemType.Footer)) Then
            If Session("Submittal")(8) = "0" Then
                CType(e.Item.FindControl("btnDelHistory"), ImageButton).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete Submittal Contacts','Submittal');return false;")
            Else
                CType(e.Item.FindControl("btnDelHistory"), ImageButton).Attributes.Add("onclick", "javascript: check_issystemStatus();")
            End If
        End If

    End Sub


    Protected Sub lnkreceived_Click(sender As Object, e As EventArgs) Handles lnkreceived.Click
        fp_CreateToDo("Submittal")
    End Sub

    ''' <summary>
    ''' Deletes only the event_document link whose id is in Cells(1); the document itself stays. The
    ''' grid is then rebound.
    ''' </summary>
    Private Sub gridDocs_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridDocs.DeleteCommand
        Try

            Dim wed_id As Guid = Guid.Parse(e.Item.Cells(1).Text)
            Dim oevt_doc As New event_document

            oevt_doc.Delete_event_document(wed_id)
            fp_fillAssignedDocuments()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the delete and edit scripts for each document row. Position 7 = "0" turns delete into a
    ''' security message. Rows whose type cell reads "EMAIL" (any case) open the email info page;
    ''' all others open the document info page with the path URL-encoded.
    ''' </summary>
    Private Sub gridDocs_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridDocs.ItemDataBound
        If Not ((e.Item.ItemType = ListItemType.Footer) Or (e.Item.ItemType = ListItemType.Header)) Then
            Dim strId As String = e.Item.Cells(0).Text
            Dim wstrDocPath As String = e.Item.Cells(2).Text

            If Session("Submittal")(7) = 0 Then
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", _
                    "javascript: ShowSecurityMessage('Delete Submittal Docs','Submittal');return false;")
            Else
                CType(e.Item.FindControl("cmd_deleteDoc"), Image).Attributes.Add("onclick", _
                    "javascript: return confirm('Are you sure you want to delete this document?');")
            End If

            If e.Item.Cells(7).Text.ToUpper = "EMAIL" Then
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", _
                    "window.location='../DocumentManagement/EmailInfo.aspx?Id=" & strId & "&Page=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("LogPage")) & "&cancel=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("cancel")) & "','EmailInfo','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=550,width=820,left=80,top=109.5';")
            Else
                CType(e.Item.FindControl("lnkEditDoc"), Image).Attributes.Add("onclick", _
                "window.location='../Project/ProjectDocumentInfoView.aspx?docId=" & strId & "&Page=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("LogPage")) & "&cancel=" & System.Web.HttpUtility.JavaScriptStringEncode(Request.QueryString("cancel")) & "&docPath=" & System.Web.HttpUtility.UrlEncode(wstrDocPath) & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50';")
            End If



        End If


    End Sub

    ''' <summary>
    ''' Turns the value into text, with Nothing giving "", and doubles every single quote so the
    ''' text can sit inside a quoted SQL literal, e.g. a'b becomes a''b.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

End Class
