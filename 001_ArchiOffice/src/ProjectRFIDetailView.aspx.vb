Imports System.Web
Imports System.Data.SqlClient
Imports AOSecurity
Imports AOLogs
Imports System.Web.UI
Public Class ProjectRFIDetailView
	Inherits Page

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Continues only while the session's stored ID equals the current SessionID; otherwise it
        ' writes the expiry message and ends the response, so nothing below runs for an expired
        ' session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        hdnAOMode.Value = CStr(Session.Item("Mode"))
        Try
            Session("_currwindowLog") = "pnlRFI"

            If IsPostBack = False Then

                ' Keeps the stored project context (pid, pnum, pname) only when the page was
                ' opened from a project view through either Page or LogPage; any other caller
                ' clears it.
                If Not (Request.QueryString("Page") = "Project" Or Request.QueryString("LogPage") = "Project") Then
                    Session("pid") = Nothing
                    Session("pnum") = Nothing
                    Session("pname") = Nothing
                End If
                ' Slot 3 of the security array governs deleting an RFI the user created, and slot
                ' 4 governs deleting anyone else's; LnkDel_Click re-checks the same two slots on
                ' the server.
                Session("RFISec") = gf_getSecurity(SecModules.RFIs)
                Dim isCreator As Boolean = fp_IsRFICreator(Request.QueryString("RFI_ID"))
                ' Only a creator whose slot 3 is 0 gets "false"; for example, a non-creator always
                ' gets "true" here, and their right is decided by hdnDelRfiall instead.
                If Session("RFISec")(3) = 0 And isCreator Then
                    hdnDelRfi.Value = "false"
                Else
                    hdnDelRfi.Value = "true"
                End If
                If Session("RFISec")(4) = 0 And Not isCreator Then
                    hdnDelRfiall.Value = "false"
                Else
                    hdnDelRfiall.Value = "true"
                End If

                ' The RFI id is kept in ViewState, in Session and in hdn_RFIID; LnkDel_Click and
                ' the filter handler read the hidden field rather than the query string.
                Me.ViewState.Item("RFI_ID") = Request.QueryString("RFI_ID")
                Session("RFI_ID") = Request.QueryString("RFI_ID")
                hdn_RFIID.Value = CStr(ViewState("RFI_ID"))

                ' The query string wins over the session's project; when both are absent, the
                ' value becomes "", so the ToString calls in the startup scripts never meet
                ' Nothing.
                If (Request.QueryString("Project_ID") <> Nothing) Then
                    Me.ViewState.Item("Project_ID") = Request.QueryString("Project_ID")
                Else
                    Me.ViewState.Item("Project_ID") = Session("pid")
                End If

                If (Me.ViewState.Item("Project_ID") Is Nothing) Then
                    Me.ViewState.Item("Project_ID") = ""
                End If

                ' The grid is filled before oldProjectId may replace Session("pid"), so it lists
                ' the project resolved above.
                fp_FillGridRFI()

                If Request.QueryString("oldProjectId") <> Nothing Then
                    Session("pid") = Request.QueryString("oldProjectId")
                    Session("new_pid") = Request.QueryString("newProjectId")
                End If

                ' Concatenating with "" turns Nothing into "", and VB compares Nothing equal to
                ' "", so a missing id and an empty id both end up as String.Empty.
                If (Me.ViewState.Item("RFI_ID") & "" = Nothing) Then
                    Me.ViewState.Item("RFI_ID") = String.Empty
                End If

                If Request.QueryString("LogPage") = "Project" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                ElseIf Request.QueryString("LogPage") = "Contact" Then
                    Session("CancelTo") = "&cancel=" & Request.QueryString("cancel")
                End If

                ' Both ids are JavaScript-encoded before they go into the RefreshbottomGrid call,
                ' so a quote in either value cannot end the script string.
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "_func", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Me.ViewState.Item("Project_ID").ToString) + "','" + HttpUtility.JavaScriptStringEncode(Me.ViewState.Item("RFI_ID").ToString) + "')", True)

            End If
            AOCulture.gf_AddDateFormatInfo(Me)
        Catch ex As Exception

        End Try

        ' Set the start and end date boxes' format from the Date pattern in the hidden fields
        AOCulture.gf_AddDateFormatInfo(Me)
        If Page.IsPostBack Then
            ' The left date boxes format their values only on focus out
            AOCulture.gf_RemoveFormat(AOCulture.Format.Date, txtfilterRFIFrom, txtfilterRFITo)
        End If

    End Sub

	Protected Sub LnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkDel.Click
		Dim rfi As New rfi
		Dim eventClass As New clsEvents
		Dim rfiproj As New rfi_project
		Dim rfiContact As New rfi_contact

		Dim rfiID As String = hdn_RFIID.Value
		' Delete rights follow the same rules as the delete flags of the page
		Dim isCreator As Boolean = fp_IsRFICreator(rfiID)
		' Returns without any message when the user lacks the right; for example, a creator with
		' slot 3 equal to 0 is stopped even if slot 4 is 1.
		If (isCreator AndAlso Session("RFISec")(3) = 0) OrElse (Not isCreator AndAlso Session("RFISec")(4) = 0) Then Exit Sub
		eventClass.DeleteEntry(Session.Item("event_ID"))
		' Guid.Parse throws on a non-GUID hidden value, and nothing here catches it; the event
		' entry above is deleted first.
		rfi.Delete_rfi(Guid.Parse(rfiID))
		rfiproj.Delete_rfi_project(Guid.Parse(rfiID))
		rfiContact.Delete_rfi_contact(Guid.Parse(rfiID))
		' Closes the popup and asks the opener to refresh its RFI list; the try block covers a
		' missing or closed opener.
		ScriptManager.RegisterStartupScript(Me, Me.GetType, "closeme", "window.close();try{window.opener.window.refreshPage('RFI');}catch(e){}", True)
	End Sub

	''' <summary>True when the RFI of the id was created by the logged-in user (read from the rfi row).</summary>
	Private Function fp_IsRFICreator(ByVal rfiID As String) As Boolean
		Dim id As Guid
		' The "" concatenation makes a Nothing id parse as false, so an unparsable id such as
		' "abc" counts as not created by the user.
		Return Guid.TryParse(rfiID & "", id) AndAlso LorleNia.Security.gf_IsCreator("rfi", "rfi_id", id)
	End Function

	Private Sub fp_FillGridRFI()
		Try
			Dim projid As String = CStr(Me.ViewState.Item("Project_ID"))
			' An empty value, the grid's "&nbsp;" placeholder and the empty GUID all mean "no
			' project", which leaves out the WHERE clause and lists RFIs of every project.
			If projid = Nothing Or projid = "&nbsp;" Or projid = Guid.Empty.ToString Then
				projid = ""
			End If
			Dim strsql As String
			strsql = "SELECT  r.rfi_id,r.create_date,"

			strsql = strsql & "ut.clc_user_name,"

			strsql = strsql & "r.description from rfi r "

			strsql = strsql & " LEFT OUTER JOIN [user_table] ut on r.created_by_id = ut.user_id "

			strsql = strsql & " LEFT OUTER join rfi_project rp on r.rfi_id = rp.rfi_id "

			If projid.Trim <> "" Then
				strsql = strsql & " WHERE rp.project_id='" & projid.Replace("'", "''") & "'"
			End If
			' The date range applies only when both boxes are filled; one date alone is ignored.
			' It joins with AND after a project filter and with WHERE otherwise.
			If txtfilterRFIFrom.Text <> String.Empty Then
				If txtfilterRFITo.Text <> String.Empty Then
					Dim fromDateText As String = txtfilterRFIFrom.Text.Trim.Replace("'", "''")
					Dim toDateText As String = txtfilterRFITo.Text.Trim.Replace("'", "''")
					If projid.Trim <> "" Then
						strsql = strsql & " AND r.create_date BETWEEN " & "'" & fromDateText & "' AND '" & toDateText & "'"
					Else
						strsql = strsql & " WHERE r.create_date BETWEEN " & "'" & fromDateText & "' AND '" & toDateText & "'"
					End If
				End If
			End If
			' Rows come back oldest first.
			strsql = strsql & "ORDER BY  r.create_date Asc;"

			Dim dt As New DataTable
			' Uses the connection held in the session under "cnGlobal".
			Dim sqlconnect As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
			dt = gf_GetDataTable2(sqlconnect, strsql)

			gridRFI.DataSource = dt
			gridRFI.DataBind()
			dt.Dispose()
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Both date boxes share this handler, so changing either one refills the grid and refreshes
	''' the lower grid for the RFI in hdn_RFIID.
	''' </summary>
	Private Sub txtfilterRFITo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtfilterRFITo.TextChanged, txtfilterRFIFrom.TextChanged
		fp_FillGridRFI()
		ScriptManager.RegisterStartupScript(Me, Me.GetType, "_func2", "RefreshbottomGrid('" + HttpUtility.JavaScriptStringEncode(Me.ViewState.Item("Project_ID").ToString) + "','" + HttpUtility.JavaScriptStringEncode(hdn_RFIID.Value) + "')", True)
	End Sub

	Private Sub ProjectRFIDetailView_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
		'=============================================================
		' This is to correct the return URL when editing aborts and 
		' is routed back to the current LogPage (Project vs Contact)
		'-------------------------------------------------------------
		If Not (Request.QueryString("FromList") Is Nothing) Then
			' A request from the RFI list also carries requestFrom, so an aborted edit returns to
			' that list and not only to the LogPage.
			hdnModule.Value = "?page=" & Request.QueryString("LogPage") & "&requestFrom=../ListForms/RFIList.aspx"
		ElseIf Not (Request.QueryString("LogPage") Is Nothing) Then
			hdnModule.Value = "?page=" & Request.QueryString("LogPage")
		End If

        ' Show the filter dates in the user's date format
        AOCulture.gf_ApplyFormat(AOCulture.Format.Date, txtfilterRFIFrom, txtfilterRFITo)
    End Sub

End Class
