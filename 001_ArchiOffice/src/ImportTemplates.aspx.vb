' Lets a user maintain import templates: each template belongs to the import type chosen in ddType
' and holds an ordered list of source field rows. The page shows two grids. gridDest lists the
' type's destination fields, and gridSource lists the selected template's source rows. Both grids
' are sorted by field_name, and several handlers pair their rows by position. The type must be
' chosen first because every query keys off ddType. The template dropdown is then refilled before
' the grids are rebound, since gridSource reads the template selection.
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data

Partial Public Class ImportTemplates
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored session ID does not match the current one, the timeout message is
        ' written and Response.End stops processing, so no later code in this handler runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Registered on every request, postbacks included, so the hidden values are always present
        ' on the client.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' The dropdown is filled first because both grid binds read the type and template
        ' selections it establishes.
        If IsPostBack = False Then
            Me.fp_fillTemplateDropdown()
            Me.fp_bindDestinationGrid()
            Me.fp_bindSourceGrid()
        End If
        If IsPostBack = False Then
            ' The page view is recorded only on the initial GET, not on each postback.
            AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Templates:ImportTemplates", "")
        End If

    End Sub

    ''' <summary>
    ''' A new type changes the available templates, the destination fields and therefore the source
    ''' rows, so all three are reloaded in dependency order.
    ''' </summary>
    Private Sub ddType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddType.SelectedIndexChanged
        Me.fp_fillTemplateDropdown()
        Me.fp_bindDestinationGrid()
        Me.fp_bindSourceGrid()
    End Sub

    ''' <summary>
    ''' The destination grid depends only on the type, so only the template's text boxes and source
    ''' rows need reloading.
    ''' </summary>
    Private Sub ddTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddTemplate.SelectedIndexChanged
        Me.fp_fillControls()
        Me.fp_bindSourceGrid()
    End Sub

    ''' <summary>
    ''' Creates a template for the current type and seeds one blank source row per destination row,
    ''' so the two grids start out with equal row counts.
    ''' </summary>
    Private Sub btnAddTemplate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddTemplate.Click
        ' these are all of our variables.
        Dim objImportTemplate As New import_template
        Dim objImportSource As New import_source
        Dim title As String
        Dim i As Integer
        Dim import_template_id As Guid
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' GET TITLE FOR NEW TEMPLATE
        title = "SELECT COUNT(*) FROM [import_template];"
        ' The count covers every template, regardless of type. For example, 5 rows gives "New
        ' Import Template_6". An empty result is treated as 2, which yields suffix 3.
        title = mdlData.gf_ExecuteQueryScalar(title, HttpContext.Current.Session("cnGlobal"))
        If title = "" Then
            title = 2
        End If
        title = "New Import Template_" & CInt(title) + 1

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' ADD TEMPLATE
        With objImportTemplate
            .import_template_id = System.Guid.NewGuid()
            .title = title
            .ol_client_id = Session("gs_ol_client")
            .import_type_id = System.Guid.Parse(Me.ddType.SelectedItem.Value)
            .Insert_import_template()
        End With

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' MATCH TO TEMPLATE -- ADD SOURCE FOR EACH DEST
        For i = 1 To Me.gridDest.Rows.Count
            ' The same object is reused on each pass, with a fresh GUID, so every insert is a
            ' separate row. The sort_order runs 1..n. With no destination rows, the loop does not
            ' run.
            With objImportSource
                .import_source_id = System.Guid.NewGuid()
                .sort_order = i
                .ol_client_id = Session("gs_ol_client")
                .import_type_id = System.Guid.Parse(Me.ddType.SelectedItem.Value)
                .import_template_id = objImportTemplate.import_template_id
                .Insert_import_source()
            End With
        Next

        Me.fp_fillTemplateDropdown()
        ' Refilling the dropdown selects its first item and loads that item's texts, so the new
        ' template is reselected and its own title and description are put back.
        Me.ddTemplate.SelectedValue = objImportTemplate.import_template_id.ToString()
        Me.txtTitle.Text = objImportTemplate.title
        Me.txtDescription.Text = objImportTemplate.description
        Me.fp_bindSourceGrid()
    End Sub

    Private Sub btnRemoveTempalte_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemoveTempalte.Click
        Dim objImportSource As New import_source
        Dim objImportTemplate As New import_template

        ' Without a selected template there is nothing to delete.
        If Me.ddTemplate.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ' Source rows are removed by template id before the template itself, so none are left
        ' pointing at a deleted template.
        objImportSource.Delete_import_source_by_import_template_id(System.Guid.Parse(Me.ddTemplate.SelectedItem.Value))
        objImportTemplate.Delete_import_template(System.Guid.Parse(Me.ddTemplate.SelectedItem.Value))

        ' After the refill, the dropdown falls back to its first template, or to none.
        ' fp_fillControls then loads or clears the text boxes to match.
        Me.fp_fillTemplateDropdown()
        Me.fp_fillControls()
        Me.fp_bindSourceGrid()
    End Sub

    ''' <summary>
    ''' Only the title and description are written, keyed by the selected template's id. The type
    ''' and client stay as they were.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim objImportTemplate As New import_template
        Dim Import_Template_ID As String

        Import_Template_ID = Me.ddTemplate.SelectedItem.Value
        objImportTemplate.description = Me.txtDescription.Text
        objImportTemplate.title = Me.txtTitle.Text
        objImportTemplate.Update_import_template(System.Guid.Parse(Import_Template_ID))

        ' The refill picks up a changed title in the list, but it resets the selection and the
        ' text boxes to the first template. They are restored on the following lines.
        Me.fp_fillTemplateDropdown()
        Me.ddTemplate.SelectedValue = Import_Template_ID
        Me.txtTitle.Text = objImportTemplate.title
        Me.txtDescription.Text = objImportTemplate.description

    End Sub

    Private Sub gridSource_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gridSource.RowCommand
        Dim objimportsource As New import_source
        Dim import_template_id As Guid

        ' The new row takes its field name from the footer text box and is appended after the
        ' existing rows, e.g. with 4 rows it gets sort_order 5.
        If e.CommandName = "Insert" Then
            With objimportsource
                .import_source_id = System.Guid.NewGuid()
                .field_name = CType(gridSource.FooterRow.Cells(2).FindControl("txtFooterDescription"), TextBox).Text
                .sort_order = Me.gridSource.Rows.Count + 1
                .ol_client_id = Session("gs_ol_client")
                .import_type_id = System.Guid.Parse(Me.ddType.SelectedItem.Value)
                .import_template_id = System.Guid.Parse(Me.ddTemplate.SelectedItem.Value)
                .Insert_import_source()
            End With

            Me.fp_bindSourceGrid()

        End If
    End Sub

    Private Sub gridSource_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridSource.RowDataBound
        If e.Row.RowType = DataControlRowType.Footer Then
            ' The footer text box's client ID is kept so PreRender can point btnNew at it.
            ViewState("SetFocus") = CType(e.Row.FindControl("txtFooterDescription"), TextBox).ClientID
        End If
    End Sub

    Private Sub ImportTemplates_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The client handler only moves focus to the footer box, and returning false cancels the
        ' button's postback.
        btnNew.Attributes.Add("onclick", "javascript: document.getElementById('" & ViewState("SetFocus") & "').focus(); return false;")
    End Sub

    Private Sub gridSource_RowDeleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles gridSource.RowDeleting
        Dim objImportSource As New import_source

        ' Cell 0 must hold import_source_id, which is the first column bound by fp_bindSourceGrid.
        objImportSource.Delete_import_source(System.Guid.Parse(Me.gridSource.Rows(e.RowIndex).Cells(0).Text))
        Me.fp_bindSourceGrid()
    End Sub

    Private Sub gridSource_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles gridSource.RowUpdating
        Dim objImportSource As New import_source

        With objImportSource
            ' Only field_name changes. It is read from the edit template's text box in cell 2, and
            ' the row is keyed by the id in cell 0.
            .field_name = CType(Me.gridSource.Rows(e.RowIndex).Cells(2).FindControl("txtfield_name"), TextBox).Text
            .Update_import_source(System.Guid.Parse(Me.gridSource.Rows(e.RowIndex).Cells(0).Text))
        End With

    End Sub

    ''' <summary>
    ''' Copies each destination field's id and name onto the source row at the same position in the
    ''' two field_name-sorted grids.
    ''' </summary>
    Private Sub btnDuplicateDestFields_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDuplicateDestFields.Click
        Dim objImportSource As New import_source
        Dim intNumberOfDestsRows As Double
        Dim i As Integer

        ' The value is the last index both grids share, i.e. min(rows)-1. For example, 5 source
        ' rows and 3 destination rows give 2, so indexes 0..2 are updated. If either grid is
        ' empty, it is -1 and the loop does not run.
        intNumberOfDestsRows = Me.gridSource.Rows.Count() - 1
        If (Me.gridDest.Rows.Count() - 1) < intNumberOfDestsRows Then
            intNumberOfDestsRows = (Me.gridDest.Rows.Count() - 1)
        End If
        With objImportSource
            For i = 0 To CInt(intNumberOfDestsRows)
                .import_destination_id = System.Guid.Parse(Me.gridDest.Rows(i).Cells(0).Text)
                .field_name = Me.gridDest.Rows(i).Cells(1).Text
                .Update_import_source(System.Guid.Parse(Me.gridSource.Rows(i).Cells(0).Text))
            Next
        End With

        Me.fp_bindSourceGrid()

    End Sub

    Private Sub btnDeleteNonMatched_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteNonMatched.Click
        Dim objImportSource As New import_source
        Dim i As Integer

        ' Deletes the source rows positioned past the last destination row. For example, with 3
        ' destination and 5 source rows, i runs 4..5 and removes zero-based rows 3 and 4. The loop
        ' does nothing when there are no more source rows than destination rows.
        For i = (Me.gridDest.Rows.Count() + 1) To Me.gridSource.Rows.Count
            objImportSource.Delete_import_source(System.Guid.Parse(Me.gridSource.Rows(i - 1).Cells(0).Text))
        Next

        Me.fp_bindSourceGrid()

    End Sub

#Region "Functions and Sub Procedures"
    ''' <summary>
    ''' With no template selected, the grid is emptied and its panel disabled so no source row
    ''' commands can fire. Otherwise the template's rows are loaded with the id in column 0, which
    ''' the row handlers rely on.
    ''' </summary>
    Protected Sub fp_bindSourceGrid()
        Dim strSQL As String

        If Me.ddTemplate.SelectedValue Is Nothing = True OrElse Me.ddTemplate.SelectedValue = "" Then
            Me.gridSource.DataSource = Nothing
            Me.gridSource.DataBind()
            Me.pnlSource.Enabled = False
        Else
            Me.pnlSource.Enabled = True
            strSQL = ""
            ' Single quotes are doubled so the value fits inside the quoted SQL literal.
            strSQL = "Select import_source_id, field_name" & _
           " FROM import_source" & _
           " WHERE import_template_id= '" & Replace(Me.ddTemplate.SelectedItem.Value, "'", "''") & "' ORDER BY field_name ASC;"
            Me.gridSource.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), strSQL)
            Me.gridSource.DataBind()
        End If
    End Sub
    Private Sub fp_bindDestinationGrid()
        Dim strSQL As String

        ' Column 0 (id) and column 1 (name) are read by position in btnDuplicateDestFields_Click.
        strSQL = "Select import_destination_id, field_name, field_type" & _
                    " FROM import_destination" & _
                    " WHERE import_type_id= '" & Replace(Me.ddType.SelectedItem.Value, "'", "''") & "'  ORDER BY field_name ASC;"
        Me.gridDest.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), strSQL)
        Me.gridDest.DataBind()
    End Sub

    ''' <summary>
    ''' Lists the current type's templates, using the id as the value and the title as the text.
    ''' When at least one exists, the text boxes show the first row, which matches the item DataBind
    ''' leaves selected. With none, the boxes keep their previous text.
    ''' </summary>
    Private Sub fp_fillTemplateDropdown()
        Dim objdt As System.Data.DataTable
        Dim str_sql As String

        str_sql = "Select import_template_id, title, description" & _
           " FROM import_template" & _
           " WHERE import_type_id = '" & Replace(Me.ddType.SelectedItem.Value, "'", "''") & "';"
        objdt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), str_sql)

        Me.ddTemplate.DataSource = objdt
        Me.ddTemplate.DataValueField = "import_template_id"
        Me.ddTemplate.DataTextField = "title"
        Me.ddTemplate.DataBind()

        If objdt Is Nothing = False AndAlso objdt.Rows.Count > 0 Then
            Me.txtTitle.Text = objdt.Rows(0).Item(1).ToString()
            Me.txtDescription.Text = objdt.Rows(0).Item(2).ToString()
        End If
    End Sub

    Private Sub fp_fillControls()
        Dim objdt As System.Data.DataTable
        Dim str_sql As String

        ' With nothing selected, the boxes are cleared. Otherwise they show the selected
        ' template's stored title and description.
        If Me.ddTemplate.SelectedValue Is Nothing = True OrElse ddTemplate.SelectedValue = "" Then
            Me.txtTitle.Text = ""
            Me.txtDescription.Text = ""
        Else
            str_sql = "SELECT title, description FROM import_template" & _
               " WHERE import_template_id = '" & Replace(Me.ddTemplate.SelectedItem.Value, "'", "''") & "';"
            objdt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), System.Data.SqlClient.SqlConnection), str_sql)
            If objdt Is Nothing = False AndAlso objdt.Rows.Count > 0 Then

                Me.txtTitle.Text = objdt.Rows(0).Item(0).ToString()
                Me.txtDescription.Text = objdt.Rows(0).Item(1).ToString()
            End If
        End If
    End Sub
#End Region

End Class
