Imports System.Data.SqlClient

''' <summary>
''' The company's stored picture named by pField: one of the ol_client image columns the logo pages
''' save (home_logo from Company, invoice_header and invoice_footer from SystemInvoiceLogos, through
''' mdlPreference.fp_AddLogo), sent as the image those pages show.
''' </summary>
Public Class frmDisplayImage
    Inherits System.Web.UI.Page

    Private Shared ReadOnly fa_Fields As String() = {"home_logo", "invoice_header", "invoice_footer"}

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lsField As String = Request.QueryString("pField") & ""
        If Session("ID") <> Session.SessionID OrElse Not fa_Fields.Contains(lsField) Then
            Response.StatusCode = 404
            Response.End()
        End If
        Dim cmd As New SqlCommand("SELECT " & lsField & " FROM ol_client WHERE ol_client_id = @ol_client;", CType(Session("cnGlobal"), SqlConnection))
        cmd.Parameters.Add("@ol_client", SqlDbType.Int).Value = CInt(Session("gs_ol_client"))
        Dim loImage As Object = cmd.ExecuteScalar()
        If loImage Is Nothing OrElse IsDBNull(loImage) Then
            Response.StatusCode = 404
            Response.End()
        End If
        Response.ContentType = "image/bmp"
        Response.BinaryWrite(CType(loImage, Byte()))
        Response.End()
    End Sub
End Class
