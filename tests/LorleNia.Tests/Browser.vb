Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' A user's browser for the WebForms pages: keeps the session cookie and the last page, and posts
''' that page's form back as a browser does (hidden fields, text boxes, checked boxes and radios,
''' the selected option of each list), with the event target, a clicked button or changed values.
''' </summary>
Public Class Browser
    Private ReadOnly _cookies As CookieContainer
    Public Property Url As Uri
    Public Property Status As Integer
    Public Property Location As String
    Public Property Body As String = ""

    Public Sub New(ByVal baseUrl As String)
        Me.New(New Uri(baseUrl), New CookieContainer())
    End Sub

    Private Sub New(ByVal start As Uri, ByVal cookies As CookieContainer)
        Url = start
        _cookies = cookies
    End Sub

    ''' <summary>Opens the window the last page asks for, in the same session; this page stays as it is.</summary>
    Public Function OpenWindow() As Browser
        Return New Browser(Url, _cookies).Get(OpenedWindow())
    End Function

    ''' <summary>Posts form fields to a page, as a page's script does (XMLHttpRequest).</summary>
    Public Function Post(ByVal path As String, ByVal fields As IDictionary(Of String, String)) As Browser
        Dim data = String.Join("&", fields.Select(Function(kv) HttpUtility.UrlEncode(kv.Key) & "=" & HttpUtility.UrlEncode(kv.Value)))
        Return Send(path, Encoding.UTF8.GetBytes(data), "application/x-www-form-urlencoded")
    End Function

    Public Function [Get](ByVal path As String) As Browser
        Return Send(path, Nothing, Nothing)
    End Function

    ''' <summary>GETs the Location of the last answer (a redirect).</summary>
    Public Function Follow() As Browser
        Return [Get](Location)
    End Function

    ''' <summary>The first window.open(...) address the last page asks the browser to open.</summary>
    Public Function OpenedWindow() As String
        Dim m = Regex.Match(Body, "window\.open\('([^']*)'")
        Assert.True(m.Success, "The page opens no window: " & Body)
        Return m.Groups(1).Value
    End Function

    ''' <summary>Posts the last page's form; a value of Nothing leaves a field out (an unchecked box).</summary>
    Public Function PostBack(Optional ByVal target As String = "", Optional ByVal button As String = Nothing, Optional ByVal values As IDictionary(Of String, String) = Nothing) As Browser
        Dim fields = FormFields()
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = ""
        If button IsNot Nothing Then fields(button) = button
        If values IsNot Nothing Then
            For Each kv In values
                If kv.Value Is Nothing Then fields.Remove(kv.Key) Else fields(kv.Key) = kv.Value
            Next
        End If
        Return Post(Url.ToString(), fields)
    End Function

    ''' <summary>Posts the last page's form as multipart data with one file in fileField and a clicked button.</summary>
    Public Function Upload(ByVal fileField As String, ByVal fileName As String, ByVal content As String, ByVal button As String) As Browser
        Dim fields = FormFields()
        fields(button) = button
        Dim boundary = "----form" & Guid.NewGuid().ToString("N")
        Dim sb As New StringBuilder()
        For Each kv In fields
            sb.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
        Next
        sb.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf)
        sb.Append("Content-Type: application/octet-stream" & vbCrLf & vbCrLf & content & vbCrLf & "--" & boundary & "--" & vbCrLf)
        Return Send(Url.ToString(), Encoding.UTF8.GetBytes(sb.ToString()), "multipart/form-data; boundary=" & boundary)
    End Function

    ''' <summary>What the browser would post from the last page.</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Body, "<input([^>]*)>")
            Dim tag = m.Groups(1).Value
            Dim name = Attr(tag, "name")
            If name Is Nothing Then Continue For
            Dim type = If(Attr(tag, "type"), "text")
            Dim value = If(Attr(tag, "value"), "")
            If type = "hidden" OrElse type = "text" OrElse type = "password" Then
                fields(name) = value
            ElseIf (type = "checkbox" OrElse type = "radio") AndAlso tag.Contains("checked") Then
                fields(name) = If(value = "", "on", value)
            End If
        Next
        For Each m As Match In Regex.Matches(Body, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            fields(HttpUtility.HtmlDecode(m.Groups(1).Value)) = HttpUtility.HtmlDecode(m.Groups(2).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
        Next
        For Each m As Match In Regex.Matches(Body, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(m.Groups(2).Value, "<option([^>]*)value=""([^""]*)""").Cast(Of Match)().ToList()
            Dim chosen = If(options.FirstOrDefault(Function(o) o.Groups(1).Value.Contains("selected")), options.FirstOrDefault())
            If chosen IsNot Nothing Then fields(HttpUtility.HtmlDecode(m.Groups(1).Value)) = HttpUtility.HtmlDecode(chosen.Groups(2).Value)
        Next
        Return fields
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Function Send(ByVal path As String, ByVal data As Byte(), ByVal contentType As String) As Browser
        Dim target As New Uri(Url, path)
        Dim req = CType(WebRequest.Create(target), HttpWebRequest)
        req.AllowAutoRedirect = False
        req.CookieContainer = _cookies
        If data IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = contentType
            Using s = req.GetRequestStream()
                s.Write(data, 0, data.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using reader As New StreamReader(resp.GetResponseStream())
                Body = reader.ReadToEnd()
            End Using
            Status = CInt(resp.StatusCode)
            Location = resp.Headers("Location")
        End Using
        Url = target
        Return Me
    End Function
End Class
