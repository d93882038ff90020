' Backs a web page where an administrator edits the outgoing mail configuration and sends a test
' message. On first load the page checks the session, fills the drop-downs and text boxes from
' stored settings, and marks whether a login and password exist. Saving writes each field back
' under the same keys and then reloads the form. The test button works from stored values: it
' rereads the sender and CC settings and hands them to fp_SendEmail, which rebuilds an SmtpClient
' from the same keys. The hidden flag set by fpValidateEmailSetting is the shared state that gates
' the test until settings are saved.
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64
Imports System.Web.Services
Imports System.Web.Script.Services


Imports System.Web.UI.WebControls.WebControl
Imports System.Net.Mail
Imports System.Net

Public Class SystemSMTPSetting
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Ends the response with the expiry message when the session's stored ID differs from the
    ''' current session ID, so nothing below runs for an expired session. Binding and page-view
    ''' logging happen only on the first request, so postbacks keep the user's edits.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As Global.System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then

            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        ' Copies the session mode into a hidden field on every request, postbacks included.
        hdnAOMode.Value = Session("Mode")

        If Not IsPostBack Then
            fp_bindControls()

        End If
        If Not IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Email Settings:SystemSMTPSetting", "")
        End If


    End Sub
   
    ''' <summary>
    ''' Fills both drop-downs with fixed lists whose positions match stored codes 1 to 3, then loads
    ''' every field from settings, with a default for missing keys. It ends by setting the
    ''' saved-settings flag from the login ID and the masked password value.
    ''' </summary>
    Private Sub fp_bindControls()

        Dim AuthTypes() As String = {"Anonymous", "Basic", "NTLM"}
        Dim DeliveryTypes() As String = {"Network", "Specified Pickup Directory", "Pickup from IIS"}
        ddAuthenticate.DataSource = AuthTypes
        ddDeliveryMethod.DataSource = DeliveryTypes

        ddAuthenticate.DataBind()
        ddDeliveryMethod.DataBind()

        txtOutGoingMailServer.Text = gf_GetSettings("", "smtpOutGoingMailServer", "", "String")
        txtLoginID.Text = gf_GetSettings("", "smtpLoginID", "", "String")
        ' A TextBox in password mode does not render its Text, so the value attribute is set
        ' directly below.
        txtPassword.TextMode = TextBoxMode.Password
        Dim PassLen As Integer = 10
        Dim LoginPass As String = ""

        ' When the stored password decrypts to a non-empty string, the box shows ten Chr(254)
        ' characters instead of the real password, and lnkSave_Click treats any text containing
        ' Chr(254) as unchanged. Example: a stored password of any length appears as the same 10
        ' placeholder characters.
        If ArchiOfficeAdmin.mdlGProc.DoDecrypt(gf_GetSettings("", "smtpPassword", "", "String")) & "" <> "" Then

            For LoginCount As Integer = 0 To PassLen - 1
                LoginPass = LoginPass & Chr(254)
            Next
            txtPassword.Attributes.Add("value", LoginPass)
        Else
            txtPassword.Attributes.Add("value", "")
        End If


        ' The flag is stored as "-1" or "0" by lnkSave_Click. CBool("-1") is True, and a missing
        ' key defaults to "-1", so the box then shows checked.
        chkUseSMTPServerAuth.Checked = CBool(gf_GetSettings("", "smtpUseAuthentication", "-1", "String"))


        'email
        Dim value As String = gf_GetSettings("", "smtpAuthType", "2", "String")
        ' The stored code is the list position plus one: "2" selects index 1, Basic. An
        ' unrecognized code leaves the selection unchanged.
        Select Case value
            Case "1"
                ddAuthenticate.SelectedIndex = 0
            Case "2"
                ddAuthenticate.SelectedIndex = 1
            Case "3"
                ddAuthenticate.SelectedIndex = 2

        End Select
        'delivery
        value = gf_GetSettings("", "smtpDeliveryMethod", "1", "String")
        ' Same mapping for delivery: the default "1" selects index 0, Network.
        Select Case value
            Case "1"
                ddDeliveryMethod.SelectedIndex = 0

            Case "2"
                ddDeliveryMethod.SelectedIndex = 1
            Case "3"
                ddDeliveryMethod.SelectedIndex = 2

        End Select
        'acc text
        txtUserName.Text = gf_GetSettings("", "smtpUserName", "", "String")
        txtUserPassword.Text = gf_GetSettings("", "smtpUserPassword", "", "String")

        'other text
        txtPortNo.Text = gf_GetSettings("", "smtpPortNo", "25", "String")
        txtDirName.Text = gf_GetSettings("", "smtpPickupDirname", "", "String")
        ' A missing key defaults to "0", so SSL shows unchecked.
        chkUseSSL.Checked = CBool(gf_GetSettings("", "smtpUseSSL", "0", "String"))

        'email tab section
        txtYourName.Text = gf_GetSettings("", "SMTP_YOUR_NAME", "", "String")
        txtEmlFrom.Text = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
        txtMailCC.Text = gf_GetSettings("", "SMTP_EMAIL_CC", "", "String")
        txtMailBCC.Text = gf_GetSettings("", "SMTP_EMAIL_BCC", "", "String")

        ' Uses the masked value attribute rather than Text, so a stored password counts as present
        ' even though Text is empty on first load.
        fpValidateEmailSetting(txtLoginID.Text.Trim, txtPassword.Attributes("value"))

    End Sub

    ''' <summary>
    ''' Writes each field back under the keys fp_bindControls reads. The alert scripts only warn and
    ''' do not stop the writes that follow them.
    ''' </summary>
    Private Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click

        gf_WriteSettings("", "smtpOutGoingMailServer", txtOutGoingMailServer.Text)
        gf_WriteSettings("", "smtpLoginID", txtLoginID.Text)

        If txtPassword.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(SystemSMTPSetting), "Alert Message", "<script language=Javascript> alert('Password cannot be blank.'); </script>")
        End If

        ' Text containing Chr(254) means the user left the ten-character placeholder in place, so
        ' the stored encrypted password is kept. Any other text is encrypted and stored.
        If Not txtPassword.Text.Contains(Chr(254)) Then
            gf_WriteSettings("", "smtpPassword", ArchiOfficeAdmin.mdlGProc.DoEncrypt(txtPassword.Text))
        End If

        If chkUseSMTPServerAuth.Checked Then
            gf_WriteSettings("", "smtpUseAuthentication", "-1")
        Else
            gf_WriteSettings("", "smtpUseAuthentication", "0")
        End If

        ' Index plus one turns the list position back into the stored code, so selecting NTLM
        ' (index 2) stores 3.
        gf_WriteSettings("", "smtpAuthType", ddAuthenticate.SelectedIndex + 1)

        gf_WriteSettings("", "smtpDeliveryMethod", ddDeliveryMethod.SelectedIndex + 1)
        gf_WriteSettings("", "smtpUserName", txtUserName.Text)

      
        gf_WriteSettings("", "SMTP_YOUR_NAME", txtYourName.Text)
        gf_WriteSettings("", "SMTP_EMAIL_FROM", txtEmlFrom.Text)
        gf_WriteSettings("", "SMTP_EMAIL_CC", txtMailCC.Text)
        gf_WriteSettings("", "SMTP_EMAIL_BCC", txtMailBCC.Text)

        If txtUserPassword.Text = " " Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(SystemSMTPSetting), "Alert Message", "<script language=Javascript> alert('Password cannot be blank.'); </script>")
        End If

        ' The user password is encrypted and stored only when it is non-blank after trimming, so
        ' leaving the box empty keeps the previous value.
        If txtUserPassword.Text.Trim <> "" Then
            gf_WriteSettings("", "smtpUserPassword", ArchiOfficeAdmin.mdlGProc.DoEncrypt(txtUserPassword.Text.Trim))
        End If

        gf_WriteSettings("", "smtpPortNo", txtPortNo.Text)
        gf_WriteSettings("", "smtpPickupDirname", txtDirName.Text)

        If chkUseSSL.Checked Then
            gf_WriteSettings("", "smtpUseSSL", "-1")
        Else
            gf_WriteSettings("", "smtpUseSSL", "0")
        End If


        System.Web.UI.ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert SystemSMTPSetting", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
        ' Sets the flag from the posted password text. The rebind that follows sets it again from
        ' stored settings, and that second value is the one the page keeps.
        fpValidateEmailSetting(txtLoginID.Text.Trim, txtPassword.Text.Trim)
        fp_bindControls()


    End Sub

    ''' <summary>
    ''' Refuses to test until hdnIsSavedSetting holds True. The CC setting is passed as the
    ''' recipient, and fp_SendEmail falls back to the From address when it is empty.
    ''' </summary>
    Protected Sub cmdTestSMTP_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdTestSMTP.Click
        Dim _strReturn As String
        Dim FromAddress As String
        Dim CC As String
        If Not CBool(hdnIsSavedSetting.Value) Then
            Alert.Show("Save Your Changes Prior to Testing")
            Exit Sub
        End If

        FromAddress = gf_GetSettings("", "SMTP_EMAIL_FROM", "", "String")
        CC = gf_GetSettings("", "SMTP_EMAIL_CC", "", "String")

        If FromAddress = "" Then
            Alert.Show("Please specify Email From Address.")
            Exit Sub
        End If

        Dim MailBody As String
        MailBody = ""
        MailBody = "Test email sent successfully!" & System.Environment.NewLine & System.Environment.NewLine
        MailBody = MailBody & "This is an test e-mail sent automatically by " & gs_ProductMode & " while testing the settings for your account." & System.Environment.NewLine & System.Environment.NewLine


        ' Picks the closing line by session mode and product mode; an empty product mode falls
        ' into the same branch as the first named mode.
        If Session("Mode") = "HOST" Then
            MailBody = MailBody & "For more please visit http://www.hosted-app.example"
        Else
            If gs_ProductMode.ToUpper = "ARCHIOFFICE" OrElse gs_ProductMode = "" Then
                MailBody = MailBody & "For more please visit http://www.desktop-app.example"
            Else
                MailBody = MailBody & "For more please visit http://www.eng-app.example"
            End If
        End If


        _strReturn = fp_SendEmail(CC, "", "", FromAddress, gs_ProductMode & " Test Message", MailBody)
        Alert.Show(_strReturn)


    End Sub

    ''' <summary>
    ''' Builds an SmtpClient entirely from stored settings, ignoring the page's controls, then sends
    ''' a plain-text message. It returns a status string rather than throwing. An exception not
    ''' caught by the inner blocks, such as CInt on a non-numeric port or an invalid From address,
    ''' returns its own message.
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, _
                                       ByVal pCCAddress As String, _
                                       ByVal pBCCAddress As String, _
                                       ByVal pFromAddress As String, _
                                       ByVal pSubject As String, _
                                       ByVal pMessage As String) As String

        Dim _SmtpClient As New System.Net.Mail.SmtpClient()
        Dim _MailMsg As New System.Net.Mail.MailMessage()
        Dim _strSetting As String = ""
        Dim MailServer As String = ""
        Dim serverPort As String = ""
        Dim _intUserId As String = Session("gs_UserID")

        Dim _strErrMsg As String = ""

        Try


            _strSetting = gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", False)

            ' A blank host only records a message in _strErrMsg; processing does not stop here.
            If _strSetting.Trim <> "" Then
                _SmtpClient.Host = _strSetting
            Else
                _strErrMsg = "Please specify SMTP Server Address."
            End If


            _SmtpClient.UseDefaultCredentials = False


            Dim _intNeedAuth As String = String.Empty
            _intNeedAuth = gf_GetSettings("", "SMTPUSEAUTHENTICATION", "", "String")



            If _intNeedAuth.Trim = "" Or _intNeedAuth.Trim = "0" Then
                _intNeedAuth = True
            End If
            If _intNeedAuth <> "" Then
                If _intNeedAuth Then

                    'Define SMTP credentials
                    _strSetting = gf_GetSettings("", "SMTPOUTGOINGMAILSERVER", "", False)

                    If _strSetting <> "" Then
                        _SmtpClient.Host = _strSetting

                        MailServer = _strSetting

                    End If

                    ' An empty port records an error and leaves the client's port as it was. A
                    ' non-numeric port throws in CInt and is reported by the outer catch.
                    serverPort = gf_GetSettings("", "SMTPPORTNO", "", "String")
                    If serverPort <> "" Then
                        _SmtpClient.Port = CInt(serverPort)
                    Else
                        _strErrMsg = "Please specify SMTP Server Port Number."
                    End If

                    ' Codes 1 to 3 follow the drop-down order from fp_bindControls. Code 2 also
                    ' reads the pickup folder, and any other non-empty code falls back to IIS
                    ' pickup. An empty setting leaves the client's default delivery method.
                    _strSetting = gf_GetSettings("", "SMTPDELIVERYMETHOD", "", "String")

                    If _strSetting <> "" Then
                        Dim settingCode As String = UCase(_strSetting)
                        If settingCode = "1" Then
                            _SmtpClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

                        ElseIf settingCode = "2" Then
                            _SmtpClient.PickupDirectoryLocation = gf_GetSettings("", "SMTPPICKUPDIRNAME", "", "String")
                            _SmtpClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory

                        ElseIf settingCode = "3" Then
                            _SmtpClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        Else

                            _SmtpClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis

                        End If

                    End If

                    Dim creds As New NetworkCredential


                    ' Code 1 (Anonymous) attaches no credentials. Code 2 (Basic) and any other
                    ' code except 3 attach the stored login ID with the decrypted stored password.
                    _strSetting = gf_GetSettings("", "SMTPAUTHTYPE", "", "String")

                    If _strSetting <> "" Then
                        Dim settingCode As String = UCase(_strSetting)
                        If settingCode = "1" Then
                            _SmtpClient.UseDefaultCredentials = False

                        ElseIf settingCode = "3" Then
                            _SmtpClient.UseDefaultCredentials = True

                            _strSetting = gf_GetSettings("", "smtpLoginID", "", "String")

                            If _strSetting <> "" Then
                                creds.UserName = _strSetting
                            End If

                            _strSetting = gf_GetSettings("", "smtpPassword", "", "String")

                            If _strSetting <> "" Then
                                creds.Password = ArchiOfficeAdmin.mdlGProc.DoDecrypt(_strSetting)
                            End If

                            _SmtpClient.Credentials.GetCredential(MailServer, CInt(serverPort), "NTLM")


                        Else

                            _SmtpClient.UseDefaultCredentials = False

                            _strSetting = gf_GetSettings("", "smtpLoginID", "", "String")

                            If _strSetting <> "" Then
                                creds.UserName = _strSetting
                            End If

                            _strSetting = gf_GetSettings("", "smtpPassword", "", "String")

                            If _strSetting <> "" Then
                                creds.Password = ArchiOfficeAdmin.mdlGProc.DoDecrypt(_strSetting)
                            End If

                            _SmtpClient.Credentials = creds
                        End If
                    End If


                End If
            End If
            Try

                ' The stored "-1" or "0" string is converted to Boolean on assignment. A value
                ' that cannot convert lands in the catch and returns the connection-failed text
                ' before any send.
                _strSetting = gf_GetSettings("", "SMTPUSESSL", "", "String")
                If _strSetting <> "" Then
                    _SmtpClient.EnableSsl = _strSetting
                End If

            Catch ex As Exception
                _strErrMsg = "Test Connection Failed <br>"
                _strErrMsg = _strErrMsg & _
                            "Check SMTP Settings and Internet Connection."

                Return _strErrMsg
            End Try

            ' With no To address the message goes to the sender, so the test mail reaches the From
            ' address when the CC setting is blank.
            If pToAddress <> "" Then
                _MailMsg.To.Add(pToAddress)
            Else
                _MailMsg.To.Add(pFromAddress)
            End If

            If pCCAddress <> "" Then _MailMsg.CC.Add(pCCAddress)
            If pBCCAddress <> "" Then _MailMsg.Bcc.Add(pBCCAddress)

            _MailMsg.From = New MailAddress(pFromAddress)

            _MailMsg.Subject = pSubject
            _MailMsg.IsBodyHtml = False
            _MailMsg.Body = pMessage
            Try


                ' Timeout is in milliseconds, so 100000 allows 100 seconds for the send.
                _SmtpClient.Timeout = 100000

                _SmtpClient.Send(_MailMsg)
                _strErrMsg = " Testing successful, Settings OK"
                Return _strErrMsg
            Catch ex As Exception
                'Failure sending mail.
                If ex.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then

                    _strErrMsg = "Test Connection Failed. " & vbNewLine
                    _strErrMsg = _strErrMsg & "Check the Credentials in SMTP Settings."

                Else
                    If ex.Message = "The SMTP host was not specified." Then
                        _strErrMsg = "Test Connection Failed. " & vbNewLine
                        _strErrMsg = _strErrMsg & "Please specify SMTP Server Address."
                    Else


                        _strErrMsg = "Test Connection Failed. " & vbNewLine & _strErrMsg & vbNewLine
                        _strErrMsg = _strErrMsg & "Change the settings and try again."

                    End If
                End If

                Return _strErrMsg
            End Try
           
        Catch ex As Exception

            Return ex.Message
        End Try


    End Function
    ''' <summary>
    ''' Sets the flag that cmdTestSMTP_Click reads. Both login ID and password must be non-empty, so
    ''' either one blank blocks testing. The Boolean is stored as the text "True" or "False".
    ''' </summary>
    Private Sub fpValidateEmailSetting(ByVal _username As String, ByVal _password As String)

        If _username = "" Or _password = "" Then

            hdnIsSavedSetting.Value = False
        Else
            hdnIsSavedSetting.Value = True

        End If

    End Sub


End Class
