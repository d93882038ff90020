' Turns an encrypted request from a calling application into a report window or into invoice
' previews. Page_Load runs fp_PrintContextReport, which decrypts the ReportCenterReportInfo query
' value into a name/value collection and then branches on the LoadAPP query value. General reports
' go through report.PrintReport, INVOICE goes through gf_PreviewInvoice, and BULKINVOICE goes
' through gf_BulkPreviewInvoice. Long value lists arrive as keys: their stored text is fetched
' with gf_GetSettings, and then the matching AOSTable rows are deleted. Session entries carry
' flags between this page, the report viewer and the email page.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ContextReportLanding
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every load, postbacks included, so each request rebuilds its report state from the
    ''' query string.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_PrintContextReport()
    End Sub

    Sub fp_PrintContextReport()
        Dim isWhere As Boolean
        Dim lv_ParamCount As Int16
        Dim lv_ParamValues() As String
        Dim lv_ParamNames() As String
        Dim lv_ReportName As String = ""
        Dim lv_SelectionFormula As String = ""
        Dim lv_SortDetail As String
        Dim lv_StoredProcParam As String = ""
        Dim lv_IsEmail As String = ""
        Dim lv_SessionName As String
        Dim lv_EmailString As String = ""
        Dim lv_InvoiceNo As String = ""
        Dim lv_InvoiceNos As String = ""

        Try

            'Cleanup sessions for custom reports and invoices
            HttpContext.Current.Session("isCustomInvoice") = False
            HttpContext.Current.Session("isCustomReport") = False  'Ensures that custom reports do not show the top pagination buttons

            'Empty report session
            g_ReportObject.Clear()

            Dim lv_Page As Page = TryCast(HttpContext.Current.Handler, Page)
            'Get the report procedure url that will be used

            If HttpContext.Current.Request.QueryString IsNot Nothing AndAlso HttpContext.Current.Request.QueryString.Count >= 1 Then

                Dim lv_Params As String
                Dim lv_ParamColl As Specialized.NameValueCollection

                'Get params
                lv_Params = Request.QueryString("ReportCenterReportInfo")
                ' A request without the ReportCenterReportInfo key, or one whose decrypted text is
                ' empty, gets only this message, and Response.End stops the response there.
                If lv_Params Is Nothing Then
                    Response.Write("Report Center Application needs calling application")
                    Response.End()
                End If

                ' The parameter text travels encrypted. DoDecryptSafeMode yields the plain
                ' query-string form, such as SessionName=...&SelectionFormula=..., which
                ' ParseQueryString reads below.
                lv_Params = DoDecryptSafeMode(lv_Params)

                If lv_Params = "" Then
                    Response.Write("Report Center Application needs calling application")
                    Response.End()
                End If

                'Get query string collection from params
                lv_ParamColl = HttpUtility.ParseQueryString(lv_Params)

                'Check to see if it is a load request for invoice statement
                If Request.QueryString("LoadAPP") <> "INVOICE" And Request.QueryString("LoadAPP") <> "BULKINVOICE" Then

                    ' Any LoadAPP other than INVOICE or BULKINVOICE lands here, including an
                    ' absent one, because VB compares Nothing as an empty string. The session name
                    ' carries the report name after its prefix, so ReportDocument_Sales gives
                    ' Sales.
                    lv_SessionName = lv_ParamColl("SessionName")
                    lv_ReportName = lv_SessionName.Replace("ReportDocument_", String.Empty)

                    'Get the relevant report values
                    lv_SelectionFormula = If(lv_ParamColl.GetValues("SelectionFormula") IsNot Nothing, lv_ParamColl.GetValues("SelectionFormula")(0), "")

                    'Is selection form Multi Values?
                    If lv_SelectionFormula.Contains("CR_SELFOR_WHERE") Then
                        ' A WHERE-type formula is passed to PrintReport in the fourth argument
                        ' instead of the eighth.
                        isWhere = True
                    End If

                    'Multiple Values
                    If lv_SelectionFormula.Contains("CR_SELFOR_") Then
                        ' Here the formula text is a key, not a formula. Dropping its last two
                        ' characters gives the prefix shared by its AOSTable rows: CR_SELFOR_X01
                        ' gives CR_SELFOR_X, which the DELETE below matches with LIKE
                        ' 'CR_SELFOR_X%'.
                        Dim lv_ParamName As String = lv_SelectionFormula.Substring(0, lv_SelectionFormula.Length - 2)
                        lv_SelectionFormula = gf_GetSettings("", lv_SelectionFormula, String.Empty, "String")

                        ' Stored text of the form names|.values becomes parallel arrays, so
                        ' A,B|.1,2 gives names {A,B}, count 2 and values {1,2}. Text that starts
                        ' with |. gives values only, which leaves the names unset and the count at
                        ' 0.
                        If lv_SelectionFormula.Contains("|.") Then
                            If lv_SelectionFormula.StartsWith("|.") Then
                                lv_ParamValues = lv_SelectionFormula.Split(New String() {"|."}, StringSplitOptions.None)(1).Split(",")
                            Else
                                lv_ParamCount = CShort(lv_SelectionFormula.Split(New String() {"|."}, StringSplitOptions.None)(0).Split(",").Length)
                                lv_ParamNames = lv_SelectionFormula.Split(New String() {"|."}, StringSplitOptions.None)(0).Split(",")
                                lv_ParamValues = lv_SelectionFormula.Split(New String() {"|."}, StringSplitOptions.None)(1).Split(",")
                            End If
                            ' The values are now held in the arrays, so the formula is blanked.
                            ' Text without |. skips this step and is used as the formula itself.
                            ' The DELETE below runs only after gf_GetSettings has read the stored
                            ' text.
                            lv_SelectionFormula = String.Empty
                        End If

                        'Remove the multiple where values selected
                        gf_ExecuteQuery(CType(Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM AOSTable WHERE ParamName LIKE '" & lv_ParamName.Replace("'", "''") & "%'")
                    End If

                    'Get sort detail for report
                    lv_SortDetail = If(lv_ParamColl.GetValues("sort") IsNot Nothing, lv_ParamColl.GetValues("sort")(0), "")


                    ' isWhere decides which of two slots gets the formula, and the other slot gets
                    ' Nothing. The viewer opens only on an empty-string result, and only when
                    ' something is stored in session under the session name.
                    If report.PrintReport(lv_ReportName, lv_ParamCount, "", IIf(isWhere, lv_SelectionFormula, Nothing), lv_ParamNames, lv_ParamValues, False, IIf(Not isWhere, lv_SelectionFormula, Nothing), lv_SortDetail) = String.Empty Then

                        If Session(lv_SessionName) IsNot Nothing Then
                            Dim x As String
                            ' The viewer path gains an extra ReportCenter folder when LoadAPP is
                            ' CONTEXTREPORT.
                            If Request.QueryString("LoadAPP") = "CONTEXTREPORT" Then
                                x = "../ReportCenter/ReportCenter/ReportView.aspx?SessionName="
                            Else
                                x = "../ReportCenter/ReportView.aspx?SessionName="

                            End If
                            ' The viewer opens in a new browser window from a client script. The
                            ' session name is URL-encoded so it survives as a query value.
                            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('" & x & Server.UrlEncode(lv_SessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")

                        End If
                    End If
                Else
                    If Request.QueryString("LoadAPP") = "INVOICE" Then

                        ' Each GetValues(...)(0) here assumes its key is present. A missing key
                        ' makes GetValues return Nothing, the index throws, and the Catch passes
                        ' the error to gp_ExceptionHandler.
                        lv_InvoiceNos = lv_ParamColl.GetValues("InvoiceNo")(0)
                        lv_IsEmail = lv_ParamColl.GetValues("IsEmail")(0)
                        lv_EmailString = gf_CleanString(lv_ParamColl.GetValues("EmailString")(0))
                        ' MUL_INV_EMAIL_ marks a key to a stored list rather than actual invoice
                        ' numbers. The two session values are stored before any preview so that
                        ' later steps and pages can read them.
                        If lv_InvoiceNos.Contains("MUL_INV_EMAIL_") Then
                            HttpContext.Current.Session("gbAttachInvtoSingleEmail") = lv_ParamColl.GetValues("AttachIntoSingle")(0)
                            HttpContext.Current.Session("UniqueKeyInvoice") = lv_ParamColl.GetValues("UniqueKeyInvoice")(0)

                            Dim lv_ParamName As String = lv_InvoiceNos.Substring(0, lv_InvoiceNos.Length - 2)
                            lv_InvoiceNos = gf_GetSettings("", lv_InvoiceNos, String.Empty, "String")

                            Dim lv_InvoiceNumbers As String()
                            Dim lv_invoicenos_emailto As String()

                            'Remove the multiple where values selected
                            gf_ExecuteQuery(CType(Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM AOSTable WHERE ParamName LIKE '" & lv_ParamName.Replace("'", "''") & "%'")

                            Dim lv_RowStart As Integer

                            ' The stored text has the form invoices||..recipients, with invoices
                            ' separated by commas and recipients by .|. Recipient i belongs to
                            ' invoice i, so for 1001,1002||..a.|b invoice 1002 is previewed with
                            ' b.
                            lv_InvoiceNumbers = lv_InvoiceNos.Split(New String() {"||.."}, StringSplitOptions.None)(0).Split(",")
                            lv_invoicenos_emailto = lv_InvoiceNos.Split(New String() {"||.."}, StringSplitOptions.None)(1).Split(New String() {".|"}, StringSplitOptions.None)


                            For lv_RowStart = 0 To lv_InvoiceNumbers.Length - 1
                                ' Empty entries, such as the one after a trailing comma, are
                                ' skipped without shifting the pairing with recipients.
                                If lv_InvoiceNumbers(lv_RowStart) = String.Empty Then
                                    Continue For
                                Else
                                    gf_PreviewInvoice(lv_InvoiceNumbers(lv_RowStart), lv_IsEmail, lv_invoicenos_emailto(lv_RowStart))
                                End If

                            Next lv_RowStart
                            ' The session value came from the query text, so the late-bound
                            ' comparison converts a string such as True to Boolean. Single-email
                            ' mode redirects to the email page with the first recipient entry up
                            ' to its |. marker, URL-encoded and with apostrophes escaped.
                            ' Otherwise AbortTemplateLoad blocks the viewer step below.
                            If HttpContext.Current.Session("gbAttachInvtoSingleEmail") = True Then
                                Response.Redirect("../ReportCenter/ReportCenter/frmEmail.aspx?EmailType=" & "0" & "&EmailTo=" & Server.UrlEncode(lv_invoicenos_emailto(0).Split(New String() {"|."}, StringSplitOptions.None)(0)).Replace("'", "\'"))
                            Else
                                'DO BULK INVOICE EMAILING
                                HttpContext.Current.Session("AbortTemplateLoad") = True
                            End If

                        Else


                            'Single Invoice
                            HttpContext.Current.Session("gbAttachInvtoSingleEmail") = lv_ParamColl.GetValues("AttachIntoSingle")(0)
                            HttpContext.Current.Session("UniqueKeyInvoice") = lv_ParamColl.GetValues("UniqueKeyInvoice")(0)

                            ' A trailing comma is trimmed, so 1001,1002, becomes 1001,1002, and
                            ' the whole list goes to one gf_PreviewInvoice call.
                            If lv_InvoiceNos.EndsWith(",") Then
                                lv_InvoiceNos = lv_InvoiceNos.Remove(lv_InvoiceNos.LastIndexOf(","))
                            End If
                            ' IsEmail is a string here, and If converts it to Boolean, so True
                            ' suppresses the viewer step just as bulk emailing does.
                            If lv_IsEmail Then
                                HttpContext.Current.Session("AbortTemplateLoad") = True
                            End If

                            gf_PreviewInvoice(lv_InvoiceNos, lv_IsEmail, lv_EmailString)
                        End If

                        ' AbortTemplateLoad is reset as soon as it is seen, so it affects only
                        ' this request.
                        If HttpContext.Current.Session("AbortTemplateLoad") = True Then
                            HttpContext.Current.Session("AbortTemplateLoad") = False
                        Else

                            ' With no invoice-statement entry in session, the request redirects to
                            ' the viewer. Otherwise client scripts call CallMultipileReports with
                            ' the two statement values and open the viewer in a window named Test.
                            If Session("isInvoiceStatement") Is Nothing Then
                                'Display all invoice in a row
                                Response.Redirect("../ReportCenter/ReportCenter/ReportView.aspx")
                            Else
                                ClientScript.RegisterClientScriptBlock(GetType(ContextReportLanding), "MyWin2", "<script language='javascript'> CallMultipileReports('" & HttpContext.Current.Session("isInvoiceStatement") & "','" & HttpContext.Current.Session("isInvoiceStatementSession") & "',1);</script>")
                                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>keepOpened = true; window.open('../ReportCenter/ReportCenter/ReportView.aspx','Test','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                                ' The statement values are cleared once they are written into the
                                ' script, so they apply to one landing only.
                                HttpContext.Current.Session("isInvoiceStatement") = Nothing
                                HttpContext.Current.Session("isInvoiceStatementSession") = Nothing
                            End If

                        End If
                    Else
                        'Bulk Invoicing
                        lv_SelectionFormula = If(lv_ParamColl.GetValues("InvoiceNos") IsNot Nothing, lv_ParamColl.GetValues("InvoiceNos")(0), "")
                        ' As with reports, INV_NUMS_ marks a key to a stored comma list, and its
                        ' AOSTable rows are deleted after the list is read.
                        If lv_SelectionFormula.Contains("INV_NUMS_") Then
                            Dim lv_ParamName As String = lv_SelectionFormula.Substring(0, lv_SelectionFormula.Length - 2)
                            lv_SelectionFormula = gf_GetSettings("", lv_SelectionFormula, String.Empty, "String")

                            'Remove the multiple where values selected
                            gf_ExecuteQuery(CType(Session("cnGlobal"), SqlClient.SqlConnection), "DELETE FROM AOSTable WHERE ParamName LIKE '" & lv_ParamName.Replace("'", "''") & "%'")
                        End If
                        ' Splitting an empty value gives a one-element array holding an empty
                        ' string, which gf_BulkPreviewInvoice still receives.
                        gf_BulkPreviewInvoice(lv_SelectionFormula.Split(","))
                    End If

                End If


            End If

        Catch ex As Exception
            ' Any failure, including a missing parameter, goes to gp_ExceptionHandler instead of
            ' surfacing as an unhandled page error.
            gp_ExceptionHandler(ex)
        Finally

        End Try
    End Sub

End Class
