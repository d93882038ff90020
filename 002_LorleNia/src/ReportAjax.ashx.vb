' Saves a posted report description to the report whose id is held in session state, replying to
' the AJAX caller with plain text "true" or "false".
Imports System.Web
Imports System.Web.Services
Imports System.Web.SessionState

Imports LorleNia.Utility
Imports System.Web.Script.Serialization

Public Class ReportAjax
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' The operation name is matched case-insensitively through ToUpper, and any other
        ' operation gets an empty response.
        If context.Request.QueryString("operation").ToUpper = "SAVEREPORTDESCRIPTION" Then
            saveReportDescription(context)
        End If
    End Sub
    Protected Sub saveReportDescription(ByVal context As HttpContext)
        Try
            context.Response.ContentType = "text/plain"
            Dim objreport As New report()
            objreport.description = context.Request.Form("txtDescription")
            ' The session id must parse as a Guid. A missing or malformed id throws, and the catch
            ' reports it as "false".
            If objreport.Update_report(Guid.Parse(context.Session("Reports_report_id"))) Then
                context.Response.Write("true")
            Else
                context.Response.Write("false")
            End If


        Catch ex As Exception
            context.Response.Write("false")
        End Try
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' A new handler instance serves each request.
            Return False
        End Get
    End Property

End Class
