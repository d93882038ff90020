Imports System.Web
Imports System.Web.HttpContext
Imports System.Uri
Module mdlGlobalDeclarations


    Declare Function GetPrivateProfileString Lib "kernel32" _
               Alias "GetPrivateProfileStringA" _
               (ByVal lpApplicationName As String, _
               ByVal lpKeyName As String, _
               ByVal lpDefault As String, _
               ByVal lpReturnedString As String, _
               ByVal nSize As Integer, _
               ByVal lpFileName As String) As Integer

    Declare Function GetPrivateProfileString Lib "kernel32" _
               Alias "GetPrivateProfileStringA" _
               (ByVal lpApplicationName As String, _
               ByVal lpKeyName As Integer, _
               ByVal lpDefault As String, _
               ByVal lpReturnedString As String, _
               ByVal nSize As Integer, _
               ByVal lpFileName As String) As Integer


    Declare Function WritePrivateProfileString Lib "kernel32" _
                Alias "WritePrivateProfileStringA" _
                (ByVal lpApplicationName As String, _
                ByVal lpKeyName As String, _
                ByVal lpString As String, _
                     ByVal lpFileName As String) As Integer
    Declare Function WritePrivateProfileString Lib "kernel32" _
               Alias "WritePrivateProfileStringA" _
               (ByVal lpApplicationName As String, _
               ByVal lpKeyName As Integer, _
               ByVal lpString As Integer, _
                    ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Module fields are Shared, so in a web application this flag holds one value per process, not
    ''' per session or request.
    ''' </summary>
    Public gb_SessionTimeOutFlag As Boolean = False
    ''' <summary>
    ''' Both names on this line are String and start as Nothing, because none of them is given an
    ''' initializer.
    ''' </summary>
    Public gs_SessionExpireMessage, gs_SessionExpireMessageRoot As String

    ''' <summary>
    ''' This is the same notice as gs_SecurityPermissionMessage except for the icon path: this one
    ''' resolves the image from the site root, while the other goes up one folder for pages that sit
    ''' in a subdirectory.
    ''' </summary>
    Public gs_SecurityPermissionMessageRoot As String = "<div style='font-family:" + Chr(34) + "Trebuchet MS" + Chr(34) + ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" + Chr(34) + "imagescss/AlertIcons/info.png" + Chr(34) + ");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
    Public gs_SecurityPermissionMessage As String = "<div style='font-family:" + Chr(34) + "Trebuchet MS" + Chr(34) + ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" + Chr(34) + "../imagescss/AlertIcons/info.png" + Chr(34) + ");'><center>You do not have permission to access this page<br>Please contact your System Administrator.<br></center></div>"
    ''' <summary>
    ''' The notice markup is inline HTML, and Chr(34) supplies the double quotes needed around the
    ''' font name and the image URL inside a single-quoted style attribute.
    ''' </summary>
    Public gs_NoRecordMessage As String = "<div style='font-family:" + Chr(34) + "Trebuchet MS" + Chr(34) + ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" + Chr(34) + "../imagescss/AlertIcons/info.png" + Chr(34) + ");'><center>There are no records for this module.<br></center></div>"
    ''' <summary>
    ''' The product flavor name is concatenated once, when the module's fields are first
    ''' initialized. If TimeLockRegLic.gs_ProdFlavorFullName changes after that, this message keeps
    ''' the earlier text.
    ''' </summary>
    Public gs_ProdFlavorPermissionMessage As String = "<div style='font-family:" + Chr(34) + "Trebuchet MS" + Chr(34) + ", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(" + Chr(34) + "../imagescss/AlertIcons/info.png" + Chr(34) + ");'><center>This feature is not available in ArchiOffice" + TimeLockRegLic.gs_ProdFlavorFullName + "<br></center></div>"


    ''' <summary>
    ''' The locale format fields below start as empty strings and stay that way until something
    ''' assigns them.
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
    ''' <summary>
    ''' This field stays Nothing until a NumberFormatInfo is assigned, so any reads before then must
    ''' allow for that.
    ''' </summary>
    Public gs_BQNumberFormatInfo As System.Globalization.NumberFormatInfo
    Public gs_ProductMode As String = "ArchiOffice"
    ''' <summary>
    ''' Despite its gs_ prefix, this is an Integer, and it defaults to 0.
    ''' </summary>
    Public gs_DecimalPlaces As Integer

    ''' <summary>
    ''' Both remote files are fetched over plain HTTP and are read as plain text lists.
    ''' </summary>
    Public gs_PatchUpdateURL As String = "http://www.updates.example/UserService/AO2015Updates.txt"
    Public gc_NewsURL As String = "http://www.updates.example/userservice/ao2015_news.txt"

End Module
