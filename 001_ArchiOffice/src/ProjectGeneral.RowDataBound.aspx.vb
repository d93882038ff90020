Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class ProjectGeneral
    Inherits System.Web.UI.Page

#Region "Events"
    Private Sub gridProjectPhoto_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProjectPhoto.ItemDataBound
        ' Header and footer rows have no delete or edit images, so they are skipped.
        If Not (e.Item.ItemType = ListItemType.Footer Or e.Item.ItemType = ListItemType.Header) Then
            Dim docID As String = e.Item.Cells(0).Text

            ' hdnDocumentId is overwritten for every row, so each row's onclick captures its own
            ' value, and after binding the field holds the last row's value.
            hdnDocumentId.Value = e.Item.Cells(0).Text & "^" & Server.UrlDecode(e.Item.Cells(2).Text.Replace("\", "/"))

            ' For example, "12^a/b c.jpg" is encoded as "12%5ea%2fb+c.jpg" before it goes into the
            ' delete script.
            hdnDocumentId.Value = HttpUtility.UrlEncode(hdnDocumentId.Value)
            Try
                ' In HOST mode the image posts back 'downloadphoto' with the file path as its
                ' argument, and delete is not checked against document security.
                If Session("Mode") = "HOST" Then
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: __doPostBack('downloadphoto', '" & HttpUtility.JavaScriptStringEncode(Server.UrlDecode(e.Item.Cells(2).Text.Replace("\", "/"))) & "')")
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).ToolTip = "download photo"
                    CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
                Else
                    CType(e.Item.FindControl("lnkEditDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "window.open('ProjectDocumentInfoView.aspx?docId=" & docID & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=600,width=1080,left=80,top=50');")
                    ' The document security string is fetched once and cached in Session. A "0" at
                    ' position 0 makes delete show the security message instead.
                    If Session("DocSec") Is Nothing Then Session("DocSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Documents)
                    If Session("DocSec")(0) = "0" Then
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document');return false;")
                    Else
                        CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript:BtnCallType('" & hdnDocumentId.Value & "');return false;")
                    End If
                End If
            Catch ex As Exception
                ' Any failure while setting up the row falls back to the security message for
                ' delete.
                CType(e.Item.FindControl("cmd_deleteDoc"), System.Web.UI.WebControls.Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('Delete', 'Document');return false;")
            End Try

        End If
    End Sub


    Private Sub gridBasicServices_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridBasicServices.RowDataBound
        If e.Row.DataItem Is Nothing Then
            Exit Sub
        End If
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim mController2 As WebControls.GridView
            mController2 = CType(e.Row.FindControl("gridBasicServices1"), System.Web.UI.WebControls.GridView)
            ' The nested grid gets the rows whose parent_id is this row's project_phase_id, so
            ' each level of the phase tree binds the level below it.
            mController2.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            mController2.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' With maxLength 10, "Architectural" (13 characters) gives "Archite ..." (7 characters plus "
    ''' ..."). maxLength below 3 makes Substring throw.
    ''' </summary>
    Public Function TruncateString(ByVal strText As String, ByVal maxLength As Integer) As String
        If strText.Length > maxLength Then
            Return strText.Substring(0, (maxLength - 3)) & " ..."
        Else
            Return strText
        End If
    End Function


    Sub gridBasicServicesN_RowBound(sender As Object, e As GridViewRowEventArgs)
        With e.Row
            If .DataItem Is Nothing Then
                Exit Sub
            End If
            Dim mStrname As String = CType(sender, GridView).ID
            Dim lastChar As String = mStrname.Substring(mStrname.Length - 1, 1)
            ' VB's + with a string and a number adds numerically, so "gridBasicServices1" becomes
            ' "gridBasicServices2". Replace changes every occurrence of that digit. A last
            ' character that is not a digit throws.
            mStrname = mStrname.Replace(lastChar, lastChar + 1)
            If .DataItem("node_has_children") & "" = "1" Then
                Dim mController2 As WebControls.GridView
                mController2 = CType(e.Row.FindControl(mStrname), System.Web.UI.WebControls.GridView)
                mController2.DataSource = ff_GridSource(True, "parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
                mController2.DataBind()
            End If
        End With
    End Sub

    Private Sub gridAdditionalServices_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAdditionalServices.RowDataBound
        If e.Row.DataItem Is Nothing Then Exit Sub
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            Dim mController2 As WebControls.GridView
            mController2 = CType(e.Row.FindControl("gridAdditionalServices1"), System.Web.UI.WebControls.GridView)
            ' Val("False") yields 0, so this call passes a zero where the basic-services grids
            ' pass True. Children are matched on project_job_code_id.
            mController2.DataSource = ff_GridSource(Val("False"), "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
            mController2.DataBind()
        End If
    End Sub

    Sub gridAddlServicesN_RowBound(sender As Object, e As GridViewRowEventArgs)
        With e.Row
            If .DataItem Is Nothing Then
                Exit Sub
            End If
            Dim mStrname As String = CType(sender, GridView).ID
            Dim lastChar As String = mStrname.Substring(mStrname.Length - 1, 1)
            ' The same digit increment as in gridBasicServicesN_RowBound finds the next nested
            ' grid level.
            mStrname = mStrname.Replace(lastChar, lastChar + 1)
            If .DataItem("node_has_children") & "" = "1" Then
                Dim mController2 As WebControls.GridView
                mController2 = CType(e.Row.FindControl(mStrname), System.Web.UI.WebControls.GridView)
                mController2.DataSource = ff_GridSource(Val("False"), "parent_id = '" & e.Row.DataItem("project_job_code_id").ToString & "'")
                mController2.DataBind()
            End If
        End With
    End Sub

#End Region

#Region "Functions"

    Private Sub fp_ActiveInactiveTeam(ByVal Type As String)
        Try
            Dim mProjectContact As New project_contact
            Dim mStatus As Integer
            ' Any Type other than "Active" or "InActive" leaves mStatus at 0.
            If Type = "Active" Then
                mStatus = 1
            ElseIf Type = "InActive" Then
                mStatus = 0
            End If
            ' Ids are joined with "^". For "a^b^", contacts a and b are updated and the empty
            ' piece is skipped. The same project_contact object is reused for each id.
            Dim mProjectContactId() As String = hdnActiveInactive.Value.Split("^")
            Dim i As Integer
            For i = 0 To mProjectContactId.Length - 1
                If mProjectContactId(i) = "" Then Continue For
                mProjectContact.is_active = mStatus
                mProjectContact.project_contact_id = System.Guid.Parse(mProjectContactId(i))
                mProjectContact.Update_project_contact(mProjectContact.project_contact_id)
            Next
            ' An empty hidden field splits into one empty piece. Nothing was updated then, so the
            ' contact grid is not rebound.
            If mProjectContactId.Length <= 1 And mProjectContactId(0) = "" Then
                Exit Sub
            End If
            fb_bindGridContact()
        Catch ex As Exception
            OpenWindow(ex.Message, "ProjectGeneral")
        End Try
    End Sub


    Protected Sub btnActive_Click(sender As Object, e As EventArgs) Handles btnActive.Click
        fp_ActiveInactiveTeam("Active")
    End Sub

    Protected Sub btniInactive_Click(sender As Object, e As EventArgs) Handles btniInactive.Click
        fp_ActiveInactiveTeam("InActive")
    End Sub

#End Region

End Class
