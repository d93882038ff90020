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


End Module
