' Shows Crystal Reports documents kept in session state, either in an embedded viewer or by
' redirecting the browser to an exported PDF, RTF or CSV file under ReportExport. Earlier pages
' leave a ReportDocument in session under keys such as InvoicePDF, crReportDocument, currentReport
' or the SessionName query value, and this page picks it up. Every document shown is also appended
' to a ReportObjects list in session, and its position is kept in lblReportIndex. Later postbacks
' (navigation, refresh) and the IsClosing request use that position to reattach or free the
' document. The list keeps at most ten live documents.
#Region " Imports "
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Data.SqlClient
Imports System.Web.Security

Imports System.IO
Imports System.Management


#End Region

Partial Public Class ReportView
    Inherits System.Web.UI.Page


#Region "Page Initialization Code"
    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init

        ' The viewer source has to be set during Init, before view state and viewer events run, so
        ' that paging works for non-invoice reports. Appending "" turns a missing SessionName into
        ' an empty key rather than Nothing.
        If Session("CalledFrom") <> "Invoices" Then
            If Session("ViewOption") = "VIEWER" Then

                CrystalReportViewer1.ReportSource = DirectCast(Session(Request.QueryString("SessionName") & ""), CrystalDecisions.CrystalReports.Engine.ReportDocument)

            End If
        End If

    End Sub
#End Region

#Region "Page Load Code"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") is compared with the current session id to spot an expired or replaced
        ' session. Response.End stops the page, so nothing below runs for such requests.
        If Session("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Only the forward-slash form of this caller builds a new document here. InitCrystalViewer
        ' then stores it under crReportDocument, and the registration step at the end of Page_Load
        ' picks it up.
        If Session("CalledFrom") = "Billing/InvReview.aspx" Then
            InitCrystalViewer()
        End If

        ' The client closes the window and posts back the document's list index as ID. The slot is
        ' set to Nothing rather than removed, so indices held by other open viewer windows stay
        ' valid. Any failure, such as a missing list or a bad index, still disposes the viewer.
        If Request.QueryString("IsClosing") IsNot Nothing Then
            Try
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), "ExpWinScript", "<script language=Javascript> window.close();</script>")
                Dim Diff As String = Request("ID")

                Dim ReportDocument As New ReportDocument
                Dim reportDocumentList As New ArrayList
                reportDocumentList = Session("ReportObjects")
                ReportDocument = CType(reportDocumentList(Diff), CrystalDecisions.CrystalReports.Engine.ReportDocument)

                If ReportDocument IsNot Nothing Then
                    ReportDocument.Close()
                    ReportDocument.Dispose()
                End If

                reportDocumentList(Diff) = Nothing
                Session("ReportObjects") = reportDocumentList

                CrystalReportViewer1.Dispose()
            Catch
                CrystalReportViewer1.Dispose()
            End Try
        Else
            CrystalReportViewer1.DisplayToolbar = True
            CrystalReportViewer1.HasPrintButton = True
            ' The security result is cached in session on first use. The export button appears
            ' only when its element at index 1 equals "1".
            If Session("ReportSec") Is Nothing Then Session("ReportSec") = Security.gf_getSecurity(Security.SecModules.Reports)
            If Session("ReportSec")(1) = "1" Then
                CrystalReportViewer1.HasExportButton = True
            Else
                CrystalReportViewer1.HasExportButton = False
            End If
            CrystalReportViewer1.HasDrillUpButton = True
            CrystalReportViewer1.HasDrilldownTabs = True
            CrystalReportViewer1.HasRefreshButton = True
            CrystalReportViewer1.HasSearchButton = True
            CrystalReportViewer1.HasGotoPageButton = True
            CrystalReportViewer1.HasPageNavigationButtons = True
            CrystalReportViewer1.HasZoomFactorList = True
            CrystalReportViewer1.DisplayStatusbar = True
            CrystalReportViewer1.EnableDrillDown = True

            CrystalReportViewer1.Zoom(100)
            CrystalReportViewer1.ToolPanelView = CrystalDecisions.Web.ToolPanelViewType.None

            Dim lsInvoiceNumber As String = ""
            Dim isQueryNumeric As Integer
            Dim lsSessName As String

            ' A numeric SessionName comes from the Search Invoice page and is used as a suffix on
            ' the InvoicePDF key. Any other value means no suffix.
            If Session("CalledFrom") = "Invoices" Then
                If Request.QueryString("SessionName") IsNot Nothing AndAlso _
                 IsNumeric(Request.QueryString("SessionName")) Then
                    isQueryNumeric = 1
                Else
                    isQueryNumeric = 0
                End If

                If isQueryNumeric Then
                    lsSessName = Request.QueryString("SessionName")
                Else
                    lsSessName = ""
                End If

                'Checking the session value is not null
                If Not (Session("IR_InvNum") Is Nothing) Then
                    ' Angle brackets are stripped so the invoice number can be used in a file
                    ' name.
                    lsInvoiceNumber = System.Web.HttpContext.Current.Session("IR_InvNum").ToString().Replace("<", "")
                    lsInvoiceNumber = lsInvoiceNumber.Replace(">", "")
                End If

                ' Single quotes are doubled before the invoice number goes into the SQL text. The
                ' query returns the project number of the first invoice with that number.
                Dim lsProjectNumber As String = gf_ExecuteQueryScalar("SELECT [Project_Number] FROM [Project] WHERE [Project_ID] = (SELECT TOP 1 project_ID FROM invoice WHERE invoice_number='" & Replace(CStr(System.Web.HttpContext.Current.Session("IR_InvNum")), "'", "''") & "')", System.Web.HttpContext.Current.Session("cnGlobal"))

                ' For downloads, the file name gets the project number as a prefix. For example,
                ' project P100 and invoice <42> give P100_Inv42. The viewer keeps the bare number.
                If Not IsNothing(lsProjectNumber) And Not lsProjectNumber = "" And Session("ViewOption") <> "VIEWER" Then
                    lsInvoiceNumber = lsProjectNumber & "_Inv" & lsInvoiceNumber
                End If

                Select Case Session("ViewOption")
                    Case "PDF"
                        Response.Clear()
                        Response.ContentType = "Application/pdf"
                        ' The sanitize method ends by redirecting to the exported file, so code
                        ' after this call does not run for PDF or RTF.
                        fp_sanitizeReportInvoiceViewerPaths(lsInvoiceNumber)
                    Case "RTF"
                        Response.Clear()
                        Response.ContentType = "Application/rtf"
                        fp_sanitizeReportInvoiceViewerPaths(lsInvoiceNumber)
                    Case Else
                        ' If no fresh document was handed over (for example on a postback), the
                        ' one already registered in ReportObjects is reattached through the index
                        ' in lblReportIndex.
                        If DirectCast(Session("InvoicePDF" & lsSessName), CrystalDecisions.CrystalReports.Engine.ReportDocument) Is Nothing Then 'on Search Invoice page Session name is numeric value.
                            fp_ReLinkReport()
                        Else
                            CrystalReportViewer1.ReportSource = DirectCast(System.Web.HttpContext.Current.Session("InvoicePDF" & lsSessName), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                            Session("currentReport") = Session("InvoicePDF" & lsSessName)
                        End If
                End Select

                ' InvoicePDF is a one-time hand-off. Once removed, later requests rely on
                ' currentReport and the ReportObjects list.
                Session.Remove("InvoicePDF" & lsSessName)
            Else
                Select Case Session("ViewOption")
                    Case "PDF"
                        Response.Clear()
                        Response.ContentType = "Application/pdf"
                        fp_sanitizeReportInvoiceViewerPaths()
                    ' For VIEWER the source was already set in Page_Init, so nothing is needed
                    ' here.
                    Case "VIEWER"
                    Case "RTF"
                        Response.Clear()
                        Response.ContentType = "Application/rtf"
                        fp_sanitizeReportInvoiceViewerPaths()
                    Case "EXPORT"
                        Response.Clear()
                        Response.ContentType = "Application/xls"
                        fp_sanitizeReportInvoiceViewerPaths()
                End Select
            End If

            If Session("currentReport") IsNot Nothing Then
                ' A stored document whose ReportSource is Nothing can no longer render. The user
                ' is alerted and the page stops before the document is registered again.
                If DirectCast(System.Web.HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).ReportSource Is Nothing Then ' In new browser instance  

                    Dim message As String = "This Page has lost the report connection.Please enable downloads in your browser\'s security settings and try again."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), "InfoAlert", "<script language=Javascript> alert('" & message & "');</script>")
                    CrystalReportViewer1.Dispose()
                    Exit Sub
                End If
            End If

            ' A document is registered only on the first request. Postbacks find it through the
            ' index written to lblReportIndex by fp_AddSessionArray.
            If Not Page.IsPostBack Then
                If Session("currentReport") IsNot Nothing Then

                    fp_AddSessionArray("currentReport")
                ElseIf Session("crReportDocument") IsNot Nothing Then

                    fp_AddSessionArray("crReportDocument")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the redirect URL for an exported file. It frees the session document and then calls
    ''' Response.Redirect, which ends the request. EXPORT maps to the CSV extension, and other
    ''' options use their own text (PDF, RTF) as the extension.
    ''' </summary>
    Private Sub fp_sanitizeReportInvoiceViewerPaths(Optional ByVal ls_InvNum As String = "", Optional ByRef iQueryString As String = "")
        Dim IsExport As Boolean = Session("ViewOption").ToString.ToUpper = "EXPORT"
        Dim iExp As String
        If IsExport Then
            iExp = "CSV"
        Else
            iExp = Session("ViewOption")
        End If
        Dim lsFileName As String = ""
        Dim lsTargetFilename As String = ""
        Dim lsPath As String = ""

        If Session("CalledFrom") = "Invoices" Then
            lsFileName = System.IO.Path.GetFileName(DirectCast(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).FilePath) 'get Report File Name Only
            ' The report's base name, with spaces changed to underscores, is removed from the path
            ' below so only the invoice part stays in the file name.
            lsTargetFilename = lsFileName.Remove(lsFileName.LastIndexOf(".")).Replace(" ", "_") 'remove the extension and replace " " with "_"

            If Session("currentReport") IsNot Nothing Then
                fp_AddSessionArray("currentReport")
            ElseIf Session("crReportDocument") IsNot Nothing Then
                fp_AddSessionArray("crReportDocument")
            End If

            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ' HOST mode adds a per-database folder named by DBID. Only a file name containing
                ' ".rpc" gets the invoice number and extension added.
                lsPath = "../ReportExport/" & System.Web.HttpContext.Current.Session("DBID") & "/" & lsFileName.Replace(".rpc", ls_InvNum & "." & iExp)
            Else
                lsPath = "../ReportExport/" & lsFileName.Replace(".rpc", "_" & ls_InvNum & "." & iExp)
            End If

            lsPath = Replace(lsPath, " ", "_", 1, -1, CompareMethod.Text)
            ' Worked example, non-HOST, PDF: file "Invoice A.rpc" and invoice P1_Inv42 give
            ' ../ReportExport/Invoice A_P1_Inv42.PDF. Changing spaces gives
            ' Invoice_A_P1_Inv42.PDF. Removing "Invoice_A_" leaves ../ReportExport/P1_Inv42.PDF.
            ' The repeated passes catch further copies of the base name, with or without the
            ' underscore.
            lsPath = Replace(lsPath, lsTargetFilename & "_", "", 1, -1, CompareMethod.Text)
            lsPath = Replace(lsPath, lsTargetFilename & "_", "", 1, -1, CompareMethod.Text) 'Make sure to remove the Report Name (lsTargetFilename), '_', and report filename so that the path is Date only.
            lsPath = Replace(lsPath, lsTargetFilename, "", 1, -1, CompareMethod.Text) 'And just in case ragged spaces/underscores get introduced somehow. Let's not leave anything behind
            lsPath = Replace(lsPath, lsTargetFilename, "", 1, -1, CompareMethod.Text)

            ' The document is closed and disposed before the redirect, so the session entry can't
            ' be rendered again afterwards.
            DirectCast(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            DirectCast(Session("InvoicePDF" & iQueryString), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            Response.Redirect(lsPath)
        Else
            lsFileName = System.IO.Path.GetFileName(DirectCast(Session(Request.QueryString("SessionName") & ""), CrystalDecisions.CrystalReports.Engine.ReportDocument).FilePath) 'get Report File Name Only

            If Session("currentReport") IsNot Nothing Then
                fp_AddSessionArray("currentReport")
            ElseIf Session("crReportDocument") IsNot Nothing Then
                fp_AddSessionArray("crReportDocument")
            End If

            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                ' The date text depends on the current culture and can contain slashes or spaces,
                ' so both become underscores. For example, Sales Report.rpt on a d/m/yyyy date
                ' with PDF gives Sales_Report_d_m_yyyy.PDF.
                lsPath = "../ReportExport/" & System.Web.HttpContext.Current.Session("DBID") & "/" & lsFileName.Replace(".rpt", "_" & Date.Today & "." & iExp).Replace(" ", "_").Replace("/", "_")
            Else
                lsPath = "../ReportExport/" & lsFileName.Replace(".rpt", "_" & Date.Today & "." & iExp).Replace(" ", "_").Replace("/", "_")
            End If

            DirectCast(Session(Request.QueryString("SessionName") & ""), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            DirectCast(Session(Request.QueryString("SessionName") & ""), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            DirectCast(Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            Response.Redirect(lsPath)
        End If
    End Sub

    ''' <summary>
    ''' Loads an invoice template, applies a record selection formula chosen by the calling page,
    ''' and stores the result under crReportDocument and in the viewer. It returns False on any
    ''' failure, including a template that can't be found.
    ''' </summary>
    Private Function InitCrystalViewer() As Boolean
        Dim sWhereClause, sRSF, sFileName As String
        Dim connInfo As ConnectionInfo
        Try

            Dim crReportDocument As New ReportDocument

            Dim rptTableLogOnInfos As New TableLogOnInfos
            Dim rptTableLogOnInfo As New TableLogOnInfo
            connInfo = New ConnectionInfo

            If Session("CalledFrom") = "Billing\InvReview.aspx" Or Session("CalledFrom") = "Billing\BReview.aspx" Then
                Session("s_FileName") = Session("Report_Name")
            End If

            sFileName = CStr(Session("s_FileName"))

            Try

                ' Only the exact name "stipulated sum" (any case) picks the Stipulated Sum
                ' template. Every other value falls back to Invoice A. The session value is
                ' overwritten with the resolved full path.
                If Session("s_FileName").ToString.ToLower = "stipulated sum" Then
                    Session("s_FileName") = GetCorrectPath(Request.PhysicalApplicationPath, "\Stipulated Sum.rpt")
                Else
                    Session("s_FileName") = GetCorrectPath(Request.PhysicalApplicationPath, "\Invoice A.rpt")
                End If

                ' If GetCorrectPath found nothing, the path is empty, Load fails and the function
                ' returns False.
                crReportDocument.Load(Session("s_FileName"))

            Catch ex As Exception
                Return False
            End Try

            Use_in_proc_RAS(crReportDocument, "")

            If Session("CalledFrom") = "Billing/InvReview.aspx" Then
                Session("TempCalledFrom") = "Billing/InvReview.aspx"
                sRSF = crReportDocument.RecordSelectionFormula.Trim
                sWhereClause = "{invoice.invoice_number}='" & Session("IR_InvNum") & "'"
            ElseIf Session("CalledFrom") = "Billing\BR.aspx" Then
                sRSF = crReportDocument.RecordSelectionFormula.Trim
                If Not Session("BR_TEDProjectID") Is Nothing Then
                    ' A trailing comma left by the caller's list building is trimmed. For example,
                    ' "12,15," becomes {Project.ProjectID} IN[12,15].
                    If Session("BR_TEDProjectID").ToString.EndsWith(",") Then
                        Session("BR_TEDProjectID") = Session("BR_TEDProjectID").ToString.Substring(0, Session("BR_TEDProjectID").ToString.Length - 1)
                    End If
                    sWhereClause = "{Project.ProjectID} IN[" & Session("BR_TEDProjectID") & "]"
                End If
            Else
                sRSF = crReportDocument.RecordSelectionFormula.ToString
            End If

            ' The three cases below are exclusive. When both formulas exist, the page's filter
            ' replaces the report's own formula. When only one exists, it is used wrapped in
            ' parentheses. An unset sWhereClause is Nothing, which VB compares equal to "".
            If (sRSF <> "") And (sWhereClause <> "") Then
                If sRSF <> "" Then
                    sRSF = sRSF.Trim
                    If sRSF.StartsWith("(") Then
                    Else
                        sRSF = "(" & sRSF & ")"
                    End If
                End If
                If sWhereClause <> "" Then
                    sWhereClause = sWhereClause.Trim
                    If sWhereClause.StartsWith("(") Then
                    Else
                        sWhereClause = "(" & sWhereClause & ")"
                    End If
                End If
                crReportDocument.RecordSelectionFormula = sWhereClause
            End If

            If (sRSF <> "" And sWhereClause = "") Then
                If sRSF <> "" Then
                    sRSF = sRSF.Trim
                    If sRSF.StartsWith("(") Then
                    Else
                        sRSF = "(" & sRSF & ")"
                    End If
                End If
                crReportDocument.RecordSelectionFormula = sRSF
            End If

            If (sRSF = "" And sWhereClause <> "") Then
                If sWhereClause <> "" Then
                    sWhereClause = sWhereClause.Trim
                    If sWhereClause.StartsWith("(") Then
                    Else
                        sWhereClause = "(" & sWhereClause & ")"
                    End If
                End If
                crReportDocument.RecordSelectionFormula = sWhereClause
            End If

            ' Storing the document under crReportDocument lets the first-request registration in
            ' Page_Load add it to ReportObjects.
            Session("crReportDocument") = crReportDocument

            CrystalReportViewer1.EnableViewState = True
            CrystalReportViewer1.ReportSource = crReportDocument

            If System.Globalization.CultureInfo.CurrentCulture.Name = "en-AU" Or System.Globalization.CultureInfo.CurrentCulture.Name = "en-NZ" Then
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Searches only the direct subfolders of RootDir for FileName, which must start with a
    ''' backslash, and returns the first match. It returns an empty string when RootDir is missing
    ''' or no subfolder has the file.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        Dim lsReturnPath As String = ""
        Dim lsDir As String
        If Directory.Exists(RootDir) Then
            Dim bPathFound As Boolean = False
            For Each lsDir In Directory.GetDirectories(RootDir)
                lsReturnPath = lsDir & FileName
                bPathFound = File.Exists(lsReturnPath)
                If bPathFound Then Exit For
            Next
            If bPathFound Then
                Return lsReturnPath
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Appends the document held in session key pSession to ReportObjects and writes its index to
    ''' lblReportIndex for later relinking. Slots are only nulled, never removed, so the list length
    ''' grows and earlier indices stay stable.
    ''' </summary>
    Private Sub fp_AddSessionArray(ByRef pSession As String)
        Dim reportDocumentList As ArrayList
        Dim index As Integer

        If Not Session("ReportObjects") Is Nothing Then
            reportDocumentList = Session("ReportObjects")
        Else
            reportDocumentList = New ArrayList
        End If

        Dim vcount As Integer
        For index = 0 To reportDocumentList.Count - 1
            If reportDocumentList(index) IsNot Nothing Then
                vcount = vcount + 1
            End If
        Next

        ' When ten documents are live, the five lowest-positioned ones are freed first. For
        ' example, 12 slots with 10 live leaves 5 live, and the new document goes in at index 12.
        If vcount = 10 Then
            fp_RemoveSessionArray(reportDocumentList, 5)
        End If

        index = reportDocumentList.Count
        reportDocumentList.Add(DirectCast(Session(pSession), CrystalDecisions.CrystalReports.Engine.ReportDocument))

        lblReportIndex.Text = index
        index += 1

        Session("ReportObjects") = reportDocumentList
    End Sub

    ''' <summary>
    ''' Walks from index 0, closing, disposing and nulling entries until pLimit non-empty slots have
    ''' been freed. Empty slots are skipped and don't count toward the limit.
    ''' </summary>
    Private Sub fp_RemoveSessionArray(ByRef sArray As ArrayList, ByRef pLimit As Integer)
        Dim index As Integer = 0
        Dim ReportDocument As ReportDocument
        For index = 0 To sArray.Count - 1
            If pLimit <> 0 Then
                ReportDocument = New ReportDocument
                ReportDocument = CType(sArray(index), CrystalDecisions.CrystalReports.Engine.ReportDocument)

                If ReportDocument IsNot Nothing Then
                    ReportDocument.Close()
                    ReportDocument.Dispose()
                    sArray(index) = Nothing
                    pLimit -= 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reattaches the registered document using the index kept in lblReportIndex, which is restored
    ''' from view state on postback. A slot freed by trimming or closing yields the expired-session
    ''' alert. Errors such as a missing list, empty label or out-of-range index are ignored
    ''' silently.
    ''' </summary>
    Protected Sub fp_ReLinkReport()

        Try

            Dim diff As String = lblReportIndex.Text
            Dim ReportDocument As New ReportDocument
            Dim reportDocumentList As New ArrayList
            reportDocumentList = Session("ReportObjects")
            ReportDocument = CType(reportDocumentList(CInt(diff)), CrystalDecisions.CrystalReports.Engine.ReportDocument)

            CrystalReportViewer1.ReportSource = ReportDocument

            If CrystalReportViewer1.ReportSource Is Nothing Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportView), "Alert Message", "<script language=Javascript> alert('Your session was expired. Please reopen your Report/Invoice.' ); </script>")
            End If
        Catch
        End Try
    End Sub

    Protected Sub CrystalReportViewer1_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.DataBinding

    End Sub

    ''' <summary>
    ''' Page navigation and refresh post back without the original source, so the document is
    ''' reattached from ReportObjects before the viewer handles the event.
    ''' </summary>
    Private Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Web.NavigateEventArgs) Handles CrystalReportViewer1.Navigate
        fp_ReLinkReport()
    End Sub

    Private Sub CrystalReportViewer1_ReportRefresh(ByVal source As Object, ByVal e As CrystalDecisions.Web.ViewerEventArgs) Handles CrystalReportViewer1.ReportRefresh
        fp_ReLinkReport()
    End Sub

#End Region

End Class
