' Fills the <<...>> placeholders of a template file, read as RTF text, with database values and
' writes the result back over the same file. parseMyTextUsingRegEx collects each placeholder's
' text, appends "|." and a plain-text copy made by CRTF2Text, and leaves one spare slot at the end
' of the array. sqlQueries writes "_customField" into that spare slot through ByRef. It turns the
' field names into at most one parameterized SELECT per field group and fills the results into a
' DataSet as tables named "Table" plus the group index. gf_ReplaceMergeFields then matches each
' placeholder to a result column, to the phase table "Table18" or to a custom-field row, and
' replaces it. The p* properties must be set before the call because they become the SQL
' parameters, and the session must hold an SqlConnection under "cnGlobal".
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.HttpContext
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.XPath
Imports System.Web.HttpUtility
Imports System.Web.Mail.MailMessage
Imports System.Text.RegularExpressions

''' <summary>
''' Holds the call's inputs as properties; sqlQueries writes default values back into some of them,
''' so after a call they may differ from what the caller set.
''' </summary>
Public Class project_doc_mergefield
    ' parameters
    Public Property pContactID As String
    Public Property pTabIndex As String
    Public Property pDocID As String
    Public Property pUserID As String
    Public Property pProjID As String
    Public Property pDateFormat As String
    ''' <summary>
    ''' Only when True is the publication query built; otherwise placeholders such as "title" or
    ''' "author" stay in the text unless another table has a column of that name.
    ''' </summary>
    Public Property pPublish As Boolean

#Region "GET METHODS"

    ''' <summary>
    ''' Returns 0 when the template has no placeholders or after the file has been rewritten, and 1
    ''' when any exception occurs. The file is changed only if the truncate-and-write step at the
    ''' end is reached.
    ''' </summary>
    Public Function gf_ReplaceMergeFields(ByVal strFilePath As String) As Short
        Dim fs, FsWrite As FileStream
        Dim strmwrt As StreamWriter
        Dim ProjectHasSystemUser As Boolean
        Dim strText As String
        Dim mergeFieldsArr() As String = Nothing
        Dim err As Exception
        Dim sqlDs As New DataSet

        Try
            'Get merge fields from the template file
            parseMyTextUsingRegEx(mergeFieldsArr, strFilePath)
            ' The parser always leaves one spare trailing slot, so one placeholder gives length 2;
            ' Nothing here means no placeholders at all.
            If mergeFieldsArr Is Nothing OrElse mergeFieldsArr.Length < 1 Then
                Return 0
            End If

            ' Besides returning the data, sqlQueries overwrites the last array slot with
            ' "_customField", so the loops below also see that entry.
            sqlDs = sqlQueries(mergeFieldsArr)

            'Open the file from the file path and read the contents into string (template string without data)
            fs = New FileStream(strFilePath, FileMode.Open, FileAccess.Read)
            Dim strmrd As StreamReader = New StreamReader(fs)
            strmrd.BaseStream.Seek(0, SeekOrigin.Begin)
            ' The whole template is held in strText; every replacement below works on this string,
            ' and the file is written only once at the end.
            strText = strmrd.ReadToEnd
            strmrd.Close()

            Dim dtCol As Integer
            Dim rowNo As Integer
            Dim tableValue As String
            Dim tableValue_budget As String
            Dim tableValue_fees As String
            Dim tableValue_NonHourly As String
            Dim tableValue_NonHourlyBudget As String
            Dim tableValue_NonHourlyFees As String

            'Replace merge fields in the template string with values(actual data) based upon merge field name from data
            For rowNo = 0 To sqlDs.Tables.Count - 1
                ' The name comes from "Table" & index in sqlQueries, so this is the ProjectPhases
                ' query with one row per invoiced phase.
                If sqlDs.Tables(rowNo).TableName = "Table18" Then
                    ' "\line " is the RTF line break, so each phase lands on its own line;
                    ' AOCulture formats each budget as currency with 2 decimals.
                    tableValue_budget = String.Join("\line ", sqlDs.Tables(rowNo).AsEnumerable().Select(Function(myRow) _
                    AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("PhaseBudget"), 2)).ToArray)
                    ' Each name is indented by node_level tab characters: node_level 2 and phase
                    ' "Survey" give two tabs followed by "Survey". The VB Trim used later strips
                    ' only spaces, so these leading tabs survive.
                    tableValue = String.Join("\line ", sqlDs.Tables(rowNo).AsEnumerable().Select(Function(myRow) _
                   New String(vbTab, myRow("node_level")) & myRow.Field(Of String)("phase_name")).ToArray)
                    tableValue_fees = String.Join("\line ", sqlDs.Tables(rowNo).AsEnumerable().Select(Function(myRow) _
                    AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("fees"), 2)).ToArray)
                    ' Rows whose flag_hourly_fee is NULL or 0 count as non-hourly. All three
                    ' NonHourly strings use this same filtered sequence, so their lines correspond
                    ' row by row.
                    Dim nonHourlyRows = sqlDs.Tables(rowNo).AsEnumerable().Where(Function(myRow) If(myRow.IsNull("flag_hourly_fee"), 0, CInt(myRow("flag_hourly_fee"))) = 0)
                    tableValue_NonHourly = String.Join("\line ", nonHourlyRows.Select(Function(myRow) _
                   New String(vbTab, myRow("node_level")) & myRow.Field(Of String)("phase_name")).ToArray)
                    tableValue_NonHourlyBudget = String.Join("\line ", nonHourlyRows.Select(Function(myRow) _
                    AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("PhaseBudget"), 2)).ToArray)
                    tableValue_NonHourlyFees = String.Join("\line ", nonHourlyRows.Select(Function(myRow) _
                    AOCulture.gf_ApplyCurrencyFormat(myRow.Field(Of String)("fees"), 2)).ToArray)
                ' Each placeholder's field name picks which of the six prebuilt strings replaces
                ' it; placeholders with other names are left for other tables.
                For Each mf As String In mergeFieldsArr
                    ' The field name is the third "|."-split part when there are more than two
                    ' parts, otherwise the whole entry; sqlQueries uses the same rule, so both
                    ' sides compare the same names.
                    Dim mergeFields = If(mf.Split("|.").Length > 2, mf.Split("|.")(2), mf)
                    Select Case mergeFields
                        ' Table18 is queried for any of the ProjectPhases placeholders below, so
                        ' each of them is replaced on its own.
                        Case "ProjectPhases"
                            ' A start of 1 with no count replaces every occurrence of "<<" + first
                            ' part + ">>", case-sensitively because of vbBinaryCompare.
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue), 1, , vbBinaryCompare)
                        Case "ProjectPhasesBudget"
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue_budget), 1, , vbBinaryCompare)
                        Case "ProjectPhasesFees"
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue_fees), 1, , vbBinaryCompare)
                        Case "ProjectPhasesNonHourly"
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue_NonHourly), 1, , vbBinaryCompare)
                        Case "ProjectPhasesNonHourlyFees"
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue_NonHourlyFees), 1, , vbBinaryCompare)
                        Case "ProjectPhasesNonHourlyBudget"
                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(tableValue_NonHourlyBudget), 1, , vbBinaryCompare)
                    End Select
                Next
                Else
                    ' Every column is compared with every placeholder's field name. When two
                    ' tables share a column name, the earlier table wins, because once its value
                    ' is in the text the placeholder is gone.
                    For dtCol = 0 To sqlDs.Tables(rowNo).Columns.Count - 1
                        Dim strTblColName As String = sqlDs.Tables(rowNo).Columns(dtCol).ColumnName
                        For Each mf As String In mergeFieldsArr
                            Dim mergeFields = If(mf.Split("|.").Length > 2, mf.Split("|.")(2), mf)
                            ' Only an exact name match fills a value; columns with no placeholder
                            ' of that name are ignored.
                            If mergeFields = strTblColName Then
                                'Parse data table for querying fields values from database
                                Dim mergeFieldsValue As String = ""

                                ' A table with no rows leaves the value empty, so the placeholder
                                ' is still removed from the text rather than left visible.
                                If sqlDs.Tables(rowNo).Rows.Count > 0 Then
                                    If strTblColName = "DocDate" Then
                                        Dim dtDocdate As DateTime
                                        ' A NULL or unparseable date leaves the value empty;
                                        ' DBNull.ToString gives "", which does not parse.
                                        If DateTime.TryParse(sqlDs.Tables(rowNo)(0)(strTblColName).ToString, dtDocdate) Then
                                            dtDocdate = DateTime.Parse(sqlDs.Tables(rowNo)(0)(strTblColName))
                                            mergeFieldsValue = AOCulture.gf_ApplyDateFormat(dtDocdate.ToShortDateString)
                                        End If
                                    ElseIf strTblColName = "ContactList" Then
                                        Dim j As Integer
                                        For j = 0 To sqlDs.Tables(rowNo).Rows.Count - 1
                                            ' All rows are used, each preceded by "\line ":
                                            ' contacts A, B and C give "\line A\line B\line C", so
                                            ' the value starts with a line break, which Trim
                                            ' keeps.
                                            mergeFieldsValue = mergeFieldsValue & "\line " & sqlDs.Tables(rowNo).Rows(j)(0).ToString
                                        Next
                                    ElseIf strTblColName = "FileName" Then
                                        ' The file name is taken from the path, not from the title
                                        ' column. For "C:\docs\plan.rtf" the last '\' is at 7 and
                                        ' the '.' at 12, giving start 8 and length 4: "plan", dot
                                        ' excluded. With no '.' after the last '\', the length is
                                        ' negative, Substring throws and the method returns 1.
                                        mergeFieldsValue = strFilePath.Substring(strFilePath.LastIndexOf("\") + 1, strFilePath.LastIndexOf(".") - strFilePath.LastIndexOf("\") - 1)
                                    Else
                                        ' Other columns use only the first row; a NULL becomes "".
                                        mergeFieldsValue = sqlDs.Tables(rowNo)(0)(strTblColName).ToString
                                    End If
                                End If

                                ' The value is written into every occurrence of this placeholder,
                                ' whatever table it came from.
                                strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(mergeFieldsValue), 1, , vbBinaryCompare)
                            End If
                            ' ProjectHasSystemUser is only read in this method and starts False,
                            ' so this branch runs for every column.
                            If Not ProjectHasSystemUser Then
                                ' A table whose column is named field_name, such as the
                                ' custom-field query's, holds name/value pairs: column 0 is the
                                ' name and column 1 the value.
                                If strTblColName = "field_name" Then
                                    Dim j As Integer
                                    For j = 0 To sqlDs.Tables(rowNo).Rows.Count - 1
                                        Dim pCustFieldName As String = sqlDs.Tables(rowNo).Rows(j)(0).ToString
                                        Dim pCustFieldValue As String = sqlDs.Tables(rowNo).Rows(j)(1).ToString

                                        ' The first row whose name equals the placeholder's field
                                        ' name supplies the value; Exit For leaves only the row
                                        ' loop, so the other placeholders are still checked.
                                        If mergeFields = pCustFieldName Then
                                            strText = Replace(strText.ToString, "<<" & mf.Split("|.")(0) & ">>", Trim(pCustFieldValue), 1, , vbBinaryCompare)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next 'mf
                    Next 'dtCol
                End If
            Next 'rowNo

            'Write the string contents to the source file in same location; and close the file.
            FsWrite = New FileStream(strFilePath, FileMode.Truncate, FileAccess.ReadWrite)
            ' FileMode.Truncate needs the file to exist and empties it before the filled text is
            ' written.
            strmwrt = New StreamWriter(FsWrite)
            ' WriteLine adds a line break after the text.
            strmwrt.WriteLine(strText)
            strmwrt.Flush()


            Return 0
        Catch ex As Exception
            ' The exception is kept only in a local, so callers learn only that code 1 was
            ' returned.
            err = ex
            Return 1
        Finally
            ' Streams are closed here only when the writer exists; closing strmrd earlier already
            ' closed fs, its base stream, and closing a FileStream again has no effect.
            If Not strmwrt Is Nothing Then
                strmwrt.Close()
                FsWrite.Close()
                fs.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the file and finds each non-greedy "&lt;&lt;...&gt;&gt;". The inline (?s) lets "."
    ''' match line breaks, so a placeholder split across RTF lines is still one match. Each entry
    ''' stores the inner text, "|." and CRTF2Text's plain-text version of it.
    ''' </summary>
    Public Sub parseMyTextUsingRegEx(ByRef mergeFieldsArr() As String, ByVal fileToParse As String)
        Dim str As String = fileToParse
        Dim index As Integer = 0
        Dim reader As StreamReader = New StreamReader(str)
        Dim m As Match
        ' Non-greedy matching turns "<<A>> x <<B>>" into two matches, "A" and "B", rather than one
        ' span.
        Dim pattern As String = "<<(?s)(.*?)>>"
        Dim rgx As Regex
        str = reader.ReadToEnd
        reader.Close()

        rgx = New Regex(pattern, RegexOptions.IgnoreCase)

        m = rgx.Match(str)
        While m.Success
            ' A Match's own Captures collection holds just the match, so each match adds one
            ' entry.
            For Each c As Capture In m.Captures
                ' Preserving up to index + 1 keeps the array one slot longer than the entries
                ' written: after two placeholders the length is 3 and the last slot is Nothing.
                ' sqlQueries relies on that slot.
                ReDim Preserve mergeFieldsArr(index + 1)
                mergeFieldsArr(index) = c.ToString()
                ' c.ToString includes the delimiters, so both "<<" and ">>" are stripped here,
                ' along with any that occur inside the match.
                mergeFieldsArr(index) = mergeFieldsArr(index).Replace("<<", "")  'need removing 
                mergeFieldsArr(index) = mergeFieldsArr(index).Replace(">>", "") 'same as last one 
                ' For a placeholder typed as "\b Name\b0 " inside the delimiters, the entry
                ' becomes "\b Name\b0 |.Name".
                mergeFieldsArr(index) &= "|." & CRTF2Text(mergeFieldsArr(index))
                index += 1
            Next
            m = m.NextMatch()
        End While

    End Sub

    ''' <summary>
    ''' Turns an RTF fragment into plain text. It returns "" for empty input and the input unchanged
    ''' when no text survives; otherwise it returns the trimmed text.
    ''' </summary>
    Public Shared Function CRTF2Text(ByVal sRTF As String) As String
        If sRTF = "" Then Return ""
        Dim strCurChar As String = String.Empty, sText As String = String.Empty, _
        iRtfLength As Integer, iCurPos As Integer
        Dim iCodePage As Short, bIsText As Boolean
        Dim iRtfCode As Integer

        iRtfLength = sRTF.Length
        ' Walks the string 1-based with Mid; the body also advances iCurPos itself to skip escapes
        ' and control words.
        For iCurPos = 1 To iRtfLength
            strCurChar = Mid(sRTF, iCurPos, 1)
            ' iCodePage works as the brace depth, and only characters at depth 0 are kept:
            ' "{\*x}Name" gives "Name".
            If strCurChar = "}" Then
                iCodePage = iCodePage - 1
            ElseIf strCurChar = "{" Then
                iCodePage = iCodePage + 1
            ElseIf iCodePage = 0 Then
                '/* read only text within the most outer pair of braces */
                bIsText = Not strCurChar Like "[" & vbCr & vbLf & "]"
                If strCurChar = "\" Then
                    ' "\par" followed by a space, backslash or CR becomes a CR character.
                    If Mid(sRTF, iCurPos, 5) Like "\par[\ " & vbCr & "]" Then
                        strCurChar = vbCr
                        iCurPos += 3
                        If Mid(sRTF, iCurPos, 1) <> "\" Then iCurPos += 1
                    ElseIf Mid(sRTF, iCurPos, 2) Like "\'" Then
                        strCurChar = Mid(sRTF, iCurPos + 2, 2)
                        iRtfCode = Convert.ToInt32(strCurChar, 16)
                        strCurChar = CStr(Convert.ToChar(iRtfCode))
                        iCurPos += 3
                    Else
                        ' A backslash followed by \, { or } is an escaped literal and is kept. Any
                        ' other control word is skipped up to \, {, }, a space, a CR or the end of
                        ' the string.
                        iCurPos += 1
                        strCurChar = Mid(sRTF, iCurPos, 1)
                        bIsText = strCurChar Like "[\{}]"
                        If Not bIsText Then
                            ' For "\b Name\b0 " the loop stops on the space after "b", then "Name"
                            ' is kept, then "\b0" is skipped up to the final space, giving "Name".
                            Do Until (iCurPos = iRtfLength) Or (strCurChar Like "[\{} " & vbCr & "]")
                                iCurPos += 1
                                strCurChar = Mid(sRTF, iCurPos, 1)
                            Loop
                        End If
                    End If
                End If
                If bIsText Then
                    sText = sText & strCurChar
                ElseIf strCurChar Like "[\{}]" Then
                    iCurPos = iCurPos - 1
                End If
            End If
        Next

        ' Content that lies wholly inside braces yields no text, so the raw fragment is returned
        ' and the field name is never empty.
        If sText = "" Then Return sRTF
        Return sText.Trim
    End Function

#End Region

#Region "SQL QUERIES"

    'Executes query from sql generated string and returns 
    'a dataset with data, with each value corresponding to each merge field

    Private Function sqlQueries(ByRef arrPlaceholders() As String) As DataSet
        ' Builds one SELECT per field group found among the placeholders plus the custom-field
        ' query. It runs them all with shared parameters and returns a DataSet whose table names
        ' carry the group index.
        Dim strArrFullCols() As String
        Dim idxFullCol As Integer
        Dim dsAdapter As SqlDataAdapter
        Dim newDs As New DataSet
        ' Nineteen slots, indexes 0 to 18, one per query group; the index becomes the table name
        ' suffix, so group 18 fills "Table18".
        Dim strSql() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", _
                                 "", "", "", ""}
        Dim strColums As String

        'querying and executing each query only if corresponding merge field is found from data
        If pTabIndex = String.Empty Then pTabIndex = 1
        ' Comparing a String with Nothing using = also matches "", so an empty ID gets the fixed
        ' value too. These lines change the properties themselves.
        If pDocID = Nothing Then pDocID = "00000000-0000-0000-0000-000000000000"
        If pUserID = Nothing Then pUserID = "00000000-0000-0000-0000-000000000000"
        If pProjID = Nothing Then pProjID = "00000000-0000-0000-0000-000000000000"

        ' The first pass collects field names of non-empty entries only; the spare Nothing slot at
        ' the end is skipped here.
        For Each strField As String In arrPlaceholders
            If strField = Nothing Then
            Else
                'query string
                ReDim Preserve strArrFullCols(idxFullCol)
                strArrFullCols(idxFullCol) = If(strField.Split("|.").Length > 2, strField.Split("|.")(2), strField)
                idxFullCol += 1
            End If
        Next

        'create custom field sql
        Dim customValues() As String = String.Join(",", strArrFullCols).Split(","c)
        Dim customParams(customValues.Length - 1) As String
        For idxCustom As Integer = 0 To customValues.Length - 1
            ' Fields "ProjectName" and "Budget" give "@cf0,@cf1" in the IN list; the names are
            ' sent as parameter values, not as SQL text.
            customParams(idxCustom) = "@cf" & idxCustom
        Next
        strColums = String.Join(",", customParams)
        ' Returns field_name and field_value pairs for the project's custom fields whose names
        ' equal any placeholder's field name.
        Dim strSqlCustom As String = "SELECT PPC.field_name,PC.field_value from pref_project_custom_field PPC inner join project_custom_field PC " & _
                                    "on PPC.pref_project_custom_field_id=PC.pref_project_custom_field_id where PPC.field_name in(" & strColums & ") and " & _
                                    " project_id=@ProjID"
        ' Fills the spare slot the parser left at the end. Through ByRef the caller's array
        ' changes too, and the Case "_customField" branch below runs, so the custom query always
        ' executes.
        arrPlaceholders(arrPlaceholders.Length - 1) = "_customField" 'add custom field as col at end


        For Each strField As String In arrPlaceholders
            ' Uses the same name rule as gf_ReplaceMergeFields, so generated column aliases match
            ' the names it compares.
            Dim strCol = If(strField.Split("|.").Length > 2, strField.Split("|.")(2), strField)


            ' Select Case runs only the first matching Case, so names listed in two groups, such
            ' as "CompanyName", "Fax" and "description", build only the earlier group's query.
            Select Case strCol
                '1//COMPANY DATA
                Case "CompanyAddress1", "CompanyAddress2", "CompanyCity", "CompanyFax", "CompanyName", "CompanyPhone", "CompanyZipcode", "CompanyState", _
                "CompanyCountry", "CurrentDateLong", "CurrentDate"
                    ' Each group's guard builds its query once, however many placeholders of that
                    ' group appear.
                    If strSql(0) <> "" Then Exit Select
                    'Since company info is set Default to office=1, so we are not considering current tabIndex and we can assume default value
                    strSql(0) = "SELECT ol_client.address1 'CompanyAddress1', ol_client.address2 'CompanyAddress2', ol_client.city 'CompanyCity', ol_client.fax 'CompanyFax', ol_client.company_name 'CompanyName', " & _
                                "ol_client.phone 'CompanyPhone', ol_client.zip 'CompanyZipcode', ol_client.state 'CompanyState', ol_client.country 'CompanyCountry', "

                    ' The long date is computed in .NET and embedded in the SQL as a string
                    ' literal, with day-month order chosen by the culture's date format.
                    If AOCulture.MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                        strSql(0) &= "'" & AOCulture.gf_ConvertToSystemDate(DateTime.Now.ToString).ToString("MMMM dd, yyyy") & "' "
                    ElseIf AOCulture.MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                        strSql(0) &= " '" & AOCulture.gf_ConvertToSystemDate(DateTime.Now.ToString).ToString("dd MMMM, yyyy") & "' "
                    End If

                    ' CurrentDate uses AOCulture's AODate format; company data is always read from
                    ' the ol_client row with id 1, whatever the tab or contact.
                    strSql(0) &= " as 'CurrentDateLong', '" & AOCulture.ApplyFormat(DateTime.Now.ToShortDateString, AOCulture.Format.AODate) & "' As CurrentDate FROM ol_client WHERE ol_client.ol_client_id = 1"

                    '2//CONTACT DATA
                Case "Acct#", "ContactAddress1", "ContactAddress2", "ContactCity", "ContactCompany", "CC_ContactCompany", "ContactFirstName", _
                "ContactLastName", "ContactState", "ContactZipcode", "ContactCountry", "ContactSal", "ContactFax", "CC_ContactCompanyFax", _
                "ContactPhone", "ContactCellular", "ContactEmail", "ContactFullName", "ContactTitle"
                    If strSql(1) <> "" Then Exit Select
                    strSql(1) = "SELECT TOP 1 contact.job_title as 'ContactTitle', contact.account_number 'Acct#', address.address1 'ContactAddress1', address.address2 '" & _
                                "ContactAddress2', address.city 'ContactCity',  address.company_name 'ContactCompany',address.company_name 'CC_ContactCompany', address.first_name 'ContactFirstName', " & _
                                "address.last_name 'ContactLastName',  address.state 'ContactState', address.zip 'ContactZipcode', address.country 'ContactCountry', address.salutation 'ContactSal', " & _
                                "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC ) as 'ContactFax', " & _
                                "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC ) as 'CC_ContactCompanyFax', " & _
                                "( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'ContactPhone', " & _
                                "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 6 ORDER BY communications.sort_order ASC ) as 'ContactCellular', " & _
                                " ( SELECT TOP 1 communications.description " & _
                                "FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) as 'ContactEmail', " & _
                                "RTRIM(ISNULL(address.salutation,'') + ' ' + ISNULL(address.first_name,'') + ' ' + ISNULL(address.middle_initial,'') + ' ' + ISNULL(address.last_name,'')) as 'ContactFullName' " & _
                                "FROM address LEFT OUTER JOIN contact ON address.contact_id = contact.contact_id WHERE address.contact_id =  "

                    ' With pContactID set, the query reads that contact's address on the current
                    ' tab. Otherwise it reads the document's default contact, taking a mailing
                    ' address or one on the current tab, and TOP 1 picks a single row.
                    If Not pContactID = "" Then
                        strSql(1) &= "@ContactID AND (address.tab_number = @TabIndex)"
                    Else
                        strSql(1) &= "(SELECT document_contact.contact_id FROM document_contact WHERE document_contact.document_id =  @DocID AND document_contact.is_default_contact = 1 AND document_contact.ol_client_id = 1 ) AND (address.mailing_flag = 1 OR address.tab_number = @TabIndex)"
                    End If

                    '3//ADDRESS DATA
                Case "Address1", "Address", "Address2", "City", "Company", "FirstName", "LastName", "Zip", "State", "Country", "Fax", "Phone"
                    ' Same contact selection as the contact group, but it returns the plain
                    ' address field names such as "City" and "Phone".
                    If strSql(2) <> "" Then Exit Select
                    strSql(2) = "SELECT TOP 1 address.address1 'Address1',address.address1 'Address', address.address2 'Address2', address.city 'City', address.company_name 'Company', address.first_name 'FirstName', "
                    strSql(2) &= "address.last_name 'LastName', address.zip 'Zip', address.state 'State', address.country 'Country', (SELECT TOP 1 communications.description FROM communications WHERE "
                    strSql(2) &= "communications.address_id = address.address_id AND communications.system_type_id = 2 ORDER BY communications.sort_order ASC )  as 'Fax', ( SELECT TOP 1 communications.description FROM "
                    strSql(2) &= "communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'Phone' FROM "
                    strSql(2) &= "address WHERE address.contact_id = "

                    If Not pContactID = "" Then
                        strSql(2) &= "@ContactID AND (address.tab_number = @TabIndex)"
                    Else
                        strSql(2) &= "(SELECT document_contact.contact_id FROM document_contact WHERE document_contact.document_id =  @DocID AND document_contact.is_default_contact = 1 AND document_contact.ol_client_id = 1 ) AND (address.mailing_flag = 1 OR address.tab_number = @TabIndex)"
                    End If


                    '4//DOCUMENT DATA
                Case "DocTitle", "DocDescription", "DocDate", "DocCreationDate", "DocCreationTime", "Filename", "FileName"
                    ' The FileName alias carries the document title, but gf_ReplaceMergeFields
                    ' fills FileName from the template path instead.
                    If strSql(3) <> "" Then Exit Select
                    strSql(3) = "SELECT document.title 'DocTitle', document.description 'DocDescription', document.document_date 'DocDate', " & _
                                "document.create_date 'DocCreationDate', document.create_date 'DocCreationTime', document.title 'FileName' FROM document WHERE document.document_id = @DocID"

                Case "UserName", "UserFirstName", "UserLastName", "UserTitle", "UserPhone", "UserPhoneExt", "UserEmail"
                    ' Reads the user given by @UserID, with phone, extension and email from the
                    ' address on the current tab.
                    If strSql(4) <> "" Then Exit Select
                    strSql(4) = "SELECT u.clc_user_name 'UserName', address.first_name 'UserFirstName', address.last_name 'UserLastName', contact.job_title " & _
                                "'UserTitle', ( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 1 ORDER BY " & _
                                "communications.sort_order ASC ) as 'UserPhone', ( SELECT TOP 1 communications.extension FROM communications WHERE communications.address_id = address.address_id AND " & _
                                "communications.system_type_id = 12 ORDER BY communications.sort_order ASC ) as 'UserPhoneExt', ( SELECT TOP 1 communications.description FROM communications WHERE " & _
                                "communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) as 'UserEmail' FROM [user_table] u, contact, address WHERE u.user_id = @UserID AND contact.contact_id = u.contact_id AND address.contact_id = u.contact_id " & _
                                  "AND address.tab_number = @TabIndex"

                    '5//Project DATA
                Case "ProjectName", "ProjectNumber", "ProjectPrincipal", "ProjectLeader", "ProjectOriginator", "ProjectType", "AccountNo", "ProjectAddress1", _
                    "ProjectAddress2", "ProjectCity", "ProjectState", "ProjectZip", "ProjectCountry", "ProjectManager", "LeadAE", "OtherAE", "Environmental", _
                    "MEP", "VerbalReportDue", "PerCostSectionsDue", "DraftReportDue", "ReportDue"
                    ' Project fields come with the project's own address, and the owning contact's
                    ' address must be the mailing address or on tab 1. Role-based names come from
                    ' TOP 1 subqueries, and event dates are converted to text.
                    If strSql(5) <> "" Then Exit Select
                    strSql(5) = "SELECT TOP 1 project.project_name 'ProjectName', project.project_number 'ProjectNumber', project.sequence_nr, project.clc_project_principle_name " & _
                            "'ProjectPrincipal', project.clc_project_leader_name 'ProjectLeader', project.clc_contact_name 'ProjectOriginator', " & _
                            " project.clc_project_type_name 'ProjectType', contact.account_number 'AccountNo', project_address.project_address1 'ProjectAddress1', project_address.project_address2 'ProjectAddress2', " & _
                            "project_address.project_city 'ProjectCity', project_address.project_state 'ProjectState', project_address.project_zip " & _
                            "'ProjectZip', project_address.project_country 'ProjectCountry', " & _
                            "(SELECT TOP 1 u.clc_user_name FROM project_member pm, [user_table] u WHERE pm.user_id = u.user_id " & _
                            "AND project.project_id = pm.project_id AND (pm.member_role = 'ProjectManager' OR pm.member_role = 'Project Manager') ) AS ProjectManager, " & _
                            "(SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND " & _
                            "pc.contact_role =  'LeadAE' ) AS LeadAE,(SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id " & _
                            "AND project.project_id = pc.project_id AND pc.contact_role = 'OtherAE' ) AS  OtherAE, " & _
                            "(SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id AND project.project_id = pc.project_id AND " & _
                            "pc.contact_role = 'Environmental' ) AS  Environmental, (SELECT TOP 1 c.contact_name FROM project_contact pc, contact c WHERE pc.contact_id = c.contact_id " & _
                            "AND project.project_id = pc.project_id AND pc.contact_role = 'MEP' ) AS MEP, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE " & _
                            "e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND e.name = 'VerbalReportDue' ) AS VerbalReportDue, " & _
                            "(SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = " & _
                            "'00000001-0000-0000-0000-000000000000' AND (e.name = 'PerCostSectionsDue' OR e.name = 'Per Cost Sections Due') ) AS PerCostSectionsDue, (SELECT TOP 1 " & _
                            "CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND " & _
                            "(e.name = 'DraftReportDue' OR e.name = 'Draft Report Due') ) AS DraftReportDue, (SELECT TOP 1 CONVERT(VARCHAR(8), e.event_date, 1) FROM [event] e " & _
                            "WHERE e.project_id = project.project_id AND e.event_type_id = '00000001-0000-0000-0000-000000000000' AND (e.name = 'ReportDue' " & _
                            "OR e.name = 'Report Due') ) AS ReportDue FROM address, contact, project LEFT OUTER JOIN project_address ON project_address.project_id = project.project_id LEFT OUTER JOIN " & _
                            "project_misc ON project.project_id = project_misc.project_id WHERE project.project_id = @ProjID AND address.contact_id = project.contact_id " & _
                            "AND (address.mailing_flag = 1 OR address.tab_number = 1) AND contact.contact_id = address.contact_id "

                Case "CustomerAddress1", "CustomerAddress2", "CustomerCity", "CustomerState", "CustomerZipcode", "CustomerFirst", "CustomerLast", "CustomerTitle", _
                  "CustomerSal", "CustomerCountry", "CustomerName", "CustomerFax", "CustomerPhone", "CustomerEmail"
                    ' Customer data is the project's contact, read from the mailing address or tab
                    ' 1.
                    If strSql(6) <> "" Then Exit Select
                    strSql(6) = "SELECT TOP 1 address.address1 'CustomerAddress1', address.address2 'CustomerAddress2', address.city 'CustomerCity', address.state " & _
                                "'CustomerState', address.zip 'CustomerZipcode', address.first_name 'CustomerFirst', address.last_name 'CustomerLast', contact.job_title 'CustomerTitle', address.salutation 'CustomerSal', " & _
                                "address.country 'CustomerCountry', RTRIM(ISNULL(address.salutation,'') + ' ' + ISNULL(address.first_name,'') + ' ' + ISNULL(address.last_name,'')) as 'CustomerName', " & _
                                "( SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 2 " & _
                                "ORDER BY communications.sort_order ASC) as 'CustomerFax', (SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = " & _
                                "address.address_id AND communications.system_type_id = 1 ORDER BY communications.sort_order ASC ) as 'CustomerPhone', (SELECT TOP 1 communications.description " & _
                                "FROM communications WHERE communications.address_id = address.address_id AND communications.system_type_id = 4 ORDER BY communications.sort_order ASC ) " & _
                                    "as 'CustomerEmail' FROM project, address, contact WHERE project.project_id = @ProjID AND project.contact_id = contact.contact_id  AND address.contact_id = project.contact_id AND " & _
                                    "(address.mailing_flag = 1 OR address.tab_number = 1)"
                Case "title", "author", "page_number", "url", "publication_year", "publication_name", "description"
                    ' Publications are read only when pPublish is set; the query returns up to 10
                    ' rows, but column matching uses only the first.
                    If Not pPublish Then Exit Select
                    If strSql(7) <> "" Then Exit Select
                    strSql(7) = "SELECT TOP 10 project_publication.title, project_publication.author, project_publication.page_number, project_publication.url, project_publication.publication_year, " & _
                                "project_publication.publication_name, project_publication.description FROM project_publication  WHERE project_publication.project_id = @ProjID AND project_publication.flag_use = 1 ORDER BY project_publication.sort_order ASC, project_publication.project_publication_id ASC"

                    'Project Member(Team Profiles)
                Case "Role", "user_bio", "clc_user_name"
                    ' Up to 10 team members are returned in sort order, and column matching uses
                    ' the first row only.
                    If strSql(8) <> "" Then Exit Select
                    strSql(8) = "SELECT TOP 10 pm.member_role as 'Role',  pm.user_bio, u.clc_user_name FROM project_member pm LEFT OUTER JOIN [user_table] u ON pm.user_id = u.user_id WHERE pm.project_id = @ProjID AND pm.flag_use_for_proposal = 1 ORDER BY pm.sort_order ASC, pm.project_member_id ASC "

                    'Project Award(Awards)
                Case "name", "award_year", "description"
                    ' Awards flagged for use, in sort order; only the first row reaches the text.
                    If strSql(9) <> "" Then Exit Select
                    strSql(9) = "SELECT TOP 10 project_award.name, project_award.award_year, project_award.description FROM project_award WHERE project_award.project_id = @ProjID AND project_award.flag_use = 1 ORDER BY project_award.sort_order ASC, project_award.project_award_id ASC"

                Case "field_name"
                    ' Project custom fields in sort order, returned as name and value columns.
                    If strSql(10) <> "" Then Exit Select
                    strSql(10) = "SELECT (SELECT pref_project_custom_field.field_name FROM pref_project_custom_field WHERE pref_project_custom_field.pref_project_custom_field_id = project_custom_field.pref_project_custom_field_id ), project_custom_field.field_value FROM " & _
                    "project_custom_field WHERE project_custom_field.project_id = @ProjID ORDER BY project_custom_field.sort_order ASC, project_custom_field.pref_project_custom_field_id ASC"

                Case "ProjectComletedYear", "DateCompleted", "ProjectCompletedDate", "ConstructionCost", "ProjectConstructionCost", "ConstructionGross", "ProjectBuildingArea", "ConstructionGrossUnits", _
                    "DescriptionLong", "DescriptionShort", "ProjectSiteArea", "SiteworkGross", "ProjectSizeArea", "ProjectStartDate", "ProjectMisc", "SiteWorkUnits", _
                    "DescriptionLong", "DescriptionShort"
                    ' Reads the project_misc row for the project; ProjectSiteArea joins the
                    ' measurement and unit into one string.
                    If strSql(11) <> "" Then Exit Select
                    strSql(11) = "SELECT project_misc.completed_year 'ProjectComletedYear', project_misc.completion_date 'DateCompleted', project_misc.completion_date 'ProjectCompletedDate', project_misc.construction_cost 'ConstructionCost', project_misc.construction_cost 'ProjectConstructionCost', project_misc.construction_measure 'ConstructionGross', project_misc.construction_measure 'ProjectBuildingArea',  project_misc.construction_unit 'ConstructionGrossUnits', project_misc.description_long 'DescriptionLong', " & _
                                "project_misc.description_short 'DescriptionShort', project_misc.sitework_measurement 'SiteworkGross', project_misc.sitework_measurement 'ProjectSizeArea', CONVERT(VARCHAR(20), " & _
                                "project_misc.sitework_measurement) + ' ' + project_misc.sitework_unit  'ProjectSiteArea', project_misc.start_date 'ProjectStartDate', project_misc.misc 'ProjectMisc', project_misc.sitework_unit 'SiteWorkUnits' FROM project_misc WHERE project_misc.project_id =  @ProjID"

                    'Phase Nodes
                Case "PhaseName", "PhaseFees", "PhaseBudget"
                    ' A phase's fees and budget are the fixed and hourly parts added, with NULL
                    ' counted as 0.
                    If strSql(12) <> "" Then Exit Select
                    strSql(12) = "SELECT pp.phase_name AS PhaseName, COALESCE(pp.clc_invoiced_fees_fixed,0) + COALESCE(pp.clc_invoiced_fees_hourly,0) AS PhaseFees, " & _
                        "COALESCE(pp.clc_budget_fees_fixed,0) + COALESCE(pp.clc_budget_fees_hourly,0) AS PhaseBudget FROM project_phase pp WHERE pp.project_id =  @ProjID ORDER BY pp.sort_order Asc"

                    'For Non Hourly "(flag_hourly_fee IS NULL OR flag_hourly_fee = 0)"
                Case "PhasesNonHourly", "PhaseNonHourlyFees", "PhaseNonHourlyBudget"
                    ' Same phases limited to non-hourly ones, using only the fixed amounts.
                    If strSql(13) <> "" Then Exit Select
                    strSql(13) = "SELECT pp.phase_name AS PhasesNonHourly, COALESCE(pp.clc_invoiced_fees_fixed,0) AS PhaseNonHourlyFees, " & _
                        "COALESCE(pp.clc_budget_fees_fixed,0) AS PhaseNonHourlyBudget FROM project_phase pp WHERE pp.project_id =  @ProjID AND (pp.flag_hourly_fee IS NULL OR pp.flag_hourly_fee = 0) ORDER BY pp.sort_order ASC "

                    'Contact List
                Case "contact_id", "CompanyName", "Name", "Fax", "last_name", "first_name"
                    ' Non-default contacts of the document, sorted by last name, first name and
                    ' company.
                    If strSql(14) <> "" Then Exit Select
                    strSql(14) = "SELECT DISTINCT c.contact_id, c.company_name 'CompanyName', RTRIM(ISNULL(a.salutation,'') + ' ' + ISNULL(a.first_name,'') + ' ' + ISNULL(a.last_name,'')) as 'Name', " & _
                                "(SELECT TOP 1 communications.description FROM communications WHERE communications.address_id = a.address_id AND communications.system_type_id = 2 ORDER BY " & _
                                "communications.sort_order ASC ) as 'Fax', a.last_name, a.first_name FROM document_contact dc INNER JOIN contact c ON dc.contact_id = c.contact_id " & _
                                "LEFT OUTER JOIN address a ON dc.contact_id = a.contact_id AND (a.mailing_flag = 1 OR a.tab_number = 1) WHERE dc.document_id = @DocID AND dc.ol_client_id = 1 " & _
                                "AND dc.is_default_contact IS NULL ORDER BY a.last_name ASC, a.first_name ASC, c.company_name ASC"
                Case "ContactList"
                    If strSql(15) <> "" Then Exit Select
                    ' Every contact linked to the document; gf_ReplaceMergeFields joins all rows
                    ' of this column.
                    strSql(15) = "SELECT contact.contact_name as ContactList FROM contact " & _
                        "  INNER JOIN document_contact  ON contact.contact_id=document_contact.contact_id WHERE document_contact.document_id=@DocID"
                Case "SequenceNo"
                    ' This group has no guard; assigning the same text again for a repeated
                    ' placeholder changes nothing.
                    strSql(16) = "SELECT sequence_nr as SequenceNo FROM document WHERE document_id = @DocID"
                Case "_customField"
                    ' The custom query is always built, because the "_customField" entry is always
                    ' present.
                    strSql(17) = strSqlCustom
                Case "ProjectPhases", "ProjectPhasesBudget", "ProjectPhasesNonHourly", "ProjectPhasesFees", "ProjectPhasesNonHourlyFees", "ProjectPhasesNonHourlyBudget"
                    If strSql(18) <> "" Then Exit Select
                    ' Gives one row per phase that has invoice line items, because the inner join
                    ' drops phases without them. PhaseBudget takes the hourly or fixed budget
                    ' according to the flag, and fees is the sum of line amounts. Both are
                    ' converted to VARCHAR so Field(Of String) can read them.
                    strSql(18) = "SELECT MAX(phase_name) AS phase_name, case when MAX(ISNULL(flag_hourly_fee, 0)) =1 THEN CONVERT(VARCHAR(20), MAX(budget_fees_hourly)) ELSE CONVERT(VARCHAR(20), MAX(budget_fees_fixed)) END AS PhaseBudget, MAX(ISNULL(node_level, 0)) AS node_level, MAX(flag_hourly_fee) AS flag_hourly_fee, MAX(flag_hourly_fee) AS flag_hourly_fee, CONVERT(VARCHAR(20), SUM(amount)) AS fees from project_phase INNER JOIN invoice_lineitems IL ON project_phase.project_phase_id=IL.project_phase_id WHERE project_phase.project_id = @ProjID GROUP BY IL.project_phase_id ORDER BY MAX(invoice_sort_order) "
            End Select


        Next

        'query data from database and fill into a dataset
        dsAdapter = New SqlDataAdapter("", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        ' One adapter and one parameter set serve every query, each query text using only some of
        ' the parameters; a Nothing contact ID is sent as "".
        dsAdapter.SelectCommand.Parameters.AddWithValue("@ContactID", If(pContactID, String.Empty))
        dsAdapter.SelectCommand.Parameters.AddWithValue("@TabIndex", pTabIndex)
        dsAdapter.SelectCommand.Parameters.AddWithValue("@DocID", pDocID)
        dsAdapter.SelectCommand.Parameters.AddWithValue("@UserID", pUserID)
        dsAdapter.SelectCommand.Parameters.AddWithValue("@ProjID", pProjID)
        ' Adds one value for each @cfN placeholder in the custom-field IN list.
        For idxCustom As Integer = 0 To customValues.Length - 1
            dsAdapter.SelectCommand.Parameters.AddWithValue(customParams(idxCustom), customValues(idxCustom))
        Next
        Dim sqlIdx As Integer
        ' Queries run in index order and empty slots are skipped, so table names keep their group
        ' index: only groups 0 and 17 give "Table0" and "Table17".
        For sqlIdx = 0 To strSql.Length - 1
            If strSql(sqlIdx) = "" Then
            Else
                dsAdapter.SelectCommand.CommandText = strSql(sqlIdx)
                ' Filling with a table name creates that table in newDs; the adapter opens and
                ' closes the session connection itself when it is closed.
                dsAdapter.Fill(newDs, "Table" & sqlIdx)
            End If
        Next

        ' Each table holds the aliases of its query as column names, which gf_ReplaceMergeFields
        ' compares with the placeholders' field names.
        Return newDs

    End Function

#End Region

End Class
