' Lets a user adjust a report's sort and grouping options and save them as a new custom report
' row. The two Fill methods read the saved option columns of the report whose id is in
' Session("Reports_report_id"). They rebuild DataTables kept in ViewState, bind the dropdowns and
' the address grid, and restore checkbox states from those columns. The tree and grid handlers
' load a standard or custom report into the controls; picking a custom report also sets
' ViewState("CustomReportSelected"). fp_SaveCustomReport copies the current report's stored
' definition, overlays the option values from the visible controls, inserts the copy, and rebinds
' the custom report grid.
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls

Partial Public Class Reports
    Inherits System.Web.UI.Page

#Region "Function"

    ''' <summary>
    ''' Fills the employee-role and project dropdowns from the two arrays and restores the sort
    ''' checkboxes from the current report row. With ShowDropDown False it empties both dropdowns
    ''' and hides the whole sort section instead.
    ''' </summary>
    Private Sub fp_FillMultiSelectOptions(ByVal arrddEmployee() As String, ByVal arrddProject() As String, _
                                          Optional ByVal ShowDropDown As Boolean = True)

        ' Session("Reports_report_id") has its single quotes doubled before it is placed in the
        ' WHERE clause.
        Dim strSelect As String = "SELECT report_id, " & _
                                                             "mreports_param02, " & _
                                                             "mreports_param03, " & _
                                                             "mreports_param04, " & _
                                                             "mreports_param05, " & _
                                                             "mreports_param06 " & _
                                                             "FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

        Dim SearchSQL As String = strSelect

        Dim SQL As New SQLNative
        Dim result As SqlDataReader

        Dim JobCode As String
        Dim Phase As String
        Dim ReportName As String

        result = SQL.ExecuteSqlReader(SearchSQL)
        ' Read is called once and its result is not checked, so each access to result.Item below
        ' sits inside a HasRows test.
        result.Read()
        Dim i As Integer
        Dim j As Integer
        Dim drEmployee As DataRow
        Dim drProject As DataRow

        Try

            ' When a custom report is selected, the parent report's name is used for the
            ' comparisons below, because they only match standard report names such as "TIME CARD
            ' REPORT".
            If ViewState("CustomReportSelected") = True Then
                ReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
            Else
                ReportName = report.GetReportName(Session("Reports_report_id").ToString)
            End If


            ' The ViewState tables are cleared first so that repeated calls do not append
            ' duplicate items.
            DirectCast(ViewState("dtDropDownTable"), DataTable).Clear()
            DirectCast(ViewState("dtDropDownTable2"), DataTable).Clear()

            If ShowDropDown = True Then

                ' Each array entry becomes one row whose first column holds the text; binding
                ' below needs that column to be named "DropDownItem".
                For i = 0 To arrddEmployee.Length - 1

                    drEmployee = ViewState("dtDropDownTable").NewRow()
                    drEmployee.Item(0) = arrddEmployee(i)
                    ViewState("dtDropDownTable").rows.add(drEmployee)

                Next

                For j = 0 To arrddProject.Length - 1

                    drProject = ViewState("dtDropDownTable2").NewRow()
                    drProject.Item(0) = arrddProject(j)
                    ViewState("dtDropDownTable2").rows.add(drProject)

                Next

                ddEmpRole.DataSource = ViewState("dtDropDownTable")
                ddEmpRole.DataTextField = "DropDownItem"
                ddEmpRole.DataValueField = "DropDownItem"
                ddEmpRole.DataBind()

                If result.HasRows Then
                    ' A non-null param02 means an employee sort was saved. If no item has that
                    ' text, FindByText returns Nothing, IndexOf yields -1 and no item is selected.
                    If Not IsDBNull(result.Item("mreports_param02")) Then
                        chkEmployee.Checked = True
                        ddEmpRole.SelectedIndex = ddEmpRole.Items.IndexOf(ddEmpRole.Items.FindByText(result.Item("mreports_param02").ToString))
                    Else
                        chkEmployee.Checked = False
                    End If
                End If

                ddProject.DataSource = ViewState("dtDropDownTable2")
                ddProject.DataTextField = "DropDownItem"
                ddProject.DataValueField = "DropDownItem"
                ddProject.DataBind()

                If result.HasRows Then
                    If Not IsDBNull(result.Item("mreports_param04")) Then
                        chkProject.Checked = True
                        ddProject.SelectedIndex = ddProject.Items.IndexOf(ddProject.Items.FindByText(result.Item("mreports_param04").ToString))
                    Else
                        chkProject.Checked = Nothing
                    End If
                End If

                lblSortBy.Visible = True
                chkEmployee.Visible = True
                lblEmployee.Visible = True

                ' Expense card reports have no service type option, so the checkbox and its label
                ' are hidden and their saved value is not read.
                If ReportName.ToUpper = "EXPENSE CARD REPORT" Then
                    chkServiceType.Visible = False
                    lblServiceType.Visible = False
                Else
                    If result.HasRows Then
                        ' The save routine stores param03 as 1 or 0, so only a stored 1 checks the
                        ' box.
                        If Not IsDBNull(result.Item("mreports_param03")) AndAlso result.Item("mreports_param03") = 1 Then
                            chkServiceType.Checked = True
                        Else
                            chkServiceType.Checked = Nothing
                        End If
                    End If

                    chkServiceType.Visible = True
                    lblServiceType.Visible = True
                End If

                chkProject.Visible = True
                lblProject.Visible = True

                ' Both time card reports hide the expense type option; for every other report
                ' param06 is 1 or 0, as with param03.
                If ReportName.ToUpper = "TIME CARD REPORT" Or ReportName.ToUpper = "TIME CARD PROFITABILITY REPORT" Then
                    chkExpenseType.Visible = False
                    lblExpenseType.Visible = False
                Else
                    If result.HasRows Then
                        If Not IsDBNull(result.Item("mreports_param06")) AndAlso result.Item("mreports_param06") = 1 Then
                            chkExpenseType.Checked = True
                        Else
                            chkExpenseType.Checked = Nothing
                        End If
                    End If

                    chkExpenseType.Visible = True
                    lblExpenseType.Visible = True
                End If

                ' param05 holds two flags as "phase|jobcode". For example, "1|0" gives character 1
                ' = "1", which checks Phase, and character 3 = "0", which leaves Job Code
                ' unchecked.
                If result.HasRows Then
                    If Not IsDBNull(result.Item("mreports_param05")) Then
                        Phase = result.Item("mreports_param05")
                        JobCode = result.Item("mreports_param05")
                        Phase = Mid(Trim(Phase), 1, 1)
                        JobCode = Mid(Trim(JobCode), 3, 1)

                        If Phase = "1" Then
                            chkPhase.Checked = True
                        Else
                            chkPhase.Checked = Nothing
                        End If

                        If JobCode = "1" Then
                            chkJobCode.Checked = True
                        Else
                            chkJobCode.Checked = Nothing
                        End If
                    End If
                End If

                ' This runs after the saved values are restored, so for project slip reports it
                ' overrides them and clears service type and project.
                If ReportName.ToUpper = "PROJECT SLIP REPORT" Then
                    chkServiceType.Visible = False
                    chkServiceType.Checked = Nothing
                    lblServiceType.Visible = False
                    chkProject.Visible = False
                    lblProject.Visible = False
                    chkProject.Checked = Nothing
                    ddProject.Visible = False
                    chkPhase.Visible = False
                    chkJobCode.Visible = False
                End If
            Else
                ' Items are cleared and the lists are rebound with no source, leaving both
                ' dropdowns empty.
                ddEmpRole.Items.Clear()
                ddEmpRole.DataSource = Nothing
                ddEmpRole.DataBind()

                ddProject.Items.Clear()
                ddProject.DataSource = Nothing
                ddProject.DataBind()

                lblSortBy.Visible = False
                chkEmployee.Visible = False
                lblEmployee.Visible = False
                chkServiceType.Visible = False
                lblServiceType.Visible = False
                chkProject.Visible = False
                lblProject.Visible = False
                chkExpenseType.Visible = False
                lblExpenseType.Visible = False
            End If

        Catch ex As Exception
            ' Any error is shown as a page alert rather than thrown; Finally closes the reader in
            ' either case.
            Alert.Show(ex.Message)
        Finally
            If result.IsClosed = False Then result.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Fills gridAddressToUse with one row per address option and sets chkAddressToUse from the
    ''' saved param09. With ShowGrid False it unbinds and hides the grid.
    ''' </summary>
    Private Sub fp_FillAddressToUseGrid(ByVal arrVals() As String, ByVal arrChks() As Integer, _
                                        Optional ByVal ShowGrid As Boolean = True)
        Dim strSelect As String = "SELECT report_id, " & _
                                                    "mreports_param09 " & _
                                                    "FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

        Dim SQL As New SQLNative
        Dim result As SqlDataReader
        ' The table is cleared before the query and before ShowGrid is checked, so it is empty
        ' after either branch that does not refill it.
        DirectCast(ViewState("dtSortOptionsTable"), DataTable).Clear()
        result = SQL.ExecuteSqlReader(strSelect)
        result.Read()

        Dim i As Integer

        Dim dr As DataRow

        If ShowGrid Then
            ' arrVals and arrChks are read in parallel by index: column 0 gets the text and column
            ' 1 the checked state. arrChks must be at least as long as arrVals.
            For i = 0 To arrVals.Length - 1

                dr = ViewState("dtSortOptionsTable").NewRow()
                dr.Item(0) = arrVals(i)
                dr.Item(1) = arrChks(i)
                ViewState("dtSortOptionsTable").Rows.Add(dr)
            Next
            gridAddressToUse.DataSource = ViewState("dtSortOptionsTable")
            gridAddressToUse.DataBind()
            lblAddressToUse.Visible = True
            chkAddressToUse.Visible = True
            If result.HasRows Then
                ' Only the overall checkbox comes from param09. The per-row checks shown in the
                ' grid come from arrChks.
                If Not IsDBNull(result.Item("mreports_param09")) Then
                    chkAddressToUse.Checked = True
                Else
                    chkAddressToUse.Checked = Nothing
                End If
            End If
            gridAddressToUse.Visible = True
        Else
            gridAddressToUse.DataSource = Nothing
            gridAddressToUse.DataBind()

            gridAddressToUse.Visible = False
            lblAddressToUse.Visible = False
            chkAddressToUse.Visible = False
        End If

        ' No Try surrounds this method, so the reader is closed here only when nothing above has
        ' thrown.
        If result.IsClosed = False Then result.Close()
    End Sub

#End Region

#Region " Tree/Grid Events "

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Whenever user selects different node from the Treeview 
    ''' used to load the respective Standard Report data
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------
    Private Sub tvStandardReports_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvStandardReports.SelectedNodeChanged
        Try
            ' The node's Value is the report id passed to fp_fillControls.
            Dim strReportID As String = tvStandardReports.SelectedNode.Value

            'Fill all controls with values
            fp_fillControls(strReportID)

            ' The custom report grid is rebound after the controls are filled for the new report.
            fp_BindCustomReports()

            ' The node's ValuePath is recorded as the user's page view for the Reports module.
            gf_SaveUserPageView(Me, SecModules.Reports, tvStandardReports.SelectedNode.ValuePath, "")
        Catch ex As Exception
            Alert.Show(ex.Message)
        End Try

    End Sub

    Private Sub tvStandardReports_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvStandardReports.TreeNodePopulate
        ' Child nodes are built on demand when a node is expanded, using that node's value.
        fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Whenever user selects different node from the (custom) grid
    ''' used to load the respective Custom Report data
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------
    Private Sub gridCustomReports_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridCustomReports.SelectedIndexChanged
        ' This flag makes fp_FillMultiSelectOptions take the report name from the parent report id
        ' instead of the selected one.
        ViewState("CustomReportSelected") = True

        ' Grid column layout: cell 0 is the report id, cell 1 the output format and cell 3 the
        ' found-set flag.
        fp_fillControls(gridCustomReports.SelectedItem.Cells(0).Text)

        ' There is no Case Else, so an unrecognised format text leaves the radio buttons as they
        ' were.
        Select Case gridCustomReports.SelectedItem.Cells(1).Text.ToUpper
            Case "PDF"
                rdbPDF.Checked = True
                rdbViewer.Checked = Nothing
                rdbRTF.Checked = Nothing
                rdbExport.Checked = Nothing
            Case "VIEWER"
                ' When the viewer option is hidden, a saved VIEWER format falls back to PDF.
                rdbPDF.Checked = If(rdbViewer.Visible, Nothing, True)
                rdbViewer.Checked = If(rdbViewer.Visible, True, Nothing)
                rdbRTF.Checked = Nothing
                rdbExport.Checked = Nothing
            Case "RTF"
                rdbPDF.Checked = Nothing
                rdbViewer.Checked = Nothing
                rdbRTF.Checked = True
                rdbExport.Checked = Nothing

            Case "EXPORT"
                rdbPDF.Checked = Nothing
                rdbViewer.Checked = Nothing
                rdbRTF.Checked = Nothing
                rdbExport.Checked = True
        End Select

        ' An empty grid cell renders as "&nbsp;", which cannot be converted to Boolean. Any other
        ' text must convert, for example "True", "False" or a number, or the assignment throws.
        If Not gridCustomReports.SelectedItem.Cells(3).Text = "&nbsp;" Then
            chkUseCurrentFoundSet.Checked = gridCustomReports.SelectedItem.Cells(3).Text
        End If

    End Sub

#End Region

#Region "CRUD"

    ''' <summary>
    ''' Saves the current report as a new custom report. Its stored definition is copied from the
    ''' database row, and the option parameters and output settings come from the visible controls.
    ''' </summary>
    Private Sub fp_SaveCustomReport()

        ' Only the definition columns are read here. The mreports_param values of the new row come
        ' from the page, not from the source row.
        Dim strSelect As String = "SELECT report_id, " & _
               "IsCustom, " & _
         "parent_id, " & _
         "flag_system, " & _
         "sort_order, " & _
         "code, " & _
         "report_type, " & _
         "flag_default, " & _
         "query_select, " & _
         "query_from, " & _
         "query_where, " & _
         "query_order, " & _
         "query_order_display, " & _
         "base_table_name, " & _
         "report_category_id, " & _
         "header_path, " & _
         "footer_path, " & _
         "title, " & _
         "sql_query, " & _
         "tab_id, " & _
         "tab_msg, " & _
         "find_array_nrelements, " & _
         "find_array_nrrecords, " & _
         "report_file_join_id, " & _
         "find_array, " & _
         "find_array_dataproviders, " & _
         "shuffle, " & _
         "flag_active " & _
        "FROM report WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"


        Dim SearchSQL As String = strSelect
        Dim SQL As New SQLNative
        Dim result As SqlDataReader
        Dim objReport As New report
        Dim i As Integer
        Dim selected As Integer = 0
        Dim Val As Integer
        Dim strTable As String


        result = SQL.ExecuteSqlReader(SearchSQL)
        Try
        ' With no matching row, nothing is copied and nothing is inserted, but the custom grid is
        ' still rebound below.
        If result.HasRows Then


            result.Read()

            ' A fresh GUID makes the copy a new row instead of overwriting the source report.
            objReport.report_id = System.Guid.NewGuid
            objReport.name = hdnCustomReportName.Value
            ' The description is read directly from the posted form field named txtDescription.
            objReport.description = Context.Request.Form("txtDescription")
            objReport.user_id = Guid.Parse(Session("gs_user_id").ToString)

            ' When the source is itself a custom report (IsCustom 3), the new report takes the
            ' source's parent. This keeps custom reports attached to the original standard report
            ' instead of chaining custom to custom.
            If result.Item("IsCustom").Equals(3) Then
                objReport.parent_id = Guid.Parse(result.Item("Parent_id").ToString)
            Else
                objReport.parent_id = Guid.Parse(Session("Reports_report_id").ToString)
            End If

            objReport.flag_system = result.Item("flag_system")
            objReport.ol_client_id = Session("gs_ol_client")
            objReport.flag_public = hdnFlagPublic.Value

            ' The first checked radio button wins; if none is checked, output_format is not
            ' assigned.
            If rdbPDF.Checked Then
                objReport.output_format = "PDF"
            ElseIf rdbViewer.Checked Then
                objReport.output_format = "VIEWER"
            ElseIf rdbRTF.Checked Then
                objReport.output_format = "RTF"
            ElseIf rdbExport.Checked Then
                objReport.output_format = "EXPORT"
            End If

            objReport.sort_order = result.Item("sort_order")
            objReport.code = result.Item("code").ToString
            objReport.report_type = result.Item("report_type").ToString

            ' Numeric columns are copied only when their text is numeric, so a NULL value is
            ' skipped instead of assigned.
            If IsNumeric(result.Item("flag_default").ToString) Then
                objReport.flag_default = result.Item("flag_default")
            End If

            objReport.query_select = result.Item("query_select").ToString
            objReport.query_from = result.Item("query_from").ToString
            objReport.query_where = result.Item("query_where").ToString
            objReport.query_order = result.Item("query_order").ToString
            objReport.query_order_display = result.Item("query_order_display").ToString
            objReport.base_table_name = result.Item("base_table_name").ToString

            If Not IsDBNull(result.Item("report_category_id")) Then
                objReport.report_category_id = result.Item("report_category_id").ToString
            End If


            objReport.header_path = result.Item("header_path").ToString
            objReport.footer_path = result.Item("footer_path").ToString
            objReport.title = result.Item("title").ToString
            objReport.sql_query = result.Item("sql_query").ToString

            If Not IsDBNull(result.Item("tab_id")) Then
                objReport.tab_id = Guid.Parse(result.Item("tab_id").ToString)
            End If

            objReport.tab_msg = result.Item("tab_msg").ToString

            ' Each parameter is written only when its control is visible, so options the report
            ' does not offer stay unset.
            If firstSortDD.Visible = True Then
                objReport.mreports_param01 = firstSortDD.SelectedValue
            End If

            ' Parameters 02 to 06 all sit under the employee checkbox's visibility, which
            ' fp_FillMultiSelectOptions sets for the whole sort section at once.
            If chkEmployee.Visible Then
                If chkEmployee.Checked Then
                    objReport.mreports_param02 = ddEmpRole.SelectedValue
                End If
                If chkServiceType.Visible Then
                    If chkServiceType.Checked Then
                        objReport.mreports_param03 = 1
                    Else
                        objReport.mreports_param03 = 0
                    End If
                End If
                ' param05 is built as "phase|jobcode": Phase checked and Job Code unchecked gives
                ' 1, then "1|0". fp_FillMultiSelectOptions reads it back by character positions 1
                ' and 3.
                If chkProject.Checked Then
                    objReport.mreports_param04 = ddProject.SelectedValue
                    If chkPhase.Checked Then
                        objReport.mreports_param05 = 1
                    Else
                        objReport.mreports_param05 = 0
                    End If
                    If chkJobCode.Checked Then
                        objReport.mreports_param05 = objReport.mreports_param05 & "|" & 1
                    Else
                        objReport.mreports_param05 = objReport.mreports_param05 & "|" & 0
                    End If
                End If
                If chkExpenseType.Visible Then
                    If chkExpenseType.Checked Then
                        objReport.mreports_param06 = 1
                    Else
                        objReport.mreports_param06 = 0
                    End If
                End If
            End If
            If ddOne.Visible = True Then
                objReport.mreports_param07 = ddOne.SelectedValue
            End If
            If ddTwo.Visible = True Then
                objReport.mreports_param08 = ddTwo.SelectedValue
            End If

            ' Each grid row appends "1," or "0,". For example, rows checked, unchecked, checked
            ' give "1,0,1,", with a trailing comma.
            If chkAddressToUse.Checked Then

                selected = 0
                For i = 0 To gridAddressToUse.Rows.Count - 1
                    ' Assigning a Boolean to an Integer in VB gives -1 for True and 0 for False,
                    ' so -1 marks a checked row.
                    Val = DirectCast(gridAddressToUse.Rows(i).FindControl("chked"), CheckBox).Checked
                    If Val = -1 Then
                        objReport.mreports_param09 = objReport.mreports_param09 & "1" & ","
                        selected = selected + 1
                    Else
                        objReport.mreports_param09 = objReport.mreports_param09 & "0" & ","
                        selected = selected + 1
                    End If
                Next

            End If


            objReport.embedded_eval = txtASOFDate.Text

            If IsNumeric(result.Item("find_array_nrelements").ToString) Then
                objReport.find_array_nrelements = result.Item("find_array_nrelements")
            End If

            If IsNumeric(result.Item("find_array_nrrecords").ToString) Then
                objReport.find_array_nrrecords = result.Item("find_array_nrrecords")
            End If

            ' The count is parsed from the label text. For example, "25 Records found" becomes 25,
            ' and a label holding only that suffix becomes 0.
            objReport.foundset_size = Int32.Parse(If((lblRecordCount.Text.Replace(" Records found", "")) = "", 0, lblRecordCount.Text.Replace(" Records found", "")))
            strTable = result.Item("base_table_name").ToString.ToUpper

            ' The stored found-set query is chosen by the report's base table. Appending "" turns
            ' a missing session value into an empty string, and a table not listed leaves
            ' foundset_pks unset.
            Select Case strTable

                Case "project".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryProject") & ""

                Case "contact".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryContact") & ""

                Case "drawing".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryDrawing") & ""

                Case "event".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryCal") & ""

                Case "invoice".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryBill") & ""

                Case "note".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryNotes") & ""

                Case "submittal".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQuerySubmittal") & ""

                Case "time_expense".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryTime") & ""

                Case "transaction".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryTransaction") & ""

                Case "document".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryDoc") & ""

                Case "task".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryTask") & ""

                Case "rfi".ToUpper
                    objReport.foundset_pks = Session("PreviousSearchQueryRFI") & ""

            End Select

            ' CInt(True) is -1 in VB, so Math.Abs stores 1 for checked and 0 for unchecked.
            objReport.foundset_use = Math.Abs(CInt(chkUseCurrentFoundSet.Checked))

            If Not IsDBNull(result.Item("report_file_join_id")) Then
                objReport.report_file_join_id = Guid.Parse(result.Item("report_file_join_id").ToString)
            End If

            objReport.find_array = result.Item("find_array").ToString
            objReport.find_array_dataproviders = result.Item("find_array_dataproviders").ToString

            If IsNumeric(result.Item("shuffle").ToString) Then
                objReport.shuffle = result.Item("shuffle")
            End If

            If IsNumeric(result.Item("flag_active").ToString) Then
                objReport.flag_active = result.Item("flag_active")
            End If

            'If IsCustom = 3, it's a custom report
            objReport.IsCustom = 3

            If ddProjectStatus.Visible Then
                ' The dropdown's position is stored, not its value, so reordering its items
                ' changes what a saved report means.
                objReport.mreports_param10 = ddProjectStatus.SelectedIndex
            End If

            ' The date range is stored as "from|to" in param11, and the range choice in param12.
            If drsstart_date_ft.Visible And Not IsNothing(drsstart_date_ft.FromDate) Then
                objReport.mreports_param11 = drsstart_date_ft.FromDate & "|" & drsstart_date_ft.ToDate
                objReport.mreports_param12 = drsstart_date_ft.ddRange

            End If
        End If


        ' The insert runs only when the source row existed; the success message is registered as a
        ' client script only if Insert_report returns True.
        If result.HasRows AndAlso objReport.Insert_report() Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Saved successfully.'); </script>")
        End If

        ' The custom report list is reloaded from the SQL kept in ViewState whether or not the
        ' insert happened, so a new report appears right away.
        gridCustomReports.DataSource = mdlData.gf_GetDataTable2(DirectCast(HttpContext.Current.Session("cnGlobal"), SqlConnection), ViewState("strCustomRptGrdSQL"))

        gridCustomReports.DataBind()

        Finally
            ' The reader is closed here on every path, including exceptions from the insert or the
            ' rebind.
            If result.IsClosed = False Then result.Close()
        End Try

    End Sub

#End Region
End Class
