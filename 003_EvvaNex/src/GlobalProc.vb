' Serves as an ASP.NET HTTP module and as a shared helper class for database lookups, security
' strings, INI and RTF reading, and document paths. Most public functions forward unchanged to gf_
' helpers reached through the imported module. The security functions all produce pipe-separated
' strings of 0/1 flags, one flag per privilege in a fixed order. Callers then read those strings
' by position, so a flag's place in the string is its meaning. Database access always goes through
' a SqlConnection the caller supplies. Values placed into SQL text are escaped by doubling single
' quotes.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Imports EvvaNex.mdlGlobal
Public Class GlobalProc
    Implements System.Web.IHttpModule
    ''' <summary>
    ''' Declared WithEvents so that assigning it in Init attaches the Handles clause of OnLogRequest
    ''' to the application's LogRequest event.
    ''' </summary>
    Private WithEvents _context As HttpApplication
    Public Shared maxNumberOfRecords As String

    ''' <summary>Security areas; the values are the module IDs getDefaultSecuritySettings takes.</summary>
    Public Enum SecurityType
        Main = 0
        Expense = 8
        ExpenseReimbusment = 9
        TimeSlips = 10
    End Enum

    ''' <summary>
    ''' ANSI Win32 INI reader. VB Declare marshals the ByVal String buffer so that the text written
    ''' by the API comes back into the caller's variable, which ff_GetSettings relies on.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub

    ''' <summary>
    ''' Keeping the application reference is the only wiring needed, because the WithEvents field
    ''' hooks its events on assignment.
    ''' </summary>
    Public Sub Init(ByVal context As HttpApplication) Implements IHttpModule.Init
        _context = context
    End Sub

    Public Sub OnLogRequest(ByVal source As Object, ByVal e As EventArgs) Handles _context.LogRequest
    End Sub

    ''' <summary>
    ''' If Fill throws, the exception is passed on to the caller.
    ''' </summary>
    Public Shared Function gf_GetDataTableSQL(ByVal pSQL As String, ByRef pConn As SqlConnection) As DataTable
        ' Declared outside the Try so that the Finally block can dispose the adapter after both a
        ' normal return and a rethrow.
        Dim cmd As SqlDataAdapter = Nothing
        Try
            Dim objDT As New DataTable
            cmd = New SqlDataAdapter(pSQL, pConn)

            ' BeginLoadData suspends notifications, index upkeep and constraint checks while Fill
            ' adds rows. EndLoadData restores them and checks constraints once at the end.
            objDT.BeginLoadData()
            cmd.Fill(objDT)
            objDT.EndLoadData()
            Return objDT
        Catch ex As Exception
            Throw
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' This and the later one-line functions forward their arguments unchanged to same-named
    ''' helpers, giving callers access through GlobalProc.
    ''' </summary>
    Public Shared Function CheckIsSecurityOn(ByVal objConn As SqlConnection) As Boolean
        Return isSecurityOn(objConn)
    End Function
    Public Shared Function getTimeSlipsSecurity(ByVal UserID As String, ByVal objConn As SqlConnection) As String
        Dim strSQL As String
        Dim ReturnString As String = ""
        Dim objDT As DataTable
        Dim errMsg As String

        ' Rows are ordered by privilege code so that each flag keeps a stable position in the
        ' returned string.
        strSQL = "SELECT  SP.code,SPC.name, ISNULL(is_allowed, 0) as is_allowed  FROM user_security_privilege USP " _
                 + "INNER JOIN security_privilege SP ON  USP.security_privilege_id = SP.security_privilege_id " _
                 + "INNER JOIN  security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id " _
                 + "INNER JOIN user_table UT ON UT.user_id = USP.user_id " _
                 + "WHERE UT.user_id = '" & Replace(UserID, "'", "''") & "' AND SPC.name = 'Time & Expense' ORDER BY SPC.name, SP.code ASC"
        Try
            objDT = gf_GetDataTable(strSQL, objConn)
            ' Any result other than exactly 25 rows is treated as no privileges. A null or short
            ' table yields 25 "0|" entries, so callers indexing positions 0 to 24 still find a
            ' value.
            If objDT Is Nothing OrElse objDT.Rows.Count <> 25 Then
                For i = 0 To 24
                    ReturnString += "0|"
                Next
            Else
                For i As Integer = 0 To objDT.Rows.Count - 1
                    ' Each flag is followed by a pipe, so 25 rows give a string such as
                    ' "1|0|1|...|" with a trailing separator.
                    ReturnString += objDT.Rows(i)("is_allowed").ToString() + "|"
                Next i
            End If
        Catch ex As Exception
            ' On an exception the exception is passed on to the caller.
            errMsg = ex.Message + vbCrLf + "(" + ex.StackTrace + ")" + vbCrLf
            ReturnString = String.Empty
            Throw
        End Try

        Return ReturnString
    End Function
    Public Shared Function getExpenseSlipsSecurity(ByVal UserID As String, ByVal objConn As SqlConnection) As String
        Dim strSQL As String
        Dim ReturnString As String = ""
        Dim objDT As DataTable
        Dim errMsg As String

        ' Uses the same query and the same 25-row rule as getTimeSlipsSecurity, so both functions
        ' return the same flags for a given user.
        strSQL = "SELECT  SP.code,SPC.name, ISNULL(is_allowed, 0) as is_allowed  FROM user_security_privilege USP " _
                 + "INNER JOIN security_privilege SP ON  USP.security_privilege_id = SP.security_privilege_id " _
                 + "INNER JOIN  security_privilege_category SPC ON SP.security_privilege_category_id = SPC.security_privilege_category_id " _
                 + "INNER JOIN user_table UT ON UT.user_id = USP.user_id " _
                 + "WHERE UT.user_id = '" & Replace(UserID, "'", "''") & "' AND SPC.name = 'Time & Expense' ORDER BY SPC.name, SP.code ASC"
        Try
            objDT = gf_GetDataTable(strSQL, objConn)
            If objDT Is Nothing OrElse objDT.Rows.Count <> 25 Then
                For i = 0 To 24
                    ReturnString += "0|"
                Next
            Else
                For i As Integer = 0 To objDT.Rows.Count - 1
                    ReturnString += objDT.Rows(i)("is_allowed").ToString() + "|"
                Next i
            End If
        Catch ex As Exception
            errMsg = ex.Message + vbCrLf + "(" + ex.StackTrace + ")" + vbCrLf
            ReturnString = String.Empty
            Throw
        End Try

        Return ReturnString
    End Function
    Public Shared Function getMainSecurity(ByVal UserID As String, ByVal objConn As SqlConnection) As String
        Dim ReturnString As String = String.Empty
        Dim userCategory As String
        ' Assigning 0 to this String variable stores "0", which is the category value passed to
        ' gf_getSecuritySettings.
        userCategory = 0
        Dim moduleStr As String = ""
        Call gf_getSecuritySettings(userCategory, UserID, ReturnString, moduleStr, objConn, False)


        ' A trailing pipe ensures that an empty last entry also appears as "||" and is filled by
        ' the replacements below.
        If Not ReturnString.EndsWith("|") Then
            ReturnString += "|"
        End If
        'Add additional security settings 
        ReturnString = ReturnString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' When the string opens with a pipe, Mid drops both the first and the last character.
        ' "|0|1|" becomes "0|1", so an empty first entry is removed rather than set to 1.
        If Left(ReturnString, 1) = "|" Then
            ReturnString = Mid(ReturnString, 2, ReturnString.Length - 2)
        End If

        Return ReturnString
    End Function
    Public Shared Function getDefaultSecuritySettings(ByVal moduleID As Integer) As String
        ' Modules Expense and TimeSlips allow all 29 privileges. Any other moduleID falls through and returns
        ' Nothing.
        Select Case moduleID
            Case SecurityType.Expense
                Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
            Case SecurityType.TimeSlips
                Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
        End Select
    End Function
    Public Shared Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
        Dim strTemp As String
        ' A 255-character buffer of null characters receives the value. The API writes at most
        ' Len(strTemp) characters, including its terminator.
        strTemp = New String(Chr(0), 255)
        Dim sDefault As String = ""
        Dim lLength As Integer
        ' An empty default means a missing section or key leaves the buffer holding only null
        ' characters.
        lLength = GetPrivateProfileString(AppName, KeyName, sDefault, strTemp, Len(strTemp), filename)
        strTemp = mdlGlobal.MyTrim(strTemp)
        Return strTemp
    End Function
    Public Shared Function BQDecrypt(ByVal StringPassed As String) As String
        Return DoDecrypt(StringPassed)
    End Function
    Public Shared Function IsWebUser(ByRef UID As String, ByVal ProdCode As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As System.Data.SqlClient.SqlConnection) As Boolean
        Return gf_IsWebUser(UID, ProdCode, RtnStatusMsg, cnGlobal)
    End Function
    Public Shared Function IsValidBQPassword(UID As String, PWD As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As System.Data.SqlClient.SqlConnection) As Boolean
        Return gf_IsValidBQPassword(UID, PWD, RtnStatusMsg, cnGlobal)
    End Function
    Public Shared Function GetAttachementFilePath(ByVal pLinkedFileID As String, ByVal cnGlobal As SqlConnection, Optional ByVal pOnlineUploadPath As String = "") As String
        Return gf_GetAttachementFilePath(pLinkedFileID, cnGlobal, pOnlineUploadPath)
    End Function
    Public Shared Function ExecuteQuery(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As Integer
        Return gf_ExecuteQuery(pString, pCN)
    End Function
    Public Shared Function ExecuteQueryScalar(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As String
        Return gf_ExecuteQueryScalar(pString, pCN)
    End Function
    Public Shared Function GetDataTable(ByVal pString As String, Optional ByRef pCN As SqlConnection = Nothing) As DataTable
        Return gf_GetDataTable(pString, pCN)
    End Function
    Public Shared Function UpdateTEELFromLinkedFiles(ByVal psLinkedID As String, ByVal pFileName As String, ByVal psEntryType As String, ByVal cnGlobal As System.Data.SqlClient.SqlConnection) As Boolean
        Return gf_UpdateTEELFromLinkedFiles(psLinkedID, pFileName, psEntryType, cnGlobal)
    End Function
    Public Shared Function GetSettings(ByVal sParamName As String, ByVal sDefaultValue As String, ByVal cnGlobal As SqlConnection) As String
        Return gf_GetSettings(sParamName, sDefaultValue, cnGlobal)
    End Function

    ''' <summary>
    ''' Strips the RTF (Rich Text) formatting from the text and returns the plain text.
    ''' </summary>
    ''' <param name="sRTF">RTF to be converted to Text.</param>
    ''' <returns>Plain Text</returns>
    Public Shared Function CRTF2Text(ByVal sRTF As String) As String
        ' RTF group depth. Only text at depth 1, directly inside the outermost braces, is
        ' collected. Nested groups such as font and color tables are skipped.
        If sRTF = "" Then Return ""

        Dim sResult As String
        Dim sChar As String = String.Empty
        Dim sResultNoFormatting As String = String.Empty
        Dim iRTFLength As Int32
        Dim iIndex As Int16
        Dim iCounter As Integer
        iRTFLength = sRTF.Length
        For iCounter = 1 To iRTFLength
            sChar = Mid(sRTF, iCounter, 1)
            If sChar = "}" Then
                iIndex += -1
            ElseIf sChar = "{" Then
                iIndex += 1
            ElseIf iIndex = 1 Then
                ' CR and LF in the source are layout only and are dropped. Real line breaks come
                ' from \par.
                Dim bKeepChars As Boolean = Not (sChar Like "[" & vbCr & vbLf & "]")
                If sChar = "\" Then 'keyword
                    ' Matches \par followed by a backslash, space or CR. The counter moves to the
                    ' delimiter after "par", and the loop's Next steps past it. The CR kept here
                    ' survives because bKeepChars was set while sChar was still the backslash.
                    If Mid(sRTF, iCounter, 5) Like "\par[\ " & vbCr & "]" Then
                        sChar = vbCr
                        iCounter += 3
                        If Mid(sRTF, iCounter, 1) <> "\" Then
                            iCounter += 1
                        End If
                    ElseIf Mid(sRTF, iCounter, 2) Like "\'" Then
                        sChar = Mid(sRTF, iCounter + 2, 2)
                        Dim unCode As Integer = Convert.ToInt32(sChar, 16)
                        sChar = Convert.ToChar(unCode)
                        iCounter += 3
                    Else
                        iCounter += 1
                        sChar = Mid(sRTF, iCounter, 1)
                        ' An escaped \, { or } is literal text and is kept. Any other control word
                        ' is skipped up to a delimiter or the end of the input.
                        bKeepChars = sChar Like "[\{}]" 'keyword delimeter characters
                        If Not bKeepChars Then
                            Do Until iCounter = iRTFLength Or (sChar Like "[\{} " & vbCr & "]")
                                iCounter += 1
                                sChar = Mid(sRTF, iCounter, 1)
                            Loop
                        End If
                    End If
                End If
                If bKeepChars Then
                    sResultNoFormatting &= sChar
                ElseIf sChar Like "[\{}]" Then 'fixes when there are parameters after keyword
                    ' The control word ended on a brace or backslash. Stepping back lets the next
                    ' pass treat that character as structure, while a space delimiter is simply
                    ' consumed.
                    iCounter += -1
                End If
            End If
        Next
        ' Input with no depth-1 text, such as plain text without braces, is returned unchanged.
        If sResultNoFormatting = "" Then
            sResult = sRTF
        Else
            sResult = sResultNoFormatting.Trim()
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' Converts a US number string to the user's current culture format
    ''' </summary>
    Public Shared Function gf_ConvertUSNumToGlobalDecimal(ByVal pUSNumberValue As String) As String
        Return ConvertUSNumToGlobalDecimal(pUSNumberValue)
    End Function
    ''' <summary>
    ''' Returns the bool value of a particular bit in a security string
    ''' </summary>
    Public Shared Function gf_GetSecurityElement(ByVal sSecurity As String, ByVal sBitIndex As Integer, Optional iSecurityMaxLength As Integer = 100) As Boolean
        Return GetSecurityElement(sSecurity, sBitIndex, iSecurityMaxLength)
    End Function
    ''' <summary>
    ''' verifies if a link specified in parameter is a file path or a weblink
    ''' </summary>
    Public Shared Function gf_IsWebLink(ByVal pLink As String) As Boolean
        If pLink.StartsWith("http://") Or
           pLink.StartsWith("https://") Or
           pLink.StartsWith("ftp://") Or
           pLink.StartsWith("sftp://") Or
           pLink.StartsWith("smb://") Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Gets the project folder path
    ''' </summary>
    Public Shared Function get_DocumentPath(ByVal projectid As String, ByVal _conn As SqlClient.SqlConnection) As String
        Dim projectPath As String
        Try
            Dim folderPath As String
            Dim docPath As String = ""
            Dim sSQL As String
            folderPath = ""

            ' A path stored on the project itself wins, but only if that folder exists on disk.
            ' Otherwise the function returns Nothing without falling back to the preferences path.
            sSQL = "SELECT ISNULL(project_folder_path,'')AS project_folder_path From project WHERE project_id = '" & Replace(projectid, "'", "''") & "';"
            folderPath = gf_ExecuteQueryScalar(sSQL, _conn)

            If (folderPath <> "") Then
                If (System.IO.Directory.Exists(folderPath)) Then
                    projectPath = folderPath & "" & "\"
                Else
                    projectPath = Nothing
                End If
            Else
                sSQL = "SELECT doc_link_path_win FROM [preferences] WHERE ol_client_id = 1;"
                docPath = gf_ExecuteQueryScalar(sSQL, _conn)

                If docPath = "" Then
                    projectPath = Nothing
                    ' Exit Function returns the function's own implicit value, which is Nothing
                    ' here.
                    Exit Function
                End If

                ' A separator is added only when missing, so "D:\Docs" and "D:\Docs\" both lead to
                ' one separator before "Storage".
                If Not docPath.EndsWith("\") And Not docPath.EndsWith("/") Then
                    docPath = docPath & "/"
                End If

                docPath = docPath & "Storage" & "/" & "Project Docs" & "/"

                If docPath <> "" Then
                    sSQL = "SELECT folder FROM [project] WHERE project_id='" + Replace(projectid, "'", "''") + "';"
                    Dim folderName As String = gf_ExecuteQueryScalar(sSQL, _conn)
                    If folderName = "" Then
                        projectPath = Nothing
                        Exit Function
                    End If
                    'get the project folder path
                    folderPath = docPath & gf_ExecuteQueryScalar(sSQL, _conn) & "/"

                    'put the project folder path & docpath in one string
                    'and separate them by "^"
                    folderPath = folderPath & "^" & docPath

                    'Split the value by the char "^" into an array of strings
                    Dim strarr() As String = folderPath.Split("^"c)


                    ' Forward slashes become backslashes. The example above becomes
                    ' "D:\Docs\Storage\Project Docs\P100\".
                    projectPath = strarr(0).Replace("/", "\")
                Else
                    docPath = ""
                    Return docPath
                End If

            End If
        Catch ex As Exception
            ' Any exception in the lookups or the disk check gives an empty string, which differs
            ' from the Nothing returned for a missing folder.
            projectPath = ""
        End Try
        Return projectPath
    End Function
End Class
