' Lets a client administrator view and save default user preferences: a Skype flag, four currency
' rates, which users get update-patch notifications, and the current user's event-reminder
' settings. Page_Load checks the session, then fills the controls from the database and settings
' store on the first request only. Saving runs through cmdSave_Click, which lnkSave_Click also
' calls. Currency text boxes are unformatted before parsing and reformatted in PreRender on every
' request.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UsersDefaults
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'PREVENT USER FROM PRESSING BACK BUTTON AFTER SIGNING OFF
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        'end
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        If Not IsPostBack Then
            hdnDecimalSeparator.Value = AOCulture.gf_getDecimalSeparator() 'Set decimal separator globally in hidden field so that we can use it in javascript check for amount
            fp_fillControls()

            ' In HOST mode the patch-notification summary and its label are hidden, although the
            ' grid is still filled.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                txtRemindersFor.Visible = False
                lblPatchUpdate.Visible = False 'Hide Patch notification option from client admin if Hosted
            End If


        End If

        If Not IsPostBack Then 'Make a page view entry in user journal
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Defaults:UsersDefaults", "")
        End If
        ' Runs on postbacks too, so the date and currency info is added on every request.
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub
    Private Sub fp_fillControls()

        Dim SQL As String
        Dim dtData As DataTable
        Dim drRows() As DataRow
        Dim dr As DataRow
        Dim s As String

        'USER DEAFAULT SQL ----------

        SQL = "SELECT * FROM preferences_user_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ' Only the first row for the client is read, and fields are set only when a row exists.
        dtData = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), SQL)
        If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
            chkUseSkype.Checked = CBool(dtData.Rows(0).Item("use_skype"))
            ' Appending "" turns a DBNull value into an empty string instead of throwing.
            txtChargeRate.Text = dtData.Rows(0).Item("charge_rate") & ""
            txtCostRate.Text = dtData.Rows(0).Item("cost_rate") & ""
            txtDPESalary.Text = dtData.Rows(0).Item("dpe_salary") & ""
            txtDSESalary.Text = dtData.Rows(0).Item("dse_salary") & ""
        End If

        ' user grid data-----

        SQL = "SELECT user_logon, user_id, 0 AS cSEL FROM [user_table] u " & _
           "WHERE u.ol_client_id = 1 AND u.is_licensed = 1 AND u.status = 'Active' " & _
           "ORDER BY u.user_logon;"
        ' Each user starts with cSEL = 0 and is marked later if the saved list contains it.
        dtData = gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), SQL)
        If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then

            'to get selected users of patch update
            s = gf_GetSettings("", "UsersForUpdatePatchNotification", "", "String") ' gret selected ids as user selected users for patch
            ' The saved list joins ids with Chr(254); "5" Chr(254) "9" becomes "'5','9'" for the
            ' IN filter. user_id is converted to string so it matches these quoted values.
            If Not s.Trim = "" Then
                s = "'" & s & "'"
                s = s.Replace(Chr(254), "','")
                drRows = dtData.Select("Convert(user_id, 'System.String') IN (" & s & ")")
                If Not drRows Is Nothing AndAlso drRows.Count > 0 Then
                    For Each dr In drRows
                        dr.BeginEdit()
                        dr("cSEL") = 1
                        dr.EndEdit()
                    Next
                    ' Commits the cSEL edits so the grid binds to the updated values.
                    dtData.AcceptChanges()
                End If
            End If

            gridUsersForNotification.DataSource = dtData
            gridUsersForNotification.DataBind()

            ' With no user marked, the summary reads "All Users" and the hidden count is left
            ' unchanged.
            If dtData.Select("cSEL <> 0").Length = 0 Then
                txtRemindersFor.Text = "All Users"
            Else
                txtRemindersFor.Text = dtData.Select("cSEL <> 0").Length & " Selected"
                CountHiddenField.Value = dtData.Select("cSEL <> 0").Length
            End If
        End If

        ' The keys are per user, prefixed with the user id, and default to 15 minutes and not-off.
        txtEventNotify.Text = gf_GetSettings("", Session("gs_user_id") & "_EventNotificationMinutes", 15, "String")
        chkEventNotify.Checked = gf_GetSettings("", Session("gs_user_id") & "_EventNotificationOff", False, "String")

    End Sub
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        ' Currency formatting is removed first so CDbl can parse the raw numbers; Page_PreRender
        ' applies it again afterwards.
        AOCulture.gf_RemoveFormat(AOCulture.Format.Currency, txtChargeRate, txtCostRate, txtDPESalary, txtDSESalary)

        Dim uud As New preferences_user_defaults
        uud.use_skype = chkUseSkype.Checked

        ' A blank box leaves that property unset on the new object.
        If txtChargeRate.Text <> "" Then uud.charge_rate = CDbl(txtChargeRate.Text)
        If txtCostRate.Text <> "" Then uud.cost_rate = CDbl(txtCostRate.Text)
        If txtDPESalary.Text <> "" Then uud.dpe_salary = CDbl(txtDPESalary.Text)
        If txtDSESalary.Text <> "" Then uud.dse_salary = CDbl(txtDSESalary.Text)

        Dim sqlquery As String
        sqlquery = "SELECT preferences_user_default_id FROM preferences_user_defaults WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
        ' An empty scalar result means the client has no row yet, so a new row is inserted with a
        ' fresh GUID. Otherwise the returned id is parsed and that row is updated.
        sqlquery = mdlData.gf_ExecuteQueryScalar(sqlquery, DirectCast(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If sqlquery = "" Then
            uud.ol_client_id = CInt(Session("gs_ol_client"))
            uud.preferences_user_default_id = Guid.NewGuid()
            uud.Insert_preferences_user_defaults()
        Else ' update
            uud.Update_preferences_user_defaults(Guid.Parse(sqlquery))
        End If

        ''''  ' TO UPDATE PATCH NOTIFICAITON USERS AND CATEGORY WISE SETTINGS ----------------
        'IE 5825    'Save Selected users for Update Patch Notification
        Dim s As String = ""
        If gridUsersForNotification.Items.Count > 0 Then
            For Each dItem As DataGridItem In gridUsersForNotification.Items
                ' Cell 2 holds the user id. Selected ids 5 and 9 give "5" Chr(254) "9" Chr(254),
                ' and the final separator is trimmed. With nothing selected, an empty string is
                ' saved, and fp_fillControls reads that as all users.
                If CType(dItem.FindControl("chkSelect"), CheckBox).Checked Then
                    s = s & dItem.Cells(2).Text & Chr(254)
                End If
            Next
            If Len(s) > 0 Then s = s.Substring(0, Len(s) - 1)
        End If
        ' The summary text comes from the hidden count field, not from the grid selection built
        ' above.
        If CountHiddenField.Value = 0 Then
            txtRemindersFor.Text = "All Users"
        Else
            txtRemindersFor.Text = CountHiddenField.Value & " Selected"
        End If
        gf_WriteSettings("", "UsersForUpdatePatchNotification", s)
        '''' end

        gf_WriteSettings("", Session("gs_user_id") & "_EventNotificationMinutes", IIf(IsNumeric(txtEventNotify.Text), txtEventNotify.Text, 15))
        ' The minutes value is stored only if it is numeric and otherwise falls back to 15.
        gf_WriteSettings("", Session("gs_user_id") & "_EventNotificationOff", chkEventNotify.Checked)

    End Sub
    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' The sender and event arguments are not used by cmdSave_Click, so Nothing is passed for
        ' both.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        ' Setting the hidden buffer state back to "0" after the save is part of what the client
        ' script sees.
        hdnBufferState.Value = "0"
    End Sub
    Private Sub Page_PreRender(sender As System.Object, e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after the click handlers, so the rates are formatted again before they
        ' are rendered.
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, txtChargeRate, txtCostRate, txtDPESalary, txtDSESalary)
    End Sub

End Class
