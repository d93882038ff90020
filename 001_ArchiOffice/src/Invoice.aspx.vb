' Billing page code that ends the request when the session looks expired, applies the billing
' module's page view and security, and picks a tab from the query string on first load. A postback
' whose event source names "lnkcmd_mylist_Click" calls the link's handler directly. That handler
' runs an invoice search, then registers script that opens the invoice list page.
Imports System.Web
Imports System.Web.UI

Public Class Billing
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored session ID that differs from the current one counts as a timeout; Response.End
        ' stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        AOCulture.gf_SetUserPageView(Me,LorleNia.Security.SecModules.BillingPayments)

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Session("BillingSec") = gf_getSecurity(SecModules.BillingPayments)

        Dim I_TabName As String
        If Not IsPostBack Then

            ' SelTab values other than Outstanding, History or Drafts all select projectsTab;
            ' without SelTab no tab script is registered.
            If Not (Request.QueryString("SelTab") = Nothing) Then
                I_TabName = (Request.QueryString("SelTab"))
                If I_TabName = "Outstanding" Then
                    I_TabName = "outstandingTab"
                ElseIf I_TabName = "History" Then
                    I_TabName = "historyTab"
                ElseIf I_TabName = "Drafts" Then
                    I_TabName = "draftsTab"
                Else
                    I_TabName = "projectsTab"
                End If
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", "javascript:gf_SelectTab(" & I_TabName & ");", True)
            End If
        End If

        If Request.Form(postEventSourceID) = "lnkcmd_mylist_Click" Then

            ' sender and e are Nothing here, so the handler must not rely on them.
            Call lnkcmd_mylist_Click(Nothing, Nothing)

        End If

    End Sub

    Protected Sub lnkcmd_mylist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkcmd_mylist.Click

        Dim sSearchFld As String
        Dim tSearch = New Search

        tSearch.ListOfRelation.Add("invoice")

        tSearch.SearchResultSet(Me, InvoiceList.gs_SQL, "Invoice", InvoiceList.gs_JoinClaus, String.Empty, "", "", "")

        If Not Request.Form(postEventArgumentID) Is Nothing Then

            ' The postback argument is JavaScript-encoded into ReturnPage, so an argument of 42
            ' gives ReturnPage=Billing_42.
            sSearchFld = "javascript: parent.window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_" & HttpUtility.JavaScriptStringEncode(Request.Form(postEventArgumentID).ToString) & "';"
            ' In HOST mode the current window navigates instead of its parent.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                sSearchFld = "javascript: window.location = '../ListForms/InvoiceList.aspx?Page=Billing&ReturnPage=Billing_" & HttpUtility.JavaScriptStringEncode(Request.Form(postEventArgumentID).ToString) & "';"
            End If

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "cls", sSearchFld, True)
          
        End If

    End Sub

End Class
