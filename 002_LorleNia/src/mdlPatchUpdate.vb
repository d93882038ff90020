' Checks a remote update feed against the running assembly's version and builds an HTML notice,
' and loads a line-based news feed into a shared list. Both feeds are fetched through gf_GetWebDoc
' after fp_IsInternetConnectionAvailable gets an HTTP 200 from a fixed external site. Failures
' come back as an empty string or Nothing rather than as exceptions. gf_GenerateWebRequest and
' gf_CreateRequestObject form a separate path for GET or POST calls with an optional proxy and
' Basic credentials, and they report errors as "Error : " strings. NewsList keeps parsed news in a
' shared, lock-guarded list that fills itself on first read from a cached copy of the feed text.
Imports System.Web
Imports System.Net
Imports System.Xml.XPath
Imports System.IO
Imports System.Text

Public Module mdlPatchUpdate


    ''' <summary>
    ''' Returns True only when a GET to a fixed external site answers 200. Any other status leaves
    ''' the default False. A WebException, which GetResponse raises for most error statuses and
    ''' network failures, or any other exception also gives False.
    ''' </summary>
    Public Function fp_IsInternetConnectionAvailable() As Boolean
        Dim request As System.Net.HttpWebRequest = Nothing
        Dim response As System.Net.HttpWebResponse = Nothing
        Try
            request = DirectCast(WebRequest.Create("http://www.google.com"), System.Net.HttpWebRequest)
            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            request.Abort()
            If response.StatusCode = HttpStatusCode.OK Then
                fp_IsInternetConnectionAvailable = True
            End If
        Catch ex As WebException
            Return False
        Catch ex As Exception
            Return False
        Finally
            request = Nothing
            response = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the HTML update notice when the feed's version is newer and MessageOnly is True.
    ''' Returns the "latest version" text when it is not newer and MessageOnly is False. Every other
    ''' case gives an empty string, including no connection, a failed download and any exception.
    ''' </summary>
    Public Function gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False) As String
        Try
            If Not fp_IsInternetConnectionAvailable() Then
                gp_GetUpdates = String.Empty
                Exit Function
            End If
            Dim responseText As String = ""
            Dim strMsg As String = ""
            Dim ShowAgain As Boolean = False
            responseText = gf_GetWebDoc(gs_PatchUpdateURL)
            ' gf_GetWebDoc reports any download failure as Nothing, so this check stops before the
            ' string calls below would throw.
            If responseText Is Nothing Then
                gp_GetUpdates = String.Empty
                Exit Function
            End If
Addeded:
            ' Line feeds are removed and the text is split on carriage returns, so CRLF and CR
            ' line endings give the same array.
            responseText = responseText.Replace(Chr(10), "")
            Dim MajorVersion As String = String.Empty
            Dim MinorVersion As String = String.Empty
            Dim BuildNumber As String = String.Empty
            Dim UpdateNotes As String = String.Empty
            Dim NewsTitle As String = String.Empty
            Dim NewsStartDate As String = String.Empty
            Dim NewsEndDate As String = String.Empty
            Dim NewsText As String = String.Empty
            Dim PatchURL As String = String.Empty
            Dim LogFile As String = String.Empty
            Dim DownloadClick As String = String.Empty
            Dim AdditionalText As String = String.Empty
            Dim AppMajor As String = String.Empty
            Dim AppMinor As String = String.Empty
            Dim AppBuild As String = String.Empty

            Dim vs As String()

            Dim mydata As String() = responseText.Split(Chr(13))

            ' Values sit at odd indexes 1 through 23, and the even lines are skipped. With two to
            ' 23 lines the higher reads throw and the outer Catch returns an empty string. With a
            ' single line every field stays empty, and the CInt comparison below throws the same
            ' way.
            If UBound(mydata) > 0 Then
                MajorVersion = mydata(1)
                MinorVersion = mydata(3)
                BuildNumber = mydata(5)
                UpdateNotes = mydata(7)
                NewsTitle = mydata(9)
                NewsStartDate = mydata(11)
                NewsEndDate = mydata(13)
                NewsText = mydata(15)
                PatchURL = mydata(17)
                LogFile = mydata(19)
                DownloadClick = mydata(21)
                AdditionalText = mydata(23)
            End If
            Try
                Dim appversion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
                If (appversion Is Nothing) Or (appversion = "") Or (appversion = "0.0.0.0") Then


                    appversion = ff_GetSettings("APPSETTINGS", "AppVer", CStr(HttpContext.Current.Session("gs_SettingPath")))
                    vs = appversion.Split("."c)
                    If vs.Length > 0 Then
                        AppMajor = vs(0)
                        AppMinor = vs(1)
                        AppBuild = vs(2)
                    Else
                        Return ("")
                    End If

                Else
                    ' FileMajorPart, FileMinorPart and FileBuildPart are integers stored as
                    ' strings, so they reach the CInt comparison the same way as the fallback
                    ' parts.
                    AppMajor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart
                    AppMinor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart
                    AppBuild = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart
                End If

            Catch ex As Exception
                gp_GetUpdates = String.Empty
                Exit Function
            End Try

            ' Versions are compared major first, then minor, then build.
            ' Example: remote 15.2.10 against installed 15.1.20 gives a notice, because 2 is
            ' greater than 1. Non-numeric parts throw and return an empty string.
            If (CInt(MajorVersion) > CInt(AppMajor)) Or ((CInt(MajorVersion) = CInt(AppMajor)) And ((CInt(MinorVersion) > CInt(AppMinor)) Or ((CInt(MinorVersion) = CInt(AppMinor)) And (CInt(BuildNumber) > CInt(AppBuild))))) Then
                ' A NewsTitle value of "1" in the feed suppresses the notice even when the remote
                ' version is newer.
                If Not (NewsTitle = "1") Then
                    responseText = ""
                    If Not (MessageOnly) Then

                    Else
                        Dim sTemp As String = MajorVersion & "." & MinorVersion & "." & BuildNumber
                        Dim sTemp1 As String = AppMajor & "." & AppMinor & "." & AppBuild
                        strMsg = "Free update is available for ArchiOffice 2015. You can <b>"
                        ' Both feed URLs pass through fp_LinkAttribute before going into href. A
                        ' value that is not a valid URI, or that uses a scheme other than http or
                        ' https, becomes an empty href.
                        strMsg = strMsg & "<a href=""" & fp_LinkAttribute(UpdateNotes) & """ target=""new"">click here to download</a> </b>this update"
                        strMsg = strMsg & "<b>(<a href=""" & fp_LinkAttribute(PatchURL) & """  target=""new"">View log file</a>)</b>.<BR>"
                        strMsg = strMsg & "<b>Important:</b> Downloaded patch must only be installed on the <b>web server</b>.<BR>"
                        ' The product name in the fixed text is swapped for gs_ProductMode.
                        strMsg = strMsg.Replace("ArchiOffice", gs_ProductMode)
                        Return strMsg
                    End If
                Else
                    Return ""
                End If
            ElseIf ShowAgain Then
                responseText = gf_GetWebDoc(gs_PatchUpdateURL)
                ShowAgain = 0
                GoTo Addeded
            Else
                If Not (MessageOnly) Then
                    strMsg = "You are using the latest version of ArchiOffice 2015."
                    strMsg = strMsg.Replace("ArchiOffice", gs_ProductMode)
                End If
                Return strMsg
            End If
            gp_GetUpdates = String.Empty
        Catch ex As Exception
            gp_GetUpdates = String.Empty
        End Try

    End Function

    Private Function fp_LinkAttribute(ByVal pUrl As String) As String
        Dim target As Uri = Nothing
        Dim value As String = If(pUrl, String.Empty).Trim()
        If Not Uri.TryCreate(value, UriKind.RelativeOrAbsolute, target) Then Return String.Empty
        If target.IsAbsoluteUri AndAlso target.Scheme <> Uri.UriSchemeHttp AndAlso target.Scheme <> Uri.UriSchemeHttps Then Return String.Empty
        Return HttpUtility.HtmlAttributeEncode(value)
    End Function

    ''' <summary>
    ''' Downloads URL as UTF-8 text and returns Nothing on any failure. With ShowProgress True the
    ''' body is never read, so an empty string is returned. Proxy credentials include Domain only
    ''' when Domain is non-empty.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "", Optional ByVal ShowProgress As Boolean = False) As String
        Try
            Dim sBuf(999) As Byte
            Dim sb As String = String.Empty
            Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(URL)
            If UseProxy Then
                Dim objWebProxy As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                req.Proxy = objWebProxy
            End If
            req.Method = "GET"

            ' Timeout after 5  secs
            req.Timeout = 5000
            Using resp As System.Net.WebResponse = req.GetResponse()
                If ShowProgress = True Then

                Else
                    Dim sr As New System.IO.StreamReader(resp.GetResponseStream(), System.Text.Encoding.UTF8)
                    sb = sr.ReadToEnd()
                    sr.Close()
                End If
            End Using
            gf_GetWebDoc = sb
        Catch ex As Exception
            gf_GetWebDoc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sends a GET or POST and returns the response body as UTF-8 text. Failures are not thrown but
    ''' returned as text starting with "Error : ", and "Error : Timed Out" is used when the message
    ''' contains "timed out", so callers must separate errors from bodies by that prefix. pTimeOut
    ''' is in milliseconds and held in an Int16, so the largest timeout is 32767.
    ''' </summary>
    Friend Function gf_GenerateWebRequest(ByVal URL As String, ByVal pDataIn As String, Optional ByVal pContentType As String = "application/text;charset=utf-8", Optional ByVal pMethod As String = "GET", Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal Domain As String = "", Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal pTimeOut As Int16 = 2000) As String

        Dim pResponseString As String = Nothing
        Dim pRequestObject As System.Net.HttpWebRequest = Nothing
        Dim pResponseObject As System.Net.HttpWebResponse = Nothing
        Dim pStreamWriter As System.IO.StreamWriter = Nothing
        Dim pReader As System.IO.StreamReader

        Try
            pRequestObject = gf_CreateRequestObject(URL, pDataIn, pContentType, pMethod, UseProxy, ProxyAddress, ProxyPort, Domain, UserName, PassWord, pTimeOut)
            ' For POST the body is written before GetResponse. The request's ContentLength was
            ' already set to the UTF-8 byte count of pDataIn, which matches what StreamWriter
            ' writes with its default UTF-8 encoding.
            If pMethod = "POST" Then
                pStreamWriter = New System.IO.StreamWriter(pRequestObject.GetRequestStream())
                pStreamWriter.Write(pDataIn)
                pStreamWriter.Flush()
                pStreamWriter.Close()
            End If

            Try
                pResponseObject = pRequestObject.GetResponse()
            Catch ex As Exception
                ' The retry without a proxy is chosen by matching the exception message text. Any
                ' other failure, like a failing retry, falls to the outer Catch.
                If ex.Message.Contains("Proxy") Or ex.Message.Contains("proxy") Or ex.Message.Contains("Authentication") Then
                    pRequestObject = Nothing
                    ' The retry rebuilds the request with the same arguments and then clears Proxy
                    ' so it connects directly.
                    pRequestObject = gf_CreateRequestObject(URL, pDataIn, pContentType, pMethod, UseProxy, ProxyAddress, ProxyPort, Domain, UserName, PassWord, pTimeOut)
                    pRequestObject.Proxy = Nothing
                    pResponseObject = pRequestObject.GetResponse()
                Else
                    Throw
                End If
            End Try

            If Not pResponseObject Is Nothing Then
                pReader = New System.IO.StreamReader(pResponseObject.GetResponseStream(), System.Text.Encoding.UTF8)
                pResponseString = pReader.ReadToEnd()
                pReader.Close()
                pReader = Nothing
                pResponseObject.Close()
                pResponseObject = Nothing
            End If

        Catch ex As Exception

            If ex.Message.Contains("timed out") Then
                pResponseString = "Error : Timed Out"
            Else
                pResponseString = "Error : " + ex.Message
            End If

        Finally

            ' The success path clears its references after closing them, so this block only
            ' releases a writer or response that an exception left open.
            If Not pStreamWriter Is Nothing Then
                pStreamWriter.Close()
                pStreamWriter = Nothing
            End If

            If Not pRequestObject Is Nothing Then
                pRequestObject = Nothing
            End If

            If Not pResponseObject Is Nothing Then
                pResponseObject.Close()
                pResponseObject = Nothing
            End If
        End Try
        gf_GenerateWebRequest = pResponseString
    End Function

    ''' <summary>
    ''' Builds an HTTP/1.1 keep-alive request with a fixed user agent, an optional proxy, and the
    ''' given method, timeout and content type. Returns Nothing if any step throws, for example when
    ''' GetByteCount receives a Nothing pDataIn or when the created request is not an
    ''' HttpWebRequest.
    ''' </summary>
    Private Function gf_CreateRequestObject(ByVal URL As String, ByVal pDataIn As String, Optional ByVal pContentType As String = "application/text;charset=utf-8", Optional ByVal pMethod As String = "GET", Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0, Optional ByVal Domain As String = "", Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal pTimeOut As Int16 = 2000) As System.Net.HttpWebRequest

        Dim pResponseString As String = Nothing
        Dim pRequestObject As System.Net.HttpWebRequest

        Try
            pRequestObject = System.Net.WebRequest.Create(URL)
            pRequestObject.ProtocolVersion = System.Net.HttpVersion.Version11
            pRequestObject.KeepAlive = True
            pRequestObject.UserAgent = "ArchiOffice/14.0"

            If UseProxy Then
                Dim objWebProxy As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    objWebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                pRequestObject.Proxy = objWebProxy
            End If

            ' The UserName and PassWord used for the proxy are also sent to the target as a Basic
            ' header when both are non-empty. For example, "u" and "p" give "Basic " followed by
            ' the Base64 of the UTF-8 bytes of "u:p".
            If UserName <> "" And PassWord <> "" Then
                Dim mybytes = Encoding.UTF8.GetBytes(UserName & ":" & PassWord)
                pRequestObject.Headers("Authorization") = ("Basic " & Convert.ToBase64String(mybytes))
            End If

            pRequestObject.Method = pMethod
            pRequestObject.Timeout = pTimeOut
            pRequestObject.ContentType = pContentType
            pRequestObject.ContentLength = (Encoding.UTF8.GetByteCount(pDataIn))
            gf_CreateRequestObject = pRequestObject
        Catch ex As Exception
            gf_CreateRequestObject = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Downloads the news feed, then reads NewsList.GetNews, which runs FillNews when the list is
    ''' empty. Only if the list is still empty does this method add the lines itself. A failed
    ''' download leaves responseText as Nothing, Replace then throws, and the empty Catch swallows
    ''' the error.
    ''' </summary>
    Public Function gp_GetNewsAndUpdates() As String
        Try
            If Not fp_IsInternetConnectionAvailable() Then
                gp_GetNewsAndUpdates = String.Empty
                Exit Function
            End If
            Dim responseText As String = ""
            responseText = gf_GetWebDoc(gc_NewsURL)
            responseText = responseText.Replace(Chr(10), "")
            Dim mydata As String() = responseText.Split(Chr(13))
            If NewsList.GetNews.Count > 0 Then
                gp_GetNewsAndUpdates = ""
                Exit Function
            End If
            If UBound(mydata) > 0 Then 'Will Do Only  if news data is available.
                Dim i As Integer = 0
                ' The loop stops one short of the last element, so text after the final carriage
                ' return is never added; that element is empty when the feed ends with a line
                ' break.
                While i < mydata.Count - 1
                    NewsList.Add_News(mydata(i).ToString, "")
                    i += 1
                End While
            End If
        Catch ex As Exception

        End Try
    End Function

End Module

''' <summary>
''' Holds news items in one shared list guarded by m_lock, and the private constructor leaves only
''' the Shared members usable.
''' </summary>
Public Class NewsList

    Private Sub New()

    End Sub
    Private Shared m_newslst As List(Of News)
    Private Shared ReadOnly m_lock As New Object()
    ''' <summary>
    ''' Caches the raw feed text, so FillNews downloads only while this is null or empty and
    ''' otherwise reparses the cached copy.
    ''' </summary>
    Public Shared gs_News As String = String.Empty
    ''' <summary>
    ''' FillNews calls this while already holding m_lock. That works because SyncLock is built on
    ''' Monitor, which lets the owning thread enter the same lock again.
    ''' </summary>
    Public Shared Sub Add_News(ByVal pNews As String, ByVal pURL As String)
        SyncLock m_lock
            GetNewsList.Add(New News() With {.NewsText = pNews, .NewsUrl = pURL})
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates the list on first use, outside the lock, and returns it. It is declared without a
    ''' return type, so it returns Object and callers reach Count and Add through late binding.
    ''' </summary>
    Public Shared Function GetNewsList()

        If m_newslst Is Nothing Then m_newslst = New List(Of News)

        Return m_newslst
    End Function

    Public Shared Property GetNews() As List(Of News)

        Get
            ' An empty list triggers FillNews on every read until an item is added, so with no
            ' connection each read repeats the connection check and the download.
            If GetNewsList.Count = 0 Then
                FillNews()
            End If
            Return m_newslst
        End Get
        Set(ByVal value As List(Of News))
            ' The setter replaces the shared list without taking m_lock.
            m_newslst = value
        End Set

    End Property


    ''' <summary>
    ''' Parses gs_News the same way as the update feed and adds each line except the last, each with
    ''' an empty URL. Every failure is swallowed and leaves the list unchanged.
    ''' </summary>
    Public Shared Sub FillNews()

        Try
            If String.IsNullOrEmpty(gs_News) Then
                If fp_IsInternetConnectionAvailable() Then
                    gs_News = gf_GetWebDoc(gc_NewsURL)

                End If
            End If
            If String.IsNullOrEmpty(gs_News) Then
                Exit Sub
            End If
            Dim responseText As String = gs_News
            responseText = responseText.Replace(Chr(10), "")
            Dim mydata As String() = responseText.Split(Chr(13))
            ' One request fills the list; another that fetched the feed meanwhile adds nothing.
            SyncLock m_lock
                ' UBound > 0 needs at least two elements, so a feed with no carriage return adds
                ' nothing.
                If UBound(mydata) > 0 AndAlso GetNewsList.Count = 0 Then 'Will Do Only  if news data is available.
                    Dim i As Integer = 0
                    While i < mydata.Count - 1
                        Add_News(mydata(i).ToString, "")
                        i += 1
                    End While
                End If
            End SyncLock
        Catch ex As Exception

        End Try

    End Sub



End Class

''' <summary>
''' Holds one news line and its link. The fill loops in this module always pass an empty URL.
''' </summary>
Public Class News
    Public Property NewsText() As String
        Get
            Return m_News
        End Get
        Set(ByVal value As String)
            m_News = value
        End Set
    End Property
    Private m_News As String
    Public Property NewsUrl() As String
        Get
            Return m_NewsUrl
        End Get
        Set(ByVal value As String)
            m_NewsUrl = value
        End Set
    End Property
    Private m_NewsUrl As String

End Class
