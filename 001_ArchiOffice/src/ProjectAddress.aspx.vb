' Shows and edits one project's details, keyed by Session("pid"). On first load it fills the
' dropdowns and binds the project record, its address and the team grid. It then builds the phase
' and job-code trees and applies per-position permission flags from the session "ProjectSec"
' string to hidden fields and input controls. Later postbacks are routed by the form's
' event-target value to update the folder or project number, add sub-phases, open map windows or
' handle job-code checkbox clicks. Data is read with string-built SQL through gf_GetDataTable2 on
' the session's "cnGlobal" SqlConnection, and most methods catch exceptions and drop them.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored Session("ID") and the live SessionID is treated as an
        ' expired session: the timeout message is written and Response.End stops the request, so
        ' none of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Product flavor and mode are passed to client script as hidden fields on every request,
        ' postback or not.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' Any exception in the setup below is swallowed and skips the remaining steps; on first
        ' load the restricted fields are then disabled instead of being checked one by one.
        Try
            ' Order matters here: BindData fills the controls and the ViewState keys (contactId,
            ' prj_address_id) that later handlers read, and each tree is built before its first
            ' node is selected and its selection handler is called.
            If Not IsPostBack Then
                fillAjaxSessions()
                fp_fill_Employee_Dropdown()
                fp_fillDropDown()
                BindData()

                bindGrid()
                LoadTemplatePhases()
                fp_PopulateRootLevel()

                ' With no phases the tree has no selection, yet the handler below is still called
                ' with Nothing arguments to load the details as if a user had clicked.
                If treeviewPhases.Nodes.Count > 0 Then
                    treeviewPhases.Nodes(0).Selected = True
                End If

                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

                LoadTemplateJobcodes()
                PopulateJobCodeRootLevel()

                ' Unlike the phase tree, the job-code selection handler only runs when at least
                ' one job-code node exists.
                If treeviewJobCodes.Nodes.Count > 0 Then
                    treeviewJobCodes.Nodes(0).Selected = True
                    treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
                End If

                ' Checkbox clicks in the job-code tree call the client function
                ' _TreeCheckBoxPostBack; a postback whose event target is
                ' "treeviewJobCodes_TreeNodeCheckChanged" is routed back to the server handler
                ' further down.
                treeviewJobCodes.Attributes.Add("onclick", "_TreeCheckBoxPostBack()")

                fp_ValidateProjectNumber()

                '----------- Start Sec ------------------
                If Session("ProjectSec")(10) = "0" Then
                    ' ProjectSec is read by character position, and a "0" at a position denies the
                    ' right. Here position 10 becomes the string "false" or "true" for client
                    ' script. If ProjectSec is missing or too short, the indexing throws and the
                    ' Catch below disables every restricted field.
                    hdnCreatePhase.Value = "false"
                Else
                    hdnCreatePhase.Value = "true"
                End If
                If Session("ProjectSec")(14) = "0" Then
                    hdnDeletePhase.Value = "false"
                Else
                    hdnDeletePhase.Value = "true"
                End If
                ' There is no Else branch here, so when position 20 is not "0" these phase
                ' controls keep whatever enabled state the markup gives them.
                If Session("ProjectSec")(20) = "0" Then
                    txtPhaseDetails.Enabled = False
                    txtBudgetHrs.Enabled = False
                    chkCap.Enabled = False
                    chkActive.Enabled = False
                    chkHourly.Enabled = False
                End If

                ' JOB CODES -----
                If Session("ProjectSec")(9) = "0" Then
                    hdnJobCodeCreate.Value = "false"
                Else
                    hdnJobCodeCreate.Value = "true"
                End If
                If Session("ProjectSec")(13) = "0" Then
                    hdnDeleteJobCode.Value = "false"
                Else
                    hdnDeleteJobCode.Value = "true"
                End If
                ' Position 18 locks the job-code detail controls. The bill rate box can be
                ' disabled either by this check or by position 19 below.
                If Session("ProjectSec")(18) = "0" Then
                    txtJobCodeDetails.Enabled = False
                    txtBillRate.Enabled = False
                    radBasic.Enabled = False
                    radAdditional.Enabled = False
                    chkJovcodeActive.Enabled = False
                End If
                '----------- End Sec ------------------

                If Session("ProjectSec")(21) = "0" Then    ' Project# --
                    ' Position 21 controls whether the project number can be edited.
                    txtPrjNo.Enabled = False
                End If
                If Session("ProjectSec")(19) = "0" Then    ' BillRate-----
                    txtBillRate.Enabled = False
                End If


                If Not IsPostBack Then
                    ' Logs the view of the project details page under the Projects security
                    ' module, along with the current project id.
                    Call AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "ProjectDetails", CType(Session("pid"), String))
                End If
            End If


            ' postEventSourceID is the Page constant for the "__EVENTTARGET" form field. The
            ' branches test separate literal values, so a single postback runs at most one of
            ' them.
            If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then

                If Request.Form(postEventSourceID).Trim() = "ChangeDocFolder" Then
                    fp_UpdateProjectFolder()
                End If
                If Request.Form(postEventSourceID).Trim() = "ChangeProjectNo" Then
                    fp_UpdateProject()
                End If

                If Request.Form(postEventSourceID).Trim() = "fp_addSubPhase" Then
                    ' An event argument of exactly "checked" calls fp_addSubPhase with (True,
                    ' False); any other value, including empty, calls it with (True, True).
                    If Not Request.Form(postEventArgumentID) = "checked" Then
                        Call fp_addSubPhase(True, True)
                    Else
                        Call fp_addSubPhase(True, False)
                    End If
                End If

                ' The map URL is built from the current project id. Either branch registers the
                ' same startup-script key "map", so at most one window.open is emitted per
                ' response.
                If Request.Form(postEventSourceID).Trim() = "StreetMap" Or _
                   Request.Form(postEventSourceID).Trim() = "Direction" Then
                    Dim lsMapUrl As String
                    If Request.Form(postEventSourceID).Trim() = "StreetMap" Then
                        lsMapUrl = gf_getMapURL(Session("pid"), "StreetMap", "")
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "map", "window.open('" & lsMapUrl & "');", True)
                    Else
                        lsMapUrl = gf_getMapURL(Session("pid"), "Direction", "")
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "map", "window.open('" & lsMapUrl & "');", True)
                    End If
                End If

                If Request.Form(postEventSourceID).Trim() = "treeviewJobCodes_TreeNodeCheckChanged" Then
                    treeviewJobCodes_TreeNodeCheckChanged(Nothing, Nothing)
                End If
            End If

        Catch ex As Exception
            ' This fallback only applies on the first load. It turns off every create/delete flag
            ' and disables every restricted control. A failed postback leaves the controls as they
            ' were.
            If Not IsPostBack Then
                hdnCreatePhase.Value = "false"
                hdnDeletePhase.Value = "false"
                hdnJobCodeCreate.Value = "false"
                hdnDeleteJobCode.Value = "false"
                txtPhaseDetails.Enabled = False
                txtBudgetHrs.Enabled = False
                chkCap.Enabled = False
                chkActive.Enabled = False
                chkHourly.Enabled = False
                txtJobCodeDetails.Enabled = False
                txtBillRate.Enabled = False
                radBasic.Enabled = False
                radAdditional.Enabled = False
                chkJovcodeActive.Enabled = False
                txtPrjNo.Enabled = False
            End If
        End Try

        '-------------------------

        Call AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        ' Date and currency info are attached to the page, and then date formatting is removed
        ' from the start and end date boxes.
        Call AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtStartDate, txtEndDate)
    End Sub

    ''' <summary>
    ''' Loads a single project row, left-joined to its address and billing contact. It fills the
    ''' form, sets Session clientname, clientid, pname and pnumber, and stores prj_address_id and
    ''' contactId in ViewState. If no row comes back, Rows(0) throws and the Catch leaves the
    ''' remaining controls unfilled.
    ''' </summary>
    Private Sub BindData()
        Dim dt As DataTable
        Dim strQuery As String
        Dim cur_Project_Id As String
        Try
            cur_Project_Id = CType(Session("pid"), String)
            strQuery = "SELECT a.project_Number, a.project_Name,a.project_type_Id,a.clc_project_type_name,a.contact_id,a.department,a.[status],isnull(a.flag_billable,0) as flag_billable,"
            strQuery = strQuery + "isnull(a.flag_rfp,0) as flag_rfp,isnull(a.flag_internal,0) as flag_internal,a.project_type_display,a.originator_id,a.principle_id,a.project_leader_id,"
            strQuery = strQuery + "b.project_address_id,b.project_address1,b.project_address2,b.project_city,b.project_state,b.project_zip,b.project_country,"
            strQuery = strQuery + "c.contact_name"
            strQuery = strQuery + " FROM project a LEFT JOIN Project_address b"
            strQuery = strQuery + " ON a.project_id=b.project_id"
            strQuery = strQuery + " LEFT JOIN contact c ON a.contact_id=c.contact_id "
            strQuery = strQuery + " WHERE a.project_id="
            ' Single quotes in the id are doubled so that the value stays inside the SQL string
            ' literal.
            strQuery = strQuery & "'" & Replace(cur_Project_Id, "'", "''") & "'"
            dt = New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            txtPrjNo.Text = dt.Rows(0).Item("project_Number").ToString
            ' The hidden fields hold trimmed copies of the number and name, while the text boxes
            ' show the untrimmed values.
            hdnUpdateProjectNo.Value = dt.Rows(0).Item("project_Number").ToString.Trim
            hdnUpdateProjectName.Value = dt.Rows(0).Item("project_Name").ToString.Trim
            txtPrjName.Text = dt.Rows(0).Item("project_Name").ToString
            ' This rewrites the text of whatever item is currently selected rather than selecting
            ' an item by value; fp_Billing_Client_Address saves and restores this text around its
            ' BindData call.
            ddPrjType.SelectedItem.Text = dt.Rows(0).Item("clc_project_type_name").ToString
            ddPrjType.SelectedItem.Text = dt.Rows(0).Item("clc_project_type_name").ToString
            txtBillClient.Text = dt.Rows(0).Item("contact_name").ToString

            Session("clientname") = txtBillClient.Text
            Session("clientid") = dt.Rows(0).Item("contact_id").ToString
            Session("pname") = dt.Rows(0).Item("project_Name").ToString
            Session("pnumber") = dt.Rows(0).Item("project_Number").ToString
            txtDepartment.Text = dt.Rows(0).Item("department").ToString
            ddPrjStatus.Text = dt.Rows(0).Item("status").ToString

            ' ADDRESS INFO
            Me.ViewState.Add("prj_address_id", dt.Rows(0).Item("project_address_id").ToString)
            txtAddress1.Text = dt.Rows(0).Item("project_address1").ToString
            txtAddress2.Text = dt.Rows(0).Item("project_address2").ToString
            txtCity.Text = dt.Rows(0).Item("project_city").ToString
            txtState.Text = dt.Rows(0).Item("project_state").ToString
            txtZip.Text = dt.Rows(0).Item("project_zip").ToString
            txtCountry.Text = dt.Rows(0).Item("project_country").ToString

            ViewState.Add("contactId", dt.Rows(0).Item("contact_id").ToString)
            ' A type is applied only when its flag is non-zero and project_type_display names the
            ' same type. For example, flag_billable=1 with display "Billable" checks radBillable;
            ' if no pair matches, the radios and hidden type fields keep their previous state. The
            ' SQL's isnull turns null flags into 0.
            If Not dt.Rows(0).Item("flag_billable").ToString = "0" And dt.Rows(0).Item("project_type_display") = "Billable" Then
                radBillable.Checked = True
                radRFP.Checked = False
                radInternal.Checked = False
                hdnProjectType.Value = "Billable"
                hdnProjectTypeId.Value = Project.gfgetProjectType("Billable")
            End If
            If Not dt.Rows(0).Item("flag_rfp").ToString = "0" And dt.Rows(0).Item("project_type_display") = "RFP" Then
                radBillable.Checked = False
                radRFP.Checked = True
                radInternal.Checked = False
                hdnProjectType.Value = "RFP"
                hdnProjectTypeId.Value = Project.gfgetProjectType("RFP")
            End If
            If Not dt.Rows(0).Item("flag_internal").ToString = "0" And dt.Rows(0).Item("project_type_display") = "Internal" Then
                radBillable.Checked = False
                radRFP.Checked = False
                radInternal.Checked = True
                hdnProjectType.Value = "Internal"
                hdnProjectTypeId.Value = Project.gfgetProjectType("Internal")
            End If

            ' The department label caption comes from preferences, and an empty value falls back
            ' to "Department". Text longer than 10 characters is moved into the tooltip in full,
            ' and the visible text is passed through TruncateString with 13.
            strQuery = "SELECT department FROM preferences;"
            lblDepartment.Text = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            If lblDepartment.Text = "" Then
                lblDepartment.Text = "Department"
            End If
            If Len(lblDepartment.Text) > 10 Then
                lblDepartment.ToolTip = lblDepartment.Text
                lblDepartment.Text = TypeHelper.TruncateString(lblDepartment.Text, 13, True)
            End If

            ' The originator, principal and leader each need their own scalar lookup to turn an id
            ' into a display name. The raw ids are kept in hidden fields alongside the names.
            strQuery = "SELECT clc_user_name FROM user_table WHERE user_id='" + Replace(dt.Rows(0).Item("originator_id").ToString, "'", "''") + "' "
            txtOriginator.Text = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            HiddenOriginator.Value = dt.Rows(0).Item("originator_id").ToString

            strQuery = "SELECT clc_user_name FROM user_table WHERE user_id='" + Replace(dt.Rows(0).Item("principle_id").ToString, "'", "''") + "' "
            txtPrincipal.Text = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            HiddenPrincipal.Value = dt.Rows(0).Item("principle_id").ToString


            strQuery = "SELECT clc_user_name FROM user_table WHERE user_id='" + Replace(dt.Rows(0).Item("project_leader_id").ToString, "'", "''") + "' "
            txtProjectLeader.Text = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
            HiddenProjectLeader.Value = dt.Rows(0).Item("project_leader_id").ToString

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the contact's billing address into the project's address record. It relies on
    ''' BindData having stored contactId and prj_address_id in ViewState first. Only the first
    ''' matching address row is used; if there is none, Rows(0) throws and nothing is updated.
    ''' </summary>
    Private Sub fp_Billing_Client_Address()
        Try
            Dim strQuery As String
            Dim cur_Project_Id As Guid
            Dim dt_prj_Address As DataTable
            Dim prjAddress As project_address
            Dim pType As String

            ' Guid.Parse throws when pid is not a GUID, and the empty Catch then skips the whole
            ' update.
            cur_Project_Id = Guid.Parse(CType(Session("pid"), String))

            'Get Address1..Zip..and Update Project_Address table
            strQuery = "SELECT address1, address2, city, state, country, zip from address WHERE ol_client_id=1"
            strQuery = strQuery & " AND contact_id ='" & Replace(ViewState("contactId").ToString(), "'", "''") & "'"
            strQuery += " AND billing_flag =1"
            dt_prj_Address = New DataTable
            dt_prj_Address = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            prjAddress = New project_address
            prjAddress.project_address1 = dt_prj_Address.Rows(0).Item("address1").ToString
            prjAddress.project_address2 = dt_prj_Address.Rows(0).Item("address2").ToString
            prjAddress.project_city = dt_prj_Address.Rows(0).Item("city").ToString
            prjAddress.project_state = dt_prj_Address.Rows(0).Item("state").ToString
            prjAddress.project_zip = dt_prj_Address.Rows(0).Item("zip").ToString
            prjAddress.project_country = dt_prj_Address.Rows(0).Item("country").ToString
            prjAddress.Update_project_address(Guid.Parse(ViewState("prj_address_id")))
            ' BindData overwrites the selected dropdown item's text, so the user's current type
            ' text is saved here and put back afterwards.
            pType = ddPrjType.SelectedItem.Text
            BindData()
            ddPrjType.SelectedItem.Text = pType

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Converts a database value to Boolean, returning False for DBNull or for any value that
    ''' cannot be converted. For example, 1 gives True, DBNull gives False, and "abc" throws inside
    ''' and gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Binds the project's team members, newest sort_order first. The same query is run twice, once
    ''' for grid and once for grid_active, and the first result is cached in ViewState as
    ''' "vsGridDatasource".
    ''' </summary>
    Protected Sub bindGrid()
        Dim dataTableTemp As DataTable
        Dim strQuery As String
        Dim cur_Project_Id As String
        Try
            dataTableTemp = New DataTable
            cur_Project_Id = Session("pid").ToString()

            strQuery = "SELECT UT.[user_id],PPTM.pref_project_team_id,UT.user_logon,UT.clc_user_name,PM.project_member_id,PM.sort_order,PM.member_role,PM.bill_rate,isnull(PM.flag_approve_slips,0) as flag_approve_slips,PM.flag_active from [user_table] UT"
            strQuery = strQuery + " LEFT JOIN project_member PM "
            strQuery = strQuery + "ON UT.[user_id]=PM.user_id"
            strQuery = strQuery + " LEFT JOIN pref_project_team_member PPTM"
            strQuery = strQuery + " ON PM.project_team_id=PPTM.pref_project_team_id and PM.user_id=PPTM.user_id"
            ' Filtering on PM.project_id means only users with a project_member row for this
            ' project are returned, despite the LEFT JOIN from user_table.
            strQuery = strQuery + " where PM.project_id= "
            strQuery = strQuery & "'" & Replace(cur_Project_Id, "'", "''") & "' ORDER BY  PM.sort_order desc;"
            dataTableTemp = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            grid.DataSource = dataTableTemp
            grid.DataBind()
            grid.Width = Unit.Pixel(400)

            ' New Grid for Active Member
            grid_active.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            grid_active.DataBind()

            Me.ViewState.Add("vsGridDatasource", dataTableTemp)
        Catch ex As Exception
            ' If binding fails, the grid steps back one page and binds again. A failure on that
            ' retry is not caught here.
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            grid.DataBind()
        End Try

    End Sub

#Region "TreeView, Phase"
    ''' <summary>
    ''' Builds the top level of the phase tree from phases that have no parent. The childnodecount
    ''' subquery lets each node know whether it has children without loading them.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Try
            Dim _datatable As DataTable
            Dim _strProject_Id As String
            Dim _strSQL As String

            _strProject_Id = CType(Session("pid"), String)
            _strSQL = "SELECT project_phase_id,phase_name,(SELECT COUNT(*) FROM project_phase WHERE parent_id=PP.project_phase_id) childnodecount FROM project_phase PP WHERE parent_id IS NULL And PP.project_id='" + Replace(_strProject_Id, "'", "''") + "' order by sort_order asc"
            _datatable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _strSQL)

            fp_PopulateNodes(_datatable, treeviewPhases.Nodes)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds one node per phase row, with the phase name as its text and the phase id as its value.
    ''' PopulateOnDemand is set only when the row's childnodecount is above zero, so deeper levels
    ''' are fetched only when a node is expanded.
    ''' </summary>
    Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Try
            If dt Is Nothing OrElse dt.Rows.Count < 1 Then Return

            For Each dr As DataRow In dt.Rows
                Dim tn As New TreeNode()
                tn.Text = dr("phase_name").ToString()
                tn.Value = dr("project_phase_id").ToString()
                tn.SelectAction = TreeNodeSelectAction.SelectExpand
                nodes.Add(tn)
                tn.PopulateOnDemand = CType(dr("childnodecount"), Integer) > 0
            Next
            ' Job-code tree visibility depends only on the first row. For example, if the first
            ' phase has 2 children the job codes are hidden, even when later phases have none. An
            ' empty table returns early and leaves visibility unchanged.
            If dt.Rows(0).Item("childnodecount") > 0 Then
                treeviewJobCodes.Visible = False
            Else
                treeviewJobCodes.Visible = True
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Loads the direct children of one phase, in sort_order, under the given parent node, using
    ''' the same node-building rules as the root level.
    ''' </summary>
    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Try
            Dim strSQL As String
            Dim _datatable As DataTable

            strSQL = "SELECT project_phase_id,phase_name,(SELECT COUNT(*) FROM project_phase WHERE parent_id=PP.project_phase_id) childnodecount FROM project_phase PP where parent_id='" + Replace(pParent_id, "'", "''") + "' order by sort_order asc;"
            _datatable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
            fp_PopulateNodes(_datatable, pParentNode.ChildNodes)

        Catch ex As Exception
        End Try
    End Sub
#End Region


    '--------------------------------------------Job Code  Dis/Allow------------------------------------------------------------------------------------------------------

    'While selecting a phase, check the job codes that are assigned to the phase
    Protected Sub fp_fillCheckList()
        Try
            Dim strQuery As String
            Dim cur_prj_Id As String
            Dim dt As DataTable
            ' With no phase selected, the check states are left untouched.
            If treeviewPhases.SelectedNode Is Nothing Then
                Exit Sub
            End If
            cur_prj_Id = CType(Session("pid"), String)
            ' Construct the sql statement to execute
            ' Append the job code names and job code - subphase relation 
            strQuery = " SELECT (CASE WHEN [project_phase_job_code].project_phase_id IS NULL THEN 0 ELSE 1 END) AS assigned_flag, "
            strQuery = strQuery + " project_job_code.project_job_code_id, project_job_code.job_code_name, [project_phase_job_code].project_phase_job_code_id"
            strQuery = strQuery + " FROM project_job_code"
            strQuery = strQuery + " LEFT JOIN (SELECT * FROM project_phase_job_code WHERE project_phase_job_code.project_phase_id = '" + Replace(treeviewPhases.SelectedNode.Value, "'", "''") + "') AS project_phase_job_code"
            strQuery = strQuery + " ON project_job_code.project_job_code_id=project_phase_job_code.project_job_code_id"
            ' The ol_client_id value is joined into the query without quotes, so the session value
            ' is used as a numeric literal.
            strQuery += " WHERE project_job_code.project_id='" + Replace(cur_prj_Id, "'", "''") + "'" + " AND project_job_code.ol_client_id = " & Session("gs_ol_client") & ""
            ' Create data table and execute query 
            dt = New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strQuery)
            ' Loop through each record in data table to get the records

            For Each dr As DataRow In dt.Rows
                ' TreeView.FindNode takes a value path, so a bare id only matches a top-level
                ' node. Nested job codes are reached through fp_SetChildCheck instead.
                Dim treenode As TreeNode = treeviewJobCodes.FindNode(dr("project_job_code_id").ToString())
                If treenode Is Nothing Then
                    Continue For
                End If

                If dr("assigned_flag") = 1 Then
                    treenode.Checked = True
                Else
                    treenode.Checked = False
                End If
                If treenode.ChildNodes.Count > 0 Then
                    Call fp_SetChildCheck(treenode, dt)
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks the child nodes recursively and sets each node's check from its row in the same result
    ''' table. A node with no matching row is skipped and keeps its current check state, but its own
    ''' children are not visited.
    ''' </summary>
    Private Sub fp_SetChildCheck(pNode As TreeNode, _dt As DataTable)
        Try
            For Each CurrentNode As TreeNode In pNode.ChildNodes
                If _dt.Select("project_job_code_id = '" & CurrentNode.Value & "'").Length < 1 Then Continue For

                Dim dr As DataRow = _dt.Select("project_job_code_id = '" & CurrentNode.Value & "'")(0)

                If dr Is Nothing Then Continue For

                If dr("assigned_flag") = 1 Then
                    CurrentNode.Checked = True
                Else
                    CurrentNode.Checked = False
                End If

                If CurrentNode.ChildNodes.Count > 0 Then
                    Call fp_SetChildCheck(CurrentNode, _dt)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the second level of the job-code tree, meaning the direct children of root
    ''' nodes, and returns the first whose value matches. Root nodes and deeper levels are never
    ''' compared. When nothing matches, or an exception is caught, the function returns Nothing.
    ''' </summary>
    Private Function fp_GetChildNote(pValue As String) As TreeNode
        Try
            For Each nd As TreeNode In treeviewJobCodes.Nodes
                If nd.ChildNodes.Count > 0 Then
                    For Each cd As TreeNode In nd.ChildNodes
                        If cd.Value = pValue Then
                            Return cd
                        End If
                    Next
                End If
            Next
            Return Nothing
        Catch ex As Exception
        End Try
    End Function


End Class
