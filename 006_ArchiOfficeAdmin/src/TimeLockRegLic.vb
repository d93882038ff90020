' Checks the product license through a native licensing library and the keys stored in the
' BQLicense table, and wraps reads and writes of INI files. gf_CheckLicensing reads the stored key
' for each edition and calls the native checker with rising user counts until one is accepted. It
' writes the matching edition, product code and user count into this module's public fields, which
' other code reads afterward. gf_ValidateLicenseKey runs the same probe for a single product code,
' using the gs_ProdAppendChars value that gf_CheckLicensing stores. The ff_ settings functions
' call the Win32 profile-string API and strip the padding with MyTrim.
Imports System.Data.SqlClient
Public Module TimeLockRegLic
    ''' <summary>
    ''' Set on success by gf_CheckLicensing and gf_ValidateLicenseKey to the accepted product code,
    ''' including its edition letter.
    ''' </summary>
    Public gs_ProdCode As String
    Public gs_ProdFlavor As String
    Public gs_ProdName As String
    Public gs_ProdAppendChars As String
    ''' <summary>
    ''' The user count that the native check accepted. gf_CheckLicensing sets it to 0 when no
    ''' edition's key is accepted.
    ''' </summary>
    Public gvi_NumOfPaidUsers As Short
    ''' <summary>
    ''' Holds the key from the latest lookup or from the caller. Each edition lookup overwrites it,
    ''' so after a failed gf_CheckLicensing it holds the last lookup's result.
    ''' </summary>
    Public gs_Lickey As String

    ''' <summary>
    ''' These native entry points return 0 for an accepted key, and the functions below treat every
    ''' other value as a rejection.
    ''' </summary>
    Private Declare Function CheckTimeLockInternal Lib "BQTimeLock2015.dll" (ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
    Public Declare Function IsRegKeyOK Lib "BQTimeLock2015.dll" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Public Declare Function IsLicKeyOk Lib "BQTimeLock2015.dll" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Public Declare Function gf_WriteRegKey Lib "BQTimeLock2015.dll" (ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer
    Public Declare Function RegisterEval Lib "BQTimeLock2015.dll" (ByVal strEvalKey As String, ByVal strAppCode As String, ByVal strAppChars As String) As Integer
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Returns the native result unchanged, with an empty help path, help map ID 45 and flag 0. If
    ''' the call throws, the message goes into a local only and the function returns Integer's
    ''' default, 0.
    ''' </summary>
    Public Function gf_CheckTimeLock(ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String) As Integer
        Dim li_CheckTimeLockVal As Integer
        Dim ls_Exception As String
        Try
            li_CheckTimeLockVal = -1

            Dim ls_HelpFilePathName As String = ""

            li_CheckTimeLockVal = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, ls_HelpFilePathName, 45, 0)

            Return li_CheckTimeLockVal

        Catch ex As Exception
            ls_Exception = ex.Message

        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when an edition's key is accepted and 1 when none is. An exception ends in the
    ''' empty catch, and the function then returns Integer's default, 0.
    ''' </summary>
    Public Function gf_CheckLicensing(ByVal pls_Connection As SqlConnection, ByVal pls_CoName As String, ByVal pls_PrimaryProdCode As String, ByVal pls_PrimaryProdName As String, ByVal pls_ProdAppendChar As String) As Integer

        Dim li_CheckRegKey As Short
        Dim ls_EntProdCode As String
        Dim ls_BasicProdCode As String
        Dim ls_ProProdCode As String
        Dim ls_LiteProdCode As String
        Dim li_NumUsers As Short
        Dim li_LimitOfUsers As Short
        Dim ls_Lickey As String
        Try
            gs_Lickey = ""

            gs_ProdAppendChars = pls_ProdAppendChar

            ' For a primary code "XY", the probes below try "XYE", then "XYP", then "XYB". The
            ' first edition in that order with an accepted key wins.
            ls_EntProdCode = pls_PrimaryProdCode + "E"
            ls_ProProdCode = pls_PrimaryProdCode + "P"
            ls_BasicProdCode = pls_PrimaryProdCode + "B"
            ls_LiteProdCode = pls_PrimaryProdCode + "L"

            ' 999 marks that no key check has run yet. It stays nonzero unless a check succeeds,
            ' and that decides the fallback at the end.
            li_CheckRegKey = 999
            li_NumUsers = 0
            ls_Lickey = ""

            ' See if it is a limited license. 
            ls_Lickey = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_EntProdCode, "'", "''") & "';"
            ' Only a non-empty result enters the probe loop; otherwise control moves on to the
            ' next edition.
            gs_Lickey = gf_ExecuteQueryScalar(ls_Lickey, pls_Connection)

            If gs_Lickey <> "" Then
                ' LicKey is not a very good name here. It is not a license key, is is an expiration for an eval key or an annual upgrades
                li_NumUsers = 1
                ' The native check takes the user count as an input, so the count is found by
                ' trying 1, 2, 3 and so on up to 5000. A key issued for 25 users fails 24 calls
                ' and is accepted on the 25th, which sets gvi_NumOfPaidUsers to 25. A key that no
                ' count matches costs 5000 native calls before the next edition is tried.
                While True

                    li_CheckRegKey = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_EntProdCode, gs_ProdAppendChars)

                    If li_CheckRegKey = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers

                        gs_ProdFlavor = "ENT"
                        gs_ProdCode = ls_EntProdCode
                        gs_ProdName = pls_PrimaryProdName + " Enterprise"

                        ''v15
                        gs_ProdName = "ArchiOffice2015"

                        Return 0


                    Else
                        li_NumUsers = li_NumUsers + 1

                    End If

                    If li_NumUsers > 5000 Then
                        Exit While

                    End If

                End While

            End If

            ' See if it is a limited license. 
            ls_Lickey = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_ProProdCode, "'", "''") & "';"
            gs_Lickey = gf_ExecuteQueryScalar(ls_Lickey, pls_Connection)

            If gs_Lickey <> "" Then
                ' LicKey is not a very good name here. It is not a license key, is is an expiration for an eval key or an annual upgrades
                li_NumUsers = 1
                ' Same probe as the Enterprise loop, for the Pro code.
                While True

                    li_CheckRegKey = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_ProProdCode, gs_ProdAppendChars)

                    If li_CheckRegKey = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers

                        gs_ProdFlavor = "PRO"
                        gs_ProdCode = ls_ProProdCode
                        gs_ProdName = pls_PrimaryProdName + " Pro"
                        ''v15
                        gs_ProdName = "ArchiOffice2015"

                        Return 0

                    Else
                        li_NumUsers = li_NumUsers + 1

                    End If

                    If li_NumUsers > 5000 Then
                        Exit While

                    End If

                End While

            End If

            ' See if it is a limited license. Note this doesn't work well if licensing 10,000 users
            ls_Lickey = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_BasicProdCode, "'", "''") & "';"
            gs_Lickey = gf_ExecuteQueryScalar(ls_Lickey, pls_Connection)

            If gs_Lickey <> "" Then
                ' LicKey is not a very good name here. It is not a license key, is is an expiration for an eval key or an annual upgrades
                li_NumUsers = 1
                ' Same probe again, for the Basic code.
                While True

                    li_CheckRegKey = IsLicKeyOk(gs_Lickey, li_NumUsers.ToString(), pls_CoName, ls_BasicProdCode, gs_ProdAppendChars)

                    If li_CheckRegKey = 0 Then
                        gvi_NumOfPaidUsers = li_NumUsers

                        gs_ProdFlavor = "BAS"
                        gs_ProdCode = ls_BasicProdCode
                        gs_ProdName = pls_PrimaryProdName + " Basic"

                        ''v15
                        gs_ProdName = "ArchiOffice2015"

                        Return 0

                    Else
                        li_NumUsers = li_NumUsers + 1
                    End If

                    If li_NumUsers > 5000 Then
                        Exit While

                    End If

                End While

            End If

            ' Reached when no edition's key was accepted, so li_CheckRegKey still holds 999 or the
            ' last rejection code. The fields are set to Enterprise with zero paid users, so
            ' callers must check the return value, not the flavor, to tell a licensed install from
            ' an unlicensed one.
            If li_CheckRegKey <> 0 Then
                gvi_NumOfPaidUsers = 0

                gs_ProdFlavor = "ENT"
                gs_ProdCode = pls_PrimaryProdCode + "E"
                gs_ProdName = pls_PrimaryProdName + " Enterprise"
                ''v15
                gs_ProdName = "ArchiOffice2015"

                Return 1

            End If

            Return 0

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the key is accepted and written, 1 when it is accepted but the write fails,
    ''' and -1 when it is rejected. A rejected key is never written.
    ''' </summary>
    Public Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Integer

        Dim li_CheckRegKey As Integer

        li_CheckRegKey = IsRegKeyOK(pls_RegistrationKeys, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        If li_CheckRegKey = 0 Then

            Dim li_WriteRegKey As Integer
            li_WriteRegKey = gf_WriteRegKey(pls_RegistrationKeys, pls_ProdCode, pls_ProdAppendChar)

            If li_WriteRegKey = 0 Then
                Return 0

            Else
                ''System Registration is Corrupt, Please call your Dealer
                Return 1

            End If

        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Unlike gf_CheckLicensing, this returns -1 when a key is accepted. It returns 0 when no key
    ''' is found, when no count from 0 to 500 is accepted, or when an exception occurs. An empty
    ''' pls_LicenseKey makes it read the stored key for pls_ProdCode instead.
    ''' </summary>
    Public Function gf_ValidateLicenseKey(ByVal pls_Connection As SqlConnection, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String, ByVal pls_LicenseKey As String) As Integer

        Dim li_ChoosenUsers As Short
        Dim li_CheckRegKey As Integer
        Try

            If pls_LicenseKey = "" Then
                Dim ls_Lickey As String
                ls_Lickey = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(pls_ProdCode, "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(ls_Lickey, pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If

            If gs_Lickey <> "" Then
                ' Starts at 0, so up to 501 counts are tried, and a key accepted at count 0 leaves
                ' gvi_NumOfPaidUsers at 0.
                li_ChoosenUsers = 0
                'Up to 500 users
                While True
                    ' Passes gs_ProdAppendChars, which gf_CheckLicensing stores, rather than
                    ' pls_ProdAppendChar. gf_CheckLicensing must therefore run first for the
                    ' append characters to be set.
                    li_CheckRegKey = IsLicKeyOk(gs_Lickey, li_ChoosenUsers.ToString(), pls_CoName, pls_ProdCode, gs_ProdAppendChars)

                    If li_CheckRegKey = 0 Then
                        gvi_NumOfPaidUsers = li_ChoosenUsers
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName
                        ''v15 we are going to use same name on splash screen and title bar..
                        gs_ProdName = "ArchiOffice2015"
                        Dim ls_ProductFlavor As String
                        ' The edition is the last character of the code: "XYP" gives "P" and the
                        ' flavor PRO. An unknown letter leaves gs_ProdFlavor as it was. An empty
                        ' code makes Substring throw, which ends in the catch and returns 0.
                        ls_ProductFlavor = gs_ProdCode.Substring((gs_ProdCode.Length - 1), 1)

                        Select Case ls_ProductFlavor.ToUpper
                            Case "E"
                                gs_ProdFlavor = "ENT"
                            Case "P"
                                gs_ProdFlavor = "PRO"
                            Case "B"
                                gs_ProdFlavor = "BAS"
                            Case "L"
                                gs_ProdFlavor = "LITE"
                            Case Else
                                ' don't mess with it
                        End Select


                        Return -1
                    End If

                    li_ChoosenUsers = li_ChoosenUsers + 1

                    If li_ChoosenUsers > 500 Then
                        Exit While
                    End If

                End While
            End If
            Return 0

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Boolean form of the native check: True only for result 0.
    ''' </summary>
    Public Function gf_IsRegKeyOK(ByVal pls_RegKey As String, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Boolean
        Dim li_RegKeyOk As Integer

        li_RegKeyOk = IsRegKeyOK(pls_RegKey, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        If li_RegKeyOk = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the Win32 result directly, which is nonzero on success.
    ''' </summary>
    Public Function ff_WriteSettings(ByRef Form_Renamed As String, ByRef item As String, ByRef value As String, ByRef path As String) As Integer
        ff_WriteSettings = WritePrivateProfileString(Form_Renamed, item, value, path)
    End Function

    Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String

        Dim empty As String = ""
        Dim Value As String = ""

        ' A 255-character null buffer for the API to fill. Its length is the size passed in, so a
        ' value longer than 254 characters is cut off.
        Value = New String(vbNullChar, 255)

        GetPrivateProfileString(AppName, KeyName, empty, Value, Len(Value), filename)

        ' The API leaves null padding after the value: "abc" followed by 252 nulls trims to "abc".
        ' A missing key gets the empty default and trims to an empty string.
        Value = MyTrim(Value)
        ff_GetSettings = Value

    End Function

    ''' <summary>
    ''' Removes leading and trailing characters with codes 0 to 32, so nulls, tabs and line breaks
    ''' go as well as spaces. A string made only of such characters becomes empty.
    ''' </summary>
    Public Function MyTrim(ByVal inString As String) As String
        Return MyRTrim(MyLTrim(inString))
    End Function

    Public Function MyRTrim(ByVal inString As String) As String
        Dim I As Integer
        ' Walks back from the last character to the first one above code 32 and keeps everything
        ' up to it: " ab" followed by a null gives " ab".
        I = Len(inString)
        If I > 0 Then
            Do
                If Asc(Mid$(inString, I, 1)) > 32 Then
                    Return Left$(inString, I)
                End If

                I = I - 1
                If I = 0 Then
                    Return String.Empty
                End If
            Loop
        Else
            Return String.Empty

        End If
    End Function

    Public Function MyLTrim(ByVal inString As String) As String
        Dim I, Size As Integer
        Size = Len(inString)
        If Size > 0 Then
            ' Walks forward from position 1 (Mid$ counts from 1) to the first character above code
            ' 32 and returns the rest from there.
            I = 1
            Do

                If Asc(Mid$(inString, I, 1)) > 32 Then
                    Return Mid$(inString, I)
                End If
                I = I + 1
                If I > Size Then
                    Return String.Empty
                End If
            Loop

        Else
            Return String.Empty
        End If
    End Function

    Public Sub fp_LoadWSSettings()
    End Sub

    Private Sub fp_SetDisplayVars()
    End Sub

End Module
