' Helpers for Crystal Reports in an ASP.NET application: they point a report's database
' connections at the server and catalog held in session, reformat a report's date and currency
' fields, open the report viewer in a popup, and build the export folder path, e-mail texts and
' Report Center landing URLs. Every member reads from HttpContext.Current, so each one needs a
' live request with session state. The session keys gs_ServerName, gs_InitialCatalog, UseWinAuth,
' Mode and HostQueryString tie these members together. To build a URL,
' gp_LaunchReportCenterApplication picks a LandingModule, gf_BuildReportCenterLandingPageURL adds
' the query data, and gf_GetReportCenterAppURL supplies the base address.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.Configuration
Imports System.Web.HttpContext

Public Module mdlReports

    ''' <summary>
    ''' Module members are shared, so this one list is shared by every request and every session in
    ''' the application domain. Any code that changes it must allow for concurrent requests.
    ''' </summary>
    Public g_ReportObject As New ArrayList()

    ''' <summary>
    ''' Repoints each database connection of the report's client document at the session's server
    ''' and catalog. It copies the current connection, rewrites its OLE DB logon property bag, and
    ''' then swaps the copy in through DatabaseController.ReplaceConnection. A non-empty
    ''' fs_ArchiveConnectString only changes the catalog name; its content is never read.
    ''' </summary>
    Sub Use_in_proc_RAS(ByRef m_crNetDoc As ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim m_crDBFields As CrystalDecisions.ReportAppServer.DataDefModel.Fields
        Dim m_crSubreportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim m_crSubConnInfos As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim m_crSubConnInfo As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim m_crOrgConnInfo As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim m_crPropBag As CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag
        Dim j As Short

        m_crDBFields = New CrystalDecisions.ReportAppServer.DataDefModel.Fields()

        m_crSubConnInfos = New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos()
        m_crSubConnInfo = New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo()
        ' This one ConnectionInfo object is reused on every pass of the loop, and CopyTo
        ' overwrites it with the current connection each time.
        m_crOrgConnInfo = New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo()
        m_crPropBag = New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag()

        m_crSubreportClientDoc = m_crNetDoc.ReportClientDocument
        m_crSubConnInfos = m_crSubreportClientDoc.DatabaseController.GetConnectionInfos(Nothing)

        ' VB evaluates the For bound once, so the loop runs for the original number of connections
        ' even though each pass adds m_crOrgConnInfo to the collection.
        For j = 0 To m_crSubConnInfos.Count - 1
            m_crSubConnInfo = m_crSubConnInfos.Item(j)
            CType(m_crSubConnInfos.Item(j), CrystalDecisions.ReportAppServer.DataDefModel.ISCRConnectionInfo).CopyTo(m_crOrgConnInfo, True)

            m_crPropBag = CType(m_crSubConnInfo.Attributes.ObjectValue("QE_LogonProperties"), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)
            ' These keys are seeded with "0" so that each one exists in the bag before the With
            ' block below gives it its real value.
            m_crPropBag.Add("Connect Timeout", "0")
            m_crPropBag.Add("General Timeout", "0")
            m_crPropBag.Add("Initial Catalog", "0")
            m_crPropBag.Add("Integrated Security", "0")
            m_crPropBag.Add("Tag with column collation when possible", "0")
            m_crPropBag.Add("Use Encryption for Data", "0")
            m_crPropBag.Remove("Database Type")
            With m_crPropBag
                .Item("Data Source") = System.Web.HttpContext.Current.Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"

                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"
                ' In archive mode the catalog takes the suffix "ARK": a session catalog "Sales"
                ' becomes "SalesARK".
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = System.Web.HttpContext.Current.Session("gs_InitialCatalog")
                Else : .Item("Initial Catalog") = System.Web.HttpContext.Current.Session("gs_InitialCatalog") & "ARK"
                End If
                ' A UseWinAuth value of 0 selects SQL logon with the session's user name and
                ' password. Any other value turns on integrated security, and no credentials are
                ' set then.
                If System.Web.HttpContext.Current.Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else : .Item("Integrated Security") = "1"
                End If
                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"
            End With

            With m_crPropBag
                m_crSubConnInfos(j).Attributes("QE_LogonProperties") = m_crPropBag
            End With

            m_crSubConnInfos(j).Attributes("QE_ServerDescription") = System.Web.HttpContext.Current.Session("gs_ServerName")

            ' QE_DatabaseName is given the session catalog exactly as stored, with no archive
            ' suffix.
            m_crSubConnInfos.Item(j).Attributes.Item("QE_DatabaseName") = System.Web.HttpContext.Current.Session("gs_InitialCatalog")
            If System.Web.HttpContext.Current.Session("UseWinAuth") = 0 Then
                m_crSubConnInfos.Item(j).UserName = CStr(System.Web.HttpContext.Current.Session("gs_saUID"))
                m_crSubConnInfos.Item(j).Password = CStr(System.Web.HttpContext.Current.Session("gs_saPWD"))
            End If

            ' The edited bag is also attached to the copied connection, because that copy is the
            ' "new" connection passed to ReplaceConnection.
            m_crOrgConnInfo.Attributes.ObjectValue("QE_LogonProperties") = m_crPropBag
            m_crSubConnInfos.Add(m_crOrgConnInfo)

            CType(m_crSubConnInfos, CrystalDecisions.ReportAppServer.DataDefModel.ISCRConnectionInfos).Item(j) = m_crOrgConnInfo
            ' The connection is re-read from the controller so that the "old" argument to
            ' ReplaceConnection is the connection the document actually holds now.
            m_crSubConnInfo = m_crSubreportClientDoc.DatabaseController.GetConnectionInfos(Nothing).Item(j)

            m_crDBFields = m_crSubreportClientDoc.DataDefController.DataDefinition.ParameterFields


            ' The current parameter fields are passed along so that the replacement carries them
            ' over to the new connection.
            m_crSubreportClientDoc.DatabaseController.ReplaceConnection(m_crSubConnInfo, m_crOrgConnInfo, m_crDBFields, 4)

        Next j


    End Sub

    ''' <summary>
    ''' Stores the report name and navigation flags in session, then registers a script that opens
    ''' ReportView.aspx in a popup window. The viewer page relies on those session values.
    ''' </summary>
    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As System.Web.SessionState.HttpSessionState, ByVal Page1 As System.Web.UI.Page, Optional ByVal ChangePath As Boolean = False, Optional ByVal FiltersEnabled As Boolean = False)
        Dim strHTMLEnd, ReportURL As String
        Dim reportGuid As Guid
        Dim IsError As Boolean
        Dim EnteredPrice As String
        Dim strFormula() As String
        Dim strFields() As String

        ' The comparison is case-insensitive. Reports "IR" and "BR" keep the CalledFrom and
        ' TempCalledFrom values in session, and every other report clears them.
        If ReportName.ToUpper = "IR" OrElse ReportName.ToUpper = "BR" Then
        Else
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing

        End If

        System.Web.HttpContext.Current.Session("currentReport") = Nothing
        ' Report_Name receives the name before the GUID is appended to it.
        Session("Report_Name") = ReportName

        reportGuid = Guid.NewGuid()
        ReportName += reportGuid.ToString()
        ' ReportFromNavigator is the inverse of FiltersEnabled. With the default False it is set
        ' to True.
        If FiltersEnabled Then Session("ReportFromNavigator") = False Else Session("ReportFromNavigator") = True
        ' InStr returns positions, and Or combines them bitwise, so the result is non-zero
        ' whenever any of the five tested characters is present. The default GUID text always
        ' contains hyphens, so the loop runs at least once. Replace removes every occurrence, so a
        ' single pass is enough. "&" and "+" are stripped as well, but they do not keep the loop
        ' going.
        Do While InStr(ReportName, " ") Or InStr(ReportName, "(") Or InStr(ReportName, ")") Or InStr(ReportName, "-") Or InStr(ReportName, ",")
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        Loop
        EnteredPrice = ""
        strHTMLEnd = ""
        IsError = True
        ReDim strFormula(0)
        ReDim strFields(0)
        ' Pass ChangePath when the calling page sits one folder deeper, so the relative URL climbs
        ' out of that folder first.
        If ChangePath Then
            ReportURL = "../ReportCenter/ReportView.aspx"
        Else : ReportURL = "ReportCenter/ReportView.aspx"
        End If
        ' The window name passed to window.open is always "Reports", so repeated calls load into
        ' one named browser window rather than opening new ones.
        ReportName = "Reports"
        ' ASP.NET emits only the first script registered under a given type and key, so calling
        ' this twice within one page request opens a single window.
        Page1.ClientScript.RegisterClientScriptBlock(GetType(Page), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ReportURL & "','" & ReportName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

    End Sub

    ''' <summary>
    ''' Walks every report object of the main report and, one level down, every object of each
    ''' subreport. Currency fields get a trailing, floating currency symbol. Date and date-time
    ''' fields are shown as date only, in the order dd.MM.yyyy with leading zeros and a four-digit
    ''' year. Each edited object is written back through ReportObjectController.Modify.
    ''' </summary>
    Sub gp_AdaptFinnishInvoices(ByRef prpt As ReportDocument)

        Dim prodObjs As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
        prodObjs = prpt.ReportClientDocument.ReportDefController.ReportObjectController.GetAllReportObjects()

        Dim objProd As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject
        Dim Frm As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject

        ' The empty Catch stops at the first exception. Objects modified before it keep their new
        ' format, and the rest are left as they were.
        Try

            For Each objProd In prodObjs

                If objProd.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField Then
                    ' Implicit narrowing to FieldObject; it is reached only when Kind says the
                    ' object is a field.
                    Frm = objProd

                    If Frm.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then

                        Frm.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                        Frm.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                        ' The edited object is passed as both the old and the new object, so the
                        ' controller replaces the object with its edited self.
                        prpt.ReportClientDocument.ReportDefController.ReportObjectController.Modify(Frm, Frm)

                    ElseIf Frm.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField Or _
                        Frm.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then
                        Frm.FieldFormat.DateFormat.DateFirstSeparator = "."
                        Frm.FieldFormat.DateFormat.DateSecondSeparator = "."
                        Frm.FieldFormat.DateFormat.DayFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                        Frm.FieldFormat.DateFormat.YearFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrYearFormatEnum.crYearFormatLongYear
                        Frm.FieldFormat.DateFormat.MonthFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                        Frm.FieldFormat.DateFormat.DateOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear
                        Frm.FieldFormat.DateFormat.SystemDefaultType = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                        Frm.FieldFormat.DateTimeFormat.DateTimeOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                        prpt.ReportClientDocument.ReportDefController.ReportObjectController.Modify(Frm, Frm)

                    End If

                ElseIf objProd.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrReportObjectKindEnum.crReportObjectKindText Then
                    Dim txtResult As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject = CType(objProd, CrystalDecisions.ReportAppServer.ReportDefModel.TextObject)

                    Dim txtResultLine As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraphs = txtResult.Paragraphs

                    ' Inside a text object, every embedded field element gets both the date and
                    ' the currency settings, whatever its type. The whole text object is then
                    ' modified again for each such element, so a text object with three field
                    ' elements is sent to Modify three times.
                    For Each paragraph As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph In txtResultLine
                        For Each paragraphElement As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElement In paragraph.ParagraphElements
                            If paragraphElement.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrParagraphElementKindEnum.crParagraphElementKindField Then
                                Dim Frm2 As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement = CType(paragraphElement, CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement)
                                Frm2.FieldFormat.DateFormat.DateFirstSeparator = "."
                                Frm2.FieldFormat.DateFormat.DateSecondSeparator = "."
                                Frm2.FieldFormat.DateFormat.DayFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                Frm2.FieldFormat.DateFormat.YearFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrYearFormatEnum.crYearFormatLongYear
                                Frm2.FieldFormat.DateFormat.MonthFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                Frm2.FieldFormat.DateFormat.SystemDefaultType = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                Frm2.FieldFormat.DateTimeFormat.DateTimeOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                Frm2.FieldFormat.DateFormat.DateOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear

                                Frm2.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                Frm2.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                prpt.ReportClientDocument.ReportDefController.ReportObjectController.Modify(txtResult, txtResult)
                            End If
                        Next
                    Next

                ElseIf objProd.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrReportObjectKindEnum.crReportObjectKindSubreport Then

                    Dim oneSubrpt As CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject = DirectCast(objProd, CrystalDecisions.ReportAppServer.ReportDefModel.SubreportObject)
                    ' Subreport objects are edited through the subreport's own client document,
                    ' which is looked up by name. Changes made through the main document's
                    ' controller would not reach them.
                    Dim oneSubClientDoc As CrystalDecisions.ReportAppServer.Controllers.SubreportClientDocument = prpt.ReportClientDocument.SubreportController.GetSubreport(oneSubrpt.SubreportName)
                    Dim prodObjs2 As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects = oneSubClientDoc.ReportDefController.ReportObjectController.GetAllReportObjects()

                    ' Subreport objects get the same rules as the main report. Subreports nested
                    ' inside a subreport are not visited.
                    For Each objProd2_ As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject In prodObjs2

                        If objProd2_.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField Then
                            Dim objProd2 As CrystalDecisions.ReportAppServer.ReportDefModel.FieldObject = objProd2_
                            If objProd2.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeCurrencyField Then

                                objProd2.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                objProd2.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol

                                oneSubClientDoc.ReportDefController.ReportObjectController.Modify(objProd2, objProd2)

                            ElseIf objProd2.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField Or _
                            objProd2.FieldValueType = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then

                                objProd2.FieldFormat.DateFormat.DateFirstSeparator = "."
                                objProd2.FieldFormat.DateFormat.DateSecondSeparator = "."
                                objProd2.FieldFormat.DateFormat.DayFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                objProd2.FieldFormat.DateFormat.YearFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrYearFormatEnum.crYearFormatLongYear
                                objProd2.FieldFormat.DateFormat.MonthFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                objProd2.FieldFormat.DateFormat.DateOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear
                                objProd2.FieldFormat.DateFormat.SystemDefaultType = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                objProd2.FieldFormat.DateTimeFormat.DateTimeOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly

                                oneSubClientDoc.ReportDefController.ReportObjectController.Modify(objProd2, objProd2)

                            End If

                        ElseIf objProd2_.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrReportObjectKindEnum.crReportObjectKindText Then
                            Dim txtResult As CrystalDecisions.ReportAppServer.ReportDefModel.TextObject = CType(objProd2_, CrystalDecisions.ReportAppServer.ReportDefModel.TextObject)

                            Dim txtResultLine As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraphs = txtResult.Paragraphs

                            For Each paragraph As CrystalDecisions.ReportAppServer.ReportDefModel.Paragraph In txtResultLine
                                For Each paragraphElement As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphElement In paragraph.ParagraphElements
                                    If paragraphElement.Kind = CrystalDecisions.ReportAppServer.ReportDefModel.CrParagraphElementKindEnum.crParagraphElementKindField Then
                                        Dim Frm2 As CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement = CType(paragraphElement, CrystalDecisions.ReportAppServer.ReportDefModel.ParagraphFieldElement)
                                        Frm2.FieldFormat.DateFormat.DateFirstSeparator = "."
                                        Frm2.FieldFormat.DateFormat.DateSecondSeparator = "."
                                        Frm2.FieldFormat.DateFormat.DayFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrDayFormatEnum.crDayFormatLeadingZeroNumericDay
                                        Frm2.FieldFormat.DateFormat.YearFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrYearFormatEnum.crYearFormatLongYear
                                        Frm2.FieldFormat.DateFormat.MonthFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrMonthFormatEnum.crMonthFormatLeadingZeroNumericMonth
                                        Frm2.FieldFormat.DateFormat.SystemDefaultType = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateSystemDefaultTypeEnum.crDateSystemDefaultTypeNotUsingDefaults
                                        Frm2.FieldFormat.DateTimeFormat.DateTimeOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                                        Frm2.FieldFormat.DateFormat.DateOrder = CrystalDecisions.ReportAppServer.ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear

                                        Frm2.FieldFormat.NumericFormat.CurrencyPosition = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencyPositionFormatEnum.crCurrencyPositionFormatTrailingCurrencyInsideNegative
                                        Frm2.FieldFormat.NumericFormat.CurrencySymbolFormat = CrystalDecisions.ReportAppServer.ReportDefModel.CrCurrencySymbolTypeEnum.crCurrencySymbolTypeFloatingSymbol
                                        oneSubClientDoc.ReportDefController.ReportObjectController.Modify(txtResult, txtResult)
                                    End If
                                Next
                            Next

                        End If

                    Next

                Else
                    Continue For
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The physical folder that report exports and e-mail attachments are written to:
    ''' Session("gs_ReportExportsPath"), set at start. pSessionFolder gives this session's own
    ''' sub-folder of it, which frmEmail deletes whole once the mail is sent.
    ''' </summary>
    Public Function gf_GetReportExportsPhysicalFolderPath(ByVal pSessionFolder As Boolean) As String
        ' Appending "" turns a missing session value into an empty string, so the fallback test
        ' below works.
        Dim lPath As String = HttpContext.Current.Session("gs_ReportExportsPath") & ""
        ' With no configured path, the folder defaults to ReportExports under the application's
        ' physical root.
        If lPath = "" Then lPath = HttpContext.Current.Request.PhysicalApplicationPath & "ReportExports\"
        ' The trailing backslash lets the session ID be appended as a sub-folder name. For
        ' example, "C:\Exp" becomes "C:\Exp\" and then "C:\Exp\" followed by the session ID. The
        ' session form has no trailing backslash.
        If Not lPath.EndsWith("\") Then lPath &= "\"
        If pSessionFolder Then lPath &= HttpContext.Current.Session.SessionID
        Return lPath
    End Function

    ''' <summary>
    ''' Subject (0), attachment name (1) and message (2) for e-mailing a document. For an invoice
    ''' (pType "INVOICE", pTypeID its number) they come from that invoice: "Invoice N from
    ''' company", "Invoice_N" and the invoice's message. Anything else gives empty elements,
    ''' and the caller keeps its own defaults.
    ''' </summary>
    Public Function gf_BuildEmailElements(ByVal pType As String, ByVal pTypeID As String, ByVal pSelectionFormula As String) As String()
        Dim lElements() As String = {"", "", ""}
        ' The invoice number is passed as an NVarChar parameter rather than pasted into the SQL
        ' text. Only the first matching row is used.
        If pType = "INVOICE" AndAlso pTypeID <> "" Then
            Dim lData As New SQLNative
            lData.AddParameter("@invoice_number", SqlDbType.NVarChar, pTypeID)
            Dim dt As DataTable = lData.ExecuteSqlDatatable("SELECT invoice_number, invoice_system_message FROM invoice WHERE invoice_number = @invoice_number")
            If dt.Rows.Count > 0 Then
                lElements(0) = "Invoice " & dt.Rows(0)("invoice_number") & " from " & Trim(HttpContext.Current.Session("gs_CoName") & "")
                lElements(1) = "Invoice_" & dt.Rows(0)("invoice_number")
                ' Concatenating with "" turns a NULL message (DBNull) into an empty string.
                lElements(2) = dt.Rows(0)("invoice_system_message") & ""
            End If
        End If
        Return lElements
    End Function

    ''' <summary>
    ''' Each value matches one LoadApp query-string value that the Report Center landing page
    ''' accepts.
    ''' </summary>
    Public Enum LandingModule
        ContextReport
        ReportCenter
        Invoice
        BulkInvoice
        CustomInvoice
        CustomReport
    End Enum
    ''' <summary>
    ''' Maps the current request's LoadApp query value, compared case-insensitively, to a landing
    ''' URL. Any unrecognised non-blank LoadApp returns "", even when isContextReport is True. Only
    ''' a missing or blank LoadApp lets isContextReport choose the ContextReport page.
    ''' </summary>
    Public Function gp_LaunchReportCenterApplication(Optional ByVal isContextReport As Boolean = False) As String
        gp_LaunchReportCenterApplication = ""

        If Not String.IsNullOrWhiteSpace(HttpContext.Current.Request.QueryString("LoadApp")) Then
            If HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "REPORTCENTER" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ReportCenter)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CONTEXTREPORT" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "INVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.Invoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "BULKINVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.BulkInvoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CUSTOMINVOICE" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.CustomInvoice)
            ElseIf HttpContext.Current.Request.QueryString("LoadApp").ToUpper = "CUSTOMREPORT" Then
                gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.CustomReport)
            End If
        ElseIf isContextReport Then
            gp_LaunchReportCenterApplication = gf_BuildReportCenterLandingPageURL(LandingModule.ContextReport)
        End If
    End Function
    ''' <summary>
    ''' The URL is the base address from gf_GetReportCenterAppURL, followed by "?LoadApp=" and the
    ''' module. In HOST mode the session's HostQueryString comes next. Then come any module-specific
    ''' ReportCenterReportInfo and, always last, ReportCenterConfigInfo. Without HOST mode,
    ''' ReportCenter yields base?LoadApp=ReportCenter&amp;ReportCenterConfigInfo=...
    ''' </summary>
    Public Function gf_BuildReportCenterLandingPageURL(ByVal pLandingModule As LandingModule) As String
        gf_BuildReportCenterLandingPageURL = ""
        Dim lReportCenterAppURL As String = ""

        ''''''''''''''''''''''''''''''''''''''''
        '' STEP 1: Get the stem URL
        lReportCenterAppURL = gf_GetReportCenterAppURL()
        ''''''''''''''''''''''''''''''''''''''''

        Dim lConString As String = ""

        ' The connection string goes through DoEncryptSafeMode and UrlEncode here. It is then
        ' embedded in the configuration string, which goes through both steps again below.
        lConString = System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(HttpContext.Current.Session("gs_ConnectString")))

        Dim lConfigurationInfo As String = ""

        ' Every piece starts with "&" so the receiving page can split the decoded text into
        ' name/value pairs. Session values are inserted as they are, without encoding.
        lConfigurationInfo = "&DBConString=" & lConString & "&UserID=" & HttpContext.Current.Session("gs_user_id") & _
                             "&PFFullName=" & HttpContext.Current.Session("ProdFlavorFullName") & _
                             "&DBEMsg=" & HttpContext.Current.Session("DashBoardEvalMessage") & _
                             "&PMode=" & HttpContext.Current.Session("ProductMode")

        lConfigurationInfo = System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode(lConfigurationInfo))

        ''We need to add the new parameter in the connection string for Host Mode. Also, landing path depends on host or not
        Dim lLandingPage As String = String.Empty
        If pLandingModule = LandingModule.ReportCenter Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=ReportCenter&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=ReportCenter"
            End If
        ElseIf pLandingModule = LandingModule.ContextReport Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=ContextReport&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=ContextReport"

            End If

            ' The context report's SessionName, sort and SelectionFormula are copied from the
            ' current request's query string. They are packed into one encoded
            ' ReportCenterReportInfo value.
            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&SessionName=" & HttpContext.Current.Request.QueryString("SessionName") & "&sort=" & HttpContext.Current.Request.QueryString("sort") & "&SelectionFormula=" & HttpContext.Current.Request.QueryString("SelectionFormula")))
        ElseIf pLandingModule = LandingModule.Invoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=INVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=INVOICE"
            End If

            ' The invoice options from the incoming query string travel together in
            ' ReportCenterReportInfo. CustomInvoice and CustomReport carry no such value.
            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&InvoiceNo=" & HttpContext.Current.Request.QueryString("InvoiceNo") & "&IsEmail=" & HttpContext.Current.Request.QueryString("IsEmail") & "&AttachIntoSingle=" & HttpContext.Current.Request.QueryString("AttachIntoSingle") & "&UniqueKeyInvoice=" & HttpContext.Current.Request.QueryString("UniqueKeyInvoice") & "&EmailString=" & HttpContext.Current.Request.QueryString("EmailString")))
        ElseIf pLandingModule = LandingModule.BulkInvoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=BULKINVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=BULKINVOICE"
            End If
            lLandingPage = lLandingPage & "&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(mdlEncryption.DoEncryptSafeMode("&InvoiceNos=" & HttpContext.Current.Request.QueryString("InvoiceNos")))
        ElseIf pLandingModule = LandingModule.CustomInvoice Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMINVOICE&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMINVOICE"
            End If
        ElseIf pLandingModule = LandingModule.CustomReport Then
            If HttpContext.Current.Session("Mode") = "HOST" Then
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMREPORT&" & HttpContext.Current.Session("HostQueryString")
            Else
                lLandingPage = lReportCenterAppURL & "?LoadApp=CUSTOMREPORT"
            End If
        End If

        ' ReportCenterConfigInfo is appended for every module, so the target always receives the
        ' connection and user details.
        lLandingPage = lLandingPage & "&ReportCenterConfigInfo=" & lConfigurationInfo

        Return lLandingPage
    End Function
    ''' <summary>
    ''' In HOST mode the URL is always built from the current request. Otherwise the order is: the
    ''' REPORTCENTER_URL setting, with the built URL as its default; then the ReportCenterAppURL
    ''' entry in the file named by gs_SettingPath; then the built URL. The chosen setting value is
    ''' cached in Session("ReportCenterURL").
    ''' </summary>
    Public Function gf_GetReportCenterAppURL() As String
        Dim lReportCenterAppURL As String = String.Empty

        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim lCurrentRequest As HttpRequest

            lCurrentRequest = System.Web.HttpContext.Current.Request

            Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

            If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                lAppVirturalPath = ""
            End If

            'Host URL: http://<server name>
            'Apps URL: http://<server name>/<sub application>
            '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
            '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
            '   You can host a website within a website. Those sub-websites have virtual directories. 
            '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
            Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/Framework4x HOST MODE
            lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
        Else
            ' If building the URL throws, the exception is swallowed and the default passed to
            ' gf_GetSettings is an empty string.
            Try
                Dim lCurrentRequest As HttpRequest

                lCurrentRequest = System.Web.HttpContext.Current.Request

                Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

                If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                    lAppVirturalPath = ""
                End If

                'Analytics URL: http://<server name>/<company DB>
                'Apps URL: http://<server name>/<company DB>/<sub application>
                '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
                '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
                '   You can host a website within a website. Those sub-websites have virtual directories. 
                '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
                Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/<company DB>
                lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
            Catch ex As Exception

            End Try

            ' The result is written to session on every non-host call, so a later change to the
            ' setting is picked up on the next call.
            HttpContext.Current.Session("ReportCenterURL") = gf_GetSettings("", "REPORTCENTER_URL", lReportCenterAppURL, "String")

            If HttpContext.Current.Session("ReportCenterURL") = "" Then
                Dim lSettingURL As String = Nothing
                lSettingURL = ff_GetSettings("APPSETTINGS", "ReportCenterAppURL", HttpContext.Current.Session("gs_SettingPath"))
                ' A non-blank file setting wins. A blank one falls back to the URL built from the
                ' current request, the same URL computed above.
                If lSettingURL.Trim <> "" Then
                    lReportCenterAppURL = lSettingURL
                Else
                    Dim lCurrentRequest As HttpRequest

                    lCurrentRequest = System.Web.HttpContext.Current.Request

                    Dim lAppVirturalPath = System.Web.HttpRuntime.AppDomainAppVirtualPath

                    If String.IsNullOrWhiteSpace(lAppVirturalPath) OrElse lAppVirturalPath = "/" Then
                        lAppVirturalPath = ""
                    End If

                    'Analytics URL: http://<server name>/<company DB>
                    'Apps URL: http://<server name>/<company DB>/<sub application>
                    '   When AO::RC is run in the root (of a website or sub website) then lAppVirtualPath is an empty string
                    '   When AO::RC is run in a virutal directory (of a website or sub website) then lAppVirtualPath is "/AO::RC"
                    '   You can host a website within a website. Those sub-websites have virtual directories. 
                    '   That is what lAppVirtualPath is coming back as here, a Virtual Directory of a Sub Website
                    Dim lAppURL As String = String.Format("{0}://{1}{2}", lCurrentRequest.Url.Scheme, lCurrentRequest.Url.Authority, lAppVirturalPath) ' e.g. http://localhost/<company DB>
                    lReportCenterAppURL = lAppURL & "/ReportCenter/Default.aspx"
                End If
            Else
                lReportCenterAppURL = HttpContext.Current.Session("ReportCenterURL")
            End If
        End If

        Return lReportCenterAppURL
    End Function
End Module
