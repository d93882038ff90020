' Serves a dialog page listing a project's top-level job codes with their tax rate settings in a
' grid. Page_Load first rejects expired sessions, then exposes two hidden fields to the client,
' loads the grid only on the first request and adds culture date and currency info.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Security.Cryptography
Imports BQTimeLock2015Netx64
Imports Jayrock.Json
Imports Microsoft.Win32

Partial Public Class dlgInvoiceTax
    Inherits System.Web.UI.Page



    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch writes the expiry message and ends the response, so nothing below runs for
        ' that request.
        If Session("ID") <> Session.SessionID Then   'detects an expired session
            MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


        ' Postbacks do not requery, so the grid is bound once per page visit.
        If Not IsPostBack Then
            fp_FillTEGrid()

        End If
        AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
    End Sub


    Private Sub fp_FillTEGrid()
        Try
            Dim dt As New DataTable

            ' Single quotes in the session values are doubled to keep them inside the literals;
            ' ISNULL turns missing rate and cap flags into 0.
            Dim sql As String = "SELECT p.project_job_code_id, job_code_name, tax_slipspecific_rate, ISNULL(tax_tworates_userate1, 0) As tax_tworates_userate1, ISNULL(tax_tworates_userate2, 0) As tax_tworates_userate2, ISNULL(flag_cap,0) As flag_cap " + _
                "FROM project_job_code p " + _
                "WHERE p.ol_client_id = '" & Replace(CStr(Session("gs_ol_client")), "'", "''") & _
                "'  AND p.project_id = '" & Replace(CStr(Session("pid")), "'", "''") & "' " + _
                "AND p.parent_id IS NULL " & _
                "ORDER BY p.sort_order Asc"
            dt = mdlData.gf_GetDataTable2(CType(Session("cnGlobal"), SqlConnection), sql)
            gridDetails.DataSource = dt
            gridDetails.DataBind()
        Catch ex As Exception
            ' On failure the error is traced and the grid is left unbound.
            System.Diagnostics.Trace.TraceError("dlgInvoiceTax.fp_FillTEGrid: " & ex.ToString())
        End Try
    End Sub


    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

    End Sub

End Class
