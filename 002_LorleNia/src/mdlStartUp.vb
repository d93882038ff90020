' Loads the per-session configuration for the web application into ASP.NET Session state at
' startup. Hosted mode takes the database server and catalog from existing session values and the
' SQL credentials from web.config. Local mode reads an INI settings file, decrypts the stored
' credentials, and redirects to an admin startup page when that file is incomplete. Both paths
' open or reuse the session connection kept under "cnGlobal", read company details from ol_client,
' set up culture sessions and then normalize the product mode. gp_InitializeSettingsFilePath must
' store "gs_SettingPath" before any ff_GetSettings read, because every settings lookup here passes
' that path.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.HttpContext
Imports System.Web
Imports System.Configuration
Imports System.Web.Configuration

Imports BQTimeLock2015Netx64
Imports AONetBFL

Public Module mdlStartUp

    ''' <summary>
    ''' Called once per session before pages use the session keys it fills. When a database
    ''' connection cannot be opened, it writes an HTML error page and ends the response instead of
    ''' returning.
    ''' </summary>
    Public Sub gp_LoadApplicationSettings()
        Dim ls_ErrorMSG As String
        Dim ls_SQL As String
        Dim gs_Coname As String = ""
        Dim ls_Version As String
        ' A missing HostMode key and a HostMode of False lead to the same local-mode help link and
        ' product name. Only a HostMode that converts to True selects hosted mode.
        If Not ConfigurationManager.AppSettings("HostMode") Is Nothing Then
            If CBool(ConfigurationManager.AppSettings("HostMode")) Then
                Current.Session("Mode") = "HOST"
                Current.Session("HelpFileLink") = "WebiHelp/archiofficeonline.htm"
                Current.Session("gs_MyProductName") = WebConfigurationManager.AppSettings()("MyProductName").ToString()
            Else
                Current.Session("Mode") = ""
                Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
                Current.Session("gs_MyProductName") = "ArchiOffice"
            End If
        Else
            Current.Session("Mode") = ""
            Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
            Current.Session("gs_MyProductName") = "ArchiOffice"
        End If


        ' The settings path has to be in the session before the version fallback below reads
        ' AppVer from the INI file.
        gp_InitializeSettingsFilePath()
        ls_Version = System.Diagnostics.FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
            ls_Version = ff_GetSettings("APPSETTINGS", "AppVer", Current.Session("gs_SettingPath"))
        End If
        ls_Version = "Version: " & ls_Version
        Current.Session("ls_Version") = ls_Version

        ' In hosted mode nothing further is loaded unless both DBID and SID are non-empty. Either
        ' one being empty skips straight to the product-mode step at the end.
        If Current.Session("Mode") = "HOST" Then
            If Current.Session("DBID").ToString.ToUpper() <> "" And Current.Session("SID").ToString.ToUpper() <> "" Then
                ' "BQOP" is the only key that maps to "PRO". "BQOE", "BQOEPlus" and any
                ' unrecognised or missing key all map to "ENT".
                Select Case Current.Session("LicKey")
                    Case "BQOP"
                        TimeLockRegLic.gs_ProdFlavor = "PRO"
                    Case "BQOE", "BQOEPlus"
                        TimeLockRegLic.gs_ProdFlavor = "ENT"
                    Case Else
                        TimeLockRegLic.gs_ProdFlavor = "ENT"
                End Select
                ' Appending "" turns a missing session value into an empty string. An absent
                ' NumOfLicUser therefore falls back to 2000 instead of being assigned as Nothing.
                If Current.Session("NumOfLicUser") & "" = "" Then
                    TimeLockRegLic.gvi_NumOfPaidUsers = 2000
                Else
                    TimeLockRegLic.gvi_NumOfPaidUsers = Current.Session("NumOfLicUser")
                End If
                gp_cnGlobalHost(True)

                Dim dtblAccounts As DataTable
                ls_SQL = "SELECT adEmail, IsOwner FROM AccountDetail "
                ' The adID is wrapped in braces and any single quote in it is doubled, so a quote
                ' in the value cannot end the SQL string literal early.
                ls_SQL += " WHERE adID ='{" & Replace(Current.Session("adID") & "", "'", "''") & "}';"
                dtblAccounts = gf_GetDataTable(CType(Current.Session("cnGlobalHost"), SqlConnection), ls_SQL, 1, 1000, 1000, True)

                ' IsOwner defaults to 0 and is replaced only when the account query returns at
                ' least one row. Only the first row's email and owner flag are used.
                Current.Session("IsOwner") = 0
                If Not dtblAccounts Is Nothing Then
                    If dtblAccounts.Rows.Count > 0 Then
                        Current.Session("adEmail") = dtblAccounts.Rows(0)("adEmail")
                        Current.Session("IsOwner") = dtblAccounts.Rows(0)("IsOwner")
                    End If
                End If

                Current.Session("gs_DataProvider") = "SQL"
                Current.Session("gs_ServerName") = Current.Session("SID").ToString()
                Current.Session("gs_InitialCatalog") = Current.Session("DBID").ToString()
                Current.Session("gs_saUID") = System.Web.Configuration.WebConfigurationManager.AppSettings()("SQLsaUserID").ToString()
                Current.Session("gs_saPWD") = System.Web.Configuration.WebConfigurationManager.AppSettings()("SQLsaPassword").ToString()
                ' Each connection string is built twice, with and without the password. The
                ' password-less forms appear in error messages and in the reuse check below.
                Current.Session("gs_ConnectString") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";Password=" & Current.Session("gs_saPWD")
                Current.Session("gs_ConnectStringWithoutPassword") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";"
                Current.Session("gs_ConnectStringSQLNative") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";Password=" & Current.Session("gs_saPWD")
                Current.Session("gs_ConnectStringSQLNativeWithoutPassword") = "Data Source=" & Current.Session("gs_ServerName") & ";Initial Catalog=" & Current.Session("gs_InitialCatalog") & ";User ID=" & Current.Session("gs_saUID") & ";"

                ls_ErrorMSG = ""
                ls_SQL = ""
                If Not Current.Session("cnGlobal") Is Nothing Then
                    ' SqlConnection drops the password from ConnectionString once opened, by
                    ' default. Comparing against the password-less string therefore detects a
                    ' session connection already aimed at the same server, catalog and user. Such
                    ' a connection is reused; any other is replaced.
                    If ((CType(Current.Session("cnGlobal"), SqlConnection)).ConnectionString = Current.Session("gs_ConnectStringWithoutPassword")) Then
                        If (CType(Current.Session("cnGlobal"), SqlConnection)).State = ConnectionState.Closed Then
                            Try
                                CType(Current.Session("cnGlobal"), SqlConnection).Open()
                            Catch ex As Exception
                                ls_ErrorMSG = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                ls_ErrorMSG += "Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                                ls_ErrorMSG += "Error Message:-  " & ex.Message() & "<BR>"
                                ls_ErrorMSG += "Error Stack Trace :-  " & ex.StackTrace() & "<BR>"
                                ls_ErrorMSG += "Error Source :-  " & ex.Source() & "<BR><BR><BR>"
                                ls_SQL = ""
                                ' Response.End stops the request here, so the user sees only the
                                ' error page and nothing later in this method runs.
                                System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMSG, ls_SQL, Current.Session("strAdminPage")))
                                System.Web.HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' The new connection is opened before the old one is disposed. If opening
                        ' fails, the previous connection object stays in the session.
                        Dim cn As New SqlClient.SqlConnection(Current.Session("gs_ConnectString"))
                        Try
                            cn.Open()
                            CType(Current.Session("cnGlobal"), SqlConnection).Dispose()
                            Current.Session("cnGlobal") = cn
                        Catch ex As SqlException
                            ls_ErrorMSG = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ErrorMSG += "Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                            ls_ErrorMSG += "Error Message:-  " & ex.Message() & "<BR>"
                            ls_ErrorMSG += "Error Stack Trace :-  " & ex.StackTrace() & "<BR>"
                            ls_ErrorMSG += "Error Source :-  " & ex.Source() & "<BR><BR><BR>"
                            ls_SQL = ""
                            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMSG, ls_SQL, Current.Session("strAdminPage")))
                            System.Web.HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    Dim cn As New SqlClient.SqlConnection(Current.Session("gs_ConnectString"))
                    Try
                        cn.Open()
                        Current.Session("cnGlobal") = cn
                    Catch ex As SqlException
                        ' A login failure is recognised only by its message text. It gets a
                        ' shorter page that points administrators to the admin link, and it ends
                        ' the response before the generic error page below is built.
                        If ex.Message.ToLower().Contains("login failed for user") Then
                            ls_ErrorMSG = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ErrorMSG += "Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                            ls_ErrorMSG += "Your database password is incorrect. "
                            ls_SQL = "If you are administrator, please click on below link and open your existing data file."""
                            ls_SQL += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMSG, ls_SQL, Current.Session("strAdminPage")))
                            System.Web.HttpContext.Current.Response.End()
                        End If
                        ls_ErrorMSG = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ErrorMSG += "Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                        ls_ErrorMSG += "Error Message:-  " & ex.Message() & "<BR>"
                        ls_ErrorMSG += "Error Stack Trace :-  " & ex.StackTrace() & "<BR>"
                        ls_ErrorMSG += "Error Source :-  " & ex.Source() & "<BR><BR><BR>"
                        ls_SQL = ""
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMSG, ls_SQL, Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    Catch ex As Exception
                        ls_ErrorMSG = Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ErrorMSG += "Database Connection String : " & Current.Session("gs_ConnectStringWithoutPassword") & "<BR>"
                        ls_ErrorMSG += "Error Message:-  " & ex.Message() & "<BR>"
                        ls_ErrorMSG += "Error Stack Trace :-  " & ex.StackTrace() & "<BR>"
                        ls_ErrorMSG += "Error Source :-  " & ex.Source() & "<BR><BR><BR>"
                        ls_SQL = ""
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrorMSG, ls_SQL, Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    End Try
                End If
                ' The command timeout defaults to 30 when the AOCommandTimeOut key is absent or
                ' empty. Otherwise it is the integer value of that key.
                If ConfigurationManager.AppSettings("AOCommandTimeOut") Is Nothing OrElse ConfigurationManager.AppSettings("AOCommandTimeOut") = "" Then
                    Current.Session("AOCommandTimeOut") = 30
                Else
                    Current.Session("AOCommandTimeOut") = CInt(ConfigurationManager.AppSettings("AOCommandTimeOut"))
                End If

                ' The object is built from the full connection string and the command timeout, and
                ' the reference is cleared immediately afterwards.
                Dim objAONetBFL As New SQLNative(Current.Session("gs_ConnectString").ToString(), Current.Session("AOCommandTimeOut")) 'Create Instance of AOBFL Class and pass ConnectionString
                objAONetBFL = Nothing

                ls_SQL = "SELECT company_name FROM ol_client;"
                gs_Coname = gf_ExecuteQueryScalar(ls_SQL, Current.Session("cnGlobal"))
                ' An empty result clears both company-name keys, so values left over from an
                ' earlier load do not survive.
                If gs_Coname = "" Then
                    Current.Session("gs_Coname") = ""
                    Current.Session("UserCompanyName") = ""
                Else
                    Current.Session("gs_Coname") = gs_Coname
                    Current.Session("UserCompanyName") = gs_Coname

                End If

                'Initializing Session variables for timezone list and db path
                gs_InitializeGlobilization()
                gp_SetCultureSessions()

                ' The settings path is stored again before the INI reads for invoice and report
                ' paths that follow.
                gp_InitializeSettingsFilePath()
                Current.Session("ID") = Current.Session.SessionID
                Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", Current.Session("gs_SettingPath"))
                ' With no CustomInvoiceReportsPath setting, invoices and reports use the existing
                ' InvoicesPath and ReportsPath session values, or empty strings if those are
                ' missing. Otherwise both share the custom folder, which is created when absent.
                ' Any creation error is swallowed.
                If Current.Session("CustomInvoiceReportsPath") = "" Then
                    Current.Session("gs_CustomInvoicesPath") = Current.Session("InvoicesPath") & ""
                    Current.Session("gs_CustomReportsPath") = Current.Session("ReportsPath") & ""
                Else
                    Current.Session("gs_CustomInvoicesPath") = Current.Session("CustomInvoiceReportsPath") & ""
                    Current.Session("gs_CustomReportsPath") = Current.Session("CustomInvoiceReportsPath") & ""
                    If Directory.Exists(Current.Session("CustomInvoiceReportsPath")) = False Then
                        Try
                            Directory.CreateDirectory(Current.Session("CustomInvoiceReportsPath"))
                        Catch
                        End Try
                    End If
                End If

                ' When ReportExportsPathHostMode is empty, exports go to a "ReportExports\" folder
                ' under the application's physical root.
                Current.Session("gs_ReportExportsPath") = ff_GetSettings("APPSETTINGS", "ReportExportsPathHostMode", Current.Session("gs_SettingPath"))
                If Current.Session("gs_ReportExportsPath") = "" Then
                    Current.Session("gs_ReportExportsPath") = Current.Request.PhysicalApplicationPath + "ReportExports\"
                End If


                If Directory.Exists(Current.Session("gs_ReportExportsPath")) = False Then
                    Try
                        Directory.CreateDirectory(Current.Session("gs_ReportExportsPath"))
                    Catch
                    End Try
                End If

            End If


        Else

            ' Local mode: an empty NOOFAJAXRECORDS setting defaults to 29.
            Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", Current.Session("gs_SettingPath"))
            If Current.Session("NOOFAJAXRECORDS") = "" Then
                Current.Session("NOOFAJAXRECORDS") = 29
            End If

            Dim lsURL As String
            Dim lsSecondURL As String
            Dim lsURLFullPath As String
            ' The current URL is cut at its last "/", so the page name is dropped and the
            ' application's base URL remains. The admin startup page is then built from that base.
            ' It carries a return URL to Default.aspx and the physical folder of the current
            ' request, with backslashes turned into forward slashes.
            lsURL = Current.Request.Url.OriginalString.Substring(0, Current.Request.Url.OriginalString.LastIndexOf("/"))
            lsSecondURL = lsURL + "/Default.aspx"
            lsURLFullPath = "ReturnURL=" + lsSecondURL + "&ReturnPath=" + Current.Server.MapPath(".").Replace("\", "/")
            lsURL = lsURL + "/Admin/frmStartupOptions.aspx?" + lsURLFullPath
            Current.Session("strAdminPage") = lsURL

            Current.Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Current.Session("gs_SettingPath"))
            If Not Current.Session("BQAppMode") Is Nothing Then
                ' An empty BQAPPMODE, or any value containing "NEW" in any letter case, sends the
                ' user to the admin startup page. The True argument ends the current response.
                If Current.Session("BQAppMode") = "" Or CType(Current.Session("BQAppMode"), String).ToUpper.Contains("NEW") Then
                    System.Web.HttpContext.Current.Response.Redirect(lsURL, True)
                End If
            End If

            Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", Current.Session("gs_SettingPath"))
            ' ProdCode and PWD are stored encrypted in the settings file and decrypted before they
            ' go into the session. The other connection values are stored as read.
            Current.Session("ProdCode") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", Current.Session("gs_SettingPath")))
            Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", Current.Session("gs_SettingPath"))
            Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", Current.Session("gs_SettingPath"))
            Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", Current.Session("gs_SettingPath"))
            Current.Session("gs_saPWD") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", Current.Session("gs_SettingPath")))
            Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", Current.Session("gs_SettingPath"))
            ' With the SQL provider and no initial catalog there is no database to open, so the
            ' user is redirected to the admin page to configure one.
            If Current.Session("gs_InitialCatalog") = "" And Current.Session("gs_DataProvider") = "SQL" Then
                System.Web.HttpContext.Current.Response.Redirect(Current.Session("strAdminPage"), True)
                Exit Sub
            End If
            ' An existing session connection is reopened if it is closed. Only when none exists
            ' does gp_cnGlobal(True) create one.
            If Not CType(Current.Session("cnGlobal"), SqlConnection) Is Nothing Then
                If CType(Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                    CType(Current.Session("cnGlobal"), SqlConnection).Open()

                End If
            Else
                gp_cnGlobal(True)
            End If
            Try
                ' A blank secure-login flag is stored as 0. If the query throws, the error is
                ' swallowed and gs_SecuredLogin keeps whatever it held before.
                gs_Coname = gf_ExecuteQueryScalar("SELECT flag_secure_login FROM ol_client;", Current.Session("cnGlobal"))
                If gs_Coname.Trim <> "" Then
                    Current.Session("gs_SecuredLogin") = gs_Coname
                Else
                    Current.Session("gs_SecuredLogin") = 0
                End If

            Catch
            End Try

            Try


                Dim txtCName As String

                ' Any failure reading the company name leaves UserCompanyName empty instead of
                ' stopping startup.
                txtCName = gf_ExecuteQueryScalar("SELECT company_name, ol_client_id FROM ol_client", Current.Session("cnGlobal"))

                Current.Session("UserCompanyName") = txtCName
            Catch
                Current.Session("UserCompanyName") = ""
            End Try

            Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Current.Session("gs_SettingPath"))
            Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", Current.Session("gs_SettingPath"))

            'Initializing Session variables for timezone list and db path
            gs_InitializeGlobilization()
            gp_SetCultureSessions()

            gp_cnGlobal(False)
        End If

        ' Both modes end here. An empty ProductMode, or one matching "ArchiOffice" in any letter
        ' case, selects the first mode; any other value selects "EngineerOffice". The result is
        ' written to both the session and the module-level gs_ProductMode.
        Current.Session("ProductMode") = ff_GetSettings("APPSETTINGS", "ProductMode", Current.Session("gs_SettingPath"))
        If Not Current.Session("ProductMode") Is Nothing Then
            If Current.Session("ProductMode") = "" OrElse CType(Current.Session("ProductMode"), String).ToUpper = "ARCHIOFFICE" Then
                Current.Session("ProductMode") = "ArchiOffice"
                gs_ProductMode = "ArchiOffice"
            Else
                Current.Session("ProductMode") = "EngineerOffice"
                gs_ProductMode = "EngineerOffice"
            End If
        Else
            Current.Session("ProductMode") = "ArchiOffice"
            gs_ProductMode = "ArchiOffice"
        End If
        ' The update-list address is chosen from the normalized product mode, so it always matches
        ' one of the two modes set above.
        If gs_ProductMode.ToUpper = "ENGINEEROFFICE" Then
            gs_PatchUpdateURL = "http://updates.example/UserService/EO2015Updates.txt"
        Else
            gs_PatchUpdateURL = "http://updates.example/UserService/AO2015Updates.txt"
        End If


    End Sub

    ''' <summary>
    ''' The settings file is always "Setting\AO2015Setting.ini" under the physical root of the
    ''' application path. It is stored in the session so that every ff_GetSettings call in this
    ''' module reads the same file.
    ''' </summary>
    Public Sub gp_InitializeSettingsFilePath()
        Dim ls_SettingPath As String = System.Web.HttpContext.Current.Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath) & "\Setting\AO2015Setting.ini"


        Current.Session("gs_SettingPath") = ls_SettingPath
    End Sub

End Module
