Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI

Public Class jQuery

    ''' <summary>
    ''' Display an ALERT dialog by using the JQuery UI Plugin.
    ''' Depending on the current context of the "ScriptManager" of an AJAX-enabled page the method is using 
    ''' "RegisterClientScriptBlock" or "RegisterStartupScript" to display the script which implements the plugin.
    ''' </summary>
    ''' <param name="pMessage">The text to display in the alert dialog.</param>
    ''' <param name="pTitle">The alert dialog title.</param>
    Public Shared Sub Alert(pMessage As String, Optional pTitle As String = "Alert")
        Dim vScript As String = String.Empty
        Dim vPage As Web.UI.Page
        Dim vGuid As String = String.Empty
        ' Encoding escapes quotes, backslashes and line breaks so the text can sit inside a
        ' single-quoted JavaScript literal.
        Dim vMessageTextCorrect As String = HttpUtility.JavaScriptStringEncode(pMessage)

        ' A fresh key on every call means the registered check below never blocks a second call,
        ' so two calls in one request show two dialogs.
        vGuid = "jQuery_CustomAlert_" & System.Guid.NewGuid().ToString

        'build the permanent script:

        vScript &= "jAlert('" & vMessageTextCorrect & "','" & HttpUtility.JavaScriptStringEncode(pTitle) & "');"

        ' Only a missing handler is skipped; a handler that is not a Page fails this conversion.
        vPage = HttpContext.Current.Handler

        If Not vPage Is Nothing Then
            If Not vPage.ClientScript.IsStartupScriptRegistered(vGuid) Then
                Dim vScriptManager As ScriptManager = ScriptManager.GetCurrent(vPage)
                ' Without a ScriptManager a plain startup script is enough; with one, the script
                ' is registered through it so it is also sent back on asynchronous partial
                ' postbacks.
                If vScriptManager Is Nothing Then
                    vPage.ClientScript.RegisterStartupScript(vPage.GetType(), vGuid, vScript, True)
                Else
                    ScriptManager.RegisterClientScriptBlock(vPage, vPage.GetType(), vGuid, vScript, True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Display a CONFIRM dialog by using the JQuery UI Plugin.
    ''' Depending on the current context of the "ScriptManager" of an AJAX-enabled page the method is using 
    ''' "RegisterClientScriptBlock" or "RegisterStartupScript" to display the script which implements the plugin.
    ''' </summary>
    ''' <param name="pMessage">The text to display in the confirm dialog.</param>
    ''' <param name="pTitle">The confirm dialog title.</param>
    ''' <param name="pClientActionScript">The client script (a JavaScript function) to execute in case the user confirmed.</param>
    Public Shared Sub Confirm(pMessage As String, Optional pTitle As String = "Confirm Dialog", Optional pClientActionScript As String = "")
        Dim vScript As String = String.Empty
        Dim vPage As Web.UI.Page
        Dim vGuid As String = String.Empty
        Dim vMessageTextCorrect As String = HttpUtility.JavaScriptStringEncode(pMessage)

        ' A fresh key on every call, as in Alert, so repeated calls each register their own
        ' script.
        vGuid = "jQuery_CustomConfirmDialog_" & Guid.NewGuid().ToString()

        ' The action script is inserted unencoded as the third argument and must be a JavaScript
        ' function expression.
        vScript &= "jConfirm('" & vMessageTextCorrect & "','" & HttpUtility.JavaScriptStringEncode(pTitle) & "'," & pClientActionScript & ");"

        vPage = HttpContext.Current.Handler

        If Not vPage Is Nothing Then
            If Not vPage.ClientScript.IsStartupScriptRegistered(vGuid) Then
                Dim vScriptManager As ScriptManager = ScriptManager.GetCurrent(vPage)
                If vScriptManager Is Nothing Then
                    vPage.ClientScript.RegisterStartupScript(vPage.GetType(), vGuid, vScript, True)
                Else
                    ScriptManager.RegisterClientScriptBlock(vPage, vPage.GetType(), vGuid, vScript, True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Display a PROMPT dialog by using the JQuery UI Plugin.
    ''' Depending on the current context of the "ScriptManager" of an AJAX-enabled page the method is using 
    ''' "RegisterClientScriptBlock" or "RegisterStartupScript" to display the script which implements the plugin.
    ''' </summary>
    ''' <param name="pMessage">The text message to display in the PROMPT dialog.</param>
    ''' <param name="pPrefilledValue">The default value to display in the text box.</param>
    ''' <param name="pTitle">The prompt dialog title.</param>
    ''' <param name="pClientActionScript">optional client script (a JavaScript function or method) to execute (parameter of the method: the entered value of the prompt).</param>
    Public Shared Sub Prompt(pMessage As String, Optional pPrefilledValue As String = "", Optional pTitle As String = "Prompt Dialog", Optional pClientActionScript As String = "")
        Dim vScript As String = String.Empty
        Dim vPage As Web.UI.Page
        Dim vGuid As String = String.Empty
        Dim vMessageTextCorrect As String = HttpUtility.JavaScriptStringEncode(pMessage)

        vGuid = "jQuery_CustomPromptDialog_" & Guid.NewGuid().ToString()

        ' The prefilled value and title are encoded like the message; the action script is
        ' inserted as-is and receives the entered value.
        vScript &= "jPrompt('" & vMessageTextCorrect & "','" & HttpUtility.JavaScriptStringEncode(pPrefilledValue) & "','" & HttpUtility.JavaScriptStringEncode(pTitle) & "'," & _
                        pClientActionScript & ");"

        vPage = HttpContext.Current.Handler

        If Not vPage Is Nothing Then
            If Not vPage.ClientScript.IsStartupScriptRegistered(vGuid) Then
                Dim vScriptManager As ScriptManager = ScriptManager.GetCurrent(vPage)
                If vScriptManager Is Nothing Then
                    vPage.ClientScript.RegisterStartupScript(vPage.GetType(), vGuid, vScript, True)
                Else
                    ScriptManager.RegisterClientScriptBlock(vPage, vPage.GetType(), vGuid, vScript, True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Escapes rather than strips: a quote preceded by a word character, whitespace, listed
    ''' punctuation or another quote, or standing at the start of the text, and followed by a
    ''' non-quote character or the end of the text, becomes \'. Example: "it's" gives "it\'s". An
    ''' empty string returns unchanged.
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(pStringWithQuotes As String) As String
        Dim rgx As New Regex("(" & _
                             "^'|" & _
                             "\w'|" & _
                             "\s'|" & _
                             "!'|" & _
                             "@'|" & _
                             "#'|" & _
                             "\$'|" & _
                             "%'|" & _
                             "\^'|" & _
                             "&'|" & _
                             "\*'|" & _
                             "\('|" & _
                             "\)'|" & _
                             "\-'|" & _
                             "\+'|" & _
                             "='|" & _
                             ":'|" & _
                             ";'|" & _
                             """'|" & _
                             ",'|" & _
                             "<'|" & _
                             "\.'|" & _
                             ">'|" & _
                             "/'|" & _
                             "\?'|" & _
                             "\['|" & _
                             "\]'|" & _
                             "\{'|" & _
                             "\}'|" & _
                             "''" & _
                             ")" & _
                             "(?=[^\']|$)")

        Dim vMatches As System.Text.RegularExpressions.MatchCollection = rgx.Matches(pStringWithQuotes)
        ' Each match is replaced at its own position, from the last one back, so the earlier
        ' positions stay valid.
        For i As Integer = vMatches.Count - 1 To 0 Step -1
            pStringWithQuotes = pStringWithQuotes.Remove(vMatches(i).Index, vMatches(i).Length).Insert(vMatches(i).Index, vMatches(i).Value.Replace("'", "\'"))
        Next

        Return pStringWithQuotes

    End Function

End Class
