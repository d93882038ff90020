' Creates a document from a template and builds the list of contacts to attach to it. fp_bindData
' fills the form from a pref_document_template row, proposes the next sequence number and derives
' the notebook folder from the parent template. The pending contact list is a DataTable kept in
' ViewState under "dt_Contact": the add and delete handlers read it back, the add-all handler
' rebuilds it, and each one rebinds grd_Contacts and stores it again. fp_UpdateContactDatatable
' later combines that table with the grid's checkboxes to insert document_contact rows for the
' document whose id is in ViewState("docId"). Project contacts come from Hidden_Project_Number, or
' from the Projectid query string when Session "contactid" is set, and all queries use the
' SqlConnection held in Session "cnGlobal".
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class NewContactDocument
    Inherits System.Web.UI.Page

#Region " Form - Functions & subroutines not related to individual buttons "

    ''' <summary>
    ''' Refills the form from one template row; uncpath is copied unchanged into txt_filter.
    ''' </summary>
    Private Sub fp_bindData(ByVal docTemplateId As String, ByVal uncpath As String)
        Try
            ' Clearing first means a lookup that finds no row leaves these fields blank instead of
            ' showing the previous template.
            clearCtrls()
            Dim sqlQuery As String
            Dim dt As New DataTable
            Dim sFile_unc_path As String
            ' A value longer than a 36-character GUID string is read as caret-separated, and its
            ' third segment is the template path, e.g. "a^b^x/y.dotx" looks up "x\y.dotx"; with
            ' fewer than two carets Split(...)(2) throws and only the catch's date fill runs.
            If docTemplateId.Length > 36 Then
                sqlQuery = "SELECT  file_description,file_title,parent_id,requires_project_data,requires_contact_data,sequence_number,pref_document_template_id,file_unc_path " & _
                " FROM pref_document_template WHERE file_unc_path='" & docTemplateId.Split("^")(2).Replace("/", "\").Replace("'", "''") & "';"

            Else
                sqlQuery = "SELECT  file_description,file_title,parent_id,requires_project_data,requires_contact_data,sequence_number,pref_document_template_id,file_unc_path " & _
                " FROM pref_document_template WHERE pref_document_template_id='" & docTemplateId.Replace("'", "''") & "';"
            End If

            Dim cnAO As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            dt = gf_GetDataTable2(cnAO, sqlQuery)

            ' No matching row flags the document as unsaved and leaves the cleared fields empty.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                txt_Description.Text = dt.Rows.Item(0).Item("file_description").ToString
                txt_title.Text = dt.Rows.Item(0).Item("file_title").ToString

                txt_filter.Text = uncpath


                ' Numbering applies only when the template's sequence_number is set and non-zero;
                ' a DBNull gives "" so AndAlso skips the numeric comparison.
                If dt.Rows.Item(0).Item("sequence_number").ToString <> "" AndAlso dt.Rows.Item(0).Item("sequence_number") <> 0 Then
                    txtSequenceNo.Visible = True
                    lblSequenceNo.Visible = True
                    txtSequenceNo.Text = dt.Rows.Item(0).Item("sequence_number").ToString

                    'get max seq for particular template
                    sFile_unc_path = "SELECT MAX(sequence_nr) FROM document WHERE pref_document_template_id='" & dt.Rows.Item(0).Item("pref_document_template_id").ToString & "';"
                    ' The scalar comes back empty when no document uses this template yet, which
                    ' the next step turns into "0".
                    sFile_unc_path = gf_ExecuteQueryScalar(sFile_unc_path, HttpContext.Current.Session("cnGlobal"))
                    If sFile_unc_path = "" Then
                        sFile_unc_path = "0"
                    End If
                    ' With an existing maximum of 7 the proposal is 8, even if the template's
                    ' start is 100; with no documents the template's own sequence_number is shown.
                    If CInt(sFile_unc_path) > 0 Then
                        txtSequenceNo.Text = CInt(sFile_unc_path) + 1
                    Else
                        txtSequenceNo.Text = dt.Rows.Item(0).Item("sequence_number").ToString
                    End If
                Else
                    txtSequenceNo.Visible = False
                    lblSequenceNo.Visible = False
                    txtSequenceNo.Text = ""
                End If

                hdnSelectedNodeParentId.Value = dt.Rows.Item(0).Item("parent_id").ToString
                ' Stored as "project^contact", e.g. "1^0" when only project data is required.
                hdnFlagRequireData.Value = dt.Rows.Item(0).Item("requires_project_data") & "^" & dt.Rows.Item(0).Item("requires_contact_data")

                ' VB compares a String with Nothing as an empty string, so an empty or DBNull
                ' parent_id skips the parent lookup.
                If dt.Rows.Item(0).Item("parent_id").ToString() <> Nothing Then
                    sFile_unc_path = "SELECT  file_path_pc  FROM pref_document_template WHERE pref_document_template_id='" & dt.Rows.Item(0).Item("parent_id").ToString & "';"
                    sFile_unc_path = gf_ExecuteQueryScalar(sFile_unc_path, HttpContext.Current.Session("cnGlobal"))
                    If sFile_unc_path <> "" Then
                        ' Removes every "\Templates\" occurrence, e.g. "Office\Templates\" becomes
                        ' "Office".
                        If (sFile_unc_path.Contains("\Templates\")) Then
                            sFile_unc_path = sFile_unc_path.Replace("\Templates\", "")
                        End If

                        txt_assigned_notebook.Text = sFile_unc_path
                    End If

                End If

                lblDocIsUnsaved.Visible = False
                hdnUnsaved.Value = "Saved"

                ' Only the date part of the session's client date is used; the server clock is the
                ' fallback.
                If Not Session("ClientDate") Is Nothing Then
                    txt_date.Text = Session("ClientDate").Date
                Else
                    txt_date.Text = Date.Now
                End If

            Else
                lblDocIsUnsaved.Visible = True
                hdnUnsaved.Value = "Unsaved"
            End If


        Catch ex As Exception
            ' Even on failure the date field is filled so the form stays usable.
            If Not Session("ClientDate") Is Nothing Then
                txt_date.Text = Session("ClientDate").Date
            Else
                txt_date.Text = Date.Now
            End If
        End Try
    End Sub

    Private Sub clearCtrls()
        txt_assigned_notebook.Text = ""
        txt_Description.Text = ""
        txt_title.Text = ""
        txt_filter.Text = ""
    End Sub


    ''' <summary>
    ''' Loads the active contacts of the current project into ddlprojectContact, with a blank first
    ''' entry.
    ''' </summary>
    Private Sub fp_Fill_Project_Contact_Dropdownlist()
        Try
            Dim sproject_id As String
            ' Hidden_Project_Number holds the project id before the first "|", and the Projectid
            ' query string holds it before the first "^"; with neither available the list is left
            ' as it is.
            sproject_id = Hidden_Project_Number.Value.Split("|")(0)
            If sproject_id = "" Then
                If Session("contactid") IsNot Nothing AndAlso Request.QueryString("Projectid") IsNot Nothing Then
                    sproject_id = Request.QueryString("Projectid").Split("^")(0)
                Else
                    Exit Sub
                End If
            End If
            Dim sSql As String = ""
            sSql = "SELECT contact.contact_id,case when contact_role is null then contact.contact_name else contact.contact_name + ' - ' + contact_role end as contact_name " &
                              "FROM project_contact, contact " &
                              "WHERE project_contact.project_id = '" & sproject_id.Replace("'", "''") & "' " &
                                  "AND project_contact.is_active = 1 " &
                                  "AND contact.contact_id = project_contact.contact_id " &
                              "ORDER BY contact.contact_name "
            ' The query text is kept in ViewState so it survives postbacks.
            ViewState("_SQLContacts") = sSql
            Dim dtCheck As New DataTable
            Dim row As DataRow = dtCheck.NewRow
            Dim cnAO As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            dtCheck = gf_GetDataTable2(cnAO, sSql)

            ' Columns follow the SELECT order, so index 0 is contact_id and index 1 is
            ' contact_name; the Guid.Empty row at position 0 is the blank placeholder that
            ' btnAddAllContact_Click skips.
            row = dtCheck.NewRow
            row(1) = ""
            row(0) = Guid.Empty
            dtCheck.Rows.InsertAt(row, 0)
            ddlprojectContact.Items.Add("")
            ddlprojectContact.DataSource = dtCheck
            ddlprojectContact.DataTextField = "Contact_Name"
            ddlprojectContact.DataValueField = "contact_id"
            ddlprojectContact.DataBind()

            dtCheck.Dispose()


        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "contactListError", "<script>alert('The project contacts could not be loaded.');</script>")
        End Try
    End Sub

#End Region

#Region " Form Control Actions "

    Protected Sub btnAddContact_Click(ByVal sender As Object,
                         ByVal e As System.EventArgs) Handles btnAddContact.Click
        AddTemporaryContact()
    End Sub

    ''' <summary>
    ''' Adds the contact in hdn_contact to the pending list only; nothing is written to the database
    ''' here.
    ''' </summary>
    Private Sub AddTemporaryContact()
        Try

            ' Restores the list built on earlier postbacks before adding to it.
            If ViewState("dt_Contact") IsNot Nothing Then
                dtContact = CType(ViewState("dt_Contact"), DataTable)
            End If
            Dim projectNumber As String = Hidden_Project_Number.Value.Split("|")(0)
            Dim foundCheck As Boolean
            Dim drowCheck() As DataRow
            Dim drowNew As DataRow
            Dim DtCheck As New DataTable
            Dim defaultexists As Boolean
            Dim i As Integer
            Dim sSQL As String

            ' The schema is created once, on the first add, and matches the seven columns
            ' btnAddAllContact_Click builds.
            If dtContact.Columns.Count = 0 Then
                dtContact.Columns.Add("document_contact_id", GetType(Guid))
                dtContact.Columns.Add("contact_id", GetType(Guid))
                dtContact.Columns.Add("ol_client_id", GetType(Double))
                dtContact.Columns.Add("document_id", GetType(Guid))
                dtContact.Columns.Add("is_default_contact", GetType(Integer))
                dtContact.Columns.Add("contact_name", GetType(String))
                dtContact.Columns.Add("company_name", GetType(String))
            End If

            DtCheck = New DataTable
            ' When the page is opened for a contact, the lookup ignores the project; otherwise the
            ' contact must belong to the current project or no row comes back.
            If Session("contactid") IsNot Nothing Then
                sSQL = "SELECT contact_name,company_name FROM contact WHERE contact_id='" & hdn_contact.Value.Replace("'", "''") & "';"
            Else
                sSQL = "SELECT c.contact_name,c.company_name,isnull(pc.is_default,0)as is_default " &
                           "FROM contact c " &
                              "left outer join project_contact pc on c.contact_id=pc.contact_id " &
                          "WHERE c.contact_id='" & hdn_contact.Value.Replace("'", "''") & "' " &
                            "AND pc.project_id='" & projectNumber.Replace("'", "''") & "';"
            End If
            Dim cnAO As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
            DtCheck = gf_GetDataTable2(cnAO, sSQL)

            drowNew = dtContact.NewRow
            drowNew("document_contact_id") = Guid.NewGuid
            ' A value that is not a GUID makes Guid.Parse throw, so the catch shows the error
            ' message and nothing is added.
            drowNew("contact_id") = Guid.Parse(hdn_contact.Value)
            If Session("contactid") IsNot Nothing Then
                drowNew("is_default_contact") = 1
            Else
                ' The first contact in an empty list becomes the default; in contact mode every
                ' added contact is flagged default.
                If dtContact.Rows.Count = 0 Then
                    drowNew("is_default_contact") = 1
                Else
                    For i = 0 To dtContact.Rows.Count - 1
                        If dtContact.Rows.Item(i)("is_default_contact") = 1 Then
                            defaultexists = True
                        End If
                    Next

                    ' When no row is default yet, the first existing row is promoted and the new
                    ' row's flag is left unset; otherwise the new row is not the default.
                    If defaultexists = False Then
                        dtContact.Rows.Item(0)("is_default_contact") = 1
                    Else
                        drowNew("is_default_contact") = 0
                    End If
                End If

            End If

            ' If the lookup returns no row, Rows(0) throws and the catch drops the add and shows a
            ' message.
            drowNew("contact_name") = DtCheck.Rows(0)("contact_name")
            drowNew("company_name") = DtCheck.Rows(0)("company_name")
            ' Client id 1 matches the ol_client_id filter used when the list is saved.
            drowNew("ol_client_id") = 1

            If dtContact.Rows.Count > 0 Then
                ' A contact already in the list is ignored silently; the grid and ViewState are
                ' then not rebound or stored.
                drowCheck = dtContact.Select("contact_id='" & hdn_contact.Value & "'")
                If drowCheck.Length > 0 Then
                    foundCheck = True
                End If
            End If
            If foundCheck = False Then
                dtContact.Rows.Add(drowNew)
                If dtContact.Rows.Count > 0 Then
                    grd_Contacts.DataSource = dtContact
                    grd_Contacts.DataBind()
                    hdnIsAssignedContact.Value = "Yes"
                End If
                ViewState("dt_Contact") = dtContact
            End If


        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "addContactError", "<script>alert('The contact could not be added.');</script>")
        End Try
    End Sub
    ''' <summary>
    ''' Rethrows so the caller sees any failure in saving the contacts.
    ''' </summary>
    Private Sub AssignDocumentContact()
        Try
            fp_UpdateContactDatatable()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the pending list with every contact in the project dropdown.
    ''' </summary>
    Protected Sub btnAddAllContact_Click(ByVal sender As Object,
                        ByVal e As System.EventArgs) Handles btnAddAllContact.Click
        Try
            Dim sSQL As String
            Dim spID As String = Hidden_Project_Number.Value.Split("|")(0)

            ' Same project id resolution as fp_Fill_Project_Contact_Dropdownlist, exiting when no
            ' id is found.
            If spID = "" Then
                If Session("contactid") IsNot Nothing AndAlso Request.QueryString("Projectid") IsNot Nothing Then
                    spID = Request.QueryString("Projectid").Split("^")(0)
                Else
                    Exit Sub
                End If
            End If
            Dim DtCheck = New DataTable
            ' Columns are added without first restoring the table from ViewState, so the table
            ' built here overwrites whatever list was stored.
            dtContact.Columns.Add("document_contact_id", GetType(Guid))
            dtContact.Columns.Add("contact_id", GetType(Guid))
            dtContact.Columns.Add("ol_client_id", GetType(Double))
            dtContact.Columns.Add("document_id", GetType(Guid))
            dtContact.Columns.Add("is_default_contact", GetType(Integer))
            dtContact.Columns.Add("contact_name", GetType(String))
            dtContact.Columns.Add("company_name", GetType(String))
            Dim drowNew As DataRow
            Dim defaultexists As Boolean
            For l As Integer = 0 To ddlprojectContact.Items.Count - 1
                ' Skips the blank placeholder entry.
                If ddlprojectContact.Items(l).Text = "" Then
                    Continue For
                End If
                sSQL = "SELECT c.contact_name,c.company_name,isnull(pc.is_default,0)as is_default " &
                        "FROM contact c " &
                        "left outer join project_contact pc " &
                            "on c.contact_id=pc.contact_id " &
                        "WHERE c.contact_id='" & ddlprojectContact.Items(l).Value.Replace("'", "''") & "' " &
                        "AND pc.project_id='" & spID.Replace("'", "''") & "';"
                Dim cnAO As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                ' The lookup is limited to the project; a contact with no row makes Rows(0) throw,
                ' aborting the whole loop so nothing is stored.
                DtCheck = gf_GetDataTable2(cnAO, sSQL)


                drowNew = dtContact.NewRow
                drowNew("document_contact_id") = Guid.NewGuid
                drowNew("contact_id") = Guid.Parse(ddlprojectContact.Items(l).Value)
                ' The project's own default flag is copied, with a missing flag read as 0.
                drowNew("is_default_contact") = DtCheck.Rows(0)("is_default")
                drowNew("contact_name") = DtCheck.Rows(0)("contact_name").ToString
                drowNew("company_name") = DtCheck.Rows(0)("company_name")
                drowNew("ol_client_id") = 1
                If drowNew("is_default_contact") = 1 Then
                    defaultexists = True
                End If
                dtContact.Rows.Add(drowNew)

            Next

            If dtContact.Rows.Count > 0 Then
                ' When no project contact was marked default, the first row becomes the default so
                ' the list always has one.
                If defaultexists = False Then
                    dtContact.Rows(0)("is_default_contact") = 1
                    dtContact.AcceptChanges()
                End If
                grd_Contacts.DataSource = dtContact
                grd_Contacts.DataBind()
                hdnIsAssignedContact.Value = "Yes"
            End If
            ViewState("dt_Contact") = dtContact
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Page.GetType(), "addAllContactsError", "<script>alert('The project contacts could not be added.');</script>")
        End Try
    End Sub


    ''' <summary>
    ''' Shows the contacts already saved for ViewState("docId"); any error is swallowed and leaves
    ''' the grid as it was.
    ''' </summary>
    Private Sub fp_fillAssignedContacts()
        Try
            Dim sSql As String = ""
            If Not ViewState("docId") Is Nothing Then
                sSql = "SELECT dc.document_contact_id,dc.is_default_contact,c.contact_name,c.company_name " & _
                                    "FROM document_contact dc " & _
                                        "INNER JOIN contact c " & _
                                            "on dc.contact_id=c.contact_id " & _
                                        "Where dc.document_id='" & ViewState("docId").ToString & "';"

                Dim dt As New DataTable
                Dim cnAO As SqlClient.SqlConnection = HttpContext.Current.Session("cnGlobal")
                dt = gf_GetDataTable2(cnAO, sSql)
                grd_Contacts.DataSource = dt
                grd_Contacts.DataBind()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the grid row whose first cell holds a document_contact_id from the pending list.
    ''' </summary>
    Private Sub grd_Contacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grd_Contacts.DeleteCommand
        Try
            Dim drow As DataRow
            Dim defaultexists As Boolean
            dtContact = CType(ViewState("dt_Contact"), DataTable)

            ' DefaultIfEmpty yields a single Nothing when nothing matches, so deletedlist(0)
            ' exists; only the first match is deleted.
            Dim deletedlist As List(Of DataRow) = dtContact.AsEnumerable().Where(Function(dr) dr("document_contact_id").ToString = e.Item.Cells(0).Text).DefaultIfEmpty().ToList()
            Dim i As Integer = 0
            If Not deletedlist Is Nothing Then
                If Not deletedlist(0) Is Nothing Then
                    deletedlist(0).Delete()
                End If
            End If
            ' AcceptChanges physically removes the deleted row, so Rows.Count below counts only
            ' remaining contacts.
            dtContact.AcceptChanges()
            grd_Contacts.DataSource = dtContact
            grd_Contacts.DataBind()
            ' ViewState keeps a reference to this same table, so the default promotion below is
            ' stored with it as well.
            ViewState("dt_Contact") = dtContact
            If dtContact.Rows.Count > 0 Then
                hdnIsAssignedContact.Value = "Yes"
            Else
                hdnIsAssignedContact.Value = "No"
            End If

            drow = dtContact.NewRow

            If Session("contactid") IsNot Nothing Then
                drow("is_default_contact") = 1
            Else
                ' If the deleted row was the default, the first remaining row is promoted and the
                ' grid is rebound to show it.
                If dtContact.Rows.Count > 0 Then
                    For i = 0 To dtContact.Rows.Count - 1
                        If dtContact.Rows.Item(i)("is_default_contact") = 1 Then
                            defaultexists = True
                        End If
                    Next

                    If defaultexists = False Then
                        dtContact.Rows.Item(0)("is_default_contact") = 1
                        dtContact.AcceptChanges()
                    End If
                    grd_Contacts.DataSource = dtContact
                    grd_Contacts.DataBind()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub btn_cancel_Click(ByVal sender As Object,
                     ByVal e As System.EventArgs) Handles btn_cancel.Click


        ' Deletes the temporary folder and all its contents before the client-side script closes
        ' the window.
        If ViewState("TempDoc") IsNot Nothing Then
            If System.IO.Directory.Exists(ViewState("TempDoc")) Then
                System.IO.Directory.Delete(ViewState("TempDoc"), True)
            End If
        End If
        ClientScript.RegisterStartupScript(Page.GetType(), "closeme", "<script> window.close();</script>")
    End Sub

    Protected Sub btn_view_Click(ByVal sender As Object,
                    ByVal e As System.EventArgs) Handles btn_view.Click

    End Sub

    Protected Sub txt_Project_Name_TextChanged(ByVal sender As Object,
                     ByVal e As System.EventArgs) Handles txt_Project_Name.TextChanged

        ' Both project name and number changes lead to the same call with the "Project" argument.
        fp_project_docs("Project")

    End Sub

    Protected Sub txt_Project_Number_TextChanged(ByVal sender As Object,
                     ByVal e As System.EventArgs) Handles txt_Project_Number.TextChanged

        fp_project_docs("Project")

    End Sub

    Protected Sub btnLanchDoc_Click(ByVal sender As Object,
                    ByVal e As System.EventArgs) Handles btnLanchDoc.Click
        downLoadFile()
    End Sub

    ''' <summary>
    ''' Returns the stored link path with forward slashes, e.g. "a\b\c.docx" becomes "a/b/c.docx";
    ''' when none is stored, the Replace call throws and the function returns Nothing.
    ''' </summary>
    Public Function ff_DocPath() As String
        Try
            Dim docLinkPath As String = ViewState("DocLinkPath")
            Return docLinkPath.Replace("\", "/")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes the pending contacts to document_contact for ViewState("docId"), taking each default
    ''' flag from the grid checkbox.
    ''' </summary>
    Private Sub fp_UpdateContactDatatable()
        Try
            Dim docContact As New document_contact
            Dim sqlStr As String = ""

            If Not ViewState("dt_Contact") Is Nothing Then
                dtContact = CType(ViewState("dt_Contact"), DataTable)
            End If

            ' ViewState("docId") must hold the saved document id, or building the queries below
            ' throws and the error is rethrown.
            If dtContact.Rows.Count > 0 Then
                For i As Integer = 0 To grd_Contacts.Items.Count - 1
                    ' The match is by document_contact_id, but the flag is written to Rows(i) by
                    ' grid position, so grid items must be in the table's order, as they are when
                    ' the grid was last bound from this table.
                    Dim foundRows() As DataRow = dtContact.Select("document_contact_id = " & "'" & grd_Contacts.Items(i).Cells(0).Text & "'")
                    If foundRows.Length > 0 Then
                        'checking the checkbox and padding that value into the datatable which would be further inserted into the DB
                        Dim check As CheckBox = CType(grd_Contacts.Items(i).FindControl("chkdefault"), System.Web.UI.WebControls.CheckBox)
                        ' The string "1" or "0" is converted into the Integer column.
                        If check.Checked Then
                            dtContact.Rows(i)("is_default_contact") = "1"
                        Else
                            dtContact.Rows(i)("is_default_contact") = "0"
                        End If
                        dtContact.AcceptChanges()

                        'condition will be checked if the contact is assigned already to the document.
                        sqlStr = "SELECT COUNT(dc.document_id) " &
                    "FROM document_contact dc " &
                    "WHERE dc.ol_client_id = 1 " &
                        "AND dc.document_id = '" & ViewState("docId").ToString & "' " &
                        "AND dc.contact_id = '" & dtContact.Rows(i)("contact_id").ToString & "'"
                        Dim cnt As String = gf_ExecuteQueryScalar(sqlStr, HttpContext.Current.Session("cnGlobal"))
                        ' Only contacts not yet linked to the document are inserted; existing
                        ' links, including their default flag, are left unchanged.
                        If CInt(cnt) = 0 Then

                            ' The same object is reused for every insert, with a new id generated
                            ' for each row.
                            docContact.document_contact_id = Guid.NewGuid
                            docContact.contact_id = dtContact.Rows(i)("contact_id")

                            docContact.ol_client_id = 1
                            docContact.document_id = Guid.Parse(ViewState("docId").ToString)

                            docContact.is_default_contact = dtContact.Rows(i)("is_default_contact")
                            docContact.Insert_document_contact()
                            ' Keeps the id of the last inserted default contact for later use on
                            ' the page.
                            If docContact.is_default_contact = 1 Then
                                ViewState("defaultcontactId") = docContact.contact_id
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub grd_Contacts_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grd_Contacts.ItemDataBound
        ' Only data rows carry the checkbox; header and footer items are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            If Not e.Item.FindControl("chkdefault") Is Nothing Then
                Dim chkBox As CheckBox = CType(e.Item.FindControl("chkdefault"), System.Web.UI.WebControls.CheckBox)
                ' The handler returns the script function's result, so a false result cancels the
                ' click; the ClientID tells the script which checkbox was clicked.
                chkBox.Attributes.Add("onclick", "return SelectOnlyOneCheckboxInGrid('" & CType(e.Item.FindControl("chkdefault"), CheckBox).ClientID & "');")
            End If
        End If
    End Sub

#End Region


    Private Sub chk_Filter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Filter.CheckedChanged
        ff_HandleFilters()
    End Sub

    ''' <summary>
    ''' Builds a SQL condition from the filter fields and passes it to the template tree fills; an
    ''' unchecked filter rebuilds the unfiltered trees instead.
    ''' </summary>
    Private Sub ff_HandleFilters()
        Try
            If chk_Filter.Checked = False Then
                tv.Nodes.Clear()
                tv_quickdocs.Nodes.Clear()
                fp_PopulateRootLevel()
                fp_showquick_docs()
                Exit Sub
            End If
            Dim sfilter As String = ""
            If txt_filter_title.Text.Trim <> String.Empty Then
                ' Title matching is a prefix match; quotes are doubled for the SQL literal, but %
                ' and _ typed by the user still act as LIKE wildcards.
                sfilter = "file_title" & " LIKE '" & txt_filter_title.Text.Trim.Replace("'", "''") & "%'"
                If txtContains.Text.Trim <> String.Empty Then
                    ' Any operator other than "OR" (in any letter case) joins the title and
                    ' description conditions with AND; the joiner is added only when both are
                    ' present.
                    If String.Equals(ddlOperator.Text.Trim, "OR", StringComparison.OrdinalIgnoreCase) Then
                        sfilter = sfilter & " OR"
                    Else
                        sfilter = sfilter & " AND"
                    End If
                End If
            End If

            If txtContains.Text.Trim <> String.Empty Then
                ' The description is also matched as a prefix, not anywhere in the text.
                sfilter = sfilter & " " & "file_description LIKE '" & txtContains.Text.Trim.Replace("'", "''") & "%'"
            End If
            If sfilter <> "" Then
                If ddlTypeFilter.Text <> String.Empty Then
                    ' Parentheses keep an OR between title and description from escaping the type
                    ' condition, e.g. title "Plan", description "site", OR and type "DWG" give
                    ' "(file_title LIKE 'Plan%' OR file_description LIKE 'site%') AND
                    ' clc_file_type_id LIKE 'DWG%'".
                    sfilter = "(" & sfilter & ") AND "
                End If
            End If
            If ddlTypeFilter.Text <> String.Empty Then
                sfilter = sfilter & " " & "clc_file_type_id LIKE '" & ddlTypeFilter.SelectedItem.Value.Replace("'", "''") & "%'"

            End If

            ' In VB an empty string equals Nothing, so no filter clears the first tree's children
            ' and the quick docs; tv must then have a root node, or the exception is swallowed.
            If sfilter = Nothing Then
                tv.Nodes(0).ChildNodes.Clear()
                tv_quickdocs.Nodes.Clear()
                Exit Sub
            End If
            ' Both trees receive the same condition fragment.
            fp_QuicdocsFilter(sfilter)
            fpalldpcsFilter(sfilter)


        Catch ex As Exception

        End Try
    End Sub

End Class
