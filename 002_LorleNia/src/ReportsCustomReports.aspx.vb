Option Explicit On

Imports System
Imports System.Data
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Management
Imports System.Math
Imports System.IO
Imports BQTimeLock2015Netx64.TimeLockRegLic

Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Lists a client's custom reports by merging rows of the report table with the .rpt files found in
''' a report folder, and lets the user register a file as a report, edit its title, description,
''' query, base table and category, or remove it. fp_FillDataset builds the merged table and keeps
''' it in Session("dtCustomReports"), and fp_Refresh binds the grid from that table and reselects a
''' row, which fills the editor through gridReports_SelectedIndexChanged. Saving walks the grid rows
''' flagged as changed, inserting checked reports with allow rows for every security group and user
''' of the client, or deleting unchecked ones, then writes the editor fields back to the selected
''' report. Handlers edit the session table in place and call AcceptChanges so it carries no pending
''' row states between postbacks. The folder is under Session("UPLOADPATH") plus Session("DBID")
''' when Session("Mode") is "HOST", and ../Reports/Custom otherwise.
''' </summary>
Public Class ReportsCustomReports
    Inherits System.Web.UI.Page

#Region "    Form   "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current session ID gets the timeout message,
        ' and Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Exposes the product flavor and mode to client script as hidden fields on every request,
        ' postbacks included.
        JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            ' Swaps the fixed server wording in the label for gs_ProductMode followed by "
            ' servers".
            lblCustomReports2.Text = lblCustomReports2.Text.Replace("CALDAFEN servers", gs_ProductMode & " servers")

            ' The report tree's categories (root rows without a query): the parent of an added report.
            ddCategory.DataSource = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), "SELECT report_id, name FROM report WHERE parent_id IS NULL AND sql_query IS NULL AND name IS NOT NULL ORDER BY name")
            ddCategory.DataValueField = "report_id"
            ddCategory.DataTextField = "name"
            ddCategory.DataBind()

            ' The category list is bound first because fp_Refresh selects a row, and that looks up
            ' the row's parent_id in ddCategory.
            fp_FillDataset()
            fp_Refresh()
        End If
        If Not Page.IsPostBack Then
            ' The page view is recorded once, on the first load only.
            gf_SaveUserPageView(Me, Security.SecModules.Preferances, "Reports:ReportsCustomReports", "")
        End If
    End Sub


    ''' <summary>
    ''' Rebinds the grid from the session table and restores the row kept in ViewState, falling back
    ''' to row 0 when that index no longer exists, e.g. a stored index of 5 with only 3 rows left
    ''' selects row 0.
    ''' </summary>
    Public Sub fp_Refresh()
        gridReports.DataSource = Session("dtCustomReports")
        gridReports.DataBind()

        If gridReports.Items.Count > 0 Then
            ' On first load ViewState holds no index, which the late-bound comparison and CInt
            ' treat as 0, so the first row is selected.
            If gridReports.Items.Count > ViewState("SelectedIndex") Then
                gridReports.SelectedIndex = CInt(ViewState("SelectedIndex"))
            Else
                gridReports.SelectedIndex = 0
            End If

            ' Calls the selection handler directly so the editor is filled for the chosen row, and
            ' the handler stores the index back into ViewState.
            gridReports_SelectedIndexChanged(Nothing, Nothing)
        Else
            ' With no rows the editor is hidden, disabled and cleared.
            pnlControls.Visible = False
            txtTitle.Enabled = False
            txtDescription.Enabled = False
            txtMainSQL.Enabled = False
            ddbase_table_name.Enabled = False
            ddCategory.Enabled = False

            txtTitle.Text = ""
            txtDescription.Text = ""
            txtMainSQL.Text = ""
            ddbase_table_name.SelectedIndex = 0
            ddCategory.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid's table: every non-system report of the client starts as IsAdded 1 and
    ''' IsInFolder 0, then each .rpt file on disk is matched to a row by name.
    ''' </summary>
    Public Sub fp_FillDataset()
        Dim sSQL As String

        ' Rows with IsCustom 3 are left out, while a NULL IsCustom is kept by the explicit IS NULL
        ' test.
        sSQL = "SELECT [report_id],[name],[title],[description],[sql_query],base_table_name,parent_id, 1 AS IsAdded, 0 AS IsInFolder " _
                       & "FROM [report] " _
                       & "WHERE [flag_system] = 0 " _
                       & "AND ([IsCustom] <> 3 OR IsCustom IS NULL) " _
                       & "AND [ol_client_id] = " & Session("gs_ol_client") & " ORDER BY name; "

        Dim dtCustomReports As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), sSQL)

        Dim strFiles As String()
        If HttpContext.Current.Session("Mode") = "HOST" Then
            ' The folder is created when absent so Directory.GetFiles does not fail on a new
            ' client.
            If Not Directory.Exists(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports") Then
                Directory.CreateDirectory(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports")
            End If

            strFiles = Directory.GetFiles(HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports", "*.rpt")

        Else
            If Not Directory.Exists(HttpContext.Current.Server.MapPath("../Reports/Custom")) Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath("../Reports/Custom"))
            End If
            strFiles = Directory.GetFiles(Server.MapPath("../Reports/Custom"), "*.rpt")
        End If

        ' Example: files Sales.rpt and Stock.rpt with one table row named Sales give Sales with
        ' IsAdded 1 and IsInFolder 1, plus a new row Stock with IsAdded 0, IsInFolder 1 and no
        ' report_id; a table row with no file keeps IsInFolder 0.
        If strFiles.Length > 0 Then
            For i = 0 To strFiles.Length - 1
                strFiles(i) = Path.GetFileNameWithoutExtension(strFiles(i))

                Dim row() As DataRow
                ' Single quotes in the file name are doubled so the DataTable.Select filter string
                ' stays well formed.
                row = dtCustomReports.Select("name = '" & strFiles(i).Replace("'", "''") & "'")
                If row IsNot Nothing AndAlso row.Length > 0 Then
                    row(0).Item("IsAdded") = 1
                    row(0).Item("IsInFolder") = 1
                Else
                    Dim r As DataRow = dtCustomReports.NewRow()
                    r("name") = strFiles(i)
                    r("title") = strFiles(i)
                    r("IsAdded") = 0
                    r("IsInFolder") = 1
                    dtCustomReports.Rows.Add(r)
                End If
            Next
            ' Accepting changes makes the added and edited rows plain unchanged rows before the
            ' table is stored in the session.
            dtCustomReports.AcceptChanges()
        End If
        Session("dtCustomReports") = dtCustomReports

    End Sub

    ''' <summary>
    ''' Returns CBool of the value, False for DBNull, and False for any value CBool cannot convert,
    ''' since the exception is caught.
    ''' </summary>
    Function ff_IsNull(objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                ff_IsNull = False
            Else
                ff_IsNull = CBool(objParam)
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "    Report Controls   "

    ''' <summary>
    ''' Cell 0 holds report_id; empty or "&amp;nbsp;" marks a row that exists only as a file, so the
    ''' database delete runs only when an id is present.
    ''' </summary>
    Private Sub gridReports_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridReports.DeleteCommand
        If e.Item.Cells(0).Text <> "" And e.Item.Cells(0).Text <> "&nbsp;" Then
            fp_DeleteReport(e.Item.Cells(0).Text)
        End If

        ' The session row is found by the name in the row's txtname box and removed, so the next
        ' bind no longer shows it.
        Dim _dr() As DataRow = Session("dtCustomReports").Select("name = '" & (CType(e.Item.FindControl("txtname"), TextBox)).Text.Replace("'", "''") & "'")
        If _dr IsNot Nothing AndAlso _dr.Length > 0 Then
            _dr(0).Delete()
        End If
        Session("dtCustomReports").AcceptChanges()


        Dim file_path As String = ""
        Dim folder_path As String = ""
        If Session("Mode") = "HOST" Then
            folder_path = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports\"
        Else
            folder_path = Server.MapPath("../Reports/Custom/")
        End If
        ' The file path is built from the same name text with the .rpt extension added.
        file_path = folder_path & (CType(e.Item.FindControl("txtname"), TextBox)).Text & ".rpt"

        ' The file is deleted only when its resolved path lies inside the report folder, so a name
        ' with ".." segments that leads out of it is left alone.
        If fp_IsInFolder(folder_path, file_path) Then
            gp_DeleteFile(file_path)
        End If

        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Resolves both paths with Path.GetFullPath and checks the file path starts with the folder
    ''' path, ignoring case; any exception from resolving a path yields False.
    ''' </summary>
    Private Function fp_IsInFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        Try
            Dim fullFolder As String = Path.GetFullPath(folderPath)
            ' The trailing separator is added so a sibling folder sharing the prefix, such as
            ' "Custom Reports2" against "Custom Reports", does not count as inside.
            If Not fullFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                fullFolder &= Path.DirectorySeparatorChar
            End If
            Return Path.GetFullPath(filePath).StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For data rows, cell 6 holds the IsAdded checkbox and cell 11 the IsInFolder value.
    ''' </summary>
    Private Sub gridReports_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridReports.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' The checkbox click calls the client function cfirm, and the click is kept or
            ' cancelled by its return value.
            CType(e.Item.Cells(6).FindControl("chkIsAdded"), CheckBox).Attributes.Add("onclick", "return cfirm(this);")
            ' IsInFolder "0" means a report row whose .rpt file was not found, so its name is
            ' shown pink with a tooltip.
            If e.Item.Cells(11).Text = "0" Then
                CType(e.Item.FindControl("txtname"), TextBox).BackColor = System.Drawing.Color.LightPink
                CType(e.Item.FindControl("txtname"), TextBox).ToolTip = "File missing from Reports/Custom folder"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected grid row into the editor, reading cells 1 to 5 as title, description,
    ''' sql_query, base_table_name and parent_id.
    ''' </summary>
    Private Sub gridReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridReports.SelectedIndexChanged
        ViewState("SelectedIndex") = gridReports.SelectedIndex

        Try
            ' Only rows with a report_id can be edited; a file-only row hides and clears the
            ' editor.
            If gridReports.SelectedItem.Cells(0).Text = "" Or gridReports.SelectedItem.Cells(0).Text = "&nbsp;" Then
                pnlControls.Visible = False
                txtTitle.Enabled = False
                txtDescription.Enabled = False
                txtMainSQL.Enabled = False
                ddbase_table_name.Enabled = False
                ddCategory.Enabled = False

                txtTitle.Text = ""
                txtDescription.Text = ""
                txtMainSQL.Text = ""
                ddbase_table_name.SelectedIndex = 0
                ddCategory.SelectedIndex = 0
            Else
                pnlControls.Visible = True
                txtTitle.Enabled = True
                txtDescription.Enabled = True
                txtMainSQL.Enabled = True
                ddbase_table_name.Enabled = True
                ddCategory.Enabled = True

                ' Empty bound cells render as "&nbsp;", which is mapped to an empty field or to
                ' the first list item.
                If gridReports.SelectedItem.Cells(1).Text = "&nbsp;" Then
                    txtTitle.Text = ""
                Else
                    txtTitle.Text = gridReports.SelectedItem.Cells(1).Text
                End If

                If gridReports.SelectedItem.Cells(2).Text = "&nbsp;" Then
                    txtDescription.Text = ""
                Else
                    txtDescription.Text = gridReports.SelectedItem.Cells(2).Text
                End If

                If gridReports.SelectedItem.Cells(3).Text = "&nbsp;" Then
                    txtMainSQL.Text = ""
                Else
                    txtMainSQL.Text = gridReports.SelectedItem.Cells(3).Text
                End If

                If gridReports.SelectedItem.Cells(4).Text = "&nbsp;" Then
                    ddbase_table_name.SelectedIndex = 0
                Else
                    ' A stored value missing from the list selects the first item instead of
                    ' keeping the previous row's choice.
                    Dim liTable As ListItem = ddbase_table_name.Items.FindByValue(gridReports.SelectedItem.Cells(4).Text)
                    ddbase_table_name.SelectedIndex = If(liTable Is Nothing, 0, ddbase_table_name.Items.IndexOf(liTable))
                End If

                If gridReports.SelectedItem.Cells(5).Text = "&nbsp;" Then
                    ddCategory.SelectedIndex = 0
                Else
                    Dim liCategory As ListItem = ddCategory.Items.FindByValue(gridReports.SelectedItem.Cells(5).Text)
                    ddCategory.SelectedIndex = If(liCategory Is Nothing, 0, ddCategory.Items.IndexOf(liCategory))
                End If
            End If
        Catch ex As Exception
            ' Any exception while loading the fields is shown to the user as an alert.
            Alert.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the checkbox changes of flagged rows, then saves the editor fields to the selected
    ''' report, then rebinds.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' With no rows or no selected row nothing is saved.
        If gridReports.Items.Count = 0 OrElse gridReports.SelectedIndex = -1 Then
            Exit Sub
        End If

        Dim _report_id As Guid

        Dim strSQL As String

        ' The client's security groups and users are loaded once, so each new report gets an allow
        ' row for every one of them.
        strSQL = "SELECT [security_group_id] FROM [security_group] WHERE [ol_client_id] = " & Session("gs_ol_client") & ";"
        Dim dtSecGrp As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)

        Dim daSecGrpReports As SqlDataAdapter = Nothing
        Dim dt_security_group_report As New DataTable
        Dim cmBuilder1 As SqlCommandBuilder = Nothing

        ' WHERE 1=2 returns no rows but fills the table with the real columns, which gives empty
        ' tables to add rows to and lets SqlCommandBuilder generate the insert commands.
        daSecGrpReports = New SqlDataAdapter("SELECT * FROM [security_group_report] WHERE 1=2", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        daSecGrpReports.Fill(dt_security_group_report)
        cmBuilder1 = New SqlCommandBuilder(daSecGrpReports)

        daSecGrpReports.InsertCommand = cmBuilder1.GetInsertCommand

        'Add User Security Report

        strSQL = "SELECT [user_id] FROM [user_table] WHERE [ol_client_id] = " & Session("gs_ol_client") & ";"
        Dim dtUsers As DataTable = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), strSQL)

        Dim daUserRowReports As SqlDataAdapter = Nothing
        Dim dt_user_security_report As New DataTable
        Dim cmBuilder As SqlCommandBuilder = Nothing

        daUserRowReports = New SqlDataAdapter("SELECT * FROM [user_security_report] WHERE 1=2", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
        daUserRowReports.Fill(dt_user_security_report)
        cmBuilder = New SqlCommandBuilder(daUserRowReports)

        daUserRowReports.InsertCommand = cmBuilder.GetInsertCommand

        For ixItemRow = 0 To gridReports.Items.Count - 1
            ' Only rows whose hidden field holds "RowChanged" are processed, and the flag is
            ' cleared on the row once it is read.
            If String.Concat(CType(gridReports.Items(ixItemRow).FindControl("hdnRowChanged"), HiddenField).Value, "") <> "RowChanged" Then
                Continue For
            Else
                CType(gridReports.Items(ixItemRow).FindControl("hdnRowChanged"), HiddenField).Value = ""
            End If

            ' A checked row without a report_id is a file not yet registered, so a report record
            ' is created for it.
            If CType(gridReports.Items(ixItemRow).FindControl("chkIsAdded"), CheckBox).Checked = True AndAlso (gridReports.Items(ixItemRow).Cells(0).Text = "" Or gridReports.Items(ixItemRow).Cells(0).Text = "&nbsp;") Then
                Dim mR As New report
                mR.report_id = Guid.NewGuid
                ' Names longer than 50 characters keep 47 and gain "...", giving exactly 50;
                ' titles follow the same rule at 100, e.g. a 120 character name gives a 100
                ' character title.
                If CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text.Length > 50 Then
                    mR.name = CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text.Substring(0, 47) & "..."
                Else
                    mR.name = CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text
                End If

                If CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text.Length > 100 Then
                    mR.title = CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text.Substring(0, 97) & "..."
                Else
                    mR.title = CType(gridReports.Items(ixItemRow).FindControl("txtname"), TextBox).Text
                End If

                mR.sort_order = 0
                mR.ol_client_id = Session("gs_ol_client")
                mR.flag_system = 0
                mR.IsCustom = 1

                mR.base_table_name = ddbase_table_name.SelectedItem.Value
                ' The new report is placed under the category currently chosen in ddCategory, and
                ' its base table is the one chosen in ddbase_table_name.
                mR.parent_id = Guid.Parse(ddCategory.SelectedItem.Value)

                mR.Insert_report()

                ' Allow rows are only staged in memory here; they are written after the loop in
                ' one Update per table.
                For Each dr As DataRow In dtSecGrp.Rows
                    Dim dt_security_group_report_row As DataRow = Nothing
                    dt_security_group_report_row = dt_security_group_report.NewRow
                    dt_security_group_report_row("security_group_report_id") = Guid.NewGuid.ToString()
                    dt_security_group_report_row("report_id") = mR.report_id
                    dt_security_group_report_row("security_group_id") = dr("security_group_id")
                    dt_security_group_report_row("is_allowed") = 1
                    dt_security_group_report_row("ol_client_id") = Session("gs_ol_client")
                    dt_security_group_report.Rows.Add(dt_security_group_report_row)
                Next

                For Each dr As DataRow In dtUsers.Rows
                    Dim dt_user_security_report_row As DataRow = Nothing
                    dt_user_security_report_row = dt_user_security_report.NewRow
                    dt_user_security_report_row("users_security_report_id") = Guid.NewGuid.ToString()
                    dt_user_security_report_row("report_id") = mR.report_id
                    dt_user_security_report_row("user_id") = dr("user_id")
                    dt_user_security_report_row("is_allowed") = 1
                    dt_user_security_report_row("ol_client_id") = Session("gs_ol_client")
                    dt_user_security_report.Rows.Add(dt_user_security_report_row)
                Next

                ' The session row matched by name takes the new id and settings, so the grid shows
                ' it as added without rereading the database.
                Dim row() As DataRow
                row = Session("dtCustomReports").Select("name = '" & mR.name.Replace("'", "''") & "'")
                If row IsNot Nothing AndAlso row.Length > 0 Then
                    row(0).Item("title") = mR.title
                    row(0).Item("report_id") = mR.report_id
                    row(0).Item("IsAdded") = 1
                    row(0).Item("base_table_name") = mR.base_table_name
                    row(0).Item("parent_id") = mR.parent_id.ToString()
                End If
                Session("dtCustomReports").AcceptChanges()
            ElseIf CType(gridReports.Items(ixItemRow).FindControl("chkIsAdded"), CheckBox).Checked = False AndAlso (gridReports.Items(ixItemRow).Cells(0).Text <> "" And gridReports.Items(ixItemRow).Cells(0).Text <> "&nbsp;") Then
                fp_DeleteReport(gridReports.Items(ixItemRow).Cells(0).Text)
                Dim row() As DataRow
                row = Session("dtCustomReports").Select("report_id = '" & gridReports.Items(ixItemRow).Cells(0).Text & "'")
                If row IsNot Nothing AndAlso row.Length > 0 Then
                    row(0).Item("IsAdded") = 0
                    row(0).Item("report_id") = DBNull.Value
                    ' When the file is also missing, IsInFolder "0", nothing is left to show, so
                    ' the session row is deleted entirely.
                    If gridReports.Items(ixItemRow).Cells(11).Text = "0" Then
                        row(0).Delete()
                    End If
                End If
                Session("dtCustomReports").AcceptChanges()
            End If
        Next


        ' The staged group and user rows are inserted only after every report in the loop has been
        ' inserted.
        daSecGrpReports.Update(dt_security_group_report)

        daUserRowReports.Update(dt_user_security_report)


        Try
            ' The editor fields are saved only when the selected row has a report_id.
            If gridReports.SelectedItem.Cells(0).Text <> "" And gridReports.SelectedItem.Cells(0).Text <> "&nbsp;" Then
                Dim mR As New report
                mR.title = txtTitle.Text
                mR.description = txtDescription.Text
                mR.sql_query = txtMainSQL.Text
                mR.base_table_name = ddbase_table_name.SelectedItem.Value
                mR.parent_id = Guid.Parse(ddCategory.SelectedItem.Value)

                mR.Update_report(Guid.Parse(gridReports.SelectedItem.Cells(0).Text))

                Dim row() As DataRow
                row = Session("dtCustomReports").Select("report_id = '" & gridReports.SelectedItem.Cells(0).Text & "'")
                If row IsNot Nothing AndAlso row.Length > 0 Then
                    row(0).Item("title") = txtTitle.Text
                    row(0).Item("description") = txtDescription.Text
                    row(0).Item("sql_query") = txtMainSQL.Text
                    row(0).Item("base_table_name") = ddbase_table_name.SelectedItem.Value
                    ' The session row is updated with the same values so the rebind below shows
                    ' them without a reload.
                    row(0).Item("parent_id") = ddCategory.SelectedItem.Value
                End If
                Session("dtCustomReports").AcceptChanges()
            End If

            ' Rebinding restores the selection from ViewState and reloads the editor; failures
            ' anywhere in this block are shown as an alert.
            fp_Refresh()
        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a report through the report class, then its group and user permission rows, then the
    ''' report rows whose id or parent_id equals pID, so child reports go with it.
    ''' </summary>
    Public Sub fp_DeleteReport(ByVal pID As String)
        Dim _report As New report

        _report.Delete_report(Guid.Parse(pID))

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "DELETE FROM security_group_report WHERE report_id = '" & pID & "';")

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "DELETE FROM user_security_report WHERE report_id = '" & pID & "';")

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "DELETE FROM report WHERE [report_id] = '" & pID & "' OR [parent_id] = '" & pID & "';")
    End Sub

#End Region

#Region "    Files   "

    ''' <summary>
    ''' Uploads an .rpt file into the same folder the listing reads and, on success, rebuilds the
    ''' table so the file shows as an unadded row.
    ''' </summary>
    Private Sub cmdAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFile.Click
        Dim strError As String
        Dim file_path As String = ""
        If Session("Mode") = "HOST" Then
            file_path = HttpContext.Current.Session("UPLOADPATH") + Session("DBID") + "\" + "Custom Reports"
            If gp_AddFile(fuFile, ".rpt", file_path, strError) Then
                fp_FillDataset()
                fp_Refresh()
            End If
        Else
            If gp_AddFile(fuFile, ".rpt", "~\Reports\Custom", strError) Then
                fp_FillDataset()
                fp_Refresh()
            End If
        End If

        ' Any error text set by gp_AddFile is shown as an alert, whether or not the upload
        ' succeeded.
        If strError <> "" Then
            Alert.Show(strError)
        End If
    End Sub


#End Region

End Class
