' Code-behind for the time and expense page. Page_Load checks the session and loads the user's
' slip preferences from Session("UserTEPref"). It then chooses the detail view through the hidden
' pagename field and writes the preferences back to session. The slip being worked on lives in
' Session("_timeExpObj"): the first load clears it, and the delete and duplicate handlers act on
' it. The shared helpers fill a Time_Expense with project details, or return the preference
' structure, refreshing it through AOAjax when needed.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.HtmlControls.HtmlLink

Public Class TimeAndExpense
Inherits System.Web.UI.Page
    Public sharedFrameSrc = "TEDetail.aspx"
    ''' <summary>
    ''' Per-user slip preferences kept boxed in Session("UserTEPref"). Because this is a Structure,
    ''' CType from session yields a copy, so edits only persist once the copy is stored back.
    ''' </summary>
    Public Structure UserTESetting
        Dim time_expense_slip_date As DateTime
        Dim time_expense_slip_emp As Guid
        Dim time_expense_slip_proj_name As String
        Dim time_expense_slip_proj_id As Guid
        Dim time_expense_slip_type As String
        Dim time_project_vl_format As String
        Dim time_project_vl_orderBy As String
        Dim time_project_vl_format_Code As Byte
        Dim defaultProject As String
        Dim hasProjectID As Boolean
        Dim flag_prefilledTE As Boolean
        Dim flagIsCurrentDate As Boolean

    End Structure
    ''' <summary>
    ''' The page's working copy of the preferences, written back to session at the end of Page_Load.
    ''' </summary>
    Private userTePref As UserTESetting

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A Session("ID") that differs from the current SessionID means the session was not set up
        ' by login. The timeout message is written and Response.End stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        hdnAOMode.Value = Session("Mode")
        AOCulture.gf_SetUserPageView(Me, LorleNia.Security.SecModules.TimeExpense)
        hdnFlavour.Value = TimeLockRegLic.gs_ProdFlavorFullName
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        Try
            ' On first request only, take the slip id from the query string and drop any slip
            ' object left over from an earlier visit.
            If Not Page.IsPostBack Then

                If Page.Request.QueryString("id") IsNot Nothing Then
                    TEID.Value = Page.Request.QueryString("id")
                End If
                Session("_timeExpObj") = Nothing
            End If
            ' If preferences are missing, SetsettingforTimeExpesne is called to populate the
            ' session before reading. CType of Nothing to a structure gives a default
            ' UserTESetting rather than failing.
            If Not Session("UserTEPref") Is Nothing Then
                userTePref = CType(Session("UserTEPref"), UserTESetting)
            Else
                AOAjax.SetsettingforTimeExpesne(Page)
                userTePref = CType(Session("UserTEPref"), UserTESetting)
            End If
            Time_Expense.SetUserSecurity(Me)


            ' The view name comes from destinationpage if present, else the preferred slip type. A
            ' non-empty cancel value overrides both, so "?destinationpage=A&cancel=B" yields "B".
            If Page.Request.QueryString("destinationpage") IsNot Nothing Then
                pagename.Value = Page.Request.QueryString("destinationpage")
            Else
                pagename.Value = userTePref.time_expense_slip_type
            End If

            If Request.QueryString("cancel") IsNot Nothing AndAlso Request.QueryString("cancel") <> "" Then
                pagename.Value = Request.QueryString("cancel")
            End If

            hdnloginusrid.Value = CStr(Session("gs_user_id"))
            ' Turns the stored format code into the project display format used by client script.
            projctnamedisplayFormat.Value = Time_Expense.gf_GetProjectDisplayListFormat(userTePref.time_project_vl_format_Code)

            ' lf_CheckUserProject returns the given project id only when the preference's slip
            ' employee is a member of it, else an empty string. An empty string fails TryParse,
            ' leaving the id as Guid.Empty and hasProjectID False.
            If Page.Request.QueryString("ProjectId") IsNot Nothing Then
                Dim userPrjList As String = lf_CheckUserProject(Me, userTePref.time_expense_slip_emp.ToString(), Page.Request.QueryString("ProjectId"))

                ' On a failed parse TryParse sets the project ID to Guid.Empty, and hasProjectID
                ' is cleared to match.
                If Guid.TryParse(userPrjList, userTePref.time_expense_slip_proj_id) Then
                    userTePref.hasProjectID = True
                Else
                    userTePref.hasProjectID = False
                End If

                ' Any slipType value defaults the slip to Time; only "EXSLIP", in any case,
                ' switches it to Expense.
                If Not Page.Request.QueryString("slipType") Is Nothing Then
                    userTePref.time_expense_slip_type = "Time"

                    If Page.Request.QueryString("slipType").ToString().ToUpper() = "EXSLIP" Then
                        userTePref.time_expense_slip_type = "Expense"
                    End If
                End If
            End If

            ' Stores the modified structure copy back so the changes above persist.
            Session("UserTEPref") = userTePref

        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current session slip unless its completion image marks it as draft or billed, or
    ''' as approved with flag_approved = 1. After deletion the session slip is cleared and the view
    ''' falls back to TEDetail with "Time" saved as the page view.
    ''' </summary>
    Protected Sub LinkButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkdelete.Click
        Try
            If Not Session("_timeExpObj") Is Nothing Then
                Dim timeExp As Time_Expense = CType(Session("_timeExpObj"), Time_Expense)

                If timeExp.completion_image IsNot Nothing Then
                    If timeExp.completion_image.Trim().Contains("slip_draft") Then
                        Exit Sub
                    End If

                    If timeExp.completion_image.Trim().Contains("slip_billed") Then
                        Exit Sub
                    End If

                    ' An approved image alone does not block deletion; the approval flag must also
                    ' be 1.
                    If timeExp.completion_image.Trim().Contains("slip_approved") AndAlso timeExp.flag_approved = 1 Then
                        Exit Sub
                    End If
                End If

                Time_Expense.DeleteTE(timeExp.time_expense_id)
                Session("_timeExpObj") = Nothing
                pagename.Value = "TEDetail"
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.TimeExpense, "Time", "")
            End If

        Catch ex As Exception
            ' Rethrows with the original stack trace intact.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' With no project id, this returns the project of the user's most recently created slip,
    ''' considering only projects that have members. With a project id, it returns that id only if
    ''' the user is a member of the project, and single quotes in it are doubled.
    ''' </summary>
    Private Shared Function lf_CheckUserProject(senderPage As Page, userid As String, Optional projectid As String = "") As String
        Dim sql As String
        If String.IsNullOrEmpty(projectid.Trim()) Then
            sql = "select top (1) p.project_id from time_expense te " _
                & "inner join project p on p.project_id=te.project_id " _
                & " inner join project_member pm on pm.project_id=p.project_id " _
                & " where te.user_id='" & userid & "' " _
                & " order by te.create_date desc"
        Else
            sql = " SELECT Project_id FROM project_member WHERE project_member.project_id ='" & projectid.Trim().Replace("'", "''") & "' AND project_member.user_id ='" & userid & "'"
        End If
        Dim usrproject_id As String = gf_ExecuteQueryScalar(sql, CType(senderPage.Session("cnGlobal"), SqlConnection))
        ' A null scalar becomes an empty string so callers can TryParse it without a null check.
        If usrproject_id Is Nothing Then usrproject_id = String.Empty
        Return usrproject_id
    End Function

    ''' <summary>
    ''' Sets project_id from projctid, then copies the project's name, number and approval flag into
    ''' the slip, adding each field name to ParamFieldList. It returns True only when the project
    ''' row is found and nothing throws. An empty or malformed projctid makes the Guid constructor
    ''' throw, and the Catch turns that into False.
    ''' </summary>
    Public Shared Function gf_setProjectInfo(projctid As String, ByRef _timeexpobj As Time_Expense, ByRef ParamFieldList As ArrayList) As Boolean
        Dim projectInfoSet As Boolean = True
        Try
            If String.IsNullOrEmpty(projctid) OrElse Not Guid.TryParse(_timeexpobj.project_id.ToString(), _timeexpobj.project_id) Then
                _timeexpobj.project_id = Guid.Empty
                projectInfoSet = False
            End If
            _timeexpobj.project_id = New Guid(projctid)
            ParamFieldList.Add("project_id")
            Dim usrProjTbl As DataTable = TypeHelper.gf_GetDataTable("select isnull(flag_slip_approval,0) as flag_slip_approval,  project_Name,Project_Number from project where project_id='" & _timeexpobj.project_id.ToString() & "'")
            If usrProjTbl IsNot Nothing AndAlso usrProjTbl.Rows.Count > 0 Then
                _timeexpobj.clc_project_name = usrProjTbl(0)("project_Name").ToString()
                ParamFieldList.Add("clc_project_name")

                _timeexpobj.clc_project_number = usrProjTbl(0)("Project_Number").ToString()
                ParamFieldList.Add("clc_project_number")

                ' The query maps a null flag to 0, so only a stored 1 marks the slip as needing
                ' approval. The field name is listed in both branches.
                If (usrProjTbl(0)("flag_slip_approval") = 1) Then
                    _timeexpobj.clc_project_requires_approval = 1
                    ParamFieldList.Add("clc_project_requires_approval")
                Else
                    _timeexpobj.clc_project_requires_approval = 0
                    ParamFieldList.Add("clc_project_requires_approval")
                End If
            Else
                projectInfoSet = False
            End If
            Return projectInfoSet
        Catch ex As Exception
            projectInfoSet = False
            Return False
        Finally

            ' Finally runs after either return. When the lookup failed on a slip that is not New,
            ' its project name, number and approval flag are blanked and listed as changed fields.
            If Not projectInfoSet AndAlso _timeexpobj.State <> BoState.[New] Then


                _timeexpobj.clc_project_name = Nothing
                ParamFieldList.Add("clc_project_name")

                _timeexpobj.clc_project_number = Nothing
                ParamFieldList.Add("clc_project_number")

                _timeexpobj.clc_project_requires_approval = 0
                ParamFieldList.Add("clc_project_requires_approval")

            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns the session slip into a new record with a fresh id, cleared approval and current
    ''' timestamps. The created and modified user is set to the logged-in user, and the record is
    ''' saved through CreateUpdateTimeExpense. TEID then points the page at the copy; any exception
    ''' is swallowed.
    ''' </summary>
    Protected Sub lnkduplicate_Click(sender As Object, e As EventArgs) Handles Linkduplicate.Click
        Try
            ' Never assigned, so it holds Guid.Empty and is used to clear the invoice link.
            Dim uniqueid As Guid
            If Not Session("_timeExpObj") Is Nothing Then
                Dim timeExp As Time_Expense = CType(Session("_timeExpObj"), Time_Expense)
                If Not timeExp Is Nothing Then
                    timeExp.time_expense_id = Guid.NewGuid()
                    timeExp.flag_approved = 0

                    If timeExp.completion_image IsNot Nothing Then
                        ' Approved status is reset here first. Billed and draft markers are
                        ' handled below together with the invoice fields.
                        timeExp.completion_image = timeExp.completion_image.Replace("slip_approved.png", "slip_complete.png")
                    End If

                    timeExp.modify_date = DateTime.Now
                    timeExp.create_date = DateTime.Now
                    timeExp.qblinkid = ""

                    If Not Session("gs_user_id") Is Nothing Then
                        timeExp.created_by_id = New Guid(Session("gs_user_id").ToString())
                        timeExp.modified_by_id = timeExp.created_by_id
                    End If

                    ' A billed or draft copy becomes complete and loses its invoice data. For
                    ' example, "slip_billed.png" becomes "slip_complete.png", with invoiced amount
                    ' 0, an empty invoice number and an empty invoice id.
                    If timeExp.completion_image IsNot Nothing AndAlso (timeExp.completion_image.Contains("slip_billed.png") OrElse timeExp.completion_image.Contains("slip_draft.png")) Then
                        timeExp.completion_image = timeExp.completion_image.Replace("slip_billed.png", "slip_complete.png").Replace("slip_draft.png", "slip_complete.png")
                        timeExp.invoiced_amount = 0
                        timeExp.clc_invoice_number = ""
                        timeExp.invoice_id = uniqueid
                    End If

                    timeExp.CreateUpdateTimeExpense(False, True)

                End If
                Session("_timeExpObj") = timeExp
                TEID.Value = timeExp.time_expense_id.ToString
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gets the user's time and expense page setting.
    ''' </summary>
    ''' <param name="rpage">The page.</param>
    ''' <returns>UserTESetting.</returns>
    Public Shared Function gf_GetUserPrefSetting(ByRef rpage As Page, Optional ByVal sessionPref As Object = Nothing, Optional resetSession As Boolean = False) As UserTESetting
        ' Starts from a default structure so any swallowed exception still returns defaults. An
        ' explicit sessionPref takes precedence over the session copy. With both rpage and
        ' sessionPref Nothing, the session access throws and the defaults are returned.
        gf_GetUserPrefSetting = New UserTESetting
        Try
            ' The preferences are rebuilt when the caller asks for a reset or the session has
            ' none.
            If (resetSession OrElse (rpage IsNot Nothing AndAlso rpage.Session("UserTEPref") Is Nothing)) Then
                AOAjax.SetsettingforTimeExpesne(rpage)
            End If
            If Not sessionPref Is Nothing Then
                gf_GetUserPrefSetting = CType(sessionPref, UserTESetting)
            Else
                If Not rpage.Session("UserTEPref") Is Nothing Then
                    gf_GetUserPrefSetting = CType(rpage.Session("UserTEPref"), UserTESetting)
                End If
            End If
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' The update group is shown only for the ENTERPRISE product flavor, compared
    ''' case-insensitively.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If TimeLockRegLic.gs_ProdFlavorFullName.ToUpper() <> "ENTERPRISE" Then
            divUpdateGroup.Visible = False
        End If
    End Sub
End Class
