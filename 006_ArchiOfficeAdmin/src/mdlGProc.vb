Imports System.IO
Imports System.Management
Imports System.Web
Imports System.Text
Imports System.Security.AccessControl
Imports ArchiOffice2015NewDB.ArchiOffice

Public Module mdlGProc

    Public gs_lastDraftInvNum As String
    Public gs_LastInvNum As String

    Public Const gc_PatchUpdateURL As String = "http://updates.vendor.example/UserService/AO2015Updates.txt"

    Public gb_CheckEmpty As Boolean = False
    Public gi_AutoProjectID As Int16 = 0
    Public gs_LastProjectID As String = ""

    Public AutoProjectID As Boolean = False
    Public gs_ProductMode As String = "ArchiOffice"

    'added public function to decrypt string v7.21
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        ' Decrypts a gf_crypt cipher text with the module's fixed key, then re-encrypts the plain
        ' text and decrypts that again, returning the plain text once the second decryption
        ' matches it. Decryption itself is deterministic, so SavedString is the same on every
        ' pass; only the re-encryption changes, because gf_crypt draws a new random seed each
        ' time. After 101 passes without a match, the decrypted text is returned anyway. A Nothing
        ' input is treated as "".
        Dim counter As Integer
        Dim StringReturned, String2, SavedString As String

        If StringPassed Is Nothing Then StringPassed = ""
        StringReturned = ""
        SavedString = ""
        counter = 0
        Do
            ' Chr(0) characters are stripped from each gf_crypt result, so the returned plain text
            ' never contains them and the round-trip comparison ignores them.
            SavedString = gf_crypt("D", "BRINOMEX", StringPassed) 'v7.2b remove trailing null chars
            SavedString = SavedString.Replace(vbNullChar, "")
            StringReturned = gf_crypt("E", "BRINOMEX", SavedString) 'v7.2b remove trailing null chars
            StringReturned = StringReturned.Replace(vbNullChar, "")
            If SavedString = gf_crypt("D", "BRINOMEX", StringReturned) Then
                DoDecrypt = SavedString
                Return DoDecrypt
            End If
            counter = counter + 1
        Loop Until counter >= 101
        DoDecrypt = SavedString
    End Function

    'added public function to Encrypt string v7.21
    Public Function DoEncrypt(ByVal StringPassed As String) As String
        ' Encrypts StringPassed with gf_crypt and the fixed key, keeping a result only when
        ' decrypting it gives back exactly StringPassed. Each pass draws a new random seed inside
        ' gf_crypt, so a failed pass is retried with different cipher text, up to 101 times. If no
        ' pass round-trips, the cipher text from the last pass is returned. A Nothing input is
        ' encrypted as "".
        Dim counter As Integer
        Dim StringReturned, String2 As String

        If StringPassed Is Nothing Then StringPassed = ""
        StringReturned = ""
        String2 = ""
        counter = 0
        Do
            StringReturned = gf_crypt("E", "BRINOMEX", StringPassed) 'v7.2b remove trailing null chars
            StringReturned = StringReturned.Replace(vbNullChar, "")
            String2 = gf_crypt("D", "BRINOMEX", StringReturned) 'v7.2b remove trailing null chars
            String2 = String2.Replace(vbNullChar, "")
            ' The comparison is made against the untouched input. An input that itself contains
            ' Chr(0) therefore never matches after the stripping above and always ends with the
            ' last attempt's result.
            If String2 = StringPassed Then
                DoEncrypt = StringReturned
                Return DoEncrypt
            End If
            counter = counter + 1
        Loop Until counter >= 101
        DoEncrypt = StringReturned
    End Function

    'added function for encryption v7.21
    Public Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        ' A two-way character cipher: Action "E" encrypts and any other value decrypts. The cipher
        ' text is hex: first the seed byte p, then one hex pair per input character. Each
        ' character is shifted by p modulo 255 and XORed with the next key character, with the key
        ' repeating cyclically. The resulting byte becomes p for the next character, so each
        ' output depends on all earlier ones. Key must be non-empty, because Asc of an empty Mid
        ' result raises an error.
        Dim w, e, ch, t, y, p, h As Short
        Dim KeyLen As Short
        Dim i As Short
        Dim R As String
        R = ""
        gf_crypt = ""

        KeyLen = Key.Length 'only assigment to avoid calling "len" too many times

        If Action = "E" Then
            Randomize()

            ' Randomize reseeds from the system timer, so encrypting the same text twice normally
            ' gives different cipher text. The seed is written first as hex so that decryption can
            ' recover it.
            p = Rnd() * 10000 Mod 255 + 1 : R = Hex(p)

            ' With seed p = 20 (hex "14"), input "A" (code 65) and a key character of code 3: w =
            ' (65 + 20) Mod 255 = 85, and 85 Xor 3 = 86 (hex "56"), so the result is "1456".
            For i = 1 To Len(Src)
                w = (Asc(Mid(Src, i, 1)) + p) Mod 255
                ' h is zero on entry, so the first character uses key position 1. After the last
                ' key character the index wraps back to 1.
                If h < KeyLen Then h = h + 1 Else h = 1

                w = w Xor Asc(Mid(Key, h, 1)) : R = R + Hex(w)
                p = w
            Next
        Else
            ' Decryption reads the seed from the first two hex digits, then walks the rest two
            ' digits at a time. It reverses the encryption steps in the opposite order: first XOR
            ' with the same key character, then undo the shift.
            p = Val("&H" & Left(Src, 2))
            For i = 3 To Len(Src) Step 2
                w = Val("&H" & Trim(Mid(Src, i, 2)))
                If h < KeyLen Then h = h + 1 Else h = 1

                ch = w Xor Asc(Mid(Key, h, 1))
                ' Undoes the Mod 255 wrap. Continuing the example, 86 Xor 3 = 85, which is above p
                ' = 20, so 85 - 20 = 65 gives "A". A character of code 250 encrypted with p = 10
                ' wraps to 5; since 5 <= 10, the decoder computes 255 + 5 - 10 = 250.
                If ch <= p Then ch = 255 + ch - p Else ch = ch - p

                ' p takes the cipher byte, not the plain one, which matches the chaining used by
                ' the encryption branch.
                R = R & Chr(ch) : p = w
            Next
        End If
        gf_crypt = R

    End Function

    'added function to cleanup text "'" character v7.21
    Public Function gf_CleanString(ByVal sInput As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal; for example
        ' O'Neil becomes O''Neil. Other characters pass through unchanged, and an empty or Nothing
        ' input gives "".
        Dim lLenth As Integer
        Dim sTmp As String = String.Empty

        For lLenth = 1 To Len(sInput)
            If Mid(sInput, lLenth, 1) = "'" Then
                sTmp = sTmp & "''"
            Else
                sTmp = sTmp & Mid(sInput, lLenth, 1)
            End If
        Next lLenth
        gf_CleanString = sTmp
    End Function

    ''' <summary>
    ''' Runs a single-value query on pCN and returns the first column of the first row as text, so a
    ''' count of 5 comes back as "5". A blank statement, a NULL or missing result, and any
    ''' SqlException all come back as "", so a caller cannot tell "no value" apart from "query
    ''' failed". Exceptions of other types still propagate.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlClient.SqlConnection) As String
        '---------------------------------------------------------------------
        'purpose : use this function to get and return a string value
        '          given a sql statement passed to it. This is used to call
        '          queries that only return a value breifly like "select count(id) from ..."
        '---------------------------------------------------------------------
        If pString.Trim = String.Empty Then Return String.Empty
        Dim tmpCmd As New SqlClient.SqlCommand(pString, pCN)
        Try
            Dim returnObject As Object = tmpCmd.ExecuteScalar
            ' ExecuteScalar gives DBNull when the first column is NULL and Nothing when the query
            ' returns no rows; both are mapped to "".
            If IsDBNull(returnObject) Or returnObject Is Nothing Then
                returnObject = ""
            End If
            gf_ExecuteQueryScalar = returnObject

        Catch ex As SqlClient.SqlException
            Return String.Empty
        Finally
            tmpCmd = Nothing
        End Try
    End Function

    '------------------------------------------------------------------------------
    ' Procedure / Function : gf_GetDataTable
    ' Purpose               : Function to return DataTable with no of rows given
    '------------------------------------------------------------------------------
    Public Function gf_GetDataTable(ByRef pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
        ' Fills a DataTable named "WS" from SQL on pcnGlobal, returning either one page or the
        ' whole result. Pages are zero-based: page 2 with a page size of 25 skips 50 rows and
        ' returns rows 51 to 75. When GetAllRows is True, the paging arguments are ignored, and a
        ' positive maxRecords caps the row count from the start; zero or less means no cap. Any
        ' exception returns Nothing.
        Dim Data As New SqlClient.SqlDataAdapter(SQL, pcnGlobal)
        Dim strSrcLinesTable As String
        Dim Ds As New DataSet
        Dim Tb1 As New DataTable
        strSrcLinesTable = "WS"
        ' Converting to Integer before multiplying keeps the product of the two Short values from
        ' overflowing the Short range.
        Dim pStartRecord As Integer = CInt(pCurrentPage) * pPageSize
        Try
            Ds.EnforceConstraints = False
            If GetAllRows Then
                If maxRecords > 0 Then
                    Data.Fill(Ds, 0, maxRecords, strSrcLinesTable)
                Else
                    Data.Fill(Ds, strSrcLinesTable)
                End If
                Tb1 = Ds.Tables(strSrcLinesTable)
                Return Tb1
            End If
            Data.Fill(Ds, pStartRecord, pPageSize, strSrcLinesTable)

            Tb1 = Ds.Tables(strSrcLinesTable)
            Return Tb1
        Catch ex As Exception
            Return Nothing
        Finally
            Tb1.Dispose()
            Ds.Dispose()
            Data.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads one AOSTable value through the session's cnGlobal connection, so gp_cnGlobal must have
    ''' opened it earlier. The lookup name is KeyName alone when AppName is empty, otherwise AppName
    ''' &amp; "_" &amp; KeyName, so ("Invoice", "Prefix") looks up "Invoice_Prefix". A NULL, missing
    ''' or empty value falls back to pDefault, and the result is trimmed. Under On Error Resume Next
    ''' a failed query also leaves the result empty, so an error looks like a missing setting.
    ''' </summary>
    Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String, Optional ByVal pDefault As String = "", Optional ByVal pType As String = "String") As String
        ' Purpose : Get a setting value from the AOSTable
        On Error Resume Next
        Dim lConnection As SqlClient.SqlConnection = Nothing
        Dim tmpCmd As SqlClient.SqlCommand = Nothing
        Dim SQL As String = ""
        Dim ParamName As String = ""
        If AppName = "" Then
            ParamName = KeyName
        Else
            ParamName = AppName + "_" + KeyName
        End If
        SQL = "SELECT ParamValue FROM AOSTable WHERE ParamName = @ParamName;"
        tmpCmd = New SqlClient.SqlCommand(SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
        tmpCmd.Parameters.AddWithValue("@ParamName", ParamName & "")
        SQL = ""
        ' Appending "" turns a DBNull or Nothing scalar into an empty string instead of raising a
        ' conversion error.
        SQL = tmpCmd.ExecuteScalar & ""

        If SQL = "" And pDefault <> "" Then SQL = pDefault
        tmpCmd.Dispose()
        Return SQL.Trim
    End Function

    ''' <summary>
    ''' Inserts or updates one AOSTable row through the session's cnGlobal. It uses the same
    ''' AppName/KeyName naming as gf_GetSettings, so a value written here reads back there. It first
    ''' counts rows with that name, then issues an UPDATE when any exist and an INSERT otherwise. An
    ''' empty value is stored as NULL, which gf_GetSettings reads back as empty. Exceptions from the
    ''' count or the write reach the caller.
    ''' </summary>
    Public Function gf_WriteSettings(ByVal AppName As String, ByVal KeyName As String, ByVal value As String)
        Dim SQL As String = ""
        Dim tmpCmd As SqlClient.SqlCommand = Nothing
        Dim onlyCheck As Long ' quickie fix so that we can still check if Param Exists but not do full query for performance improvement
        Dim ParamName As String = ""
        onlyCheck = 0
        ParamName = ""
        If AppName = "" Then
            ParamName = KeyName
        Else
            ParamName = AppName & "_" & KeyName
        End If

        SQL = "SELECT Count(ParamName) FROM AOSTable WHERE ParamName = @ParamName;"
        tmpCmd = New SqlClient.SqlCommand(SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
        tmpCmd.Parameters.AddWithValue("@ParamName", ParamName & "")
        ' The count runs under On Error Resume Next only long enough to capture any exception,
        ' cancel the command and rethrow. A failed lookup therefore reaches the caller instead of
        ' leading to an INSERT decided on a count of zero.
        On Error Resume Next
        onlyCheck = tmpCmd.ExecuteScalar
        Dim checkEx As Exception = Nothing
        If Err.Number <> 0 Then checkEx = Err.GetException()
        tmpCmd.Cancel()
        Err.Clear()
        On Error GoTo 0
        If checkEx IsNot Nothing Then Throw checkEx

        ' When several rows share the name, the UPDATE changes all of them; the INSERT path runs
        ' only when none exist.
        If onlyCheck > 0 Then ' then we already have the Param Eg. LocalString in AOS table
            If value <> "" Then
                SQL = "UPDATE AOSTable SET ParamValue =@ParamValue WHERE ParamName = @ParamName"
                tmpCmd.Parameters.AddWithValue("@ParamValue", value)
            Else ' value is empty so just set to NULL
                SQL = "UPDATE AOSTable SET ParamValue = NULL WHERE ParamName = @ParamName"
            End If
        Else ' no record for LocalString in the AOS table then insert a value
            ' With an empty value, the INSERT still creates the row with a NULL value, so later
            ' writes for this name take the UPDATE path.
            If value <> "" Then
                SQL = "INSERT INTO AOSTable (ParamValue ,ParamName) VALUES (@ParamValue,@ParamName)"
                tmpCmd.Parameters.AddWithValue("@ParamValue", value)
            Else ' value is empty so just set to NULL
                SQL = "INSERT INTO AOSTable (ParamValue ,ParamName) VALUES ( NULL ,@ParamName)"
            End If
        End If


        ' The same command object is reused, so @ParamName from the count query is still attached.
        ' @ParamValue is added only for the statements that reference it.
        tmpCmd.CommandText = SQL
        tmpCmd.ExecuteNonQuery()
        tmpCmd = Nothing
    End Function


    'Add this function to execute given SQL string using connection. (To get current page records)
    Public Function gf_ExecuteQuery(ByRef pcnGlobal As SqlClient.SqlConnection, ByVal pString As String) As Integer

        ' Runs a non-query statement on pcnGlobal with a 60-second timeout and returns what
        ' ExecuteNonQuery returns, normally the number of rows affected. A blank statement returns
        ' -1 without running anything. Because of On Error Resume Next, a failing statement also
        ' leaves -1, the same value returned for statements other than INSERT, UPDATE and DELETE,
        ' so -1 alone does not signal failure.
        Dim ghCMD As SqlClient.SqlCommand
        Dim iReturnValue As Integer = -1

        If pString.Trim = "" Then Return iReturnValue

        On Error Resume Next

        ghCMD = New SqlClient.SqlCommand(pString, pcnGlobal)
        ghCMD.CommandTimeout = 60 'default was 40
        iReturnValue = ghCMD.ExecuteNonQuery
        ghCMD = Nothing

        Return iReturnValue

    End Function

    'CH1  Function Removed from clsGlobal and added here
    Public Function MakeUSDATE(ByVal inDate As Date) As String
        ' Formats the date as month/day/year without zero padding: month 3 and day 7 give "3/7/"
        ' followed by the year, whatever the server's regional settings. If any error is raised,
        ' the fixed text "01/01/100" is returned instead.
        On Error Resume Next
        MakeUSDATE = CStr(inDate.Month) & "/" & CStr(inDate.Day) & "/" & CStr(inDate.Year)
        If Err.Number <> 0 Then MakeUSDATE = "01/01/100"

    End Function

    'v6.2 Get Decimal Date
    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        ' Returns the date as its OLE Automation serial number in text form. The whole part counts
        ' days and the fraction is the time of day, so noon ends in ".5". CStr formats with the
        ' current culture; replacing a comma with a dot keeps the number usable as a numeric
        ' literal in SQL text where the culture uses a comma decimal separator.
        Dim ls_decimalDate As String = ""

        On Error Resume Next

        ls_decimalDate = CStr(pDate.ToOADate)
        'if the regional format uses ( , ) as decimal separator then use ( . ) instead
        ls_decimalDate = ls_decimalDate.Replace(",", ".")

        gf_GetDecimalDate = ls_decimalDate

    End Function

    'CH1 From clsGlobal from jobqueue
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As SqlClient.SqlConnection) As Short
        ' Deletes every row of ls_TableName whose ls_KeyName column equals ls_KeyValue. The value
        ' is passed as a parameter, while the table and column names go into the SQL text as
        ' given. Returns 1 without touching the database when the key is empty, and 0 after the
        ' statement runs. Failures propagate as exceptions.
        Dim Sql As String
        Dim tmpCmd As SqlClient.SqlCommand

        If ls_KeyValue = "" Then Return 1

        Sql = "DELETE FROM " & ls_TableName & " "
        Sql = Sql & "WHERE " & ls_KeyName & " = @KeyValue;"
        tmpCmd = New SqlClient.SqlCommand(Sql, pCN)
        tmpCmd.Parameters.AddWithValue("@KeyValue", ls_KeyValue)
        tmpCmd.ExecuteNonQuery()

        gf_DeleteRecord = 0

    End Function

    ''' <summary>
    ''' Works like the overload above, but shapes the key by ls_KeyType: a "GUID" key is wrapped in
    ''' braces, so a value x is sent as "{x}", while any other type is sent unchanged. For the JET
    ''' provider, the GUID goes into the SQL text as a {guid {...}} literal and no parameter is
    ''' added, because sParamValue stays Nothing. Returns 1 for an empty key and 0 after execution.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyType As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As SqlClient.SqlConnection) As Short
        Dim tmpCmd As SqlClient.SqlCommand
        Dim Sql As String
        Dim sParamValue As String = Nothing


        If ls_KeyValue = "" Then Return 1

        Sql = "DELETE FROM " & ls_TableName & " "
        Select Case ls_KeyType
            Case "GUID"
                If UCase(ls_DataProvider) = "JET" Then
                    Sql = Sql & "WHERE " & ls_KeyName & " = {guid {" & ls_KeyValue & "}};"
                Else
                    Sql = Sql & "WHERE " & ls_KeyName & " = @KeyValue;"
                    sParamValue = "{" & ls_KeyValue & "}"
                End If
            Case Else ' Integer and other key types
                Sql = Sql & "WHERE " & ls_KeyName & " = @KeyValue;"
                sParamValue = ls_KeyValue
        End Select

        tmpCmd = New SqlClient.SqlCommand(Sql, pCN)
        If sParamValue IsNot Nothing Then tmpCmd.Parameters.AddWithValue("@KeyValue", sParamValue)
        tmpCmd.ExecuteNonQuery()

        gf_DeleteRecord = 0

    End Function

    ''Creates HTML Code to display as a Error Page
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
        ' Builds a self-contained HTML block with inline styles and a table describing the current
        ' request: client address, user agent, URL, port, query string, server time and software,
        ' then the message, suggestion and an optional link. It reads HttpContext.Current, so it
        ' only works during a web request. Request values are HTML-encoded; pErrMessage,
        ' pErrSuggestion and pReturnPage are written as given, which lets callers such as
        ' gp_cnGlobal embed <BR> tags.
        Dim ls_HTMLErrMsg As New StringBuilder
        ' An empty suggestion is replaced by a generic pointer to the documentation and knowledge
        ' base.
        If pErrSuggestion = "" Then
            pErrSuggestion = "Please refer to installation documentation or help file<BR>"
            pErrSuggestion = pErrSuggestion & "You can also visit Knowledge Base for more details."
        End If

        ls_HTMLErrMsg.Append("<style type=""text/css"">")
        ls_HTMLErrMsg.Append("<!--")
        ls_HTMLErrMsg.Append(".basix {")
        ls_HTMLErrMsg.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        ls_HTMLErrMsg.Append("font-size: 12px;")
        ls_HTMLErrMsg.Append("}")
        ls_HTMLErrMsg.Append(".header1 {")
        ls_HTMLErrMsg.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        ls_HTMLErrMsg.Append("font-size: 12px;")
        ls_HTMLErrMsg.Append("font-weight: bold;")
        ls_HTMLErrMsg.Append("color: #000099;")
        ls_HTMLErrMsg.Append("}")
        ls_HTMLErrMsg.Append(".tlbbkground1 {")
        ls_HTMLErrMsg.Append("background-color: #000099;")
        ls_HTMLErrMsg.Append("}")
        ls_HTMLErrMsg.Append("-->")
        ls_HTMLErrMsg.Append("</style>")

        ls_HTMLErrMsg.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        ls_HTMLErrMsg.Append("<tr bgcolor=""#eeeeee"">")
        ls_HTMLErrMsg.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")) & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.Url.AbsoluteUri) & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("SERVER_PORT")) & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " </td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE")) & " </td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrMessage & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ls_HTMLErrMsg.Append("<tr>")
        ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
        ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
        ls_HTMLErrMsg.Append("</tr>")
        ' The Return Page row is added only when pReturnPage is not empty; its link text is fixed
        ' whatever page it points to.
        If Not pReturnPage = "" Then
            ls_HTMLErrMsg.Append("<tr>")
            ls_HTMLErrMsg.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
            ls_HTMLErrMsg.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" & pReturnPage & """>Go to Company File Options</a></td>")
            ls_HTMLErrMsg.Append("</tr>")
        End If
        ls_HTMLErrMsg.Append("</table>")

        Return ls_HTMLErrMsg.ToString

    End Function


    Public Sub gp_GetWebiSettings()
        Dim ls_UID As String
        ls_UID = UCase(System.Web.HttpContext.Current.Session("gs_UserID"))
    End Sub

    ''' <summary>
    ''' Builds the SQL Server connection string for the session from the application settings, then
    ''' opens or closes the connection stored in Session("cnGlobal"), which gf_GetSettings,
    ''' gf_WriteSettings and gf_GetDataRows use. With Flag True, an existing connection is reused
    ''' (reopened if closed) when its connection string is unchanged, and replaced by a newly opened
    ''' one when it differs. With Flag False, an open connection is closed. Missing configuration or
    ''' a failed open writes an HTML error page and ends the response.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)

        Dim ls_ErrMessage As String = ""
        Dim ls_MasterDBServername As String
        Dim ls_ConnStringDisp As String = ""
        '------------------------------------------------------------------------------
        ' Purpose : Attempt to create a connection to baseline DB
        '           Set the connection string from the settings and try to
        '           open it. When Flag is False the connection is closed.
        '------------------------------------------------------------------------------
        System.Web.HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        ' All settings come from TimeLockRegLic.ff_GetSettings for the APPSETTINGS section, at the
        ' path held in Session("gs_SettingPath"). The product code and the password pass through
        ' DoDecrypt before being stored in the session.
        System.Web.HttpContext.Current.Session("ProdCode") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProdCode", System.Web.HttpContext.Current.Session("gs_SettingPath")))
        System.Web.HttpContext.Current.Session("gs_ServerName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        System.Web.HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        System.Web.HttpContext.Current.Session("gs_saUID") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", System.Web.HttpContext.Current.Session("gs_SettingPath"))
        System.Web.HttpContext.Current.Session("gs_saPWD") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", System.Web.HttpContext.Current.Session("gs_SettingPath")))
        Dim strUseWinAuth As String
        Dim intUseWinAuth As Integer
        strUseWinAuth = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", System.Web.HttpContext.Current.Session("gs_SettingPath")).Trim
        ' The flag works opposite to its name. A UseWinAuth setting that is non-empty and not "0"
        ' sets intUseWinAuth to 0, selects Windows integrated security, and stores "-1" in
        ' Session("UseWinAuth"). An empty or "0" setting sets it to 1, selects a SQL login with
        ' UID and PWD, and stores "0".
        If (strUseWinAuth <> "0") And strUseWinAuth <> "" Then intUseWinAuth = 0 Else intUseWinAuth = 1

        If intUseWinAuth Then
            System.Web.HttpContext.Current.Session("UseWinAuth") = "0"
        Else
            System.Web.HttpContext.Current.Session("UseWinAuth") = "-1"
        End If

        ' For the JET provider no connection string is built here, so whatever
        ' Session("gs_ConnectString") already holds is used below.
        If UCase(System.Web.HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
        Else
            If intUseWinAuth Then
                'Create connstring
                System.Web.HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=True;" _
                & "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") _
                & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") _
                & ";User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") _
                & ";Password=" & System.Web.HttpContext.Current.Session("gs_saPWD") _
                & ";Connection Timeout=120;"
            Else
                'Create WinConnstring
                System.Web.HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=False;" _
                & "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") _
                & ";Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") _
                & ";Integrated Security = SSPI;Connection Timeout=120;"
            End If
        End If

        ' Both a connection string and a decrypted product code are required; if either is empty,
        ' the request stops with an error page. Response.End stops the page, so code after the
        ' gp_cnGlobal call does not run for this request. The password, when present, is shown as
        ' ***** in the displayed connection string.
        If System.Web.HttpContext.Current.Session("gs_ConnectString") = "" Or System.Web.HttpContext.Current.Session("ProdCode") = "" Then
            ls_ErrMessage = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"

            If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                Else
                    If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnStringDisp = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                End If
            Else
                ls_ConnStringDisp = ""
            End If

            ls_ErrMessage = ls_ErrMessage & "Database Connection String : " & ls_ConnStringDisp & "<BR>"
            ls_ErrMessage = ls_ErrMessage + ("Product Code :  " & System.Web.HttpContext.Current.Session("ProdCode") & "<BR>")
            Dim ls_ErrSuggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMessage, ls_ErrSuggestion))
            System.Web.HttpContext.Current.Response.End()
        End If

        If Flag = True Then

            If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
                ' Comparing against the newly built string detects a change in settings. With
                ' Persist Security Info=True the stored ConnectionString keeps the password after
                ' opening, so an unchanged SQL-login configuration still compares equal.
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection).ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectString") Then
                    If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection).State = ConnectionState.Closed Then
                        CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection).Open()
                    End If
                Else
                    ' The new connection is stored in the session only after Open succeeds, so a
                    ' failed attempt leaves the previous session value in place.
                    Dim newcn As New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        newcn.Open()
                        System.Web.HttpContext.Current.Session("cnGlobal") = newcn
                    Catch e As Exception
                        ' The error page adds the exception message, stack trace and source to the
                        ' masked connection string. For JET the masked value is
                        ' Session("Password") instead of the SQL password.
                        ls_ErrMessage = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnStringDisp = ""
                        If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If System.Web.HttpContext.Current.Session("Password") <> "" Then ls_ConnStringDisp = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                            Else
                                If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnStringDisp = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnStringDisp = ""
                        End If

                        ls_ErrMessage = ls_ErrMessage & "Database Connection String : " & ls_ConnStringDisp & "<BR>"
                        ls_ErrMessage = ls_ErrMessage + "Error Message:-  " + e.Message + "<BR>"
                        ls_ErrMessage = ls_ErrMessage + "Error Stack Trace :-  " + e.StackTrace + "<BR>"
                        ls_ErrMessage = ls_ErrMessage + "Error Source :-  " + e.Source + "<BR><BR><BR>"
                        Dim ls_ErrSuggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMessage, ls_ErrSuggestion))
                        System.Web.HttpContext.Current.Response.End()
                    End Try

                End If
            Else
                ' There is no session connection yet, so a new one is opened and stored, with the
                ' same error page on failure.
                Dim newcn As New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                Try
                    newcn.Open()
                    System.Web.HttpContext.Current.Session("cnGlobal") = newcn
                Catch e As Exception
                    ls_ErrMessage = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ls_ConnStringDisp = ""

                    If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        Else
                            If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then ls_ConnStringDisp = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                        End If
                    Else
                        ls_ConnStringDisp = ""
                    End If

                    ls_ErrMessage = ls_ErrMessage & "Database Connection String : " & ls_ConnStringDisp & "<BR>"
                    ls_ErrMessage = ls_ErrMessage + "Error Message:-  " + e.Message + "<BR>"
                    ls_ErrMessage = ls_ErrMessage + "Error Stack Trace :-  " + e.StackTrace + "<BR>"
                    ls_ErrMessage = ls_ErrMessage + "Error Source :-  " + e.Source + "<BR><BR><BR>"
                    Dim ls_ErrSuggestion As String = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMessage, ls_ErrSuggestion))
                    System.Web.HttpContext.Current.Response.End()
                End Try

            End If
        Else
            'Closing connection so cancelled all the operation
            If Not System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing Then
                ' Only an open connection is closed. The object stays in the session, so a later
                ' call with Flag True can reopen it.
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection).State = ConnectionState.Open Then CType(System.Web.HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection).Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Creates two SQL logins, maps each to a user in the database cn is using, and adds both users
    ''' to db_owner, one statement at a time through gf_ExecuteQuery. Each statement's failure is
    ''' swallowed, so when a login or user already exists that step is skipped and the remaining
    ''' steps still run.
    ''' </summary>
    Public Sub gf_CreateSQLAccounts(ByRef cn As SqlClient.SqlConnection)
        On Error Resume Next
        Dim sql As String
        Dim useraccount As String

        sql = "CREATE LOGIN [AOEOSQL] WITH PASSWORD=N'admin', "
        sql = sql & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        gf_ExecuteQuery(cn, sql)
        sql = "CREATE USER [AOEOSQL] FOR LOGIN [AOEOSQL] "
        gf_ExecuteQuery(cn, sql)
        sql = "EXEC sp_addrolemember N'db_owner', N'AOEOSQL'"
        gf_ExecuteQuery(cn, sql)
        sql = "CREATE LOGIN [AOEOGuest] WITH PASSWORD=N'Guest', "
        sql = sql & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        gf_ExecuteQuery(cn, sql)
        sql = "CREATE USER [AOEOGuest] FOR LOGIN [AOEOGuest] "
        gf_ExecuteQuery(cn, sql)
        sql = "EXEC sp_addrolemember N'db_owner', N'AOEOGuest'"
        gf_ExecuteQuery(cn, sql)
        useraccount = System.Security.Principal.WindowsIdentity.GetCurrent.Name
        sql = "CREATE LOGIN [" & useraccount & _
            "] FROM WINDOWS WITH DEFAULT_DATABASE=[master], DEFAULT_LANGUAGE=[us_english]"
        sql = ";"
        gf_ExecuteQuery(cn, sql)


    End Sub

    ''grants full control on the given file to the web server accounts v7.21
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
        '---------------------------------------------------------------------
        'START OF PERMISSION CODE
        'http://support.microsoft.com/kb/815427/en-us
        '---------------------------------------------------------------------
        Try
            ' Each of the four grants sits in its own Try block that re-reads the file's current
            ' access control list, adds one Allow rule and writes the list back. A failure for one
            ' account, for example an account that does not exist on this machine, is ignored and
            ' the other grants still apply.
            Dim fs As FileSecurity = File.GetAccessControl(pstrFilePathAndName)
            Dim arule As New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow)
            fs.AddAccessRule(arule)
            System.IO.File.SetAccessControl(pstrFilePathAndName, fs)
        Catch ex As Exception
        End Try

        Try
            Dim fs As FileSecurity = File.GetAccessControl(pstrFilePathAndName)
            ' Prefixing the machine name makes the name resolve to a local account rather than a
            ' domain one.
            Dim arule As New FileSystemAccessRule(System.Environment.MachineName + "\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow)
            fs.AddAccessRule(arule)
            System.IO.File.SetAccessControl(pstrFilePathAndName, fs)
        Catch ex As Exception
        End Try

        Try
            Dim fs As FileSecurity = File.GetAccessControl(pstrFilePathAndName)
            Dim arule As New FileSystemAccessRule(System.Environment.MachineName + "\IUSR", FileSystemRights.FullControl, AccessControlType.Allow)
            fs.AddAccessRule(arule)
            System.IO.File.SetAccessControl(pstrFilePathAndName, fs)
        Catch ex As Exception
        End Try

        Try
            Dim fs As FileSecurity = File.GetAccessControl(pstrFilePathAndName)
            Dim arule As New FileSystemAccessRule(System.Environment.MachineName + "\IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow)
            fs.AddAccessRule(arule)
            System.IO.File.SetAccessControl(pstrFilePathAndName, fs)
        Catch ex As Exception
        End Try
        '---------------------------------------------------------------------
        'END OF PERMISSION CODE
        '---------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Adds Allow rules for four web-server accounts to a folder: full control for three of them
    ''' and read-and-execute for IUSR. Each account gets two rules: one for the folder itself, and
    ''' one InheritOnly rule with container and object inheritance that applies to subfolders and
    ''' files but not to the folder. The list is read once before the Try blocks, so a read failure
    ''' propagates. Rules accumulate in the same object, and each SetAccessControl writes all rules
    ''' added so far.
    ''' </summary>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As DirectoryInfo)
        'http://support.microsoft.com/kb/815427/en-us
        Dim dsecurity As DirectorySecurity
        dsecurity = pdInfo.GetAccessControl()

        Try
            dsecurity.AddAccessRule(New FileSystemAccessRule(System.Environment.MachineName + "\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow))
            dsecurity.AddAccessRule(New FileSystemAccessRule(System.Environment.MachineName + "\ASPNET", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dsecurity)
        Catch ex As Exception
        End Try

        ' If an earlier block failed partway, the rules it had already added remain in dsecurity
        ' and are written by the next successful SetAccessControl.
        Try
            dsecurity.AddAccessRule(New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow))
            dsecurity.AddAccessRule(New FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dsecurity)
        Catch ex As Exception
        End Try

        Try
            dsecurity.AddAccessRule(New FileSystemAccessRule("IUSR", FileSystemRights.ReadAndExecute, AccessControlType.Allow))
            dsecurity.AddAccessRule(New FileSystemAccessRule("IUSR", FileSystemRights.ReadAndExecute, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dsecurity)
        Catch ex As Exception
        End Try

        Try
            dsecurity.AddAccessRule(New FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow))
            dsecurity.AddAccessRule(New FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
            pdInfo.SetAccessControl(dsecurity)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs SQL on the session's cnGlobal through gf_GetDataTable2 and returns the rows. A failed
    ''' query and an empty result both give Nothing rather than an empty collection, so callers must
    ''' test for Nothing before using Count or iterating.
    ''' </summary>
    Public Function gf_GetDataRows(ByVal SQL As String) As DataRowCollection
        'Declare data set levle object to store the recordset
        Dim mDt As DataTable
        'Retrieve current connection object
        Dim pcnGlobal As SqlClient.SqlConnection
        pcnGlobal = System.Web.HttpContext.Current.Session("cnGlobal")

        'Create a DataAdapter and execuate the SQL and populate the reocrds in the table using
        'pConnection object
        mDt = gf_GetDataTable2(pcnGlobal, SQL)
        If mDt Is Nothing OrElse mDt.Rows.Count <= 0 Then Return Nothing

        'Return number of rows collection
        Return mDt.Rows

    End Function

    'Add this function to return data table rather than row collection
    Public Function gf_GetDataTable2(ByRef pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String) As DataTable

        ' Loads the full result of SQL into a DataTable named "AO" using pcnGlobal. Any exception
        ' during the fill returns Nothing instead of a table.
        Dim Data As New SqlClient.SqlDataAdapter(SQL, pcnGlobal)

        Dim mstrSrcLinesTable As String
        Dim mDs As New DataSet
        Dim mdtResult As New DataTable
        mstrSrcLinesTable = "AO"


        Try
            mDs.EnforceConstraints = False

            Data.Fill(mDs, mstrSrcLinesTable)

            mdtResult = mDs.Tables(mstrSrcLinesTable)

            Return mdtResult

        Catch ex As Exception
            Return Nothing
        Finally
            mdtResult.Dispose()
            mDs.Dispose()
            Data.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the database's recorded major_version from ol_client. Returns "" when the value is
    ''' "2015", empty, NULL or absent; the update-needed message for any other value; and the
    ''' exception text when the query fails, for example when the table does not exist.
    ''' </summary>
    Public Function fp_checkValidDB(ByRef pCon As SqlClient.SqlConnection) As String
        Dim ls_ErrMessage As String = ""
        Dim ls_Result As String = String.Empty

        Dim ls_Version As Integer = 0
        Try
            Dim pCmd As New SqlClient.SqlCommand("SELECT major_version FROM ol_client;", pCon)
            ' When the table has no rows, ExecuteScalar returns Nothing, which is not DBNull. It
            ' converts to a Nothing string, and VB treats Nothing = "" as true, so the check
            ' passes. The query runs twice: once for the NULL test and once for the value.
            If Not IsDBNull(pCmd.ExecuteScalar) Then
                ls_Result = pCmd.ExecuteScalar
                If Not (ls_Result = "2015" Or ls_Result = "") Then
                    pCmd = Nothing
                    ls_ErrMessage = "The system has detected that your data file needs "
                    ls_ErrMessage = ls_ErrMessage & "to be updated to the current version."
                    ls_ErrMessage = ls_ErrMessage & "System cannot open this file unless the file is updated.<BR>"
                    ls_ErrMessage = ls_ErrMessage & "Please contact your system administrator.<BR>"
                    fp_checkValidDB = ls_ErrMessage
                    Exit Function
                End If
            End If
            fp_checkValidDB = ""
        Catch ex As Exception
            fp_checkValidDB = ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Copies rows of sTableName from the Access-format file Database_SQLScripts/MasterDB.cdb, read
    ''' through the ACE OLE DB provider, into the same-named table on the SQL Server database in
    ''' Session("gs_ConnectString"). It uses a connection of its own rather than cnGlobal.
    ''' whereClause is appended after the table name as given, so it must include its WHERE keyword.
    ''' Rows are only added, never matched to existing ones, so key conflicts fail the insert.
    ''' Exceptions are rethrown after cleanup.
    ''' </summary>
    Public Sub LoadMasterDBSettings(ByRef sTableName As String, Optional ByVal whereClause As String = "")
        ' MapPath with a relative path resolves against the directory of the current request, so
        ' the calling page must sit beside the Database_SQLScripts folder.
        Dim filePath As String = HttpContext.Current.Server.MapPath("Database_SQLScripts/MasterDB.cdb")
        Dim strConnection As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filePath & ""
        Dim cnMasterDB As System.Data.OleDb.OleDbConnection = Nothing
        Dim dstData As DataSet = Nothing
        Dim msqlAONEW As System.Data.SqlClient.SqlDataAdapter = Nothing
        Dim mCmdBuilder As SqlClient.SqlCommandBuilder = Nothing
        Dim strSQL As String
        Dim mcnDataConnection As SqlClient.SqlConnection = Nothing
        Dim pComd As SqlClient.SqlCommand = Nothing
        Try
            pComd = New SqlClient.SqlCommand()
            mcnDataConnection = New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
            mcnDataConnection.Open()
            pComd.Connection = mcnDataConnection
            If Not System.Web.HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then pComd.CommandTimeout = CInt(System.Web.HttpContext.Current.Session("AOCommandTimeOut"))

            cnMasterDB = New System.Data.OleDb.OleDbConnection(strConnection)
            cnMasterDB.Open()
            strSQL = ""
            strSQL = "SELECT * FROM " & sTableName & " " & whereClause & ";"
            Dim oDataTable As DataTable
            oDataTable = gf_GetDataTableOLEDB(strSQL, cnMasterDB)

            ' The always-false condition loads the SQL table's schema with no rows, giving the
            ' command builder the columns it needs to generate the INSERT that Update uses.
            strSQL = "SELECT * FROM " & sTableName & " WHERE 1=2;" 'pick nothing as data will never be edited only added
            dstData = New DataSet 'Data set to store data to perform batch update on DB server
            msqlAONEW = New SqlClient.SqlDataAdapter(strSQL, mcnDataConnection)
            mCmdBuilder = New SqlClient.SqlCommandBuilder(msqlAONEW)
            msqlAONEW.Fill(dstData, sTableName)
            For p As Integer = 0 To oDataTable.Rows.Count - 1
                ' ItemArray values are matched by position, so both tables must have the same
                ' columns in the same order with compatible types.
                Dim rowValues As Object() = oDataTable.Rows(p).ItemArray
                dstData.Tables(sTableName).Rows.Add(rowValues)
                rowValues = Nothing
            Next p

            ' Update sends one INSERT per added row through the command builder's generated
            ' command.
            Try
                'UPDATE DATABASE
                msqlAONEW.Update(dstData, sTableName)
            Catch ex As Exception
                Throw
            End Try
        Catch ex As Exception
            Throw ex
        Finally
            If Not dstData Is Nothing Then dstData.Dispose()
            If Not pComd Is Nothing Then pComd.Dispose()
            If Not cnMasterDB Is Nothing Then cnMasterDB.Close()
            If Not msqlAONEW Is Nothing Then msqlAONEW.Dispose()
            If Not mCmdBuilder Is Nothing Then mCmdBuilder.Dispose()
            If Not mcnDataConnection Is Nothing Then
                mcnDataConnection.Close()
                mcnDataConnection.Dispose()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' To get DataTable of Master DB 
    ''' </summary>
    Public Function gf_GetDataTableOLEDB(ByVal SQL As String, ByRef pcnGlobal As OleDb.OleDbConnection) As DataTable
        ' Reads SQL from the master-file connection into a DataTable named "AO". A failed first
        ' Fill is retried once after a two-second pause, so a transient failure such as a briefly
        ' locked file can still succeed. If the retry also fails, the function returns Nothing.
        Dim Data As New OleDb.OleDbDataAdapter(SQL, pcnGlobal)
        Dim strSrcLinesTable As String
        Dim Ds As New DataSet
        Dim Tb1 As New DataTable

        strSrcLinesTable = "AO"
        Ds.EnforceConstraints = False
        Try
            Try
                Data.Fill(Ds, strSrcLinesTable)
            Catch ex As Exception
                System.Threading.Thread.Sleep(2000)
                Data.Fill(Ds, strSrcLinesTable)
            End Try
            Tb1 = Ds.Tables(strSrcLinesTable)

            Return Tb1

        Catch ex As Exception
            Return Nothing
        Finally
            Tb1.Dispose()
            Ds.Dispose()
            Data.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Refreshes one column of a SQL Server table from the master file. If the SQL table is empty,
    ''' or its row count cannot be read, the whole table is first copied over with
    ''' LoadMasterDBSettings. The column's values are then read from the master file, written into
    ''' the SQL rows by position, and sent back with the adapter's Update.
    ''' </summary>
    Public Sub GetColumnDataFromMasterDB(ByRef sTableName As String, ByVal pColumnName As String)
        Dim filePath As String = String.Empty
        Dim strConnection As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim cnMasterDB As OleDb.OleDbConnection = Nothing
        Dim oDataTableLoc As DataTable = Nothing
        Dim cmdso As SqlClient.SqlCommandBuilder = Nothing
        Dim pComd As SqlClient.SqlCommand = Nothing
        Dim mcnDataConnection As SqlClient.SqlConnection = Nothing
        Dim dstData As DataSet = Nothing
        Dim msqlAONEW As SqlClient.SqlDataAdapter = Nothing

        Try
            pComd = New SqlClient.SqlCommand()
            mcnDataConnection = New SqlClient.SqlConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
            mcnDataConnection.Open()
            pComd.Connection = mcnDataConnection
            If Not System.Web.HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then pComd.CommandTimeout = CInt(System.Web.HttpContext.Current.Session("AOCommandTimeOut"))

            filePath = System.Web.HttpContext.Current.Server.MapPath("Database_SQLScripts/MasterDB.cdb")
            strConnection = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filePath & ""

            cnMasterDB = New OleDb.OleDbConnection(strConnection)
            cnMasterDB.Open()

            strSQL = "SELECT COUNT(*) FROM " & sTableName & ";"
            Dim ls_Count As String = gf_ExecuteQueryScalar(strSQL, mcnDataConnection)

            ' gf_ExecuteQueryScalar returns "" on a SqlException, so a missing or unreadable table
            ' also triggers the full load. OrElse keeps Integer.Parse from ever seeing the empty
            ' string.
            If ls_Count.Trim = "" OrElse Integer.Parse(ls_Count.Trim) = 0 Then
                'Get Data for the Table
                LoadMasterDBSettings(sTableName)
            End If

            'Get Data
            strSQL = "SELECT " & pColumnName & " FROM " & sTableName & ";"
            ' If the master read fails, oDataTableLoc is Nothing, and the loop below raises an
            ' exception that is rethrown to the caller.
            oDataTableLoc = gf_GetDataTableOLEDB(strSQL, cnMasterDB)

            dstData = New DataSet
            strSQL = "SELECT * FROM " & sTableName & ";"
            msqlAONEW = New SqlClient.SqlDataAdapter(strSQL, mcnDataConnection)
            cmdso = New SqlClient.SqlCommandBuilder(msqlAONEW)
            msqlAONEW.Fill(dstData, sTableName)

            Dim iCount As Integer = 0
            ' iCount is the number of SQL rows, and the loop stops at whichever table is shorter.
            ' With 10 master rows and 8 SQL rows, only the first 8 are updated; with no SQL rows,
            ' nothing changes.
            If Not (dstData.Tables(sTableName) Is Nothing) AndAlso dstData.Tables(sTableName).Rows.Count > 0 Then
                iCount = dstData.Tables(sTableName).Rows.Count
            End If
            For iLoop As Integer = 0 To oDataTableLoc.Rows.Count - 1
                If iCount = iLoop Then Exit For
                'Copy the column value into the existing row
                Dim pVal As Object = oDataTableLoc.Rows(iLoop)(pColumnName)
                dstData.Tables(sTableName).Rows(iLoop)(pColumnName) = pVal
                pVal = Nothing
            Next iLoop

            ' The command builder can generate the UPDATE only when the SQL table's schema
            ' includes a primary key or unique column; without one, Update raises.
            Try
                'UPDATE DATABASE
                msqlAONEW.Update(dstData, sTableName)
            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            Throw ex
        Finally
            If Not cnMasterDB Is Nothing Then
                cnMasterDB.Close()
                cnMasterDB.Dispose()
            End If
            If Not oDataTableLoc Is Nothing Then oDataTableLoc.Dispose()
            If Not cmdso Is Nothing Then cmdso.Dispose()
            If Not pComd Is Nothing Then pComd.Dispose()
            If Not mcnDataConnection Is Nothing Then
                mcnDataConnection.Close()
                mcnDataConnection.Dispose()
            End If
            ' msqlAONEW is created right after dstData, so whenever dstData exists the adapter
            ' does too and can be disposed here.
            If Not dstData Is Nothing Then
                dstData.Dispose()
                msqlAONEW.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an existing file cannot be opened for reading and writing right now. It
    ''' returns True, with a message in pReturnMsg, when the read-write open fails (for example
    ''' because another process holds a conflicting handle) or when the opened stream lacks read or
    ''' write capability. A Nothing or empty path, a missing file, or a failure before the open
    ''' returns False.
    ''' </summary>
    Public Function FileIsBusy(ByVal FilePath As String, ByRef pReturnMsg As String) As Boolean

        Try
            ' Check that FilePath was passed in.
            If FilePath Is Nothing Then
                Dim msg As String = "File path is nothing"
                Throw New ApplicationException(msg)
            End If
            If FilePath.Length = 0 Then
                Dim msg As String = "File path is empty"
                Throw New ApplicationException(msg)
            End If

            Try
                ' Test to see whether the file is available.
                If Not System.IO.File.Exists(FilePath) Then
                    Return False
                End If

                ' A read-only file is made writable first, so the read-write open tests for locks
                ' rather than for the attribute. This changes the file on disk as a side effect.
                Dim FI As New FileInfo(FilePath)
                If FI.IsReadOnly Then
                    FI.IsReadOnly = False
                End If

                Try
                    ' FileShare.Read lets others read but not write while this stream is open. The
                    ' open fails if an existing handle already conflicts with read-write access or
                    ' with that sharing mode.
                    Dim fsFile As System.IO.FileStream = New System.IO.FileStream(FilePath, _
                        System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, _
                        System.IO.FileShare.Read, 1024)
                    Try
                        If Not fsFile.CanRead Then
                            pReturnMsg = "The file does not seem to have proper Read permissions." + vbCrLf + " Please logout from the current session and try again."
                            Return True
                        ElseIf Not fsFile.CanWrite Then
                            pReturnMsg = "The file does not seem to have proper Write permissions." + vbCrLf + " Please logout from the current session and try again."
                            Return True
                        End If
                    Catch ioEx As IO.IOException
                        ' An IOException raised while checking the open stream returns True
                        ' without setting a message.
                        Return True
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If Not fsFile Is Nothing Then
                            fsFile.Close()
                            fsFile.Dispose()
                        End If
                    End Try
                Catch ioEx As IO.IOException
                    ' Exceptions from the FileStream constructor land here, so a locked file
                    ' returns True with the system's message.
                    pReturnMsg = ioEx.Message
                    Return True
                Catch ex As Exception
                    pReturnMsg = ex.Message
                    Return True
                Finally
                End Try

                Return False

            Catch ex As Exception
                Return False
            End Try

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Connects to the login's default database, using integrated security when pAuthMode is 1 and
    ''' the given SQL login otherwise, then reads SERVERPROPERTY('edition'). An edition such as
    ''' "Express Edition (64-bit)" contains "EXPRESS EDITION" once upper-cased, so it returns True.
    ''' Any other edition, a failed connection or an empty result returns False.
    ''' </summary>
    Public Function gf_IsSQLServerEditionExpress(ByVal pServerName As String, ByVal pAuthMode As Integer, ByVal pUserid As String, ByVal pPassword As String) As Boolean
        Dim ls_EditionDetails As String = ""
        Dim ls_connstring As String = ""
        If pAuthMode = 1 Then
            ls_connstring = "Persist Security Info=False;" _
            & "Data Source=" + pServerName _
            & ";Initial Catalog=" _
            & ";Integrated Security = SSPI;"
        Else
            ls_connstring = "Persist Security Info=True;" _
            & "Data Source=" + pServerName _
            & ";Initial Catalog=" _
            & ";User ID=" + pUserid _
            & ";Password=" + pPassword
        End If

        Dim pcn As SqlClient.SqlConnection = New SqlClient.SqlConnection(ls_connstring)
        Try
            pcn.Open()
        Catch ex As Exception
            pcn.Dispose()
            Return False
        End Try

        ' gf_ExecuteQueryScalar turns a query error into "", which the check below treats as not
        ' Express.
        ls_EditionDetails = gf_ExecuteQueryScalar("SELECT SERVERPROPERTY('edition');", pcn)
        pcn.Dispose()
        pcn = Nothing
        If ls_EditionDetails <> "" Then
            If ls_EditionDetails.ToUpper.Contains("EXPRESS EDITION") Then Return True Else Return False
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True only when a connection built with the same string rules as
    ''' gf_IsSQLServerEditionExpress opens, and False on any exception from Open.
    ''' </summary>
    Private Function gf_TestSQLConnection(ByVal pServerName As String, ByVal pAuthMode As Integer, ByVal pUserid As String, ByVal pPassword As String, ByVal pDatabaseName As String) As Boolean
        Dim ls_connstring As String = ""
        If pAuthMode = 1 Then
            ls_connstring = "Persist Security Info=False;" _
        & "Data Source=" + pServerName _
        & ";Initial Catalog=" _
        & ";Integrated Security = SSPI;"
        Else
            ls_connstring = "Persist Security Info=True;" _
            & "Data Source=" + pServerName _
            & ";Initial Catalog=" _
            & ";User ID=" + pUserid _
            & ";Password=" + pPassword
        End If

        Dim pcn As SqlClient.SqlConnection = New SqlClient.SqlConnection(ls_connstring)
        Try
            pcn.Open()
            Return True
        Catch ex As Exception
            Return False
        Finally
            pcn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Derives a URL from the one saved in Session("strRequestReturnURL") by lower-casing it and
    ''' replacing "default.aspx" with pSourcePath. For example, "/App/Default.aspx?id=1" with
    ''' "main.js" becomes "/app/main.js?id=1". The whole URL, query included, is lower-cased, while
    ''' pSourcePath is inserted unchanged. With no saved URL it returns "".
    ''' </summary>
    Public Function fp_GetMainCodeJavascriptFileURL(ByVal pSourcePath As String) As String
        If Not System.Web.HttpContext.Current.Session("strRequestReturnURL") Is Nothing Then
            Dim sReturnPage As String = System.Web.HttpContext.Current.Session("strRequestReturnURL").ToString.ToLower
            sReturnPage = sReturnPage.Replace("default.aspx", pSourcePath)
            Return sReturnPage
        Else
            Return String.Empty
        End If
    End Function

End Module 'mdlGProc
