' Checks the session on each load and passes product flavor and mode to client script through
' hidden fields. The Find button turns filled search boxes into a criteria dictionary, stores it
' in Session and redirects to the documents search page.
Partial Class Finddocuments
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When Session("ID") does not match the current session id, the session counts as expired,
        ' and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

    End Sub

    ''' <summary>
    ''' Find hands the typed criteria to the documents search (its fields, as a refined search
    ''' restores them from Session("DocumentSearchControl")), where Search runs them.
    ''' </summary>
    Protected Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim criteria As New Dictionary(Of String, String)
        For Each pair In {New With {.Field = txt_prjno, .Search = "txtproject_number_ft"}, New With {.Field = txt_prjname, .Search = "txtproject_name_ft"},
                          New With {.Field = txt_contactname, .Search = "txtcontact_name_ft"}, New With {.Field = txt_lvby, .Search = "txtclc_user_name_ft"},
                          New With {.Field = txt_calsent, .Search = "txtemail_sent_on_ft"}, New With {.Field = txt_to, .Search = "txtemail_to_ft"}}
            ' Blank boxes are skipped, so a project number of " 1234 " becomes the entry
            ' txtproject_number_ft = 1234.
            If pair.Field.Text.Trim <> "" Then criteria.Add(pair.Search, pair.Field.Text.Trim)
        Next
        Session("DocumentSearchControl") = criteria
        Response.Redirect("../Search/DocumentsSearch.aspx?Refined=true")
    End Sub

End Class
