' Loads the reports page and manages its report options. It first rejects a session whose stored
' ID no longer matches the live one. On first load it builds the report tree, hides every option
' control, stores empty DataTables in ViewState and selects a tree node so the node-changed
' handler runs. On postback it restores the cached search results and acts on whichever control
' posted. After either path, flags in Session("ReportSec") turn off running, saving, sharing and
' public reports. The fill helpers put a string array into ddOne, ddTwo or firstSortDD through the
' "dtDropDownTable" ViewState entry, which must already exist when they are called.
#Region "Imports"
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.Page
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
#End Region

Partial Public Class Reports
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Checks to see if Session ID is in Session
        'AND to see if the ID in the current Session is equal to the current Session ID (previously set)
        If Session("ID") <> Session.SessionID Then
            '  This session ID is invalid
            MaintainScrollPositionOnPostBack = False
            ' Response.End ends the request, so for an invalid session none of the loading or
            ' security code below runs.
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        'AP Flag for AO
        Me.ViewState("CustomReportSelected") = False
        ' Both flags are reset on every request, first load or postback, before any event handling
        ' below can set them again.
        Session("isCustomInvoice") = False

        ' Any exception in this block is discarded, so a missing or malformed cached search leaves
        ' the search table and record label unset without an error.
        Try
            If Page.IsPostBack Then
                If Session("CurrentReportCenterSession") IsNot Nothing Then
                    Dim ar_SearchList As System.Collections.ArrayList
                    ar_SearchList = New System.Collections.ArrayList
                    ar_SearchList = Session("CurrentReportCenterSession")
                    ' The cached ArrayList holds the owning session ID at index 0, the result
                    ' DataTable at 1 and its table name at 2, and it is restored only for the
                    ' current session.
                    If ar_SearchList.Item(0) = Session.SessionID Then
                        dt_CurrentSearchtable = ar_SearchList.Item(1)
                        fstrSearchTableName = ar_SearchList.Item(2)
                        ' For example, a cached table with 25 rows shows "25 Records found".
                        lblRecordCount.Text = dt_CurrentSearchtable.Rows.Count & " Records found"
                    End If

                End If
            End If

        Catch ex As System.Exception
        End Try

        If Not Page.IsPostBack Then

            ' The tree must be populated before the node selection below, otherwise there is no
            ' node to select.
            fp_PopulateRootLevel()

            'Security for the page
            AOCulture.gf_SetUserPageView(Me, Security.SecModules.Reports)

            'create DataTable Object and add to ViewState.
            ViewState.Add("dtSortOptionsTable", fp_CreateSortOptionTable())
            ViewState.Add("dtDropDownTable", fp_CreateDropDownTable())
            ' Two tables with the same single column are stored, but the fill helpers in this
            ' class read and rewrite only "dtDropDownTable".
            ViewState.Add("dtDropDownTable2", fp_CreateDropDownTable())

            ' All option controls start hidden; the fill helpers make ddOne, ddTwo and firstSortDD
            ' visible again, with their labels, only when called with ShowDropDown True.
            ddOne.Visible = False
            ddTwo.Visible = False
            lblAddressToUse.Visible = False
            lblDropDownOne.Visible = False
            lblDropDownTwo.Visible = False
            chkShowHide.Visible = False
            lblShowHide.Visible = False
            firstSortDD.Visible = False
            lblSortddOne.Visible = False
            lblSortBy.Visible = False

            chkEmployee.Visible = False
            lblEmployee.Visible = False
            chkServiceType.Visible = False
            lblServiceType.Visible = False
            chkProject.Visible = False
            lblProject.Visible = False
            chkExpenseType.Visible = False
            lblExpenseType.Visible = False

            imgPreview.Visible = False
            chkAddressToUse.Visible = False
            txtASOFDate.Visible = False
            lblAsOf.Visible = False
            lblDateRange.Visible = False
            drsstart_date_ft.Visible = False
            ddProjectStatus.Visible = False
            lblProjectStatus.Visible = False

            ' The handler is called directly with Nothing arguments. If nothing is selected, the
            ' first root node is selected first. With an empty tree the handler is not called.
            If Not tvStandardReports.SelectedNode Is Nothing Then
                tvStandardReports_SelectedNodeChanged(Nothing, Nothing)
            Else
                If tvStandardReports.Nodes.Count > 0 Then
                    tvStandardReports.Nodes(0).Selected = True
                    tvStandardReports_SelectedNodeChanged(Nothing, Nothing)
                End If
            End If

            ' The security array is fetched only on first load. Postbacks rely on this session
            ' value being present for the index checks below.
            Session("ReportSec") = Security.gf_getSecurity(Security.SecModules.Reports)


        End If

        'Persisting Custom Reports Frame info
        If Page.IsPostBack AndAlso Not IsNothing(Request.Form(postEventSourceID)) Then
            ' The posting control's ID is compared after trimming, and each of the three checks is
            ' tested independently.
            If Request.Form(postEventSourceID).Trim = "btnSaveCustomReport" Then
                fp_SaveCustomReport()
            End If
            If Request.Form(postEventSourceID).Trim = "ddCustomReports" Then
                fp_BindCustomReports()
            End If
            If Request.Form(postEventSourceID).Trim = "tvStandardReports" Then
                'Unselecting any item in Custom Reports
                Me.ViewState("CustomReportSelected") = False
                ' An index of -1 clears the grid selection, so a tree click always leaves no
                ' custom report selected.
                gridCustomReports.SelectedIndex = -1
            End If
        End If


        'If no security then hide and reset
        If Session("ReportSec")(1) = "0" Then
            ' A "0" at index 1 turns off report running: the hidden flag is set to false and the
            ' export choice is hidden.
            hdnRunReport.Value = "false"
            rdbExport.Visible = False
        End If

        If Session("ReportSec")(2) = "0" Then
            ' A "0" at index 2 turns off save and modify through the hidden flag.
            hdnSaveModify.Value = "false"
        End If

        If Session("ReportSec")(3) = "0" Then
            ' A "0" at index 3 clears the flag that shows the shared checkbox.
            hdnShowChkShared.Value = "false"
        End If

        If Session("ReportSec")(4) = "0" Then
            ' A "0" at index 4 blanks the text and value of the "public" entry rather than
            ' removing it, so the item count stays the same.
            If ddCustomReports.Items.FindByValue("public") IsNot Nothing Then
                ddCustomReports.Items.FindByValue("public").Text = ""
                ddCustomReports.Items.FindByValue("public").Value = ""
            End If
        End If


        'Added code to populate Date types and format
        AOCulture.gf_AddDateFormatInfo(Me)

        AOCulture.gf_RemoveFormat(AOCulture.Format.AODate, txtASOFDate)

    End Sub

#Region "Sort options DataTable Routines"

    ''' <summary>
    ''' fp_CreateSortOptionTable
    ''' Create a datatable to hold the sort options.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function fp_CreateSortOptionTable() As DataTable

        ' Creates an empty table with a string SortDesc column and a Boolean SortCheck column,
        ' stored in ViewState on first load.
        Dim dtSortOptionsTable As DataTable

        Dim dtcSortDesc As DataColumn
        dtcSortDesc = New DataColumn("SortDesc", Type.GetType("System.String"))

        Dim dtcSortCheck As DataColumn
        dtcSortCheck = New DataColumn("SortCheck", Type.GetType("System.Boolean"))

        dtSortOptionsTable = New DataTable

        dtSortOptionsTable.Columns.Add(dtcSortDesc)
        dtSortOptionsTable.Columns.Add(dtcSortCheck)

        Return dtSortOptionsTable

    End Function

    ''' <summary>
    ''' fp_CreateDropDownTable
    ''' Create a datatable to hold view state values of the
    ''' dropdown choices to be displayed on the screen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function fp_CreateDropDownTable() As DataTable

        ' Creates a table whose single string column DropDownItem is bound by the fill helpers as
        ' both the text and the value of each list item.
        Dim dtDropDownTable As DataTable

        Dim dtcDropDownItem As DataColumn
        dtcDropDownItem = New DataColumn("DropDownItem", Type.GetType("System.String"))

        dtDropDownTable = New DataTable

        dtDropDownTable.Columns.Add(dtcDropDownItem)

        Return dtDropDownTable

    End Function

    ''' <summary>
    ''' fp_FillddOne
    ''' </summary>
    ''' <param name="arrVals"></param>   
    ''' <remarks></remarks>
    Private Sub fp_FillddOne(ByVal arrVals As String(), Optional ByVal ShowDropDown As Boolean = True)

        Dim dtRow As DataRow
        Dim iterator As Integer
        Dim SelectCommand As String
        ' The same ViewState table is cleared and refilled by all three fill helpers, so each call
        ' replaces what the previous one bound.
        CType(Me.ViewState("dtDropDownTable"), DataTable).Clear()

        ' Single quotes in the report ID are doubled, so an ID containing ' becomes '' inside the
        ' SQL string literal.
        SelectCommand = "SELECT mreports_param07 FROM report" _
                         & " WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

        'Added for Landhandling
        Dim msqlNative As SQLNative
        msqlNative = New SQLNative()
        Dim sqlDR As System.Data.SqlClient.SqlDataReader
        sqlDR = msqlNative.ExecuteSqlReader(SelectCommand)
        ' Read moves to the first row, if there is one. HasRows below then decides whether a
        ' stored value or the default is preselected.
        sqlDR.Read()
        ' The query and Read run even when the list is being hidden. Only the binding differs
        ' between the branches.
        If ShowDropDown Then
            For iterator = 0 To arrVals.Length - 1 Step 1
                dtRow = Me.ViewState("dtDropDownTable").NewRow
                dtRow(0) = arrVals(iterator)
                Me.ViewState("dtDropDownTable").rows.add(dtRow)
            Next

            ddOne.DataSource = Me.ViewState("dtDropDownTable")
            ddOne.DataTextField = "DropDownItem"
            ddOne.DataValueField = "DropDownItem"
            ddOne.DataBind()
            If sqlDR.HasRows Then
                ' If the stored text is not among the bound items, FindByText returns Nothing,
                ' IndexOf gives -1 and the selection is cleared.
                ddOne.SelectedIndex = ddOne.Items.IndexOf(ddOne.Items.FindByText(sqlDR("mreports_param07").ToString()))
            Else
                ' With no matching report row, "Summary" is preselected if present; otherwise
                ' IndexOf yields -1.
                ddOne.SelectedIndex = ddOne.Items.IndexOf(ddOne.Items.FindByText("Summary"))
            End If
            ddOne.Visible = True
            lblDropDownOne.Visible = True
        Else
            ' Clearing the items and binding Nothing leaves an empty, hidden list, so no value
            ' from an earlier report remains.
            ddOne.Items.Clear()
            ddOne.DataSource = Nothing
            ddOne.DataBind()
            ddOne.Visible = False
            lblDropDownOne.Visible = False
        End If
        ' The reader is closed only on this path; an exception above would leave it open.
        If Not sqlDR.IsClosed Then
            sqlDR.Close()
        End If
    End Sub

    ''' <summary>
    ''' fp_FillddTwo
    ''' </summary>
    ''' <param name="arrVals"></param>   
    ''' <remarks></remarks>
    Private Sub fp_FillddTwo(ByVal arrVals As String(), Optional ByVal ShowDropDown As Boolean = True)

        Dim dtRow As DataRow
        Dim iterator As Integer
        Dim SelectCommand As String
        ' This clears the same table ddOne uses, so ddOne must be bound before ddTwo refills it.
        CType(Me.ViewState("dtDropDownTable"), DataTable).Clear()

        SelectCommand = "SELECT mreports_param08 FROM report" _
                       & " WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

        'Added for Landhandling
        Dim msqlNative As SQLNative
        msqlNative = New SQLNative()
        Dim sqlDR As System.Data.SqlClient.SqlDataReader
        sqlDR = msqlNative.ExecuteSqlReader(SelectCommand)
        sqlDR.Read()
        If ShowDropDown Then

            For iterator = 0 To arrVals.Length - 1 Step 1
                dtRow = Me.ViewState("dtDropDownTable").NewRow
                dtRow(0) = arrVals(iterator)
                Me.ViewState("dtDropDownTable").rows.add(dtRow)
            Next

            ddTwo.DataSource = Me.ViewState("dtDropDownTable")
            ddTwo.DataTextField = "DropDownItem"
            ddTwo.DataValueField = "DropDownItem"
            ddTwo.DataBind()
            If sqlDR.HasRows Then
                ddTwo.SelectedIndex = ddTwo.Items.IndexOf(ddTwo.Items.FindByText(sqlDR("mreports_param08").ToString()))
            Else
                ' The default is applied only when "Only Summary Totals" exists. Otherwise the
                ' list keeps the first bound item selected.
                If ddTwo.Items.IndexOf(ddTwo.Items.FindByText("Only Summary Totals")) >= 0 Then
                    ddTwo.SelectedIndex = ddTwo.Items.IndexOf(ddTwo.Items.FindByText("Only Summary Totals"))
                End If
            End If
            ddTwo.DataTextField = "DropDownItem"
            ddTwo.DataValueField = "DropDownItem"
            ddTwo.Visible = True
            lblDropDownTwo.Visible = True
        Else
            ddTwo.Items.Clear()
            ddTwo.DataSource = Nothing
            ddTwo.DataBind()
            ddTwo.Visible = False
            lblDropDownTwo.Visible = False
        End If
        ' Closes the reader once binding is done; the IsClosed check avoids a second close.
        If Not sqlDR.IsClosed Then
            sqlDR.Close()
        End If
    End Sub

    ''' <summary>
    ''' fp_FillddSort
    ''' </summary>
    ''' <param name="arrVals"></param>   
    ''' <remarks></remarks>
    Private Sub fp_FillddSort(ByVal arrVals As String(), Optional ByVal ShowDropDown As Boolean = True)

        Dim dtRow As DataRow
        Dim iterator As Integer
        Dim SelectCommand As String
        ' The shared drop-down table is refilled here as well, replacing whatever ddOne or ddTwo
        ' last bound.
        CType(Me.ViewState("dtDropDownTable"), DataTable).Clear()

        SelectCommand = "SELECT mreports_param01 FROM report" _
                       & " WHERE report_id = '" & Session("Reports_report_id").ToString.Replace("'", "''") & "'"

        'Added for Landhandling
        Dim msqlNative As SQLNative
        msqlNative = New SQLNative()
        Dim sqlDR As System.Data.SqlClient.SqlDataReader
        sqlDR = msqlNative.ExecuteSqlReader(SelectCommand)
        sqlDR.Read()
        If ShowDropDown Then

            For iterator = 0 To arrVals.Length - 1 Step 1
                dtRow = Me.ViewState("dtDropDownTable").NewRow
                dtRow(0) = arrVals(iterator)
                Me.ViewState("dtDropDownTable").rows.add(dtRow)
            Next

            firstSortDD.DataSource = Me.ViewState("dtDropDownTable")
            firstSortDD.DataTextField = "DropDownItem"
            firstSortDD.DataValueField = "DropDownItem"
            firstSortDD.DataBind()
            ' There is no fallback default. Without a report row the first bound item stays
            ' selected, and an unmatched stored value clears the selection.
            If sqlDR.HasRows Then
                firstSortDD.SelectedIndex = firstSortDD.Items.IndexOf(firstSortDD.Items.FindByText(sqlDR("mreports_param01").ToString()))
            End If
            firstSortDD.Visible = True
            lblSortddOne.Visible = True
        Else
            ' Hiding clears the items, so the sort list posts no choice until it is filled again.
            firstSortDD.Items.Clear()
            firstSortDD.DataSource = Nothing
            firstSortDD.DataBind()
            firstSortDD.Visible = False
            lblSortddOne.Visible = False
        End If

        If Not sqlDR.IsClosed Then
            sqlDR.Close()
        End If
    End Sub

#End Region

End Class
