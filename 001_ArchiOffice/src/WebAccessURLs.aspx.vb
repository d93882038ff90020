Imports ArchiOffice.TimeLock
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Partial Class WebAccessURLs
    Inherits System.Web.UI.Page

#Region "Declarations"

#End Region

#Region "Events"

    ''' <summary>
    ''' handles the page load event.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A request whose session ID no longer matches the one stored at login gets the timeout
        ' message, and Response.End stops the page so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            fp_fillddDefaultWebsite()
            fp_fillControls()
        Else
            ' Client script posts back with event target "fp_addNewUrl" and the new entry's name
            ' as the event argument.
            If Request.Form(postEventSourceID).Equals("fp_addNewUrl") Then fp_addNewUrl(Request.Form(postEventArgumentID))
        End If

        If Not Page.IsPostBack Then AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "URLs:WebAccessURLs", "")

    End Sub

    Private Shared Function fp_SqlLiteral(ByVal pVal As Object) As String
        ' Doubles single quotes so the value can sit inside a SQL string literal, e.g. O'Hara
        ' becomes O''Hara.
        Return Convert.ToString(pVal).Replace("'", "''")
    End Function

    Private Sub fp_addNewUrl(ByVal pVal As Object)
        Dim lvl_value As New value_lists_values
        Dim pWeb As New preferences_web
        Dim wpref_id As String
        Dim newVlId As Guid = Guid.NewGuid()
        lvl_value.name = pVal
        ' Must match the vl_id filter in fp_fillddDefaultWebsite, or the new entry never appears
        ' in the list.
        lvl_value.vl_id = 22
        lvl_value.ol_client_id = Session("gs_ol_client")
        lvl_value.vl_values_id = newVlId
        lvl_value.Insert_value_lists_values()

        wpref_id = "SELECT preferences_web_id FROM preferences_web WHERE ol_client_id = '" & fp_SqlLiteral(Session("gs_ol_client")) & "';"
        wpref_id = mdlData.gf_ExecuteQueryScalar(wpref_id, Context.Session("cnGlobal"))
        ' The newly added entry becomes the client's default.
        pWeb.default_preferences_web_map_id = newVlId

        ' Each client has at most one preferences_web row. It is created on first use and updated
        ' after that.
        If wpref_id = "" Then
            wpref_id = Guid.NewGuid.ToString
            pWeb.preferences_web_id = Guid.Parse(wpref_id)
            pWeb.ol_client_id = Session("gs_ol_client")
            pWeb.Insert_preferences_web()
        Else
            pWeb.Update_preferences_web(Guid.Parse(wpref_id))
        End If

        ' Rebinding shows the new entry and selects it as the default.
        fp_fillddDefaultWebsite()
        fp_fillControls()
    End Sub

    Private Sub fp_fillddDefaultWebsite()
        Dim DT As DataTable
        Dim strSQL As String

        strSQL = "SELECT vl_values_id, name FROM value_lists_values WHERE ol_client_id = '" & fp_SqlLiteral(Session("gs_ol_client")) & "' AND vl_id = 22;"
        DT = gf_GetDataTable2(CType(Me.Context.Session("cnGlobal"), SqlConnection), strSQL)
        ddDefaultWebSite.DataSource = DT
        ddDefaultWebSite.DataValueField = "vl_values_id"
        ddDefaultWebSite.DataTextField = "name"
        ddDefaultWebSite.DataBind()

        strSQL = "SELECT preferences_web.default_preferences_web_map_id FROM value_lists_values " + _
        "INNER JOIN preferences_web "
        strSQL += "ON vl_values_id=default_preferences_web_map_id " + _
        "WHERE value_lists_values.ol_client_id = '" & fp_SqlLiteral(Session("gs_ol_client")) & "' " + _
        "AND value_lists_values.vl_id = 22;"
        strSQL = mdlData.gf_ExecuteQueryScalar(strSQL, Context.Session("cnGlobal"))
        ' Setting SelectedValue throws when the stored default is empty or not in the list. The
        ' error is ignored and the list keeps its own first item.
        Try
            ddDefaultWebSite.SelectedValue = strSQL
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_fillControls()
        Dim DT As DataTable
        Dim strSQL As String

        If Not (ddDefaultWebSite.SelectedValue Is Nothing) AndAlso ddDefaultWebSite.SelectedValue <> "" Then
            strSQL = "SELECT name, code, description FROM value_lists_values WHERE value_lists_values.vl_values_id = '" & fp_SqlLiteral(ddDefaultWebSite.SelectedValue) & "';"

            DT = gf_GetDataTable2(CType(Me.Context.Session("cnGlobal"), SqlConnection), strSQL)
            ' Rows(0) requires the selected entry to still exist.
            txtName.Text = DT.Rows(0).Item("name").ToString
            ' Angle brackets in the stored links are shown as braces, e.g. "<city>" appears as
            ' "{city}".
            txtMapURL.Text = DT.Rows(0).Item("code").ToString.Replace("<", "{").Replace(">", "}")
            txtDirectionsURL.Text = DT.Rows(0).Item("description").ToString.Replace("<", "{").Replace(">", "}")
        Else
            txtName.Text = ""
            txtMapURL.Text = ""
            txtDirectionsURL.Text = ""
        End If

        If Context.Session("Mode") = "HOST" Then
            txtFlashHelpURL.Text = "http://www.hostedproduct.example/producthelp/"
        Else
            txtFlashHelpURL.Text = "http://www.vendor.example/" & Session("ProductMode").ToString.ToLower & "2015/help/index.htm"
        End If

        ' The help link is opened in a new window from whatever URL was chosen above.
        imgGo.Attributes.Add("onclick", "javascript:window.open('" & txtFlashHelpURL.Text & "');")

    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        ' With no entry selected there is nothing to save.
        If Not (ddDefaultWebSite.SelectedValue Is Nothing) AndAlso ddDefaultWebSite.SelectedValue <> "" Then
        Else
            Exit Sub
        End If

        Dim wp As preferences_web
        Dim lvl As value_lists_values
        Dim id As String
        Dim newID As Guid
        Dim wpref_id As String
        lvl = New value_lists_values
        wp = New preferences_web


        lvl.name = txtName.Text
        lvl.code = txtMapURL.Text
        lvl.description = txtDirectionsURL.Text

        ' The lookup is limited to this client. A selected ID not found for the client is inserted
        ' as a new entry instead of updated.
        id = "SELECT vl_values_id FROM value_lists_values WHERE ol_client_id = '" & fp_SqlLiteral(Session("gs_ol_client")) & "' AND vl_values_id = '" & fp_SqlLiteral(ddDefaultWebSite.SelectedValue) & "';"
        id = mdlData.gf_ExecuteQueryScalar(id, Context.Session("cnGlobal"))

        If id = "" Then
            newID = Guid.NewGuid()
            id = newID.ToString
            lvl.vl_id = 22
            lvl.ol_client_id = Session("gs_ol_client")
            lvl.vl_values_id = Guid.Parse(id)
            lvl.Insert_value_lists_values()
        Else
            lvl.Update_value_lists_values(Guid.Parse(id))
        End If

        wpref_id = "SELECT preferences_web_id FROM preferences_web WHERE ol_client_id = '" & fp_SqlLiteral(Session("gs_ol_client")) & "';"
        wpref_id = mdlData.gf_ExecuteQueryScalar(wpref_id, Context.Session("cnGlobal"))
        ' Saving also makes the saved entry the client's default.
        wp.default_preferences_web_map_id = Guid.Parse(id)

        If wpref_id = "" Then
            newID = Guid.NewGuid()
            wpref_id = newID.ToString
            wp.preferences_web_id = Guid.Parse(wpref_id)
            wp.ol_client_id = Session("gs_ol_client")
            wp.Insert_preferences_web()
        Else
            wp.Update_preferences_web(Guid.Parse(wpref_id))
        End If

    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        ' cmdSave_Click does not use its arguments, so Nothing is passed for both.
        Call cmdSave_Click(Nothing, Nothing)
        ScriptManager.RegisterStartupScript(Me.Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click

        If Not (ddDefaultWebSite.SelectedValue Is Nothing) AndAlso ddDefaultWebSite.SelectedValue <> "" Then
        Else
            Exit Sub
        End If

        Dim lvl As New value_lists_values
        lvl.Delete_value_lists_values(Guid.Parse(ddDefaultWebSite.SelectedValue))

        fp_fillddDefaultWebsite()
        fp_fillControls()
    End Sub

    Private Sub ddDefaultWebSite_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddDefaultWebSite.SelectedIndexChanged
        ' Changing the selection only reloads the fields. The default is stored only on save.
        fp_fillControls()
    End Sub

#End Region

End Class
