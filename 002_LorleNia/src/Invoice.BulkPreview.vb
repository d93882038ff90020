' Previews a batch of invoices, one viewer window per report template and detail mode. Outside the
' Report Center landing page, gf_BulkPreviewInvoice hands the numbers to fp_LaunchBulkPreview,
' which saves them under a per-user INV_NUMS_ setting key and opens ReportCenter.aspx with that
' key. On the landing page it reads every template name in use and each requested invoice's
' template and detail flag. It then groups the invoices by template, loads one report per group
' with a selection formula that ORs the invoice numbers, and stores the result in session under
' InvoicePDF1, InvoicePDF2 and so on. For each group it registers a script that opens
' ReportView.aspx with that counter.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports Microsoft.VisualBasic

Partial Public Class Invoice


    ''' <summary>
    ''' Returns False when no usable number is given or either query returns no rows, otherwise
    ''' True, even if no group produced a window; every non-empty number must have a row in the
    ''' second query, or First throws.
    ''' </summary>
    Public Shared Function gf_BulkPreviewInvoice(ByVal pInvNo() As String) As Boolean

        Dim i As Integer
        Dim dr As DataRow
        Dim dtTemp As DataTable
        Dim drTemp As DataRow
        Dim dtFinal As DataTable
        Dim drNS_Single() As DataRow
        Dim sInvoiceType As String
        Dim drTempClientString() As DataRow
        Dim objreport As New report
        Dim StrClientSelect As String
        Dim StrInvoiceNumber As String

        ' Called from 001, whose viewer would run in the Report Center's application with another
        ' session: hand the numbers over as 001 does (its Invoice.BulkPreview.vb), and the Report Center's
        ' landing page runs this again.
        If Not TypeOf HttpContext.Current.Handler Is ContextReportLanding Then Return fp_LaunchBulkPreview(pInvNo)

        dtTemp = New DataTable


        StrInvoiceNumber = ""
        Dim objpage As New Page()
        Dim bIsDetailed As Boolean = False

        ' The landing page is the handler here, so its ClientScript receives every window-opening
        ' script registered below.
        objpage = HttpContext.Current.Handler


        With HttpContext.Current
            .Session("ViewOption") = "VIEWER"
            .Session("CalledFrom") = "Invoices"
        End With
        objreport.sViewOption = "VIEWER"
        HttpContext.Current.Session("ViewOption") = "VIEWER"

        For j As Integer = 0 To pInvNo.Length - 1
            If IsNothing(pInvNo(j)) Then
                Continue For
            Else
                ' Each number is quoted with its quotes doubled, e.g. {"A1", Nothing, "O'K"} gives
                ' "'A1','O''K',", which becomes "'A1','O''K'" after the trim.
                StrInvoiceNumber = StrInvoiceNumber + "'" + Replace(pInvNo(j), "'", "''") + "',"
            End If
        Next j
        ' Drops the trailing comma. Returns False when no non-null invoice number is given.
        If StrInvoiceNumber = "" Then Return False
        StrInvoiceNumber = StrInvoiceNumber.Substring(0, StrInvoiceNumber.Length - 1)

        ' The CASE renames the A and B templates to their detailed variants when an invoice has
        ' flag_DetailedDraft = 1, so a template can appear both plain and detailed; RowSel is the
        ' constant 1, so the Select below returns all rows.
        StrClientSelect = "SELECT DISTINCT IO.invoice_report, CASE WHEN I.flag_DetailedDraft = 1 AND file_name = 'INVOICE TYPE A' THEN  'INVOICE TYPE A DETAILED' ELSE CASE WHEN I.flag_DetailedDraft = 1 AND file_name = 'INVOICE TYPE B' THEN  'INVOICE TYPE B DETAILED' ELSE file_name END END AS file_name,is_invoice, 1 As RowSel from invoice_options IO INNER JOIN invoice I ON I.invoice_id = IO.invoice_id INNER JOIN pref_document_template PDT ON IO.invoice_report = PDT.pref_document_template_id"
        dtTemp = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), StrClientSelect)


        If dtTemp Is Nothing OrElse dtTemp.Rows.Count = 0 Then

            Return False
        End If

        drTempClientString = dtTemp.Select("RowSel=1")

        ' SHOWDETAIL is set only when both flag_draft and flag_DetailedDraft are 1, so a
        ' detailed-only invoice still counts as DONOTSHOWDETAIL here.
        StrClientSelect = "SELECT invoice_report, flag_include_statement, invoice_number, CASE WHEN flag_draft = 1 AND flag_DetailedDraft = 1 THEN 'SHOWDETAIL' ELSE 'DONOTSHOWDETAIL' END AS SHOWDETAIL FROM invoice_options PB INNER JOIN invoice I ON PB.invoice_id = I.invoice_id WHERE I.invoice_number IN (" & StrInvoiceNumber & ")"
        dtTemp = mdlData.gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), StrClientSelect)
        If dtTemp Is Nothing OrElse dtTemp.Rows.Count = 0 Then
            Return False
        Else
            ' Rows are copied in the caller's order, so the selection formula and queryCount
            ' follow that order, and a repeated number is imported twice.
            dtFinal = dtTemp.Clone

            For n As Integer = 0 To pInvNo.Length - 1
                If IsNothing(pInvNo(n)) Or pInvNo(n) = "" Then Continue For
                dr = dtTemp.Select("invoice_number = '" & Replace(pInvNo(n), "'", "''") & "'").First()
                dtFinal.ImportRow(dr)
            Next n

            ' Plain A/B names take only non-detailed invoices and the DETAILED names take only
            ' detailed ones; any other template takes all of its invoices whatever their flag.
            For Each drTemp In drTempClientString
                If drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE A" Then
                    drNS_Single = dtFinal.Select("invoice_report = '" & drTemp("invoice_report").ToString() & "' AND SHOWDETAIL = 'DONOTSHOWDETAIL'")
                    bIsDetailed = False
                ElseIf (drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE B") Then
                    drNS_Single = dtFinal.Select("invoice_report = '" & drTemp("invoice_report").ToString() & "'  AND SHOWDETAIL = 'DONOTSHOWDETAIL'")
                    bIsDetailed = False
                ElseIf (drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE A DETAILED") Then
                    drNS_Single = dtFinal.Select("invoice_report = '" & drTemp("invoice_report").ToString() & "' AND SHOWDETAIL = 'SHOWDETAIL'")
                    bIsDetailed = True
                ElseIf (drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE B DETAILED") Then
                    drNS_Single = dtFinal.Select("invoice_report = '" & drTemp("invoice_report").ToString() & "' AND SHOWDETAIL = 'SHOWDETAIL'")
                    bIsDetailed = True
                Else
                    drNS_Single = dtFinal.Select("invoice_report = '" & drTemp("invoice_report").ToString() & "'")
                    bIsDetailed = False
                End If

                Dim invstring As String = ""
                Dim cnt As Long = 1
                Dim queryCount As String = ""
                ' For invoices X then Y, invstring becomes {invoice.invoice_number}="X" OR
                ' {invoice.invoice_number}="Y", and queryCount becomes "1_X*1 ,2_Y*2 ,".
                For Each dr In drNS_Single
                    If invstring <> [String].Empty Then
                        invstring += " OR "
                    End If
                    invstring = invstring & "{invoice.invoice_number}=""" & dr("invoice_number") & """"
                    queryCount += cnt & "_" & dr("invoice_number") & "*" & cnt & " ,"
                    cnt = cnt + 1
                Next

                ' A template with no matching requested invoice opens no window and does not
                ' advance the counter.
                If invstring = [String].Empty Then
                    Continue For
                End If

                sInvoiceType = drTemp("is_invoice").ToString()  '===>> to get invoice type
                ' is_invoice "2" marks a custom report: in HOST mode it is read from the upload
                ' path under the DBID folder, otherwise from the relative Custom folder.
                If sInvoiceType = "2" Then ' for custom reports

                    If HttpContext.Current.Session("Mode") = "HOST" Then
                        HttpContext.Current.Session("isCustomInvoice") = True
                        objreport.ReportPath = HttpContext.Current.Session("UPLOADPATH") + HttpContext.Current.Session("DBID") + "\" + "Custom Reports\" & drTemp("file_name").ToString() & ".rpc"
                    Else
                        objreport.ReportPath = "..\ReportCenter\Reports\Custom\" & drTemp("file_name").ToString() & ".rpc"
                    End If
                Else
                    objreport.ReportPath = "..\ReportCenter\Reports\" & drTemp("file_name").ToString() & ".rpc"

                    If bIsDetailed = True And (drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE A" Or drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE B") Then
                        If drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE A" Then
                            objreport.ReportPath = "..\ReportCenter\Reports\Invoice Type A Detailed.rpc"
                        ElseIf (drTemp("file_name").ToString().ToUpper() = "INVOICE TYPE B") Then
                            objreport.ReportPath = "..\ReportCenter\Reports\Invoice Type B Detailed.rpc"
                        End If
                    End If

                End If


                ' Safe only because invstring is non-empty here, so at least one entry with its
                ' trailing comma exists.
                queryCount = queryCount.Substring(0, queryCount.Length - 1)
                objreport.Load_report(invstring, 0, Nothing, Nothing, False, Nothing, True, "", "", "", queryCount)

                ' i starts at 0 and rises only after a report loads, so InvoicePDF1, MyWin1 and
                ' window Test1 belong to the first group and each later group gets distinct keys.
                i = i + 1
                HttpContext.Current.Session("InvoicePDF" & i) = objreport.RptDoc_view_report

                ' A distinct key per group is needed, because a second block registered under the
                ' same type and key would be dropped.
                objpage.ClientScript.RegisterClientScriptBlock(GetType(Reports), "MyWin" & i, "<script language=Javascript>window.open('../ReportCenter/ReportCenter/ReportView.aspx?SessionName=" & i.ToString() & "','" & "Test" & i.ToString() & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            Next

            Return True
        End If

    End Function

    ''' <summary>
    ''' 001's gf_BulkPreviewInvoice: stores the numbers under an INV_NUMS_ key and opens the Report
    ''' Center on them (LoadApp BULKINVOICE). Returns False when the array is empty.
    ''' </summary>
    Private Shared Function fp_LaunchBulkPreview(ByVal pInvNo As String()) As Boolean
        Dim lpage As System.Web.UI.Page = System.Web.HttpContext.Current.Handler
        If pInvNo.Length > 0 Then
            ' Finds the user's existing INV_NUMS_ key with the greatest ParamValue, compared as
            ' text, to choose the next suffix.
            Dim lKey As String = "SELECT TOP 1 ParamName FROM AOSTable WHERE ParamName LIKE 'INV_NUMS_" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "_%' ORDER BY CAST(ParamValue AS NVARCHAR(MAX)) DESC"
            lKey = mdlData.gf_ExecuteQueryScalar(lKey, HttpContext.Current.Session("cnGlobal"))
            If lKey = String.Empty Then
                ' lKey is a String; Option Strict Off lets the numbers assigned here and below
                ' convert to text implicitly.
                lKey = 1
            Else
                ' Only the last character is read as the suffix, e.g. "INV_NUMS_u7_3" gives "3",
                ' so the new key ends in "_4"; a non-numeric character restarts at 1.
                lKey = lKey.Substring(lKey.Length - 1)
                If IsNumeric(lKey) Then
                    lKey = Val(lKey) + 1
                Else
                    lKey = 1
                End If
            End If

            lKey = "INV_NUMS_" & HttpContext.Current.Session("gs_UserID") & "_" & lKey

            ' String.Join turns Nothing entries into empty items between the commas.
            gf_WriteSettings("", lKey, gf_CleanString(String.Join(",", pInvNo)))

            lpage.ClientScript.RegisterClientScriptBlock(lpage.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=BULKINVOICE" & "&InvoiceNos=" & lKey & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
            Return True
        Else
            Return False
        End If
    End Function

    Public Enum Action
        Deleted
        Finalized
    End Enum

End Class
