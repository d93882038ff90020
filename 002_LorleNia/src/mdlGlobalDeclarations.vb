' Holds application-wide shared state as public module fields: session-expiry and permission
' messages, number, currency, date and time formatting settings, and remote locations for update
' and news text files. Because module fields are shared, every caller reads and writes the same
' values. It also declares the Windows kernel32 INI-file profile functions, each with a second
' overload that takes Integer arguments where a null pointer is sometimes needed.
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Security.Cryptography

Public Module mdlGlobalDeclarations

   Public gs_SessionExpireMessage As String
   Public gs_SessionExpireMessageRoot As String
   Public gs_DecimalPlaces As Integer
   Public gs_BQNumberFormatInfo As System.Globalization.NumberFormatInfo

   ''' <summary>
   ''' The ANSI aliases marshal strings as single-byte text. lpReturnedString must be a preallocated
   ''' buffer of at least nSize characters, because the function writes into it. The return value is
   ''' the number of characters copied.
   ''' </summary>
   Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
   ''' <summary>
   ''' The Integer key lets a caller pass 0, which reaches Windows as a null pointer. With a null
   ''' key, the function returns every key name in the section.
   ''' </summary>
   Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
   Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
   ''' <summary>
   ''' Passing 0 as lpKeyName sends a null pointer, which deletes the whole section. Passing 0 as
   ''' lpString deletes only the named key.
   ''' </summary>
   Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer


   Public gb_SessionTimeOutFlag As Boolean = False
   ''' <summary>
   ''' This variant uses an image path relative to the site root. The variant below adds "../" for
   ''' pages one folder deeper.
   ''' </summary>
   Public gs_SecurityPermissionMessageRoot As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""imagescss/AlertIcons/info.png"");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"

   Public gs_SecurityPermissionMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
   Public gs_NoRecordMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>There are no records for this module.<br></center></div>"
   ''' <summary>
   ''' The concatenation runs once, when the module is initialised. Later changes to the flavour
   ''' name are therefore not reflected in this text.
   ''' </summary>
   Public gs_ProdFlavorPermissionMessage As String = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>This feature is not available in ArchiOffice" & TimeLockRegLic.gs_ProdFlavorFullName & "<br></center></div>"
   ''' <summary>
   ''' These formatting fields stay empty until other code assigns them.
   ''' </summary>
   Public gs_NumberFormat As String = ""
   Public gs_CurrencyFormat As String = ""
   Public gs_decChar As String = ""
   Public gs_decGroupSep As String = ""
   Public gs_decCurrSym As String = ""
   Public gs_DecimalSeperator As String = ""
   Public gs_DateSeparator As String = ""
   Public gs_dateFormat As String = ""
   Public gs_TimeSeparator As String = ""
   Public gs_ProductMode As String = "ArchiOffice"
   ''' <summary>
   ''' These fields point to remote text files.
   ''' </summary>
   Public gs_PatchUpdateURL As String = "http://www.updates.example/UserService/AO2015Updates.txt"
   Public gc_NewsURL As String = "http://www.updates.example/userservice/ao2015_news.txt"

End Module
