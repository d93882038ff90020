' Checks product licensing for a web application through native time-lock routines and keeps the
' outcome in public module fields. Because this is a Module, those fields are shared by every
' request in the process. gf_CheckLicensing and gf_ValidateLicenseKey take a license key, either
' passed in or read from the ol_client table, and call IsLicKeyOk with rising user counts until
' the native check accepts one. The accepted count, product code, name and flavor go into the
' gs_/gvi_ fields, and the flavor's full name also goes into the ASP.NET session. Trimming helpers
' strip leading and trailing characters whose codes are 32 or below.
#Region "IMPORTS"
Imports System.Runtime.InteropServices
Imports System
Imports System.Data.SqlClient
Imports System.Web


#End Region

''' <summary>
''' Holds the results of the last licensing check; later callers read these fields instead of asking
''' the native library again.
''' </summary>
Public Module TimeLockRegLic

    'Time Lock
    Public gvi_NumOfPaidUsers As Short

    'Acct Ledger constants
    Public gs_ProdCode As String = ""
    ''' <summary>
    ''' Set to "ENT", "PRO", "BAS" or "LITE" by the licensing functions, depending on which product
    ''' code suffix validated.
    ''' </summary>
    Public gs_ProdFlavor As String = ""
    ''' <summary>
    ''' Mirrors gs_ProdFlavor in readable form; whenever it is set here, the same value is also
    ''' written to the session key "ProdFlavorFullName".
    ''' </summary>
    Public gs_ProdFlavorFullName As String = ""
    Public gs_ProdName As String = ""
    ''' <summary>
    ''' Set from pls_ProdAppendChar by gf_CheckLicensing; gf_ValidateLicenseKey uses it without
    ''' setting it, so that function depends on gf_CheckLicensing having run first.
    ''' </summary>
    Public gs_ProdAppendChars As String = ""
    ''' <summary>
    ''' Holds the key that was checked last, whether it was passed in or read from the database; it
    ''' stays set even when validation fails.
    ''' </summary>
    Public gs_Lickey As String = ""

#Region "REGLIC: Time Lock"
    ' TIME LOCK
    <DllImport("BQTimeLock2015Netx64.dll", _
    EntryPoint:="CheckTimeLockInternal", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Private Function CheckTimeLockInternal( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCoName As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strProdCode As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppendChars As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppName As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszHelpFilePathName As String, _
    ByVal lnHelpMapID As Integer, _
    ByVal nFromUserManag As Integer) _
    As Integer
    End Function

    ''' <summary>
    ''' Each string parameter is marshalled as VBByRefStr, so the native side can write back into
    ''' the caller's VB string; callers must pass variables, not literals or properties, if they
    ''' need the returned text.
    ''' </summary>
    <DllImport("BQTimeLock2015x64.dll", _
    EntryPoint:="IsRegKeyOK", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Public Function IsRegKeyOK( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strRegKey As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCoName As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strProdCode As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppendChars As String) _
    As Integer
    End Function

    ''' <summary>
    ''' Takes the user count as a string; the callers in this module read a return of 0 as
    ''' acceptance.
    ''' </summary>
    <DllImport("BQTimeLock2015x64.dll", _
    EntryPoint:="IsLicKeyOk", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Public Function IsLicKeyOk( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strLicKey As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strNUsers As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCoName As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strProdCode As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppendChars As String _
   ) As Integer
    End Function

    <DllImport("BQTimeLock2015x64.dll", _
    EntryPoint:="gf_WriteRegKey", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Public Function gf_WriteRegKey( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strRegKey As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppCode As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppendChars As String _
     ) As Integer
    End Function

    <DllImport("BQTimeLock2015x64.dll", _
    EntryPoint:="RegisterEval", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Public Function RegisterEval( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEvalKey As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppCode As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppChars As String _
    ) As Integer
    End Function

    ''' <summary>
    ''' Every argument is ByRef, so strConnectionString, strErrMsg and the other outputs reach the
    ''' caller through the variables passed in, while the Integer return carries the status.
    ''' </summary>
    <DllImport("BQConnection2015.dll", _
    EntryPoint:="GetDBConnectString", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True)> _
    Public Function GetDBConnectString( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppTitle As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAppPath As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strConnectionString As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDBFilePath As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strErrMsg As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strRegKeySearched As String _
    ) As Integer
    End Function


    'launched every market project
    Public Function gf_CheckTimeLock( _
                             ByVal pls_CoName As String, _
                             ByVal pls_ProdCode As String, _
                             ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String) As Integer

        Dim li_Result As Integer
        Dim ls_DirPath As String
        Try
            li_Result = -1
            ls_DirPath = ""

            ' The help path is passed as an empty variable, the help map id is fixed at 45, and
            ' the last flag is 0; the native result is returned unchanged.
            li_Result = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, ls_DirPath, 45, 0)

            Return li_Result
        Catch ex As Exception
            Dim ls_Msg As String
            ls_Msg = ex.Message
        End Try
    End Function

#End Region

#Region "CHECK LICENSING"
    Public Function gf_CheckLicensing(ByVal pls_Connection As SqlClient.SqlConnection, _
                                      ByVal pls_CoName As String, _
                                     ByVal pls_PrimaryProdCode As String, _
                                     ByVal pls_PrimaryProdName As String, _
                                     ByVal pls_ProdAppendChar As String, _
                                     Optional ByVal pLicKey As String = "") As Integer

        Dim li_Result As Short
        Dim li_NumPaidUsers As Short
        Dim ls_ProdCode_E As String
        Dim ls_ProdCode_P As String
        Dim ls_ProdCode_B As String
        Dim ls_ProdCode_L As String
        Dim lsSQL As String

        Try
            gs_Lickey = ""
            gs_ProdAppendChars = pls_ProdAppendChar

            ' Builds one product code per flavor by adding a suffix letter. For example, a primary
            ' code "ABC" gives "ABCE", "ABCP" and "ABCB"; flavors are then tried in the order
            ' Enterprise, Pro, Basic.
            ls_ProdCode_E = pls_PrimaryProdCode & "E"
            ls_ProdCode_P = pls_PrimaryProdCode & "P"
            ls_ProdCode_B = pls_PrimaryProdCode & "B"
            ls_ProdCode_L = pls_PrimaryProdCode & "L"

            li_Result = 999
            li_NumPaidUsers = 0
            lsSQL = ""

            ' When a key is passed in, that same key is tested against every flavor's code in
            ' turn; otherwise each flavor reads its own row from ol_client.
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                ' Single quotes in the code are doubled so the value stays inside the SQL string
                ' literal.
                lsSQL = "SELECT [license] FROM [ol_client] WHERE ProductCode = '" & ls_ProdCode_E.Replace("'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(lsSQL, pls_Connection)
            End If

            ' An empty key skips this flavor entirely, and li_Result keeps its previous value.
            If gs_Lickey <> "" Then
                'try different # of licensed user combos until one hits
                For li_NumPaidUsers = 1 To 5000
                    ' Finds the licensed user count by trial. A key issued for 25 users fails at
                    ' "1" through "24" and passes at "25", so gvi_NumOfPaidUsers becomes 25. A key
                    ' that matches no count costs 5000 native calls for this flavor.
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumPaidUsers.ToString, pls_CoName, ls_ProdCode_E, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumPaidUsers
                        gs_ProdFlavor = "ENT"
                        gs_ProdFlavorFullName = "Enterprise"
                        gs_ProdCode = ls_ProdCode_E
                        gs_ProdName = pls_PrimaryProdName & " Enterprise"

                        'global variable
                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName

                        Return 0  '0 is good 1 is bad
                    End If
                Next
            End If

            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                lsSQL = "SELECT [license] FROM [ol_client] WHERE ProductCode = '" & ls_ProdCode_P.Replace("'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(lsSQL, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                'try different # of licensed user combos until one hits
                For li_NumPaidUsers = 1 To 5000
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumPaidUsers.ToString, pls_CoName, ls_ProdCode_P, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumPaidUsers
                        gs_ProdFlavor = "PRO"
                        gs_ProdFlavorFullName = "Professional"
                        gs_ProdCode = ls_ProdCode_P
                        gs_ProdName = pls_PrimaryProdName & " Pro"

                        'global variable
                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                        Return 0  '0 is good 1 is bad
                    End If
                Next
            End If

            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                lsSQL = "SELECT [license] FROM [ol_client] WHERE ProductCode = '" & ls_ProdCode_B.Replace("'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(lsSQL, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                'try different # of licensed user combos until one hits
                For li_NumPaidUsers = 1 To 5000
                    li_Result = IsLicKeyOk(gs_Lickey, li_NumPaidUsers.ToString, pls_CoName, ls_ProdCode_B, gs_ProdAppendChars)
                    If li_Result = 0 Then
                        gvi_NumOfPaidUsers = li_NumPaidUsers
                        gs_ProdFlavor = "BAS"
                        gs_ProdFlavorFullName = "Basic"
                        gs_ProdCode = ls_ProdCode_B
                        gs_ProdName = pls_PrimaryProdName & " Basic"

                        'global variable
                        HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                        Return 0  '0 is good 1 is bad
                    End If
                Next
            End If

            ' Reached only when no flavor validated. The fields are filled with Enterprise values
            ' and zero paid users, but the function returns 1, so callers must check the return
            ' value rather than the fields.
            If li_Result <> 0 Then
                'try free product as a last ditch effort to see if have rights to 
                gvi_NumOfPaidUsers = 0
                gs_ProdFlavor = "ENT"
                gs_ProdFlavorFullName = "Enterprise"
                gs_ProdCode = pls_PrimaryProdCode & "E"
                gs_ProdName = pls_PrimaryProdName & " Enterprise"

                'global variable
                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                Return 1
            Else
                Return 0
            End If

        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "mps FUNCTION: gf_ValidateLicenseKey"

    ''' <summary>
    ''' Checks one given product code rather than trying every flavor. Unlike gf_CheckLicensing, it
    ''' returns -1 when the key validates and 0 when it does not.
    ''' </summary>
    Public Function gf_ValidateLicenseKey(ByVal pls_Connection As SqlClient.SqlConnection, _
                                      ByVal pls_CoName As String, _
                                     ByVal pls_ProdCode As String, _
                                     ByVal pls_ProdName As String, _
                                     ByVal pls_ProdAppendChar As String, _
                                     ByVal pls_LicenseKey As String) As Integer

        Dim li_NumPaidUsers As Integer
        Dim ls_sql As String
        Dim ls_LicNumUsers As String
        Dim ls_LastCharInProdCode As String
        Dim ls_UpperLastCharInProdCode As String
        Dim li_count As Short

        Try
            ls_sql = ""
            ls_LastCharInProdCode = ""

            If pls_LicenseKey = "" Then
                ' Without a WHERE clause, the key is whichever value the scalar query returns from
                ' ol_client, not one tied to pls_ProdCode.
                ls_sql = "SELECT [license] FROM [ol_client];"
                gs_Lickey = gf_ExecuteQueryScalar(ls_sql, pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If

            If gs_Lickey <> "" Then
                'try different # of licensed user combos until one hits
                For li_count = 0 To 500
                    ls_LicNumUsers = li_count.ToString

                    ' li_NumPaidUsers receives IsLicKeyOk's status code, not a number of users;
                    ' the count that matched is li_count.
                    li_NumPaidUsers = IsLicKeyOk(gs_Lickey, ls_LicNumUsers, pls_CoName, pls_ProdCode, gs_ProdAppendChars)
                    If li_NumPaidUsers = 0 Then
                        gvi_NumOfPaidUsers = li_count
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName

                        ' The flavor comes from the last letter of the product code, in any case.
                        ' For example, "ABCp" gives "P" and so "PRO". A letter outside E, P, B and
                        ' L leaves the flavor fields and session value as they were before.
                        ls_LastCharInProdCode = gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1)
                        ls_UpperLastCharInProdCode = ls_LastCharInProdCode.ToUpper

                        Select Case ls_UpperLastCharInProdCode
                            Case "E"
                                gs_ProdFlavor = "ENT"
                                gs_ProdFlavorFullName = "Enterprise"
                                'global variable
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                            Case "P"
                                gs_ProdFlavor = "PRO"
                                gs_ProdFlavorFullName = "Professional"
                                'global variable
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                            Case "B"
                                gs_ProdFlavor = "BAS"
                                gs_ProdFlavorFullName = "Basic"
                                'global variable
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                            Case "L"
                                gs_ProdFlavor = "LITE"
                                gs_ProdFlavorFullName = "Lite"
                                'global variable
                                HttpContext.Current.Session("ProdFlavorFullName") = gs_ProdFlavorFullName
                        End Select

                        Return -1
                    End If
                Next
            End If

            Return 0

        Catch ex As Exception
        End Try

    End Function

#End Region

''' <summary>
''' Left-trims first, then right-trims the result, so a string such as " ab\t" becomes "ab".
''' </summary>
Public Function MyTrim(ByVal inString As String) As String
    MyTrim = MyRTrim(MyLTrim(inString))
End Function
Public Function MyRTrim(ByVal inString As String) As String

    Dim strLen As Integer
    strLen = Len(inString)
    If strLen > 0 Then
        ' Walks back from the end while the character code is 32 or below, which covers spaces,
        ' tabs and line breaks. If every character is blank, it returns an empty string before Mid
        ' could be given position 0.
        While (Asc(Mid(inString, strLen, 1)) <= 32)
            strLen = strLen - 1
            If strLen = 0 Then
                Return (String.Empty)
            End If
        End While
        ' Keeps the first strLen characters. For "ab  ", strLen goes from 4 to 2, giving "ab".
        MyRTrim = Left(inString, strLen)
    Else
        MyRTrim = String.Empty
    End If
End Function
Public Function MyLTrim(ByVal inString As String) As String
    Dim Index As Integer
    Dim End_Index As Integer
    ' Len returns 0 for Nothing, so a null input takes the Else branch and yields an empty string.
    End_Index = Len(inString)
    If End_Index > 0 Then
        Index = 1
        ' Positions are 1-based. For " ab", Index moves from 1 to 2 and Mid returns "ab"; passing
        ' End_Index means the whole string was blank.
        While (Asc(Mid(inString, Index, 1)) <= 32)
            Index = Index + 1
            If Index > End_Index Then
                Return (String.Empty)
            End If
        End While
        MyLTrim = Mid(inString, Index)
    Else
        MyLTrim = String.Empty
    End If
End Function

#Region "GET SOFTWARE CONSULTANT DETAILS"
    ''' <summary>
    ''' Has no body, so calling it changes nothing.
    ''' </summary>
    Public Sub fp_LoadWSSettings()
    End Sub

#End Region
    ''' <summary>
    ''' Has no body and, being Private, cannot be called from outside this module.
    ''' </summary>
    Private Sub fp_SetDisplayVars()
    End Sub

End Module
