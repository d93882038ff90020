#Region " Imports...."

Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Microsoft.VisualBasic

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient


#End Region


Partial Public Class frmEmail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Export format chosen from the EmailType query value ("PDF", "EXCEL" or "WORD"). Page_Load
    ''' sets it on every request, including the Send postback, because a page field does not survive
    ''' between requests. fp_SendMail's export Select reads it. When EmailType is absent it stays
    ''' Nothing and the export falls to the Word case.
    ''' </summary>
    Private f_EmailFormat As String
    ''' <summary>
    ''' Base names for attachments, collected by fp_SetCustomSubjectAndAttachments in single-email
    ''' mode. fp_SendMail indexes it with its loop counter for fallback file names and clears it in
    ''' its Finally block. Each page instance makes a new list, so it holds only what the current
    ''' request added.
    ''' </summary>
    Public f_AttachmentName As New ArrayList
    ''' <summary>
    ''' The one report being mailed when reports are not combined into a single email. Page_Load
    ''' takes it from the Session entry named by the ReportDoc query value, or else from
    ''' "RptInEmail". fp_SendMail adds it to g_ReportObject so the same export loop serves both
    ''' modes.
    ''' </summary>
    Private f_ReportObj As CrystalDecisions.CrystalReports.Engine.ReportDocument


    ''' <summary>
    ''' Runs on every request. It checks the session, fills the form on the first load and re-adds a
    ''' posted attachment on postbacks. It then derives the attachment name and format from
    ''' EmailType and last applies the configured CC and BCC. Click handlers run after it, so
    ''' f_EmailFormat and f_ReportObj are ready when fp_SendMail runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ''*** Check for user session...
        If Session("ID") <> Session.SessionID Then
            ' A session whose stored "ID" does not match the current session ID is treated as
            ' expired; Response.End stops the request, so nothing below runs.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Product flavor and mode go to the browser as hidden fields for the page's script.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'Added this code as we are doing postbacks for each attachment getting added
        If Not (IsPostBack) Then

            'getting the subject value from querystring
            txtSubject.Text = Request.QueryString.Get("EasyName")
            'getting message for Email
            If Request.QueryString.Get("FullFileName") <> Nothing Then
                ' Only the file name after the last backslash is tested, so "C:\Rpts\Inv.rpc"
                ' matches by its ".RPC" ending in any case. Only then is the per-user message
                ' setting read, keyed by the upper-cased user ID plus "_EMAIL_MESSAGE" (user
                ' "jdoe" gives "JDOE_EMAIL_MESSAGE").
                If (Request.QueryString.Get("FullFileName").Substring(Request.QueryString.Get("FullFileName").LastIndexOf("\") + 1)).ToUpper.EndsWith(".RPC") Then
                    txtMessage.Text = gf_GetSettings("", UCase(Session("gs_UserID")) & "_EMAIL_MESSAGE", "", "String")
                End If
            End If

            If txtMessage.Text <> "" Then
                ' The stored message goes through CRTF2Text before it is shown in the text box; an
                ' empty setting skips the call.
                txtMessage.Text = CRTF2Text(txtMessage.Text)
            End If

            ' The client script returns false, cancelling the postback, when both To and CC are
            ' empty. fp_SendMail repeats the same test on the server, so the rule also holds when
            ' the script does not run.
            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")

            '''Dynamic Control Id will be unique for each Invoice/Statement and Specific to particular Session
            ViewState.Item("UniqueKeyInvoice") = ""
            ' The invoice number makes the attachment list's Session key unique per invoice:
            ' pInvNumber "1001" gives "DynamicControls1001", and without it the key is plain
            ' "DynamicControls". The key lives in ViewState so the Send postback finds the same
            ' list.
            If Not IsNothing(Request.Params("pInvNumber")) Then
                ViewState.Item("UniqueKeyInvoice") = Request.Params("pInvNumber")
            End If
            ' A fresh open discards any attachment list left under this key, so files added in an
            ' earlier window for the same invoice are not sent again.
            Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) = Nothing

            '''By default Email will send for all Reports or Invoices
            If Session("gbAttachInvtoSingleEmail") = False Then
                ''For single invoice email
                ''activities while emailing the report
                If (Not (Request.QueryString.Item("ReportDoc") Is Nothing)) Then
                    ' The query value names the Session entry that holds the report, not the
                    ' report itself.
                    f_ReportObj = Session(Request.QueryString.Item("ReportDoc"))
                    Dim pEmailTo As String = IIf(Not (Request.Params.Item("EmailTo") Is Nothing), Request.Params.Item("EmailTo").Trim(), "")
                    ' With no EmailTo given, the To box defaults to the configured sender address.
                    If pEmailTo = "" Then pEmailTo = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                    Dim pSubject As String = IIf(Not (Request.Params.Item("pSubject") Is Nothing), Request.Params.Item("pSubject").Trim(), "")
                    If IsPostBack = False Then
                        txtTo.Text = pEmailTo
                        txtSubject.Text = pSubject
                    Else
                        If txtTo.Text = "" And pEmailTo <> "" Then txtTo.Text = pEmailTo
                        If txtSubject.Text = "" And pSubject <> "" Then txtSubject.Text = pSubject
                    End If
                Else
                    ' Without a ReportDoc key, the report placed in Session as "RptInEmail" is
                    ' used.
                    f_ReportObj = Session.Item("RptInEmail")
                End If
                ' Sets subject, message and attachment name from the report. It reads the report's
                ' FileName, so a report must have been found in Session by this point.
                Call fp_SetCustomSubjectAndAttachments(f_ReportObj)
            Else
                ''*************************Single Email*****************
                For Each l_ReportObj As Object In g_ReportObject
                    Call fp_SetCustomSubjectAndAttachments(l_ReportObj)
                Next
                ' A non-empty EmailTo query value wins; otherwise the configured sender address is
                ' used as the recipient.
                If Not Request.QueryString.Item("EmailTo") Is Nothing AndAlso Request.QueryString.Item("EmailTo") <> "" Then
                    txtTo.Text = Request.QueryString.Item("EmailTo")
                Else
                    txtTo.Text = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                End If
            End If

        Else
            ' Send posts back: the report is the one the form was opened with, as on the first load.
            f_ReportObj = If(Request.QueryString.Item("ReportDoc") IsNot Nothing, Session(Request.QueryString.Item("ReportDoc")), Session.Item("RptInEmail"))
            ' The browser posts the encoded path of a newly uploaded file in this hidden field.
            ' fp_AddAttachments decodes it, checks it and lists it, then empties the field so the
            ' file is not added twice.
            If AttachmentTempName.Value <> "" Then
                fp_AddAttachments(AttachmentTempName.Value)
            End If

        End If

        ''''Setting the subject field
        If Not Request.QueryString.Item("EmailType") Is Nothing Then
            ' Separator array for String.Split: splitting on the whole string "AND" isolates the
            ' first clause of the selection formula.
            Dim bb(0) As String
            bb(0) = "AND"
            Dim l_InvNumber As String = ""
            Dim d_ProjectNumber As String = ""
            ' In VB a missing ViewState value also compares equal to "", so the formula is parsed
            ' only until a name has been stored; after that the stored name is reused. Example:
            ' the formula {invoice.invoice_number} = "1001" is upper-cased and its first clause
            ' split at "=". Trimming and removing the quotes then gives 1001.
            If Me.ViewState("FileName") Is Nothing AndAlso Me.ViewState("FileName") = "" AndAlso f_ReportObj IsNot Nothing Then
                If f_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                    l_InvNumber = f_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Trim.Replace("  )", "").Replace("""", "")
                End If
            Else
                l_InvNumber = Me.ViewState("FileName")
            End If

            If l_InvNumber <> "" Then
                ' Single quotes in the number are doubled so it stays inside the SQL string
                ' literal; the subquery takes the first invoice with that number.
                d_ProjectNumber = "SELECT project_number FROM project WHERE project_id = (SELECT TOP 1 project_id FROM invoice WHERE invoice_number = '" + l_InvNumber.Replace("'", "''") + "')"
                d_ProjectNumber = gf_ExecuteQueryScalar(d_ProjectNumber, HttpContext.Current.Session("cnGlobal"))

                ' When a project number comes back, invoice 1001 of project P100 becomes
                ' "P100_Inv1001", which is kept in ViewState for later postbacks. With no project
                ' number, the bare invoice number is used.
                If d_ProjectNumber <> "" Then
                    l_InvNumber = d_ProjectNumber + "_Inv" + l_InvNumber
                    Me.ViewState("FileName") = l_InvNumber
                End If
            End If

            ' EmailType "0", "1" and "2" pick PDF, Excel and Word, and the attachment box gets the
            ' name plus the matching extension, e.g. "P100_Inv1001.pdf". In single-email mode the
            ' box keeps the summary written by fp_SetCustomSubjectAndAttachments. Any other
            ' EmailType value sets neither the format nor the box.
            Select Case Request.QueryString.Item("EmailType")
                Case "0"
                    f_EmailFormat = "PDF"
                    If Session("gbAttachInvtoSingleEmail") = False Then txtAttachment.Text = l_InvNumber + ".pdf"
                Case "1"
                    f_EmailFormat = "EXCEL"
                    If Session("gbAttachInvtoSingleEmail") = False Then txtAttachment.Text = l_InvNumber + ".xls"
                Case "2"
                    f_EmailFormat = "WORD"
                    If Session("gbAttachInvtoSingleEmail") = False Then txtAttachment.Text = l_InvNumber + ".doc"
            End Select
        End If

        ''Handling the checkboxes so that it should check the appropriate checkboxes if the page gets post back.
        ''Handle the check boxes
        If Request.Form("hid_f") = Nothing Then
        Else
            ' A posted hid_f of "1" ends the load here, so the configured CC and BCC are not
            ' written back over what the user typed.
            If Request.Form("hid_f") = "1" Then
                Exit Sub
            End If
        End If

        ' On every other request, postbacks included, a configured CC or BCC replaces the box
        ' contents; an empty setting leaves the box as it is.
        Dim CCAddress As String = gf_GetSettings("", "SMTP_EMAIL_CC", "", "String")
        If CCAddress <> "" Then
            txtCC.Text = CCAddress
        End If

        Dim BCCAddress As String = gf_GetSettings("", "SMTP_EMAIL_BCC", "", "String")
        If BCCAddress <> "" Then
            txtBCC.Text = BCCAddress
        End If

    End Sub

    ''' <summary>
    ''' The Send link posts back; Page_Load has already restored f_ReportObj and f_EmailFormat by
    ''' the time this runs.
    ''' </summary>
    Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        Call fp_SendMail()
    End Sub


    ''' <summary>
    ''' Exports each report to the export folder and attaches the files plus any checked user
    ''' uploads. It then builds the sender and the SMTP client from settings and sends. Once the
    ''' mail part has started, its Finally block resets the shared report list, the single-email
    ''' flag and the attachment list. It also deletes the exported file and the folder, whether or
    ''' not sending succeeded.
    ''' </summary>
    Sub fp_SendMail()

        '' Validations
        If (txtTo.Text.Trim = "" And txtCC.Text.Trim = "") Then Exit Sub

        ''fetching the msg from send email form
        Dim arrMailMsg(5) As String
        arrMailMsg(0) = txtTo.Text.Trim.Replace(";", ",")
        arrMailMsg(1) = txtCC.Text.Trim.Replace(";", ",")
        arrMailMsg(2) = txtSubject.Text.Trim
        arrMailMsg(3) = txtMessage.Text
        arrMailMsg(4) = txtBCC.Text.Trim.Replace(";", ",")

        ' The outgoing server setting gates the whole send; this variable is reused later to hold
        ' the sender address.
        Dim l_SMTPOutGoingMailServer As String = gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", "String")

        If l_SMTPOutGoingMailServer <> "" Then
            Dim l_diskOptions As CrystalDecisions.Shared.DiskFileDestinationOptions
            Dim l_xlsOptions As CrystalDecisions.Shared.ExcelFormatOptions
            Dim l_options As CrystalDecisions.Shared.ExportOptions
            Dim l_xlsfile, exportFilePathName As String
            Dim l_pdfOptions As CrystalDecisions.Shared.PdfFormatOptions
            Dim l_docOptions As CrystalDecisions.Shared.PdfRtfWordFormatOptions
            l_diskOptions = ExportOptions.CreateDiskFileDestinationOptions()
            l_options = New ExportOptions

            exportFilePathName = ""
            Dim ReportExportsFolderPath As String = ""
            ReportExportsFolderPath = gf_GetReportExportsPhysicalFolderPath(True)
            Try
                ' A folder that cannot be created ends the response with an HTML explanation,
                ' instead of an export error later.
                If Directory.Exists(ReportExportsFolderPath) = False Then
                    Directory.CreateDirectory(ReportExportsFolderPath)
                End If
            Catch ex As Exception
                Dim l_WriteString As String = ""
                l_WriteString = "Report export request was denied by your server.<BR>"
                l_WriteString = l_WriteString + "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
                l_WriteString += "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"

                Response.Write(gf_BuildHTMLErrMsg(l_WriteString, "", ""))

                Response.End()
            End Try

            ' The attachment box's text is the export file name. A file of the same name already
            ' in the folder is deleted first, and a failed delete is ignored.
            l_xlsfile = txtAttachment.Text
            ' delete the existing file from the report exports folder.
            Try
                If File.Exists(ReportExportsFolderPath + "\" + l_xlsfile) = True Then
                    File.Delete(ReportExportsFolderPath + "\" + l_xlsfile)
                End If
            Catch ex As Exception
            End Try

            ' Adding the single report to g_ReportObject lets one loop handle both modes. The
            ' export-failure path and the Finally block take it out again.
            If Session("gbAttachInvtoSingleEmail") = False Then
                g_ReportObject.Add(f_ReportObj)
            End If

            Dim msgClient As New Net.Mail.SmtpClient


            Dim MailMsg As New MailMessage
            Dim pUserMailAddress As String = ""
            Dim pSMTPserver As String = ""
            Dim pSMTPPortNo As String = ""
            Dim l_attachment As System.Net.Mail.Attachment = Nothing
            ' Counter into f_AttachmentName, advanced only for reports that take the
            ' multi-attachment naming branch.
            Dim i As Integer = 0
            For Each l_ReportObj As CrystalDecisions.CrystalReports.Engine.ReportDocument In g_ReportObject
                If Session("gbAttachInvtoSingleEmail") = True Then
                    'display specific invoice in the email subject and attachment
                    Dim l_InvNo As String = ""
                    Dim bb(0) As String
                    bb(0) = "AND"
                    ' The invoice number is read only when the formula has more than one "AND"
                    ' clause and the first clause contains "=".
                    If l_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries).Length > 1 Then
                        If l_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                            l_InvNo = l_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1)
                        End If
                    End If

                    ' With collected names or several reports, each file gets its own name.
                    ' Example: the first clause {INVOICE.NUMBER} = "1001" leaves ' "1001"' after
                    ' the "="; splitting on spaces takes item 1, '"1001"', and removing quotes
                    ' gives "Invoice No 1001.pdf". An empty number falls back to the collected
                    ' base name plus the counter, e.g. "Inv0.pdf".
                    If f_AttachmentName.Count <> 0 Or g_ReportObject.Count > 1 Then
                        l_InvNo = l_ReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Split(" ")(1).Replace("""", "")
                        If l_InvNo <> "" Then l_xlsfile = "Invoice No " + l_InvNo + ".pdf" Else l_xlsfile = f_AttachmentName(i).ToString + i.ToString + ".pdf"
                        i = i + 1
                    End If
                    ' If the name is already taken in the folder, the invoice number, without
                    ' quotes, is put before ".pdf", so an earlier export in this loop is not
                    ' overwritten.
                    If File.Exists(ReportExportsFolderPath + "\" + l_xlsfile) = True Then
                        l_xlsfile = l_xlsfile.Replace(".pdf", l_InvNo.Trim.Replace("'", "") + ".pdf")
                    End If
                End If
                Try
                    ' All three cases write to a disk file at the same path; only the export
                    ' format type differs.
                    Select Case f_EmailFormat

                        Case "PDF"
                            exportFilePathName = ReportExportsFolderPath + "\" + l_xlsfile
                            l_pdfOptions = ExportOptions.CreatePdfFormatOptions
                            l_diskOptions.DiskFileName = exportFilePathName
                            l_options.ExportDestinationOptions = l_diskOptions
                            l_options.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                            l_options.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat

                        Case "EXCEL"
                            exportFilePathName = ReportExportsFolderPath + "\" + l_xlsfile
                            l_xlsOptions = ExportOptions.CreateExcelFormatOptions
                            l_diskOptions.DiskFileName = exportFilePathName
                            l_options.ExportDestinationOptions = l_diskOptions
                            l_options.ExportDestinationType = ExportDestinationType.DiskFile
                            l_options.ExportFormatType = ExportFormatType.Excel

                        Case Else ' Email in WORD format
                            exportFilePathName = ReportExportsFolderPath + "\" + l_xlsfile
                            l_docOptions = ExportOptions.CreatePdfRtfWordFormatOptions
                            l_diskOptions.DiskFileName = exportFilePathName
                            l_options.ExportDestinationOptions = l_diskOptions
                            l_options.ExportDestinationType = ExportDestinationType.DiskFile
                            l_options.ExportFormatType = ExportFormatType.WordForWindows

                    End Select
                    ''use the report in session if none is given
                    If l_ReportObj Is Nothing Then
                        ' A Nothing entry in the list falls back to the "RptInEmail" report. If
                        ' that is missing too, Export throws and the Catch below reports it.
                        If Not Session("RptInEmail") Is Nothing Then
                            l_ReportObj = Session("RptInEmail")
                        End If
                    End If
                    ' Export writes the file to disk; the attachment below opens it from there.
                    l_ReportObj.Export(l_options)

                Catch
                    ' An export failure stops the whole send before sending is attempted. This
                    ' Exit Sub is outside the mail Try, so the clean-up Finally does not run.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('Unable to export the report to attach, so no email was sent.'); </script>")
                    ' Not sent: the report added for this Send is taken out again, so another Send attaches it once.
                    If Session("gbAttachInvtoSingleEmail") = False Then g_ReportObject.Remove(f_ReportObj)
                    Exit Sub
                End Try

                ' Each exported file becomes one attachment; a failed Add is ignored and the loop
                ' goes on.
                l_attachment = New System.Net.Mail.Attachment(exportFilePathName)

                Try
                    MailMsg.Attachments.Add(l_attachment)
                Catch ex As Exception
                End Try

                '''If Single Email then close the report...
                If Session("gbAttachInvtoSingleEmail") = True Then
                    ' In single-email mode each report is closed and disposed once its file is
                    ' exported, since only the file on disk is needed from here on.
                    l_ReportObj.Close()
                    l_ReportObj.Dispose()
                End If

            Next

            Try
                ''fetching the To address from send email form, taking To Address, Message, Subject
                MailMsg.To.Add(arrMailMsg(0))
                MailMsg.IsBodyHtml = True
                If Not arrMailMsg(1) = "" Then MailMsg.CC.Add(arrMailMsg(1))

                If Not arrMailMsg(2) = "" Then MailMsg.Subject = arrMailMsg(2)
                ' Set even when empty: Mono's SmtpClient refuses a message with attachments and no body
                ' (.NET reads a missing body as "").
                MailMsg.Body = arrMailMsg(3).Replace(Environment.NewLine, "<br/>")

                If Not arrMailMsg(4) = "" Then MailMsg.Bcc.Add(arrMailMsg(4))

                ''Attach the checked attachments while sending a mail
                If Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) IsNot Nothing Then

                    '''If user de-select the attached files copy then calling following function.
                    If DynamicCheckBoxState.Value <> "" Then
                        Dim ChktoBeDeslected() As String = Nothing
                        ' DynamicCheckBoxState holds the IDs, separated by "*", of boxes the user
                        ' unchecked in the browser, e.g. "chk0*chk2". The matching stored check
                        ' boxes are unchecked here because those objects come from Session, not
                        ' from the posted form.
                        ChktoBeDeslected = DynamicCheckBoxState.Value.Split("*")
                        For j As Integer = 0 To (ChktoBeDeslected.Length - 1)
                            For Each crtl As CheckBox In Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice"))
                                If (crtl.ID = ChktoBeDeslected(j)) Then
                                    crtl.Checked = False
                                End If
                            Next
                        Next
                    End If

                    ' Each box still checked has a ToolTip holding the full server path set by
                    ' fp_AddAttachments; that path is opened as the attachment.
                    For Each ArrObj As System.Web.UI.WebControls.CheckBox In Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice"))
                        If (ArrObj.Checked = True) Then
                            Dim l_UserAttachment As System.Net.Mail.Attachment = New System.Net.Mail.Attachment(ArrObj.ToolTip)
                            MailMsg.Attachments.Add(l_UserAttachment)
                        End If
                    Next

                End If
                'from email address should be as per logged in user
                Dim strSQL As String = " SELECT TOP 1 CC.description FROM" & _
                                        " user_table UT INNER JOIN contact C ON UT.contact_id = C.contact_id INNER JOIN" & _
                                        " communications CC ON C.contact_id = CC.contact_id WHERE UT.user_id = '" & CStr(Session("gs_UserID") & "").Replace("'", "''") & "'" & _
                                        " AND CC.communication_type_id='00000002-0000-0000-0000-000000000000';"
                ' The first communications entry of the given type for the logged-in user's
                ' contact becomes the sender, with quotes in the user ID doubled for the literal.
                ' With none, the configured sender address is used, and with neither the send
                ' stops with an alert.
                Dim l_EmailFrom As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                If l_EmailFrom <> "" Then
                    l_SMTPOutGoingMailServer = l_EmailFrom
                Else
                    '''If user’s email id is blank then use the From email id written at Preferences->Email->Mail tab
                    l_SMTPOutGoingMailServer = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
                    If l_SMTPOutGoingMailServer.Trim() = "" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Please specify an Email From Address in Mail Settings.'); </script>")
                        ' This Exit Sub is inside the Try, so the Finally block still runs its
                        ' clean-up.
                        Exit Sub
                    End If
                End If
                ' A value that is not a valid address makes MailAddress throw into the outer
                ' Catch.
                MailMsg.From = New MailAddress(l_SMTPOutGoingMailServer)
                MailMsg.IsBodyHtml = True

                'Getting the SMTP address from the database

                Dim sGroup As String = ""
                Dim sKey As String = ""
                Dim l_SettingValue As String
                l_SettingValue = ""
                sGroup = ""
                sKey = "SMTPOUTGOINGMAILSERVER"
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                ' The outer check already required a non-empty server, so only a value of blanks
                ' arrives here. Exit Try skips sending, and execution resumes after the block: the
                ' Finally clean-up runs, then the closing statements of this method.
                If l_SettingValue.Trim <> "" Then
                    msgClient.Host = l_SettingValue
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                    Exit Try
                End If

                'Disable Default Credentials For Email
                msgClient.UseDefaultCredentials = False

                sGroup = ""
                sKey = "SMTPOUTGOINGMAILSERVER"
                ' Read again to keep the server name in pSMTPserver for the Windows-authentication
                ' case.
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                If l_SettingValue <> "" Then
                    msgClient.Host = l_SettingValue
                    pSMTPserver = l_SettingValue
                End If

                sGroup = ""
                sKey = "SMTPPORTNO"
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                If l_SettingValue <> "" Then
                    ' CInt throws on a non-numeric port, which the outer Catch reports as a send
                    ' failure.
                    msgClient.Port = CInt(l_SettingValue)
                    pSMTPPortNo = l_SettingValue
                End If

                sGroup = ""
                sKey = "SMTPDELIVERYMETHOD"
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                If l_SettingValue <> "" Then

                    ' "1" sends over the network and "2" drops the message into the folder named
                    ' by SMTPPICKUPDIRNAME. "3" or any other value uses the IIS pickup folder.
                    ' With no setting, the client keeps its default method.
                    Select Case UCase(l_SettingValue)

                        Case "1"
                            msgClient.DeliveryMethod = SmtpDeliveryMethod.Network


                        Case "2"
                            msgClient.PickupDirectoryLocation = gf_GetSettings(sGroup, "SMTPPICKUPDIRNAME", "", "String")
                            msgClient.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory


                        Case "3"
                            msgClient.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else '''By default PickupDirectoryFromIis has been SET
                            msgClient.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis

                    End Select

                End If


                sGroup = ""
                sKey = "SMTPAUTHTYPE"
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                ' "1" is anonymous, and "3" is Windows-integrated with the process's default
                ' credentials. Any other value uses user/password credentials from smtpLoginID and
                ' smtpPassword, with the stored password passed through DoDecrypt first. With no
                ' setting, no credentials are set.
                If l_SettingValue <> "" Then
                    Dim cr As New NetworkCredential
                    Dim sUser As String
                    Dim sPass As String
                    Select Case UCase(l_SettingValue)

                        Case "1"
                            'Disable Credentials for anonymous access
                            msgClient.UseDefaultCredentials = False

                        Case "3"
                            'Enable Windows Authentication (Integrated Security) - WindowsIntegrated

                            sPass = ""
                            sUser = ""
                            'A: WindowsIntegrated uses the default credentials
                            msgClient.UseDefaultCredentials = True

                            'B: Set User Name if any for the grid utility
                            sGroup = ""
                            sKey = "smtpLoginID"
                            l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                            If l_SettingValue <> "" Then
                                cr.UserName = l_SettingValue
                            End If

                            'C: Set Password if any for the grid utility
                            sGroup = ""
                            sKey = "smtpPassword"
                            l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                            If l_SettingValue <> "" Then
                                cr.Password = ArchiOfficeAdmin.mdlGProc.DoDecrypt(l_SettingValue)
                            End If

                            ' CInt of pSMTPPortNo needs SMTPPORTNO to be set here, since an empty
                            ' string throws into the outer Catch.
                            msgClient.Credentials.GetCredential(pSMTPserver, CInt(pSMTPPortNo), "NTLM")

                        Case Else
                            'Enable Authentication - UserOrBasicAuth for Authenticated SMTP

                            'Disable Windows Integration for user/password based account authentication
                            msgClient.UseDefaultCredentials = False

                            'B: Set User Name if any for the grid utility
                            sGroup = ""
                            sKey = "smtpLoginID"
                            l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                            If l_SettingValue <> "" Then
                                cr.UserName = l_SettingValue
                            End If

                            'C: Set Password if any for the grid utility
                            sGroup = ""
                            sKey = "smtpPassword"
                            l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                            If l_SettingValue <> "" Then
                                cr.Password = ArchiOfficeAdmin.mdlGProc.DoDecrypt(l_SettingValue)
                            End If

                            ' NetworkCredential implements ICredentialsByHost, so the cast
                            ' succeeds and the client uses this user name and password.
                            msgClient.Credentials = CType(cr, ICredentialsByHost)
                    End Select
                End If

                '(1) : Changed to Use Secure Channel for Email Notifications i.e. SSL
                sGroup = ""
                sKey = "SMTPUSESSL"
                l_SettingValue = gf_GetSettings(sGroup, sKey, "", "String")
                ' CBool accepts "True"/"False" or a number. An empty or any other value throws
                ' into the outer Catch, so SMTPUSESSL must be set for any mail to go out.
                msgClient.EnableSsl = CBool(l_SettingValue)


                Try

                    ' Send has its own Try so a delivery error gets its own alert and ends the
                    ' method; the Finally block still clears the lists and files.
                    msgClient.Send(MailMsg)
                Catch ex As Exception
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                    ' Not sent: the report stays in the session for another Send.
                    Exit Sub
                End Try

            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                Exit Sub
            Finally
                ' Order matters here. Disposing the message first releases the attachment file
                ' handles, so the exported file and then the whole export folder can be deleted.
                ' All steps share one Try, so the first failure silently skips the rest.
                Try
                    MailMsg.Dispose()
                    f_AttachmentName.Clear()
                    Session.Item("gbAttachInvtoSingleEmail") = False
                    Session(" gs_EmailstrOption") = ""
                    g_ReportObject.Clear()

                    If Not l_attachment Is Nothing Then
                        l_attachment.Dispose()
                    End If

                    ' Kill deletes only the last exported file; Directory.Delete with True then
                    ' removes the folder and everything left in it.
                    Kill(exportFilePathName)
                    Session.Item("DynamicControls") = Nothing

                    Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) = Nothing

                    Directory.Delete(ReportExportsFolderPath, True)
                Catch ex As Exception
                End Try

            End Try

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Warning!", "<script language=Javascript> alert('Invalid or Incomplete Mail settings specified in Preferences > System > Email Settings.'); </script>")
            Exit Sub
        End If

        ''''single report close
        If Not Request.QueryString.Item("ReportDoc") Is Nothing Then
            ' After the send path finishes, the report's Session entry and this invoice's
            ' attachment list are dropped, so the window cannot resend them.
            Session.Remove(Request.QueryString.Item("ReportDoc"))
            Session.Remove("DynamicControls" & ViewState.Item("UniqueKeyInvoice"))
        End If

        ' CheckAfterSend is a client function that receives the window object.
        Page.ClientScript.RegisterClientScriptBlock(GetType(frmEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")
    End Sub

    ''' <summary>
    ''' Adds one uploaded file as a checked box in the attachments panel and to the Session list
    ''' under the invoice key. The path arrives with "%2F" standing for each backslash:
    ''' "C:%2FExp%2Fa.pdf" gives caption "a.pdf" and path "C:\Exp\a.pdf". A path outside the export
    ''' folder is dropped and the hidden field emptied.
    ''' </summary>
    Private Sub fp_AddAttachments(ByVal pFilePath As String)
        Dim tmp_Ctrl As New CheckBox

        tmp_Ctrl.Text = pFilePath.Substring(pFilePath.LastIndexOf("%2F") + 3)
        pFilePath = pFilePath.Replace("%2F", "\")
        If Not fp_IsInReportExportsFolder(pFilePath) Then
            AttachmentTempName.Value = ""
            Exit Sub
        End If
        tmp_Ctrl.ToolTip = pFilePath

        tmp_Ctrl.Checked = True
        tmp_Ctrl.BackColor = System.Drawing.Color.AliceBlue

        If Not Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) Is Nothing Then
            ' IDs follow the list length, so with two stored boxes the new one is "chk2". These
            ' IDs are what StoreState records and what fp_SendMail matches when unchecking.
            tmp_Ctrl.ID = "chk" & CType(Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")), ArrayList).Count
        Else
            tmp_Ctrl.ID = "chk0"
        End If

        ' Earlier boxes are put back into the panel first, because controls added in code are not
        ' recreated on postback; the new box then follows them.
        Call fp_RecreateDynamicControls()
        tmp_Ctrl.Attributes.Add("onclick", "JavaScript:StoreState('" + tmp_Ctrl.ID + "');")
        pnlUserAttachments.Controls.Add(tmp_Ctrl)

        Dim arrCheckBox As New ArrayList
        If Not Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) Is Nothing Then
            arrCheckBox = Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice"))
            arrCheckBox.Add(tmp_Ctrl)
        Else
            arrCheckBox.Add(tmp_Ctrl)
        End If

        ' The same ArrayList object is stored back, so the Session list grows by one per upload.
        Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) = arrCheckBox
        AttachmentTempName.Value = ""

        '''Move the message box below the attachments
        Dim j As Integer = pnlUserAttachments.Height.ToString.Substring(0, pnlUserAttachments.Height.ToString.LastIndexOf("p"))
        Dim i As Integer = CInt(txtMessage.Style.Item("top").ToString.Substring(0, txtMessage.Style.Item("top").ToString.LastIndexOf("p")))
        txtMessage.Style.Item("top") = i + j & "px"
        Dim height As String
        height = txtMessage.Style.Item("height").Replace("px", "")
        If height <> "" Then
            If (CInt(height) > 0) Then
                txtMessage.Style.Item("height") = (CInt(height) - j).ToString & "px"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Both paths are made absolute with GetFullPath, which resolves ".." segments. The base gets a
    ''' trailing separator so a sibling such as "Exports2" does not pass as inside "Exports". The
    ''' comparison ignores case, and any exception, such as an invalid path, counts as outside.
    ''' </summary>
    Private Function fp_IsInReportExportsFolder(ByVal pFilePath As String) As Boolean
        Try
            Dim l_BasePath As String = Path.GetFullPath(gf_GetReportExportsPhysicalFolderPath(True))
            If Not l_BasePath.EndsWith(Path.DirectorySeparatorChar) Then l_BasePath = l_BasePath + Path.DirectorySeparatorChar
            Dim l_FullPath As String = Path.GetFullPath(pFilePath)
            Return l_FullPath.StartsWith(l_BasePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-adds every stored check box to the panel with its onclick handler; with no list under the
    ''' key it does nothing. It is called only from fp_AddAttachments.
    ''' </summary>
    Private Sub fp_RecreateDynamicControls()

        'SITUATION: 
        '1.) Page loads
        '2.) User clicks ADD ATTACHMENT
        '3.) New controls are created then by clicking a button. Dynamic controls lost because of Postback
        '4.) FIX: Create the dynamic control immediately on page load, but only create it if it is  the prev Page.Request.Form

        Dim arrCheckBox As New ArrayList
        arrCheckBox = Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice"))
        If Not Session.Item("DynamicControls" & ViewState.Item("UniqueKeyInvoice")) Is Nothing Then
            For Each arrObj As Object In arrCheckBox
                arrObj.Attributes.Add("onclick", "JavaScript:StoreState('" & arrObj.ID & "');")
                pnlUserAttachments.Controls.Add(arrObj)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Fills subject, message and attachment name for one report through gf_BuildEmailElements. Its
    ''' result supplies the subject in item 0, the attachment base name in item 1 and the message in
    ''' item 2. Only a report file ending ".RPC" counts as an invoice, with its number parsed from
    ''' the selection formula as in Page_Load; other reports pass an empty type.
    ''' </summary>
    Private Sub fp_SetCustomSubjectAndAttachments(ByRef pReportObj As CrystalDecisions.CrystalReports.Engine.ReportDocument)

        Dim l_sType As String = ""
        Dim l_sTypeID As String = ""
        Dim l_sSubject As String = ""
        Dim l_sFilename As String = ""


        If (pReportObj.FileName.Substring(pReportObj.FileName.LastIndexOf("\") + 1)).ToUpper.EndsWith(".RPC") Then
            l_sType = "INVOICE"
            Dim bb(0) As String
            bb(0) = "AND"
            If pReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=").Length > 1 Then
                l_sTypeID = pReportObj.RecordSelectionFormula.ToUpper.Split(bb, System.StringSplitOptions.RemoveEmptyEntries)(0).Split("=")(1).Trim.Replace("  )", "").Replace("""", "")
            End If
        End If

        'Standard Invoice Subject
        Dim arrMailElements(3) As String
        If l_sType = "STATEMENT" Then
            arrMailElements = gf_BuildEmailElements(l_sType, l_sTypeID, pReportObj.RecordSelectionFormula)
        Else
            arrMailElements = gf_BuildEmailElements(l_sType, l_sTypeID, "")
        End If

        ' In single-email mode the subject defaults to "Invoices from " plus the company name, and
        ' the base name to the report file name without ".rpc". The attachment box shows a count,
        ' e.g. 3 collected reports with the current one from Inv.rpc give "3 Attachments of
        ' Inv.pdf". Exit Sub skips the single-report handling below.
        If Session("gbAttachInvtoSingleEmail") = True Then
            arrMailElements = gf_BuildEmailElements(l_sType, l_sTypeID, "")

            '''  For single email
            If arrMailElements(0) <> Nothing Then
                txtSubject.Text = arrMailElements(0)
            Else
                txtSubject.Text = "Invoices from " & Trim(HttpContext.Current.Session("gs_CoName") & "")
            End If

            If (arrMailElements(1) <> Nothing) Then
                f_AttachmentName.Add(arrMailElements(1))
            Else
                f_AttachmentName.Add(Path.GetFileName(pReportObj.FileName).Replace(".rpc", ""))
            End If

            If arrMailElements(2) <> "" Then
                txtMessage.Text = arrMailElements(2)
            End If

            Dim l_SingleInvoice As String = Path.GetFileName(pReportObj.FileName).Replace(".rpc", ".pdf")
            txtAttachment.Text = g_ReportObject.Count.ToString & " Attachments of " & l_SingleInvoice
            Exit Sub

        End If
        'Reason: If Files Attached and user want to again regenrated the Invoice/Attachment
        ''added check for demand report from Invoice level from outlook plug in

        If txtAttachment.Text <> "" Then
            ' The current extension is kept when the name is replaced: "Inv1001.pdf" with base
            ' "P100_Inv1001" gives "P100_Inv1001.pdf". The text must contain a dot, or Substring
            ' throws.
            Dim l_SingleInvoice1 As String = txtAttachment.Text.Substring(txtAttachment.Text.LastIndexOf("."))
            If Not arrMailElements Is Nothing Then
                If arrMailElements.Length <> 0 Then
                    If arrMailElements(0) <> "" Then
                        txtSubject.Text = arrMailElements(0)
                    End If
                    If arrMailElements(1) <> "" Then
                        txtAttachment.Text = arrMailElements(1) & l_SingleInvoice1
                    End If
                    ' The message is replaced only while hdnChangeInMailMsg holds "false", so text
                    ' the user changed is kept.
                    If arrMailElements(2) <> "" AndAlso hdnChangeInMailMsg.Value = "false" Then
                        txtMessage.Text = arrMailElements(2)
                    End If
                End If
            End If
            Dim l_SingleInvoice3 As String = txtAttachment.Text.Substring(0, txtAttachment.Text.LastIndexOf("."))
        End If

    End Sub

    ''' <summary>
    ''' The Add File button posts the chosen file; Page_Load has run before this handler.
    ''' </summary>
    Protected Sub cmdAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFile.Click

        Call fp_UploadFile()

    End Sub

    ''' <summary>
    ''' In "HOST" mode uploads go through the custom report and invoice path. Otherwise a posted
    ''' file goes straight to the export folder as an attachment.
    ''' </summary>
    Protected Sub fp_UploadFile()

        ''For Host Mode
        If Session("Mode") = "HOST" Then
            fp_UploadCustomReportsAndInvoices()
        Else
            If fuFile.PostedFile Is Nothing Then
                Exit Sub
            End If
            fp_SaveUploadedFile()
        End If


    End Sub


    Private Sub fp_UploadCustomReportsAndInvoices()

        If Not fuFile.PostedFile Is Nothing Then

            ''getting file path from view entry type 21 for custom reports and 22 for custom invoices

            'getting the right path for custom reports or custom invoices 
            Dim l_LogoFilePath As String = ""

            Dim strType As String = ""


            ' Only these two sources save into the template folders; any other source treats the
            ' upload as a mail attachment.
            If Me.ViewState("Source") = "ReportCenter" Or Me.ViewState("Source") = "GlobalSettings" Then
                If Me.ViewState("EntryType") = "21" Then
                    l_LogoFilePath = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                    strType = ".RPT"
                ElseIf Me.ViewState("EntryType") = "22" Then
                    l_LogoFilePath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    strType = ".RPC"
                End If

                Dim postedFile As HttpPostedFile = fuFile.PostedFile
                If postedFile.FileName <> "" Then
                    ' A failed folder creation shows an alert but does not stop the method; the
                    ' save below then fails and shows its own alert.
                    If Not Directory.Exists(l_LogoFilePath) Then
                        Try
                            Dim dirInfo As DirectoryInfo = Directory.CreateDirectory(l_LogoFilePath)
                            gp_ApplyFolderPermission(dirInfo)
                        Catch ex As Exception
                            Dim l_WriteString As String = ""
                            divProgress.Style("display") = "none"
                            l_WriteString = "Unable to locate the Custom Reports\Custom Invoices folder\n"
                            l_WriteString += "\nEither the folder does not exist or you do not have proper permissions\n"
                            l_WriteString += "to access this folder.\n"
                            Alert.Show(l_WriteString)
                        End Try
                    End If


                    If Not l_LogoFilePath.EndsWith("\") Then
                        l_LogoFilePath = l_LogoFilePath + "\"
                        ' The folder path is remembered in Session only when a trailing backslash
                        ' had to be added.
                        Session("CustomRepInv_filePath") = l_LogoFilePath
                    End If

                    Dim l_fileNameExt As String = Path.GetFileName(postedFile.FileName)

                    Dim l_fileSavePath As String = l_LogoFilePath + l_fileNameExt
                    Dim l_fnameWithExt As String = ""
                    Dim l_fileNameWithoutExt As String = ""

                    Dim l_ext As String = ""
                    l_ext = Path.GetExtension(l_fileNameExt)

                    ''terminate the attachment process if extension is not there for a file.

                    If l_ext = "" Then
                        divProgress.Style("display") = "none"
                        Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
                        Exit Sub
                    End If

                    ' The extension must match the folder type, compared without regard to case:
                    ' .RPC for invoices, .RPT for reports.
                    If strType.ToUpper() = ".RPC" Then
                        If (l_ext.ToUpper() = ".RPC") = False Then
                            divProgress.Style("display") = "none"
                            Alert.Show("Please choose a valid Invoice Template.")
                            Exit Sub
                        End If
                    ElseIf strType = ".RPT" Then
                        If (l_ext.ToUpper() = ".RPT") = False Then
                            divProgress.Style("display") = "none"
                            Alert.Show("Please choose a valid Report Template.")
                            Exit Sub
                        End If
                    End If

                    Dim lCounter As Int32
                    l_fnameWithExt = Path.GetFileNameWithoutExtension(l_fileNameExt)

                    ' An existing name gets a counter before the extension, restarted from the
                    ' base each time: "Inv.rpc" becomes "Inv1.rpc", then "Inv2.rpc", until a free
                    ' name is found.
                    While File.Exists(l_fileSavePath)
                        l_fileNameWithoutExt = l_fnameWithExt
                        l_ext = Path.GetExtension(l_fileNameExt)
                        lCounter += 1
                        l_fileNameWithoutExt &= lCounter
                        l_fileNameExt = l_fileNameWithoutExt + l_ext
                        l_fileSavePath = l_LogoFilePath + l_fileNameExt
                    End While

                    Try
                        ' Permissions are applied to the target path before the file is saved.
                        gp_ApplyFolderFilePermission(l_fileSavePath)
                        postedFile.SaveAs(l_fileSavePath)
                    Catch ex As Exception
                        Dim l_WriteString As String = ""
                        l_WriteString = "Unable to save the selected file\n"
                        l_WriteString += "\nEither the folder does not exist or you do not have proper permissions\n"
                        l_WriteString += "to access this folder.\n"
                        Alert.Show(l_WriteString)
                    End Try

                    divProgress.Style("display") = "none"

                    Dim l_FileName As String = Path.GetFileName(l_fileSavePath)

                End If
                divProgress.Style("display") = "none"
            Else

                fp_SaveUploadedFile()

            End If

            divProgress.Style("display") = "none"
        End If

    End Sub

    ''' <summary>
    ''' Saves an uploaded file into the export folder under a free name and hands it to
    ''' fp_AddAttachments. The path travels through AttachmentTempName with each backslash written
    ''' as "%2F", the form fp_AddAttachments decodes.
    ''' </summary>
    Private Sub fp_SaveUploadedFile()

        Dim postedFile As HttpPostedFile = fuFile.PostedFile
        If Not postedFile Is Nothing AndAlso postedFile.FileName <> "" Then
            Dim lpath As String = gf_GetReportExportsPhysicalFolderPath(True)
            ' The session's folder exists only once a mail was sent from it (fp_SendMail makes it).
            Directory.CreateDirectory(lpath)


            If Not lpath.EndsWith("\") Then
                lpath = lpath + "\"
                ' Session("LinkedFilePath") is set only when a trailing backslash had to be added.
                Session("LinkedFilePath") = lpath
            End If

            Dim l_fileNameExt As String = Path.GetFileName(postedFile.FileName)

            Dim l_fileSavePath As String = lpath + l_fileNameExt

            Dim l_ext As String
            l_ext = Path.GetExtension(l_fileNameExt)

            ''terminate the attachment process if extension is not there for a file.

            If l_ext = "" Then
                ' Files without an extension are refused before anything is saved.
                Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
                Exit Sub
            End If


            Dim l_fileNameWithoutExt As String
            l_fileNameWithoutExt = Path.GetFileNameWithoutExtension(l_fileNameExt)

            Dim lCounter As Int32

            ' Same free-name rule as for templates: if "a.pdf" is taken it becomes "a1.pdf", then
            ' "a2.pdf".
            While File.Exists(l_fileSavePath)
                Dim l_fnameWithExt As String
                l_fnameWithExt = l_fileNameWithoutExt
                l_ext = Path.GetExtension(l_fileNameExt)
                lCounter += 1
                l_fnameWithExt &= lCounter
                l_fileNameExt = l_fnameWithExt + l_ext
                l_fileSavePath = lpath + l_fileNameExt
            End While

            Try
                postedFile.SaveAs(l_fileSavePath)
                Dim l_FileName As String = Path.GetFileName(l_fileSavePath)

                Dim l_uploadedFilePath As String
                l_uploadedFilePath = l_fileSavePath.Replace("\", "%2F")

                AttachmentTempName.Value = l_uploadedFilePath

            Catch ex As Exception
                ' A failed save goes to gp_ExceptionHandler and leaves the hidden field unchanged.
                gp_ExceptionHandler(ex)
            End Try
        End If

        ' fp_AddAttachments checks the folder, lists the file and clears the field.
        If AttachmentTempName.Value <> "" Then
            fp_AddAttachments(AttachmentTempName.Value)
        End If
    End Sub

End Class
