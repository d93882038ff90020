Imports System.IO
Imports System.Data.SqlClient
Imports EvvaNex.GlobalProc
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports System.Web.Hosting

Partial Public Class AOOService
    Implements IAOOService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Signs a user in and builds the token that every other operation takes. With no pBaseUrl, the
    ''' credentials go to the hosted AOEOOHostWebServices service, which returns the server, data
    ''' file and database login. With a pBaseUrl, the database comes from a settings file and the
    ''' user is checked inside that database. On success StatusMessage is "Successful", EmployeeID
    ''' is set and TokenString holds seven URL-encoded parts, each ending in an encoded "|]". When
    ''' the hosted login reports several data files, TokenString holds a JSON list of them instead.
    ''' Failures come back as messages, not exceptions, except for null arguments.
    ''' </summary>
    Public Function ValidateUser(ByVal pUserID As String, ByVal pPassword As String, Optional ByVal pBaseUrl As String = "", Optional ByVal pDataFileID As String = "") As ValidateUser Implements IAOOService.ValidateUser
        ' The result is filled step by step and returned from several points. StatusMessage and
        ' TokenString are the fields callers test, and no failure path leaves a token in
        ' TokenString.
        Dim resValidateUser As New ValidateUser
        Dim resScreenMessage As String = "Login Failed"

        ' The null check sits outside the Try, so the ArgumentNullException reaches the caller
        ' instead of being turned into a StatusMessage by the catch at the end.
        If pUserID Is Nothing OrElse pPassword Is Nothing Then
            Throw New System.ArgumentNullException()
        End If

        Try
            ' An empty pBaseUrl selects the hosted login. Any other value, whatever its content,
            ' selects the settings-file login below, and the value itself is not read again.
            If pBaseUrl = "" Then
                Dim ws As New AOEOOHostWebServices.AOEOOHostWebServices
                ' The hosted service is called with the process's default network credentials.
                ws.Credentials = System.Net.CredentialCache.DefaultCredentials
                Dim objCon As AOEOOHostWebServices.AOEOConnection = Nothing
                ' Both branches start with the same DBConnect call. When the caller names a data
                ' file, that first answer may be replaced: if it reports several data files and
                ' its Message lists the requested ID, GetConnection supplies the connection for
                ' that file. An ID not found in the list leaves the first answer in place, and its
                ' Message still carries the list.
                If pDataFileID <> String.Empty Then
                    objCon = ws.DBConnect(pUserID, pPassword, False)
                    ' The ID is looked for as text between '>' and '<', an XML element value
                    ' inside Message. For a pDataFileID of "7", the test searches Message for
                    ' ">7<".
                    If objCon.HasMultipleDB AndAlso objCon.Message.Contains(">" & pDataFileID & "<") Then objCon = ws.GetConnection(pDataFileID)
                Else
                    objCon = ws.DBConnect(pUserID, pPassword, False)
                End If

                ' An empty Message is the success signal. Any text means either a list of data
                ' files, when HasMultipleDB is set, or an error passed on to the caller unchanged.
                If objCon.Message.Equals(String.Empty) Then
                    resValidateUser.UserID = pUserID
                    ' The first four token parts are the connection's server, data file, user and
                    ' password, each URL-encoded and followed by the URL-encoded "|]" separator.
                    ' They are not encrypted here. ValidateToken runs DecryptData on each part, so
                    ' the hosted service's values must already be in the form DecryptData accepts,
                    ' as the settings-file branch makes them explicitly with EncryptData.
                    resValidateUser.TokenString = System.Web.HttpUtility.UrlEncode(objCon.Server, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DbFile, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DBUserID, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DBPassword, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
                    ' The same four-part string goes through ValidateToken with URL-decoding on,
                    ' which turns it back into the plain connection string opened below.
                    Dim sConnect As String = ValidateToken(System.Web.HttpUtility.UrlEncode(objCon.Server, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DbFile, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DBUserID, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(objCon.DBPassword, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8))
                    Dim cnGlobal As New SqlConnection(sConnect)
                    Try
                        cnGlobal.Open()
                    Catch Ex As Exception
                        ' On failure the password is masked. Remove keeps everything up to and
                        ' including ";Password=" (its index plus its 10 characters), drops the
                        ' rest, and asterisks are appended. For "...;User ID=u;Password=p;" the
                        ' message ends "Password=*****;". The token is cleared, so a failed open
                        ' never returns a usable token.
                        resValidateUser.StatusMessage = "The application encountered problem when trying to open your database. ConnectionString is:  " & vbNewLine & sConnect.Remove(sConnect.IndexOf(";Password=") + 10) & "*****;"
                        resValidateUser.TokenString = String.Empty
                        Return resValidateUser
                    End Try

                    Dim sEmpId As String = String.Empty
                    Dim sSecurity As String
                    Dim sExpenseSlipsSecurity As String
                    ' The hosted login identifies the user by e-mail, so GetEmpID maps it to the
                    ' data file's user_id through the online account ID. An unmatched user gives
                    ' an empty employee ID, not an error.
                    sEmpId = GetEmpID(pUserID, objCon.CompanyName, objCon.AccountID, cnGlobal)
                    resValidateUser.EmployeeID = System.Web.HttpUtility.UrlEncode(sEmpId)
                    ' The flag is fixed at True, so both security strings always come from the
                    ' database for this employee. The token's fifth part is therefore always "1",
                    ' from Convert.ToInt32(True).
                    Dim isSecurityOn As Boolean = True
                    If isSecurityOn Then
                        sSecurity = EvvaNex.GlobalProc.getTimeSlipsSecurity(sEmpId, cnGlobal)
                        sExpenseSlipsSecurity = EvvaNex.GlobalProc.getExpenseSlipsSecurity(sEmpId, cnGlobal)
                    Else
                        sSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.TimeSlips)
                    End If
                    ' Parts five to seven are appended: the security flag as 0 or 1, the time
                    ' slips security and the expense slips security, each followed by an encoded
                    ' "|]". Before encoding, the full shape is
                    ' server|]file|]user|]password|]1|]timeSecurity|]expenseSecurity|].
                    ' ValidateToken reads only the first four parts.
                    resValidateUser.TokenString = resValidateUser.TokenString & System.Convert.ToInt32(isSecurityOn) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(sSecurity, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(sExpenseSlipsSecurity, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
                    resValidateUser.StatusMessage = "Successful"

                    ' The connection lives only for the login checks. The token carries connection
                    ' details, not an open connection.
                    cnGlobal.Close()
                ElseIf Not objCon.Message.Equals(String.Empty) And objCon.HasMultipleDB Then
                    resValidateUser.StatusMessage = "Multiple Datafiles"
                    Dim sr As StringReader = New StringReader(objCon.Message)
                    Dim dsListDBs As DataSet = New DataSet
                    ' ReadXml infers the DataSet schema from the XML text, and the list is read
                    ' from a table named WS. If that table is absent, Tables("WS") is Nothing,
                    ' GetJSONString throws on it, and the final catch handles the exception.
                    dsListDBs.ReadXml(sr)
                    Dim json As String = GetJSONString(dsListDBs.Tables("WS"))
                    ' TokenString carries the JSON list here instead of a token. A caller must
                    ' check StatusMessage for "Multiple Datafiles" before using TokenString as a
                    ' token.
                    resValidateUser.TokenString = json
                Else
                    ' Any other non-empty Message is the hosted service's own error text, returned
                    ' with no token.
                    resValidateUser.StatusMessage = objCon.Message
                End If
            Else
                ' The ini path is built from the application's physical path by going up through
                ' its parent folders to a Setting directory, so the file sits outside the web
                ' application's own folder.
                Dim iniFilePath As String = Directory.GetParent(HostingEnvironment.ApplicationPhysicalPath).Parent.FullName & "\Setting\AO2015Setting.ini"
                Dim sProductionMode As String = String.Empty
                sProductionMode = ff_GetSettings("APPSETTINGS", "BQAPPMODE", iniFilePath)
                ' BQAPPMODE gates the settings-file login. An empty value, or one containing "NEW"
                ' in any letter case, is reported as the ini file holding no data file
                ' information.
                If sProductionMode = "" Or sProductionMode.ToUpper().Contains("NEW") Then
                    resValidateUser.StatusMessage = "Error: There is no information about the datafile in ini file. File Path: " & iniFilePath
                Else
                    Dim sDataProvider As String = String.Empty
                    sDataProvider = ff_GetSettings("APPSETTINGS", "DataProvider", iniFilePath)
                    ' Only a DataProvider of exactly "SQL" is accepted, since Equals is
                    ' case-sensitive. Any other value returns the SQL-only error.
                    If sDataProvider.Equals("SQL") Then
                        Dim serverName As String = ff_GetSettings("APPSETTINGS", "ServerName", iniFilePath)
                        Dim sInitialCatalog As String = ff_GetSettings("APPSETTINGS", "InitialCatalog", iniFilePath)
                        Dim userID As String = ff_GetSettings("APPSETTINGS", "UID", iniFilePath)
                        ' PWD and ProdCode are decrypted with BQDecrypt before use, while server
                        ' name, catalog and UID are used as read.
                        Dim password As String = BQDecrypt(ff_GetSettings("APPSETTINGS", "PWD", iniFilePath))
                        Dim bUseWinAuth As String = ff_GetSettings("APPSETTINGS", "UseWinAuth", iniFilePath)
                        Dim pc As String = BQDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", iniFilePath))
                        Dim sConnection As String = String.Empty
                        ' Unlike the hosted branch, each connection value is encrypted here with
                        ' EncryptData, so that ValidateToken's DecryptData on later calls restores
                        ' the plain value. The parts are URL-encoded and separated by encoded
                        ' "|]", exactly as in the hosted token.
                        resValidateUser.TokenString = System.Web.HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(serverName), System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(sInitialCatalog), System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(userID), System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(EvvaNex.Encryption.EncryptData(password), System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
                        ' The connection for the login checks is built from the plain values,
                        ' using SQL Server authentication with UID and PWD.
                        sConnection = "Data Source=" & serverName & ";Initial Catalog=" & sInitialCatalog & ";User ID=" & userID & ";Password=" & password & ";"
                        Dim cnGlobal As New SqlConnection(sConnection)

                        Try
                            cnGlobal.Open()
                        Catch Ex As Exception
                            ' The password is masked by replacing the exact "Password=<value>;"
                            ' text, and the rest of the connection string is shown. The token
                            ' built above is cleared before returning.
                            resValidateUser.StatusMessage = "The application encountered problem when trying to open your database. " & sConnection.Replace("Password=" & password & ";", "Password=*****;")
                            resValidateUser.TokenString = String.Empty
                            Return resValidateUser
                        End Try

                        Dim sScreenMessage As String = String.Empty
                        Dim sTimeSlipsSecurity As String
                        Dim sExpenseSlipsSecurity As String
                        ' The checks run in order: IsWebUser with the decrypted product code
                        ' first, then IsValidBQPassword for the supplied password. Each fills
                        ' sScreenMessage by reference, and on failure that text becomes
                        ' StatusMessage with an empty token.
                        If EvvaNex.GlobalProc.IsWebUser(pUserID, pc, sScreenMessage, cnGlobal) Then
                            If EvvaNex.GlobalProc.IsValidBQPassword(pUserID, pPassword, sScreenMessage, cnGlobal) Then
                                ' In this branch the employee ID is the user ID itself,
                                ' URL-encoded. There is no user_id lookup as in the hosted branch.
                                resValidateUser.EmployeeID = System.Web.HttpUtility.UrlEncode(pUserID)
                                ' The flag is fixed at True, as in the hosted branch, so both
                                ' security strings come from the database for pUserID.
                                Dim isSecurityOn As Boolean = True
                                If isSecurityOn Then
                                    sTimeSlipsSecurity = EvvaNex.GlobalProc.getTimeSlipsSecurity(pUserID, cnGlobal)
                                    sExpenseSlipsSecurity = EvvaNex.GlobalProc.getExpenseSlipsSecurity(pUserID, cnGlobal)
                                Else
                                    sTimeSlipsSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.ExpenseReimbusment)
                                    sExpenseSlipsSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.ExpenseReimbusment)
                                End If
                                ' This appends the same three trailing parts as the hosted branch,
                                ' so both logins produce tokens of the same seven-part shape.
                                resValidateUser.TokenString = resValidateUser.TokenString & System.Convert.ToInt32(isSecurityOn) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(sTimeSlipsSecurity, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode(sExpenseSlipsSecurity, System.Text.Encoding.UTF8) & System.Web.HttpUtility.UrlEncode("|]", System.Text.Encoding.UTF8)
                                resValidateUser.StatusMessage = "Successful"
                            Else
                                resValidateUser.StatusMessage = sScreenMessage
                                resValidateUser.TokenString = String.Empty
                            End If
                        Else
                            resValidateUser.StatusMessage = sScreenMessage
                            resValidateUser.TokenString = String.Empty
                            Return resValidateUser
                        End If
                        cnGlobal.Close()
                    Else
                        ' This is reached when DataProvider is not "SQL". No token has been built
                        ' yet, because the token is only built inside the SQL branch.
                        resValidateUser.StatusMessage = "Error: This application can only work with SQL data file."
                        Return resValidateUser
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception from the hosted service, the settings file or the database lands here.
            ' The message keeps whatever StatusMessage already held, then adds the exception
            ' message and stack trace. The token is cleared, so no partly built token is returned.
            resValidateUser.StatusMessage = resValidateUser.StatusMessage & " Last trap" & ex.Message & vbCrLf & vbCrLf & vbCrLf & ex.StackTrace
            resValidateUser.TokenString = String.Empty
        End Try
        Return resValidateUser
    End Function

    ''' <summary>
    ''' Turns a DataTable into a JSON array of objects. Keys are the column captions, and values are
    ''' each cell's ToString text, always quoted. One template of "caption" : "placeholder" pairs is
    ''' built first, where each placeholder is the caption, the column index and a ¾ marker. The
    ''' template is then copied for each row, and every placeholder is replaced with that row's
    ''' value. Example: columns Name and Id with a row (A, 7) turn the template "Name" :
    ''' "Name0¾","Id" : "Id1¾" into {"Name" : "A","Id" : "7"}.
    ''' </summary>
    Private Function GetJSONString(ByVal Dt As DataTable) As String
        Dim pColumnNames(Dt.Columns.Count - 1) As String
        Dim pJSONString As String = String.Empty
        For i As Integer = 0 To Dt.Columns.Count - 1
            pColumnNames(i) = Dt.Columns.Item(i).Caption
            pJSONString &= """" & pColumnNames(i) & """ : """ & pColumnNames(i) & i.ToString() & "¾"","
        Next
        ' This drops the comma after the last pair. The table needs at least one column: with
        ' none, the template is empty and Substring receives a length of -1.
        pJSONString = pJSONString.Substring(0, pJSONString.Length - 1)
        Dim sb As New System.Text.StringBuilder
        sb.Append("[")
        For iRow As Integer = 0 To Dt.Rows.Count - 1
            Dim RowSource As String = pJSONString
            sb.Append("{")
            For iColumn As Integer = 0 To Dt.Columns.Count - 1
                ' Replace substitutes every occurrence of the placeholder in this row's copy of
                ' the template. The trailing ¾ keeps a placeholder such as Name1¾ from matching
                ' inside Name10¾.
                RowSource = RowSource.Replace(Dt.Columns.Item(iColumn).Caption & iColumn.ToString() & "¾", Dt.Rows(iRow)(iColumn).ToString())
            Next
            ' Each row object is followed by a comma, and the last of these is removed after the
            ' loop.
            sb.Append(RowSource & "},")
        Next
        ' The builder is rebuilt without its final character, the comma after the last row object,
        ' before the array is closed.
        sb = New System.Text.StringBuilder(sb.ToString().Substring(0, sb.ToString().Length - 1))
        sb.Append("]")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Maps a user's e-mail to the data file's user_id in two steps. First, the hosted service's
    ''' GetAccountDetailID turns the e-mail, company name and account ID into an online account ID.
    ''' Then user_table is searched by its OnlineActID column. An unmatched or NULL user_id gives an
    ''' empty string, and exceptions from either step pass to the caller.
    ''' </summary>
    Private Function GetEmpID(ByVal strEmail As String, ByVal CompanyName As String, accountID As String, ByVal objConn As SqlConnection) As String
        Dim Myvalue As String = String.Empty
        Dim strSelectCmd As String = String.Empty
        Dim MyCommand As SqlCommand = New SqlCommand()
        Try
            Dim UserId As Object
            Dim ws As New AOEOOHostWebServices.AOEOOHostWebServices
            ws.Credentials = System.Net.CredentialCache.DefaultCredentials
            Dim onlineactid As String = ws.GetAccountDetailID(strEmail, CompanyName, accountID)

            With MyCommand
                .Connection = objConn
                .CommandType = CommandType.Text
            End With
            strSelectCmd = "SELECT user_id FROM user_table WHERE OnlineActID=@OnlineActID;"

            With MyCommand
                .CommandText = strSelectCmd
                ' A Nothing value would leave the parameter unsupplied when the command runs. A
                ' missing online account ID is therefore sent as an empty string instead.
                .Parameters.AddWithValue("@OnlineActID", If(onlineactid, String.Empty))
                UserId = MyCommand.ExecuteScalar()
            End With
            ' ExecuteScalar gives Nothing when no row matches and DBNull.Value when user_id is
            ' NULL. Both become an empty string.
            If UserId Is DBNull.Value Or UserId Is Nothing Then
                Myvalue = ""
            Else
                Myvalue = UserId.ToString
            End If

        Catch Ex As Exception
            Throw Ex
        Finally
            MyCommand = Nothing
        End Try

        Return Myvalue
    End Function

    ''' <summary>
    ''' Returns the Project's JobCode based on the passed LastUpdated parameter.  If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pUserID">OnlineEmailID of the User</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ProjectJobCodeData></returns>
    Public Function GetProjectJobCodeList(pTokenID As String, pUserID As String, pLastUpdated As String, pProjectID As String, pPhaseId As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ProjectJobCodeData) Implements IAOOService.GetProjectJobCodeList
        ' dt is replaced by GetProjectJobCode's result, which may be Nothing. The check below
        ' treats Nothing the same as a table with no rows.
        Dim dt As DataTable = New DataTable()
        Dim Row As ProjectJobCodeData
        Dim ProjectJobCodeList As List(Of ProjectJobCodeData) = New List(Of ProjectJobCodeData)
        ' Every data method converts the token with pDecode False, so the token is split as
        ' received and must carry literal "|]" separators. A token that cannot be split or
        ' decrypted still yields a connection string, but one that fails to open.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        ' Open errors are discarded, and the State check below is the only test. An unusable
        ' token, an unreachable server and a wrong login all end as "Authentication Failed".
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            dt = EvvaNex.ProjectJobCodes.GetProjectJobCode(cnGlobal, pUserID, pLastUpdated, pProjectID, pPhaseId, pWhereClause)

            ' The returned list is never empty. With rows, each row becomes an element with an
            ' empty Message, and then the first element's Message is set to the success text.
            ' Otherwise a single element carries only a status. Callers read Message on element 0
            ' to tell the cases apart.
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ProjectJobCodeData()
                    ' Column names must match the query in GetProjectJobCode. A missing column
                    ' throws ArgumentException out of this method, because the mapping is not
                    ' inside a Try.
                    Row.ProjectJobCodeID = dr("Project_Job_Code_id").ToString()
                    Row.ProjectJobCodeName = dr("job_code_name").ToString()
                    Row.PhaseID = dr("PhaseId").ToString()
                    Row.PhaseName = dr("PhaseName").ToString()
                    Row.ProjectJobCodeNameAll = dr("job_code_name_long").ToString()
                    Row.Message = String.Empty

                    ProjectJobCodeList.Add(Row)
                Next
                ProjectJobCodeList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ProjectJobCodeData()
                ' This text uses a lowercase "found", unlike "No Records Found" in most other list
                ' methods, which matters to callers comparing strings.
                Row.Message = "No Records found"
                ProjectJobCodeList.Add(Row)
            End If
        Else
            Row = New ProjectJobCodeData()
            Row.Message = "Authentication Failed"
            ProjectJobCodeList.Add(Row)
        End If
        ' Close runs whether or not Open succeeded. Closing a connection that never opened has no
        ' effect.
        cnGlobal.Close()
        Return ProjectJobCodeList
    End Function

    ''' <summary>
    ''' Returns the Project's Task based on the passed LastUpdated parameter.  If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pUserID">OnlineEmailID of the User</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ProjectTasksData></returns>
    Public Function GetProjectTasksList(pTokenID As String, pUserID As String, pLastUpdated As String, pProjectID As String, pPhaseId As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ProjectTasksData) Implements IAOOService.GetProjectTasksList
        Dim dt As DataTable = New DataTable()
        Dim Row As ProjectTasksData
        Dim ProjectTasksList As List(Of ProjectTasksData) = New List(Of ProjectTasksData)
        ' The token is handled as in GetProjectJobCodeList: no URL-decoding, and open errors
        ' surface only as the "Authentication Failed" element.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            dt = EvvaNex.ProjectTaks.GetProjectTask(cnGlobal, pUserID, pLastUpdated, pProjectID, pPhaseId, pWhereClause)

            ' The list follows the same one-message convention: the first task carries the success
            ' text, and an empty result yields one element whose only content is "No Records
            ' found".
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ProjectTasksData()
                    Row.TaskID = dr("Project_task_id").ToString()
                    Row.TaskName = dr("task").ToString()
                    Row.TaskNameAll = dr("task_long").ToString()
                    Row.PhaseID = dr("PhaseID").ToString()
                    Row.ProjectID = dr("ProjectID").ToString()
                    Row.ProjectName = dr("ProjectName").ToString()
                    Row.Message = String.Empty

                    ProjectTasksList.Add(Row)
                Next
                ProjectTasksList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ProjectTasksData()
                Row.Message = "No Records found"
                ProjectTasksList.Add(Row)
            End If
        Else
            Row = New ProjectTasksData()
            Row.Message = "Authentication Failed"
            ProjectTasksList.Add(Row)
        End If
        cnGlobal.Close()
        Return ProjectTasksList
    End Function

    ''' <summary>
    ''' Returns the Expense List based on the passed LastUpdated parameter.  If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the User</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ExpenseData></returns>
    Public Function GetExpenseList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pProjectID As String = "", Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ExpenseData) Implements IAOOService.GetExpenseList
        Dim dt As DataTable = New DataTable()
        Dim Row As ExpenseData
        Dim ExpenseList As List(Of ExpenseData) = New List(Of ExpenseData)
        ' The token is handled as in the other list methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            ' Only the employee, last-sync value and where clause go to GetExpense.
            dt = EvvaNex.Expense.GetExpense(cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ExpenseData()
                    Row.Exp_ID = dr("Exp_ID").ToString()
                    Row.ExpID = dr("ExpID").ToString()
                    Row.ExpDesc = dr("ExpDesc").ToString()

                    ExpenseList.Add(Row)
                Next
                ' Only element 0 receives the success text. Every other element keeps Message
                ' unset.
                ExpenseList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ExpenseData()
                ' Here the text is "No Records Found" with a capital F, unlike the project job
                ' code and task lists.
                Row.Message = "No Records Found"
                ExpenseList.Add(Row)
            End If
        Else
            Row = New ExpenseData()
            Row.Message = "Authentication Failed"
            ExpenseList.Add(Row)
        End If
        cnGlobal.Close()
        Return ExpenseList
    End Function

    ''' <summary>
    ''' Returns the Projects based on the passed LastUpdated parameter.  If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the User</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ProjectData></returns>
    Public Function GetProjectList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ProjectData) Implements IAOOService.GetProjectList
        Dim dt As DataTable = New DataTable()
        Dim Row As ProjectData
        Dim ProjectsList As List(Of ProjectData) = New List(Of ProjectData)
        ' The token is handled as in the other list methods, and a failed open ends as
        ' "Authentication Failed".
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            ' isSecurityOn is set on EvvaNex.Project itself, not on an instance, before GetProject
            ' runs. The value is shared with every other user of that member, including
            ' GetProjectPhasesList.
            EvvaNex.Project.isSecurityOn = True
            dt = EvvaNex.Project.GetProject(cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ProjectData()
                    Row.ProjID = dr("ProjectID").ToString()
                    Row.ProjName = dr("ProjectName").ToString()
                    Row.ClientID = dr("ClientID").ToString()
                    ' IsTEProj and IsELProj are always returned as 0, whatever the project's data
                    ' holds.
                    Row.IsTEProj = 0
                    Row.IsELProj = 0
                    Row.ProjStreet = dr("ProjectStreet").ToString()
                    Row.ProjZip = dr("ProjectZip").ToString()
                    ' UseTasksForTime is passed through as the column's text, not as a number or
                    ' Boolean.
                    Row.UseTasksForTime = dr("UseTasksForTime").ToString()

                    ProjectsList.Add(Row)
                Next
                ' The success text goes on element 0 only, after all projects have been added.
                ProjectsList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ProjectData()
                Row.Message = "No Records Found"
                ProjectsList.Add(Row)
            End If
        Else
            Row = New ProjectData()
            Row.Message = "Authentication Failed"
            ProjectsList.Add(Row)
        End If
        If cnGlobal IsNot Nothing And cnGlobal.State = ConnectionState.Open Then cnGlobal.Close()
        Return ProjectsList
    End Function

    ''' <summary>
    ''' Returns the ProjectPhases based on the passed LastUpdated parameter.  If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pProjectID">ID of Project to get ProjectPhases for</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ProjectPhasesData></returns>
    Public Function GetProjectPhasesList(pTokenID As String, pProjectID As String, pLastUpdated As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ProjectPhasesData) Implements IAOOService.GetProjectPhasesList
        Dim dt As DataTable = New DataTable()
        Dim Row As ProjectPhasesData
        Dim ProjectPhasesList As List(Of ProjectPhasesData) = New List(Of ProjectPhasesData)
        ' The token is handled as in the other list methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            ' The shared EvvaNex.Project flag is set here too, before the phase query runs, just
            ' as GetProjectList sets it.
            EvvaNex.Project.isSecurityOn = True

            ' Phases are selected by pProjectID rather than by employee.
            dt = EvvaNex.ProjectPhases.GetProjectPhases(cnGlobal, pProjectID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ProjectPhasesData()
                    Row.PhaseID = dr("PhaseID").ToString()
                    Row.PhaseName = dr("PhaseName").ToString()
                    Row.PhaseNameAll = dr("phase_name_long").ToString()
                    Row.ParentPhaseID = dr("ParentPhaseID").ToString()
                    Row.ProjectID = dr("ProjectID").ToString()
                    Row.ProjectName = dr("ProjectName").ToString()

                    ProjectPhasesList.Add(Row)
                Next
                ' Element 0 carries the success text, and the remaining phases keep Message unset.
                ProjectPhasesList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ProjectPhasesData()
                Row.Message = "No Records Found"
                ProjectPhasesList.Add(Row)
            End If
        Else
            Row = New ProjectPhasesData()
            Row.Message = "Authentication Failed"
            ProjectPhasesList.Add(Row)
        End If
        If cnGlobal IsNot Nothing And cnGlobal.State = ConnectionState.Open Then cnGlobal.Close()
        Return ProjectPhasesList
    End Function

    ''' <summary>
    ''' Returns the Employees that the logged in Employee is allowed to view/enter based on the passed LastUpdated parameter.  
    ''' If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' The basic sql statement (which can be modified based on what the client passes) returns the Employee and also his/her children based on Security Settings
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are returning the Employees for</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<EmployeesData></returns>
    Public Function GetEmployeeList(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of EmployeeData) Implements IAOOService.GetEmployeeList
        Dim dt As DataTable = New DataTable()
        Dim Row As EmployeeData
        Dim EmployeeList As List(Of EmployeeData) = New List(Of EmployeeData)
        Dim result As Boolean
        ' The token is handled as in the other list methods, and a failed open yields one
        ' "Authentication Failed" element.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            ' GetEmployee receives the employee whose visible employees are wanted, so the rows
            ' can include more than that one employee.
            dt = EvvaNex.Employee.GetEmployee(cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then

                For Each dr As DataRow In dt.Rows
                    Row = New EmployeeData()
                    Row.EmpID = dr("EmployeeID").ToString()
                    Row.EmpLName = dr("EmpLName").ToString()
                    Row.EmpFName = dr("EmpFName").ToString()
                    ' TryParse results are not checked. A rate that is empty or not a number
                    ' leaves the field at 0, because TryParse writes 0 to its output on failure.
                    result = Decimal.TryParse(dr("EmpBillRate").ToString(), Row.EmpBillRate)
                    result = Decimal.TryParse(dr("EmpCostRate").ToString(), Row.EmpCostRate)

                    EmployeeList.Add(Row)
                Next
                ' Only element 0 carries the success text.
                EmployeeList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New EmployeeData()
                Row.Message = "No Records Found"
                EmployeeList.Add(Row)
            End If
        Else
            Row = New EmployeeData()
            Row.Message = "Authentication Failed"
            EmployeeList.Add(Row)
        End If
        cnGlobal.Close()
        Return EmployeeList
    End Function

    ''' <summary>
    ''' Returns the Employees' Time Entries that the logged in Employee is allowed to view/enter based on the passed LastUpdated parameter. 
    ''' If pLastUpdated is sent from client as null date or as "0" then all records are returned. 
    ''' The basic sql statement (which can be modified based on what the client passes) returns the Employee and also his/her children based on Security Settings
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are returning the Employees for</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<TimeEntryData></returns>
    Public Function GetTimeEntry(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of TimeEntryData) Implements IAOOService.GetTimeEntry
        Dim dt As DataTable = New DataTable()
        Dim result As Boolean
        Dim sChargeRate As String = String.Empty
        Dim Row As TimeEntryData
        Dim TimeEntryList As List(Of TimeEntryData) = New List(Of TimeEntryData)
        ' The token is handled as in the other list methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try


        If cnGlobal.State = ConnectionState.Open Then
            dt = EvvaNex.TimeEntry.GetTimeEntry(cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New TimeEntryData()
                    ' CType to Guid requires TEID to hold a uniqueidentifier value. A NULL or any
                    ' other type throws InvalidCastException out of the method.
                    Row.TEID = CType(dr("TEID"), Guid)
                    Row.EmployeeID = dr("EmployeeID").ToString()
                    Row.Employee_ID = dr("Employee_ID").ToString()
                    Row.ProjectID = dr("ProjectID").ToString()
                    Row.Project_ID = dr("Project_ID").ToString()
                    Row.job_code_id = dr("job_code_id").ToString()
                    Row.job_code_name = dr("job_code_name").ToString()
                    Row.phase_id = dr("phase_id").ToString()
                    Row.phase_name = dr("phase_name").ToString()
                    Row.task_id = dr("task_id").ToString()
                    Row.task = dr("task").ToString()
                    Row.job_code_name = dr("job_code_name").ToString()
                    ' Hours that are empty or not numeric become 0.
                    result = Decimal.TryParse(dr("TEHours").ToString(), Row.TEHours)
                    Row.TEDescription = dr("TEDescription").ToString()
                    ' The date goes through text and TryParse, so an unparsable value gives
                    ' DateTime.MinValue. SpecifyKind then labels the same clock time as UTC
                    ' without converting it.
                    result = DateTime.TryParse(dr("TEDate").ToString(), Row.TEDate)
                    Row.TEDate = DateTime.SpecifyKind(Row.TEDate, DateTimeKind.Utc)
                    Row.TEBillStatus = dr("TEBillStatus").ToString()
                    ' ApprovalStatus, flag_slip_approval and flag_use_tasks_for_time are each
                    ' parsed as integers and default to 0 when empty or not numeric.
                    Integer.TryParse(dr("ApprovalStatus").ToString(), Row.IsApproved)
                    ' The memo is passed through CRTF2Text, so TEMemo is not the raw column text.
                    Row.TEMemo = EvvaNex.GlobalProc.CRTF2Text(dr("TEMemo").ToString())
                    Row.TEApprovedBy = dr("ApprovedBy").ToString()
                    Integer.TryParse(dr("flag_slip_approval").ToString(), Row.TERequireApproval)
                    Integer.TryParse(dr("flag_use_tasks_for_time").ToString(), Row.TEUseTasks)
                    ' TECharge is True only when charge_status_id equals 1. VB compares the text
                    ' with the number numerically, so "1" gives True and "2" gives False. An empty
                    ' or non-numeric value throws InvalidCastException.
                    Row.TECharge = If(dr("charge_status_id").ToString() = 1, True, False)

                    TimeEntryList.Add(Row)
                Next
                TimeEntryList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New TimeEntryData()
                ' Placeholder rows also get a UTC-labelled default TEDate, so every element
                ' carries the same DateTime kind.
                Row.TEDate = DateTime.SpecifyKind(Row.TEDate, DateTimeKind.Utc)
                Row.Message = "No Records Found"
                TimeEntryList.Add(Row)
            End If
        Else
            Row = New TimeEntryData()
            Row.TEDate = DateTime.SpecifyKind(Row.TEDate, DateTimeKind.Utc)
            Row.Message = "Authentication Failed"
            TimeEntryList.Add(Row)
        End If
        cnGlobal.Close()
        Return TimeEntryList
    End Function

    ''' <summary>
    ''' Returns the Employees' Expense Log that the logged in Employee is allowed to view/enter based on the passed LastUpdated parameter.  
    ''' If pLastUpdated is sent from client as null date or as "0" then all records are returned.  
    ''' The basic sql statement (which can be modified based on what the client passes) returns the Employee and also his/her children based on Security Settings
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are returning the Employees for</param>
    ''' <param name="pLastUpdated">DateTime recorded on the client when the last sync occurred</param>
    ''' <param name="pWhereClause">Optional parameter to check for any additional criteria which might be required after the records are returned</param>
    ''' <returns>List<ExpenseLogData></returns>
    Public Function GetExpenseLog(pTokenID As String, pEmployeeID As String, pLastUpdated As String, Optional pWhereClause As String = "") As System.Collections.Generic.List(Of ExpenseLogData) Implements IAOOService.GetExpenseLog
        Dim dt As DataTable = New DataTable()
        Dim Row As ExpenseLogData
        Dim ExpenseLogList As List(Of ExpenseLogData) = New List(Of ExpenseLogData)
        Dim result As Boolean
        Dim sChargeRate As String = String.Empty
        ' The token is handled as in the other list methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            dt = EvvaNex.ExpenseLog.GetExpenseLog(cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Row = New ExpenseLogData()
                    ' As in GetTimeEntry, ELID must hold a uniqueidentifier value, or the cast
                    ' throws out of the method.
                    Row.ELID = CType(dr("ELID"), Guid)
                    ' An unparsable date becomes DateTime.MinValue. SpecifyKind labels it UTC
                    ' without shifting the clock time.
                    result = DateTime.TryParse(dr("ELDate").ToString(), Row.ELDate)
                    Row.ELDate = DateTime.SpecifyKind(Row.ELDate, DateTimeKind.Utc)
                    Row.EmployeeID = dr("EmployeeID").ToString()
                    Row.Employee_ID = dr("Employee_ID").ToString()
                    Row.ProjectID = dr("ProjectID").ToString()
                    Row.Project_ID = dr("Project_ID").ToString()
                    Row.phase_id = dr("Phase_ID").ToString()
                    Row.phase_name = dr("phase_name").ToString()
                    Row.job_code_id = dr("job_code_id").ToString()
                    Row.job_code_name = dr("job_code_name").ToString()
                    Row.ExpID = dr("ExpID").ToString()
                    ' Exp_ID is read from account_code_id, while ExpID is read from the column of
                    ' that name.
                    Row.Exp_ID = dr("account_code_id").ToString()
                    Row.task_id = dr("task_id").ToString()
                    Row.task = dr("task").ToString()
                    Row.ELDescription = dr("ELDescription").ToString()
                    Row.ELBillStatus = dr("ELBilled").ToString()
                    Row.ELMemo = EvvaNex.GlobalProc.CRTF2Text(dr("ELMemo").ToString())
                    ' HasLinkedFiles defaults to 0 when empty or not numeric.
                    Integer.TryParse(dr("HasLinkedFiles").ToString(), Row.HasLinkedFiles)
                    Row.ELApprovedBy = dr("ApprovedBy").ToString()
                    ' Reimbursable and CReimbursable are assigned as raw column values and rely on
                    ' implicit conversion to the field types.
                    Row.EmployeeReimbursable = dr("Reimbursable")
                    Row.ClientNonReimbursable = dr("CReimbursable")
                    ' CDec on the text throws for empty or non-numeric values, unlike the TryParse
                    ' calls, so hours, bill_rate, cost_rate and Ext must hold numbers in every
                    ' row. Quantity is read from the hours column.
                    Row.Quantity = CDec(dr("hours").ToString())
                    Row.Rate = CDec(dr("bill_rate").ToString())
                    Row.CostRate = CDec(dr("cost_rate").ToString())
                    Row.ExtPrice = CDec(dr("Ext").ToString())
                    ' Here charge_status_id is compared as text. Only exactly "1" gives True, and
                    ' any other value, including empty, gives False without an error.
                    Row.TECharge = If(dr("charge_status_id").ToString() = "1", True, False)
                    Integer.TryParse(dr("ApprovalStatus").ToString(), Row.IsApproved)

                    ExpenseLogList.Add(Row)
                Next
                ExpenseLogList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New ExpenseLogData()
                ' Placeholder rows get a UTC-labelled default ELDate, as the real rows do.
                Row.ELDate = DateTime.SpecifyKind(Row.ELDate, DateTimeKind.Utc)
                Row.Message = "No Records Found"
                ExpenseLogList.Add(Row)
            End If
        Else
            Row = New ExpenseLogData()
            Row.ELDate = DateTime.SpecifyKind(Row.ELDate, DateTimeKind.Utc)
            Row.Message = "Authentication Failed"
            ExpenseLogList.Add(Row)
        End If
        cnGlobal.Close()
        Return ExpenseLogList
    End Function

    ''' <summary>
    ''' Saves data from the Client to the Server for each TimeEntry passed in List<SaveTimeEntry> pTimeEntryList.
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are sending the TimeEntry for</param>
    ''' <param name="pTimeEntryList">List of TimeEntries to be Saved</param>
    ''' <returns>List<ReturnStatus> - ReturnStatus includes ID of the record being passed currently</returns>
    Public Function SaveTimeEntryData(pTokenID As String, pEmployeeID As String, pTimeEntryList As List(Of SaveTimeEntry)) As List(Of ReturnStatus) Implements IAOOService.SaveTimeEntryData
        Dim ReturnList As New List(Of ReturnStatus)
        Dim sMessageString As String = ""
        ' The token is handled as in the list methods. If the connection does not open, no entry
        ' is processed and the returned list is empty, with no "Authentication Failed" element.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Dim sSQLquery As String
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try
        ' One command object is reused for every existence check in the loop, and only CommandText
        ' changes per entry.
        Dim Cmd As New SqlCommand
        If cnGlobal.State = ConnectionState.Open Then
            With Cmd
                .Connection = cnGlobal
                .CommandType = CommandType.Text
            End With

            Dim objTimeExpense As EvvaNex.Time_Expense
            Dim insertResult As Boolean
            Dim sScreenMessage As String = String.Empty
            ' Each processed entry adds exactly one ReturnStatus. Entries whose TEID equals
            ' Guid.Empty, or whose TEID text is empty, add none, so the result can be shorter than
            ' the input.
            For iRecords = 0 To pTimeEntryList.Count - 1
                ' A fresh slip per entry: only the values that parse are assigned below.
                objTimeExpense = New EvvaNex.Time_Expense(sConnect, False)
                ' Deletion takes priority over every other field of the entry: only TEID is used.
                If pTimeEntryList(iRecords).ToBeDeleted Then
                    objTimeExpense.TEID = pTimeEntryList(iRecords).TEID
                    objTimeExpense.DeleteTE()
                    Dim returnMessage As ReturnStatus = New ReturnStatus()
                    returnMessage.ID = pTimeEntryList(iRecords).TEID
                    ' The deletion status is Time_Expense's ReturnMessage followed by " : ".
                    returnMessage.Message = objTimeExpense.ReturnMessage & " : "
                    ReturnList.Add(returnMessage)
                ElseIf pTimeEntryList(iRecords).TEID.ToString() <> "" Then
                    ' An entry whose TEID equals Guid.Empty, written as text, is skipped without a
                    ' status.
                    If pTimeEntryList(iRecords).TEID.ToString() = "00000000-0000-0000-0000-000000000000" Then
                        Continue For
                    End If
                    ' The existence check decides between insert and update. A count of 0 inserts
                    ' the entry under the client's TEID, and any other count updates the existing
                    ' row.
                    sSQLquery = "SELECT Count(*) FROM time_expense "
                    sSQLquery &= "WHERE (time_expense_ID = '" & pTimeEntryList(iRecords).TEID.ToString() & "');"
                    Cmd.CommandText = sSQLquery
                    objTimeExpense.TEID = pTimeEntryList(iRecords).TEID
                    Dim parsedId As Guid
                    ' Guid.TryParse sets parsedId to Guid.Empty when the text does not parse, so
                    ' reusing one variable never carries an earlier ID forward. Each property is
                    ' assigned only for a non-empty parsed GUID. Example: a job_code_id of "abc"
                    ' leaves ProjectJobCode_ID unassigned, even when Project_ID parsed.
                    Guid.TryParse(pEmployeeID, parsedId)
                    If parsedId <> Guid.Empty Then
                        objTimeExpense.Employee_ID = parsedId
                    End If
                    Guid.TryParse(pTimeEntryList(iRecords).Project_ID, parsedId)
                    If parsedId <> Guid.Empty Then
                        objTimeExpense.Project_ID = parsedId
                    End If
                    Guid.TryParse(pTimeEntryList(iRecords).job_code_id, parsedId)
                    If parsedId <> Guid.Empty Then
                        objTimeExpense.ProjectJobCode_ID = parsedId
                    End If
                    Guid.TryParse(pTimeEntryList(iRecords).phase_id, parsedId)
                    If parsedId <> Guid.Empty Then
                        objTimeExpense.Phase_ID = parsedId
                    End If
                    Guid.TryParse(pTimeEntryList(iRecords).task_id, parsedId)
                    If parsedId <> Guid.Empty Then
                        objTimeExpense.Task_ID = parsedId
                    End If
                    objTimeExpense.TEDescription = pTimeEntryList(iRecords).TEDescription
                    objTimeExpense.TEHours = pTimeEntryList(iRecords).TEHours
                    ' The date is normalised to midnight by fp_ConvertToSourceDate, with times
                    ' from 13:00 onward moved to the next day.
                    objTimeExpense.TEDate = fp_ConvertToSourceDate(pTimeEntryList(iRecords).TEDate)
                    objTimeExpense.note = pTimeEntryList(iRecords).TEMemo
                    Dim Result = New ReturnStatus()
                    ' Count(*) returns an Integer, and VB compares it with "0" numerically, so
                    ' zero existing rows selects the insert.
                    If Cmd.ExecuteScalar() = "0" Then
                        ' On insert a missing TECharge defaults to 1. On update a missing TECharge
                        ' leaves the slip's TECharge unassigned.
                        If pTimeEntryList(iRecords).TECharge Is Nothing Then
                            objTimeExpense.TECharge = 1
                        Else
                            objTimeExpense.TECharge = If(pTimeEntryList(iRecords).TECharge = True, 1, 0)
                        End If
                        ' CreateUpdateTimeExpense inserts when its first argument is False and
                        ' updates when it is True. sMessageString is filled by reference and is
                        ' appended only to the success messages for time entries.
                        insertResult = objTimeExpense.CreateUpdateTimeExpense(False, sMessageString)
                        Result.ID = pTimeEntryList(iRecords).TEID
                        If insertResult Then
                            Result.Message = "Inserted Successfully : " & sMessageString
                        Else
                            Result.Message = "Error inserting Time Entry : "
                        End If
                        ReturnList.Add(Result)
                    Else
                        If Not pTimeEntryList(iRecords).TECharge Is Nothing Then objTimeExpense.TECharge = If(pTimeEntryList(iRecords).TECharge = True, 1, 0)
                        objTimeExpense.TEID = pTimeEntryList(iRecords).TEID
                        insertResult = objTimeExpense.CreateUpdateTimeExpense(True, sMessageString)
                        Result.ID = pTimeEntryList(iRecords).TEID
                        If insertResult Then
                            Result.Message = "Updated Successfully : " & sMessageString
                        Else
                            Result.Message = "Error Updating Time Entry : "
                        End If
                        ReturnList.Add(Result)
                    End If
                End If
            Next
        End If
        ' The command is released and the connection is closed after all entries. Close also runs
        ' when Open failed.
        Cmd = Nothing
        cnGlobal.Close()
        Return ReturnList
    End Function

    ''' <summary>
    ''' Saves data from the Client to the Server for each ExpenseEntry passed in List<SaveExpenseEntry> pExpenseEntryList.
    ''' In addition, it can also save attached files for Expense Entries to AO folder.
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are sending the ExpenseEntry for</param>
    ''' <param name="pBaseUrl">Base URL to call the web services</param>
    ''' <param name="pExpenseEntryList">List of ExpenseEntries to be Saved</param>
    ''' <returns>List<ReturnStatus> - ReturnStatus includes ID of the record being passed currently</returns>
    Public Function SaveExpenseEntryData(pTokenID As String, pEmployeeID As String, pBaseUrl As String, pExpenseEntryList As List(Of SaveExpenseEntry)) As List(Of ReturnStatus) Implements IAOOService.SaveExpenseEntryData
        Dim ReturnList As New List(Of ReturnStatus)
        ' The token is handled as in SaveTimeEntryData. A connection that does not open gives an
        ' empty result list.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Dim sSQLquery As String
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try
        Dim Cmd As New SqlCommand
        If cnGlobal.State = ConnectionState.Open Then
            With Cmd
                .Connection = cnGlobal
                .CommandType = CommandType.Text
            End With

            Dim objTimeExpense As EvvaNex.Time_Expense
            Dim sMessageString As String = String.Empty
            Dim sFolder As String
            Dim sDatabaseName As String = String.Empty

            Dim result As Boolean
            ' The database name is taken from the token's connection string. It names the
            ' per-database folder under UploadPath when receipts are kept locally.
            Dim connBuilder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(sConnect)
            sDatabaseName = connBuilder.InitialCatalog

            For iRecords = 0 To pExpenseEntryList.Count - 1
                ' A fresh slip per entry: only the values that parse are assigned below.
                objTimeExpense = New EvvaNex.Time_Expense(sConnect, True)
                ' Deletion first reads the entry's project_id, because the receipt folder can
                ' depend on the project's document path. ExecuteScalar returns Nothing when no row
                ' has this ELID, and ToString on it then throws out of the method.
                If pExpenseEntryList(iRecords).ToBeDeleted Then
                    Dim projectID As String
                    Cmd.CommandText = "SELECT project_id FROM time_expense WHERE time_expense_ID='" & pExpenseEntryList(iRecords).ELID.ToString() & "';"
                    projectID = Cmd.ExecuteScalar().ToString()
                    ' With no pBaseUrl, the request host decides where receipts live. A host
                    ' containing the fixed cloud host name keeps pBaseUrl empty, and any other
                    ' non-empty host becomes pBaseUrl. This needs WebOperationContext.Current,
                    ' which exists only for calls made through WCF web HTTP.
                    If pBaseUrl = "" Then
                        Dim url As String = WebOperationContext.Current.IncomingRequest.UriTemplateMatch.BaseUri.Host
                        If url <> "" Then
                            If url.Contains("cloudhost.example") Then
                                pBaseUrl = ""
                            Else
                                pBaseUrl = url
                            End If
                        End If
                    End If
                    ' With an empty pBaseUrl, receipts are under UploadPath combined with the
                    ' database name. Otherwise Expense_Receipts is appended directly to the
                    ' project's document path with no separator added, and an empty document path
                    ' leaves the folder empty.
                    If pBaseUrl = "" Then
                        sFolder = My.MySettings.Default.UploadPath
                        sFolder = Path.Combine(sFolder, sDatabaseName)
                    Else
                        sFolder = get_DocumentPath(projectID, cnGlobal)
                        If sFolder <> "" Then sFolder = sFolder & "Expense_Receipts"
                    End If
                    ' The receipt folder is set on the slip before DeleteTE is called.
                    objTimeExpense.ReceiptUploadPath = sFolder
                    objTimeExpense.TEID = pExpenseEntryList(iRecords).ELID
                    objTimeExpense.DeleteTE()
                    Dim returnMessage As ReturnStatus = New ReturnStatus()
                    returnMessage.ID = pExpenseEntryList(iRecords).ELID
                    returnMessage.Message = objTimeExpense.ReturnMessage & " : "
                    ReturnList.Add(returnMessage)
                ElseIf pExpenseEntryList(iRecords).ELID.ToString() <> "" Then
                    ' An entry whose ELID equals Guid.Empty, written as text, is skipped without a
                    ' status.
                    If pExpenseEntryList(iRecords).ELID.ToString() = "00000000-0000-0000-0000-000000000000" Then
                        Continue For
                    End If
                    sSQLquery = "SELECT Count(*) FROM time_expense "
                    sSQLquery &= " WHERE (time_expense_ID=  '" & pExpenseEntryList(iRecords).ELID.ToString() & "');"
                    Cmd.CommandText = sSQLquery
                    ' A count of 0 inserts under the client's ELID, and anything else updates. VB
                    ' compares the Integer count with "0" numerically.
                    If Cmd.ExecuteScalar() = "0" Then
                        objTimeExpense.TEID = pExpenseEntryList(iRecords).ELID
                        Dim parsedId As Guid
                        ' As in SaveTimeEntryData, a failed TryParse resets parsedId to
                        ' Guid.Empty, so each ID property is assigned only when its own text holds
                        ' a non-empty GUID.
                        Guid.TryParse(pEmployeeID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Employee_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).Project_ID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Project_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).job_code_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.ProjectJobCode_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).phase_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Phase_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).task_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Task_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).Exp_ID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.account_code_id = parsedId
                        End If

                        ' Concatenating with String.Empty turns a Nothing description or memo into
                        ' an empty string. The update branch assigns ELDescription directly
                        ' instead.
                        objTimeExpense.TEDescription = pExpenseEntryList(iRecords).ELDescription & String.Empty
                        objTimeExpense.TEDate = fp_ConvertToSourceDate(pExpenseEntryList(iRecords).ELDate)
                        ' Quantity goes into TEHours through its text, and a value that does not
                        ' parse leaves TEHours at 0.
                        result = Decimal.TryParse(pExpenseEntryList(iRecords).Quantity.ToString(), objTimeExpense.TEHours)
                        ' Rate is optional. When it is Nothing, the slip's bill rate is not
                        ' assigned.
                        If pExpenseEntryList(iRecords).Rate IsNot Nothing Then objTimeExpense.TEBillRate = pExpenseEntryList(iRecords).Rate
                        objTimeExpense.note = pExpenseEntryList(iRecords).ELMemo & String.Empty
                        ' The reimbursable flags are stored as 1 or 0. Anything other than True,
                        ' including Nothing, becomes 0.
                        objTimeExpense.EmpReimbursable = If(pExpenseEntryList(iRecords).EmployeeReimbursable = True, 1, 0)
                        objTimeExpense.ClientReimbursable = If(pExpenseEntryList(iRecords).ClientNonReimbursable = True, 1, 0)
                        ' On insert a missing TECharge defaults to 1, as for time entries.
                        If pExpenseEntryList(iRecords).TECharge IsNot Nothing Then
                            objTimeExpense.TECharge = If(pExpenseEntryList(iRecords).TECharge = True, 1, 0)
                        Else
                            objTimeExpense.TECharge = 1
                        End If
                        Dim insertResult As Boolean = objTimeExpense.CreateUpdateTimeExpense(False, sMessageString)
                        Dim Results = New ReturnStatus()
                        Results.ID = pExpenseEntryList(iRecords).ELID
                        If insertResult Then
                            Results.Message = "Inserted Successfully : " & sMessageString
                        Else
                            ' Unlike time entries, the insert error message includes the text
                            ' returned in sMessageString.
                            Results.Message = "Error inserting Expense Entry : " & sMessageString
                        End If
                        ReturnList.Add(Results)
                    Else
                        ' The update branch repeats the insert's field mapping, with the
                        ' differences noted on the TECharge and description lines.
                        objTimeExpense.TEID = pExpenseEntryList(iRecords).ELID
                        Dim updateResult As Boolean = True
                        Dim parsedId As Guid
                        Guid.TryParse(pEmployeeID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Employee_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).Project_ID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Project_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).job_code_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.ProjectJobCode_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).phase_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Phase_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).task_id, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.Task_ID = parsedId
                        End If
                        Guid.TryParse(pExpenseEntryList(iRecords).Exp_ID, parsedId)
                        If parsedId <> Guid.Empty Then
                            objTimeExpense.account_code_id = parsedId
                        End If
                        objTimeExpense.TEDescription = pExpenseEntryList(iRecords).ELDescription
                        objTimeExpense.TEDate = fp_ConvertToSourceDate(pExpenseEntryList(iRecords).ELDate)
                        result = Decimal.TryParse(pExpenseEntryList(iRecords).Quantity.ToString(), objTimeExpense.TEHours)
                        If pExpenseEntryList(iRecords).Rate IsNot Nothing Then objTimeExpense.TEBillRate = pExpenseEntryList(iRecords).Rate
                        objTimeExpense.note = pExpenseEntryList(iRecords).ELMemo & String.Empty
                        objTimeExpense.EmpReimbursable = If(pExpenseEntryList(iRecords).EmployeeReimbursable = True, 1, 0)
                        objTimeExpense.ClientReimbursable = If(pExpenseEntryList(iRecords).ClientNonReimbursable = True, 1, 0)
                        ' TECharge is first reset to Nothing, so an entry that sends no TECharge
                        ' updates with Nothing rather than a value set earlier.
                        objTimeExpense.TECharge = Nothing
                        If pExpenseEntryList(iRecords).TECharge IsNot Nothing Then objTimeExpense.TECharge = If(pExpenseEntryList(iRecords).TECharge = True, 1, 0)
                        updateResult = objTimeExpense.CreateUpdateTimeExpense(True, sMessageString)
                        Dim Results = New ReturnStatus()
                        Results.ID = pExpenseEntryList(iRecords).ELID
                        If updateResult Then
                            Results.Message = "Updated Successfully : " & sMessageString
                        Else
                            ' A non-empty message from the update replaces the generic error text
                            ' and is then cleared, so it does not reach a later entry's status.
                            ' The generic text is used only when the message is empty, so its
                            ' appended sMessageString adds nothing.
                            If Not sMessageString.Equals(String.Empty) Then
                                Results.Message = sMessageString
                                sMessageString = String.Empty
                            Else
                                Results.Message = "Error updating Expense Entry : " & sMessageString
                            End If
                        End If
                        ReturnList.Add(Results)
                    End If
                End If
            Next
        End If
        ' As in SaveTimeEntryData, Close runs even when Open failed.
        Cmd = Nothing
        cnGlobal.Close()
        Return ReturnList
    End Function

    ''' <summary>
    ''' Download file is used to stream data from server to client. 
    ''' Here we use GET to download data from server. 
    ''' The downloaded file can be used to view receipts for Expenses or other attachments on the client.
    ''' </summary>
    ''' <returns>Stream of bytes that is being downloaded</returns>
    Public Function DownloadFile(pTokenID As String, pEmployeeID As String, pLinkedFileID As String, pBaseUrl As String) As System.IO.Stream Implements IAOOService.DownloadFile
        ' The token is handled as in the other methods. A failed open is not reported here and
        ' only shows up when the file path lookup uses the connection.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception

        End Try

        Dim sFilePath As String
        Dim sFolder As String = ""
        ' With no pBaseUrl, a request host containing the fixed cloud host name sets sFolder to
        ' UploadPath combined with the database name. Any other host leaves sFolder empty.
        If pBaseUrl = "" Then
            Dim sHost = WebOperationContext.Current.IncomingRequest.UriTemplateMatch.BaseUri.Host
            If sHost <> "" Then
                If sHost.Contains("cloudhost.example") Then
                    pBaseUrl = ""
                    sFolder = My.MySettings.Default.UploadPath
                    ' cnGlobal.Database is the catalog named in the connection string, the same
                    ' name SaveExpenseEntryData takes from InitialCatalog for its folder.
                    sFolder = Path.Combine(sFolder, cnGlobal.Database)
                Else
                    pBaseUrl = sHost
                End If
            End If
        End If
        ' GetAttachementFilePath receives the linked file ID, the connection and sFolder. An empty
        ' or Nothing result returns the text "No file path saved in database" as the stream.
        sFilePath = GetAttachementFilePath(pLinkedFileID, cnGlobal, sFolder)
        If Not String.IsNullOrEmpty(sFilePath) Then
            Dim fi As New FileInfo(sFilePath)
            ' A missing file, a missing path and read errors all come back as short ISO-8859-1
            ' text streams rather than faults, so a caller must inspect the content to tell an
            ' error from a file.
            If Not fi.Exists Then
                Dim ENC As System.Text.Encoding
                ENC = System.Text.Encoding.GetEncoding("ISO-8859-1")
                Dim abData() As Byte

                abData = ENC.GetBytes("File not found")

                Return New MemoryStream(abData)
            End If
            Dim strm As Stream
            Try
                ' Every file is sent with the image/jpeg content type, whatever its actual format.
                WebOperationContext.Current.OutgoingResponse.ContentType = "image/jpeg"
                Dim fs As New FileStream(sFilePath, FileMode.Open)
                ' The file is read whole into memory. CType to Integer throws for a file longer
                ' than Integer.MaxValue bytes, and the catch turns that into an error stream.
                Dim bytesToRead As Integer = CType(fs.Length, Integer)

                ' Set the content length for the response. 
                WebOperationContext.Current.OutgoingResponse.ContentLength = bytesToRead

                ' Read the bytes.
                Dim iReadBytes As Integer
                ' The buffer is sized to the file length, the same count set as the response
                ' ContentLength above.
                Dim data() As Byte = New [Byte](bytesToRead - 1) {}
                Dim index As Integer = 0
                While (iReadBytes = fs.Read(data, index, bytesToRead - index)) > 0
                    index += iReadBytes
                End While
                fs.Close()
                strm = New MemoryStream(data)
            Catch ex As Exception
                Dim sInnerMessage As String = String.Empty
                If ex.InnerException IsNot Nothing Then sInnerMessage = ex.InnerException.Message
                ' When there is an inner exception, its message follows " ---IE ---" in the error
                ' text.
                strm = New MemoryStream(System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes("Error " & ex.Message & Environment.NewLine & " ---IE ---" & sInnerMessage))
            End Try
            Return strm
        Else
            Dim ENC As System.Text.Encoding
            ENC = System.Text.Encoding.GetEncoding("ISO-8859-1")
            Dim abData() As Byte

            abData = ENC.GetBytes("No file path saved in database")
            Return New MemoryStream(abData)
        End If
    End Function

    ''' <summary>
    ''' Returns information about a specific Expense given its ID
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pEmployeeID">OnlineEmailID of the Employee we are returning the ExpenseEntry for</param>
    ''' <param name="plinkedRecordID">ID of the Expense Entry for which the file is linked to</param>
    ''' <returns>List<LinkedFile></returns>
    Public Function GetLinkedFiles(pTokenID As String, pEmployeeID As String, plinkedRecordID As String) As List(Of LinkedFile) Implements IAOOService.GetLinkedFiles
        Dim dt As DataTable = New DataTable()
        Dim Row As LinkedFile
        Dim LinkedFileList As List(Of LinkedFile) = New List(Of LinkedFile)
        Dim sFolder As String = String.Empty
        ' The token is handled as in the other methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        Dim sSQL As String
        If cnGlobal.State = ConnectionState.Open Then
            Dim linkedRecordGuid As Guid
            ' A plinkedRecordID that does not parse leaves linkedRecordGuid as Guid.Empty, and the
            ' query then searches for that value.
            Guid.TryParse(plinkedRecordID, linkedRecordGuid)
            ' Only entries with flag_receipt set to 1 and a non-empty clc_display_receipt_attached
            ' are selected. The GUID is written in braces, a text form SQL Server accepts for
            ' uniqueidentifier comparisons.
            sSQL = "SELECT time_expense_id, clc_display_receipt_attached FROM time_expense WHERE ISNULL(flag_receipt, 0) = 1 AND ISNULL(clc_display_receipt_attached, '') <> '' AND  time_expense_ID='{" & linkedRecordGuid.ToString() & "}'"
            ' gf_GetDataTableSQL runs the query on the open connection, and a Nothing result is
            ' treated like an empty table.
            dt = gf_GetDataTableSQL(sSQL, cnGlobal)
            If (Not (dt) Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    ' Attachments that gf_IsWebLink reports as links are left out. LinkedFileID is
                    ' the time entry's own ID, not a separate file ID.
                    If Not gf_IsWebLink(dr("clc_display_receipt_attached")) Then
                        Row = New LinkedFile()
                        Row.LinkedFileID = dr("time_expense_id").ToString()
                        Row.Description = dr("clc_display_receipt_attached").ToString()

                        LinkedFileList.Add(Row)
                    End If
                Next

                ' If every selected row was a web link, the list stays empty, with no message
                ' element at all.
                If LinkedFileList.Count > 0 Then LinkedFileList(0).Message = "Collection Retrieved Successfully"
            Else
                Row = New LinkedFile()
                Row.Message = "No Files Found"
                LinkedFileList.Add(Row)
            End If
        Else
            Row = New LinkedFile()
            Row.Message = "Authentication Failed"
            LinkedFileList.Add(Row)
        End If
        cnGlobal.Close()
        Return LinkedFileList
    End Function

    ''' <summary>
    ''' Returns the Version of the WCF Web Service
    ''' </summary>
    ''' <returns>IO.Stream (Bytes)</returns>
    Public Function GetVersion() As System.IO.Stream Implements IAOOService.GetVersion
        Dim ENC As System.Text.Encoding
        ENC = System.Text.Encoding.GetEncoding("ISO-8859-1")
        Dim abData() As Byte
        ' The version text comes from the file version resource of the executing assembly's file
        ' on disk, encoded as ISO-8859-1 bytes.
        abData = ENC.GetBytes(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion)
        Return New MemoryStream(abData)
    End Function

    ''' <summary>
    ''' Returns Global Settings of an AO Data File based on SettingIDs and DefaultValue
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <param name="pParamID">ID of the specific Global Setting to return</param>
    ''' <param name="pDefaultValue">The Default Value to be returned if the pParamID doesn't exist in the data file or is blank!</param>
    ''' <returns>List<ReturnStatus></returns>
    Public Function GetGlobalSettings(pTokenID As String, pParamID As String, pDefaultValue As String) As System.Collections.Generic.List(Of ReturnStatus) Implements IAOOService.GetGlobalSettings
        Dim ReturnList As New List(Of ReturnStatus)
        Dim ReturnStatus As New ReturnStatus
        ' The token is handled as in the other methods, with pDecode False.
        Dim sConnect As String = ValidateToken(pTokenID, False)
        Dim cnGlobal As SqlConnection = New SqlConnection(sConnect)
        Try
            cnGlobal.Open()
        Catch Ex As Exception
        End Try

        If cnGlobal.State = ConnectionState.Open Then
            ' GetSettings receives pDefaultValue together with the setting ID and the open
            ' connection.
            Dim sSettingValue As String = EvvaNex.GlobalProc.GetSettings(pParamID, pDefaultValue, cnGlobal)
            ' The result is always a one-element list with ID Guid.Empty. Message holds either the
            ' setting value or "Authentication Failed".
            ReturnStatus.ID = System.Guid.Empty
            ReturnStatus.Message = sSettingValue
        Else
            ReturnStatus.ID = System.Guid.Empty
            ReturnStatus.Message = "Authentication Failed"
        End If
        cnGlobal.Close()
        ReturnList.Add(ReturnStatus)
        Return ReturnList
    End Function

    ''' <summary>
    ''' Decrypts the Encrypted Token, which includes the DataFileAccess information and Creates a connection string
    ''' </summary>
    ''' <param name="pTokenID">Encrypted Token</param>
    ''' <returns>Returns SQLConnection String</returns>
    Private Function ValidateToken(pTokenID As String, Optional pDecode As Boolean = True) As String
        Dim server As String = String.Empty
        Dim serverFile As String = String.Empty
        Dim serverFilePass As String
        Dim tokenArray As String()
        Dim serverFileUser As String = String.Empty
        serverFilePass = String.Empty
        Try
            ' ValidateUser passes pDecode True, because it hands over the URL-encoded string it
            ' has just built. The data methods pass False and split the token as received.
            If pDecode Then
                pTokenID = System.Web.HttpUtility.UrlDecode(pTokenID, System.Text.Encoding.UTF8)
            End If
            ' The token is split on the two-character "|]" separator, and the first four parts are
            ' decrypted as server, data file, user and password. Further parts, such as the
            ' security values added at login, are ignored. Example: "S|]F|]U|]P|]1|]..." gives
            ' Data Source from S, Initial Catalog from F, User ID from U and Password from P, each
            ' after DecryptData.
            tokenArray = pTokenID.Split(New String() {"|]"}, System.StringSplitOptions.None)

            server = EvvaNex.Encryption.DecryptData(tokenArray(0))
            serverFile = EvvaNex.Encryption.DecryptData(tokenArray(1))
            serverFileUser = EvvaNex.Encryption.DecryptData(tokenArray(2))
            serverFilePass = EvvaNex.Encryption.DecryptData(tokenArray(3))
            ' As a side effect, every token check reloads maxNumberOfRecords from the
            ' NumberOfRecords setting. The reload is skipped when splitting or decryption throws
            ' first.
            maxNumberOfRecords = My.MySettings.Default.NumberOfRecords
        Catch Ex As Exception
        End Try

        ' Errors are discarded, so the values read before a failure are kept and the rest stay
        ' empty. The returned string always has all four keys and then fails to open. Example: a
        ' token "S|]F" keeps server and data file, leaves user and password empty, and ends in
        ' "Authentication Failed" for the caller.
        Return "Data Source=" & server & ";Initial Catalog=" & serverFile & ";User ID=" & serverFileUser & ";Password=" & serverFilePass & ";"

    End Function

    ''' <summary>
    ''' Builds a three-element array, indexes 0 to 2, in which only index 0 is filled, with the time
    ''' slips security string. isSecurityOn is forced to True and passed back by reference, so the
    ''' default-settings branch does not run. Any exception returns Nothing instead of an array.
    ''' </summary>
    Private Function GetSecurityArray(ByVal cnGlobal As SqlConnection, ByVal sEmpID As String, ByRef isSecurityOn As Boolean) As String()
        Try
            Dim sSecurityArray_Local(2) As String
            isSecurityOn = True

            Dim sSecurity As String
            Dim sExpenseSlipsSecurity As String

            If isSecurityOn Then
                sSecurity = EvvaNex.GlobalProc.getTimeSlipsSecurity(sEmpID, cnGlobal)
                sExpenseSlipsSecurity = EvvaNex.GlobalProc.getExpenseSlipsSecurity(sEmpID, cnGlobal)
            Else
                sSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.TimeSlips)
                sExpenseSlipsSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.Expense)
            End If
            sSecurityArray_Local(0) = sSecurity

            Return sSecurityArray_Local
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the time slips security string for sEmpID as a single string. isSecurityOn is forced
    ''' to True, so the value always comes from the database, and any exception returns Nothing.
    ''' </summary>
    Private Function GetTESecurityArray(cnGlobal As SqlConnection, ByVal sEmpID As String, ByRef isSecurityOn As Boolean) As String
        Try
            isSecurityOn = True

            Dim sSecurity As String

            If isSecurityOn Then
                sSecurity = EvvaNex.GlobalProc.getTimeSlipsSecurity(sEmpID, cnGlobal)
            Else
                sSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.TimeSlips)
            End If
            Return sSecurity
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the expense slips security string for sEmpID as a single string. The flag is forced
    ''' to True, so the database value is used, and any exception returns Nothing.
    ''' </summary>
    Private Function GetELSecurityArray(ByVal cnGlobal As SqlConnection, ByVal sEmpID As String, ByRef isSecurityOn As Boolean) As String
        Try
            isSecurityOn = True

            Dim sExpenseSlipsSecurity As String

            If isSecurityOn Then
                sExpenseSlipsSecurity = EvvaNex.GlobalProc.getExpenseSlipsSecurity(sEmpID, cnGlobal)
            Else
                sExpenseSlipsSecurity = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.Expense)
            End If

            Return sExpenseSlipsSecurity
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other security helpers, this one takes the flag from CheckIsSecurityOn for the
    ''' data file. When security is off, the default Main settings are returned instead of the
    ''' employee's own. The flag is passed back by reference, and any exception returns Nothing.
    ''' </summary>
    Private Function GetMainSecurityArray(cnGlobal As SqlConnection, ByVal sEmpID As String, ByRef isSecurityOn As Boolean) As String
        Try
            Dim sSecurityArray As String

            isSecurityOn = EvvaNex.GlobalProc.CheckIsSecurityOn(cnGlobal)

            If isSecurityOn Then
                sSecurityArray = EvvaNex.GlobalProc.getMainSecurity(sEmpID, cnGlobal)
            Else
                sSecurityArray = EvvaNex.GlobalProc.getDefaultSecuritySettings(EvvaNex.GlobalProc.SecurityType.Main)
            End If

            Return sSecurityArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads VersionNum from the first row of Miscellaneous and returns its first two characters as
    ''' a number. The result is 14 when the connection is not open. Example: a stored "1504" gives
    ''' 15. If those two characters do not parse, TryParse leaves VersionNum at 0, not 14.
    ''' </summary>
    Private Function getWebSuiteVersion(ByVal cnGlobal As SqlConnection) As Integer
        Dim MyCommand As SqlCommand = New SqlCommand()

        Dim strSelectCmd As String

        Dim VersionNum As Integer = 14
        If (cnGlobal.State = ConnectionState.Open) Then

            With MyCommand

                .Connection = cnGlobal
                .CommandType = CommandType.Text
            End With

            strSelectCmd = "SELECT VersionNum FROM Miscellaneous;"

            Dim version As String
            With MyCommand

                .CommandText = strSelectCmd
                version = MyCommand.ExecuteScalar()
                version = version.Substring(0, 2)

            End With

            If (String.IsNullOrEmpty(version)) Then
                VersionNum = 14
            Else
                Integer.TryParse(version, VersionNum)
            End If


        End If
        MyCommand = Nothing

        Return VersionNum
    End Function

    ''' <summary>
    ''' Normalises a client date to midnight. Times from 13:00:00 onward round up to the next day,
    ''' and earlier times round down to the same day. Only hours, minutes and seconds are removed,
    ''' so milliseconds remain and Kind is unchanged.
    ''' </summary>
    Private Function fp_ConvertToSourceDate(ByVal pDateTime As DateTime) As DateTime
        Dim dtFinalDate As DateTime = pDateTime
        If dtFinalDate.Hour > 12 Then
            ' AddDays keeps the clock time, so subtracting the current Hour, Minute and Second
            ' afterwards lands on midnight of the next day. Example: 14:30:15 becomes the next day
            ' at 00:00:00, while 12:45:00 becomes the same day at 00:00:00.
            dtFinalDate = dtFinalDate.AddDays(1)
            dtFinalDate = dtFinalDate.AddHours(-1 * dtFinalDate.Hour)
            dtFinalDate = dtFinalDate.AddMinutes(-1 * dtFinalDate.Minute)
            dtFinalDate = dtFinalDate.AddSeconds(-1 * dtFinalDate.Second)
        Else
            dtFinalDate = dtFinalDate.AddHours(-1 * dtFinalDate.Hour)
            dtFinalDate = dtFinalDate.AddMinutes(-1 * dtFinalDate.Minute)
            dtFinalDate = dtFinalDate.AddSeconds(-1 * dtFinalDate.Second)
        End If
        Return dtFinalDate
    End Function

End Class
