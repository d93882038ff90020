Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Lets a user edit a contact-name display format built from placeholders such as {firstname},
''' {lastname}, {first-initial}, {last-initial} and {middle-initial}, and can apply it to every
''' contact of the current client. Page_Load first checks the session, then sends the signed-in
''' user's name parts to the browser in a script array st, and on first load fills the format
''' textbox from the stored locale preference. Saving inserts or updates that preference row
''' depending on whether a preferences_locale_id already exists, and deleting blanks the stored
''' format. btnUpdate_Click saves the format first if it was changed, then rewrites
''' clc_contact_name_display for each contact row.
''' </summary>
Public Class ContactFormats
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") no longer matches the current SessionID, the expiry message is
        ' written and Response.End stops the request, so nothing below it runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Runs on every request because the script block must be registered again on each
        ' postback; only the query inside it is limited to the first load.
        fp_FillArray()
        If Not IsPostBack Then
            fp_fillControls()

        End If
        ' The page view is recorded only on the first GET, not on postbacks.
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Formats:ContactFormats", "")
        End If
    End Sub


    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        Dim ld_Table As New preferences_locale
        Dim ls_PreferencePreferencesId As String
        ld_Table.contact_name_display_format = txtContactNameFormat.Text
        ls_PreferencePreferencesId = gf_GetPreferenceLocaleValue("preferences_locale_id")
        ' An empty id means the client has no preference row yet, so a new row is inserted with a
        ' fresh Guid and the session's client id; otherwise the existing row is updated by its id.
        If ls_PreferencePreferencesId = "" Then
            ld_Table.ol_client_id = CInt(Session("gs_ol_client"))
            ld_Table.preferences_locale_id = Guid.NewGuid
            ld_Table.Insert_preferences_locale()
        Else
            ld_Table.Update_preferences_locale(Guid.Parse(ls_PreferencePreferencesId))
        End If
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' Reuses the image-button handler; cmdSave_Click never reads its arguments, so passing
        ' Nothing works.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Sub btnDeleteContactFormat_Click(sender As Object, e As ImageClickEventArgs) Handles btnDeleteContactFormat.Click
        Dim ld_Table As New preferences_locale
        Dim ls_PreferencePreferencesId As String
        ld_Table.contact_name_display_format = ""
        ls_PreferencePreferencesId = gf_GetPreferenceLocaleValue("preferences_locale_id")
        ' With no preference row there is nothing to blank, so only the two textboxes are cleared.
        If ls_PreferencePreferencesId <> "" Then
            ld_Table.Update_preferences_locale(Guid.Parse(ls_PreferencePreferencesId))
        End If
        txtContactNameFormat.Text = ""
        txtSample.Text = ""


    End Sub

    Private Sub fp_fillControls()
        Dim ls_contactNameFormat As String
        ls_contactNameFormat = gf_GetPreferenceLocaleValue("contact_name_display_format")
        If ls_contactNameFormat <> "" Then
            ' Angle brackets in the stored format are shown as braces, so "<lastname>,
            ' <firstname>" appears as "{lastname}, {firstname}".
            txtContactNameFormat.Text = ls_contactNameFormat.Replace("<", "{").Replace(">", "}")
        End If
    End Sub

    Private Sub fp_FillArray()
        Dim ls_SQL As String
        Dim ldt_current_user As DataTable
        If Not IsPostBack Then
            ls_SQL = "SELECT first_name, middle_initial, last_name FROM contact INNER JOIN [user_table]"
            ls_SQL += " ON [user_table].contact_id = contact.contact_id "
            ls_SQL += " WHERE [user_table].[user_id] = '" & Replace(CStr(Session("gs_user_id")), "'", "''") & "' AND contact.ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "';"
            ' The user's name row is cached in Session("ldt_User") so that postbacks rebuild the
            ' script without querying again.
            Session("ldt_User") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_SQL)
        End If
        ldt_current_user = CType(Session("ldt_User"), DataTable)
        Dim sb As New System.Text.StringBuilder()
        sb.Append("<script type='text/javascript'> " & vbNewLine)
        sb.Append("var st=new Array();" & vbNewLine)
        ' Slots 1 to 5 hold the first initial, first name, middle initial, last name and last
        ' initial. The initials are set only for non-blank names, because Substring(0, 1) on an
        ' empty string would throw. Without a user row, all five slots are empty strings.
        If Not ldt_current_user Is Nothing AndAlso ldt_current_user.Rows.Count() > 0 Then
            If ldt_current_user.Rows(0)("first_name").ToString().Trim() <> "" Then
                sb.AppendFormat("st[1] = '{0}';" & vbNewLine, HttpUtility.JavaScriptStringEncode(ldt_current_user.Rows(0)("first_name").ToString().Substring(0, 1)))
            End If
            ' JavaScriptStringEncode keeps quotes in a name from ending the single-quoted
            ' JavaScript literal.
            sb.AppendFormat("st[2] = '{0}';" & vbNewLine, HttpUtility.JavaScriptStringEncode(ldt_current_user.Rows(0)("first_name").ToString()))
            sb.AppendFormat("st[3] = '{0}';" & vbNewLine, HttpUtility.JavaScriptStringEncode(ldt_current_user.Rows(0)("middle_initial").ToString()))
            sb.AppendFormat("st[4] = '{0}';" & vbNewLine, HttpUtility.JavaScriptStringEncode(ldt_current_user.Rows(0)("last_name").ToString()))
            If ldt_current_user.Rows(0)("last_name").ToString().Trim() <> "" Then
                sb.AppendFormat("st[5] = '{0}';" & vbNewLine, HttpUtility.JavaScriptStringEncode(ldt_current_user.Rows(0)("last_name").ToString().Substring(0, 1)))
            End If
        Else
            sb.AppendFormat("st[1] = '{0}';" & vbNewLine, "")
            sb.AppendFormat("st[2] = '{0}';" & vbNewLine, "")
            sb.AppendFormat("st[3] = '{0}';" & vbNewLine, "")
            sb.AppendFormat("st[4] = '{0}';" & vbNewLine, "")
            sb.AppendFormat("st[5] = '{0}';" & vbNewLine, "")
        End If
        sb.Append("</script>" & vbNewLine)
        ClientScript.RegisterClientScriptBlock(Me.[GetType](), "sbArray", sb.ToString())
    End Sub

    Protected Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim str As String = ""
        Dim lsFirstName As String = ""
        Dim lsFirstNameInitial As String = ""
        Dim lslastNameInitial As String = ""
        Dim lsLastName As String = ""
        Dim lsMiddleInitial As String = ""
        Dim lsFinalContactName As String = ""
        Dim dscontact As New DataSet
        Dim select_command As String
        Dim FormatedContactName As String
        FormatedContactName = gf_GetPreferenceLocaleValue("contact_name_display_format")
        ' Treats a Nothing preference value as an empty format.
        str = If(FormatedContactName, "")
        ' A format that differs from the stored one is saved first, so the stored preference
        ' matches what gets applied to the contacts.
        If str <> txtContactNameFormat.Text Then
            lnkSave_Click(Nothing, Nothing)
            str = txtContactNameFormat.Text
        End If
        ' A blank format falls back to the first name alone.
        If str.Trim() = "" Then str = "{firstname}"
        select_command = "SELECT contact_id,contact_name, first_name, last_name,middle_initial, clc_contact_name_display FROM contact"
        select_command += " WHERE ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & "'"
        Dim da As New SqlDataAdapter(select_command, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        da.Fill(dscontact)
        ' The builder derives the UPDATE command from the SELECT, which returns contact_id, so
        ' that da.Update can write changed rows back.
        Dim cb As New SqlCommandBuilder(da)
        ' Example: with the format "{lastname}, {firstname}", last name "Lee" and an empty first
        ' name, the result is "Lee, ". Trim turns it into "Lee,", and the trailing comma is then
        ' removed, giving "Lee". Only one comma, at one end, is stripped.
        For Each dr In dscontact.Tables(0).Rows
            lsFinalContactName = str
            If dr("first_name").ToString() <> "" Then
                lsFirstName = dr("first_name").ToString()
                ' ElementAt(0) yields a Char, which is stored as a one-character string.
                lsFirstNameInitial = dr("first_name").ToString().ElementAt(0)
            End If
            If dr("middle_initial").ToString() <> "" Then
                lsMiddleInitial = dr("middle_initial")
            End If
            If dr("last_name").ToString() <> "" Then
                lsLastName = dr("last_name").ToString()
                lslastNameInitial = dr("last_name").ToString().ElementAt(0)
            End If
            lsFinalContactName = lsFinalContactName.Replace("{firstname}", lsFirstName)
            lsFinalContactName = lsFinalContactName.Replace("{lastname}", lsLastName)
            lsFinalContactName = lsFinalContactName.Replace("{first-initial}", lsFirstNameInitial)
            lsFinalContactName = lsFinalContactName.Replace("{last-initial}", lslastNameInitial)
            lsFinalContactName = lsFinalContactName.Replace("{middle-initial}", lsMiddleInitial)
            lsFinalContactName = lsFinalContactName.Trim()
            If (lsFinalContactName.StartsWith(",")) Then
                lsFinalContactName = lsFinalContactName.Substring(1)
            ElseIf lsFinalContactName.EndsWith(",") Then
                lsFinalContactName = lsFinalContactName.Substring(0, lsFinalContactName.Length - 1)
            End If
            dr("clc_contact_name_display") = lsFinalContactName
            ' Update runs once per row, so every contact's change is written as the loop goes
            ' rather than in one batch at the end.
            da.Update(dscontact)
            ' The name parts are reset so that a contact with empty fields does not inherit the
            ' previous contact's values.
            lsFirstName = ""
            lsFirstNameInitial = ""
            lslastNameInitial = ""
            lsLastName = ""
            lsMiddleInitial = ""

        Next

    End Sub
End Class
