Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports ArchiOfficeAdmin.AONewDB

Partial Public Class frmNewdatabase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Evaluation flag. It starts True, and only gf_LicKeyCheck60 changes it, setting it False only
    ''' in its Case 0 branch.
    ''' </summary>
    Dim gb_InEvalMode As Boolean = True
    ''' <summary>
    ''' Holds the AONewDB instance that gf_CreateSQLDatabaseUsingScript builds fresh on each call
    ''' and fills from the form's text boxes before asking it to create the database.
    ''' </summary>
    Private f_ObjDBCreate As AONewDB = Nothing
    ''' <summary>
    ''' Holds the last database-creation error text. gf_CreateSQLDatabaseUsingScript clears it and
    ''' its Catch fills it with message and stack trace; cmdOK_Click copies the ByRef error into it
    ''' before showing it.
    ''' </summary>
    Private f_ErrorMessage As String = Nothing
    Private f_IsDBCreated As Boolean = False

    ''' <summary>
    ''' Runs on every request. The first, non-postback load fixes the mode and provider in session
    ''' and prefills the connection fields. Every load, postbacks included, then rebuilds captions,
    ''' help links, button scripts and panel layout from the session mode, so those values must
    ''' already be in session before any postback arrives.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Cancel never posts back: the client script steps the browser back one page, and
        ' returning false stops the button's default submit.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"

        ' The label shows the executing assembly's file version. It is also kept in session so
        ' cmdOK_Click can restore the label text after a postback.
        lblVersion.Text = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        Session("ls_Version") = lblVersion.Text
        Dim ls_TipMsg As String = ""

        If IsPostBack = False Then
            Dim ls_Mode = "NEW"
            Dim ls_ProviderType = "SQL"
            ' The defaults NEW and SQL apply only when the query string is empty; otherwise both
            ' keys are read as given. Upper-casing before storing lets every later comparison use
            ' upper-case literals.
            If Request.QueryString.Count > 0 Then
                ls_Mode = Request.QueryString("Mode")
                ls_ProviderType = Request.QueryString("DataProviderType")
            End If
            Session("DBMode") = ls_Mode.ToUpper
            Session("DBProviderType") = ls_ProviderType.ToUpper

            Dim ls_UseWinAuth As String
            Try
                ' The JET provider keeps the fields blank. Any other provider prefills server,
                ' catalog and user from the APPSETTINGS section of the file at
                ' Session("gs_SettingPath"). The password, which cmdOK_Click stores through
                ' DoEncrypt, is turned back into plain text with DoDecrypt.
                If Session("DBProviderType").ToString.ToUpper = "JET" Then

                Else
                    txtSQLServerName.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", Session("gs_SettingPath"))
                    txtDatabaseName.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", Session("gs_SettingPath"))
                    txtSQLUserID.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", Session("gs_SettingPath"))
                    txtSQLPassword.Text = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", Session("gs_SettingPath")))


                    ls_UseWinAuth = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", Session("gs_SettingPath"))
                    ' Item 1 is the Windows-authentication choice and item 0 the
                    ' user-name/password choice, as gf_CreateSQLDatabaseUsingScript shows.
                    ' cmdOK_Click writes UseWinAuth as CInt of a Boolean, which in Visual Basic is
                    ' -1 for True and 0 for False. So a saved -1 reselects Windows authentication,
                    ' while 0 or an empty value selects item 0.
                    If ls_UseWinAuth <> "0" AndAlso ls_UseWinAuth <> "" Then
                        chkAuthenticationMode.Items(1).Selected = True
                    Else
                        'this machine is build from separate domain and don't have machine level user as sql user, so using windows auth gives problem, so default is with username and pwd
                        chkAuthenticationMode.Items(0).Selected = True
                    End If

                End If

            Catch ex As Exception

            End Try

            ' `& "".ToUpper` upper-cases only the empty literal, so this comparison works only
            ' because DBMode was stored upper-case above. A NEW request clears the prefilled
            ' catalog so the stored database name is not reused; the company box's onblur script
            ' can then fill it.
            If Session("DBMode") & "".ToUpper = "NEW" Then
                txtDatabaseName.Text = ""
            End If
        End If


        ' Mode-specific setup. Any value other than the three cases leaves captions and layout as
        ' designed in the markup and leaves the tip empty.
        Select Case Session("DBMode").ToString.ToUpper
            Case "OPENSAMPLE"

                Dim ls_WaitMessage As String = "Opening Sample database.<BR/>Please wait!<BR/><BR/>"
                ' The wait text is embedded in a JavaScript string literal, so it must not contain
                ' a single quote. ShowLoadingImage shows it while the OK postback runs.
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" & ls_WaitMessage & "');"

                txtMessage.Text = ""
                lblCaption.Text = "Open Sample Database"
                cmdOK.Text = "Open"

                Page.Header.Title = Session("gs_MyProductName") & "- Open Sample Database"
                ' Session("ProductMode") is passed as the third argument to DisplayHelp. `&
                ' "".Trim` trims only the empty literal, not the session value.
                lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")

                ls_TipMsg = "Please enter SQL Server Name and SQL Server system administrator's User ID and Password."

                ' Sample mode needs no database or company name from the user, because cmdOK_Click
                ' derives the sample database name itself. The panels are shrunk and moved up to
                ' close the gap left by the hidden fields.
                lblDBName.Visible = False
                txtDatabaseName.Visible = False
                lblCompanyName.Visible = False
                txtCompanyName.Visible = False
                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False
                pnlDatabaseName.Style("height") = "33px"
                pnlSQLServer.Style("top") = "85px"
            Case "OPEN"

                Dim ls_WaitMessage As String = "Opening existing database.<BR/>Please wait!<BR/><BR/>"
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" & ls_WaitMessage & "');"

                lblCaption.Text = "Open an existing Database"

                Page.Header.Title = Session("gs_MyProductName") & "- Open an existing Database"
                cmdOK.Text = "Open"

                txtCompanyName.Visible = False
                lblCompanyName.Visible = False
                txtMessage.Text = ""
                ls_TipMsg = "Please enter your SQL Server Name, Database Name and Login credentials. By default "
                ls_TipMsg &= "ArchiOffice 2015 SQL Server User ID is <b>AOEOSQL</b> and Password is <b>admin</b>"
                ' The tip's built-in product word is replaced with gs_ProductMode so the message
                ' names the running product mode.
                ls_TipMsg = ls_TipMsg.Replace("ArchiOffice", gs_ProductMode)

                lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Open_Existing_Company_File.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")


                ' Open mode shows the database-name box but hides the company, reports and log
                ' panels, since an existing database already carries its company record.
                pnlDatabaseName.Visible = True
                lblDBName.Visible = True
                txtDatabaseName.Visible = True
                lblCompanyName.Visible = False
                txtCompanyName.Visible = False
                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False

                pnlSQLServer.Style("top") = "120px"

            Case "NEW"

                Dim ls_WaitMessage As String = "New database being created.<BR/>Please wait!<BR/><BR/>"
                cmdOK.OnClientClick = "javascript:ShowLoadingImage('" & ls_WaitMessage & "');"

                lblCaption.Text = "Create a new database"

                Page.Header.Title = Session("gs_MyProductName") & "- Create a new database"
                cmdOK.Text = "Create"

                txtMessage.Text = ""

                ls_TipMsg = "Please enter SQL Server Name, Database Name and SQL Server system administrator's User ID and Password."


                ' Only New mode enables the company name, which cmdOK_Click requires and
                ' fp_updateCompanyTable writes to ol_client.
                txtCompanyName.Enabled = True
                lblCompanyName.Enabled = True
                ' Client-side convenience: leaving the company box copies its text into the
                ' database-name box, but only while that box is still empty, so a typed database
                ' name is never overwritten.
                txtCompanyName.Attributes.Add("onblur", "javascript:if(document.getElementById('txtDatabaseName').value=='') document.getElementById('txtDatabaseName').value=this.value;")

                lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/New_Company.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/New_Company.htm',false,'" + Session("ProductMode") & "".Trim + "');return false;")

                pnlReportsLocation.Visible = False
                pnlLogFile.Visible = False

                pnlSQLServer.Style("top") = "120px"
            Case Else
                'Invalid Mode
        End Select

        ' Case Else leaves ls_TipMsg empty, so an unknown mode shows no tip.
        lblTips.Text = ls_TipMsg
        ' For SQL and MSDE the credential boxes are enabled only under user-name/password login
        ' (item 0); chkAuthenticationMode_SelectedIndexChanged applies the same rule when the
        ' choice changes. Other providers leave the SQL panel's visibility untouched.
        Select Case Session("DBProviderType").ToString.ToUpper
            Case "SQL", "MSDE"
                pnlSQLServer.Visible = True

                If chkAuthenticationMode.Items(0).Selected = True Then
                    txtSQLUserID.Enabled = True
                    txtSQLPassword.Enabled = True
                    txtSQLServerName.Enabled = True
                Else
                    txtSQLUserID.Enabled = False
                    txtSQLPassword.Enabled = False
                    txtSQLServerName.Enabled = False
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Both browse buttons open folderlist.aspx in the same named popup, so a second click reuses
    ''' that window. The txtBox parameter tells the popup which text box on this form to fill with
    ''' the chosen folder.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        cmdBrowseReports.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtReportsLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseInvoices.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtInvoicesLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
    End Sub
    ''' <summary>
    ''' Validates the form for the session mode, then creates a new database, opens an existing one,
    ''' or copies and attaches the sample. Only if that step sets lb_IsCreated does it save the
    ''' connection settings, seed the company and admin records, load the company name and redirect.
    ''' Each validation or connection failure writes to txtMessage and exits before anything is
    ''' saved.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ls_DatabaseName, ls_SQLServerName, ls_UserID, ls_Password As String
        Dim lb_IsCreated As Boolean
        Dim ls_ErrorMsg As String

        ls_SQLServerName = ""
        ls_DatabaseName = ""
        ls_UserID = ""
        ls_Password = ""

        Dim ls_DBConnString As String = Space(255)

        ls_DatabaseName = txtDatabaseName.Text.Trim()

        txtMessage.ForeColor = Drawing.Color.Maroon
        txtMessage.Text = ""
        ' Restores the version label from the value Page_Load saved in session.
        lblVersion.Text = Session("ls_Version")

        ls_SQLServerName = txtSQLServerName.Text
        ls_DatabaseName = txtDatabaseName.Text
        ls_UserID = txtSQLUserID.Text
        ls_Password = txtSQLPassword.Text

        ' Appending "" turns a missing session value into an empty string, which matches no case,
        ' leaves lb_IsCreated False and so skips the settings save below. Unlike Page_Load, this
        ' comparison is case-sensitive and relies on the upper-cased stored value.
        Select Case Session("DBMode") & ""
            Case "NEW"      'create new DB

                ' The company name is checked first because fp_updateCompanyTable inserts it into
                ' the new database's ol_client table.
                If txtCompanyName.Text.Trim = "" Then
                    'error when the user hasn't provided the company name for creating data file
                    txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                    Exit Sub
                End If

                ' User-name/password login (item 0) needs all four values; Windows authentication
                ' needs only server and database.
                If chkAuthenticationMode.Items(0).Selected = True Then
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Or ls_UserID = "" Or ls_Password = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If
                Else
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name and Database Name."
                        Exit Sub
                    End If
                End If

                txtMessage.Text = "New database being created.Please wait!"
                ls_ErrorMsg = ""
                ' gf_CreateSQLDatabaseUsingScript reads and trims the text boxes itself rather
                ' than using these local copies; its error text arrives through the ByRef
                ' argument.
                lb_IsCreated = gf_CreateSQLDatabaseUsingScript(True, ls_ErrorMsg)

                If lb_IsCreated = True Then
                    ' isFirstTime is set only for a newly created database.
                    Session("isFirstTime") = True
                    txtMessage.ForeColor = Drawing.Color.Green
                    txtMessage.Text = "Database created successfully."
                Else
                    'error
                    lb_IsCreated = False
                    f_ErrorMessage = ls_ErrorMsg
                    txtMessage.Text = "An error occurred while creating a new data base : <br/><br/>" & f_ErrorMessage
                    txtMessage.ForeColor = Drawing.Color.Maroon
                    ' Returning here keeps lb_IsCreated False, so no setting is written after a
                    ' failed creation.
                    Return
                End If

            Case "OPEN"  'Open existing DB

                ' This branch tests that item 1 is not selected, while New tests that item 0 is,
                ' so the two agree only when exactly one item is selected. Example for SQL login:
                ' server S, database D, user U and password P yield "Data Source=S;Initial
                ' Catalog=D;User ID=U;Password=P".
                If chkAuthenticationMode.Items(1).Selected = False Then
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Or ls_UserID = "" Or ls_Password = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name, User ID and Password."
                        Exit Sub
                    Else
                        ls_DBConnString = "Data Source=" & ls_SQLServerName & ";Initial Catalog=" & ls_DatabaseName & ";User ID=" & ls_UserID & ";Password=" & ls_Password
                    End If
                Else
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name."
                        Exit Sub
                    Else
                        ls_DBConnString = "Data Source=" & ls_SQLServerName & ";Initial Catalog=" & ls_DatabaseName & ";Integrated Security = SSPI;Persist Security Info=False;"
                    End If
                End If


                ' Opening the connection confirms server, database and credentials.
                ' fp_checkValidDB then returns a non-empty message when the database fails its
                ' checks; that message is shown before leaving with nothing saved.
                Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(ls_DBConnString)

                Try
                    cn.Open()
                    lb_IsCreated = True
                    Dim ls_CheckDBMsg As String = mdlGProc.fp_checkValidDB(cn)

                    If ls_CheckDBMsg <> "" Then
                        txtMessage.Text = ls_CheckDBMsg
                        lb_IsCreated = False
                        cn.Close()
                        Exit Sub
                    End If


                Catch ex_SQL As SqlClient.SqlException
                    ' SQL errors such as a bad server, login or database name stay on the form
                    ' with the error text and code.
                    txtMessage.Text = ex_SQL.Message & "<BR>Error Code: " & ex_SQL.ErrorCode
                    Exit Sub
                Catch ex As Exception
                    ' Any other error replaces the page with an HTML error report built by
                    ' gf_BuildHTMLErrMsg. The connection string it prints comes from
                    ' Session("gs_ConnectString"), not from the string built above. Response.End
                    ' ends the request, so the lines after it do not take effect.
                    Dim ls_ErrMsg As String
                    ls_ErrMsg = "ArchiOffice encountered problem when trying to open your database.<BR><BR>"
                    ls_ErrMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"
                    ls_ErrMsg += "Error Message:-  " + ex.Message + "<BR>"
                    ls_ErrMsg += "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                    ls_ErrMsg += "Error Source :-  " + ex.Source + "<BR><BR><BR>"

                    Dim ls_ErrSuggestion As String = "Please contact ArchiOffice administrator and refer to installation guide section - Security Permission.<BR>"
                    ls_ErrSuggestion = ls_ErrSuggestion.Replace("ArchiOffice", gs_ProductMode)

                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_ErrSuggestion, ""))
                    HttpContext.Current.Response.End()
                    lb_IsCreated = False
                    Exit Sub
                End Try
                ' On success the test connection is closed; the later queries go through
                ' Session("cnGlobal") instead.
                If cn.State = ConnectionState.Open Then
                    cn.Close()
                    cn = Nothing
                    lb_IsCreated = True
                End If

            Case "OPENSAMPLE"

                ' The sample database name is a fixed per-product prefix followed by the
                ' SampleDBVersion value read from the version ini file in Database_SQLScripts. For
                ' example, a version value of 7 gives the prefix followed by 7. This replaces
                ' whatever the hidden database box held.
                ls_DatabaseName = ""
                If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                    ls_DatabaseName = "EO2015_Sample_Datafile2015_" & TimeLockRegLic.ff_GetSettings("APPSETTINGS", "SampleDBVersion", Server.MapPath("Database_SQLScripts/Sample2015DBVersion.ini"))
                Else
                    ls_DatabaseName = "AO2015_Sample_Datafile2015_" & TimeLockRegLic.ff_GetSettings("APPSETTINGS", "SampleDBVersion", Server.MapPath("Database_SQLScripts/Sample2015DBVersion.ini"))
                End If

                Dim ls_DBServerName As String = ""
                Dim ls_SampleDBpath As String = ""
                Dim cn As SqlClient.SqlConnection = Nothing
                Dim lsqlBuilder As SqlClient.SqlConnectionStringBuilder = Nothing


                ' fp_CopySampleDatafile copies the installed sample files only when the target
                ' does not exist yet, and it always records the target path in
                ' Session("SampleDBpath"). If that file is still missing, the page exits with
                ' whatever message the copy left in txtMessage.
                fp_CopySampleDatafile(ls_DatabaseName)
                If System.IO.File.Exists(CStr(Session("SampleDBpath"))) = False Then
                    Exit Sub
                End If
                ' The attach runs before the credentials are validated and swallows its own
                ' errors, so a failed attach shows up only when the connection below fails to
                ' open. For a sample that is already attached, CREATE DATABASE raises an error
                ' inside, and that error is ignored.
                fp_AttachSQLDatabase(ls_SQLServerName, ls_UserID, ls_Password, Session("SampleDBpath"), ls_DatabaseName)

                ' As in Open mode, a missing item 1 selection means SQL login. ls_DatabaseName was
                ' set above, so only the server and credentials can trigger these messages.
                If chkAuthenticationMode.Items(1).Selected = False Then
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Or ls_UserID = "" Or ls_Password = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name, User ID and Password."
                        Exit Sub
                    Else
                        ls_DBConnString = "Data Source=" & ls_SQLServerName & ";Initial Catalog=" & ls_DatabaseName & ";User ID=" & ls_UserID & ";Password=" & ls_Password
                    End If
                Else
                    If ls_SQLServerName = "" Or ls_DatabaseName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name, Database Name."
                        Exit Sub
                    Else
                        ls_DBConnString = "Data Source=" & ls_SQLServerName & ";Initial Catalog=" & ls_DatabaseName & ";Integrated Security = SSPI;Persist Security Info=False;"
                    End If
                End If

                Try

                    ' Same validity check as Open mode, run against the newly attached sample.
                    cn = New SqlClient.SqlConnection(ls_DBConnString)
                    cn.Open()
                    lb_IsCreated = True

                    Dim ls_CheckDBMsg As String = ""
                    ls_CheckDBMsg = mdlGProc.fp_checkValidDB(cn)
                    If ls_CheckDBMsg <> "" Then
                        txtMessage.Text = ls_CheckDBMsg
                        lb_IsCreated = False
                        cn.Close()
                        Exit Sub
                    End If

                Catch ex_SQL As SqlClient.SqlException
                    txtMessage.ForeColor = Drawing.Color.Maroon
                    txtMessage.Text = ex_SQL.Message & "<BR>Error Code: " & ex_SQL.ErrorCode
                    lb_IsCreated = False
                    Exit Sub
                Catch ex As Exception
                    Dim ls_ErrMsg As String
                    ls_ErrMsg = "ArchiOffice encountered problem when trying to open your database.<BR><BR>"
                    ls_ErrMsg += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString") & "<BR>"
                    ls_ErrMsg += "Error Message:-  " + ex.Message + "<BR>"
                    ls_ErrMsg += "Error Stack Trace :-  " + ex.StackTrace + "<BR>"
                    ls_ErrMsg += "Error Source :-  " + ex.Source + "<BR><BR><BR>"

                    Dim ls_ErrSuggestion As String = "Please contact ArchiOffice administrator and refer to installation guide section - Security Permission.<BR>"
                    ls_ErrSuggestion = ls_ErrSuggestion.Replace("ArchiOffice", gs_ProductMode)

                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_ErrSuggestion, ""))
                    HttpContext.Current.Response.End()
                    lb_IsCreated = False
                    Exit Sub
                End Try

                If cn.State = ConnectionState.Open Then
                    cn.Close()
                    cn = Nothing
                    lb_IsCreated = True
                End If
                ' This message is seen only when the sample branch below does not redirect.
                txtMessage.ForeColor = Drawing.Color.Green
                txtMessage.Text = "Sample Opened successfully."
        End Select

        ' Falls back to the ini file in the Setting folder under the current page's folder when no
        ' settings path is in session.
        If Session("gs_SettingPath") Is Nothing Then
            Dim ls_SettingPath As String = Server.MapPath(".") + "\Setting\AO2015Setting.ini"
            Session("gs_SettingPath") = ls_SettingPath
        End If


        ' Persists the working connection. DataProvider is always SQL here, and every later value
        ' is written to the same settings path.
        If lb_IsCreated = True Then
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ServerName", ls_SQLServerName, Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_DatabaseName, Session("gs_SettingPath"))
            ' ProdCode is stored through DoEncrypt, like the password.
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("AO2015"), Session("gs_SettingPath"))

            ' Both branches write UseWinAuth as CInt of item 1's selection, -1 or 0. Only the
            ' user-name/password branch also stores UID and the encrypted PWD, which Page_Load
            ' decrypts, so Windows authentication leaves earlier credentials in the file.
            If chkAuthenticationMode.Items(0).Selected = False Then
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkAuthenticationMode.Items(1).Selected), Session("gs_SettingPath"))
            Else
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkAuthenticationMode.Items(1).Selected), Session("gs_SettingPath"))
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "UID", ls_UserID, Session("gs_SettingPath"))
                TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(ls_Password), Session("gs_SettingPath"))
            End If

            Session("gs_DataProvider") = "SQL"
            ' gp_cnGlobal(True) is called before every query that uses Session("cnGlobal") in
            ' fp_updateCompanyTable and gp_GetCompanyInfo.
            gp_cnGlobal(True)
            ' In sample mode the company box is hidden, so the name there comes from the ol_client
            ' row instead. gp_GetCompanyInfo below sets gs_CoName from ol_client in every mode.
            If Session("DBMode") = "NEW" Or Session("DBMode") = "OPENSAMPLE" Then
                If txtCompanyName.Text.Trim <> "" Then
                    Session("gs_CoName") = txtCompanyName.Text.Trim
                End If

            End If

            ' Setup continues as the built-in ADMIN user.
            Session("gs_UserID") = "ADMIN"

            gp_cnGlobal(True)

            ' Seeds or updates the company and admin rows first, then reads the stored company
            ' name back into gs_CoName, so the session reflects the database rather than the form.
            fp_updateCompanyTable()

            gp_GetCompanyInfo()

            ' Sample mode keeps the global connection for the preferences query below and releases
            ' it there; other modes release it now. `& "".ToUpper` again affects only the empty
            ' literal.
            Session("ID") = Session.SessionID
            Session("gb_SecurityOn") = False
            If Session("DBMode") & "".ToUpper <> "OPENSAMPLE" Then
                gp_cnGlobal(False)
            End If

            ' Redirect with endResponse True stops this request, so New and Open never reach the
            ' code after their redirect. The mode parameter tells frmOtherSettings where the user
            ' came from.
            Select Case Session("DBMode") & "".ToUpper
                Case "NEW"
                    Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=new", True)
                Case "OPEN"

                    Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open", True)
                Case "OPENSAMPLE"

                    Dim lo_DataRows As DataRowCollection = Nothing
                    Dim lb_ValidDoc As Boolean
                    ' The sample counts as usable only when the first preferences row has both
                    ' Windows document paths. No row, a null or an empty string sends the user to
                    ' frmOtherSettings to supply them.
                    lo_DataRows = gf_GetDataRows("SELECT doc_storage_path_win, doc_link_path_win FROM preferences;")
                    lb_ValidDoc = True

                    If lo_DataRows IsNot Nothing AndAlso lo_DataRows.Count > 0 Then

                        If lo_DataRows(0)("doc_storage_path_win") Is DBNull.Value _
                            OrElse lo_DataRows(0)("doc_storage_path_win") = "" Then
                            lb_ValidDoc = False
                        End If
                        If lo_DataRows(0)("doc_link_path_win") Is DBNull.Value _
                            OrElse lo_DataRows(0)("doc_link_path_win") = "" Then
                            lb_ValidDoc = False
                        End If
                    Else
                        lb_ValidDoc = False
                    End If

                    gp_cnGlobal(False)
                    If lb_ValidDoc = False Then
                        Response.Redirect("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=opensample", True)
                    End If
                    ' With valid paths and a return URL in session, a startup script calls the
                    ' page's fp_Redirect client function once the response loads.
                    Dim ls_requestFromURL As String
                    ls_requestFromURL = Session("strRequestReturnURL") & ""
                    If ls_requestFromURL.Length > 0 Then
                        ls_requestFromURL = ls_requestFromURL.Substring(0, ls_requestFromURL.LastIndexOf("/"))
                        ClientScript.RegisterStartupScript(Me.GetType(), "Close-n-Refresh", "fp_Redirect()", True)
                    End If
                Case Else 'Do nothing as settings has been saved.
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads company_name from ol_client through Session("cnGlobal") into gs_CoName. Any error,
    ''' including a missing connection, is ignored and leaves gs_CoName as it was.
    ''' </summary>
    Sub gp_GetCompanyInfo()
        Try
            Dim ls_sql As String, ls_CoName As String
            ls_CoName = ""
            ls_sql = ""
            ls_sql = "SELECT company_name FROM ol_client;"
            ls_CoName = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            If ls_CoName = "" Then
                Session("gs_CoName") = ""
            Else
                Session("gs_CoName") = ls_CoName
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Makes sure the database has a company row and an admin user. Each table is checked by count
    ''' and seeded only when empty; the existing company row is updated only when neither table
    ''' needed seeding. Example: a fresh database with both tables empty gets both inserts and no
    ''' update, while an opened database with both tables filled gets only the update.
    ''' </summary>
    Sub fp_updateCompanyTable()
        Dim ls_sql As String, li_client_id As Integer, ls_ID As String = ""
        Dim ls_coname As String = ""
        Dim lb_IsInsertRecord As Boolean = False

        If Integer.Parse(gf_ExecuteQueryScalar("SELECT COUNT(id) FROM ol_client;", Session("cnGlobal"))) = 0 Then
            'insert_record
            ls_sql = "INSERT INTO ol_client (id, company_name, ol_client_id ,eo_version)"
            ' The new row gets a random GUID id, the trimmed company name passed through
            ' gf_CleanString before it enters the SQL text, and client id 1. eo_version is 1 for
            ' the alternate product mode and 0 otherwise.
            ls_sql &= " VALUES('" & Guid.NewGuid.ToString & "' , '" & gf_CleanString(txtCompanyName.Text.Trim) & "', 1 , '" & If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", 1, 0) & "');"
            gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            lb_IsInsertRecord = True
        End If

        If Integer.Parse(gf_ExecuteQueryScalar("SELECT COUNT(user_id) FROM user_table;", Session("cnGlobal"))) = 0 Then
            '  insert_record
            ls_sql = "INSERT INTO user_table (user_id, user_logon,user_password,is_active, status, is_licensed, ol_client_id )"
            ' Seeds one active, licensed admin login with fixed default credentials under client
            ' id 1.
            ls_sql &= " VALUES('" & Guid.NewGuid.ToString & "' , 'Admin','Admin',1, 'Active', 1, 1 );"
            gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            lb_IsInsertRecord = True
        End If

        If lb_IsInsertRecord = False Then
            Dim lo_DataRows As DataRowCollection = Nothing

            ' Only the first returned row is updated, matched by its id.
            lo_DataRows = gf_GetDataRows("SELECT id, company_name, ol_client_id FROM ol_client;")

            If lo_DataRows IsNot Nothing AndAlso lo_DataRows.Count > 0 Then

                If lo_DataRows(0)("id") IsNot DBNull.Value Then
                    ls_ID = lo_DataRows(0)("id").ToString
                End If

                ' A stored non-empty company name wins over the session name, so reopening a
                ' database keeps its own name.
                If lo_DataRows(0)("company_name") IsNot DBNull.Value AndAlso lo_DataRows(0)("company_name") <> "" Then
                    ls_coname = lo_DataRows(0)("company_name").ToString
                Else
                    ls_coname = Session("gs_CoName") & ""
                End If

                ' A null client id falls back to 1, the same value the insert above uses.
                If lo_DataRows(0)("ol_client_id") IsNot DBNull.Value Then
                    li_client_id = CInt(lo_DataRows(0)("ol_client_id"))
                Else
                    li_client_id = 1
                End If

                ls_sql = "UPDATE ol_client "
                ls_sql &= "SET company_name = '" & gf_CleanString(ls_coname) & "' ,"
                ls_sql &= " ol_client_id = " & li_client_id & ", "
                ' eo_version is rewritten on every open, so the row follows the current product
                ' mode.
                ls_sql &= " eo_version = " & If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", 1, 0) & " "
                ls_sql &= " WHERE id = '" & ls_ID & "';"
                gf_ExecuteQuery(CType(Session("cnGlobal"), SqlConnection), ls_sql)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs the licence and time-lock checks for the session company and maps the time-lock code to
    ''' a return value. Normal (0), trial-expired (999) and extension-expired (1000) all return 0;
    ''' any other code is returned unchanged. gb_InEvalMode ends False only in the normal case.
    ''' </summary>
    Function gf_LicKeyCheck60(ByRef pCN As SqlConnection) As Integer

        Dim li_Info, li_Info2 As Integer
        If Session("gs_CoName") <> "" Then
            li_Info = TimeLockRegLic.gf_CheckLicensing(pCN, CStr(Session("gs_CoName")), "AO2015", "ArchiOffice2015", "2015V160")
            li_Info2 = TimeLockRegLic.gf_CheckTimeLock(CStr(Session("gs_CoName")), "AO2015", "ArchiOffice2015", "2015V160")
        Else
            ' With an empty company name neither check runs. li_Info2 keeps its default 0, so
            ' control still reaches Case 0 below, which returns 0 and sets gb_InEvalMode False.
            gb_InEvalMode = True
            gf_LicKeyCheck60 = 0
        End If

        Select Case li_Info2
            Case 0 'Normal Mode
                ' Normal mode rechecks the licence with the product code currently held by
                ' TimeLockRegLic.
                li_Info = TimeLockRegLic.gf_CheckLicensing(pCN, CStr(Session("gs_CoName")), TimeLockRegLic.gs_ProdCode, "ArchiOffice2015", "2015V160")
                gb_InEvalMode = False
                Return 0
            Case 999 'Trial License Expired
                ' Both expired cases give a zero paid-user count a default of 5. When the licence
                ' check failed, they also reset the product globals to default values before
                ' staying in evaluation mode.
                If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then
                    TimeLockRegLic.gvi_NumOfPaidUsers = 5
                End If
                If li_Info <> 0 Then 'If license invalid, change to default mode
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdCode = "AO2015"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice Enterprise"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice2015"
                End If
                gb_InEvalMode = True
                Return 0
            Case 1000 'Extension Expired
                If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then
                    TimeLockRegLic.gvi_NumOfPaidUsers = 5
                End If
                If li_Info <> 0 Then 'If license invalid, change to default mode
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdCode = "AO2015"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice Enterprise"
                    TimeLockRegLic.gs_ProdName = "ArchiOffice2015"
                End If
                gb_InEvalMode = True
                Return 0
            Case Else
                gb_InEvalMode = True
                Return li_Info2
        End Select

    End Function

    'crypt
    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True)
        ' KeyP starts at 0 and cycles through 1 to KeyLen, so each character position uses the
        ' next key character, wrapping at the key's end.
        Dim KeyP As Short
        Dim KeyLen As Short
        Dim Ctr As Short
        Dim Code As Short
        Dim i As Short
        Dim R As Short
        Dim Result As String = String.Empty
        Dim Temp As String = String.Empty

        Temp = CStr(Src)
        KeyLen = Key.Length

        ' Encryption picks a random starting code from 1 to 255 and writes it as hex. For each
        ' character it adds the code modulo 255, XORs the result with the next key character and
        ' appends it in hex. The output byte becomes the next code, chaining every character to
        ' the one before. Hex does not pad, so values below 16 give a single digit.
        If Action = "E" Then 'ENCRYPT
            Randomize()
            Code = CShort((Rnd() * 10000) Mod 255 + 1)
            Result = Hex(Code)
            For Ctr = 1 To Len(Src)
                ' Example: code 200 and character "A" (65) give (65 + 200) Mod 255 = 10. With a
                ' key character of 66, 10 Xor 66 = 72, written "48", and 72 becomes the code for
                ' the next character.
                i = ((Asc(Mid(Src, Ctr, 1)) + Code) Mod 255)
                If KeyP < KeyLen Then
                    KeyP += 1
                Else
                    KeyP = 1
                End If
                i = i Xor Asc(Mid(Key, KeyP, 1))
                Result = Result & Hex(i)
                Code = i
            Next Ctr
        Else 'DECRYPT
            ' Decryption reads the first two hex digits as the starting code and every later
            ' two-digit group as one byte. It reverses the XOR and then the addition. The byte
            ' read, not the decoded character, becomes the next code, matching the chaining above.
            Code = CShort(Val("&H" & Left(Src, 2)))
            For Ctr = 3 To Len(Src) Step 2
                i = Val("&H" & Trim(Mid(Src, Ctr, 2)))
                If KeyP < KeyLen Then
                    KeyP += 1
                Else
                    KeyP = 1
                End If
                R = CShort(i Xor Asc(Mid(Key, KeyP, 1)))
                ' Reversing the example: 72 Xor 66 = 10, and since 10 <= 200 the result is 255 +
                ' 10 - 200 = 65, giving "A" back.
                If R <= Code Then
                    R = CShort((255 + R) - Code)
                Else
                    R = CShort(R - Code)
                End If
                Result = Result & Chr(R)
                Code = i
            Next Ctr
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Each call to gf_crypt with "E" starts from a new random code. This tries up to 101
    ''' encryptions and returns the first whose decryption, with NUL characters removed, equals the
    ''' input; if none matches, the last attempt is returned. Nothing is treated as an empty string.
    ''' </summary>
    Public Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then
            StringPassed = ""
        End If
        Dim temp As String = ""
        Dim temp1 As String = ""
        Dim i As Integer = 0
        For i = 0 To 100
            temp = gf_crypt("E", "BRINOMEX", StringPassed)
            temp = temp.Replace(ChrW(0), "")

            temp1 = gf_crypt("D", "BRINOMEX", temp)
            temp1 = temp1.Replace(ChrW(0), "")

            If temp1 = StringPassed Then
                Return temp
            End If
        Next
        Return temp
    End Function
    ''' <summary>
    ''' Decryption itself is deterministic. The loop re-encrypts the plain text and accepts it once
    ''' decrypting that new cipher text gives the same plain text; otherwise it returns the last
    ''' attempt. Page_Load uses it to recover the stored password.
    ''' </summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then
            StringPassed = ""
        End If
        Dim temp As String = ""
        Dim temp1 As String = ""
        Dim i As Integer = 0
        For i = 0 To 100
            temp = gf_crypt("D", "BRINOMEX", StringPassed)
            temp = temp.Replace(ChrW(0), "")

            temp1 = gf_crypt("E", "BRINOMEX", temp)
            temp1 = temp1.Replace(ChrW(0), "")

            If temp = gf_crypt("D", "BRINOMEX", temp1) Then
                Return temp
            End If
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Configures a new AONewDB from the trimmed form fields and from the script and master files
    ''' under Database_SQLScripts, then delegates to its gf_CreateDatabase. That call reports
    ''' failure text through the ByRef argument; an exception instead fills the argument with
    ''' message and stack trace.
    ''' </summary>
    Private Function gf_CreateSQLDatabaseUsingScript(ByVal pBlankDB As Boolean, ByRef pCreateDBErrorMsg As String) As Boolean
        Try
            f_ErrorMessage = ""
            Me.f_ObjDBCreate = New AONewDB()
            Me.f_ObjDBCreate.gs_ServerName = Me.txtSQLServerName.Text.Trim()
            Me.f_ObjDBCreate.gs_UserName = Me.txtSQLUserID.Text.Trim()
            Me.f_ObjDBCreate.gs_Password = Me.txtSQLPassword.Text.Trim()
            Me.f_ObjDBCreate.gs_DatabaseName = Me.txtDatabaseName.Text.Trim()
            ' gb_IsAppModeAO is cleared only for the alternate product mode; otherwise AONewDB
            ' keeps its own default.
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                Me.f_ObjDBCreate.gb_IsAppModeAO = False
            End If
            Me.f_ObjDBCreate.gs_ScriptPath = Server.MapPath("Database_SQLScripts/AO2015_CreateTables.sql")
            Me.f_ObjDBCreate.gs_MasterDBPath = Server.MapPath("Database_SQLScripts/MasterDB.cdb")

            ' Windows authentication follows item 1, the same item Page_Load selects for a
            ' non-zero UseWinAuth.
            If Me.chkAuthenticationMode.Items(1).Selected = True Then
                Me.f_ObjDBCreate.gb_WindowsAuthentication = True
            Else
                Me.f_ObjDBCreate.gb_WindowsAuthentication = False
            End If
            Dim s_DBConnString As String = ""
            If Me.f_ObjDBCreate.gf_CreateDatabase(pCreateDBErrorMsg) = True Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            f_ErrorMessage = ex.Message & "<BR>" & ex.StackTrace
            pCreateDBErrorMsg = f_ErrorMessage
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies the installed sample data and log files into a product folder on the web site's
    ''' drive, applies folder and file permissions, and records the target path in
    ''' Session("SampleDBpath"). Copying happens only when the target data file does not exist, so
    ''' an earlier copy is reused. Problems are reported through txtMessage or ignored, never
    ''' thrown.
    ''' </summary>
    Private Sub fp_CopySampleDatafile(ByVal pstrSampleDataFileName As String)

        Dim lstrSampleTargetDBPathAndName, lstrSourceSampleDBPathAndName As String
        Dim fiTarget As System.IO.FileInfo
        Dim lstrSampleDBName As String = String.Empty
        Dim lstrSampleDBPathAndName As String = String.Empty

        lstrSampleDBName = pstrSampleDataFileName

        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            ' The drive is taken from the site folder up to and including its colon. For
            ' "D:\inetpub\site", IndexOf(":") is 1 and Substring(0, 2) gives "D:", so the target
            ' lands in a fixed data folder on D:.
            lstrSampleDBPathAndName = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\EngineerOfficeData\2015\" & lstrSampleDBName & ".mdf"
        Else
            lstrSampleDBPathAndName = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\ArchiOfficeData\2015\" & lstrSampleDBName & ".mdf"
        End If

        ' Both product modes copy the same source file; only the target name differs.
        lstrSourceSampleDBPathAndName = Server.MapPath("Database_SQLScripts/AOEO2015_Sample_Datafile2015.mdf")

        fiTarget = New System.IO.FileInfo(lstrSampleDBPathAndName)

        If fiTarget.Exists = False Then

            ' Directory creation and permission errors are swallowed; a failure shows up later
            ' when the copy itself fails.
            If System.IO.Directory.Exists(fiTarget.DirectoryName) = False Then
                Try
                    System.IO.Directory.CreateDirectory(fiTarget.DirectoryName)
                    Dim ls_path As String = fiTarget.DirectoryName
                    Try
                        Dim folder As New DirectoryInfo(ls_path)
                        gp_ApplyFolderPermission(folder)
                    Catch ex As Exception

                    End Try

                Catch Ex As Exception
                End Try
            End If

            Dim strFileName As String, strDirectoryPath As String

            strFileName = lstrSourceSampleDBPathAndName

            If System.IO.File.Exists(strFileName) = True Then
                strDirectoryPath = fiTarget.DirectoryName

                If System.IO.Directory.Exists(strDirectoryPath) = False Then
                    Try
                        System.IO.Directory.CreateDirectory(strDirectoryPath)

                    Catch Ex As Exception
                    End Try
                End If

                Try
                    Dim folder As New DirectoryInfo(strDirectoryPath)
                    gp_ApplyFolderPermission(folder)
                Catch ex As Exception

                End Try
                Try
                    ' File.Copy does not overwrite. After the copy the code waits six seconds,
                    ' then asks FileIsBusy whether the file is still locked and shows its message
                    ' if so.
                    System.IO.File.Copy(strFileName, strDirectoryPath & "\" & lstrSampleDBName & ".mdf")

                    Threading.Thread.Sleep(6000)
                    Dim ls_Msg As String = ""
                    If FileIsBusy(strDirectoryPath & "\" & lstrSampleDBName & ".mdf", ls_Msg) Then
                        txtMessage.ForeColor = Drawing.Color.Maroon
                        txtMessage.Text = ls_Msg
                    End If
                Catch ex As Exception
                    txtMessage.ForeColor = Drawing.Color.Maroon
                    txtMessage.Text = ex.Message
                End Try

                Dim strLogFileName As String
                ' The log file name is the data file name with ".mdf" replaced by "_log.ldf", the
                ' same rule fp_AttachSQLDatabase uses, so the attach looks for exactly the file
                ' copied here. Errors copying the log file are ignored.
                strLogFileName = strFileName.Replace(".mdf", "_log.ldf")
                Try
                    File.Copy(strLogFileName, strDirectoryPath & "\" & lstrSampleDBName & "_log.ldf")
                    Threading.Thread.Sleep(6000)
                    Dim ls_Msg As String = ""
                    If FileIsBusy(strDirectoryPath & "\" & lstrSampleDBName & "_log.ldf", ls_Msg) Then
                        txtMessage.ForeColor = Drawing.Color.Maroon
                        txtMessage.Text = ls_Msg
                    End If
                Catch ex As Exception

                End Try
            Else
                ' When the installed sample is missing, this message stays, and cmdOK_Click leaves
                ' because the target file is not found.
                txtMessage.ForeColor = Drawing.Color.Maroon
                txtMessage.Text = "Installed Sample Data file could not be located."

            End If

        End If

        ' Permissions and the session path are set even when the file already existed, so
        ' cmdOK_Click can always test Session("SampleDBpath").
        gp_ApplyFolderFilePermission(lstrSampleDBPathAndName)
        Session("SampleDBpath") = lstrSampleDBPathAndName


    End Sub

    ''' <summary>
    ''' Attaches the copied sample files as a database on the given server. It connects without an
    ''' initial catalog, using SQL login when item 0 is selected and Windows authentication
    ''' otherwise, and runs CREATE DATABASE ... FOR ATTACH. Every exception is swallowed, so the
    ''' caller learns of failure only when it later tries to open the database.
    ''' </summary>
    Private Sub fp_AttachSQLDatabase(ByVal pstrServerName As String, ByVal pstrUserID As String, ByVal pstrUserPWD As String, ByVal pstrSampleDataFilePathAndName As String, ByVal pstrSampleDBName As String)

        Dim lstrDBConnString As String
        Dim lstrSQL As String
        Dim lstrLdfFilePathAndName As String
        Dim lsqlBuilder As SqlClient.SqlConnectionStringBuilder
        Dim lsqlConnection As SqlClient.SqlConnection

        Try
            lstrDBConnString = ""
            lstrSQL = ""

            If chkAuthenticationMode.Items(0).Selected = True Then
                lstrDBConnString = "Data Source=" & pstrServerName & ";"
                lstrDBConnString &= "Persist Security Info=True;User ID=" & pstrUserID & ";Password=" & pstrUserPWD & ";"
            Else
                lstrDBConnString = "Data Source=" & pstrServerName & ";"
                lstrDBConnString &= "Persist Security Info=False;Integrated Security = SSPI;"
            End If

            ' The database name is bracket-quoted with "]" doubled, and each path is quoted with
            ' single quotes doubled, so names and paths containing those characters still form
            ' valid T-SQL.
            lstrSQL = "CREATE DATABASE [" & pstrSampleDBName.Replace("]", "]]") & "] ON "

            lstrSQL &= "( FILENAME = N'" & pstrSampleDataFilePathAndName.Replace("'", "''") & "' ), "

            lstrLdfFilePathAndName = pstrSampleDataFilePathAndName.Replace(".mdf", "_log.ldf")
            lstrSQL &= " ( FILENAME = N'" & lstrLdfFilePathAndName.Replace("'", "''") & "' )"

            lstrSQL &= "FOR ATTACH;"

            lsqlBuilder = New SqlClient.SqlConnectionStringBuilder(lstrDBConnString)

            lsqlConnection = New SqlConnection(lsqlBuilder.ConnectionString)

            Using lsqlConnection
                lsqlConnection.Open()
                Try
                    ' gf_CreateSQLAccounts gets the session's global connection rather than the
                    ' one just opened. Its errors are ignored so the attach still runs.
                    gf_CreateSQLAccounts(CType(Session("cnGlobal"), SqlConnection))
                Catch ex As Exception
                End Try

                If lsqlConnection.State = ConnectionState.Open Then
                    Using lo_DBCMObject As New SqlCommand()
                        lo_DBCMObject.CommandText = lstrSQL
                        lo_DBCMObject.Connection = lsqlConnection
                        lo_DBCMObject.ExecuteNonQuery()
                    End Using
                End If
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Under Windows authentication the user, password and server boxes are all disabled; with
    ''' user-name/password login all three are enabled. Page_Load applies the same rule on each
    ''' request for SQL and MSDE providers.
    ''' </summary>
    Protected Sub chkAuthenticationMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles chkAuthenticationMode.SelectedIndexChanged
        If Me.chkAuthenticationMode.Items(0).Selected = True Then
            Me.txtSQLUserID.Enabled = True
            Me.txtSQLPassword.Enabled = True
            Me.txtSQLServerName.Enabled = True
        Else
            Me.txtSQLUserID.Enabled = False
            Me.txtSQLPassword.Enabled = False
            Me.txtSQLServerName.Enabled = False
        End If
    End Sub
End Class
