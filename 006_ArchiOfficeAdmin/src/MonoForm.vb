''' <summary>
''' Not part of the product: a server form for Mono 6.8, whose ClientScriptManager writes all the
''' scripts registered with addScriptTags into one script block, one straight after the other, so a
''' registered script without a closing ';' (gf_SetGridTotalRecords(...) before
''' Sys.Application.initialize();) makes the whole block a syntax error and none of it runs.
''' ASP.NET gives each script its own line. This one ends every such script with ';' and a line
''' before the form writes them. 006's Web.config maps the form to it (a copy of 002's MonoForm, as 006
''' references no other part); the pages' fields stay HtmlForm.
''' </summary>
Public Class MonoForm
    Inherits HtmlForm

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
