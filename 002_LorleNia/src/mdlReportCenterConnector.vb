#Region "Imports"

Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.Configuration

#End Region

''' <summary>
''' Sets up a report session from an incoming web request. It reads hosting settings from the
''' application configuration, then decrypts the ReportCenterConfigInfo query value into name/value
''' pairs that supply the database connection, user and licence details. Those values are copied
''' into session state and into shared fields such as TimeLockRegLic and gs_ProductMode, and the
''' connection string is split into server, catalog and credential entries. A connection built from
''' that string confirms the user exists and reads the company name, and then the LoadApp query
''' value picks the page to redirect to. If a required input is missing or empty, it writes a
''' message and ends the response.
''' </summary>
Module mdlReportCenterConnector

    Public Sub gp_ConnectToReportCenter()

        Dim ls_FullEncryptedString As String   ' full query string encrypted
        Dim ls_DBCon As String                 ' string returned from Query string with encrypted DB Con symbols
        Dim ls_UserID As String                ' string returned from query string with encrypted User ID  symbols
        Dim ls_FullSettingsPath As String

        Dim dt_User As DataTable
        Dim cnSource As SqlConnection
        Dim UserCredentials As Security

        'get string - read query string value 

        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        Dim Request As HttpRequest = HttpContext.Current.Request
        Dim Response As HttpResponse = HttpContext.Current.Response

        ' A missing HostMode key and a False value give the same defaults, and only host mode sets
        ' UPLOADPATH. CBool throws if the key holds text that is not a boolean.
        If ConfigurationManager.[AppSettings]("HostMode") IsNot Nothing Then


            If CBool(ConfigurationManager.[AppSettings]("HostMode")) Then
                HttpContext.Current.Session("Mode") = "HOST"
                HttpContext.Current.Session("HelpFileLink") = "ArchiOfficeHelp/archiofficeonline.htm"
                HttpContext.Current.Session("gs_MyProductName") = WebConfigurationManager.AppSettings("MyProductName").ToString()
                HttpContext.Current.Session("UPLOADPATH") = ConfigurationManager.[AppSettings]("UploadPath")
            Else
                HttpContext.Current.Session("Mode") = ""
                HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
                HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
            End If
        Else
            HttpContext.Current.Session("Mode") = ""
            HttpContext.Current.Session("HelpFileLink") = "ArchiOffice2015Help/index.htm"
            HttpContext.Current.Session("gs_MyProductName") = "ArchiOffice"
        End If


        If HttpContext.Current.Session("ReportsPath") Is Nothing Then
            ' This runs before gs_SettingPath is assigned further down, so it uses whatever path
            ' an earlier call left in the session. Appending "" turns a missing path into an empty
            ' string.
            HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath") & "")
        End If

        ' Session values are Objects, so a Nothing setting also compares equal to "" here and
        ' falls back to the Reports folder under the application root.
        If HttpContext.Current.Session("ReportsPath") = "" Then


            Dim appPath As String = HttpRuntime.AppDomainAppPath
            HttpContext.Current.Session("ReportsPath") = appPath & "Reports"

        End If

        ' Every session value below depends on this branch. Without ReportCenterConfigInfo, the
        ' request stops at the Else branch before any database work.
        If (Request.QueryString.Count > 0) AndAlso (Request.QueryString("ReportCenterConfigInfo") IsNot Nothing) Then

            'read in string from query strings
            'read each query string and set the appropriate session variable
            ls_FullEncryptedString = Request.QueryString("ReportCenterConfigInfo")

            If ls_FullEncryptedString Is Nothing Then
                Response.Write("Report Center Application needs calling application - ReportCenterParams value is missing")
                Response.[End]()

            End If
            ' The whole parameter is encrypted as one value, and decrypting it must yield a
            ' query-string-shaped text such as "DBConString=...&UserID=...".
            ls_FullEncryptedString = DoDecryptSafeMode(ls_FullEncryptedString)
            If ls_FullEncryptedString = "" Then
                Response.Write("Report Center Application needs calling application - ReportCenterParams decrypt value return empty string")
                Response.[End]()

            End If
            Dim nvc As System.Collections.Specialized.NameValueCollection = Nothing


            Try
                nvc = HttpUtility.ParseQueryString(ls_FullEncryptedString)

            Catch ex As Exception
                Response.Write("Report Center Application  - ReportCenterParams Parse Query Collection returned an exception")
                gp_ExceptionHandler(ex)
                Response.[End]()

            End Try

            ls_DBCon = ""
            ' GetValues returns Nothing for an absent key, which gives "". If a key is repeated,
            ' only the first value counts: "UserID=5&UserID=7" yields "5". The optional keys read
            ' below use the same pattern.
            ls_DBCon = If(nvc.GetValues("DBConString") IsNot Nothing, nvc.GetValues("DBConString")(0), "")

            If ls_DBCon = "" Then
                Response.Write("Report Center Application  - ReportCenterParams QueryString DBConString value is empty")
                Response.[End]()
            Else
                ' The connection string is encrypted again inside the outer payload, so it is
                ' decrypted on its own and then URL-decoded to restore characters such as ';' and
                ' '='.
                ls_DBCon = HttpUtility.UrlDecode(DoDecryptSafeMode(ls_DBCon))
            End If

            ls_UserID = ""

            ls_UserID = If(nvc.GetValues("UserID") IsNot Nothing, nvc.GetValues("UserID")(0), "")

            If ls_UserID = "" Then
                Response.Write("Report Center Application  - ReportCenterParams QueryString ls_UserID value is empty")
                Response.[End]()

            End If

            ' The same ID is also stored as gs_User_ID below, and the user lookup and Security
            ' object read that second key.
            HttpContext.Current.Session("gs_UserID") = ls_UserID

            '*************************************************
            '* Read Product Flavor Full Name
            '****************************************************
            Dim QSPFFullName As String = ""

            QSPFFullName = If(nvc.GetValues("PFFullName") IsNot Nothing, nvc.GetValues("PFFullName")(0), "")

            HttpContext.Current.Session("ProdFlavorFullName") = QSPFFullName
            ' This full name can be overwritten by the LicKey switch below, which always assigns
            ' gs_ProdFlavorFullName.
            TimeLockRegLic.gs_ProdFlavorFullName = QSPFFullName


            '*************************************************
            '* Read Dashboard Eval Message
            '****************************************************

            Dim QSDBEMsg As String = ""
            QSDBEMsg = If(nvc.GetValues("DBEMsg") IsNot Nothing, nvc.GetValues("DBEMsg")(0), "")

            HttpContext.Current.Session("DashBoardEvalMessage") = QSDBEMsg

            '*****************************************************************
            'Read Product Mode to initialize
            '*****************************************************************
            Dim ls_ProductMode As String

            ls_ProductMode = If(nvc.GetValues("PMode") IsNot Nothing, nvc.GetValues("PMode")(0), "")

            HttpContext.Current.Session("ProductMode") = ls_ProductMode
            gs_ProductMode = ls_ProductMode

            HttpContext.Current.Session("gs_User_ID") = ls_UserID

            ' Parsing splits the connection string into its parts, so "Data Source=srv;Initial
            ' Catalog=db" stores "srv" as gs_ServerName and SID, and "db" as gs_InitialCatalog and
            ' DBID. A malformed string throws here.
            Dim sbldr As New SqlConnectionStringBuilder(ls_DBCon)
            HttpContext.Current.Session("gs_ServerName") = sbldr.DataSource
            HttpContext.Current.Session("gs_InitialCatalog") = sbldr.InitialCatalog
            HttpContext.Current.Session("gs_saUID") = sbldr.UserID
            HttpContext.Current.Session("gs_saPWD") = sbldr.Password
            HttpContext.Current.Session("UseWinAuth") = sbldr.IntegratedSecurity
            HttpContext.Current.Session("DBID") = sbldr.InitialCatalog
            HttpContext.Current.Session("SID") = sbldr.DataSource

            HttpContext.Current.Session("actID") = If(nvc.GetValues("actID") IsNot Nothing, nvc.GetValues("actID")(0), "")
            HttpContext.Current.Session("adID") = If(nvc.GetValues("adID") IsNot Nothing, nvc.GetValues("adID")(0), "")
            HttpContext.Current.Session("LicKey") = If(nvc.GetValues("LicKey") IsNot Nothing, nvc.GetValues("LicKey")(0), "")


            ' Only "BQOP" selects the professional flavor. Every other key, including an empty or
            ' missing one, gets the enterprise settings.
            Select Case HttpContext.Current.Session("LicKey")
                Case "BQOP"
                    TimeLockRegLic.gs_ProdFlavor = "PRO"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Professional"
                Case "BQOE", "BQOEPlus"
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Enterprise"

                Case Else
                    TimeLockRegLic.gs_ProdFlavor = "ENT"
                    TimeLockRegLic.gs_ProdFlavorFullName = "Enterprise"
            End Select

            HttpContext.Current.Session("NumOfLicUser") = If(nvc.GetValues("NumOfLicUser") IsNot Nothing, nvc.GetValues("NumOfLicUser")(0), "")

            ' An absent count defaults to 2000. Otherwise CShort converts it, so "25" gives 25,
            ' while text or values above 32767 throw.
            If HttpContext.Current.Session("NumOfLicUser") = "" Then
                TimeLockRegLic.gvi_NumOfPaidUsers = 2000
            Else
                TimeLockRegLic.gvi_NumOfPaidUsers = CShort(HttpContext.Current.Session("NumOfLicUser"))

            End If

            ' This replaces the raw query text with the converted number, so later readers of
            ' NumOfLicUser see 2000 rather than "" when the count was absent.
            HttpContext.Current.Session("NumOfLicUser") = TimeLockRegLic.gvi_NumOfPaidUsers

            ' Unlike the other optional keys, this one defaults to the string "False" rather than
            ' "".
            HttpContext.Current.Session("EvaluateTORTAZASampleDBView") = If(nvc.GetValues("EvaluateTORTAZASampleDBView") IsNot Nothing, nvc.GetValues("EvaluateTORTAZASampleDBView")(0), "False")

            HttpContext.Current.Session("gs_ConnectString") = sbldr.ConnectionString

            ' MapPath(".") resolves against the directory of the current request, so the settings
            ' file is expected in a Setting folder beside the calling page.
            ls_FullSettingsPath = HttpContext.Current.Server.MapPath(".") & "\Setting\AO2015Setting.ini"

            HttpContext.Current.Session("gs_SettingPath") = ls_FullSettingsPath

        Else
            Response.Write("Report Center Application needs calling parameter")
            Response.[End]()

        End If


        '// *** add connection object into global session
        cnSource = New SqlConnection()
        ' The connection object is stored in session under cnGlobal, and the user lookup and
        ' company query below are passed this same object.
        cnSource.ConnectionString = CStr(HttpContext.Current.Session("gs_ConnectString"))
        HttpContext.Current.Session("cnGlobal") = cnSource

        'Load All System Settings
        Dim UseCS As New SQLNative(HttpContext.Current.Session("gs_ConnectString").ToString(), CInt(HttpContext.Current.Session("AOCommandTimeOut")))
        UseCS = Nothing


        dt_User = New DataTable()

        ' Single quotes in the ID are doubled before being embedded, so O'Neil is sent as O''Neil.
        ' Only the first matching row is used.
        dt_User = gf_GetDataTable2(cnSource, "SELECT user_logon, clc_user_name FROM user_table WHERE user_id = '" & Replace(CStr(HttpContext.Current.Session("gs_User_ID")), "'", "''") & "'")

        If dt_User IsNot Nothing AndAlso dt_User.Rows.Count > 0 Then
            HttpContext.Current.Session("UserName") = dt_User.Rows(0)("clc_user_name").ToString()
            HttpContext.Current.Session("user_logon") = dt_User.Rows(0)("user_logon").ToString()
        Else
            ' unable to get user
            Response.Write("User not recognized.")
            ' An unknown or empty user ends the request here, so no redirect below runs.
            Response.[End]()

        End If
        '///////////////////////////////////////////////////////////////////////////////////////////
        '// OL Client Information
        ' In this release hard code to 1  until determine what info needs to be passed 
        '//********************************************************************************************
        HttpContext.Current.Session("UserCompanyName") = gf_ExecuteQueryScalar("SELECT company_name FROM ol_client", cnSource)
        HttpContext.Current.Session("gs_ol_client") = "1"

        'reset 
        AOCulture.gf_Reset()

        ' The version comes from the file version of the running assembly, not from any query
        ' value.
        HttpContext.Current.Session("ls_Version") = Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion()


        UserCredentials = New Security(CStr(HttpContext.Current.Session("gs_User_ID")))

        ' LoadApp is compared in upper case, so "reportcenter" also matches. Each branch passes
        ' True, which ends the current response after the redirect.
        If Not String.IsNullOrWhiteSpace(Request.QueryString("LoadApp")) AndAlso Request.QueryString("LoadApp").ToUpper() = "REPORTCENTER" Then
            Response.Redirect("ReportCenter/Reports.aspx", True)
        ElseIf Not String.IsNullOrWhiteSpace(Request.QueryString("LoadApp")) AndAlso Request.QueryString("LoadApp").ToUpper() = "CONTEXTREPORT" Then

            Dim ls_Info As String = Request.QueryString("ReportCenterReportInfo")
            ' ReportCenterReportInfo is forwarded URL-encoded so that its own '&' and '='
            ' characters survive as one parameter.
            Response.Redirect("ContextReportLanding.aspx?LoadApp=CONTEXTREPORT&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_Info), True)

        ElseIf Not String.IsNullOrWhiteSpace(Request.QueryString("LoadApp")) AndAlso Request.QueryString("LoadApp").ToUpper() = "INVOICE" Then

            Dim ls_Info As String = Request.QueryString("ReportCenterReportInfo")
            Response.Redirect("ContextReportLanding.aspx?LoadApp=INVOICE&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_Info), True)


        ElseIf Not String.IsNullOrWhiteSpace(Request.QueryString("LoadApp")) AndAlso Request.QueryString("LoadApp").ToUpper() = "CUSTOMINVOICE" Then

            Dim ls_Info As String = Request.QueryString("ReportCenterReportInfo")
            Response.Redirect("Preference/ReportsCustomInvoices.aspx?LoadApp=CUSTOMINVOICE&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_Info), True)

        ElseIf Not String.IsNullOrWhiteSpace(Request.QueryString("LoadApp")) AndAlso Request.QueryString("LoadApp").ToUpper() = "CUSTOMREPORT" Then

            Dim ls_Info As String = Request.QueryString("ReportCenterReportInfo")
            Response.Redirect("Preference/ReportsCustomReports.aspx?LoadApp=CUSTOMREPORT&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_Info), True)

        Else
            ' Any other LoadApp value, including a missing one, goes to the bulk invoice landing.
            Dim ls_Info As String = Request.QueryString("ReportCenterReportInfo")
            Response.Redirect("ContextReportLanding.aspx?LoadApp=BULKINVOICE&ReportCenterReportInfo=" & System.Web.HttpUtility.UrlEncode(ls_Info), True)
        End If

    End Sub

End Module
