' Shows messages in the browser by registering JavaScript on the page that is handling the current
' request. Show emits a plain alert. ShowDialog defines a jQuery UI dialog function and registers
' a call to it. RemoveSingleQuotes escapes quotes in text that goes into single-quoted script.
' Both display methods encode the message before embedding it. They register through ScriptManager
' when the page has one, so the script also runs after partial postbacks, and through ClientScript
' otherwise. Script names carry a new GUID, so each call registers its own script and several
' calls in one request show several messages.
Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Web.UI.ScriptManager
Imports System.Linq



''' <summary>
''' Summary description for Alert
''' </summary>
Public Class Alert

    Public Shared Sub Show(ByVal pMessage As String)
        Dim AlertScriptBuilder As String = String.Empty
        Dim ClientScriptName As String = String.Empty

        ' JavaScriptStringEncode escapes quotes, backslashes and line breaks, so the message
        ' cannot end the single-quoted alert argument early.
        Dim UpdatablePanelAlertScript = HttpUtility.JavaScriptStringEncode(pMessage)

        ClientScriptName = "Javascript_Alert_" + Guid.NewGuid().ToString()
        AlertScriptBuilder += "alert('" + UpdatablePanelAlertScript + "');"

        Dim PageHandler As System.Web.UI.Page = DirectCast(HttpContext.Current.Handler, Page)
        If PageHandler IsNot Nothing Then
            If Not PageHandler.ClientScript.IsStartupScriptRegistered(ClientScriptName) Then
                Dim ScriptManager As ScriptManager = GetCurrent(PageHandler)

                If ScriptManager Is Nothing Then
                    PageHandler.ClientScript.RegisterStartupScript(PageHandler.[GetType](), ClientScriptName, AlertScriptBuilder, True)
                Else
                    System.Web.UI.ScriptManager.RegisterClientScriptBlock(PageHandler, PageHandler.[GetType](), ClientScriptName, AlertScriptBuilder, True)
                End If
            End If
        End If
    End Sub
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        ' The lookahead leaves the next character unmatched, so a quote one character later is
        ' still found. A quote at the start or the end of the text is escaped too.
        Dim search As New Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')(?=[^\']|$)")
        Dim matches = search.Matches(pStringWithQuotes)
        ' Matches are applied from last to first because each replacement adds a backslash, which
        ' would shift the indexes of later matches. For a''b the only match is '' at index 1,
        ' since a' is followed by a quote, and the result is a\'\'b.
        For i = matches.Count - 1 To 0 Step -1
            pStringWithQuotes = pStringWithQuotes.Remove(matches(i).Index, matches(i).Length).Insert(matches(i).Index, matches(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes
    End Function
    Public Shared Sub ShowDialog(ByVal pMessage As String, Optional ByVal AlterBlockName As String = "alertDialog")
        Dim AlertScriptBuilder As New StringBuilder()
        Dim ClientScriptBuilder As New StringBuilder()

        ' HTML encoding comes first because the text becomes markup inside the dialog's div; the
        ' JavaScript encoding then keeps it inside the double- and single-quoted literals below.
        pMessage = HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(pMessage))
        ' A literal backslash followed by n in the message is encoded as \\n, which this turns
        ' into a <br> line break; a real newline character is encoded as \n and is left alone.
        pMessage = pMessage.Replace(New [String](System.Linq.Enumerable.ToArray("\\n")), "<br>")

        ' The message is built into the function body, so the dialog shows the text embedded here
        ' whatever argument the call passes.
        AlertScriptBuilder.Append("function ShowMessage(pMessage){ ")
        AlertScriptBuilder.Append(" $(""<div> <br/>" + pMessage + "</div>"").dialog({" & vbCrLf)
        AlertScriptBuilder.Append(" title: ""Alert""," & vbCrLf)
        AlertScriptBuilder.Append(" modal: true," & vbCrLf)
        AlertScriptBuilder.Append(" width: 450," & vbCrLf)
        AlertScriptBuilder.Append(" height: 300," & vbCrLf)
        AlertScriptBuilder.Append(" position: [""top"",""top""]," & vbCrLf)
        AlertScriptBuilder.Append(" buttons: { OK: function () { $(this).dialog(""close""); } }" & vbCrLf)
        AlertScriptBuilder.Append("});" & vbCrLf)
        AlertScriptBuilder.Append("}" & vbCrLf)

        ClientScriptBuilder.Append("function ShowMessage(pMessage){ ")
        ClientScriptBuilder.Append("}")

        ' TryCast yields Nothing for a handler that is not a Page, and then nothing is registered.
        Dim pPageHandler As Page = TryCast(HttpContext.Current.Handler, Page)
        If Not pPageHandler Is Nothing Then
            Dim clientScriptName As String = "Alert_Definition_" & Guid.NewGuid().ToString()
            Dim ShowMessageScriptName As String = "Alert_Call_" & Guid.NewGuid().ToString()
            Dim pScriptManager As ScriptManager = ScriptManager.GetCurrent(pPageHandler)

            ' The definition is registered as a script block and before the call, so ShowMessage
            ' exists when the call runs.
            If Not pPageHandler.ClientScript.IsClientScriptBlockRegistered(clientScriptName) Then
                If pScriptManager Is Nothing Then
                    pPageHandler.ClientScript.RegisterClientScriptBlock(pPageHandler.GetType(), clientScriptName, AlertScriptBuilder.ToString(), True)
                Else
                    ScriptManager.RegisterClientScriptBlock(pPageHandler, pPageHandler.GetType(), clientScriptName, AlertScriptBuilder.ToString(), True)
                End If
            End If
            If Not pPageHandler.ClientScript.IsStartupScriptRegistered(ShowMessageScriptName) Then
                If pScriptManager Is Nothing Then
                    pPageHandler.ClientScript.RegisterStartupScript(pPageHandler.[GetType](), ShowMessageScriptName, "ShowMessage('" + pMessage + "');", True)
                Else
                    ScriptManager.RegisterClientScriptBlock(pPageHandler, pPageHandler.[GetType](), ShowMessageScriptName, "ShowMessage('" + pMessage + "');", True)
                End If
            End If
        End If
    End Sub
End Class
