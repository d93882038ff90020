Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports LorleNia.Security
Imports System.Text
Imports ArchiTimeBL
Imports AOTimeLockNet64

Partial Class UsersFormats
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the stored session ID no longer matches the current session, the expiry message is
        ' written and Response.End stops the request, so nothing below runs for a stale session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' This runs on every request, postbacks included, because the client script block has to
        ' be registered again on each render; only the database read inside it is limited to the
        ' first load.
        fp_FillArray()
        If Not IsPostBack Then
            ' The textbox is filled only on first load, so that text the user typed and posted
            ' back is not replaced by the stored value.
            fp_fillControls()
        End If
        If Not IsPostBack Then AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Formats:UsersFormats", "")

    End Sub
    Private Sub fp_fillControls()
        Dim ls_NameFormat As String
        ls_NameFormat = gf_GetPreferenceLocaleValue("user_name_display_format")
        If ls_NameFormat <> "" Then
            ' The stored format uses angle brackets and the textbox shows curly braces; for
            ' example "<lastname>, <firstname>" is shown as "{lastname}, {firstname}".
            Me.txtUserNameFormat.Text = ls_NameFormat.Replace("<", "{").Replace(">", "}")
        End If

    End Sub
    Private Sub fp_FillArray()
        Dim ls_query As String
        Dim ldt_User As DataTable

        If Not IsPostBack Then


            ' The current user's name row is read once, with single quotes in the user id doubled,
            ' and cached in Session("ldt_User") so that later postbacks reuse it without a query.
            ls_query = "SELECT first_name, middle_initial, last_name FROM contact INNER JOIN [user_table]"
            ls_query += " ON [user_table].contact_id = contact.contact_id "
            ls_query += " WHERE [user_table].[user_id] = '" & _
                        Replace(CStr(Session("gs_user_id")), "'", "''") & "';"
            Session("ldt_User") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), ls_query)
        End If

        ldt_User = CType(Session("ldt_User"), DataTable)

        Dim sb As New StringBuilder
        sb.Append("<script type='text/javascript'> " + vbCrLf)
        sb.Append("var st=new Array();" + vbCrLf)
        ' Slots 1 to 5 hold the first initial, first name, middle initial, last initial and last
        ' name. For first name "Ada", st[1] is 'A' and st[2] is 'Ada'. An empty field leaves its
        ' slots unset, while a missing row sets all five to empty strings.
        If Not ldt_User Is Nothing AndAlso ldt_User.Rows.Count > 0 Then
            If ldt_User.Rows(0).Item("first_name").ToString() <> "" Then
                sb.AppendFormat("st[1] = '{0}';" + vbCrLf, HttpUtility.JavaScriptStringEncode(ldt_User.Rows(0).Item("first_name").ToString().Substring(0, 1)))
                sb.AppendFormat("st[2] = '{0}';" + vbCrLf, HttpUtility.JavaScriptStringEncode(ldt_User.Rows(0).Item("first_name").ToString()))
            End If
            If ldt_User.Rows(0).Item("middle_initial").ToString() <> "" Then sb.AppendFormat("st[3] = '{0}';" + vbCrLf, HttpUtility.JavaScriptStringEncode(ldt_User.Rows(0).Item("middle_initial").ToString()))
            If ldt_User.Rows(0).Item("last_name").ToString() <> "" Then
                sb.AppendFormat("st[4] = '{0}';" + vbCrLf, HttpUtility.JavaScriptStringEncode(ldt_User.Rows(0).Item("last_name").ToString().Substring(0, 1)))
                sb.AppendFormat("st[5] = '{0}';" + vbCrLf, HttpUtility.JavaScriptStringEncode(ldt_User.Rows(0).Item("last_name").ToString()))
            End If
        Else
            sb.AppendFormat("st[1] = '{0}';" + vbCrLf, "")
            sb.AppendFormat("st[2] = '{0}';" + vbCrLf, "")
            sb.AppendFormat("st[3] = '{0}';" + vbCrLf, "")
            sb.AppendFormat("st[4] = '{0}';" + vbCrLf, "")
            sb.AppendFormat("st[5] = '{0}';" + vbCrLf, "")
        End If
        sb.Append("</script>" + vbCrLf)

        ' The block is registered under the page type with the key "sbArray", so it is emitted
        ' once per request.
        Me.ClientScript.RegisterClientScriptBlock(Me.GetType(), "sbArray", sb.ToString())
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim lobj_pref As New preferences_locale
        lobj_pref.user_name_display_format = Me.txtUserNameFormat.Text

        Dim ls_PrefLocaleID As String = ""
        ls_PrefLocaleID = gf_GetPreferenceLocaleValue("preferences_locale_id")

        ' With no stored preference ID, a new locale row is inserted with a fresh GUID and the
        ' session's client ID. Otherwise the existing row is updated, and Guid.Parse throws if the
        ' stored ID is not a GUID.
        If ls_PrefLocaleID = "" Then
            lobj_pref.ol_client_id = Session("gs_ol_client")
            lobj_pref.preferences_locale_id = Guid.NewGuid
            lobj_pref.Insert_preferences_locale()
        Else
            lobj_pref.Update_preferences_locale(Guid.Parse(ls_PrefLocaleID))
        End If

    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The save handler is reused with Nothing arguments, since it reads only the textbox and
        ' session. The success message and the hdnBufferState reset to "0" follow the save.
        cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)

        Me.hdnBufferState.Value = "0"

    End Sub

    Private Sub btnDeleteUSerFormat_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteUSerFormat.Click

        Dim lobj_pref As New preferences_locale
        lobj_pref.user_name_display_format = ""

        Dim ls_PrefLocaleID As String = ""
        ls_PrefLocaleID = gf_GetPreferenceLocaleValue("preferences_locale_id")

        ' The format is cleared only when a preference row already exists, because no row is
        ' inserted here. The textbox and the sample are emptied either way.
        If ls_PrefLocaleID <> "" Then
            lobj_pref.Update_preferences_locale(Guid.Parse(ls_PrefLocaleID))
        End If

        Me.txtUserNameFormat.Text = ""
        Me.txtSample.Text = ""

    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim ls_FNameFromat As String = ""
        Dim ls_LNameFormat As String = ""
        Dim ls_FName As String = ""
        Dim ls_LName As String = ""
        Dim ls_LinitName As String = ""
        Dim ls_FInitName As String = ""
        Dim ls_MInitName As String = ""
        Dim li_UserName As New System.Data.DataSet

        ls_FNameFromat = gf_GetPreferenceLocaleValue("user_name_display_format")

        ' A format that differs from the stored one is saved first through lnkSave_Click, which
        ' also shows the saved message, and the textbox value then becomes the template.
        If ls_FNameFromat <> Me.txtUserNameFormat.Text Then
            lnkSave_Click(Nothing, Nothing)
            ls_FNameFromat = Me.txtUserNameFormat.Text
        End If



        ' A blank template falls back to "{firstname}", so every user still gets a name built.
        If ls_FNameFromat.Trim = "" Then
            ls_FNameFromat = "{firstname}"
        End If
        ' Every user joined to a contact is loaded, and each one's clc_user_name is rebuilt from
        ' the same template.
        Dim lda_cust As New SqlDataAdapter( _
        "SELECT U.user_id,clc_user_name, first_name, last_name,middle_initial, is_deleted FROM contact C INNER JOIN user_table U ON C.user_id = U.user_id ORDER BY U.user_id ASC", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        lda_cust.Fill(li_UserName)

        For Each foundRow As Data.DataRow In li_UserName.Tables(0).Rows
            ' The template is copied fresh for each row. The name parts are cleared at the bottom
            ' of the loop, so an empty field does not carry a value over from the previous user.
            ls_LNameFormat = ls_FNameFromat
            If foundRow("first_name").ToString <> "" Then
                ls_FName = foundRow("first_name").ToString
                ls_FInitName = foundRow("first_name").ToString.ElementAt(0)
            End If
            If foundRow("middle_initial").ToString <> "" Then
                ls_MInitName = foundRow("middle_initial")
            End If
            If foundRow("last_name").ToString <> "" Then
                ls_LName = foundRow("last_name").ToString
                ls_LinitName = foundRow("last_name").ToString.ElementAt(0)
            End If

            ' Only these five tokens are replaced, and any other text stays literally. Example:
            ' "{lastname}, {first-initial}" with Smith and John gives "Smith, J".
            ls_LNameFormat = ls_LNameFormat.Replace("{firstname}", ls_FName)
            ls_LNameFormat = ls_LNameFormat.Replace("{lastname}", ls_LName)
            ls_LNameFormat = ls_LNameFormat.Replace("{first-initial}", ls_FInitName)
            ls_LNameFormat = ls_LNameFormat.Replace("{last-initial}", ls_LinitName)
            ls_LNameFormat = ls_LNameFormat.Replace("{middle-initial}", ls_MInitName)
            ls_LNameFormat = ls_LNameFormat.Trim

            ' Only one comma is removed, either leading or trailing. With an empty last name, ",
            ' J" becomes " J", and the leading space remains because no trim follows.
            If ls_LNameFormat.StartsWith(",") Then
                ls_LNameFormat = ls_LNameFormat.Substring(1)
            ElseIf ls_LNameFormat.EndsWith(",") Then
                ls_LNameFormat = ls_LNameFormat.Substring(0, ls_LNameFormat.Length - 1)
            End If

            ' A result that is blank after trimming leaves the user's existing clc_user_name
            ' unchanged, and quotes are doubled in both the name and the ID.
            If ls_LNameFormat.Trim <> "" Then
                gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "UPDATE user_table SET clc_user_name = '" & ls_LNameFormat.Replace("'", "''") & "' WHERE user_id = '" & foundRow("user_id").ToString.Replace("'", "''") & "'")
            End If
            ls_FName = ""
            ls_FInitName = ""
            ls_LName = ""
            ls_LinitName = ""
            ls_MInitName = ""

        Next

    End Sub
End Class
