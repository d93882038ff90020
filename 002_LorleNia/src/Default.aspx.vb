' Serves as an entry page that refuses direct use. Page_Load connects through
' gp_ConnectToReportCenter, writes a message saying the report center must be called by another
' application, and ends the response. The other members work with the session and the response:
' fillAjaxSessions stores a user list in session, and fp_DebugUserEnvironment prints identity
' details when the query string asks for them.
Imports Jayrock.Json
Imports System.Web
Imports System.Web.UI
Imports System.Web.Mail

Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        'This is needed  when the webserver is in the cloud
        gp_ConnectToReportCenter()

        HttpContext.Current.Response.Write("Report Center Application needs be called by another application - ReportCenterParams value is missing")
        HttpContext.Current.Response.End()

        Dim lv_ipaddress As String

        lv_ipaddress = Request.UserHostAddress
        If Request.IsLocal Then
            Session("IsLocalRequest") = True
        Else
            ' Private address ranges are matched as text. 192.168 and 10. are matched by prefix,
            ' and the 172 range by comparing the first six characters as strings, so 172.20 falls
            ' between 172.16 and 172.31.
            If lv_ipaddress.StartsWith("192.168") Or
                lv_ipaddress.StartsWith("10.") Or
                (lv_ipaddress.Substring(0, 6) >= "172.16" And lv_ipaddress.Substring(0, 6) <= "172.31") Then

                Session("IsLocalRequest") = True
            Else
                Session("IsLocalRequest") = False
            End If
        End If


    End Sub

    Protected Sub fillAjaxSessions()
        Try
            Dim lv_SelectSql As String = ""

            ' Each row holds one column, ID, built from the logon name, the |. separator and the
            ' user id, for example admin |. 42. Only active, licensed users of client 1 are
            ' listed, sorted by logon name.
            lv_SelectSql = "" _
                & "SELECT user_logon + ' |. ' +  CAST(user_id AS VARCHAR(100)) as ID " _
                & "FROM [user_table] u " _
                & "WHERE u.ol_client_id = 1 " _
                & "AND u.is_licensed = 1 " _
                & "AND u.status = 'Active' " _
                & "ORDER BY u.user_logon;"

            ' The resulting table is kept in session under user_ajax, where later requests can
            ' read it.
            Session("user_ajax") = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lv_SelectSql)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub fp_DebugUserEnvironment()
        ' Runs only when the Show query value is TRUE, in any letter case.
        If Request.QueryString("Show") IsNot Nothing AndAlso Request.QueryString("Show").ToUpper = "TRUE" Then
            Try
                Response.Write("<DIV>")
                Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Name: " & Request.LogonUserIdentity.Name)
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity User: " & Request.LogonUserIdentity.User.ToString)
                Response.Write("<BR>")
                Response.Write("<BR>Request LogonUserIdentity Owner: " & Request.LogonUserIdentity.Owner.ToString)
                Response.Write("<BR>")
                Response.Write("<BR>")
                Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                Response.Write("<BR>")
                Response.Write("<BR>Environment Username: " & Environment.UserName)
                Response.Write("<BR>")
                Response.Write("<br>Environment User Domain Name: " & Environment.UserDomainName)
                Response.Write("<BR>")
                Response.Write("<BR>")
                Response.Write("Page User Identity VARIABLE----------------------------------")
                Response.Write("<BR>")
                Response.Write("<br>Page User Identity Name: " & Page.User.Identity.Name.ToString)
                Response.Write("<BR>")
                Response.Write("<br>Page User IsAuthenticated: " & Page.User.Identity.IsAuthenticated.ToString)
                Response.Write("<BR>")
                Response.Write("<br>Page User AuthenticationType: " & Page.User.Identity.AuthenticationType.ToString)
                Response.Write("<DIV>")
                Response.Write("<BR>")
                Response.Write("<BR>")
                Response.Write("<DIV>")
            Catch ex As NullReferenceException
                ' A missing identity part raises NullReferenceException, which prints Error
                ' instead of the details.
                Response.Write("Error")

            Finally
                ' The Finally always ends the response, so nothing is sent after the debug output.
                Response.End()
            End Try


        End If
    End Sub


End Class
