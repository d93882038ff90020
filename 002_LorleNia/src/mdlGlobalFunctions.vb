Imports System.Globalization

''' <summary>
''' Date and number text for the T-SQL that the code builds by concatenation: month/day/year dates
''' and "." decimals, whatever the user's culture is; and the lists' quick search.
''' </summary>
Public Module mdlGlobalFunctions

    ''' <summary>
    ''' A date (or date text in the current culture) as MM/dd/yyyy; anything that is not a date
    ''' gives "", so IsDate on the result tells whether a date was given.
    ''' </summary>
    Public Function gf_GetMeDate(ByVal pDate As Object) As String
        If pDate Is Nothing OrElse IsDBNull(pDate) OrElse Not IsDate(pDate) Then Return ""
        Return CDate(pDate).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Month/day/year, with the 24-hour time when pWithTime is set.</summary>
    Public Function MakeUSDATE(ByVal inDate As Date, ByVal pWithTime As Boolean) As String
        MakeUSDATE = CStr(inDate.Month) & "/" & CStr(inDate.Day) & "/" & CStr(inDate.Year)
        If pWithTime Then MakeUSDATE &= " " & inDate.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A number as text with "." as decimal separator and no grouping.</summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal pValue As Object) As String
        Return CDec(pValue).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The rows of a list's query (pSQL: SELECT ... FROM pTable joins [WHERE ...] [ORDER BY ...])
    ''' where any of pFields contains pFind; the find text goes as a parameter.
    ''' </summary>
    Public Function gf_QuickSearchTable(ByVal pSQL As String, ByVal pTable As String, ByVal pFields As String(), ByVal pFind As String) As DataTable
        Dim lOrderBy As String = ""
        Dim i As Integer = pSQL.LastIndexOf(" ORDER BY ", StringComparison.OrdinalIgnoreCase)
        If i >= 0 Then
            lOrderBy = pSQL.Substring(i)
            pSQL = pSQL.Substring(0, i)
        End If
        Dim lFrom As Integer = Math.Max(0, pSQL.LastIndexOf(pTable, StringComparison.OrdinalIgnoreCase))
        Dim lJoin As String = If(pSQL.IndexOf(" WHERE ", lFrom, StringComparison.OrdinalIgnoreCase) >= 0, " AND ", " WHERE ")
        Dim lMatch As String = String.Join(" OR ", pFields.Select(Function(f) f & " LIKE @find"))
        Dim cmd As New SqlClient.SqlCommand(pSQL & lJoin & "(" & lMatch & ")" & lOrderBy)
        cmd.Parameters.Add("@find", SqlDbType.NVarChar).Value = "%" & pFind & "%"
        Return TypeHelper.gf_GetDataTable(cmd)
    End Function

    ''' <summary>
    ''' The web map of an address, for window.open: a contact's address tab (pTabName given) or a
    ''' project's address (pTabName empty); pMapType "StreetMap" shows the place, "Direction" the way there.
    ''' </summary>
    Public Function gf_getMapURL(ByVal pID As Object, ByVal pMapType As String, ByVal pTabName As String) As String
        Dim cmd As New SqlClient.SqlCommand()
        If String.IsNullOrEmpty(pTabName) Then
            cmd.CommandText = "SELECT TOP 1 project_address1, project_city, project_state, project_zip, project_country FROM project_address WHERE project_id = @id"
        Else
            cmd.CommandText = "SELECT TOP 1 address1, city, state, zip, country FROM address WHERE contact_id = @id AND tab_name = @tab"
            cmd.Parameters.Add("@tab", SqlDbType.NVarChar).Value = pTabName
        End If
        cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = New Guid(pID.ToString())
        Dim lTable As DataTable = TypeHelper.gf_GetDataTable(cmd)
        Dim lPlace As String = ""
        If lTable.Rows.Count > 0 Then lPlace = String.Join(" ", lTable.Rows(0).ItemArray.Select(Function(v) v.ToString().Trim()).Where(Function(v) v <> ""))
        If pMapType = "Direction" Then Return "https://www.google.com/maps/dir/?api=1&destination=" & Uri.EscapeDataString(lPlace)
        Return "https://www.google.com/maps/search/?api=1&query=" & Uri.EscapeDataString(lPlace)
    End Function


    ''' <summary>The highest pColumn of pTable's rows that pWhere (" WHERE ..." or "") and pExtra select; 0 when there are none.</summary>
    Public Function gf_GetSortOrder(ByVal pTable As String, ByVal pWhere As String, ByVal pExtra As String, ByVal pColumn As String) As Integer
        Dim lValue As String = gf_ExecuteQueryScalar("SELECT MAX(" & pColumn & ") FROM " & pTable & " " & pWhere & " " & pExtra, HttpContext.Current.Session("cnGlobal")) & ""
        Return If(lValue = "", 0, CInt(lValue))
    End Function


    ' The settings, clean-string and error-page helpers that 001 calls as mdlGlobalFunctions stand
    ' once, in the Admin app's mdlGProc. Those read and write on cnGlobal as it is, so a connection
    ' a helper has closed (project_phase.Get_Project_phases closes it) is opened again first, as
    ' mdlData's helpers do.
    Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String, Optional ByVal pDefault As String = "", Optional ByVal pType As String = "String") As String
        OpenClosedGlobalConnection()
        Return ArchiOfficeAdmin.mdlGProc.gf_GetSettings(AppName, KeyName, pDefault, pType)
    End Function

    Public Function gf_WriteSettings(ByVal AppName As String, ByVal KeyName As String, ByVal value As String)
        OpenClosedGlobalConnection()
        Return ArchiOfficeAdmin.mdlGProc.gf_WriteSettings(AppName, KeyName, value)
    End Function

    Private Sub OpenClosedGlobalConnection()
        If TryCast(HttpContext.Current?.Session?("cnGlobal"), SqlClient.SqlConnection)?.State = ConnectionState.Closed Then HttpContext.Current.Session("cnGlobal").Open()
    End Sub

    Public Function gf_CleanString(ByVal sInput As String) As String
        Return ArchiOfficeAdmin.mdlGProc.gf_CleanString(sInput)
    End Function

    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
        Return ArchiOfficeAdmin.mdlGProc.gf_BuildHTMLErrMsg(pErrMessage, pErrSuggestion, pReturnPage)
    End Function

End Module
