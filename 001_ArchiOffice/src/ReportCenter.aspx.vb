' On load, sets the fmReports frame source to the report-center address when LoadApp is
' REPORTCENTER; otherwise redirects the browser straight to that address.
Imports System.Web.UI

Public Class ReportCenter
    Inherits Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("LoadApp") = "REPORTCENTER" Or Request.QueryString("LoadApp") = "REPORTCENTER" Or Request.QueryString("LoadApp") = "REPORTCENTER" Then
            fmReports.Attributes.Add("src", gp_LaunchReportCenterApplication(False))
        Else
            Response.Redirect(gp_LaunchReportCenterApplication(False))
        End If
    End Sub

End Class
