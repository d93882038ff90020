Imports Microsoft.VisualBasic
Imports System.Web.SessionState
Imports System.Web
Imports System
Public Class ProjectAjax
    Implements System.Web.IHttpHandler, SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest


        ' The dispatch checks run one after another rather than as alternatives. Both
        ' LaungFunction values cannot match at once, but a request can also carry PrefTypeFunction
        ' and get two outputs in one response.
        If (context.Request.QueryString("LaungFunction") = "CheckProjectDuplicate") Then
            CheckProjectDuplicate(context)
        End If

        If (context.Request.QueryString("PrefTypeFunction") = "ChangePrefTypeImage") Then

            ChangePrefTypeImage(context)

        End If

        ' The response body is the literal text "true" or "false", depending on whether a file
        ' exists at the FileLocation path taken from the query string.
        If (context.Request.QueryString("LaungFunction") = "CheckDocIsAvailable") Then

            Dim errMessageNotAvailable As String = ""
            Dim docPath As String = context.Request.QueryString("FileLocation")
            If (System.IO.File.Exists(docPath) = False) Then

                context.Response.Write("false")
            Else

                context.Response.Write("true")

            End If

        End If

    End Sub

    ''' <summary>
    ''' A response with no text means both posted values passed. The number is checked before the
    ''' name, so a number with restricted characters stops the method before the name is checked.
    ''' Duplicate messages for the number and the name can both be written, run together in one
    ''' response.
    ''' </summary>
    Protected Sub CheckProjectDuplicate(ByVal context As System.Web.HttpContext)

        Dim query As String = ""
        Dim count As String = ""

        Dim ProjNum As String = context.Request.Form("pnum")
        Dim ProjName As String = context.Request.Form("pname")

        Dim SplitChar() As String = {"/", "?", "*", ":", "<", ">", "\"}

        ' An empty value, or the literal text "undefined", skips the check for that field.
        If (ProjNum <> "" AndAlso ProjNum <> "undefined") Then

            Dim charArry As Char() = ProjNum.ToCharArray()
            For Each character As Char In charArry

                ' The trailing space or period test does not depend on the current character. For
                ' "A1.", it triggers on the first character.
                If (SplitChar.Contains(character) OrElse ProjNum.EndsWith(" ") OrElse ProjNum.EndsWith(".")) Then

                    context.Response.Write("The Project Number cannot contain restricted characters\n Such as '/?*:<>\' \n or end with a space or period")
                    Exit Sub

                End If

            Next
            'check project_number is the same
            query = "SELECT COUNT(project_id) FROM project WHERE project_number='" & ProjNum.Trim().Replace("'", "''") & "'"
            ' The scalar count is stored back into the query string variable and then converted
            ' with CInt. Only the lookup value is trimmed, so " P1" is matched as "P1".
            query = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))

            If (CInt(query) >= 1) Then
                context.Response.Write("This Project Number already exists")

            End If

        End If

        If (ProjName <> "" AndAlso ProjName <> "undefined") Then

            Dim charArry As Char() = ProjName.ToCharArray()
            For Each character As Char In charArry

                If (SplitChar.Contains(character) OrElse ProjName.EndsWith(" ") OrElse ProjName.EndsWith(".")) Then
                    context.Response.Write("The Project Name cannot contain restricted characters\n Such as '/?*:<>\' \n or end with a space or period")
                    Exit Sub
                End If

            Next
            'check project_name is the same
            query = "SELECT COUNT(project_id) FROM project WHERE project_name='" & ProjName.Trim().Replace("'", "''") & "'"
            query = mdlData.gf_ExecuteQueryScalar(query, context.Session("cnGlobal"))

            If (CInt(query) >= 1) Then
                context.Response.Write("This Project Name already exists")
            End If

        End If

    End Sub

    Protected Sub ChangePrefTypeImage(ByVal context As System.Web.HttpContext)

        Dim prefTypeId As String = context.Request.Form("prefTypeId")
        ' Single quotes are doubled so that the value can sit inside the quoted SQL literal.
        Dim query As String = "SELECT clc_image_scaled FROM pref_document_type WHERE pref_document_Type_id='" & prefTypeId.Trim().Replace("'", "''") & "'"

        query = mdlData.gf_ExecuteQueryScalar(query, HttpContext.Current.Session("cnGlobal"))

        ' An empty scalar result writes nothing, so the caller gets an empty body.
        If (query <> "") Then
            context.Response.Write(query)
        End If

    End Sub

    ''' <summary>
    ''' Returning False makes ASP.NET create a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
