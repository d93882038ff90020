Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.Configuration
Imports System.Collections.Specialized
Imports Jayrock.Json
Imports Microsoft.Win32
Imports System.Web.UI
Partial Public Class _Default
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim ls_ClientIPAddress As String
        Dim strTablesList As String = ""
        'Added a check to avoid reloading the data for every POSTback
        Dim ls_Version As String
        Dim cnGlobal As SqlConnection
        ls_ClientIPAddress = Request.UserHostAddress
        If Request.IsLocal Then
            Session("IsLocalRequest") = True
        ElseIf ls_ClientIPAddress.StartsWith("192.168") Or ls_ClientIPAddress.StartsWith("10.") Or ls_ClientIPAddress.Substring(0, 6) >= "172.16" And ls_ClientIPAddress.Substring(0, 6) <= "172.31" Then
            Session("IsLocalRequest") = True
        Else
            Session("IsLocalRequest") = False
        End If
        ' Everything up to the end of this block runs only on the first GET of the page. The
        ' user-list refresh and the evaluation banner further down also run on postbacks.
        If Not Page.IsPostBack Then
            ''Clear Session if  loginaction = "Destroy"
            If Not Me.Page.Request.QueryString("loginaction") Is Nothing AndAlso _
                Me.Page.Request.QueryString("loginaction").ToLower() = "destroy" Then
                ' The user leaves the connected users that the login recorded (AOUsers).
                If Session("gs_user_id") & "" <> "" AndAlso Session("cnGlobal") IsNot Nothing Then
                    ' On loginaction=destroy, the user's row in AOUsers is deleted through the
                    ' session's shared connection, which is reopened if it was closed. The user id
                    ' must be a GUID string here, because Guid.Parse throws on any other text.
                    cnGlobal = CType(Session("cnGlobal"), SqlConnection)
                    If cnGlobal.State = ConnectionState.Closed Then cnGlobal.Open()
                    Using cmd As New SqlCommand("DELETE FROM AOUsers WHERE user_id = @user_id", cnGlobal)
                        cmd.Parameters.Add("@user_id", SqlDbType.UniqueIdentifier).Value = Guid.Parse(Session("gs_user_id"))
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                ' The session is cleared after the AOUsers delete, so the delete can still read
                ' gs_user_id and cnGlobal.
                System.Web.HttpContext.Current.Session.Clear()
            End If

            If gb_SessionTimeOutFlag Then
                ' The expired-session notice is shown once and the flag is reset at once, so a
                ' later load of this page does not show it again.
                Me.divSessionExpired.Visible = True
                gb_SessionTimeOutFlag = False
            End If

            'Get the App.Config parameters values and save in Session
            If Not ConfigurationManager.AppSettings("HostMode") Is Nothing Then
                ' Visual Basic converts the setting text to Boolean, so "True" selects host mode.
                ' Only the non-host branch loads application settings at this point; host mode
                ' loads them after its database connection is set up.
                If ConfigurationManager.AppSettings("HostMode") Then
                    System.Web.HttpContext.Current.Session("Mode") = "HOST"
                    System.Web.HttpContext.Current.Session("HelpFileLink") = "ArchiOfficeHelp/archiofficeonline.htm"
                    System.Web.HttpContext.Current.Session("gs_MyProductName") = WebConfigurationManager.AppSettings("MyProductName").ToString()
                Else
                    System.Web.HttpContext.Current.Session("Mode") = ""
                    System.Web.HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
                    System.Web.HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
                    gp_LoadApplicationSettings()
                End If
            Else
                System.Web.HttpContext.Current.Session("Mode") = ""
                System.Web.HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
                System.Web.HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
                gp_LoadApplicationSettings()
            End If

            ' Host mode needs a query string carrying the encrypted MagicString. Without one, the
            ' request is redirected to HostAppURL further down.
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                If Not Request.QueryString Is Nothing AndAlso Request.QueryString.Count > 0 Then
                    Dim ls_decryptString As String
                    Dim ls_DecryptedSessionInfo As NameValueCollection
                    Dim db_id As String
                    Dim serverid As String
                    ls_decryptString = Request.QueryString("MagicString")
                    ' The decrypted text is parsed as URL query syntax, and each value read below
                    ' takes the first entry for its key, or the fallback when the key is absent.
                    ' For example, "DBID=db1&SID=srv1" gives db_id "db1" and serverid "srv1".
                    ls_decryptString = DoDecryptSafeMode(ls_decryptString)
                    ls_DecryptedSessionInfo = System.Web.HttpUtility.ParseQueryString(ls_decryptString)
                    db_id = If(ls_DecryptedSessionInfo.GetValues("DBID") IsNot Nothing,
                       ls_DecryptedSessionInfo.GetValues("DBID")(0), "")
                    serverid = If(ls_DecryptedSessionInfo.GetValues("SID") IsNot Nothing,
                                  ls_DecryptedSessionInfo.GetValues("SID")(0), "")
                    Dim dt As DataTable
                    ' Both the database id and the server id are required. If either is empty, the
                    ' host setup is skipped and no redirect happens, so control falls through to
                    ' the common version and connection code below.
                    If db_id <> "" And serverid <> "" Then
                        System.Web.HttpContext.Current.Session("DBID") = db_id
                        System.Web.HttpContext.Current.Session("SID") = serverid
                        System.Web.HttpContext.Current.Session("actID") = If(ls_DecryptedSessionInfo.GetValues("actID") IsNot Nothing,
                                 ls_DecryptedSessionInfo.GetValues("actID")(0), "")
                        System.Web.HttpContext.Current.Session("adID") = If(ls_DecryptedSessionInfo.GetValues("adID") IsNot Nothing,
                                 ls_DecryptedSessionInfo.GetValues("adID")(0), "")
                        ' This call comes only after DBID, SID, actID and adID have been stored in
                        ' the session.
                        Session("HostQueryString") = gf_GetHostQueryString()
                        System.Web.HttpContext.Current.Session("LicKey") = If(ls_DecryptedSessionInfo.GetValues("LicKey") IsNot Nothing,
                               ls_DecryptedSessionInfo.GetValues("LicKey")(0), "")
                        ''Set Program flavor
                        Select Case System.Web.HttpContext.Current.Session("LicKey")
                            ' BQOP selects PRO. BQOE, BQOEPlus and any other key, including an
                            ' empty one, select ENT, so ENT is the default flavour.
                            Case "BQOP" ''ArchiOffice Professional
                                gs_ProdFlavor = "PRO"
                                gs_ProdFlavorFullName = "Professional"
                            Case "BQOE", "BQOEPlus" ''ArchiOffice Enterprise
                                gs_ProdFlavor = "ENT"
                                gs_ProdFlavorFullName = "Enterprise"
                            Case Else ''ArchiOffice Enterprise
                                gs_ProdFlavor = "ENT"
                                gs_ProdFlavorFullName = "Enterprise"
                        End Select
                        ''Set number of user
                        System.Web.HttpContext.Current.Session("NumOfLicUser") = If(ls_DecryptedSessionInfo.GetValues("NumOfLicUser") IsNot Nothing,
                               ls_DecryptedSessionInfo.GetValues("NumOfLicUser")(0), "")

                        ' A missing NumOfLicUser falls back to 2000 paid users. Otherwise the text
                        ' is assigned to gvi_NumOfPaidUsers, and the value held there is written
                        ' back to the session, so later reads get that value rather than the raw
                        ' text.
                        If System.Web.HttpContext.Current.Session("NumOfLicUser") = "" Then
                            gvi_NumOfPaidUsers = 2000
                        Else
                            gvi_NumOfPaidUsers = System.Web.HttpContext.Current.Session("NumOfLicUser")
                        End If
                        System.Web.HttpContext.Current.Session("NumOfLicUser") = gvi_NumOfPaidUsers

                        ' When the key is absent, the session gets the string "False", not a
                        ' Boolean.
                        System.Web.HttpContext.Current.Session("EvaluateTORTAZASampleDBView") = If(ls_DecryptedSessionInfo.GetValues("EvaluateTORTAZASampleDBView") IsNot Nothing,
                                ls_DecryptedSessionInfo.GetValues("EvaluateTORTAZASampleDBView")(0), "False")
                        ' The host connection is set up before the AccountDetail lookup below,
                        ' which reads Session("cnGlobalHost").
                        gp_cnGlobalHost(True)
                        strTablesList = "SELECT adEmail, IsOwner FROM AccountDetail "
                        ' The adID is wrapped in braces and any single quote in it is doubled. For
                        ' example, adID abc gives WHERE adID ='{abc}'.
                        strTablesList += " WHERE adID ='{" & CStr(Session("adID")).Replace("'", "''") & "}';"
                        dt = gf_GetDataTable(CType(Session("cnGlobalHost"), SqlConnection), strTablesList, 1, 1000, 1000, True)
                        ' IsOwner starts at 0 and takes the first row's values only when the
                        ' lookup returns a table.
                        System.Web.HttpContext.Current.Session("IsOwner") = 0
                        If Not dt Is Nothing Then
                            Session("adEmail") = dt.Rows(0).Item("adEmail")
                            Session("IsOwner") = dt.Rows(0).Item("IsOwner")
                        End If
                        ' These fixed session values are assigned again, for every first load,
                        ' after the host block. The later assignments win: for example,
                        ' CompanyName ends as "Northwind", and gs_MyProductName is rebuilt from
                        ' ProductMode.
                        Session("CSS") = "blue.css"
                        Session("gs_ol_client") = 1
                        Session("CompanyName") = "Northwind Corp"
                        Session("PhoneNo") = "(555) 010-0100"
                        Session("Email") = "sales@vendor.example"
                        Session("NoOfAjaxRecords") = 30
                        Session("constant_projectTypeBillable") = Guid.Parse("00000001-0000-0000-0000-000000000000")
                        Session("constant_projectTypeRFP") = Guid.Parse("00000002-0000-0000-0000-000000000000")
                        Session("constant_DocumentTypeFolder") = Guid.Parse("00000016-0000-0000-0000-000000000000")

                        ' The tenant connection strings are built from the decrypted SID as server
                        ' and DBID as catalog, with the SQL login taken from SQLsaUserID and
                        ' SQLsaPassword in config. For example, SID srv1 and DBID db1 give "Data
                        ' Source=srv1;Initial Catalog=db1;User ID=…;Password=…".
                        System.Web.HttpContext.Current.Session("gs_DataProvider") = "SQL"
                        System.Web.HttpContext.Current.Session("gs_ServerName") = If(ls_DecryptedSessionInfo.GetValues("SID") IsNot Nothing,
                                    ls_DecryptedSessionInfo.GetValues("SID")(0), "")
                        System.Web.HttpContext.Current.Session("gs_InitialCatalog") = If(ls_DecryptedSessionInfo.GetValues("DBID") IsNot Nothing,
                                    ls_DecryptedSessionInfo.GetValues("DBID")(0), "")
                        System.Web.HttpContext.Current.Session("gs_saUID") = WebConfigurationManager.AppSettings("SQLsaUserID").ToString()
                        System.Web.HttpContext.Current.Session("gs_saPWD") = WebConfigurationManager.AppSettings("SQLsaPassword").ToString()
                        System.Web.HttpContext.Current.Session("gs_ConnectString") = "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & System.Web.HttpContext.Current.Session("gs_saPWD")
                        ' This variant adds an OLE DB Provider prefix and leaves out the password.
                        ' It is the text shown in error messages, so the password does not appear
                        ' on the page.
                        System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") = "Provider=SQLOLEDB;Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";"
                        System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";Password=" & System.Web.HttpContext.Current.Session("gs_saPWD")
                        System.Web.HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";"

                        ' When a connection is already stored in the session and its string
                        ' matches, it is reopened if closed. Otherwise a new connection is opened
                        ' from gs_ConnectString and stored as cnGlobal, and culture data is reset.
                        ' Any open failure writes an HTML error page and ends the request.
                        If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
                            If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                                    Try
                                        CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                                    Catch ex As Exception
                                        Dim strErrMesg As String
                                        Dim strPopUpMesg As String
                                        strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                        strErrMesg += "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                        strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                                        strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                                        strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                                        strPopUpMesg = ""
                                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                                        ' Response.End stops the request here, so no later setup
                                        ' runs with a dead connection.
                                        System.Web.HttpContext.Current.Response.End()
                                    End Try
                                End If
                            Else
                                Dim strPopUpMesg As String
                                cnGlobal = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                                Try
                                    cnGlobal.Open()
                                    System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                                    ' The culture reset happens only when a new connection
                                    ' replaces a non-matching one. The branch that opens the first
                                    ' connection does not call it.
                                    AOCulture.gf_Reset()
                                Catch ex As SqlException
                                    Dim strErrMesg As String
                                    strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    strErrMesg += "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                    strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                                    strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                                    strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                                    strPopUpMesg = ""
                                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                                    System.Web.HttpContext.Current.Response.End()
                                End Try
                            End If
                        Else
                            cnGlobal = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                            Try
                                cnGlobal.Open()
                                System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                            Catch ex As SqlException
                                ' A "login failed for user" error gets a password-specific message
                                ' and ends the response. Because Response.End stops the request,
                                ' the generic message built next is reached only when that text is
                                ' not found.
                                If ex.Message.ToLower().Contains("login failed for user") Then
                                    Dim strErrMesg As String
                                    Dim strPopUpMesg As String
                                    strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                    strErrMesg += "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                    strErrMesg += "Your database password is incorrect. "
                                    strPopUpMesg = "If you are administrator, please click on below link and open your existing data file."""
                                    strPopUpMesg += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                                    System.Web.HttpContext.Current.Response.End()
                                End If
                                Dim strErrMesg1 As String
                                Dim strPopUpMesg1 As String
                                strErrMesg1 = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                strErrMesg1 += "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                strErrMesg1 += "Error Message:- " & " " & ex.Message & "<BR>"
                                strErrMesg1 += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                                strErrMesg1 += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                                strPopUpMesg1 = ""
                                System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg1, strPopUpMesg1, System.Web.HttpContext.Current.Session("strAdminPage")))
                                System.Web.HttpContext.Current.Response.End()
                            Catch ex As Exception
                                Dim strErrMesg As String
                                Dim strPopUpMesg As String
                                strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                strErrMesg += "Database Connection String : " & System.Web.HttpContext.Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                                strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                                strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                                strPopUpMesg = ""
                                System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                                System.Web.HttpContext.Current.Response.End()
                            End Try
                        End If
                        'Assigned default value of AO time out for Master page refresh function
                        If ConfigurationManager.AppSettings("AOCommandTimeOut") Is Nothing OrElse ConfigurationManager.AppSettings("AOCommandTimeOut") = "" Then
                            ' The command timeout defaults to 30 when the setting is missing or
                            ' empty. Otherwise it is converted with CInt, so "60" gives 60.
                            Session("AOCommandTimeOut") = 30

                        Else
                            Session("AOCommandTimeOut") = CInt(ConfigurationManager.AppSettings("AOCommandTimeOut"))
                        End If
                        ' The instance is set to Nothing right after construction, so nothing here
                        ' keeps it; only its construction with the connection string and timeout
                        ' takes effect.
                        Dim cslextra As New SQLNative(System.Web.HttpContext.Current.Session("gs_ConnectString").ToString(), Session("AOCommandTimeOut"))
                        cslextra = Nothing
                        Dim strSQL As String
                        Dim strCompanyName As String
                        strSQL = "SELECT company_name FROM ol_client;"
                        ' The first client's company_name fills both the label and gs_Coname. The
                        ' label is overwritten further down from Session("UserCompanyName").
                        strCompanyName = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), SqlConnection))
                        If strCompanyName = "" Then
                            Me.lblCompanyName.Text = ""
                            Session("gs_Coname") = ""
                        Else
                            Me.lblCompanyName.Text = strCompanyName
                            Session("gs_Coname") = strCompanyName
                        End If
                        ' Globalization, culture sessions and the settings path are initialized in
                        ' this order. After that come the upload path, the session id and
                        ' application settings, and the host main page is launched last.
                        gs_InitializeGlobilization()
                        ''Initialize Current culture session''
                        gp_SetCultureSessions()
                        gp_InitializeSettingsFilePath()
                        System.Web.HttpContext.Current.Session("UPLOADPATH") = ConfigurationManager.AppSettings("UploadPath")
                        System.Web.HttpContext.Current.Session("ID") = System.Web.HttpContext.Current.Session.SessionID
                        Me.lblStatus.Visible = True
                        Me.lblStatus.Text = ""

                        gp_LoadApplicationSettings()
                        gp_LaunchMainPageForHost()
                    End If
                Else
                    ' With host mode on but no query string, the browser is sent to HostAppURL.
                    ' Passing True ends the response, so nothing below runs.
                    Dim strDefaultAppURL As String
                    strDefaultAppURL = WebConfigurationManager.AppSettings("HostAppURL").ToString()
                    Response.Redirect(strDefaultAppURL, True)
                End If
            Else
                System.Web.HttpContext.Current.Session("Mode") = ""
            End If

            ' The full file version of the running assembly is stored in the session, and the
            ' label shows only its third part. For example, "15.2.1234.0" is shown as "(V1234)",
            ' so the version needs at least three dot-separated parts.
            ls_Version = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
            Me.lblCompanyName.Text = Session("UserCompanyName")

            'ArchiOffice version
            Session("ls_Version") = ls_Version
            ls_Version = "(V" & ls_Version.Split(".")(2) & ")"
            Me.lblCurrentVersion.Text = ls_Version & ""

            'The following code provides the functionality for the Options link in the startup form.
            Me.lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" &
                                            System.Web.HttpContext.Current.Session("strAdminPage") &
                                            "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")

            ' These values apply in every mode and replace any that the host block set.
            ' gs_MyProductName becomes ProductMode followed by " 2015", which gives " 2015" when
            ' ProductMode is unset.
            Session("CSS") = "blue.css"
            Session("gs_ol_client") = 1
            Session("gs_MyProductName") = System.Web.HttpContext.Current.Session("ProductMode") & "" & " 2015"
            Session("CompanyName") = "Northwind"
            Session("PhoneNo") = "(555) 010-0100"
            Session("Email") = "sales@vendor.example"
            Session("NoOfAjaxRecords") = 30
            Session("constant_projectTypeBillable") = Guid.Parse("00000001-0000-0000-0000-000000000000")
            Session("constant_projectTypeRFP") = Guid.Parse("00000002-0000-0000-0000-000000000000")
            Session("constant_DocumentTypeFolder") = Guid.Parse("00000016-0000-0000-0000-000000000000")

            ' This repeats the connection check against gs_ConnectString, for all modes. An
            ' existing matching connection is reopened if closed, and anything else is replaced by
            ' a new open connection stored in cnGlobal. The error pages show the string with
            ' Password stripped by fp_ConnectStringWithoutPassword, and they add a hint about
            ' security permissions.
            If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectString") Then
                    If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                        Try
                            CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                        Catch ex As Exception
                            Dim strErrMesg As String
                            Dim strPopUpMesg As String
                            strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            strErrMesg += "Database Connection String : " & fp_ConnectStringWithoutPassword(System.Web.HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                            strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                            strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                            strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                            strPopUpMesg = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                            System.Web.HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    cnGlobal = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cnGlobal.Open()
                        System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                    Catch ex As SqlException
                        Dim strErrMesg As String
                        Dim strPopUpMesg As String
                        strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        strErrMesg += "Database Connection String : " & fp_ConnectStringWithoutPassword(System.Web.HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                        strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                        strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                        strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                        strPopUpMesg = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                cnGlobal = New SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                Try
                    cnGlobal.Open()
                    System.Web.HttpContext.Current.Session("cnGlobal") = cnGlobal
                Catch ex As SqlException
                    ' As in the host branch, a failed SQL login gets its own message, and
                    ' Response.End keeps the generic message from being written as well.
                    If ex.Message.ToLower().Contains("login failed for user") Then
                        Dim strErrMesg As String
                        Dim strPopUpMesg As String
                        strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        strErrMesg += "Database Connection String : " & fp_ConnectStringWithoutPassword(System.Web.HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                        strErrMesg += "Your database password is incorrect. "
                        strPopUpMesg = "If you are administrator, please click on below link and open your existing data file."""
                        strPopUpMesg += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    End If
                    Dim strErrMesg1 As String
                    Dim strPopUpMesg1 As String
                    strErrMesg1 = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    strErrMesg1 += "Database Connection String : " & fp_ConnectStringWithoutPassword(System.Web.HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                    strErrMesg1 += "Error Message:- " & " " & ex.Message & "<BR>"
                    strErrMesg1 += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                    strErrMesg1 += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                    strPopUpMesg1 = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg1, strPopUpMesg1, System.Web.HttpContext.Current.Session("strAdminPage")))
                    System.Web.HttpContext.Current.Response.End()
                Catch ex As Exception
                    Dim strErrMesg As String
                    Dim strPopUpMesg As String
                    strErrMesg = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    strErrMesg += "Database Connection String : " & fp_ConnectStringWithoutPassword(System.Web.HttpContext.Current.Session("gs_ConnectString")) & "<BR>"
                    strErrMesg += "Error Message:- " & " " & ex.Message & "<BR>"
                    strErrMesg += "Error Stack Trace :- " & " " & ex.StackTrace & "<BR>"
                    strErrMesg += "Error Source :- " & " " & ex.Source & "<BR><BR><BR>"
                    strPopUpMesg = "Please contact System administrator and refer to installation guide section - Security Permission.<BR>"
                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strErrMesg, strPopUpMesg, System.Web.HttpContext.Current.Session("strAdminPage")))
                    System.Web.HttpContext.Current.Response.End()
                End Try
            End If
            'Assigned default value of AO time out for Master page refresh function
            If ConfigurationManager.AppSettings("AOCommandTimeOut") Is Nothing OrElse ConfigurationManager.AppSettings("AOCommandTimeOut") = "" Then
                ' Same default of 30 as in the host branch, so this value is set on every first
                ' load in every mode.
                Session("AOCommandTimeOut") = 30

            Else
                Session("AOCommandTimeOut") = CInt(ConfigurationManager.AppSettings("AOCommandTimeOut"))

            End If
            Dim csl As New SQLNative(System.Web.HttpContext.Current.Session("gs_ConnectString").ToString(), Session("AOCommandTimeOut"))

            csl = Nothing
            ''If new db config
            If Request.QueryString("DBMode") IsNot Nothing AndAlso Request.QueryString("DBMode").ToUpper() = "NEW" Then
                ' DBMode=NEW follows creation of a new data file. The company name is read back,
                ' and the status label gives first-login instructions. If the read fails,
                ' UserCompanyName is blanked and gs_CoName keeps whatever value it had.
                Dim strCompanyName As String
                Try
                    strCompanyName = gf_ExecuteQueryScalar("SELECT company_name, ol_client_id FROM ol_client", CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    System.Web.HttpContext.Current.Session("UserCompanyName") = strCompanyName
                    System.Web.HttpContext.Current.Session("gs_CoName") = strCompanyName
                Catch ex As Exception
                    System.Web.HttpContext.Current.Session("UserCompanyName") = ""
                End Try
                Me.lblStatus.Text = "Your data file was created successfully." &
                   "To get started, please login in with User Name as <b>Admin</b> and Password as <b>Admin</b>. <BR> "
                Me.lblStatus.Text &= "It is highly recommended to view <a href=" & """" & "http://docs.vendor.example/media/PDF/ao/2015/ArchiOffice-Getting-Started-Guide-2015.pdf" & """" & " target=" & """" & "_blank" & """" & ">getting started tutorial.</a>"

            End If


            If Not ConfigurationManager.AppSettings("ShowPatchUpdateMessageOnDefault") Is Nothing Then
                ' The setting "-1" shows the update message and its info panel. Any other value
                ' hides both. A missing setting shows the message but leaves the info panel as it
                ' is. The shown text is also kept in Session("PatchUpdateMessage").
                If ConfigurationManager.AppSettings("ShowPatchUpdateMessageOnDefault") = "-1" Then
                    Me.lblPatchUpdateMessage.Visible = True
                    Me.info.Visible = True
                    Me.lblPatchUpdateMessage.Text = gp_GetUpdates(True)
                    Session("PatchUpdateMessage") = Me.lblPatchUpdateMessage.Text
                Else

                    Me.lblPatchUpdateMessage.Visible = False
                    Me.info.Visible = False
                End If
            Else
                Me.lblPatchUpdateMessage.Visible = True
                Me.lblPatchUpdateMessage.Text = gp_GetUpdates(True)
                Session("PatchUpdateMessage") = Me.lblPatchUpdateMessage.Text
            End If
        End If
        'create Ajax Sessions
        fillAjaxSessions()
        Dim strEvalMsg As String = ""
        Dim strStatus As String = ""
        ' fillAjaxSessions has just refreshed the user list for this request. Here the evaluation
        ' banner is shown only when the check reports evaluation mode and also returns a non-empty
        ' message.
        If gf_IsInEvalMode(strEvalMsg, strStatus) Then
            If strEvalMsg <> "" Then
                Me.lblEvalMsg.Text = strEvalMsg
                Me.pnlEvalAlert.Visible = True
            End If
        End If
        ' The label is set again on every request, postbacks included, so the company-name value
        ' from the host branch is replaced by UserCompanyName, or by an empty string.
        Me.lblCompanyName.Text = Session("UserCompanyName") & ""

        JS.RegisterHiddenField("hdnMode", gs_ProductMode)


    End Sub
    ''' <summary>
    ''' This builds the login-name suggestion list for the user name box, whose key handlers in
    ''' PreRender ask for the 'user_ajax' source. It holds active, licensed users of client 1,
    ''' sorted by logon. Each entry is the logon, then " |. ", then the user id, for example "admin
    ''' |. &lt;guid&gt;". The query runs on the session's cnGlobal, so a connection must already be
    ''' stored there.
    ''' </summary>
    Protected Sub fillAjaxSessions()
        Try
            Dim sql_logon As String = ""
            sql_logon = ""
            sql_logon = "SELECT user_logon + ' |. ' +  CAST(user_id AS VARCHAR(100)) as ID FROM [user_table] u"
            sql_logon += " WHERE u.ol_client_id = 1 AND u.is_licensed = 1 AND u.status = 'Active'"
            sql_logon += " ORDER BY u.user_logon;"
            Session("user_ajax") = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection), sql_logon)
        Catch ex As Exception
            ' Any failure is passed to the caller; Page_Load calls this method with no handler
            ' around it.
            Throw ex
        End Try

    End Sub 'fillAjaxSessions

    ''' <summary>
    ''' Login starts with two gates: a database update in progress, and an archive restore in
    ''' progress. Either gate stops the login. The credentials are then validated. On success the
    ''' connection is made ready, per-user dashboard dates are stamped, schema patches are applied
    ''' and the browser goes to the dashboard. On failure, the validation and error texts decide
    ''' what is shown.
    ''' </summary>
    Protected Sub ibOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibOk.Click
        Dim ls_JSONValidationInfo As String
        Dim lb_Result As Boolean
        Dim strErrMsg As String
        Dim l_security As Security

        Try
            Session("PatchUpdateNotificationClosed") = False

            ls_JSONValidationInfo = ""
            strErrMsg = ""
            lb_Result = False
            If gf_GetSettings("", "UPDATES_IN_PROGRESS", "0", "String") = "1" Then
                'check if DB updates are still ongoing
                If DateDiff(DateInterval.Minute, CDate(gf_GetSettings("", "SP2_Update_DateTime", CStr(DateAdd(DateInterval.Minute, 20, Date.UtcNow)), "String")), Date.UtcNow) > 15 Then
                    'SP update is running from long time unconditionally turn the flag to 0
                    gf_WriteSettings("", "UPDATES_IN_PROGRESS", "0")
                    ' The gap is counted in minutes from the stored update time to now. A missing
                    ' time defaults to now plus 20 minutes, which gives about -20 and so the
                    ' "please wait" branch. A time stamped 20 minutes ago gives 20, which is over
                    ' 15, so the flag is forced back to "0" and the user is told the updates did
                    ' not apply.
                    strErrMsg = "It seems that the recent updates were not applied to your database. Please contact our customer care."
                    Me.lblStatus.Visible = True
                    Me.lblStatus.Text = strErrMsg
                Else
                    strErrMsg = "Some important updates are being applied to the database. Please wait and try again later."
                    Me.lblStatus.Visible = True
                    Me.lblStatus.Text = strErrMsg
                End If
                ' Either way this attempt stops. The next attempt passes this gate only once
                ' UPDATES_IN_PROGRESS is no longer "1".
                Exit Sub
            End If
            'Check if data restore process is in process.
            If gf_GetSettings("", "ArchiveRestoreStatus", "", "String").ToUpper = "INPROGRESS" Then
                ' The restore start time is read as a date. A start today or earlier shows the
                ' message. A later start returns with no message, because the Exit Sub below runs
                ' either way.
                Dim lstr_dateTimeRestore As Date = gf_GetSettings("", "ArchiveRestoreStartDateTime", "", "String")
                If lstr_dateTimeRestore.Date <= DateTime.Now.Date Then
                    strErrMsg = "It seems that Archive Restore data is in progress. Please wait and try again later or contact your administrator."
                    Me.lblStatus.Visible = True
                    Me.lblStatus.Text = strErrMsg
                End If
                Exit Sub
            End If

            ' Both fields go through gf_CleanString before validation. The two strings passed
            ' after the password are read below to choose between the subscription notice, the
            ' error text, or both.
            lb_Result = gf_LoginValidateCode(gf_CleanString(Me.txtUserName.Text), gf_CleanString(Me.txtPassword.Text), ls_JSONValidationInfo, strErrMsg)

            If lb_Result = True Then 'Login Validation Success
                ' The shared session connection is reopened if closed, or created through
                ' gp_cnGlobal when none is stored, before the settings writes that follow.
                If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
                    If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                        CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                    End If
                Else
                    gp_cnGlobal(True)
                End If

                l_security = New Security(Session("gs_user_id").ToString)
                ' The dashboard's time-entry and milestone dates are reset to today's short date
                ' for this user at every successful login.
                gf_WriteSettings(Session("gs_user_id"), "DASH_TEDate", FormatDateTime(DateTime.Now, DateFormat.ShortDate))
                gf_WriteSettings(Session("gs_user_id"), "DASH_MilestoneDate", FormatDateTime(DateTime.Now, DateFormat.ShortDate))
                ' Schema patches are applied at login, after the connection is open and before any
                ' redirect.
                DeployDatabaseChanges.ApplySchemaPatches()

                ' A successful login can still carry a subscription notice. It is kept in the
                ' session for later pages, or cleared when there is none.
                If ls_JSONValidationInfo <> "" Then
                    Session("ReturnedSubscriptionValidationMsg") = ls_JSONValidationInfo
                Else
                    Session("ReturnedSubscriptionValidationMsg") = Nothing
                End If

                Try
                    ' The ping runs only when an internet connection is detected. Any exception
                    ' from it is caught and ignored, so the login still goes ahead.
                    If fp_IsInternetConnectionAvailable() Then
                        POSTArchiOfficePingToBRINOMEX()
                    End If
                Catch ex As Exception

                End Try

                ' Clearing the per-user key "<user_id>_LASTNOTIFICATIONCHECK" means the next
                ' notification check starts from an empty value.
                gf_WriteSettings("", System.Web.HttpContext.Current.Session("gs_user_id") & "_LASTNOTIFICATIONCHECK", String.Empty)
                ' Passing True ends the response, so the message handling below runs only for a
                ' failed login. The ThreadAbortException this raises is caught by the outer Catch,
                ' but the runtime raises it again at the end of that block, so the request still
                ' ends.
                Response.Redirect("Main/Dashboard.aspx", True)
                'success
            Else
                'failed
            End If

            ' When both texts are present, the notice goes to the evaluation panel and the error
            ' to the status label. Visual Basic strings have no escapes, so "\n" here is a literal
            ' backslash followed by n. For example, "A\n\nB" triggers the alert and becomes
            ' "A<br>B" on the page.
            If ls_JSONValidationInfo <> "" And strErrMsg <> "" Then
                If ls_JSONValidationInfo.Contains("\n") Then
                    Alert.Show(ls_JSONValidationInfo)
                    ls_JSONValidationInfo = ls_JSONValidationInfo.Replace("\n\n", "<br>").Replace("\n", "")
                End If
                Me.lblEvalMsg.Text = ls_JSONValidationInfo
                Me.pnlEvalAlert.Visible = True
                Me.lblStatus.Text = strErrMsg
                Me.lblStatus.Visible = True
            ElseIf ls_JSONValidationInfo <> "" Then
                ' A notice about being unable to validate the subscription sends the user to the
                ' license page, with ReturnURL set so that page can lead back here.
                If ls_JSONValidationInfo.Contains("Application is unable to validate your subscription") Then
                    Session("ReturnedSubscriptionValidationMsg") = ls_JSONValidationInfo
                    Session("ReturnURL") = "../Default.aspx"
                    Response.Redirect("Company/frmlicense.aspx", True)
                    Response.End()
                End If
                If ls_JSONValidationInfo.Contains("\n") Then
                    Alert.Show(ls_JSONValidationInfo)
                    ls_JSONValidationInfo = ls_JSONValidationInfo.Replace("\n\n", "<br>").Replace("\n", "")
                End If
                Me.lblEvalMsg.Text = ls_JSONValidationInfo
                Me.pnlEvalAlert.Visible = True
                Me.lblStatus.Visible = False
            Else
                ' With no notice, only the error text is shown, and the evaluation panel is
                ' hidden.
                Me.pnlEvalAlert.Visible = False
                Me.lblStatus.Visible = True
                Me.lblStatus.Text = strErrMsg
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub _Default_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Try
            ' Browser autocomplete is turned off on the user name box on every render, so only the
            ' server-side suggestion list is offered.
            Me.txtUserName.Attributes.Add("autocomplete", "off")

            ' Suggestions are attached only when gs_SecuredLogin is "0". The handlers clear any
            ' value containing '[' and then ask for matches from the 'user_ajax' list filled by
            ' fillAjaxSessions.
            If System.Web.HttpContext.Current.Session("gs_SecuredLogin") = "0" Then 'secured login flag

                Me.txtUserName.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'user_ajax',false);")
                Me.txtUserName.Attributes.Add("onfocus", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'user_ajax',false);")
            End If

            ' gs_ProductMode is compared in upper case, so "EngineerOffice" in any casing selects
            ' the EO product page; any other mode opens the AO page.
            If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
                Me.lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ProductOverview.asp?prodId=EO','EngineerOffice','status=1,resizable=1'); Nwnd.focus();return false;")
            Else
                Me.lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ProductOverview.asp?prodId=AO','ArchiOffice','status=1,resizable=1'); Nwnd.focus();return false;")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_DebugUserEnvironment()
        ' Show=TRUE writes the request's logon identity, the process environment user and the page
        ' user to the response. The Finally ends the response even when a null reference cuts the
        ' output short, so the normal page is never rendered after it.
        If Not Request.QueryString("Show") Is Nothing AndAlso Request.QueryString("Show").ToUpper() = "TRUE" Then
            Try

                Try
                    Response.Write("<DIV>")
                    Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                    Response.Write("<BR>")

                    Response.Write("<BR>Request LogonUserIdentity Name: " + Request.LogonUserIdentity.Name)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity User: " + Request.LogonUserIdentity.User.ToString())
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Owner: " + Request.LogonUserIdentity.Owner.ToString())
                    Response.Write("<BR>")
                    Response.Write("<BR>")


                    Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")

                    Response.Write("<BR>")

                    Response.Write("<BR>Environment Username: " + Environment.UserName.ToString())
                    Response.Write("<BR>")
                    Response.Write("<br>Environment User Domain Name: " + Environment.UserDomainName.ToString())
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("Page User Identity VARIABLE----------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<br>Page User Identity Name: " + Page.User.Identity.Name.ToString())
                    Response.Write("<BR>")
                    Response.Write("<br>Page User IsAuthenticated: " + Page.User.Identity.IsAuthenticated.ToString())
                    Response.Write("<BR>")
                    Response.Write("<br>Page User AuthenticationType: " + Page.User.Identity.AuthenticationType.ToString())
                    Response.Write("<DIV>")
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("<DIV>")
                Catch ex As System.NullReferenceException
                    Response.Write("Error")
                End Try
            Finally
                Response.End()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The connection string is parsed and its Password key removed before it is returned. For
    ''' example, "Data Source=s;Initial Catalog=d;User ID=u;Password=p" becomes "Data
    ''' Source=s;Initial Catalog=d;User ID=u". Text that cannot be parsed gives an empty string
    ''' instead of an exception.
    ''' </summary>
    Private Function fp_ConnectStringWithoutPassword(ByVal pv_ConnectString As Object) As String
        Try
            Dim lo_Builder As New SqlConnectionStringBuilder(CStr(pv_ConnectString))
            lo_Builder.Remove("Password")
            Return lo_Builder.ConnectionString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Protected Sub lnkLicense_Click(sender As Object, e As EventArgs) Handles lnkLicense.Click
        ' ReturnURL is relative to the license page's Company folder, so "../Default.aspx" points
        ' back to this page.
        Session("ReturnURL") = "../Default.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)
    End Sub

End Class
