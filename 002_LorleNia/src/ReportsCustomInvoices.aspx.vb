' Lists custom invoice report templates by merging database rows (is_invoice = 2, for the
' session's client) with the .rpc files found in a report folder, and lets the user register,
' unregister, delete, upload and retitle them. fp_FillDataset builds the merged DataTable and
' keeps it in Session("dtCustomInvoices"). fp_Refresh binds the grid to that table and restores
' the selection, which fills the title and description editors. The delete and save handlers
' change the database and then patch the session table in place before calling fp_Refresh, while
' an upload rebuilds the table.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Partial Public Class ReportsCustomInvoices
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session's stored ID no longer matches the current session, the timeout message
        ' is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            ' Runs only on the first load and puts the product mode in place of the literal "AO
            ' servers" in the label.
            lblCustomReports2.Text = lblCustomReports2.Text.Replace("AO servers", gs_ProductMode & " servers")

            ' The order matters: fp_Refresh binds from the session table that fp_FillDataset has
            ' just stored.
            fp_FillDataset()
            fp_Refresh()
        End If

        If Not Page.IsPostBack Then
            AOCulture.gf_SaveUserPageView(Me, SecModules.Preferances, "Invoices:ReportsCustomInvoices", "")
        End If

    End Sub
    Sub fp_Refresh()
        gridInvoices.DataSource = Session("dtCustomInvoices")
        gridInvoices.DataBind()

        If gridInvoices.Items.Count > 0 Then
            ' On first load ViewState holds Nothing, which compares and converts as 0, so row 0 is
            ' selected. After the last of three rows is deleted with index 2 stored, the count is
            ' 2, 2 > 2 fails, and the selection falls back to row 0.
            If gridInvoices.Items.Count > ViewState("SelectedIndex") Then
                gridInvoices.SelectedIndex = CInt(ViewState("SelectedIndex"))
            Else
                gridInvoices.SelectedIndex = 0
            End If
            ' Calls the handler directly so the editors match the restored selection. The handler
            ' ignores sender and e.
            gridInvoices_SelectedIndexChanged(Nothing, Nothing)
        Else
            ' With no rows there is nothing to edit, so the editors are hidden and cleared.
            pnlControls.Visible = False
            txtTitle.Enabled = False
            txtDescription.Enabled = False
            txtTitle.Text = ""
            txtDescription.Text = ""
        End If
    End Sub

    Sub fp_FillDataset()
        ' Every database row starts as IsAdded 1 and IsInFolder 0, and the folder scan below
        ' raises IsInFolder for files it finds. The client id passes through CInt before it is
        ' concatenated.
        Dim strSQL As String = "SELECT [pref_document_template_id],[is_invoice],[file_description],[file_name],[file_title],[ol_client_id],[created_by_id],[modified_by_id], 1 AS IsAdded, 0 AS IsInFolder " & _
            "FROM [pref_document_template] WHERE ([is_invoice] = 2) AND ISNULL([is_system_folder],0) <> 1 AND [ol_client_id] = " & CInt(Session("gs_ol_client")) & " ORDER BY file_name; "
        Dim dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), strSQL)
        Dim dtrs() As DataRow
        Dim dr As DataRow
        Dim strFiles As String()
        ' HOST mode uses a "Custom Reports" folder under UPLOADPATH plus DBID, and other modes use
        ' ../Reports/Custom. The folder is created first so that GetFiles has a folder to read.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            If Not Directory.Exists(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports") Then
                Directory.CreateDirectory(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports")
            End If

            strFiles = Directory.GetFiles(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports", "*.rpc")
        Else
            If Not Directory.Exists(HttpContext.Current.Server.MapPath("../Reports/Custom")) Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath("../Reports/Custom"))
            End If

            strFiles = Directory.GetFiles(Server.MapPath("../Reports/Custom"), "*.rpc")
        End If


        If strFiles.Length > 0 Then
            For I As Integer = 0 To strFiles.Length - 1
                ' Keeps the file name without its folder and without ".rpc": ".../Custom/Inv.rpc" gives "Inv".
                strFiles(I) = Path.GetFileNameWithoutExtension(strFiles(I))
                ' Quotes are doubled for the DataTable expression syntax, so a file named O'Brien
                ' is matched as 'O''Brien'.
                dtrs = dt.Select("file_name = '" & strFiles(I).Replace("'", "''") & "'")
                If Not dtrs Is Nothing AndAlso dtrs.Length > 0 Then
                    ' A file with a database row marks only the first matching row as present in
                    ' the folder.
                    dtrs(0)("IsAdded") = 1
                    dtrs(0)("IsInFolder") = 1
                Else
                    ' A file with no database row becomes a row with no template id and IsAdded 0,
                    ' titled with its file name.
                    dr = dt.NewRow
                    dr("file_name") = strFiles(I)
                    dr("file_title") = strFiles(I)
                    dr("IsAdded") = 0
                    dr("IsInFolder") = 1
                    dt.Rows.Add(dr)
                End If
            Next
            ' Marks every added and edited row as unchanged, so later AcceptChanges calls start
            ' from a clean table.
            dt.AcceptChanges()
        End If
        Session("dtCustomInvoices") = dt
    End Sub

    ''' <summary>
    ''' Returns False for DBNull and for any value that fails conversion to Boolean, and otherwise
    ''' returns the value converted. For example, 1 gives True, and "abc" throws inside the Try and
    ''' gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = objParam
            End If
        Catch ex As Exception
            ff_IsNull = False
        End Try
    End Function

    Private Sub gridInvoices_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridInvoices.DeleteCommand
        ' An empty bound cell renders as "&nbsp;", so both values mean the row has no database
        ' entry and only the file is handled.
        If e.Item.Cells(0).Text <> "" And e.Item.Cells(0).Text <> "&nbsp;" Then
            Dim cust As New pref_document_template
            cust.Delete_pref_document_template(Guid.Parse(e.Item.Cells(0).Text))
        End If

        ' The row is matched by the file name shown in txtname, and only the first match is removed.
        Dim dtrs() As DataRow = Session("dtCustomInvoices").Select("file_name = '" & DirectCast(e.Item.FindControl("txtname"), TextBox).Text.Replace("'", "''") & "'")
        If Not dtrs Is Nothing AndAlso dtrs.Length > 0 Then
            dtrs(0).Delete()
        End If
        Session("dtCustomInvoices").AcceptChanges()

        Dim FileName As String = ""
        Dim FolderName As String = ""

        If Session("Mode") = "HOST" Then
            FolderName = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports\"
        Else
            FolderName = Server.MapPath("../Reports/Custom/")
        End If
        ' The name comes from an editable textbox, so fp_IsInFolder must confirm that the resolved
        ' path stays inside the folder before the file is deleted.
        FileName = FolderName & DirectCast(e.Item.FindControl("txtname"), TextBox).Text & ".rpc"
        If fp_IsInFolder(FolderName, FileName) Then
            gp_DeleteFile(FileName)
        End If

        fp_Refresh()
    End Sub

    Private Function fp_IsInFolder(ByVal strFolder As String, ByVal strFile As String) As Boolean
        Try
            ' One separator is trimmed and added back so the prefix test stops at a folder
            ' boundary. A base of C:\R\Custom\ does not match C:\R\CustomOld\a.rpc. Any exception,
            ' such as one from invalid path characters, returns False, and then no file is
            ' deleted.
            Dim strBase As String = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Return Path.GetFullPath(strFile).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub gridInvoices_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridInvoices.ItemDataBound
        ' Only data rows are decorated. Header and footer rows have no such controls.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' Clicking the checkbox runs a client script that marks the row as changed.
            ' lnkSave_Click reads this mark from hdnRowChanged.
            DirectCast(e.Item.Cells(6).FindControl("chkIsAdded"), CheckBox).Attributes.Add("onclick", "fpSetRowChangedState(this)")
            ' Cell 9 holds the IsInFolder flag as text, so "0" means a database row whose .rpc
            ' file was not found.
            If e.Item.Cells(9).Text = "0" Then 'File missing from Reports/Custom folder
                DirectCast(e.Item.FindControl("txtname"), TextBox).BackColor = System.Drawing.Color.LightPink
                DirectCast(e.Item.FindControl("txtname"), TextBox).ToolTip = "File missing from Reports/Custom folder"
            End If
        End If
    End Sub

    Private Sub gridInvoices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridInvoices.SelectedIndexChanged
        ' Stored so that fp_Refresh can reselect the same row after the grid is rebound.
        ViewState("SelectedIndex") = gridInvoices.SelectedIndex
        Try
            ' A row without an id has no database entry, so title and description can be edited
            ' only for registered templates. The Catch also absorbs the case where nothing is
            ' selected and SelectedItem is Nothing.
            If gridInvoices.SelectedItem.Cells(0).Text = "" Or gridInvoices.SelectedItem.Cells(0).Text = "&nbsp;" Then
                pnlControls.Visible = False
                txtTitle.Enabled = False
                txtDescription.Enabled = False
                txtTitle.Text = ""
                txtDescription.Text = ""
            Else
                pnlControls.Visible = True
                txtTitle.Enabled = True
                txtDescription.Enabled = True

                ' An empty bound cell renders as "&nbsp;", which must not reach the textbox as
                ' text.
                If gridInvoices.SelectedItem.Cells(1).Text = "&nbsp;" Then
                    txtTitle.Text = ""
                Else
                    txtTitle.Text = gridInvoices.SelectedItem.Cells(1).Text
                End If

                If gridInvoices.SelectedItem.Cells(2).Text = "&nbsp;" Then
                    txtDescription.Text = ""
                Else
                    txtDescription.Text = gridInvoices.SelectedItem.Cells(2).Text
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Nothing is saved when the grid is empty or no row is selected.
        If gridInvoices.Items.Count = 0 OrElse gridInvoices.SelectedIndex = -1 Then
        Else
            For I As Integer = 0 To gridInvoices.Items.Count - 1
                ' String.Concat with "" turns a Nothing value into "", so only rows whose hidden
                ' field reads exactly "RowChanged" are processed, and each one's mark is cleared.
                If Not String.Concat(DirectCast(gridInvoices.Items(I).FindControl("hdnRowChanged"), HiddenField).Value, "") = "RowChanged" Then
                Else
                    DirectCast(gridInvoices.Items(I).FindControl("hdnRowChanged"), HiddenField).Value = ""
                    ' A row that is checked but has no id gets a new database entry with a fresh
                    ' Guid and is_invoice 2, which matches the filter in fp_FillDataset. The
                    ' session row then takes the new id, so the grid shows it as registered.
                    If DirectCast(gridInvoices.Items(I).FindControl("chkIsAdded"), CheckBox).Checked AndAlso (gridInvoices.Items(I).Cells(0).Text = "" Or gridInvoices.Items(I).Cells(0).Text = "&nbsp;") Then
                        Dim cust As New pref_document_template
                        cust.pref_document_template_id = Guid.NewGuid
                        cust.file_name = DirectCast(gridInvoices.Items(I).FindControl("txtname"), TextBox).Text
                        cust.file_title = DirectCast(gridInvoices.Items(I).FindControl("txtname"), TextBox).Text
                        cust.is_invoice = 2
                        cust.sort_order = 0
                        cust.ol_client_id = Session("gs_ol_client")
                        cust.created_by_id = Guid.Parse(Session("gs_userid").ToString)
                        cust.Insert_pref_document_template()

                        Dim dtrs() As DataRow = Session("dtCustomInvoices").Select("file_name = '" & cust.file_name.Replace("'", "''") & "'")
                        If Not dtrs Is Nothing AndAlso dtrs.Length > 0 Then
                            dtrs(0)("file_title") = cust.file_title
                            dtrs(0)("pref_document_template_id") = cust.pref_document_template_id
                            dtrs(0)("IsAdded") = 1
                        End If
                        Session("dtCustomInvoices").AcceptChanges()
                    ElseIf Not DirectCast(gridInvoices.Items(I).FindControl("chkIsAdded"), CheckBox).Checked AndAlso (gridInvoices.Items(I).Cells(0).Text <> "" And gridInvoices.Items(I).Cells(0).Text <> "&nbsp;") Then
                        Dim cust As New pref_document_template
                        cust.Delete_pref_document_template(Guid.Parse(gridInvoices.Items(I).Cells(0).Text))

                        Dim dtrs() As DataRow = Session("dtCustomInvoices").Select("pref_document_template_id = '" & gridInvoices.Items(I).Cells(0).Text & "'")
                        If Not dtrs Is Nothing AndAlso dtrs.Length > 0 Then
                            dtrs(0)("IsAdded") = 0
                            dtrs(0)("pref_document_template_id") = DBNull.Value
                            If gridInvoices.Items(I).Cells(9).Text = "0" Then 'File missing from Reports/Custom folder
                                dtrs(0).Delete()
                            End If
                        End If
                        Session("dtCustomInvoices").AcceptChanges()
                    End If
                End If
            Next
            Try
                ' After the loop, the selected row's title and description are written only when
                ' its id cell is filled. The session row is updated too, so the rebind shows the
                ' new text.
                If gridInvoices.SelectedItem.Cells(0).Text <> "" And gridInvoices.SelectedItem.Cells(0).Text <> "&nbsp;" Then
                    Dim cust As New pref_document_template
                    cust.file_title = txtTitle.Text
                    cust.file_description = txtDescription.Text
                    cust.Update_pref_document_template(Guid.Parse(gridInvoices.SelectedItem.Cells(0).Text))

                    Dim dtrs() As DataRow = Session("dtCustomInvoices").Select("pref_document_template_id = '" & gridInvoices.SelectedItem.Cells(0).Text & "'")
                    If Not dtrs Is Nothing AndAlso dtrs.Length > 0 Then
                        dtrs(0)("file_title") = txtTitle.Text
                        dtrs(0)("file_description") = txtDescription.Text
                    End If
                    Session("dtCustomInvoices").AcceptChanges()
                End If
                fp_Refresh()
            Catch ex As Exception
                ' The grid is rebound whether or not the update failed, and the user is then told
                ' that the text was not saved.
                fp_Refresh()
                Alert.Show("The title and description could not be saved.")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The upload target follows the same HOST and non-HOST split as the folder scan. The message
    ''' is shown when gp_AddFile leaves text in ls_Msg.
    ''' </summary>
    Private Sub cmdAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFile.Click
        Dim ls_Msg As String
        Dim UploadPath As String = ""
        If Session("Mode") = "HOST" Then
            UploadPath = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports"
            If gp_AddFile(fuFile, ".rpc", UploadPath, ls_Msg) Then
                ' A successful upload rebuilds the whole table from the database and the folder,
                ' so the new file appears as an unregistered row.
                fp_FillDataset()
                fp_Refresh()
            End If
        Else
            If gp_AddFile(fuFile, ".rpc", "~\Reports\Custom", ls_Msg) Then
                fp_FillDataset()
                fp_Refresh()
            End If
        End If
        If ls_Msg <> "" Then Alert.Show(ls_Msg)
    End Sub

End Class
