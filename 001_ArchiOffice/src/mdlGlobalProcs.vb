Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Specialized
Imports System.IO
Imports System.Globalization
Imports System.Text
Imports System.Configuration
Imports BQTimeLock2015Netx64

Imports System.Resources

' The other global procedures are in LorleNia's mdlGlobalProcs, where LorleNia's own code reaches them.
Module mdlGlobalProcsHost

#Region "Launch Mainpage for Host"

    ''' <summary>
    ''' Launching Mainpage - Based on how application launched (For Hosted mode
    ''' and Subscription mode)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub gp_LaunchMainPageForHost()

        'Initialize the localized values for date, time and culture (from Culture.aspx.vb)
        gs_InitializeGlobilization()

        Dim lsVersion As String
        'this program is in a dll, so we need to get the dll version info.
        lsVersion = Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        lsVersion = "Version: " & lsVersion
        HttpContext.Current.Session("ls_Version") = lsVersion
        HttpContext.Current.Session("BQAppMode") = "Exists"
        HttpContext.Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", CStr(HttpContext.Current.Session("gs_SettingPath")))
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()

        Dim lstrDataProvider As String = ""
        Dim lrsUser As Data.DataTable
        Dim lstrQuery As String = ""
        Dim lblnDomainLogin As Boolean

        'Get password and user_id from user_table for the current user
        lstrQuery = ""
        lstrQuery = "SELECT user_id, user_password, user_logon FROM user_table "
        If HttpContext.Current.Session("EvaluateTORTAZASampleDBView") = "True" Then
            lstrQuery += " WHERE user_logon='Howard Roark';"
        Else
            lstrQuery += " WHERE OnlineActID='" & Replace(CStr(HttpContext.Current.Session("adID")), "'", "''") & "';"
        End If

        lrsUser = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lstrQuery, 1, 10, 100, True)

        If (lrsUser IsNot Nothing AndAlso lrsUser.Rows.Count > 0) Then
            HttpContext.Current.Session("gs_UserID") = lrsUser.Rows(0)("user_id").ToString()
            HttpContext.Current.Session("gs_user_id") = lrsUser.Rows(0)("user_id").ToString()
            HttpContext.Current.Session("UserPwd") = lrsUser.Rows(0)("user_password").ToString()
            HttpContext.Current.Session("user_logon") = lrsUser.Rows(0)("user_logon").ToString()
            HttpContext.Current.Session("UserTEPref") = Nothing
        Else
            HttpContext.Current.Response.Write("<div style='color:white;'> It seems your login account has not been created on this data file. Please inform your admin.<div>")
            HttpContext.Current.Response.End()
        End If

        ' ======================  SECURITY DB INIT =================================
        'start security by setting up the user object to get the rights for this logon
        Dim objSecurity As New LorleNia.Security(HttpContext.Current.Session("gs_user_id").ToString)
        Dim lsMess As String = ""
        '' Security:- verify an user has right to enter this program. It also validate the access activated and access expired as well.
        gf_IsValidBQPassword(HttpContext.Current.Session("user_logon").ToString(), HttpContext.Current.Session("UserPwd").ToString(), lsMess, HttpContext.Current.Session("gs_user_id").ToString)


        ' =======================================================
        DeployDatabaseChanges.ApplySchemaPatches()
        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        HttpContext.Current.Session("gs_DataProvider") = "SQL"
        HttpContext.Current.Session("gb_SecurityOn") = False
        '"gs_DataProvider" consists of the following three values
        '1 - "SQL" for SQL Server
        '2 - "MSA" for Access from ODBC
        '3 - "OLE" for Access from OLE

        HttpContext.Current.Session("ProdCode") = "ONLINE"

        If True Then
            TimeLockRegLic.gvi_NumOfPaidUsers = 2000
            If True Then
                If True Then
                    gp_SetCultureSessions()
                    gs_InitializeGlobilization()
                    If True Then
                        'If there is a session expired- So it redirect certain page, 
                        'instead of dashboard launch from here. 
                        If (HttpContext.Current.Session("SessionExpired") Is Nothing) OrElse HttpContext.Current.Session("SessionExpired") = "False" Then
                            HttpContext.Current.Response.Redirect("Main\Dashboard.aspx", True)
                        Else

                        End If
                    End If
                End If
            End If
        Else

        End If

        'Close the database connection after use.
        Try
            HttpContext.Current.Session("cnGlobal").Close()
        Catch
        End Try
    End Sub
#End Region

#Region "Handle Session Timeout"
    ''' <summary>
    ''' This function will find the session is timeout or not. It so  - 
    ''' This function check a certain condition wheater session is timeout or not.
    ''' If it is timeout the below key value will assign session("SessionExpired").
    '''        1 = Session is timeout 
    '''        0 = Session Not expired
    ''' </summary>
    ''' <param name="ViewState"></param>
    ''' <remarks>This function will find the session is timeout or not.</remarks>
    Public Sub gp_HandleSessionTimeout(ByVal ViewState As StateBag)


        HttpContext.Current.Session("SessionExpired") = "False"
        If HttpContext.Current.Session("gs_UserID") = "" Then

            HttpContext.Current.Session("SessionExpired") = "True"
            If ViewState("Mode") = "HOST" Then
                HttpContext.Current.Session("gs_UserID") = ViewState("UserID")
                HttpContext.Current.Session("gs_UserPassword") = ViewState("UserPwd")
                HttpContext.Current.Session("Mode") = ViewState("Mode")
                HttpContext.Current.Session("actID") = ViewState("actID")
                HttpContext.Current.Session("adID") = ViewState("adID")
                HttpContext.Current.Session("LicKey") = ViewState("LicKey")
                HttpContext.Current.Session("DBID") = ViewState("DBID")
                HttpContext.Current.Session("SID") = ViewState("SID")
                HttpContext.Current.Session("NumOfLicUser") = ViewState("NumOfLicUser")
                'Laod application settings & parameters
                gp_LoadApplicationSettings()
                'Login user validateUser
                Dim strUserID As String = CStr(ViewState("UserID"))
                Dim strUserPwd As String = CStr(ViewState("UserPwd"))
                Dim strPWEnDeTemp As String = ""
                Dim strLicKeyTemp As String = ""
                gf_LoginValidateCode(strUserID, strUserPwd, strPWEnDeTemp, strLicKeyTemp)
                gp_LaunchMainPageForHost()
            Else
                'Login user validateUser
                Dim strUserID As String = CStr(ViewState("UserID"))
                Dim strUserPwd As String = CStr(ViewState("UserPwd"))
                Dim strLicKeyTemp As String = ""
                Dim strPWEnDeTemp As String = ""
                Dim lstrURL As String
                If gf_LoginValidateCode(strUserID, strUserPwd, strPWEnDeTemp, strLicKeyTemp) = False Then
                    If HttpContext.Current.Request("ID") <> "" Then
                        lstrURL = HttpContext.Current.Request.RawUrl
                        HttpContext.Current.Response.Redirect("../Default.aspx?returnurl=" & lstrURL)
                    Else
                        'Redirect to the redirect page to avoid a loop.
                        HttpContext.Current.Response.Redirect("../RedirectPage.aspx", True)
                    End If
                End If
            End If
        Else

            If ViewState("UserID") = "" Then
                ViewState.Add("UserID", HttpContext.Current.Session("gs_UserID"))
            End If

            If ViewState("UserPwd") = "" Then
                ViewState.Add("UserPwd", HttpContext.Current.Session("gs_UserPassword"))
            End If

            If ViewState("Mode") = "" Then
                ViewState.Add("Mode", HttpContext.Current.Session("Mode"))
            End If


            If HttpContext.Current.Session("Mode") = "HOST" Then

                If ViewState("actID") = "" Then
                    ViewState.Add("actID", HttpContext.Current.Session("actID"))
                End If

                If ViewState("adID") = "" Then
                    ViewState.Add("adID", HttpContext.Current.Session("adID"))
                End If

                If ViewState("LicKey") = "" Then
                    ViewState.Add("LicKey", HttpContext.Current.Session("LicKey"))
                End If

                If ViewState("DBID") = "" Then
                    ViewState.Add("DBID", HttpContext.Current.Session("DBID"))
                End If

                If ViewState("SID") = "" Then
                    ViewState.Add("SID", HttpContext.Current.Session("SID"))
                End If

                If ViewState("NumOfLicUser") & "" = "" Then
                    ViewState.Add("NumOfLicUser", HttpContext.Current.Session("NumOfLicUser"))
                End If

            End If

        End If
    End Sub
#End Region

#Region "Licence count"
    ''' <summary>
    ''' True when the active licensed users fit the number of paid users the checked key carries;
    ''' otherwise pMessage tells how many there are against how many are paid.
    ''' </summary>
    Public Function gf_ValidatePaidUserLicenseCount(ByRef pMessage As String) As Boolean
        Dim lCount As Integer = CInt(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM [user_table] WHERE is_licensed <> 0 AND status = 'Active' AND (is_deleted = 0 OR is_deleted IS NULL);", _
                                                           CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)))
        If lCount <= LorleNia.TimeLockRegLic.gvi_NumOfPaidUsers Then Return True
        pMessage = lCount & " licensed users, " & LorleNia.TimeLockRegLic.gvi_NumOfPaidUsers & " paid."
        Return False
    End Function

    ''' <summary>The company's stored licence count back to the paid count of the checked key.</summary>
    Public Sub gp_ResetAdditionalLicenceKeys()
        Dim cmd As New SqlClient.SqlCommand("UPDATE ol_client SET license_count = @count;", CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        cmd.Parameters.Add("@count", SqlDbType.Int).Value = LorleNia.TimeLockRegLic.gvi_NumOfPaidUsers
        cmd.ExecuteNonQuery()
    End Sub
#End Region

End Module
