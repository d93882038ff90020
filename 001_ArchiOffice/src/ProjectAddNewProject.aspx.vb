' Creates a new project from a popup, either from scratch for a chosen client or by copying a
' template project. On first load it binds a client grid and a template grid. Choosing a client or
' a template proposes a number from the firm's preferences row, and ViewState keeps that number
' with the next one to store back. btnContClient_Click validates, inserts the project through the
' page-level obj, and runs helpers that copy preference defaults into rows keyed by the new
' project id. It then stores the new project in Session and closes the popup, sending its opener
' to the project detail view.
Option Strict Off

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.HtmlControls

''' <summary>
''' Session holds the SQL connection ("cnGlobal"), the user id, the ol_client value and the contact
''' id used by the queries and inserts here. ViewState carries the proposed numbers, the preference
''' id, the chosen template id and the cached client table between postbacks.
''' </summary>
Public Class ProjectAddNewProject
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The project being created. Add_New_Project fills it and inserts it. The click handler then
    ''' passes its project_id and contact_id to the Add_ helpers, and the document helpers read its
    ''' number and name. A new page instance is built for each request, so it only holds data during
    ''' the click that creates the project.
    ''' </summary>
    Private obj As New Project
    ''' <summary>
    ''' Rows of pref_document_template loaded by Add_Project_Documents. fp_getPrefencesTemplateDocs
    ''' searches it while CopyDirectory walks the folder tree, so it must be filled before
    ''' CopyDirectory runs.
    ''' </summary>
    Dim _dtPrefDocs As New DataTable
#Region "Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' A session whose stored ID differs from the current SessionID is treated as expired.
            ' The timeout message is written and Response.End stops the request, so none of the
            ' binding below runs.
            If Session("ID") <> Session.SessionID Then
                MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            ' Grids are bound only on the first request; postbacks rely on view state. The edit
            ' flag starts as False.
            If Not Page.IsPostBack Then
                fill_client_data()
                ViewState("bedit") = False
                fill_project_template()
            End If


            ' The project name and number inputs stay hidden until a contact id is known. That
            ' happens when the page is opened for a contact or when a client row is selected.
            If Hidden_Contact_Id.Value = "" Then
                txtprjName.Visible = False
                txtprjNo.Visible = False
                spanprjname.Visible = False
                spanprjno.Visible = False
            Else
                txtprjName.Visible = True
                txtprjNo.Visible = True
                spanprjname.Visible = True
                spanprjno.Visible = True

            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Called after btnContProject_Click has proposed a number. A checked project type radio clears
    ''' the template choice first, so a type choice overrides an earlier template selection, and the
    ''' else branch resets the client grid and the name field.
    ''' </summary>
    Private Sub fp_SetPanels()
        Try
            If radBillable.Checked = True Or radInternal.Checked = True Or radRFP.Checked = True Then
                ViewState("Template_Project_Id") = Nothing
            End If

            If Not ViewState("Template_Project_Id") Is Nothing Then
                txtprjName.Visible = True
                txtprjNo.Visible = True
                spanprjname.Visible = True
                spanprjno.Visible = True
                divTemplateMsg.Style.Add("display", "block")
                If radBillable.Checked = True Or radInternal.Checked = True Or radRFP.Checked = True Then
                    grid.Visible = True
                    ViewState("Template_Project_Id") = Nothing
                    grid.SelectedIndex = -1
                    gridTemplates.SelectedIndex = -1
                End If
            Else
                If radBillable.Checked = True Or radInternal.Checked = True Or radRFP.Checked = True Then
                    grid.Visible = True
                    divTemplateMsg.Style.Add("display", "none")
                    ' When the page is opened from a contact, the grid holds only that contact, so
                    ' row 0 is preselected; otherwise no row is selected.
                    If Not Request.QueryString("p_name") Is Nothing AndAlso Request.QueryString("p_name") = "Contact" Then
                        grid.SelectedIndex = 0
                    Else
                        grid.SelectedIndex = -1
                    End If
                    gridTemplates.SelectedIndex = -1
                    txtprjName.Enabled = True
                    txtprjName.Text = ""
                    ' Internal projects get no proposed number, because callers skip
                    ' generate_project_number for them. Any number in the box is cleared and the
                    ' user types one.
                    If radInternal.Checked = True Then
                        txtprjNo.Text = ""
                    End If

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Binds the client grid. With p_name=Project it lists contacts having an address with
    ''' billing_flag 1 and leaves the contact id empty until a row is chosen. With any other p_name
    ''' it lists only Session("ContactId"), stores that id at once and proposes a number right away.
    ''' </summary>
    Private Sub fill_client_data()
        Try
            Dim qry As String
            ' DISTINCT is needed because the join to address returns one row per billing address,
            ' and a contact can have several.
            If Request.QueryString("p_name") = "Project" Then
                qry = "SELECT  DISTINCT C.contact_id, C.contact_name  AS contact_name, C.company_name  AS company_name" _
                                & " FROM contact C" _
                                & " INNER JOIN address A ON C.contact_id=a.contact_id" _
                                & " WHERE  contact_name <> '' AND A.billing_flag = 1 ORDER BY contact_name;"
                Hidden_Contact_Id.Value = ""
            Else
                qry = "select contact_id,contact_name,company_name from contact where  contact_name <> ''AND contact_id = '" & Session("ContactId") & "' order by contact_name;"
                Hidden_Contact_Id.Value = Session("ContactId")
                generate_project_number()
            End If


            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
            ' Paging is turned off when the query returned no rows, so an empty grid shows no
            ' pager.
            If IsNothing(dt) Or dt.Rows.Count = 0 Then
                grid.AllowPaging = False
            Else
                grid.AllowPaging = True
            End If

            grid.DataSource = dt
            grid.DataBind()
            ' The bound DataTable is kept in ViewState so that fp_fillSearchedData can filter it
            ' without another query.
            ViewState("GridClient_datasource") = grid.DataSource

            ' Row 0 is the only row in the single-contact list, so selecting it makes the contact
            ' the chosen client.
            If Request.QueryString("p_name") = "Contact" Then
                grid.SelectedIndex = 0
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lists projects whose status is Template. Cell 0 of each row is the project_id that
    ''' gridTemplates_SelectedIndexChanged reads.
    ''' </summary>
    Private Sub fill_project_template()
        Try
            Dim qry As String = "SELECT project_id,project_name FROM project WHERE status ='Template';"
            gridTemplates.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
            gridTemplates.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Paging re-runs fill_client_data, so the grid is rebound from the database. For a p_name
    ''' other than Project this also proposes the number again.
    ''' </summary>
    Private Sub grid_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grid.PageIndexChanged
        Try
            grid.CurrentPageIndex = e.NewPageIndex
            fill_client_data()
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub grid_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grid.SelectedIndexChanged
        Try
            ' Cell 0 of the client grid carries contact_id, which Add_New_Project later parses as
            ' a GUID.
            Hidden_Contact_Id.Value = grid.SelectedItem.Cells(0).Text
            txtprjName.Visible = True
            txtprjNo.Visible = True
            spanprjname.Visible = True
            spanprjno.Visible = True
            ' Internal projects skip numbering. For Billable or RFP, or when no type is checked
            ' yet, a number is proposed from preferences.
            If Not radInternal.Checked Then
                generate_project_number()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates the project. The steps run in order: advance the preferences counter, take the
    ''' template path or the new-project path, add child records, set Session values, then close the
    ''' popup. Each Add_ helper catches its own exceptions, so a helper that fails does not stop the
    ''' ones after it. An exception from Add_New_Project, which has no handler of its own, ends the
    ''' whole click.
    ''' </summary>
    Protected Sub btnContClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContClient.Click
        Try
            If txtprjName.Text.Trim = "" Then
                If Not radInternal.Checked Then
                    generate_project_number()
                End If
            End If
            ' This preferences object carries only the counter field being advanced and is written
            ' with the row id saved in vs_prefid.
            Dim OBj_pref As New preferences

            ' If the user kept the proposed number, the preferences row receives the next number
            ' (vs_projectNo) so the following project gets a fresh one. RFP advances rfp_number
            ' and other types advance project_number. For example, showing P-0099 stores P-0100. A
            ' number typed by hand leaves preferences untouched, and an empty name stops before
            ' the update.
            If txtprjNo.Text.Trim = ViewState("vs_prev_projectNo") Then
                If Not radRFP.Checked Then
                    OBj_pref.project_number = ViewState("vs_projectNo")
                End If
                If radRFP.Checked Then
                    OBj_pref.rfp_number = ViewState("vs_projectNo")
                End If
                If txtprjName.Text.Trim = "" Then
                    Alert.Show("Project name cannot be empty!")
                    Exit Sub
                End If
                OBj_pref.Update_preferences(ViewState("vs_prefid"))
                ' Puts the proposed number back in the box after the update, so the project uses
                ' the number that was shown and not the advanced one.
                txtprjNo.Text = ViewState("vs_prev_projectNo")
            End If
            ' Selecting a template disables the name box, so when no template is chosen this check
            ' applies: an enabled but empty name ends the click without a message.
            If ViewState("Template_Project_Id") Is Nothing Then
                If txtprjName.Enabled = True Then
                    If txtprjName.Text.Trim = "" Then
                        Exit Sub
                    End If
                End If
            Else
                ' On the template path the number must be non-empty and unused. The name is not
                ' checked because the box holds a fixed placeholder.
                If txtprjNo.Text.Trim = "" Then
                    Alert.Show("Project number cannot be empty")
                    Exit Sub
                End If
                If check_duplicate_projectno_Project_name(txtprjNo.Text, "") = False Then

                    Exit Sub
                End If
                Dim prjid As String
                ' The copy is created under the entered number. Its new id is then found by
                ' looking up that number, which depends on the duplicate check above having kept
                ' numbers unique.
                Project.gf_DuplicateProject(ViewState("Template_Project_Id"), txtprjNo.Text.Trim, True)
                prjid = mdlData.gf_ExecuteQueryScalar("SELECT project_id from Project WHERE Project_number='" & txtprjNo.Text.Trim().Replace("'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                Session("pid") = prjid
                Session("pnum") = txtprjNo.Text
                Session("pname") = "Edit Project name"
                Session("pagename") = "add_new"
                ' Redirects the parent of the opener to the detail page and closes the popup. The
                ' template path ends here and skips the child-record helpers below.
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "cls", " window.opener.parent.location = '../Project/ProjectDetailView.aspx?page=Project'; window.close();", True)
                Exit Sub
            End If
            ' An enabled name box means no template was chosen. When Add_New_Project finds a
            ' duplicate it clears the name or number box and skips the insert, so the empty check
            ' that follows is how this handler learns that nothing was created.
            If txtprjName.Enabled = True Then
                Add_New_Project()
                If txtprjName.Text = "" Or txtprjNo.Text = "" Then
                    Exit Sub
                End If
                ' hdnProjectProcess is marked InProcess only once the project row has been
                ' inserted.
                hdnProjectProcess.Value = "InProcess"
                ' Phases are added before job codes, and both come before
                ' Add_Project_Phase_Job_Code, because that helper joins this project's
                ' project_phase and project_job_code rows. Internal projects get none of the
                ' three. Invoice defaults run afterwards because they update project_job_code tax
                ' settings.
                Add_Project_Team(obj.project_id)
                If Not radInternal.Checked Then
                    Add_Project_Phase(obj.project_id)
                    Add_Project_Job_Codes(obj.project_id)
                    Add_Project_Phase_Job_Code(obj.project_id)
                End If
                ' The project type id is passed as text because the invoice helper matches
                ' pref_job_codes on it.
                Add_Project_InvoiceDefaults(obj.project_id, obj.project_type_id.ToString, CInt(Session("gs_ol_client")))
                Add_Project_Contacts(obj.project_id, obj.contact_id)
                Add_Project_Address(obj.project_id, obj.contact_id)
                Add_Project_CustomFields(obj.project_id)
                Add_Project_Misc(obj.project_id)

            Else
                duplicate_Template_Project()

            End If


            ' The detail page reads the new project's id, number, name and client from these
            ' Session keys.
            Session("pid") = obj.project_id.ToString
            Session("pnum") = obj.project_number
            Session("pname") = obj.project_name
            Session("clientid") = obj.contact_id.ToString
            Session("clientname") = obj.clc_contact_name
            Session("pagename") = "add_new"
            ' Document folders are built only when Session Mode is not HOST.
            If Session("Mode") <> "HOST" Then
                ' On failure hdnDocErr is "true": the popup stays open and its script says why.
                If Add_Project_Documents(obj.project_id, obj.project_number) = False Then
                    Exit Sub
                End If
            End If


            ' When the page is opened from a contact, the popup's opener is a frame, so its parent
            ' is redirected; otherwise the opener itself is redirected.
            If Request.QueryString("p_name") = "Contact" Then
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "cls", " window.opener.parent.location = '../Project/ProjectDetailView.aspx?page=Project'; window.close();", True)
            Else
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "cls", " window.opener.location = '../Project/ProjectDetailView.aspx?page=Project'; window.close();", True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Proposes a number for the checked type, except Internal, and then lets fp_SetPanels reset
    ''' the grids and inputs.
    ''' </summary>
    Protected Sub btnContProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnContProject.Click
        If Not radInternal.Checked Then
            generate_project_number()
        End If

        fp_SetPanels()
    End Sub

    ''' <summary>
    ''' Reads the preferences row for Session("gs_ol_client"): rfp_number for RFP, project_number
    ''' otherwise. It shows that stored value as the proposed number and computes the next value.
    ''' vs_prev_projectNo keeps the shown value so btnContClient_Click can tell whether the user
    ''' edited it. vs_projectNo keeps the incremented value, and vs_prefid keeps the row id for the
    ''' update.
    ''' </summary>
    Private Sub generate_project_number()
        Try
            Dim qry As String = Nothing
            Dim tempQry As String = ""

            If Not radRFP.Checked Then
                tempQry = "SELECT pref_id,project_number FROM preferences WHERE ol_client_id='" & Session("gs_ol_client") & "';"
            End If

            If radRFP.Checked Then
                tempQry = "SELECT pref_id,rfp_number as project_number FROM preferences WHERE ol_client_id='" & Session("gs_ol_client") & "';"
            End If

            Dim preNum As String = String.Empty

            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), tempQry)
            ' Only the first preferences row is used. An empty result throws, the catch below
            ' absorbs it, and ViewState keeps the values from any earlier call.
            preNum = dt.Rows(0).Item("project_number").ToString
            Dim PrefId As Guid = dt.Rows(0).Item("pref_id")
            ViewState("vs_prefid") = dt.Rows(0).Item("pref_id")
            qry = preNum

            Dim pref_project_number As String = Nothing
            Dim int_index As Int16 = 0
            Dim int_lastIndex As Int16 = 0
            Dim strings_Part As String = Nothing
            Dim numeric_part As String = Nothing
            ' The separator is the first of space, hyphen and dot, in that order, that appears
            ' anywhere in the number. The numeric suffix is whatever follows the last occurrence
            ' of that separator.
            If preNum.Contains(" ") Then
                pref_project_number = " "
            ElseIf preNum.Contains("-") Then
                pref_project_number = "-"
            ElseIf preNum.Contains(".") Then
                pref_project_number = "."
            End If

            ' A number with no separator that is all digits is incremented as an integer, so
            ' leading zeros are dropped: 0041 becomes 42.
            If pref_project_number = "" And IsNumeric(preNum) Then
                Dim tmp As Integer = CInt(preNum)
                tmp = tmp + 1
                preNum = CStr(tmp)
            Else
                ' Example P-0099: the last hyphen is at index 1, the prefix is P-, the suffix is
                ' 0099 and num is 100. Str(100) is " 100" with a leading sign space, so its length
                ' is 4. The loop runs from 0 to 0, adds one zero and gives P-0100. With suffix
                ' 0005 the loop runs 0 to 2 and gives P-0006. With suffix 099 it does not run and
                ' gives P-100.
                int_lastIndex = preNum.LastIndexOf(pref_project_number)
                strings_Part = Left(preNum, int_lastIndex + 1)
                numeric_part = Right(preNum, preNum.Length - 1 - int_lastIndex)
                Dim num As Integer = numeric_part + 1
                Dim count As Integer
                Dim msg As String = strings_Part
                count = numeric_part.Length
                For i As Integer = 0 To count - Str(num).Length
                    msg &= "0"
                Next
                preNum = msg & Convert.ToString(num)
            End If


            ' The box and vs_prev_projectNo receive the stored value, not the incremented one. The
            ' incremented value reaches preferences only when the project is created.
            ViewState("vs_projectNo") = preNum
            txtprjNo.Text = qry
            ViewState("vs_prev_projectNo") = qry


        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Handler Methods"
    ''' <summary>
    ''' Fills obj from the form and inserts it. Hidden_Contact_Id and Session("gs_user_id") must
    ''' both parse as GUIDs. This method has no Try, so a parse failure propagates to
    ''' btnContClient_Click's catch and nothing is inserted.
    ''' </summary>
    Private Sub Add_New_Project()
        obj.project_id = System.Guid.NewGuid()
        obj.project_number = txtprjNo.Text.Trim
        obj.project_name = txtprjName.Text.Trim
        obj.contact_id = System.Guid.Parse(Hidden_Contact_Id.Value)
        obj.status = "Active"
        obj.created_by_id = System.Guid.Parse(Session("gs_user_id"))
        obj.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
        obj.originator_id = System.Guid.Parse(Session("gs_user_id"))
        ' The radio checks below set flag_billable again. With a type checked, exactly one of
        ' flag_billable, flag_rfp and flag_internal ends up 1; with none checked all three are 0.
        obj.flag_billable = 1
        obj.ol_client_id = 1
        If radBillable.Checked = True Then
            obj.project_type_display = "Billable"
            obj.clc_category = "Billable"
        ElseIf radRFP.Checked = True Then
            obj.project_type_display = "RFP"
            obj.clc_category = "RFP"
        ElseIf radInternal.Checked = True Then
            obj.project_type_display = "Internal"
            obj.clc_category = "Internal"
        End If
        ' With no type checked, clc_category is stored as an empty string and project_type_id is
        ' not assigned here.
        If obj.clc_category Is Nothing Then obj.clc_category = ""
        Dim qry As String
        Dim str_ProjectType As String = ""
        qry = ""

        If radBillable.Checked = True Then
            obj.flag_billable = 1
            str_ProjectType = "Billable"
            ' Each type radio maps to a fixed project type id. Add_Project_Phase and
            ' Add_Project_Job_Codes select preference rows by the same ids.
            obj.project_type_id = System.Guid.Parse("00000001-0000-0000-0000-000000000000")
        Else
            obj.flag_billable = 0
        End If

        If radRFP.Checked = True Then
            obj.flag_rfp = 1
            str_ProjectType = "RFP"
            obj.project_type_id = System.Guid.Parse("00000002-0000-0000-0000-000000000000")
        Else
            obj.flag_rfp = 0
        End If

        If radInternal.Checked = True Then
            obj.flag_internal = 1
            str_ProjectType = "Internal"
            obj.project_type_id = System.Guid.Parse("00000003-0000-0000-0000-000000000000")
        Else
            obj.flag_internal = 0
        End If

        qry = ""
        qry = "SELECT  contact_name FROM contact where contact_id='" & obj.contact_id.ToString & "'"
        obj.clc_contact_name = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        qry = ""
        qry = "SELECT project_folder_prefix FROM preferences  WHERE ol_client_id =1;"
        ' The folder name is the project_folder_prefix preference followed by the project number;
        ' a prefix P and number 1042 give P1042.
        obj.folder = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & obj.project_number


        qry = ""
        ' The full name joins number and name with a colon, for example 1042:Main Street.
        obj.clc_project_name_full = txtprjNo.Text.Trim & ":" & txtprjName.Text.Trim

        qry = "SELECT slips_require_approval FROM invoice_defaults;"
        qry = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' An empty or 0 slips_require_approval gives 0; any other value gives 1.
        If qry = "" Or qry = "0" Then
            obj.flag_slip_approval = 0
        Else
            obj.flag_slip_approval = 1
        End If

        qry = "SELECT flag_use_tasks_for_time from preferences"
        qry = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' flag_use_tasks_for_time is set only when the preference has a value; otherwise obj keeps
        ' its own default.
        If qry <> "" Then
            obj.flag_use_tasks_for_time = CInt(qry)
        End If


        ' On a duplicate name or number the insert is skipped and the matching box has already
        ' been cleared. The caller checks those boxes to decide whether to stop.
        If check_duplicate_projectno_Project_name(obj.project_number, obj.project_name) = True Then
            obj.Insert_project()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Builds the project's document folders. Document.get_DocumentPath gives the destination path
    ''' with 0 and the source path with 1. hdnDocErr is set and False returned when the source path
    ''' is empty, when the folder walk fails or when an exception occurs.
    ''' </summary>
    Private Function Add_Project_Documents(ByVal prjid As Guid, ByVal pNum As String) As Boolean
        Dim SourcePath As String
        Dim DestinationPath As String
        Try
            SourcePath = ""
            ' The destination is created before the walk, so CopyDirectory's own existence check
            ' finds it already present at the top level.
            DestinationPath = Document.get_DocumentPath(prjid.ToString, 0)
            SourcePath = Document.get_DocumentPath(prjid.ToString, 1)

            If SourcePath = "" Then
                hdnDocErr.Value = "true"
                Return False

            End If
            Dim strProjectNum As String = pNum
            Directory.CreateDirectory(DestinationPath)
            ' Only these template entries count: flagged add_to_projects, with a UNC path, of the
            ' folder file type id, and not system folders. They are loaded before the walk because
            ' each folder is matched against them.
            Dim tempQuery As String = "SELECT * FROM pref_document_template WHERE add_to_projects=1 AND file_unc_path IS NOT NULL AND clc_file_type_id='00000016-0000-0000-0000-000000000000' AND is_system_folder <>1;"
            _dtPrefDocs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), tempQuery)
            If Not CopyDirectory(SourcePath, DestinationPath, False) Then
                hdnDocErr.Value = "true"
                Return False
            End If


            Return True
        Catch ex As Exception
            hdnDocErr.Value = "true"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks SourcePath depth-first. A subfolder is recreated under DestinationPath and descended
    ''' into only when fp_getPrefencesTemplateDocs finds a template row for it and records it.
    ''' Unmatched subfolders and everything below them are skipped, and files are not copied. A
    ''' missing SourcePath returns True with nothing done. The result is False if any recursive call
    ''' failed or an exception occurred.
    ''' </summary>
    Private Function CopyDirectory(ByVal SourcePath As String, ByVal DestinationPath As String, ByVal overwriteexisting As Boolean) As Boolean
        Try
            Dim strTargetDir As String
            Dim copyOk As Boolean = True
            If Directory.Exists(SourcePath) Then
                If Not Directory.Exists(DestinationPath) Then
                    Directory.CreateDirectory(DestinationPath)
                End If
                For Each IO_Dir As String In Directory.GetDirectories(SourcePath)
                    Dim directory_Info As DirectoryInfo = New DirectoryInfo(IO_Dir)
                    ' The folder name is appended without a separator, so DestinationPath must
                    ' already end in one. The slash added below supplies it for the next level.
                    strTargetDir = DestinationPath & directory_Info.Name
                    ' The parent folder's document row is inserted before recursing, which lets
                    ' its children find it as their parent_id.
                    If fp_getPrefencesTemplateDocs(obj.project_id, strTargetDir, False, "", directory_Info.FullName) Then
                        If Not strTargetDir.Substring(strTargetDir.Length - 1) = "\" And Not strTargetDir.Substring(strTargetDir.Length - 1) = "/" Then
                            strTargetDir &= "/"
                        End If
                        If Not CopyDirectory(IO_Dir, strTargetDir, overwriteexisting) Then
                            copyOk = False
                        End If

                    End If

                Next
            End If
            Return copyOk
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records one template folder as a document of the project. It finds the _dtPrefDocs row whose
    ''' file_unc_path equals pSourcePath, with quotes doubled for the Select expression and forward
    ''' slashes turned into backslashes. It then inserts a document built from that row and a
    ''' document_project row linking it to prjid. No match or an exception returns False, which
    ''' makes CopyDirectory skip that folder.
    ''' </summary>
    Private Function fp_getPrefencesTemplateDocs(ByVal prjid As Guid, ByVal pUNCPath As String, ByVal isFile As Boolean, ByVal pExt As String, ByVal pSourcePath As String) As Boolean


        Dim str_DocType As String
        Try

            Dim dr() As DataRow

            Dim obj_Doc As New Document
            Dim obj_DocPrj As New document_project
            pSourcePath = pSourcePath.Replace("'", "''")
            dr = _dtPrefDocs.Select("file_unc_path = '" & pSourcePath.Replace("/", "\") & "'")

            If dr.Length > 0 Then
                With obj_Doc
                    .document_id = System.Guid.NewGuid()
                    .create_date = dr(0)("create_date")
                    .modify_date = dr(0)("modify_date")
                    .document_date = dr(0)("create_date")

                    ' CopyDirectory always passes isFile False, so folders take the document type
                    ' that gf_GetDocType returns for an empty extension.
                    If isFile = False Then
                        str_DocType = pref_document_type.gf_GetDocType("", True)
                        .is_folder = 1
                        .clc_file_type = "Folder"
                    Else
                        str_DocType = pref_document_type.gf_GetDocType(pExt.Replace(".", ""), False)
                        .is_folder = 0
                    End If

                    If str_DocType <> String.Empty Then
                        .pref_document_type_id = System.Guid.Parse(str_DocType)
                    End If
                    .pref_document_template_id = dr(0)("pref_document_template_id")
                    .description = dr(0)("file_description").ToString()
                    .title = dr(0)("file_title").ToString()
                    Dim qry As String = ""
                    Dim parentDocId As String
                    Dim parentDocument As String = ""
                    ' The parent link is resolved in two steps. The first confirms that the
                    ' template's parent_id names an existing template. The second finds the
                    ' document already created from that template for this project. A top-level
                    ' folder, or a parent not yet recorded, leaves parent_id unset.
                    qry = "SELECT pref_document_template_id from pref_document_template  WHERE pref_document_template_id= '" & dr(0)("parent_id").ToString & "'"
                    parentDocument = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    If parentDocument <> "" Then
                        qry = "SELECT d.document_id from document d INNER JOIN document_project dp ON d.document_id = dp.document_id WHERE d.pref_document_template_id= '" & parentDocument & "' AND dp.project_id = '" & prjid.ToString & "'"
                        parentDocId = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If parentDocId <> "" Then
                            .parent_id = System.Guid.Parse(parentDocId)
                        End If
                    End If

                    .sort_order = dr(0)("sort_order")
                    .ol_client_id = dr(0)("ol_client_id")
                    .clc_file_type_id = System.Guid.Parse("00000016-0000-0000-0000-000000000000")
                    .clc_file_type = "Folder"
                    .created_by_id = System.Guid.Parse(Session("gs_user_id"))
                    .modified_by_id = System.Guid.Parse(Session("gs_user_id"))

                    .clc_project_id = obj.project_id
                    .clc_project_name_full = obj.project_number & ":" & obj.project_name
                    .document_status = "Active"
                    .doc_path = dr(0)("file_path_pc")
                    .file_name = dr(0)("file_name").ToString()
                    ' The stored UNC path is the new destination path with backslashes. doc_path
                    ' and file_name come from the template row.
                    .file_unc_path = pUNCPath.Replace("/", "\")
                    .Insert_document()
                End With

                With obj_DocPrj
                    .document_project_id = System.Guid.NewGuid()
                    .document_id = obj_Doc.document_id
                    .project_id = prjid
                    .ol_client_id = 1
                    .Insert_document_project()
                End With
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies preference team members into project_member. For each team with add_to_project=1,
    ''' each active member is added unless that user is already on the project. A user in several
    ''' teams is therefore added once, with the role and rate of the team processed first. One
    ''' Project_member object is reused, so each field is reassigned per row, and role_id becomes
    ''' Nothing when the template has none.
    ''' </summary>
    Private Sub Add_Project_Team(ByVal prjid As Guid)
        Try
            Dim qry As String = ""
            qry = "SELECT pref_project_team_id from pref_project_team WHERE add_to_project=1;"

            Dim pref_team_dt As New DataTable
            Dim member_team_dt As New DataTable

            pref_team_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

            Dim mem As New Project_member
            qry = ""
            ' Each team's member query runs separately, so members are inserted team by team in
            ' the order the team query returned them.
            For j As Integer = 0 To pref_team_dt.Rows.Count - 1
                qry = "SELECT * FROM pref_project_team_member WHERE pref_project_team_id='" & pref_team_dt.Rows(j)(0).ToString() & "' AND flag_active='1';"
                member_team_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

                For a As Integer = 0 To member_team_dt.Rows.Count - 1
                    mem.project_member_id = System.Guid.NewGuid()
                    mem.project_id = prjid
                    mem.user_id = member_team_dt.Rows(a)("user_id")
                    If member_team_dt.Rows(a)("role_id").ToString <> String.Empty Then
                        mem.role_id = member_team_dt.Rows(a)("role_id")
                    Else
                        mem.role_id = Nothing
                    End If


                    ' The count is taken against rows already inserted in this loop, which is what
                    ' prevents a second row for the same user.
                    Dim userId As Guid = mem.user_id
                    Dim str_qry As String = "SELECT count(PM.project_member_id) FROM project_member PM " _
                                          & " WHERE PM.ol_client_id = 1 AND PM.project_id = '" & prjid.ToString & "' AND PM.user_id = '" & userId.ToString & "'"
                    Dim count As String = mdlData.gf_ExecuteQueryScalar(str_qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                    ' to ignore same user while inserting project_member row
                    If CInt(count) = 0 Then
                        mem.flag_active = 1
                        mem.shuffle = 0
                        mem.sort_order = member_team_dt.Rows(a)("sort_order")
                        If String.IsNullOrEmpty(member_team_dt.Rows(a)("billing_rate").ToString()) Then
                            member_team_dt.Rows(a)("billing_rate") = 0
                        End If

                        ' A blank or 0 template billing rate falls back to getBillRate; any other
                        ' value is used as is.
                        If member_team_dt.Rows(a)("billing_rate") = 0 Then
                            mem.bill_rate = getBillRate(member_team_dt.Rows(a)("user_id").ToString)
                        Else
                            mem.bill_rate = member_team_dt.Rows(a)("billing_rate")
                        End If

                        mem.project_team_id = member_team_dt.Rows(a)("pref_project_team_id")
                        Dim temp_str As String = ""
                        ' member_role is the value_lists_values description matching the member's
                        ' role id.
                        temp_str = "SELECT description FROM value_lists_values WHERE vl_values_id='" & member_team_dt.Rows(a)("role_id").ToString & "' ;"

                        Dim tmp_srt As String = mdlData.gf_ExecuteQueryScalar(temp_str, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        mem.member_role = tmp_srt
                        If String.IsNullOrEmpty(member_team_dt.Rows(a)("flag_approve_slips").ToString()) Then
                            mem.flag_approve_slips = 0
                        Else
                            mem.flag_approve_slips = member_team_dt.Rows(a)("flag_approve_slips")
                        End If
                        ' A blank ol_client_id on the template member defaults to 1.
                        If String.IsNullOrEmpty(member_team_dt.Rows(a)("ol_client_id").ToString()) Then
                            mem.ol_client_id = 1
                        Else
                            mem.ol_client_id = member_team_dt.Rows(a)("ol_client_id").ToString()
                        End If
                        mem.Insert_project_member()
                    End If


                Next
            Next

            pref_team_dt.Dispose()
            member_team_dt.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the user's bill_rate from user_hr when it is neither empty nor "0". Otherwise it
    ''' returns charge_rate from preferences_user_defaults, so a user with bill_rate 0 and a default
    ''' of 125 gets 125. An exception, such as an empty default that CDbl cannot convert, gives 0.0.
    ''' </summary>
    Private Function getBillRate(ByVal UserId As String) As Double
        Try
            Dim chargeRate As Double
            Dim billrate As String = ""
            Dim chargeRatestr As String = ""
            Dim qry As String = "SELECT bill_rate FROM user_hr WHERE user_id='" & UserId & "';"
            billrate = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            If billrate <> "" And billrate <> "0" Then
                chargeRate = CDbl(billrate)
            Else
                qry = "SELECT charge_rate FROM preferences_user_defaults;"
                chargeRatestr = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                chargeRate = CDbl(chargeRatestr)
            End If

            Return chargeRate
        Catch ex As Exception
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Copies preference phases of the checked type into project_phase; callers skip Internal. Each
    ''' phase's tasks are added right after the phase is inserted. A parent's new project_phase_id
    ''' may not exist yet during the loop, so each child is queued as "newId;prefParentId'" in
    ''' phase_qry. The queue is resolved after all phases exist, and then sort order is recomputed.
    ''' </summary>
    Private Sub Add_Project_Phase(ByVal prjid As Guid)
        Try
            Dim phase_qry As String = ""
            If radBillable.Checked = True Then
                phase_qry = "SELECT * from pref_phases where add_flag =1 and pref_project_types_id='00000001-0000-0000-0000-000000000000' ORDER BY parent_id asc;"
            ElseIf radRFP.Checked = True Then
                phase_qry = "SELECT * from pref_phases where add_flag =1 and pref_project_types_id='00000002-0000-0000-0000-000000000000' ORDER BY parent_id asc;"
            End If
            Dim phases_dt As New DataTable
            phases_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), phase_qry)

            Dim ph As New project_phase
            phase_qry = ""
            Dim arr_prjPhaseIds As String = Nothing
            ' A single project_phase object is reused; every field is set again for each row
            ' before Insert_project_phase.
            For j As Integer = 0 To phases_dt.Rows.Count - 1

                ph.project_id = prjid
                ph.project_phase_id = System.Guid.NewGuid()
                ph.pref_phase_id = phases_dt.Rows(j)("pref_phase_id")
                arr_prjPhaseIds &= phases_dt.Rows(j)("pref_phase_id").ToString & ","
                ph.ol_client_id = Session("gs_ol_client").ToString
                ph.sort_order = phases_dt.Rows(j)("sort_order").ToString
                ph.phase_name = phases_dt.Rows(j)("description")
                If phases_dt.Rows(j)("allocated").ToString <> "" Then
                    ph.budget_hours = Convert.ToDouble(phases_dt.Rows(j)("allocated"))
                Else
                    ph.budget_hours = 0.0
                End If
                ph.flag_active = System.Int16.Parse(phases_dt.Rows(j)("active_flag").ToString)
                ph.flag_hourly_cap = 0
                ph.flag_hourly_fee = System.Int16.Parse(phases_dt.Rows(j)("hourly_flag").ToString)
                ph.flag_show_on_invoice = 1
                ' Rows with no parent, or with the all-zero GUID as parent, are roots and are not
                ' queued.
                If Not (phases_dt.Rows(j)("parent_id").ToString = "" OrElse phases_dt.Rows(j)("parent_id").ToString = "00000000-0000-0000-0000-000000000000") Then
                    phase_qry = phase_qry & ph.project_phase_id.ToString & ";" & phases_dt.Rows(j)("parent_id").ToString & "'"
                End If
                ph.Insert_project_phase(False)
                Add_Project_Tasks(prjid, ph.project_phase_id, ph.pref_phase_id)

            Next
            phases_dt.Dispose()
            ' Splitting on the quote gives one "newId;prefParentId" entry per child plus a
            ' trailing empty string, which is skipped. For example, "A;P'B;Q'" gives A;P, B;Q and
            ' an empty item.
            Dim phase_lines() As String = phase_qry.Split("'")
            For Each phase_line In phase_lines
                If phase_line = String.Empty Then
                    Continue For
                End If

                Dim phasebudgetid As Object = phase_line.Split(";")(0)
                Dim phaseid As Object = phase_line.Split(";")(1)
                ' The first update takes the project phase created from the preference parent
                ' within this project and stores it as the child's parent_id. The second update
                ' marks that parent as having children.
                phase_qry = "Update project_phase SET parent_id = (Select project_phase_id from project_phase WHERE pref_phase_id = "
                phase_qry = phase_qry + ("'" + phaseid + "' AND project_id = '" + prjid.ToString + "') WHERE project_phase_id ='" + phasebudgetid + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), phase_qry)
                phase_qry = "Update project_phase SET node_has_children = 1 WHERE pref_phase_id = "
                phase_qry = phase_qry + ("'" + phaseid + "' AND project_id = '" + prjid.ToString + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), phase_qry)

            Next
            ' Sort order is recalculated only after all phases and parent links are in place.
            project_phase.fp_UpdateSortOrder(prjid.ToString())
        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as Add_Project_Phase for job codes. Rows of the checked type are
    ''' inserted one per preference code, and children are queued as "newId;prefParentId'".
    ''' parent_id and node_has_children are set after all codes exist. One project_job_code object
    ''' is reused and reassigned for each row.
    ''' </summary>
    Private Sub Add_Project_Job_Codes(ByVal prjid As Guid)
        Try
            Dim job_codes_qry As String = ""
            If radBillable.Checked = True Then
                job_codes_qry = "SELECT * from pref_job_codes where add_flag =1 and pref_project_types_id='00000001-0000-0000-0000-000000000000' ORDER BY parent_id asc;"
            ElseIf radRFP.Checked = True Then
                job_codes_qry = "SELECT * from pref_job_codes where add_flag =1 and pref_project_types_id='00000002-0000-0000-0000-000000000000' ORDER BY parent_id asc;"
            End If
            Dim job_dt As New DataTable
            job_dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), job_codes_qry)
            'use pref_job_codes table instead of Value_list_values as earlier
            Dim pref_job_codes As New project_job_code
            job_codes_qry = ""
            For jj As Integer = 0 To job_dt.Rows.Count - 1
                pref_job_codes.project_job_code_id = System.Guid.NewGuid()
                pref_job_codes.pref_job_code_id = job_dt.Rows(jj)("pref_job_code_id")
                pref_job_codes.ol_client_id = Session("gs_ol_client").ToString
                pref_job_codes.project_id = prjid
                pref_job_codes.sort_order = job_dt.Rows(jj)("sort_order").ToString
                ' A non-numeric bill rate, including an empty one, becomes 0.
                If IsNumeric(job_dt.Rows(jj)("bill_rate").ToString) Then
                    pref_job_codes.bill_rate = job_dt.Rows(jj)("bill_rate")
                Else
                    pref_job_codes.bill_rate = 0.0
                End If
                pref_job_codes.tax_slipspecific_rate = 0.0
                Dim min As Decimal
                ' The tax percent is stored as a fraction, so 8.25 becomes 0.0825. A value
                ' TryParse cannot read becomes 0 and stays 0.
                Dim value As String = job_dt.Rows(jj)("tax_rate_percent").ToString
                Decimal.TryParse(value, min)
                pref_job_codes.tax_slipspecific_rate = min
                If pref_job_codes.tax_slipspecific_rate <> 0.0 Then
                    pref_job_codes.tax_slipspecific_rate = pref_job_codes.tax_slipspecific_rate / 100
                End If
                pref_job_codes.job_code_name = job_dt.Rows(jj)("description")
                pref_job_codes.flag_cap = job_dt.Rows(jj)("cap_flag").ToString

                pref_job_codes.flag_active = job_dt.Rows(jj)("active_flag").ToString
                If Not (job_dt.Rows(jj)("parent_id").ToString = "" OrElse job_dt.Rows(jj)("parent_id").ToString = "00000000-0000-0000-0000-000000000000") Then
                    job_codes_qry = job_codes_qry & pref_job_codes.project_job_code_id.ToString & ";" & job_dt.Rows(jj)("parent_id").ToString & "'"
                End If
                pref_job_codes.Insert_project_job_code()
            Next
            job_dt.Dispose()
            Dim job_codes_Line() As String = job_codes_qry.Split("'")
            For Each job_code_line In job_codes_Line
                If job_code_line = String.Empty Then
                    Continue For
                End If
                Dim jobcodeid As Object = job_code_line.Split(";")(0)
                Dim prefjobcodeid As Object = job_code_line.Split(";")(1)
                job_codes_qry = "Update project_job_code SET parent_id = (Select project_job_code_id from project_job_code WHERE pref_job_code_id = "
                job_codes_qry = job_codes_qry + ("'" + prefjobcodeid + "' AND project_id = '" + prjid.ToString + "') WHERE project_job_code_id ='" + jobcodeid + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), job_codes_qry)
                job_codes_qry = "Update project_job_code SET node_has_children = 1 WHERE pref_job_code_id = "
                job_codes_qry = job_codes_qry + ("'" + prefjobcodeid + "' AND project_id = '" + prjid.ToString + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), job_codes_qry)

            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Links each project phase to each project job code when the preference table pairs their
    ''' preference ids and both were copied into this project. The first query returns those
    ''' preference pairs. For each pair, the project's phase id and job code id are looked up and a
    ''' project_phase_job_code row is inserted.
    ''' </summary>
    Private Sub Add_Project_Phase_Job_Code(ByVal prjid As Guid)
        Try
            Dim qry As String
            qry = "SELECT prjc.* FROM pref_phases_job_codes prjc, project_job_code pjc, project_phase pp WHERE prjc.pref_job_code_id=pjc.pref_job_code_id AND prjc.pref_phase_id = pp.pref_phase_id AND pjc.project_id= '" & prjid.ToString & "' AND pp.project_id= '" & prjid.ToString & "';"
            Dim dt As New DataTable

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)


            If dt.Rows.Count > 0 Then

                For j As Integer = 0 To dt.Rows.Count - 1
                    ' The lookup maps the preference ids back to the rows created for this
                    ' project, and the first matching row is used.
                    qry = "SELECT pp.project_phase_id,pjc.project_job_code_id FROM project_phase pp inner join project_job_code pjc on pp.project_id=pjc.project_id WHERE pp.pref_phase_id='" & dt.Rows(j)("pref_phase_id").ToString() & "' AND  pp.project_id='" & prjid.ToString() & "' and pjc.pref_job_code_id='" & dt.Rows(j)("pref_job_code_id").ToString() & "' and  pjc.project_id='" & prjid.ToString() & "' "
                    Dim ds As New DataTable
                    ds = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
                    Dim ppjobCode As New project_phase_job_code

                    ppjobCode.ol_client_id = Session("gs_ol_client").ToString()
                    ppjobCode.project_phase_job_code_id = System.Guid.NewGuid()
                    ppjobCode.project_phase_id = ds.Rows(0)("project_phase_id")
                    ppjobCode.project_job_code_id = ds.Rows(0)("project_job_code_id")

                    ppjobCode.Insert_project_phase_job_code()
                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called once per phase by Add_Project_Phase, right after the phase is inserted. It copies the
    ''' preference phase's task types and tasks into the new phase, then their task users. Tasks are
    ''' first inserted with the preference task type id, and the "prefTypeId;newTypeId'" pairs
    ''' collected in str are used afterwards to swap in the new project task type id. Task parent
    ''' links are queued in strTask and resolved within prjphase_id.
    ''' </summary>
    Private Sub Add_Project_Tasks(ByVal prjid As Guid, ByVal prjphase_id As Guid, ByVal prefphase_id As Guid)
        Dim str As String

        Try
            str = ""
            Dim dtTaskType As New DataTable
            Dim qry As String = "SELECT distinct pref_task.pref_task_type_id, pref_task_type.description FROM pref_task," _
                             & " pref_task_type WHERE pref_task_type.ol_client_id = 1 AND pref_task_type.pref_phase_id IN ('" & prefphase_id.ToString & "')" _
                             & " AND pref_task.pref_task_type_id = pref_task_type.pref_task_type_id"
            dtTaskType = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

            qry = ""
            Dim objTaskType As New project_task_type
            ' Each preference task type gets a new project_task_type under prjphase_id, and the
            ' pair of old and new ids is queued for the remap below.
            For i As Integer = 0 To dtTaskType.Rows.Count - 1
                objTaskType.project_task_type_id = System.Guid.NewGuid()
                objTaskType.description = dtTaskType.Rows(i)("description") & ""
                objTaskType.project_phase_id = prjphase_id
                objTaskType.pref_task_type_id = dtTaskType.Rows(i)("pref_task_type_id")
                objTaskType.ol_client_id = Session("gs_ol_client")
                objTaskType.Insert_project_task_type()
                str = str & objTaskType.pref_task_type_id.ToString & ";" & objTaskType.project_task_type_id.ToString & "'"
            Next

            Dim da As New DataTable
            Dim dt As DataTable
            qry = " SELECT pref_task.pref_task_id, pref_task.pref_task_type_id,pref_task.description,pref_task.parent_id, pref_task.sort_order,"
            qry &= " pref_task.task_comment, pref_task.budget_hours FROM pref_task"
            qry &= " inner join pref_task_type on pref_task.pref_task_type_id  = pref_task_type.pref_task_type_id"
            qry = qry & " WHERE pref_task.ol_client_id = 1 AND pref_task_type.pref_phase_id = '" & prefphase_id.ToString & "';"

            da = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

            qry = ""
            Dim strTask As String = ""
            Dim Ok As Integer = 0
            For i As Integer = Ok To da.Rows.Count - 1

                Dim objTask As New project_task
                objTask.project_task_id = System.Guid.NewGuid()
                objTask.pref_task_id = da.Rows(i)("pref_task_id")
                ' Holds the preference task type id for now; the UPDATE loop below replaces it
                ' with the project_task_type_id created above.
                objTask.project_task_type_id = da.Rows(i)("pref_task_type_id")
                objTask.phase_id = prjphase_id
                objTask.task = da.Rows(i)("description")
                If Not (da.Rows(i)("parent_id").ToString = "" OrElse da.Rows(i)("parent_id").ToString = "00000000-0000-0000-0000-000000000000") Then
                    strTask = strTask & objTask.project_task_id.ToString & ";" & da.Rows(i)("parent_id").ToString & "'"
                End If
                objTask.sort_order = da.Rows(i)("sort_order")
                objTask.project_id = prjid
                objTask.status = "Pending"
                objTask.create_date = DateTime.Now
                objTask.modify_date = DateTime.Now
                objTask.created_by_id = System.Guid.Parse(Session("gs_user_id"))
                objTask.modified_by_id = System.Guid.Parse(Session("gs_user_id"))
                objTask.ol_client_id = Session("gs_ol_client").ToString
                ' A NULL budget becomes 0 and a NULL comment becomes an empty string.
                objTask.budget_hours = If(IsDBNull(da.Rows(i)("budget_hours")), 0, da.Rows(i)("budget_hours"))
                objTask.task_comment = If(IsDBNull(da.Rows(i)("task_comment")), "", da.Rows(i)("task_comment"))
                objTask.Insert_project_task()

                ' Users assigned to the preference task are copied onto the new task, and each
                ' keeps its row's ol_client_id.
                qry = "SELECT user_id, ol_client_id FROM pref_task_user WHERE pref_task_id = '" & da.Rows(i)("pref_task_id").ToString & "'"
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
                For Each row As DataRow In dt.Rows
                    Dim objTaskUser = New project_task_user()
                    With objTaskUser
                        .project_task_user_id = Guid.NewGuid()
                        .ol_client_id = CShort(row("ol_client_id"))
                        .task_id = objTask.project_task_id
                        .user_id = row("user_id")
                        .Insert_project_task_user()
                    End With

                Next
            Next
            da.Clear()
            dtTaskType.Dispose()
            ' When str is empty the method returns here, so both the remap and the parent-link
            ' pass below run only when some task type was copied.
            If str = "" Then Exit Sub
            Dim task_lines() As String = str.Split("'")
            Dim phaseid As Object
            Dim taskphaseid As Object
            For Each task_type_line In task_lines
                If task_type_line = String.Empty Then
                    Continue For
                End If

                ' In this pass phaseid receives the new project task type id and taskphaseid the
                ' preference task type id of the pair.
                phaseid = task_type_line.Split(";")(1)
                taskphaseid = task_type_line.Split(";")(0)
                qry = "UPDATE project_task SET project_task_type_id = '" & phaseid & "' WHERE " & "project_task_type_id = '" & taskphaseid & "'"
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
            Next

            task_lines = Nothing
            task_lines = strTask.Split("'")
            For Each task_line In task_lines
                If task_line = String.Empty Then
                    Continue For
                End If

                ' In this pass phaseid receives the new task id and taskphaseid the preference
                ' parent task id. The parent lookup is limited to tasks of prjphase_id.
                phaseid = task_line.Split(";")(0)
                taskphaseid = task_line.Split(";")(1)
                qry = "Update project_task SET parent_id = (Select project_task_id from project_task WHERE pref_task_id = "
                qry = qry + ("'" + taskphaseid + "' AND phase_id = '" + prjphase_id.ToString + "') WHERE project_task_id ='" + phaseid + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
                qry = "Update project_task SET node_has_children = 1 WHERE pref_task_id = "
                qry = qry + ("'" + taskphaseid + "' AND phase_id = '" + prjphase_id.ToString + "'")
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)


            Next


        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Adds the chosen client as the project's only contact, active and default, with sort order 1.
    ''' </summary>
    Private Sub Add_Project_Contacts(ByVal prjid As Guid, ByVal contactid As Guid)
        Try
            Dim project_contact As New project_contact()
            project_contact.project_contact_id = System.Guid.NewGuid()
            project_contact.contact_id = contactid
            project_contact.is_active = 1
            project_contact.is_default = 1
            project_contact.ol_client_id = 1
            project_contact.project_id = prjid
            project_contact.sort_order = 1
            project_contact.Insert_project_contact()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads use_contact_address_rfp for RFP and use_contact_address otherwise. A value of 1 copies
    ''' the client's tab_number 1 address into project_address, and adds no row if the client has
    ''' none. Any other value inserts a project_address row carrying only its ids. A non-numeric
    ''' value makes CInt throw, and the catch ends the method with no address row.
    ''' </summary>
    Private Sub Add_Project_Address(ByVal prjid As Guid, ByVal contactid As Guid)
        Try
            Dim qry As String
            Dim projAdd As New project_address()
            If radRFP.Checked = True Then
                qry = "SELECT use_contact_address_rfp FROM preferences WHERE ol_client_id=1;"
            Else
                qry = "SELECT use_contact_address FROM preferences WHERE ol_client_id=1;"
            End If

            qry = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If CInt(qry) = 1 Then
                ' Only the first matching address row is copied.
                qry = "SELECT * FROM address WHERE ol_client_id=1 AND contact_id='" & contactid.ToString & "' AND tab_number=1;"
                Dim dt As DataTable
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    projAdd.project_address_id = System.Guid.NewGuid()
                    projAdd.project_id = prjid
                    projAdd.project_address1 = dt.Rows(0)("address1").ToString()
                    projAdd.project_address2 = dt.Rows(0)("address2").ToString()
                    projAdd.project_city = dt.Rows(0)("city").ToString()
                    projAdd.project_state = dt.Rows(0)("state").ToString()
                    projAdd.project_zip = dt.Rows(0)("zip").ToString()
                    projAdd.project_country = dt.Rows(0)("country").ToString()
                    projAdd.Insert_project_address()
                End If
            Else
                projAdd.project_address_id = System.Guid.NewGuid()
                projAdd.project_id = prjid
                projAdd.Insert_project_address()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds one project_custom_field row with sort order 0 for each preference custom field whose
    ''' flag_use is 1. A single object is reused, and only its project, field and client ids are set
    ''' for each row.
    ''' </summary>
    Private Sub Add_Project_CustomFields(ByVal prjid As Guid)
        Try
            Dim prjCustomField As New project_custom_field
            Dim qry As String = "SELECT * FROM pref_project_custom_field WHERE flag_use=1;"

            Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)


            If dt.Rows.Count > 0 Then

                For i As Integer = 0 To dt.Rows.Count - 1
                    With prjCustomField
                        .project_id = prjid
                        .pref_project_custom_field_id = dt.Rows(i)("pref_project_custom_field_id")
                        .ol_client_id = Session("gs_ol_client").ToString
                        .sort_order = 0
                        .Insert_project_custom_field()

                    End With
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds one project_bill row from the first invoice_defaults row and the first tax row, and
    ''' inserts it when at least one of those tables returned a row. Fixed defaults enable time and
    ''' expense lines with hours, rates and quantities shown, using the Hourly Rate method. For the
    ''' slip_specific and two_rates tax methods it then copies preference job code tax settings onto
    ''' this project's job codes, so it must run after Add_Project_Job_Codes. Being Shared, it takes
    ''' the connection from HttpContext's session.
    ''' </summary>
    Public Shared Sub Add_Project_InvoiceDefaults(ByVal prjid As Guid, ByVal prjType As String, ByVal ol_client_id As Integer)

        Try
            Dim projBill As New project_bill()
            Dim cm As New SqlCommand
            Dim qry As String = "SELECT * FROM invoice_defaults"
            Dim dt As New DataTable
            Dim flag As Boolean
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)
            With projBill
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    flag = True
                    .project_bill_id = System.Guid.NewGuid()
                    .invoice_summarize_by = 0
                    .flag_invoice_time = 1
                    .invoice_time_method = 0
                    .flag_invoice_time_showhrs = 1

                    .flag_invoice_time_showrate = 1

                    .flag_invoice_exp = 1
                    .invoice_exp_method = 0
                    .flag_invoice_exp_qtyrate = 1
                    .invoice_balance_due = 1

                    .project_id = prjid
                    .ol_client_id = CShort(ol_client_id)

                    .flag_invoice_exp = 1
                    .flag_invoice_time = 1
                    .flag_cap = 0
                    .flag_invoice_time_showhrs = 1
                    .flag_invoice_time_showrate = 1
                    .flag_invoice_exp_qtyrate = 1
                    ' A non-numeric pref_invoice_output gives 0.
                    If IsNumeric(dt.Rows(0)("pref_invoice_output").ToString) Then
                        .invoice_output = dt.Rows(0)("pref_invoice_output").ToString
                    Else
                        .invoice_output = 0
                    End If

                    ' Empty interest or payment terms leave those project_bill fields at their
                    ' defaults.
                    If Not dt.Rows(0)("interest_terms_days").ToString = String.Empty Then
                        .interest_terms = dt.Rows(0)("interest_terms_days")
                    End If
                    If Not dt.Rows(0)("payment_terms_days").ToString = String.Empty Then
                        .payment_terms = dt.Rows(0)("payment_terms_days")
                    End If
                    .invoice_method = "Hourly Rate"



                    ''Expense markup info
                    If dt.Rows(0)("expense_markup_use_percent") & "" = "" Then
                        ' An empty expense_markup_use_percent sets the markup amount to 0 and
                        ' leaves expense_markup_by unset.
                        .expense_markup_amount = 0
                    Else
                        .expense_markup_by = CShort(dt.Rows(0)("expense_markup_use_percent").ToString)
                        If dt.Rows(0)("expense_markup") & "" = "" Then
                            dt.Rows(0).Item("expense_markup") = 0
                        End If
                        ' An empty markup is first set to 0. When expense_markup_use_percent is 0
                        ' the markup is divided by 100, so 15 gives 0.15. Any other value keeps it
                        ' as is, so 15 stays 15.
                        If CDbl(dt.Rows(0)("expense_markup_use_percent").ToString) = 0 Then
                            .expense_markup_amount = dt.Rows(0)("expense_markup") / 100
                        Else
                            .expense_markup_amount = CDbl(dt.Rows(0)("expense_markup").ToString)
                        End If
                    End If
                    .invoice_balance_due = CShort(dt.Rows(0)("invoice_balance_due").ToString)
                    If Not dt.Rows(0)("invoice_report").ToString = "" Then
                        .invoice_report = dt.Rows(0)("invoice_report")
                    End If

                End If
                dt.Clear()

                ' dt is reused: after the invoice table is cleared it is replaced by the tax query
                ' result, which the later check reads.
                qry = "SELECT * FROM tax"
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), qry)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    flag = True
                    .tax_method = dt.Rows(0)("tax_method").ToString
                    ' A flat_rate method fills only tax_rate1, from flat_rate_percent. Any other
                    ' method fills tax_rate1 and tax_rate2 from rate1_percent and rate2_percent.
                    If dt.Rows(0)("tax_method") & "" = "flat_rate" Then
                        .tax_rate1 = dt.Rows(0)("flat_rate_percent")
                    Else
                        .tax_rate1 = dt.Rows(0)("rate1_percent")
                        .tax_rate2 = dt.Rows(0)("rate2_percent")
                    End If
                    .tax_rate_exp = dt.Rows(0)("expense_slip_rate_percent")
                    .tax_rate_time = dt.Rows(0)("time_slip_rate_percent")
                End If
                ' flag is True when either table returned a row.
                If flag = True Then
                    .Insert_project_bill()
                End If

            End With

            ' Reads the first tax row loaded above, because dt still holds the tax result at this
            ' point.
            If dt.Rows(0)("tax_method") = "slip_specific" Or dt.Rows(0)("tax_method") = "two_rates" Then

                Dim taxRateJobCodes As New project_job_code
                Dim _qry As String = "SELECT PJ.project_job_code_id, PJC.pref_job_code_id, PJC.tax_rate_percent, PJC.use_tax_rate_1, " _
                                & "PJC.use_tax_rate_2 FROM pref_job_codes PJC INNER JOIN project_job_code PJ ON " _
                                & "PJC.pref_job_code_id=PJ.pref_job_code_id AND PJ.project_id='" & prjid.ToString & "' " _
                                & "WHERE PJC.ol_client_id = " & ol_client_id & " AND PJC.pref_project_types_id = '" & prjType & "' " _
                                & "AND (PJC.tax_rate_percent IS NOT NULL OR PJC.tax_rate_percent <> 0) OR (PJC.use_tax_rate_1 " _
                                & "IS NOT NULL OR PJC.use_tax_rate_1 <> 0) OR (PJC.use_tax_rate_2 IS NOT NULL OR PJC.use_tax_rate_2 <>0)"

                dt.Clear()
                dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _qry)

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                    For i As Integer = 0 To dt.Rows.Count - 1
                        taxRateJobCodes = New project_job_code
                        With taxRateJobCodes
                            If IsNumeric(dt.Rows(i)("tax_rate_percent").ToString()) Then
                                ' The tax percent becomes a fraction, so 7 gives 0.07. A
                                ' non-numeric value leaves the field at the new object's default.
                                .tax_slipspecific_rate = CDbl(dt.Rows(i)("tax_rate_percent").ToString) / 100
                            End If
                            .tax_tworates_userate1 = CShort(dt.Rows(i)("use_tax_rate_1").ToString)
                            .tax_tworates_userate2 = CShort(dt.Rows(i)("use_tax_rate_2").ToString)
                            ' A new project_job_code is created for each row and only its tax
                            ' fields are set before Update_project_job_code is called with the
                            ' row's project_job_code_id.
                            .Update_project_job_code(dt.Rows(i)("project_job_code_id"))
                        End With
                    Next
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when neither the name nor the number is already used by a project. A taken
    ''' name clears txtprjName and shows an alert. A taken number clears txtprjNo and shows an
    ''' alert, and an empty number is reported as empty rather than duplicate. Callers rely on the
    ''' cleared box to detect the failure. An exception also returns False, with no message.
    ''' </summary>
    Private Function check_duplicate_projectno_Project_name(ByVal pnum As String, ByVal pname As String) As Boolean
        Try
            Dim qry As String
            ' MAX turns "no match" into a single NULL row, so the scalar call always has one value
            ' to return.
            qry = "SELECT MAX(project_name) as project_name FROM project WHERE project_name='" & pname.Replace("'", "''") & "';"
            Dim projName As String = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If projName <> Nothing Then
                txtprjName.Text = ""
                Alert.Show("Duplicate project name!")
                Return False

            End If

            qry = ""
            ' The name is checked first, so when both are taken only the name box is cleared and
            ' reported.
            qry = "SELECT MAX(Project_number) as project_number FROM project WHERE project_number='" & pnum.Replace("'", "''") & "';"
            Dim prjNumber As String = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If prjNumber = pnum Then
                txtprjNo.Text = ""
                If pnum = "" Then
                    Alert.Show("Project number cannot be empty!")
                Else
                    Alert.Show("duplicate project number!")
                End If
                Return False

            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts one project_misc row, and only when preferences has a default_area_unit_of_measure.
    ''' That unit is used for both construction and sitework, and start_date is the current time.
    ''' </summary>
    Private Sub Add_Project_Misc(ByVal prjid As Guid)
        Try
            Dim gId As Guid = Guid.NewGuid
            Dim projectMisc As New project_misc(gId.ToString)
            Dim qry As String
            qry = "SELECT default_area_unit_of_measure FROM preferences;"
            qry = mdlData.gf_ExecuteQueryScalar(qry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            If Not qry = "" Then

                With projectMisc
                    .project_id = prjid
                    ' The new GUID is given to the constructor and assigned again if the object's
                    ' id is still empty.
                    If .project_misc_id = Guid.Empty Then
                        .project_misc_id = gId
                    End If
                    .ol_client_id = CInt(Session("gs_ol_client").ToString)

                    .construction_unit = qry
                    .sitework_unit = qry
                    .start_date = Date.Now
                    .Insert_project_misc()
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub duplicate_Template_Project()
    End Sub

#Region "Grid Project Template Methods"
    ''' <summary>
    ''' Changing pages queries the template list again.
    ''' </summary>
    Private Sub gridTemplates_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridTemplates.PageIndexChanged
        gridTemplates.CurrentPageIndex = e.NewPageIndex
        fill_project_template()
    End Sub

    ''' <summary>
    ''' Choosing a template stores its project_id and puts the placeholder name in a disabled name
    ''' box, which routes btnContClient_Click to the template path. It also clears the type radios
    ''' and the client and hides the client grid. The radios were just cleared, so the Internal
    ''' check always passes and a number is proposed from the project_number counter.
    ''' </summary>
    Private Sub gridTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridTemplates.SelectedIndexChanged
        ViewState("Template_Project_Id") = gridTemplates.SelectedItem.Cells(0).Text
        txtprjName.Text = "Edit Project name"
        txtprjName.Enabled = False
        radBillable.Checked = False
        radRFP.Checked = False
        radInternal.Checked = False
        grid.Visible = False
        Hidden_Contact_Id.Value = ""
        If Not radInternal.Checked Then
            generate_project_number()
        End If
    End Sub
#End Region

#Region "Project Client Search Filter"


    Protected Sub cmd_find_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmd_find.Click
        fp_fillSearchedData()
    End Sub

    ''' <summary>
    ''' Filters the cached client table with LIKE on contact or company name, doubling quotes for
    ''' the filter expression, and returns to the first page. Empty search text matches every row
    ''' with a non-null name or company.
    ''' </summary>
    Private Sub fp_fillSearchedData()
        Try
            Dim dataView As New DataView
            dataView.Table = ViewState("GridClient_datasource")
            ' The same text is tested against both columns, so a row matches if either its contact
            ' name or its company name contains it.
            dataView.RowFilter = "contact_name LIKE '%" & txtsearch.Text.Trim.Replace("'", "''") & "%' OR company_name LIKE '%" & txtsearch.Text.Trim.Replace("'", "''") & "%'"
            grid.DataSource = dataView
            grid.CurrentPageIndex = 0
            grid.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkfind_Click(sender As Object, e As EventArgs) Handles lnkfind.Click
        fp_fillSearchedData()
    End Sub

    ''' <summary>
    ''' The search also runs when the text changes, just as it does for the image button and the
    ''' link.
    ''' </summary>
    Protected Sub txtsearch_TextChanged(sender As Object, e As EventArgs) Handles txtsearch.TextChanged
        fp_fillSearchedData()
    End Sub


#End Region
#End Region

End Class
