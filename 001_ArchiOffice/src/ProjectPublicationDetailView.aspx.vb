Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Edits the publications of the project whose id is in Session("pid"). The form shows one record
''' and the grid lists all records of the project. The current record's id is kept in both
''' ViewState("ProjectPublicationID") and hdn_ProjectPublicationID. Save and delete read the hidden
''' field, so each path that changes the current record sets both.
''' </summary>
Public Class ProjectPublicationDetailView
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When Session("ID") no longer matches the current session id, the timeout message is
        ' written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        Try

            Session("_currwindowGeneral") = "pnlData"

            ' Only the first request reads the query string; postbacks keep the control state and
            ' let the event handlers refresh it. A pass_id that is present and not the text
            ' "undefined" (in any letter case) loads that record. Otherwise a new record is
            ' inserted at once, so the form always has an id to save to.
            If Not IsPostBack Then
                If Request.QueryString("pass_id") IsNot Nothing AndAlso "undefined".ToUpper() <> Request.QueryString("pass_id").ToUpper() Then
                    ViewState("ProjectPublicationID") = Request.QueryString("pass_id")
                    hdn_ProjectPublicationID.Value = Request.QueryString("pass_id")
                    fp_FillProjectPublicationData()
                    fp_FillGridProjectPublication()
                Else
                    fp_CreateNewPublication()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub fp_FillProjectPublicationData()
        Try
            ' The query matches both the project and the id. Two things land in the catch and show
            ' the load alert: a malformed id making Guid.Parse throw, or no matching row making
            ' Rows(0) throw.
            Dim projectId As String = Session("pid").ToString()
            Dim query As String = "SELECT project_publication_id,Title ,author,page_number,project_id,url,publication_year,sort_order, shuffle,flag_use, publication_name,description FROM project_publication WHERE project_id='" _
                                  & projectId & "' AND project_publication_id='" & Guid.Parse(ViewState("ProjectPublicationID").ToString()).ToString() & "' ORDER BY publication_name;"
            Dim dt As New DataTable()
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            ' A flag_use of 1 checks the box; any other value leaves it unchecked.
            If dt.Rows(0)("flag_use") = 1 Then
                chkUse.Checked = True
            Else
                chkUse.Checked = False
            End If
            txt_PubName.Text = dt.Rows(0)("publication_name").ToString()
            txt_Title.Text = dt.Rows(0)("Title").ToString()
            txt_Author.Text = dt.Rows(0)("author").ToString()
            txt_Des.Text = dt.Rows(0)("description").ToString()
            txt_Url.Text = dt.Rows(0)("url").ToString()
            txt_Year.Text = dt.Rows(0)("publication_year").ToString()
            txt_Page.Text = dt.Rows(0)("page_number").ToString()
        Catch ex As Exception
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "loaderror", "alert('The publication could not be loaded.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds the grid with every publication of the project, ordered by publication_name. The
    ''' delete handler reads gridPublications.DataSource afterwards, and that property holds this
    ''' fresh table only once this call has run.
    ''' </summary>
    Private Sub fp_FillGridProjectPublication()
        Try
            Dim projectId As String = Session("pid").ToString()
            Dim ds As New DataSet
            Dim query As String = "SELECT project_publication_id,Title ,author,page_number,project_id,url,publication_year,sort_order, shuffle,flag_use, publication_name,description FROM project_publication WHERE project_id='" _
                                  & projectId & "' ORDER BY publication_name;"
            Dim dt As New DataTable()
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), query)
            gridPublications.DataSource = dt
            gridPublications.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the form into a project_publication and updates the record named by the hidden field.
    ''' sort_order is always 1 here. An empty year leaves publication_year unset. A non-numeric
    ''' year, or one outside Short range such as 40000, makes CShort throw, and the exception is
    ''' rethrown to lnkSave_Click.
    ''' </summary>
    Private Sub fp_SaveData()
        Try
            Dim obj As New project_publication
            Dim projectId As String = Session("pid").ToString()
            With obj
                If chkUse.Checked Then
                    .flag_use = 1
                Else
                    .flag_use = 0
                End If
                .publication_name = txt_PubName.Text
                .title = txt_Title.Text
                .author = txt_Author.Text
                .description = txt_Des.Text
                .url = txt_Url.Text
                If Not String.IsNullOrEmpty(txt_Year.Text) Then
                    .publication_year = CShort(txt_Year.Text)
                End If
                .page_number = txt_Page.Text
                .sort_order = 1
                ' With an empty hidden field nothing is written.
                If Not hdn_ProjectPublicationID.Value = "" Then
                    .Update_project_publication(Guid.Parse(hdn_ProjectPublicationID.Value))
                    Session("_currwindowGeneral") = "pnlData"
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Cell 0 of the row holds the publication id. After the delete, the grid is rebound. The first
    ''' remaining row, which comes first by publication_name, then becomes the current record. The
    ''' form is cleared when no rows remain.
    ''' </summary>
    Private Sub gridPublications_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridPublications.DeleteCommand
        Try
            Dim publicationId As Guid = Guid.Parse(e.Item.Cells(0).Text)
            Dim obj As New project_publication
            obj.Delete_project_publication(publicationId)
            fp_FillGridProjectPublication()
            Dim dt As New DataTable()
            dt = CType(gridPublications.DataSource, DataTable)
            If dt.Rows.Count > 0 Then
                ViewState("ProjectPublicationID") = dt.Rows(0)("project_publication_id").ToString()
                hdn_ProjectPublicationID.Value = dt.Rows(0)("project_publication_id").ToString()
                fp_FillProjectPublicationData()
            Else
                clear_ctrls()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only the "Update" command is handled. Name, year and use flag come from the row's template
    ''' controls, and sort_order is set to 0, unlike the 1 used by the form save.
    ''' </summary>
    Private Sub gridPublications_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles gridPublications.ItemCommand
        Try
            If e.CommandName = "Update" Then
                Dim obj As New project_publication
                obj.publication_name = (CType(e.Item.FindControl("txtPublicationName"), TextBox)).Text

                If Not String.IsNullOrEmpty((CType(e.Item.FindControl("txtPublicationYear"), TextBox)).Text) Then
                    obj.publication_year = CShort((CType(e.Item.FindControl("txtPublicationYear"), TextBox)).Text)
                End If
                obj.sort_order = 0

                If (CType(e.Item.FindControl("chkFlagUse"), CheckBox)).Checked = True Then
                    obj.flag_use = 1
                Else
                    obj.flag_use = 0
                End If

                obj.Update_project_publication(Guid.Parse(e.Item.Cells(0).Text))
                ' This stores a Guid, while other paths store a string;
                ' fp_FillProjectPublicationData calls ToString before Guid.Parse, so either form
                ' loads.
                ViewState("ProjectPublicationID") = Guid.Parse(e.Item.Cells(0).Text)
                hdn_ProjectPublicationID.Value = Guid.Parse(e.Item.Cells(0).Text).ToString()
                fp_FillGridProjectPublication()
                fp_FillProjectPublicationData()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub clear_ctrls()
        chkUse.Checked = False
        txt_PubName.Text = ""
        txt_Title.Text = ""
        txt_Author.Text = ""
        txt_Des.Text = ""
        txt_Url.Text = ""
        txt_Year.Text = ""
        txt_Page.Text = ""
    End Sub
    Protected Sub lnknew_Click(sender As Object, e As EventArgs) Handles lnknew.Click
        fp_CreateNewPublication()
    End Sub
    ''' <summary>
    ''' Clears the form, then inserts a record with a fresh Guid, the session's project id, flag_use
    ''' 0 and sort_order 1. The new id goes into both ViewState and the hidden field, and the grid
    ''' is rebound so the row appears. A Session("pid") that is not a GUID string makes Guid.Parse
    ''' throw, and that exception is rethrown.
    ''' </summary>
    Private Sub fp_CreateNewPublication()
        Try
            clear_ctrls()
            Dim obj As New project_publication
            Dim projectId As String = Session("pid").ToString()
            With obj
                .project_publication_id = Guid.NewGuid
                .project_id = Guid.Parse(CStr(Session("pid")))
                .flag_use = 0
                .sort_order = 1
                .Insert_project_publication()
                ViewState("ProjectPublicationID") = .project_publication_id
                hdn_ProjectPublicationID.Value = .project_publication_id.ToString
            End With
            fp_FillGridProjectPublication()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected Sub lnkDelete_Click(sender As Object, e As EventArgs) Handles lnkDelete.Click
        Try
            ' The hidden field supplies the id. The form is cleared afterwards, but the hidden
            ' field keeps the deleted id.
            Dim publicationId As Guid = Guid.Parse(hdn_ProjectPublicationID.Value)
            Dim obj As New project_publication
            obj.Delete_project_publication(publicationId)
            clear_ctrls()
            fp_FillGridProjectPublication()
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_SaveData()
        ' Registered only after fp_SaveData returns. If the save throws, the window stays open and
        ' the opener's refreshPage('Publication') is not called.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "closeme", "window.close();window.opener.window.refreshPage('Publication');", True)
    End Sub
End Class
