Imports System.Web
Imports System.Web.UI

Public Class ProjectDetails
    Inherits System.Web.UI.Page

#Region "    Page Load    "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The request is treated as expired when Session("ID") does not match the current session
        ' identifier. In that case the page writes the timeout message and calls Response.End,
        ' which stops all further processing, so the rest of Page_Load only runs for a live
        ' session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = CStr(Session("Mode"))
        ' In VB, comparing a string with Nothing using <> treats Nothing as an empty string, so a
        ' present but empty projid is ignored. A non-empty projid replaces the current project.
        ' When no project is set, the value saved in pidOnDemand is used instead.
        If Request.QueryString("projid") <> Nothing Then Session("pid") = Request.QueryString("projid")
        If Session("pid") Is Nothing Then Session("pid") = Session("pidOnDemand")

        If Not IsPostBack Then

            ' The project security values are cached only on the first load. Page_PreRender reads
            ' them by position on every request, including postbacks, so it depends on this
            ' assignment having run earlier in the session.
            Session("ProjectSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Projects)

            ' This runs before the cancel handling and registers its script under the same type
            ' and key ("tab"). RegisterStartupScript ignores a second registration with the same
            ' type and key, so a _setTab value takes precedence over any cancel value.
            fp_SetCureentTab()
            ' The cancel value names the tab to reopen after leaving an editor. Some branches need
            ' an exact match, while others use Contains, which allows a "^^" suffix to carry extra
            ' data.
            If (Not Request.QueryString("cancel") Is Nothing) AndAlso Request.QueryString("cancel") <> "" Then
                If Request.QueryString("cancel") = "detailstab" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectDetails.aspx','detailstab')", True)
                ElseIf Request.QueryString("cancel") = "generalTab" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectGeneral.aspx','generalTab')", True)
                ElseIf Request.QueryString("cancel") = "documentsTab" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectDocuments.aspx','documentsTab')", True)
                ElseIf Request.QueryString("cancel").Contains("logsTab") Then
                    Dim LinkLog() As String
                    ' For example, "logsTab^^Notes" splits into "logsTab" and "Notes", and the
                    ' second part goes into hdnlogsTab. Without "^^", hdnlogsTab is left
                    ' unchanged.
                    If Request.QueryString("cancel").Contains("^^") Then
                        LinkLog = Split(Request.QueryString("cancel"), "^^")
                        hdnlogsTab.Value = LinkLog(1)
                    End If
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectLogs.aspx','logsTab')", True)
                ElseIf Request.QueryString("cancel") = "eventsTab" Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectEvents.aspx','eventsTab')", True)
                ElseIf Request.QueryString("cancel").Contains("slipstab") Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectSlips.aspx','slipstab')", True)
                ElseIf Request.QueryString("cancel").Contains("checklistsTab") Then
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "ProjectCheckLists.aspx','checklistsTab')", True)
                ElseIf Request.QueryString("cancel").Contains("billingTab") Then
                    ' The suffix after "^^" maps to hdnFromInvoice: "Invoices" gives "true",
                    ' "Transaction" gives "tran", and "Options" gives "options". Any other suffix
                    ' leaves the field unchanged. A FromInvoice query value handled later
                    ' overrides this.
                    If Request.QueryString("cancel").Contains("^^") Then
                        Dim LinkBilling() As String
                        LinkBilling = Split(Request.QueryString("cancel"), "^^")
                        If LinkBilling(1) = "Invoices" Then
                            hdnFromInvoice.Value = "true"
                        ElseIf LinkBilling(1) = "Transaction" Then
                            hdnFromInvoice.Value = "tran"
                        ElseIf LinkBilling(1) = "Options" Then
                            hdnFromInvoice.Value = "options"
                        End If
                    End If
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & "../Billing/ProjectBilling.aspx','billingTab')", True)
                End If
                
            End If
            ' An "add_new" page name means the session already holds the new project's number and
            ' name, so no lookup is done. The flag is then cleared so the next load follows the
            ' normal path.
            If Session("pagename") <> "add_new" Then
                ' A pid query value also updates pidOnDemand. This lets a later load without
                ' projid or pid fall back to this project.
                If Request.QueryString("pid") <> Nothing Then
                    Session("pid") = Request.QueryString("pid")
                    Session("pidOnDemand") = Session("pid")

                    Dim SqlProject As String = "SELECT project_number,project_name,project.contact_id,c.contact_name FROM project left join contact c on c.contact_id=project.contact_id WHERE project_id='" & Replace(CStr(Session("pid")), "'", "''") & "';"
                    Dim dt As New DataTable
                    Dim cn As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                    dt = mdlData.gf_GetDataTable2(cn, SqlProject)
                    ' When no row matches, the session number, name and client values from an
                    ' earlier project are kept and the project box is left unset.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Session("pnum") = dt.Rows(0)("project_number")
                        Session("pname") = dt.Rows(0)("project_name")
                        txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                        Session("clientname") = dt.Rows(0)("contact_name")
                        Session("clientid") = dt.Rows(0)("contact_id")
                    End If

                Else
                    txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                End If

            Else
                txtprojectname.Text = Session("pnum") & ":" & Session("pname")
                Session("pagename") = ""
            End If
            hdnProjectName.Value = Session("pname")
            hdnProjectNumber.Value = Session("pnum")


            ' The tooltip is set before truncation so it keeps the full "number:name" text, while
            ' the box shows at most 55 characters.
            txtprojectname.ToolTip = txtprojectname.Text
            If txtprojectname.Text.Length > 55 Then
                txtprojectname.Text = txtprojectname.Text.Substring(0, 55)
            End If
            hdncurrentID.Value = Session("pid")
            ' The ID collection is the cached project list when there is one; otherwise it is just
            ' the current project ID.
            If Session("ProjectListIDs") IsNot Nothing Then
                hdnIDcollection.Value = Session("ProjectListIDs")
            Else
                hdnIDcollection.Value = Session("pid")
            End If
            If LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_all") = "0" Then hdnSlipsView.Value = "false"

            If Not LorleNia.Security.gf_GetOneSecurity(LorleNia.Security.SecModules.TimeExpense, "view_hours_all") Then hdnSlipsViewHrs.Value = "false"

            ' This runs after the cancel branch, so an explicit FromInvoice value overrides what a
            ' "billingTab^^..." suffix set.
            If Request.QueryString("FromInvoice") IsNot Nothing Then hdnFromInvoice.Value = Request.QueryString("FromInvoice")

            If Request.QueryString("PanelToShow") IsNot Nothing Then
                If Request.QueryString("PanelToShow").Trim = "ProjectLogs.aspx" Then
                    ' This script is registered through ClientScript with a different type and key
                    ' from the "tab" scripts, so it is added alongside them rather than replacing
                    ' them. The query values are JavaScript-encoded before being placed inside the
                    ' string literals.
                    Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> show_Page('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) & "','logsTab','" & HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) & "'); </script>")

                ElseIf Request.QueryString("PanelToShow").Trim = "ProjectBilling.aspx" Then
                    Page.ClientScript.RegisterStartupScript(GetType(ContactEdit), "Function Call", "<script language=Javascript> show_Page('../Billing/" & HttpUtility.JavaScriptStringEncode(Request.QueryString("PanelToShow")) & "','billingTab','" & HttpUtility.JavaScriptStringEncode(Request.QueryString("InnerLink")) & "'); </script>")

                End If
            End If

            Dim NewGuid As Guid
            ' The project ID must parse as a GUID, otherwise the user is sent back to the project
            ' list. For example, a missing pid or a value such as "abc" fails TryParse and takes
            ' the Else branch.
            If Session("pid") IsNot Nothing AndAlso Guid.TryParse(Session("pid").ToString.Trim, NewGuid) Then
            Else
                Response.Redirect("ProjectList.aspx?Page=Project")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the project whose ID was stored in projecttobedeletedID, then blanks that session
    ''' value.
    ''' </summary>
    Private Sub ff_DeleteAllProject()

        Dim clsproject As New Project
        Project.gf_DeleteAllProject(Session("projecttobedeletedID"))
        Session("projecttobedeletedID") = String.Empty
    End Sub
#End Region
#Region "Current Tab"
    ''' <summary>
    ''' _setTab holds a page name without its extension, for example "ProjectBilling". That becomes
    ''' "ProjectBilling.aspx", which is rewritten to "../Billing/ProjectBilling.aspx" with tab id
    ''' "billingTab". An unrecognised name still registers show_Page, using the built page name and
    ''' an empty tab id.
    ''' </summary>
    Private Sub fp_SetCureentTab(Optional ByVal pageName As String = "")
        Dim tabToSet As String = ""
        Dim currentPage As String = ""
        If Request.QueryString("_setTab") IsNot Nothing Then

            tabToSet = Request.QueryString("_setTab").Trim + ".aspx"
            currentPage = ""
            If tabToSet = "ProjectDetails.aspx" Then
                currentPage = "detailstab"
            ElseIf tabToSet = "ProjectGeneral.aspx" Then
                ' Only the general tab passes PanelToShow through to the page it loads.
                If Page.Request.QueryString("PanelToShow") IsNot Nothing Then tabToSet &= "?PanelToShow=" & Page.Request.QueryString("PanelToShow")
                currentPage = "generalTab"
            ElseIf tabToSet = "ProjectLogs.aspx" Then
                currentPage = "logsTab"
            ElseIf tabToSet = "ProjectDocuments.aspx" Then
                currentPage = "documentsTab"
            ElseIf tabToSet = "ProjectEvents.aspx" Then
                currentPage = "eventsTab"
            ElseIf tabToSet = "ProjectCheckLists.aspx" Then
                currentPage = "checklistsTab"
            ElseIf tabToSet = "ProjectSlips.aspx" Then
                currentPage = "slipstab"
            ElseIf tabToSet = "ProjectBilling.aspx" Then
                tabToSet = "../Billing/ProjectBilling.aspx"
                currentPage = "billingTab"
                If Request.QueryString("BillingTab") IsNot Nothing Then hdnBillinTab.Value = Request.QueryString("BillingTab")
            End If
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "show_Page('" & HttpUtility.JavaScriptStringEncode(tabToSet) & "','" & HttpUtility.JavaScriptStringEncode(currentPage) & "')", True)
        End If


    End Sub

#End Region
    ''' <summary>
    ''' The permission hidden fields are refreshed on every request from positions 12, 7 and 16 of
    ''' the cached security value. A "0" at a position turns its flag off; any other value turns it
    ''' on.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If Session("ProjectSec")(12) = "0" Then
            hdnCanDeletePro.Value = False
        Else
            hdnCanDeletePro.Value = True
        End If

        If Session("ProjectSec")(7) = "0" Then
            hdnCanCreatProj.Value = False
        Else
            hdnCanCreatProj.Value = True

        End If

        If Session("ProjectSec")(16) = "0" Then
            hdnCanDupeProj.Value = False
        Else
            hdnCanDupeProj.Value = True

        End If
    End Sub


    Protected Sub lnkcmd_mylist_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkcmd_mylist.Click
        Server.Transfer("ProjectList.aspx?ListType=MyList&Page=Project")
    End Sub


    Protected Sub lnk_deleteProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnk_deleteProject.Click
        fp_DeleteProject()
    End Sub

#Region " Delete Project "
    ''' <summary>
    ''' After a successful delete, the next page depends on what is left. With zero projects in the
    ''' table, the user goes to the list. Otherwise the first active project created by the current
    ''' user becomes current and its detail view opens. If the user has no such project, the list
    ''' opens and the project values are cleared.
    ''' </summary>
    Private Sub fp_DeleteProject()

        ' A False return stops the whole sequence: the client is shown an alert, and the session
        ' and page-view state are left as they were.
        If Not Project.gf_DeleteAllProjectDetails(System.Guid.Parse(Session("pid"))) Then
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "AlertProjectNotDelete();", True)
        Else

            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Projects, "MyList", "")
            ff_DeleteAllProject()
            Dim strSql As String = "SELECT COUNT(project_id) FROM project;"
            ' The scalar result reuses strSql and is then converted with CInt for the zero check.
            strSql = mdlData.gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))

            If CInt(strSql) = 0 Then
                ' The redirect runs on the client after the response is sent, so clearing the
                ' session values afterwards on the server still takes effect before the next page
                ' loads.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "window.location='../Project/ProjectList.aspx?Page=Project'", True)
                Session("pid") = Nothing
                Session("pnum") = Nothing
                Session("pname") = Nothing
            Else
                ' With no ORDER BY, the project chosen is simply the first row the query returns.
                strSql = "SELECT project_number,project_name,clc_project_type_name,clc_contact_name,clc_project_leader_name,status,project_type_display, project_id FROM Project WHERE status='Active' AND created_by_id='" & Replace(CStr(Session("gs_user_id")), "'", "''") & "'"
                Dim dt As New DataTable
                Dim cn As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                dt = mdlData.gf_GetDataTable2(cn, strSql)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Session("pid") = dt.Rows(0)("project_id").ToString
                    Session("pnum") = dt.Rows(0)("project_number").ToString
                    Session("pname") = dt.Rows(0)("project_name").ToString
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "window.location='../Project/ProjectDetailView.aspx?Page=Project'", True)
                Else
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "tab", "window.location='../Project/ProjectList.aspx?Page=Project'", True)
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If


            End If

        End If

    End Sub

#End Region

    Protected Sub lnklist_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnklist.Click
        Server.Transfer("ProjectList.aspx?ListType=List&Page=Project")
    End Sub

    ''' <summary>
    ''' The project to copy is found by matching the project number held in hdnProjectNumber. The
    ''' postback event argument (__EVENTARGUMENT) is passed to gf_DuplicateProject as its second
    ''' argument. Any failure, including a number with no match, ends in the same generic alert.
    ''' </summary>
    Private Sub lnkCreateDuplicateProject_Click(sender As Object, e As EventArgs) Handles lnkCreateDuplicateProject.Click
        Try
            Dim newPropjectID As String

            Dim sqlNewProNum As String = "SELECT Project_id FROM Project WHERE Project_number='" & Replace(hdnProjectNumber.Value, "'", "''") & "';"

            newPropjectID = mdlData.gf_ExecuteQueryScalar(sqlNewProNum, HttpContext.Current.Session("cnGlobal"))
            If String.IsNullOrEmpty(newPropjectID) Then Throw New InvalidOperationException("Project not found.")


            Project.gf_DuplicateProject(newPropjectID, Page.Request.Params.Get(postEventArgumentID), False)

        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "msg", "alert('The project could not be duplicated.');", True)
        End Try

    End Sub

End Class
