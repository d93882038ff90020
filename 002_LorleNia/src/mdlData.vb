Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports System.Data.SqlClient
Imports System.Data.OleDb.OleDbConnection
Imports System.Threading


''' <summary>
''' Shared data-access helpers for web pages: scalar, non-query and table reads over a
''' SqlConnection, builders for SQL value fragments, grid binding, and the per-session connection
''' setup that the other helpers fall back on. State lives in HttpContext.Current.Session, chiefly
''' "cnGlobal" (the main open connection), "gs_ConnectString" and "AOCommandTimeOut". Every method
''' here therefore needs a live request with session state enabled. Helpers given Nothing for the
''' connection call gp_cnGlobal and then read Session("cnGlobal"); helpers given a connection use it
''' as it is.
''' </summary>
Public Module mdlData

    ''' <summary>
    ''' Runs pString and returns the first column of the first row as text. Database NULL, no rows
    ''' and any execution error all come back as "", so callers cannot tell an empty value from a
    ''' failure.
    ''' </summary>
    Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection) As String
        ' Function returns the contents of the executed query. 
        '       Note: Just returns first value from the query!
        Dim lcms As SqlCommand
        Dim lcms_obj As Object
        ' A blank or whitespace-only query returns "" without touching the database; a Nothing
        ' query throws here, because Trim is called on it before the Try.
        If pString.Trim = String.Empty Then Return String.Empty
        ' A supplied connection is opened here only when it is Closed. Other states are passed
        ' through, and the command then fails inside the Try and yields "".
        If Not (pCN Is Nothing) Then
            If (pCN.State = ConnectionState.Closed) Then pCN.Open()
        Else
            ' With no connection supplied, gp_cnGlobal makes sure the session connection exists
            ' and is open, or ends the response with an error page. The session object is then
            ' used for this command.
            Call gp_cnGlobal()
            pCN = HttpContext.Current.Session("cnGlobal")
        End If
        lcms = New SqlCommand(pString, pCN)
        ' The session value is assigned through late-bound conversion, so it must hold something
        ' convertible to an Integer count of seconds. When it is absent, SqlCommand keeps its
        ' default timeout of 30 seconds.
        If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
            lcms.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
        End If

        Try
            lcms_obj = lcms.ExecuteScalar
            ' ExecuteScalar yields Nothing when the query returns no rows and DBNull.Value when
            ' the first cell is NULL; both are mapped to "" before ToString.
            If IsDBNull(lcms_obj) Or lcms_obj Is Nothing Then
                lcms_obj = ""
            End If
            Return lcms_obj.ToString()
        Catch ex As Exception
            Return String.Empty
        Finally
            lcms = Nothing
        End Try

    End Function

    '-----------------------------------------------------
    Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection, ByVal pdataType As String) As Double
        ' Return as some datatype
        Dim lcms As SqlCommand
        Dim lcms_obj As Object
        If pString.Trim = String.Empty Then Return 0
        If Not (pCN Is Nothing) Then
            If (pCN.State = ConnectionState.Closed) Then pCN.Open()
        Else
            Call gp_cnGlobal()
            pCN = HttpContext.Current.Session("cnGlobal")
        End If
        lcms = New SqlCommand(pString, pCN)
        If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
            lcms.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
        End If
        Try
            lcms_obj = lcms.ExecuteScalar
            If IsDBNull(lcms_obj) Or lcms_obj Is Nothing Then
                Return 0
            End If
            Return System.Convert.ToDouble(lcms_obj)
        Catch ex As Exception
            Return 0
        Finally
            lcms = Nothing
        End Try

    End Function
    '-------------------------------------------------------
    Function gf_ExecuteQuery(ByVal pCN As SqlConnection, ByVal pString As String) As Integer
        'purpose : Executes SQL 
        Dim lcms_cmd As SqlCommand
        ' Runs a non-query statement and returns the rows-affected count from ExecuteNonQuery. -1
        ' is the start value and is returned for a blank statement. Because On Error Resume Next
        ' skips a failing assignment, a statement that throws also returns -1. ExecuteNonQuery
        ' itself returns -1 for statements that report no count, so -1 does not by itself mean
        ' failure.
        Dim number_of_records_affected As Integer = -1
        If pString.Trim = "" Then
            Return number_of_records_affected
        End If
        If Not (pCN Is Nothing) Then
            If pCN.State = ConnectionState.Closed Then
                pCN.Open()
            End If
        Else
            Call gp_cnGlobal()
            pCN = HttpContext.Current.Session("cnGlobal")
        End If
        ' From here on, errors are swallowed, including a failing timeout conversion. Opening the
        ' connection above happens before this line, so errors there still reach the caller.
        On Error Resume Next
        lcms_cmd = New SqlCommand(pString, pCN)
        If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
            lcms_cmd.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
        End If
        number_of_records_affected = lcms_cmd.ExecuteNonQuery
        lcms_cmd = Nothing
        Return number_of_records_affected
    End Function


    ''' <summary>
    ''' Fills a DataTable named "AO" from SQL over pcnGlobal, either the whole result (optionally
    ''' capped) or one page of it. The connection may be closed, since SqlDataAdapter.Fill opens and
    ''' closes it itself in that case. Each Fill is tried once more after a 3-second pause. A second
    ''' failure is passed to gp_ExceptionHandler, and Nothing is returned.
    ''' </summary>
    Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, _
            ByVal SQL As String, _
            ByVal pCurrentPage As Int16, _
            ByVal pPageSize As Int16, _
            ByVal maxRecords As Integer, _
            Optional ByVal GetAllRows As Boolean = False _
            ) As DataTable
        ' Purpose : Returns a DataTable back to the caller -
        ' supports PAGING -
        ' so, the CurrentPage is relative to the number of records to be retrieved


        Dim lcms_da As SqlDataAdapter
        Dim lcms_ds As DataSet
        Dim lcms_dt_return_table As DataTable
        Dim startRecord As Integer

        'Creating instance of SqlDataAdapter and DataSet
        lcms_da = New SqlDataAdapter(SQL, pcnGlobal)
        lcms_ds = New DataSet
        lcms_dt_return_table = New DataTable
        ' Pages are zero-based: page 2 with size 20 gives startRecord 40, so rows 41 to 60 of the
        ' result are kept. Both operands are Int16, so the product is computed as Int16. With the
        ' default overflow checking, a product above 32767 (page 400 × size 100 = 40000) throws
        ' here, before the Try.
        startRecord = pCurrentPage * pPageSize

        Try
            'Using SqlDataAdapter's Fill Method to associate DataSet with SqlDataAdapter
            lcms_ds.EnforceConstraints = False
            ' GetAllRows ignores the page arguments. maxRecords > 0 keeps only the first
            ' maxRecords rows (Fill from record 0), while 0 or less loads everything.
            If GetAllRows = True Then
                If maxRecords > 0 Then

                    'If the execution of command gets an exception then execute sleep command for 3 seconds 
                    'and try to fill the DataAdapter
                    Try
                        lcms_da.Fill(lcms_ds, 0, maxRecords, "AO")
                    Catch exp As Exception

                        ' The retry repeats the same Fill once after a fixed 3000 ms Thread.Sleep,
                        ' which blocks the request thread. An exception from the retry escapes to
                        ' the outer Catch.
                        Thread.Sleep(3000)
                        lcms_da.Fill(lcms_ds, 0, maxRecords, "AO")
                    End Try
                Else
                    Try
                        lcms_da.Fill(lcms_ds, "AO")
                    Catch ex As Exception
                        Thread.Sleep(3000)
                        lcms_da.Fill(lcms_ds, "AO")

                    End Try
                End If
            Else
                Try
                    ' Paged read: Fill skips startRecord rows as it reads them and keeps up to
                    ' pPageSize, so the server still produces the earlier rows. A startRecord past
                    ' the end gives no rows.
                    lcms_da.Fill(lcms_ds, startRecord, pPageSize, "AO")
                Catch ex As Exception
                    Thread.Sleep(3000)
                    lcms_da.Fill(lcms_ds, startRecord, pPageSize, "AO")
                End Try
            End If

            'Loading the DataSet Table in DataTable
            lcms_dt_return_table = lcms_ds.Tables("AO")
            'Returns the DataTable to the Caller
            Return lcms_dt_return_table
        Catch ex As Exception
            Call gp_ExceptionHandler(ex)
            ' Callers must test the result for Nothing; the error has already gone to
            ' gp_ExceptionHandler.
            Return Nothing
        Finally

            'Disposing all the Objects and Releasing the Memory
            lcms_dt_return_table.Dispose()
            lcms_ds.Dispose()
            lcms_da.Dispose()

        End Try


    End Function


    ''' <summary>
    ''' Unpaged form of gf_GetDataTable. The whole result goes into table "AO", with one retry after
    ''' 3 seconds. A second failure returns Nothing without calling gp_ExceptionHandler.
    ''' </summary>
    Function gf_GetDataTable2(ByRef pcnGlobal As SqlConnection, ByVal SQL As String) As DataTable
        ' Purpose : Same as gf_GetDataTable but w/o PAGING
        ' Returns a datatable of the passed SQL String


        Dim lcms_da As SqlDataAdapter
        Dim lcms_ds As DataSet
        Dim lcms_dt_return_table As DataTable

        'Creating instance of SqlDataAdapter and DataSet
        lcms_da = New SqlDataAdapter(SQL, pcnGlobal)
        lcms_ds = New DataSet
        lcms_dt_return_table = New DataTable

        lcms_ds.EnforceConstraints = False

        Try
            Try
                lcms_da.Fill(lcms_ds, "AO")
            Catch exp2 As Exception
                Thread.Sleep(3000)
                lcms_da.Fill(lcms_ds, "AO")
            End Try

            'Loading the DataSet Table in DataTable
            lcms_dt_return_table = lcms_ds.Tables("AO")
            'Returns the DataTable to the Caller
            Return lcms_dt_return_table

            'Catching the Exception
        Catch ex As Exception
            Return Nothing
        Finally

            'Disposing all the Objects and Releasing the Memory
            lcms_dt_return_table.Dispose()
            lcms_ds.Dispose()
            lcms_da.Dispose()

        End Try

    End Function
    'Enclose a OleDb query within Exception Handling to catch bad entries
    Function gf_GetDataTableOLEDB(ByVal pSQL As String, ByVal pConn As OleDb.OleDbConnection) As DataTable
        ' Loads pSQL through an OleDb adapter straight into a DataTable, returning Nothing on any
        ' error. BeginLoadData turns off notifications, index upkeep and constraint checks during
        ' Fill, and EndLoadData turns them back on. A constraint violation raised by EndLoadData
        ' is caught and also yields Nothing. As with the SQL adapters, Fill opens and closes a
        ' closed pConn.
        Dim lcms_dt_Return_Table As DataTable = Nothing
        Dim lcms_da As OleDb.OleDbDataAdapter = Nothing
        Try

            lcms_dt_Return_Table = New DataTable
            lcms_da = New OleDb.OleDbDataAdapter(pSQL, pConn)
            lcms_dt_Return_Table.BeginLoadData()

            'Loading the DataSet Table in DataTable
            lcms_da.Fill(lcms_dt_Return_Table)
            lcms_dt_Return_Table.EndLoadData()
            'Returns the DataTable to the Caller
            Return lcms_dt_Return_Table

            'Catching the Exception
        Catch ex As Exception
            Return Nothing
        Finally

            'Disposing all the Objects and Releasing the Memory
            lcms_da.Dispose()

        End Try
    End Function
    
    ''' <summary>
    ''' Runs SQL on Session("cnGlobal") as it stands, without calling gp_cnGlobal. If that object is
    ''' missing, the fill fails and Nothing comes back. Returns the Rows of the result, or Nothing
    ''' both when the query fails and when it returns no rows, so callers test for Nothing rather
    ''' than Count = 0.
    ''' </summary>
    Function gf_GetDataRows(ByVal SQL As String) As DataRowCollection
        Dim lcmo_Dt As DataTable
        Dim lcms_cnGlobal As SqlConnection

        lcms_cnGlobal = HttpContext.Current.Session("cnGlobal")

        lcmo_Dt = gf_GetDataTable2(lcms_cnGlobal, SQL)

        ' AndAlso keeps Rows.Count from being read when gf_GetDataTable2 returned Nothing.
        If Not lcmo_Dt Is Nothing AndAlso lcmo_Dt.Rows.Count > 0 Then
            Return lcmo_Dt.Rows
        Else
            Return Nothing
        End If
    End Function


    Function gf_DeleteRecord( _
                ByVal ls_KeyValue As String, _
                ByVal ls_KeyName As String, _
                ByVal ls_TableName As String, _
                ByVal ls_DataProvider As String, _
                ByRef pCN As SqlClient.SqlConnection) As Int16
        ' Purpose : Delete a record from table. Returns 1 if the KeyValue is empty.

        Dim lcl_CMS As SqlCommand
        Dim sql As String

        If ls_KeyValue = "" Then
            Return (1)
        End If

        sql = "DELETE FROM " & ls_TableName & " "
        sql = sql & "WHERE " & ls_KeyName & " = @KeyValue;"

        lcl_CMS = New SqlClient.SqlCommand(sql, pCN)
        ' AddWithValue types the parameter as nvarchar from the String, and SQL Server converts it
        ' to the key column's type. A value that cannot convert, such as "abc" for an int key,
        ' raises an error when the command runs.
        lcl_CMS.Parameters.AddWithValue("@KeyValue", ls_KeyValue)
        If Not HttpContext.Current.Session("AOCommandTimeOut") Is Nothing Then
            lcl_CMS.CommandTimeout = HttpContext.Current.Session("AOCommandTimeOut")
        End If
        lcl_CMS.ExecuteNonQuery()

        Return (0)
    End Function

    ''' <summary>
    ''' Builds one "Field = value" item for an UPDATE SET list. An empty pValue becomes the unquoted
    ''' keyword NULL, so ("Notes", "") gives "Notes = NULL". The one exception is a date field named
    ''' lastupdated.
    ''' </summary>
    Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String") As String
        ' Purpose : Create a name/value string for inserting into a SQL string

        Dim lcmsvalue As String
        Dim temp As String = ""

        lcmsvalue = pValue


        ' Matching is case-insensitive, so "Number" and "NUMBER" both take the number path. The
        ' default "String", and any type not listed, falls to Case Else.
        Select Case pDataType.ToLower
            Case "guid"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    ' GUIDs are wrapped in braces and single quotes, with any single quotes
                    ' doubled, so "1A2B" becomes '{1A2B}'. Nothing checks that the text is a GUID.
                    lcmsvalue = "'{" & lcmsvalue.Replace("'", "''") & "}'"
                End If
            Case "number"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    ' Numbers pass through gf_ConvertUSNumToGlobalDecimal, CDec and
                    ' gf_ConvertNumToUSDecimal and are emitted unquoted. A value CDec cannot
                    ' convert throws to the caller. A non-numeric intermediate makes the whole
                    ' function return "", with no field name.
                    temp = ""
                    temp = CDec(EvvaNex.GlobalProc.gf_ConvertUSNumToGlobalDecimal(lcmsvalue))
                    If IsNumeric(temp) Then
                        temp = gf_ConvertNumToUSDecimal(temp)
                        lcmsvalue = "" & temp & ""
                    Else
                        lcmsvalue = ""
                        Return lcmsvalue
                    End If

                End If
            Case "currency"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    ' Currency is rounded to 2 places and written unquoted, with no digit
                    ' grouping, no parentheses for negatives and no leading zero. So "1234.5"
                    ' gives 1234.50, "0.5" gives .50 and "-3" gives -3.00. CType to Decimal and
                    ' FormatNumber both follow the current culture.
                    lcmsvalue = FormatNumber(CType(lcmsvalue, Decimal), 2, TriState.False, TriState.False, TriState.False)
                End If
            Case "date"
                ' A field named lastupdated, in any letter case, always gets the current UTC time
                ' formatted by MakeUSDATE, whatever pValue was. Such a column is therefore stamped
                ' on every update built here.
                If pFieldName.ToLower = "lastupdated" Then lcmsvalue = MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    ' Dates are passed as quoted text with single quotes doubled. Nothing here
                    ' parses them, so the text must already be in a form SQL Server accepts.
                    lcmsvalue = "'" & lcmsvalue.Replace("'", "''") & "'"
                End If
            Case Else ' string
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    ' Unlike the guid and date branches, no quote doubling happens here. The text
                    ' is passed through gf_CleanString and only then wrapped in quotes.
                    lcmsvalue = gf_CleanString(lcmsvalue)
                    lcmsvalue = "'" & lcmsvalue & "'"
                End If
        End Select


        ' The field name is prefixed unquoted, so ("Amount", "12", "currency") returns "Amount =
        ' 12.00".
        lcmsvalue = pFieldName & " = " & lcmsvalue
        Return lcmsvalue

    End Function
    ''' <summary>
    ''' Insert counterpart of gf_AppendSQLUpdateString. It uses the same per-type formatting but
    ''' returns only the value, ready for a VALUES list. It adds a "date2" type and has no
    ''' lastupdated override. An invalid number also leaves "" as the result here.
    ''' </summary>
    Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String") As String

        ' Purpose : Create a name/value string for inserting into a SQL string


        Dim lcmsvalue As String
        Dim temp As String = ""

        lcmsvalue = pValue

        Select Case pDataType.ToLower
            Case "guid"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    lcmsvalue = "'{" & lcmsvalue.Replace("'", "''") & "}'"
                End If
            Case "number"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    temp = ""
                    temp = CDec(EvvaNex.GlobalProc.gf_ConvertUSNumToGlobalDecimal(lcmsvalue))
                    If IsNumeric(temp) Then
                        temp = gf_ConvertNumToUSDecimal(temp)
                        lcmsvalue = "" & temp & ""
                    Else
                        lcmsvalue = ""
                    End If
                End If
            Case "currency"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    lcmsvalue = FormatNumber(CType(lcmsvalue, Decimal), 2, TriState.False, TriState.False, TriState.False)
                End If
            Case "date", "date2"
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    If pDataType.ToLower = "date2" Then
                        ' date2 treats the text as local server time and shifts it to UTC. The
                        ' string is implicitly converted to Date, converted, and turned back into
                        ' a string in the current culture's format before quoting. With the server
                        ' at UTC+2, 10:00 becomes 08:00. Text that does not parse as a date
                        ' throws.
                        lcmsvalue = TimeZone.CurrentTimeZone.ToUniversalTime(lcmsvalue)
                    End If
                    lcmsvalue = "'" & lcmsvalue.Replace("'", "''") & "'"
                End If
            Case Else ' string
                If lcmsvalue = "" Then
                    lcmsvalue = "NULL"
                Else
                    lcmsvalue = gf_CleanString(lcmsvalue)
                    lcmsvalue = "'" & lcmsvalue & "'"
                End If
        End Select

        Return lcmsvalue

    End Function

    Function gf_ValidateConstraints(ByVal pValue As Object, Optional ByVal pDataType As String = "String") As Object
        ' Returns the trimmed text of pValue, or DBNull.Value when that is empty, so blank input
        ' can go into nullable columns. The result is always a String or DBNull. pValue must not
        ' be Nothing, because ToString is called on it, and IIf evaluates both branches, so the
        ' trim runs even for blank input.
        Return IIf(pValue.ToString.Trim = "", DBNull.Value, pValue.ToString.Trim)
    End Function

    ''' <summary>
    ''' Builds the session connection string and keeps one open SqlConnection per session in
    ''' Session("cnGlobal"). Call with True (the default) to create or reopen it, or False to close
    ''' it. In HOST mode the string must already be in Session("gs_ConnectString"); otherwise it is
    ''' rebuilt on every call from the settings file at Session("gs_SettingPath"). Most failures
    ''' write an HTML page via gf_BuildHTMLErrMsg and call Response.End, which stops the request
    ''' instead of returning to the caller.
    ''' </summary>
    Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        ' To Create SQL Connection Object and Open Connection
        Dim ls_ConnectString_To_Find As String = ""
        ' Session values are compared with "=" through late binding. A missing "Mode" key
        ' therefore counts as not HOST, and a missing "gs_ConnectString" compares equal to "".
        If HttpContext.Current.Session("Mode") = "HOST" Then
            HttpContext.Current.Session("gs_DataProvider") = "SQL"

            ' HOST mode skips the settings file. When no connection string has been placed in the
            ' session, an error page is written and the request ends.
            If HttpContext.Current.Session("gs_ConnectString") = "" Then
                Dim lsMessage As String = ""
                Dim lsInstruction As String = ""

                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                lsMessage += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectString") & "<BR><BR><BR>"
                lsInstruction = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Else

            ' Each ff_GetSettings call reads one key from the APPSETTINGS section of that settings
            ' file. ProdCode and PWD are passed through DoDecrypt; the rest are used as read.
            HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))

            ' This code prepares the Login - so cannot use this for fetching settings from the db... :)
            HttpContext.Current.Session("ProdCode") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))


            HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

            ' UseWinAuth is read again for the local test. Blank is treated as "0", meaning SQL
            ' login; any other text, such as "1", selects Windows authentication.
            Dim ls_WinAuth As String = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
            If ls_WinAuth.Trim = "" Then ls_WinAuth = "0"
            If ls_WinAuth.Trim = "0" Then
                ' SQL login string. Persist Security Info=True keeps the password in
                ' SqlConnection.ConnectionString after Open, so the stored connection's string can
                ' still equal the rebuilt one in the reuse check below. Both branches use a
                ' 180-second connection timeout.
                HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=True;" & _
                "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";" & _
                "Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";" & _
                "User ID=" & HttpContext.Current.Session("gs_saUID") & ";" & _
                "Password=" & HttpContext.Current.Session("gs_saPWD") & ";Connection Timeout=180;"
            Else
                ' With Integrated Security=SSPI the connection uses the process's Windows
                ' identity, so no user or password goes into the string.
                HttpContext.Current.Session("gs_ConnectString") = "Persist Security Info=False;" & _
                "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";" & _
                "Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";" & _
                "Integrated Security = SSPI;Connection Timeout=180;"
            End If
            ' In this branch the rebuilt string always contains its fixed keywords and is never
            ' empty. In practice this check trips only when ProdCode is missing or decrypts to
            ' empty.
            If HttpContext.Current.Session("gs_ConnectString") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                Dim lsMessage As String = ""
                Dim lsInstruction As String = ""


                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                        ' Before the connection string is shown on the error page, each occurrence
                        ' of the database password and of Session("Password") is replaced by
                        ' *****. If neither is set, the displayed string stays empty.
                        ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If
                    If (HttpContext.Current.Session("Password") <> "") Then
                        ls_ConnectString_To_Find = If(ls_ConnectString_To_Find <> "", ls_ConnectString_To_Find, HttpContext.Current.Session("gs_ConnectString").ToString).Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If

                Else
                    ls_ConnectString_To_Find = ""
                End If
                lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                lsMessage += "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                ' The link on the error page comes from Session("strAdminPage"), and & "" turns a
                ' missing value into "".
                lsInstruction = HttpContext.Current.Session("gs_MyProductName") + " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "

                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, HttpContext.Current.Session("strAdminPage") & ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If

        End If


        Select Case Flag
            Case True
                ' Purpose : Input for Flag is True if cnGlobal is to be activated. 
                '          False if it is to be deactivated.
                '          Variable cnGlobal is defined INSIDE these functions.
                '          This procedure activates cnGlobal only once per session.

                'Checking Session's cnGlobal is not Nothing

                If (HttpContext.Current.Session("cnGlobal") Is Nothing = False) Then
                    ' An existing session connection is reused only while its connection string
                    ' equals the one just built. After a settings change, a new connection is
                    ' opened and stored in its place. A reused connection is reopened only when
                    ' Closed; other states are left as they are.
                    If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectString") Then
                        'Checking Whether the Session's cnGlobal is Closed
                        If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Closed Then
                            Try

                                'If it is Closed then open the connection
                                CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Open()
                            Catch ex As Exception
                                Dim lsMessage As String = ""
                                Dim lsInstruction As String = ""

                                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                ls_ConnectString_To_Find = ""
                                If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                Else
                                    ls_ConnectString_To_Find = ""
                                End If
                                lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                                lsMessage += "Error Message:-  " & ex.Message & "<BR>"
                                lsMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                lsMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' Constructing the connection is outside the Try, and only SqlException is
                        ' caught. A malformed string, or any other non-SQL exception from Open,
                        ' propagates to the caller.
                        Dim cn1 As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                        Try
                            cn1.Open()
                            HttpContext.Current.Session("cnGlobal") = cn1
                        Catch sqlex As SqlException
                            Dim lsMessage As String = ""
                            Dim lsInstruction As String = ""

                            lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectString_To_Find = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_ConnectString_To_Find = ""
                            End If
                            lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                            lsMessage += "Error Message:-  " & sqlex.Message & "<BR>"
                            lsMessage += "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                            lsMessage += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                            lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' First call in a session: the connection is stored only after Open succeeds,
                    ' so Session("cnGlobal") stays Nothing after a failure.
                    Dim cn1 As New SqlConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cn1.Open()
                        HttpContext.Current.Session("cnGlobal") = cn1
                    Catch sqlex As SqlException

                        ' A login failure gets its own message pointing the administrator to the
                        ' database screen. Because Response.End stops the request, the generic
                        ' message below is written only for other SQL errors.
                        If sqlex.Message.ToLower.Contains("login failed for user") Then
                            Dim lsMessage As String = ""
                            Dim lsInstruction As String = ""

                            lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectString_To_Find = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_ConnectString_To_Find = ""
                            End If
                            lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"

                            lsMessage += "Your database password is incorrect. "
                            lsInstruction = "If you are administrator, please click on below link and open your existing data file."""
                            lsInstruction += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                        Dim lsMessage1 As String = ""
                        Dim lsInstruction1 As String = ""

                        lsMessage1 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectString_To_Find = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectString_To_Find = ""
                        End If
                        lsMessage1 += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                        lsMessage1 += "Error Message:-  " & sqlex.Message & "<BR>"
                        lsMessage1 += "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                        lsMessage1 += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                        lsInstruction1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage1, lsInstruction1, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    Catch ex As Exception
                        Dim lsMessage As String = ""
                        Dim lsInstruction As String = ""

                        lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectString_To_Find = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectString_To_Find = ""
                        End If
                        lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                        lsMessage += "Error Message:-  " & ex.Message & "<BR>"
                        lsMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        lsMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsMessage, lsInstruction, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()

                    End Try

                End If
            ' Closing keeps the SqlConnection object in Session("cnGlobal"). A later
            ' gp_cnGlobal(True) with an unchanged connection string then reopens that same object
            ' rather than creating a new one.
            Case Else
                ' Function should be called as - gp_cnGlobal(False) to deactivate cnGlobal ...
                ' Purpose : To deactivate cnGlobal / Close cnGlobal
                If (HttpContext.Current.Session("cnGlobal") Is Nothing = False) Then
                    ' Only an Open connection is closed; one in any other state is left as it is.
                    If CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).State = ConnectionState.Open Then
                        CType(HttpContext.Current.Session("cnGlobal"), SqlConnection).Close()
                    End If
                End If
        End Select
    End Sub

    '************************************************
    '*
    '*   Routine:  gp_BindGrid

    '*   Purpose:  To maintain min 15 rows and displaying data
    '*
    ' *   Inputs:  ByRef grid
    '*             ByRef pTable
    '*
    '*   Returns: -
    '*
    '*************************************************

    Sub gp_BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)

        ' Binds pTable to grid, first padding it with blank rows on the employee, vendor, project
        ' and client pages. The page is recognised by the last segment of the request path without
        ' ".aspx", compared case-insensitively. FileInfo is used only to take that last segment.
        Dim lsPagePath As String = HttpContext.Current.Request.Url.AbsolutePath
        Dim lFileInfo As New System.IO.FileInfo(lsPagePath)
        Dim ls_PageName As String = lFileInfo.Name.Replace(".aspx", "")

        Dim i As Integer
        Dim dr As DataRow

        ' Tables with 15 or more rows, and tables on all other pages, are bound unchanged.
        If pTable.Rows.Count < 15 Then
            Select Case ls_PageName.ToUpper
                Case "EMPLOYEE", "VENDOR", "PROJECT", "CLIENT"

                    ' The loop runs from the current count up to 15 inclusive. A table with 10
                    ' rows gets 6 new rows and ends with 16, and an empty table ends with 16 blank
                    ' rows. The rows are added to the caller's own table.
                    For i = pTable.Rows.Count To 15
                        dr = pTable.NewRow()
                        'this condition added for inserting date field for employee,vendor Project and Client module 
                        'for avoiding the Script Error Message in HTML text editor of MSIE
                        Select Case ls_PageName.ToUpper
                            Case "EMPLOYEE", "VENDOR", "PROJECT"
                                ' On three of the four pages the first column of each padding row
                                ' is set to "", so that column must accept a string. Client
                                ' padding rows are left all-DBNull.
                                dr.Item(0) = ""

                        End Select
                        pTable.Rows.Add(dr)
                    Next
            End Select
        End If

        grid.DataSource = Nothing
        grid.DataSource = pTable
        grid.DataBind()
    End Sub

    '************************************************
    '*
    '*   Routine:  gf_GetDataTableByProcedureCall

    '*   Purpose:  To pass parameters which are decalred in SP and executes the SP and returns the table

    '*
    ' *   Inputs:  ByRef pcnGlobal
    '*             ByVal pStoredProcedure_Name
    '*             ByVal pParameterID
    '*             ByVal pParameterValue
    '*
    '*   Returns: DataTable
    '*
    '*************************************************

    Function gf_GetDataTableByProcedureCall(ByRef pcnGlobal As SqlConnection, ByVal pStoredProcedure_Name As String, ByVal pParameterID As String, ByVal pParameterValue As Integer) As DataTable
        ' Runs the named stored procedure with a single Integer input parameter and returns its
        ' first result set as table "AO". Any error returns Nothing, with no retry and no error
        ' handler. pParameterID is the parameter name as the procedure declares it, such as "@ID".
        ' The connection may be closed, since Fill opens and closes it.
        Dim lcms_da As SqlDataAdapter
        lcms_da = New SqlDataAdapter(pStoredProcedure_Name, pcnGlobal)
        Dim pParameter As SqlParameter
        ' The value is passed as an Integer, so the parameter is typed as int.
        pParameter = New SqlParameter(pParameterID, pParameterValue)
        pParameter.Direction = ParameterDirection.Input
        lcms_da.SelectCommand.Parameters.Add(pParameter)
        ' With CommandType StoredProcedure, the adapter's command text is the procedure name, so
        ' pStoredProcedure_Name must hold only that name, with no EXEC or arguments.
        lcms_da.SelectCommand.CommandType = CommandType.StoredProcedure
        If pParameter.Value Is Nothing Or IsDBNull(pParameter.Value) Then
            pParameterValue = 1234
        End If

        Dim lcms_ds As DataSet
        Dim lcms_dt_return_table As DataTable
        lcms_ds = New DataSet
        lcms_dt_return_table = New DataTable
        Try
            lcms_ds.EnforceConstraints = False
            ' Only the first result set lands in "AO". Further result sets from the procedure
            ' become extra tables in the DataSet and are not returned.
            lcms_da.Fill(lcms_ds, "AO")


            'Loading the DataSet Table in DataTable
            lcms_dt_return_table = lcms_ds.Tables("AO")
            'Returns the DataTable to the Caller
            Return lcms_dt_return_table
        Catch ex As Exception
            Return Nothing
        Finally

            'Disposing all the Objects and Releasing the Memory
            lcms_dt_return_table.Dispose()
            lcms_ds.Dispose()
            lcms_da.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Counterpart of gp_cnGlobal for a second database on the same server, whose catalog is the
    ''' configured InitialCatalog with "ARK" appended, so "Office" becomes "OfficeARK". It keeps its
    ''' own keys (gs_ConnectStringArk, gs_InitialCatalogArk, cnGlobalArk) but rewrites shared ones
    ''' such as gs_saUID, gs_saPWD and ProdCode from the same settings. It writes no error page and
    ''' never ends the response, so callers must check Session("cnGlobalArk") before use.
    ''' </summary>
    Public Sub gp_cnGlobalArk(Optional ByVal Flag As Boolean = True)
        ' To Create SQL Connection Object and Open Connection
        Dim ls_ConnectString_To_Find As String = ""
        If HttpContext.Current.Session("Mode") = "HOST" Then
            HttpContext.Current.Session("gs_DataProvider") = "SQL"

            ' HOST mode needs gs_ConnectStringArk in the session beforehand. When it is empty, the
            ' sub returns without opening anything.
            If HttpContext.Current.Session("gs_ConnectStringArk") = "" Then
                Dim lsMessage As String = ""
                Dim lsInstruction As String = ""

                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                lsMessage += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectStringArk") & "<BR><BR><BR>"
                lsInstruction = "If the Problem still persists, please Contact Technical Support for more Assistance. "

                Exit Sub
            End If
        Else

            HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))

            ' This code prepares the Login - so cannot use this for fetching settings from the db... :)
            HttpContext.Current.Session("ProdCode") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalogArk") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath")) & "ARK"


            HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_saPWD") = ArchiOfficeAdmin.mdlGProc.DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
            HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

            Dim ls_WinAuth As String = ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
            If ls_WinAuth.Trim = "" Then ls_WinAuth = "0"
            If ls_WinAuth.Trim = "0" Then
                HttpContext.Current.Session("gs_ConnectStringArk") = "Persist Security Info=True;" & _
                "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";" & _
                "Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalogArk") & ";" & _
                "User ID=" & HttpContext.Current.Session("gs_saUID") & ";" & _
                "Password=" & HttpContext.Current.Session("gs_saPWD") & ";Connection Timeout=180;"
            Else
                HttpContext.Current.Session("gs_ConnectStringArk") = "Persist Security Info=False;" & _
                "Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";" & _
                "Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalogArk") & ";" & _
                "Integrated Security = SSPI;Connection Timeout=180;"
            End If
            ' As in gp_cnGlobal, the string built above is never empty, so this trips when
            ' ProdCode is empty. The sub then returns without touching cnGlobalArk.
            If HttpContext.Current.Session("gs_ConnectStringArk") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
                Dim lsMessage As String = ""
                Dim lsInstruction As String = ""


                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                        ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If
                    If (HttpContext.Current.Session("Password") <> "") Then
                        ls_ConnectString_To_Find = If(ls_ConnectString_To_Find <> "", ls_ConnectString_To_Find, HttpContext.Current.Session("gs_ConnectStringArk").ToString).Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If

                Else
                    ls_ConnectString_To_Find = ""
                End If
                lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                lsMessage += "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                lsInstruction = HttpContext.Current.Session("gs_MyProductName") + " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "

                Exit Sub
            End If

        End If


        Select Case Flag
            Case True
                ' Purpose : Input for Flag is True if cnGlobal is to be activated. 
                '          False if it is to be deactivated.
                '          Variable cnGlobal is defined INSIDE these functions.
                '          This procedure activates cnGlobal only once per session.

                'Checking Session's cnGlobal is not Nothing

                If (HttpContext.Current.Session("cnGlobalArk") Is Nothing = False) Then
                    ' Same reuse rule as gp_cnGlobal: the stored connection is kept while its
                    ' string matches the rebuilt one and is reopened if Closed. A failed reopen is
                    ' caught and leaves it Closed.
                    If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringArk") Then
                        'Checking Whether the Session's cnGlobal is Closed
                        If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).State = ConnectionState.Closed Then
                            Try

                                'If it is Closed then open the connection
                                CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).Open()
                            Catch ex As Exception
                                Dim lsMessage As String = ""
                                Dim lsInstruction As String = ""

                                lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                ls_ConnectString_To_Find = ""
                                If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                Else
                                    ls_ConnectString_To_Find = ""
                                End If
                                lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                                lsMessage += "Error Message:-  " & ex.Message & "<BR>"
                                lsMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                                lsMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                                lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"

                            End Try
                        End If
                    Else
                        ' The new connection replaces Session("cnGlobalArk") only after Open
                        ' succeeds. On a SqlException the previous object stays in the session
                        ' unchanged; other exceptions propagate.
                        Dim cn1 As New SqlConnection(HttpContext.Current.Session("gs_ConnectStringArk"))
                        Try
                            cn1.Open()
                            HttpContext.Current.Session("cnGlobalArk") = cn1
                        Catch sqlex As SqlException
                            Dim lsMessage As String = ""
                            Dim lsInstruction As String = ""

                            lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectString_To_Find = ""
                            If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_ConnectString_To_Find = ""
                            End If
                            lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                            lsMessage += "Error Message:-  " & sqlex.Message & "<BR>"
                            lsMessage += "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                            lsMessage += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                            lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"

                        End Try
                    End If
                Else
                    Dim cn1 As New SqlConnection(HttpContext.Current.Session("gs_ConnectStringArk"))
                    Try
                        cn1.Open()
                        HttpContext.Current.Session("cnGlobalArk") = cn1
                    Catch sqlex As SqlException

                        ' Login failures, other SQL errors and any other exception all end the
                        ' same way here: the catch completes and the sub returns with
                        ' Session("cnGlobalArk") still unset.
                        If sqlex.Message.ToLower.Contains("login failed for user") Then
                            Dim lsMessage As String = ""
                            Dim lsInstruction As String = ""

                            lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnectString_To_Find = ""
                            If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                ls_ConnectString_To_Find = ""
                            End If
                            lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"

                            lsMessage += "Your database password is incorrect. "
                            lsInstruction = "If you are administrator, please click on below link and open your existing data file."""
                            lsInstruction += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"

                        End If
                        Dim lsMessage1 As String = ""
                        Dim lsInstruction1 As String = ""

                        lsMessage1 = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectString_To_Find = ""
                        If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectString_To_Find = ""
                        End If
                        lsMessage1 += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                        lsMessage1 += "Error Message:-  " & sqlex.Message & "<BR>"
                        lsMessage1 += "Error Stack Trace :-  " & sqlex.StackTrace & "<BR>"
                        lsMessage1 += "Error Source :-  " & sqlex.Source & "<BR><BR><BR>"
                        lsInstruction1 = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"

                    Catch ex As Exception
                        Dim lsMessage As String = ""
                        Dim lsInstruction As String = ""

                        lsMessage = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnectString_To_Find = ""
                        If HttpContext.Current.Session("gs_ConnectStringArk") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnectString_To_Find = HttpContext.Current.Session("gs_ConnectStringArk").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnectString_To_Find = ""
                        End If
                        lsMessage += "Database Connection String : " & ls_ConnectString_To_Find & "<BR>"
                        lsMessage += "Error Message:-  " & ex.Message & "<BR>"
                        lsMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        lsMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        lsInstruction = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"

                    End Try

                End If
            ' False closes an open cnGlobalArk but leaves the object in the session, so a later
            ' call with an unchanged string reopens it.
            Case Else
                ' Function should be called as - gp_cnGlobalArk(False) to deactivate cnGlobalArk ...
                ' Purpose : To deactivate cnGlobalArk / Close cnGlobalArk
                If (HttpContext.Current.Session("cnGlobalArk") Is Nothing = False) Then
                    If CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).State = ConnectionState.Open Then
                        CType(HttpContext.Current.Session("cnGlobalArk"), SqlConnection).Close()
                    End If
                End If
        End Select
    End Sub

End Module
