Imports System.Data.SqlClient
Imports System.Net

''' <summary>
''' Login of the web app (Default.aspx ibOk_Click and gp_HandleSessionTimeout): the user and
''' password check against user_table, the evaluation-mode message of the login page and the
''' usage ping sent after a login.
''' </summary>
Public Module mdlLogin

    ''' <summary>
    ''' Checks a user and password against user_table and starts the user's session. pUser is the
    ''' logon typed on the login page (Default.aspx) or, when gp_HandleSessionTimeout logs in again
    ''' with Session("gs_UserID"), the user's user_id. Sets gs_user_id and gs_UserID (the user_id,
    ''' as the host start and the Report Center keep it), gs_UserPassword, user_logon, UserName (the user's
    ''' display name, as the Report Center sets it), UserPwd and
    ''' ID (the session mark every page checks), and records the user among the connected users
    ''' (AOUsers). pValidationInfo gets subscription messages (none
    ''' here); pErrMsg says why a login was refused.
    ''' </summary>
    Public Function gf_LoginValidateCode(ByVal pUser As String, ByVal pPassword As String, ByRef pValidationInfo As String, ByRef pErrMsg As String) As Boolean
        Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
        pValidationInfo = ""
        pErrMsg = ""
        If session("cnGlobal") Is Nothing Then gp_cnGlobal(True)
        Dim cn As SqlConnection = CType(session("cnGlobal"), SqlConnection)
        If cn.State = ConnectionState.Closed Then cn.Open()

        Dim userKey As Guid
        Dim byKey As Boolean = Guid.TryParse(pUser, userKey)
        Dim dt As New DataTable
        Using cmd As New SqlCommand("SELECT user_id, user_logon, clc_user_name FROM user_table WHERE " & If(byKey, "user_id = @user", "user_logon = @user"), cn)
            If byKey Then
                cmd.Parameters.Add("@user", SqlDbType.UniqueIdentifier).Value = userKey
            Else
                cmd.Parameters.Add("@user", SqlDbType.NVarChar, 255).Value = If(pUser, "")
            End If
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using

        If dt.Rows.Count = 0 OrElse Not gf_IsValidBQPassword(dt.Rows(0)("user_logon").ToString(), pPassword, pErrMsg, dt.Rows(0)("user_id").ToString()) Then
            pErrMsg = "Invalid User Name or Password."
            Return False
        End If

        session("gs_user_id") = dt.Rows(0)("user_id").ToString()
        session("gs_UserID") = dt.Rows(0)("user_id").ToString()
        session("gs_UserPassword") = pPassword
        session("user_logon") = dt.Rows(0)("user_logon").ToString()
        session("UserName") = dt.Rows(0)("clc_user_name").ToString()
        session("UserPwd") = pPassword
        session("UserTEPref") = Nothing
        session("ID") = session.SessionID
        ' The connected users (Dashboard, Archive/Restore, the login timestamp) read one AOUsers row
        ' a user: its login time, computer (misc1) and address (misc2). The log-out removes it.
        Using cmd As New SqlCommand("DELETE FROM AOUsers WHERE user_id = @user_id; INSERT INTO AOUsers (aouser_id, user_id, logintime, misc1, misc2) VALUES (NEWID(), @user_id, GETDATE(), @misc1, @misc2)", cn)
            cmd.Parameters.Add("@user_id", SqlDbType.UniqueIdentifier).Value = dt.Rows(0)("user_id")
            cmd.Parameters.Add("@misc1", SqlDbType.NVarChar, 255).Value = If(HttpContext.Current.Request.UserHostName, "")
            cmd.Parameters.Add("@misc2", SqlDbType.NVarChar, 255).Value = If(HttpContext.Current.Request.UserHostAddress, "")
            cmd.ExecuteNonQuery()
        End Using
        gp_SetCultureSessions()
        gs_InitializeGlobilization()
        Return True
    End Function

    ''' <summary>
    ''' True when pPassword is the password stored for the user pUserID (user_table.user_id);
    ''' pMsg says why not. pUID is the user's logon.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal pUID As String, ByVal pPassword As String, ByRef pMsg As String, ByVal pUserID As String) As Boolean
        Dim cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
        Dim userKey As Guid
        If Not Guid.TryParse(pUserID, userKey) Then
            pMsg = "Invalid User Name or Password."
            Return False
        End If
        Using cmd As New SqlCommand("SELECT ISNULL(user_password, '') FROM user_table WHERE user_id = @user_id", cn)
            cmd.Parameters.Add("@user_id", SqlDbType.UniqueIdentifier).Value = userKey
            Dim stored As Object = cmd.ExecuteScalar()
            If stored IsNot Nothing AndAlso Not IsDBNull(stored) AndAlso CStr(stored) = If(pPassword, "") Then Return True
        End Using
        pMsg = "Invalid User Name or Password."
        Return False
    End Function

    ''' <summary>
    ''' True when the program runs without a valid licence (the time lock reports a trial, an
    ''' expired trial or an expired extension), with the message the login page shows.
    ''' </summary>
    Public Function gf_IsInEvalMode(ByRef pEvalMsg As String, ByRef pStatus As String) As Boolean
        Dim companyName As String = CStr(HttpContext.Current.Session("UserCompanyName") & "")
        Dim prodCode As String = If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", "EO2015", "AO2015")
        Dim prodName As String = If(gs_ProductMode.ToUpper = "ENGINEEROFFICE", "EngineerOffice2015", "ArchiOffice2015")
        Select Case TimeLockRegLic.gf_CheckTimeLock(companyName, prodCode, prodName, "2015V160")
            Case 0
                pStatus = "Normal"
                pEvalMsg = ""
                Return False
            Case 999
                pStatus = "TrialExpired"
                pEvalMsg = "Your trial license has expired. Please enter your license key or contact us to purchase."
            Case 1000
                pStatus = "ExtensionExpired"
                pEvalMsg = "Your trial extension has expired. Please enter your license key or contact us to purchase."
            Case Else
                pStatus = "Evaluation"
                pEvalMsg = "This copy is running in evaluation mode."
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Reports a login (company, version and licensed users) to the usage address in appSettings
    ''' "PingURL"; nothing is sent when no address is set.
    ''' </summary>
    Public Sub POSTArchiOfficePingToBRINOMEX()
        Dim url As String = ConfigurationManager.AppSettings("PingURL")
        If String.IsNullOrEmpty(url) Then Exit Sub
        Using client As New WebClient()
            Dim values As New Specialized.NameValueCollection()
            values("company") = CStr(HttpContext.Current.Session("UserCompanyName") & "")
            values("version") = CStr(HttpContext.Current.Session("ls_Version") & "")
            values("users") = CStr(TimeLockRegLic.gvi_NumOfPaidUsers)
            client.UploadValues(url, "POST", values)
        End Using
    End Sub

End Module
