' Builds JavaScript for confirmation prompts, centered modal windows, scrolling to an element and
' hidden fields. It registers that script on the page handling the request, found through
' HttpContext.Current.CurrentHandler. Each method concatenates its arguments into script literals,
' so arguments land in the script as written unless the method encodes them. Confirm and
' ConfirmWithActionScript use a new GUID in the script name, so every call adds a prompt.
' OpenModalWindow and ScrollElementIntoView use fixed names, so only the first call in a request
' takes effect, and RegisterHiddenField goes through ScriptManager when the page has one.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.UI.ScriptManager

Public Class JS
#Region " Javascript "


    ''' <summary>
    ''' Confirms the specified p_msg.
    ''' </summary>
    ''' <param name="pMessage">The p_msg.</param>
    Public Shared Function Confirm(ByVal pMessage As String, ByVal hiddenField_name As String) As Boolean
        ' The Replace turns an encoded literal backslash-n back into a JavaScript \n escape.
        ' Save?\nSure typed with a backslash becomes Save?\\nSure after encoding and Save?\nSure
        ' here, which confirm shows on two lines.
        Dim AlertText As String = HttpUtility.JavaScriptStringEncode(pMessage).Replace("\\n", "\n")
        Dim ConfirmScriptBuilder As New StringBuilder()
        Dim pPageHandler As Page = DirectCast(HttpContext.Current.CurrentHandler, Page)
        Dim ClientScriptName As String = "Javascript_Confirm_" + Guid.NewGuid().ToString()

        ' The script is registered without automatic script tags, so it carries its own script
        ' element and can also emit this hidden input, which starts at 0.
        ConfirmScriptBuilder.Append("<INPUT type=hidden value='0' name='" + hiddenField_name + "'/>")
        ConfirmScriptBuilder.Append("<script language=javascript>")
        ' The prompt runs 100 ms after the script is parsed instead of inline. OK sets the field
        ' to 1 and submits the first form on the page, so the next request posts the answer;
        ' Cancel only resets it to 0 without posting. hiddenField_name is used as a property of
        ' document.forms[0], so it must be a valid JavaScript identifier.
        ConfirmScriptBuilder.Append("var delay=100; setTimeout(function(){ if(confirm( """ + AlertText + """ ))")
        ConfirmScriptBuilder.Append(" { ")
        ConfirmScriptBuilder.Append("document.forms[0]." + hiddenField_name + ".value='1';document.forms[0].submit(); }")
        ConfirmScriptBuilder.Append(" else { ")
        ConfirmScriptBuilder.Append("document.forms[0]." + hiddenField_name + ".value='0'; }")
        ConfirmScriptBuilder.Append("},delay); </script>")

        If pPageHandler IsNot Nothing And Not pPageHandler.ClientScript.IsStartupScriptRegistered(ClientScriptName) Then
            pPageHandler.ClientScript.RegisterStartupScript(pPageHandler.GetType(), ClientScriptName, ConfirmScriptBuilder.ToString())
        End If
    End Function


    ''' <summary>
    ''' Confirms the with action script.
    ''' </summary>
    ''' <param name="pMessage">The p_msg.</param>
    ''' <param name="actionScript">The action script.</param>
    Public Shared Function ConfirmWithActionScript(ByVal pMessage As String, ByVal actionScript As String) As Boolean
        Dim AlertText As String = HttpUtility.JavaScriptStringEncode(pMessage).Replace("\\n", "\n")
        Dim ConfirmScriptBuilder As New StringBuilder()
        Dim pPageHandler As Page = DirectCast(HttpContext.Current.CurrentHandler, Page)
        Dim ClientScriptName As String = "Javascript_Confirm_" + Guid.NewGuid().ToString()

        ' Unlike Confirm, the prompt runs inline as soon as the script is parsed, and no hidden
        ' field is written.
        ConfirmScriptBuilder.Append("<script language=javascript>")
        ConfirmScriptBuilder.Append(" if(confirm( """ + AlertText + """ ))")
        ConfirmScriptBuilder.Append(" { ")
        ' actionScript is inserted verbatim as a statement and runs only when the user clicks OK;
        ' Cancel does nothing.
        ConfirmScriptBuilder.Append(actionScript + "; }")
        ConfirmScriptBuilder.Append(" else { ")
        ConfirmScriptBuilder.Append(" }")
        ConfirmScriptBuilder.Append("</script>")

        If pPageHandler IsNot Nothing And Not pPageHandler.ClientScript.IsStartupScriptRegistered(ClientScriptName) Then
            pPageHandler.ClientScript.RegisterStartupScript(pPageHandler.GetType(), ClientScriptName, ConfirmScriptBuilder.ToString())
        End If
    End Function

    ''' <summary>
    ''' Escapes a quote as \' when it follows a word character, whitespace or one of the listed
    ''' symbols, or starts the string, and is followed by a non-quote character or ends the string.
    ''' For example, it's becomes it\'s.
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        Dim search As New Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')(?=[^\']|$)")
        Dim matches = search.Matches(pStringWithQuotes)
        For i = matches.Count - 1 To 0 Step -1
            pStringWithQuotes = pStringWithQuotes.Remove(matches(i).Index, matches(i).Length).Insert(matches(i).Index, matches(i).Value.Replace("'", "\'"))
        Next
        Return pStringWithQuotes
    End Function

    ''' <summary>
    ''' Opens the modal window.
    ''' </summary>
    ''' <param name="pPage">The p_page.</param>
    ''' <param name="pWidth">Width of the p_.</param>
    ''' <param name="pHeight">Height of the p_.</param>
    Public Shared Sub OpenModalWindow(ByVal pPage As String, ByVal pWidth As String, ByVal pHeight As String)
        Dim openModalWindowIE As String
        Dim openModalWindowFB As String
        Dim openModalWindowOMW As String

        Dim sb As New StringBuilder()

        ' pWidth and pHeight are written as bare JavaScript numbers, and pWidth is also converted
        ' with CDbl further down, so both must be numeric text.
        sb.Append("<script type=""text/javascript"" language=""javascript"">" + ControlChars.CrLf)
        sb.Append("var pWidth  = " + pWidth + ";" + ControlChars.CrLf)
        sb.Append("var pHeight = " + pHeight + ";" + ControlChars.CrLf)
        sb.Append("var theWidth;" + ControlChars.CrLf)
        sb.Append("var theHeight;" + ControlChars.CrLf)
        sb.Append("//Client Width" + ControlChars.CrLf)
        ' Viewport size falls back from window.innerWidth to documentElement.clientWidth to
        ' body.clientWidth, taking whichever the browser provides first.
        sb.Append("if (window.innerWidth) " + ControlChars.CrLf)
        sb.Append("theWidth = window.innerWidth;" + ControlChars.CrLf)
        sb.Append("else if (document.documentElement && document.documentElement.clientWidth)" + ControlChars.CrLf)
        sb.Append("theWidth = document.documentElement.clientWidth;" + ControlChars.CrLf)
        sb.Append("else if (document.body) " + ControlChars.CrLf)
        sb.Append("theWidth = document.body.clientWidth;" + ControlChars.CrLf)
        sb.Append("//Client Height" + ControlChars.CrLf)
        sb.Append("if (window.innerHeight) " + ControlChars.CrLf)
        sb.Append("theHeight = window.innerHeight;" + ControlChars.CrLf)
        sb.Append("else if (document.documentElement && document.documentElement.clientHeight)" + ControlChars.CrLf)
        sb.Append("theHeight = document.documentElement.clientHeight;" + ControlChars.CrLf)
        sb.Append("else if (document.body) " + ControlChars.CrLf)
        sb.Append("theHeight = document.body.clientHeight;" + ControlChars.CrLf)
        sb.Append("var originX, originY;" + ControlChars.CrLf)
        ' originX and originY approximate the screen position of the viewport's top-left corner.
        ' That is the window's screen position plus its frame size, or screenLeft and screenTop
        ' where innerHeight is missing.
        sb.Append("if (window.innerHeight) {" + ControlChars.CrLf)
        sb.Append("originX = screenX + (window.outerWidth - window.innerWidth);" + ControlChars.CrLf)
        sb.Append("originY = screenY + (window.outerHeight - window.innerHeight);" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("else {" + ControlChars.CrLf)
        sb.Append("originX = screenLeft;" + ControlChars.CrLf)
        sb.Append("originY = screenTop;" + ControlChars.CrLf)
        sb.Append(" }" + ControlChars.CrLf)
        sb.Append("var X = theWidth / 2;" + ControlChars.CrLf)
        sb.Append("var Y = theHeight / 2;" + ControlChars.CrLf)
        ' Take a 1000 by 800 viewport at origin (0, 100) and a 400 by 300 window: calcLeft = 0 +
        ' 500 - 200 = 300 and calcTop = 100 + 400 - 150 = 350.
        sb.Append("var calcTop= parseInt(originY + (Y - (pHeight / 2)));" + ControlChars.CrLf)
        sb.Append("var calcLeft= parseInt(originX + (X - (pWidth / 2)));" + ControlChars.CrLf)

        openModalWindowIE = ""
        openModalWindowIE = "dialogHeight:" + pHeight + "px;"
        openModalWindowIE += "dialogWidth:" + pWidth + "px;"
        openModalWindowIE += "dialogTop:"" + calcTop + ""px;"
        openModalWindowIE += "dialogLeft:"" + calcLeft + ""px;"

        openModalWindowFB = ""
        openModalWindowFB = "dialogHeight:" + pHeight + "px;"
        ' This feature string adds 50 px to the width, so a pWidth of 400 gives dialogWidth:450px.
        ' The ' + calcTop + ' pieces close and reopen the single-quoted JavaScript literal so the
        ' computed position is spliced in at run time.
        openModalWindowFB += "dialogWidth:" + (CDbl(pWidth) + 50).ToString() + "px;"
        openModalWindowFB += "dialogTop:' + calcTop + ';"
        openModalWindowFB += "dialogLeft:' + calcLeft + ';"

        openModalWindowOMW = ""
        ' window.open takes comma-separated features rather than the semicolon-separated ones of
        ' showModalDialog.
        openModalWindowOMW = "height=" + pHeight + "px,"
        openModalWindowOMW += "width=" + pWidth + "px,"
        openModalWindowOMW += "top=' + calcTop + ',"
        openModalWindowOMW += "left=' + calcLeft + ',"
        openModalWindowOMW += "toolbar=no,"
        openModalWindowOMW += "directories=no,"
        openModalWindowOMW += "status=no,"
        openModalWindowOMW += "menubar=no,"
        openModalWindowOMW += "scrollbars=no,"
        openModalWindowOMW += "modal=yes"

        ' Where showModalDialog exists, MSIE gets the first feature string, Firefox and Chrome get
        ' the wider one, and any other browser falls back to window.open. Without showModalDialog
        ' every browser uses window.open.
        sb.Append("if (window.showModalDialog) " + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("if (navigator.userAgent.indexOf('MSIE') != -1) " + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("window.showModalDialog('" + pPage + "',"""", '" + openModalWindowIE + "')" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("else if (navigator.userAgent.indexOf('Firefox') != -1) " + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("window.showModalDialog('" + pPage + "',"""", '" + openModalWindowFB + "')" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("else if (navigator.userAgent.toLowerCase().indexOf('chrome') > -1) " + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("window.showModalDialog('" + pPage + "',"""", '" + openModalWindowFB + "')" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("else" + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("window.open('" + pPage + "',"""",'" + openModalWindowOMW + "')" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("else" + ControlChars.CrLf)
        sb.Append("{" + ControlChars.CrLf)
        sb.Append("window.open('" + pPage + "',"""",'" + openModalWindowOMW + "')" + ControlChars.CrLf)
        sb.Append("}" + ControlChars.CrLf)
        sb.Append("</script>" + ControlChars.CrLf)

        Dim pPageHandler As Page = DirectCast(HttpContext.Current.CurrentHandler, Page)

        ' The fixed key under GetType(JS) means a second call in the same request is ignored,
        ' keeping the first page and size.
        If pPageHandler IsNot Nothing And Not pPageHandler.ClientScript.IsStartupScriptRegistered("ModalWindow") Then
            pPageHandler.ClientScript.RegisterStartupScript(GetType(JS), "ModalWindow", sb.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Scrolls the element into view.
    ''' </summary>
    ''' <param name="pClientID">The client ID.</param>
    Public Shared Sub ScrollElementIntoView(ByVal pClientID As String, ByVal pPage As Page)
        Dim pPageHandler As Page = DirectCast(HttpContext.Current.CurrentHandler, Page)

        If pPageHandler IsNot Nothing And Not pPageHandler.ClientScript.IsClientScriptBlockRegistered("ScrollElementIntoView") Then
            ' The function runs on window.onload, replacing any handler assigned there before, and
            ' the null check skips a missing element. The fixed key means only the first client ID
            ' registered in a request is used.
            pPageHandler.ClientScript.RegisterClientScriptBlock(GetType(JS), "ScrollElementIntoView", "<script> " + vbNewLine + vbNewLine + " function ScrollView()" + vbNewLine + vbNewLine + " {" + vbNewLine + " var el = document.getElementById('" + pClientID + "')" + vbNewLine + " if (el != null)" + vbNewLine + " { " + vbNewLine + " el.scrollIntoView();" + vbNewLine + " el.focus();" + vbNewLine + " }" + vbNewLine + " }" + vbNewLine + vbNewLine + " window.onload = ScrollView;" + vbNewLine + vbNewLine + " </script>")
        End If
    End Sub

    ''' <summary>
    ''' Registers the hidden field.
    ''' </summary>
    ''' <param name="pHiddenName">Name of the hidden.</param>
    ''' <param name="pHiddenFieldValue">The hidden field value.</param>
    Public Shared Sub RegisterHiddenField(ByVal pHiddenName As String, ByVal pHiddenFieldValue As String)
        Dim pPageHandler As Page = DirectCast(HttpContext.Current.CurrentHandler, Page)
        If pPageHandler IsNot Nothing Then
            Dim pScriptManager As ScriptManager = ScriptManager.GetCurrent(pPageHandler)
            ' Through ScriptManager the field is also sent in partial-postback responses;
            ' ClientScript covers pages without one.
            If pScriptManager Is Nothing Then
                pPageHandler.ClientScript.RegisterHiddenField(pHiddenName, pHiddenFieldValue)
            Else
                ScriptManager.RegisterHiddenField(pPageHandler, pHiddenName, pHiddenFieldValue)
            End If
        End If
    End Sub
#End Region

End Class
