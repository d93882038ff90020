''' <summary>
''' Not part of the product: a server form for Mono 6.8, whose ClientScriptManager writes all the
''' scripts registered with addScriptTags into one script block, one straight after the other, so a
''' registered script without a closing ';' (gf_SetGridTotalRecords(...) before
''' Sys.Application.initialize();) makes the whole block a syntax error and none of it runs.
''' ASP.NET gives each script its own line. This one ends every such script with ';' and a line
''' before the form writes them. The Web.config of 001, 002 and 006 maps the form to it (006 is the part
''' all three load); the pages' fields stay HtmlForm.
''' </summary>
Public Class MonoForm
    Inherits HtmlForm

    ' Mono 6.8 does not always raise a caught ThreadAbortException again when the Catch ends, so a page
    ' whose Try/Catch holds Server.Transfer (the search pages) went on to render itself after the page it
    ' handed on to: two documents, MS AJAX loaded twice (Sys.ArgumentTypeException). It ends here instead.
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        If (Threading.Thread.CurrentThread.ThreadState And Threading.ThreadState.AbortRequested) <> 0 Then Page.Response.End()
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub RenderChildren(ByVal writer As HtmlTextWriter)
        For Each listName As String In New String() {"clientScriptBlocks", "startupScriptBlocks"}
            Dim list As Reflection.FieldInfo = GetType(ClientScriptManager).GetField(listName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dim entry As Object = If(list Is Nothing, Nothing, list.GetValue(Page.ClientScript))
            While entry IsNot Nothing
                Dim script As Reflection.FieldInfo = entry.GetType().GetField("Script")
                Dim text As String = CStr(script.GetValue(entry))
                If entry.GetType().GetField("Format").GetValue(entry).ToString() = "AddScriptTag" AndAlso text IsNot Nothing Then
                    text = text.TrimEnd()
                    script.SetValue(entry, text & If(text.EndsWith(";"), "", ";") & vbLf)
                End If
                entry = entry.GetType().GetField("Next").GetValue(entry)
            End While
        Next
        MyBase.RenderChildren(writer)
    End Sub
End Class
