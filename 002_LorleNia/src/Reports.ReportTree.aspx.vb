Imports System.Data
Imports System.Data.SqlClient

Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.ListControl

Imports System.Security
Imports System.Security.Cryptography
Imports System.IO
Imports System.Web.Script.Serialization
Imports jayrock.json.conversion
Imports System.ComponentModel

Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared


Partial Public Class Reports
	Inherits System.Web.UI.Page

       ''' <summary>
       ''' Chooses the sort choices from the report's display name and passes the same category list
       ''' to both fp_FillddSort, which shows firstSortDD and preselects the saved mreports_param01
       ''' text, and fp_FillMultiSelectOptions. The function declares no return type or value, so
       ''' callers get Nothing.
       ''' </summary>
       Private Function fp_SelectSort()

           Dim lsReportName As String = ""
           ' All three arrays start as Nothing. In Case Else they are passed on still Nothing,
           ' which fp_FillddSort tolerates because with ShowDropDown False it never reads arrVals.
           Dim larCategories() As String = Nothing
           Dim larCategoryWidths() As Integer = Nothing
           Dim larDefaultCategoryValues() As String = Nothing

           ' A custom report takes its options from its parent report. Page_Load resets this flag
           ' to False on every request, and also when the tree raises the postback.
           If Me.ViewState("CustomReportSelected") = True Then
               ' Use parent report
               lsReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
           Else
               lsReportName = report.GetReportName(Session("Reports_report_id").ToString)
           End If

           ' Matching is on the exact display name, so a name listed in no case falls to Case
           ' Else, which hides the sort list.
           Select Case lsReportName

               ' BILLING REPORTS

               Case "Billing Summary", "Project Billing Summary", _
                   "Accounts Receivable Report", _
                   "Accounts Receivable Detail", _
                   "Accounts Receivable 8 Steps"
                   ' For "Billing Summary" the sort list gets these six entries. A saved param01
                   ' of "Client" preselects the fifth, and a saved text that matches none leaves
                   ' nothing selected.
                   larCategories = New String() {"Project No", "Project Name", "Project Type", "Principal", "Client", "Project Leader"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               Case "Detail Bill Report", "Payments", "Transactions"
                   larCategories = New String() {"None", "Date"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               Case "Retainer Report"
                   larCategories = New String() {"Principal", "Project Leader"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               ' NOTES REPORTS

               Case "Note List"
                   larCategories = New String() {"Client", "Project No", "Project Name", "Note Type"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               ' PROFITABILITY - BUDGET

               Case "Budget Hours", "Budget vs Actual", "Budgeted vs Invoiced", _
                   "Profitability - Accrued", "Profitability - Cash", "Profitability - Accrued With Expenses", "Profitability - Cash With Expenses", _
                   "Revenue Forecast"
                   larCategories = New String() {"Principal", "Project Type", "Project Leader"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               ' PROJECT SETUP - PROJECT SETUP

               Case "Email List"
                   larCategories = New String() {"Project No", "Project Name", "From", "Date Received", "Client"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               Case "Project List", "Project List with Phases & Codes"
                   ' Set up category list
                   larCategories = {"Project No", "Project Name", "Project Type", "Principal", "Project Leader", "Client"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               Case "Submittal List"
                   larCategories = {"Project No", "Project Name", "Project Leader", "Responsible", "Client"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               ' SLIP REPORTS - SLIP REPORTS

               Case "Expense Card Report", "Project Slip Report", _
                   "Periodic Totals", _
                   "Slip Report", "Slip Report with Cost", _
                   "Time Card Profitability Report", "Time Card Report", _
                   "Slip Report with Notes"
                   ' Slip reports use the multi-select list instead of the single sort. Defaults
                   ' "Project Name" and "Project No" go to it with the list shown, while
                   ' firstSortDD is emptied and hidden.
                   larCategories = New String() {
                       "Employee", "Role"}
                   larDefaultCategoryValues = New String() {
                       "Project Name", "Project No"}
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, True)
                   fp_FillddSort(larCategories, False)

               ' MISCELLANEOUS

               Case "Avery 5160", "Avery 5161", _
                   "Avery 5162", _
                   "Avery 5164", _
                   "Avery 5660", _
                   "Contact List"
                   larCategories = {"Company Name", "Contact Name", "City", "State", "Zip"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)
               ' CONTACT BOOK
               Case "Address Book"
                   larCategories = {"Last Name", "First Name", "Company Name"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               Case "Contact Bills List", "Contact Transactions List", _
                   "Document Thumbnails (3 column)", "Document Thumbnails (2 column)", "Document Thumbnails (1 column)", "Document List", _
                   "Document List"
                   larCategories = {"Project Name", "Project No", "Contact"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)
               Case "Task Report"
                   larCategories = {"Project Name", "Employee"}
                   fp_FillddSort(larCategories, True)
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)

               ' No matching name hides both lists.
               Case Else
                   fp_FillMultiSelectOptions(larCategories, larDefaultCategoryValues, False)
                   fp_FillddSort(larCategories, False)

           End Select

       End Function

       ''' <summary>
       ''' Reads mreports_param09 for the current report as a comma list of up to three integers and
       ''' hands them to fp_FillAddressToUseGrid. They pair by position with Billing, Mailing and
       ''' Directory. Only the address and contact reports show the grid.
       ''' </summary>
       Private Function fp_SelectAddressToUse()

           Dim lsSQL As String
           Dim lsReportName As String
           Dim larAddressCategories() As String
           Dim larPamsNum As String()
           Dim lPam9() As Integer

           lsSQL = "SELECT report_id, mreports_param09 FROM report WHERE report_id = '" _
               & fp_SqlText(Session.Item("Reports_report_id").ToString) & "'"

           ' Read the record
           Dim LocalSQL As New SQLNative
           Dim SqlDR As SqlDataReader = LocalSQL.ExecuteSqlReader(lsSQL)
           ' The Finally closes the reader however the Select ends, including when a conversion
           ' below fails.
           Try
           SqlDR.Read()

           If Me.ViewState("CustomReportSelected") = True Then
               ' Use parent report
               lsReportName = report.GetReportName(Session("Reports_Parent_report_id").ToString)
           Else
               lsReportName = report.GetReportName(Session("Reports_report_id").ToString)
           End If

           Select Case lsReportName

               Case "Avery 5160", "Avery 5161", _
                   "Avery 5162", _
                   "Avery 5164", _
                   "Avery 5660", _
                   "Address Book", "Contact List"
                   larAddressCategories = New String() {"Billing", "Mailing", "Directory"}
                   ' A saved value of "1,0,1" splits into three parts and becomes lPam9 {1,0,1}.
                   ' The string parts are converted to Integer implicitly.
                   larPamsNum = SqlDR.Item("mreports_param09").ToString.Split(",")
                   ' Positions without a saved part stay 0, so a saved "1" gives {1,0,0}.
                   lPam9 = New Integer() {0, 0, 0}

                   If Not (larPamsNum Is Nothing) AndAlso larPamsNum(0).Trim <> "" Then
                       If larPamsNum.Length >= 1 Then lPam9(0) = larPamsNum(0)
                       If larPamsNum.Length >= 2 Then lPam9(1) = larPamsNum(1)
                       If larPamsNum.Length >= 3 Then lPam9(2) = larPamsNum(2)
                   Else
                       ' A blank saved value defaults to Mailing only, {0,1,0}.
                       lPam9 = New Integer() {0, 1, 0}
                   End If

                   fp_FillAddressToUseGrid(larAddressCategories, lPam9, True)

               ' Here larAddressCategories and lPam9 were never assigned, so Nothing goes in with
               ' the grid hidden.
               Case Else
                   fp_FillAddressToUseGrid(larAddressCategories, lPam9, False)

           End Select

           Finally
           If SqlDR.IsClosed = False Then
               SqlDR.Close()
           End If
           End Try

       End Function

       ''' <summary>
       ''' Hides the show/hide checkbox, then shows it with a report-specific label when the session
       ''' report id is one of the listed ids. Every case that shows it also sets it checked, so
       ''' each call resets it to checked.
       ''' </summary>
       Private Function fp_ChangeCheckBoxlbl(Optional ByVal pShowOutstanding As String = "00000000-0000-0000-0000-000000000000")

           lblShowHide.Visible = False
           chkShowHide.Visible = False

           Select Case Session.Item("Reports_report_id")

               Case "00000017-0000-0000-0000-000000000000", "00000016-0000-0000-0000-000000000000" ' Project Summary Report, Accounts Receivable 8 Steps
                   lblShowHide.Text = "Show Additional Services"
                   lblShowHide.Visible = True
                   chkShowHide.Visible = True
                   chkShowHide.Checked = True

               Case "00000001-0000-0000-0000-000000000000", "00000008-0000-0000-0000-000000000000", "00000113-0000-0000-0000-000000000000", "00000114-0000-0000-0000-000000000000" ' Billing Summary, Project Billing Summary, Accounts Receivable Report, Accounts Receivable Detail
                   lblShowHide.Text = "Show Outstanding Only"
                   lblShowHide.Visible = True
                   chkShowHide.Visible = True
                   chkShowHide.Checked = True

               Case "00000122-0000-0000-0000-000000000000" ' Periodic Totals 
                   lblShowHide.Text = "Show Quarterly"
                   lblShowHide.Visible = True
                   chkShowHide.Visible = True
                   chkShowHide.Checked = True

           End Select

           ' This check runs after the Select, so the optional id can switch on "Show Outstanding
           ' Only" even when the session report id matched no case. It can also replace a label
           ' set above, such as "Show Quarterly".
           If pShowOutstanding = "00000001-0000-0000-0000-000000000000" Or _
           pShowOutstanding = "00000008-0000-0000-0000-000000000000" Or _
           pShowOutstanding = "00000113-0000-0000-0000-000000000000" Or _
           pShowOutstanding = "00000114-0000-0000-0000-000000000000" Then

               lblShowHide.Text = "Show Outstanding Only"
               lblShowHide.Visible = True
               chkShowHide.Visible = True
               chkShowHide.Checked = True

           End If

       End Function

       ''' <summary>
       ''' Lists the custom reports whose parent is the selected tree node, filtered by the private,
       ''' public or all choice in ddCustomReports. Page_Load calls it when ddCustomReports raises
       ''' the postback. With no node selected it returns and leaves the grid as it was.
       ''' </summary>
       Protected Sub fp_BindCustomReports()

           Dim lsSQL As String

           ' Without this check the query below would read SelectedNode.Value from Nothing.
           If tvStandardReports.SelectedNode Is Nothing Then Exit Sub

           lsSQL = "SELECT report.report_id, name, output_format,foundset_size,foundset_use FROM report " _
               & "WHERE report.parent_id = '" & fp_SqlText(tvStandardReports.SelectedNode.Value) & "' "

           ' Filter on those that include a sql_query
           lsSQL &= "AND (SELECT (CASE WHEN sql_query IS NULL THEN NULL ELSE 'X' END) " _
               & "FROM report WHERE report_id='" & fp_SqlText(tvStandardReports.SelectedNode.Value) & "') IS NOT NULL "

           ' Filter on advanced (security) and selected report
           If ddCustomReports.SelectedValue = "private" Then

               ' Show private
               lsSQL &= "AND (report.flag_public IS NULL OR report.flag_public = 0) "

               ' Show enterprise
               lsSQL += "AND report.ol_client_id = " & Session.Item("gs_ol_client") _
                   & " AND report.user_id = '" & fp_SqlText(Session.Item("gs_user_id")) & "' "

               ' Group by whether shared
               lsSQL &= "ORDER BY report.name ASC;"

           ElseIf ddCustomReports.SelectedValue = "public" Then

               ' Show public
               lsSQL &= "AND report.flag_public = 1 "

               ' Show enterprise
               lsSQL += "AND report.ol_client_id = " & Session.Item("gs_ol_client") _
                   & " AND report.user_id IS NOT NULL "

               ' Do not group by whether shared. All are shared by definition
               lsSQL &= "ORDER BY report.name ASC;"

           ElseIf ddCustomReports.SelectedValue = "all" Then

               ' Show enterprise
               lsSQL += "AND report.ol_client_id = " & Session.Item("gs_ol_client") & " "

               ' And all reports the user has created or is shared
               lsSQL &= "AND "

               ' Either shared or user has created the report
               lsSQL &= "((report.flag_public = 1 "
               lsSQL &= "AND report.user_id IS NOT NULL) "
               lsSQL += "OR report.user_id = '" & fp_SqlText(Session.Item("gs_user_id")) & "') "

               ' Group sort by whether shared
               lsSQL &= "ORDER BY report.name ASC;"

               'Catch All Section, keeps report_query1 from throwing errors.
           Else
               ' The always-false condition keeps the query valid but returns no rows. This
               ' happens for any other value, such as the blank value Page_Load gives the "public"
               ' item when permission 4 is "0".
               lsSQL &= "AND 1=2 "
           End If

           ' Stored so gridCustomReports_DeleteCommand can rebind with exactly the same filter
           ' after a delete.
           Me.ViewState.Item("strCustomRptGrdSQL") = lsSQL

           gridCustomReports.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), lsSQL)
           gridCustomReports.DataBind()

           ' The grid keeps a selected row only while a custom report is flagged as selected.
           If Me.ViewState("CustomReportSelected") = False Then gridCustomReports.SelectedIndex = -1

       End Sub

       ''' <summary>
       ''' Root nodes are named reports with no parent and IsCustom not 2. Heading is 1 for a row
       ''' without sql_query, a folder, and 2 for a runnable report, and childnodecount decides
       ''' whether to recurse.
       ''' </summary>
       Private Sub fp_PopulateRootLevel()
           'Populate the root level nodes
           Dim dt As DataTable
           Dim ls_sql As String
           ls_sql = "SELECT report_id,name,(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) childnodecount, CASE WHEN sql_query IS NULL then 1 ELSE 2 END as Heading FROM report R WHERE parent_id IS NULL AND name is not null AND ISNULL(IsCustom, 0)<>2"
           dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)
           ' With bIsSub False, the AndAlso in fp_PopulateNodes never reads IsAllowed, a column
           ' this root query does not return.
           fp_PopulateNodes(dt, tvStandardReports.Nodes, False)
       End Sub

       ''' <summary>
       ''' Works in recursion with fp_PopulateSubLevel: each heading node that has children loads
       ''' them, and they come back here with bIsSub True, so the whole tree is built in one pass.
       ''' Node values are report ids, so value paths are ids joined by "/".
       ''' </summary>
       Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection, ByVal bIsSub As Boolean)
           'Populate all the child nodes
           Dim dr As DataRow
           For Each dr In dt.Rows
               Dim tn As New TreeNode
               tn.Text = dr("name").ToString
               tn.Value = dr("report_id").ToString
               tn.SelectAction = TreeNodeSelectAction.SelectExpand

               If Session.Item("Mode").ToString.ToUpper = "HOST" Then
                   ' In HOST mode these report ids are left out, together with everything under
                   ' them. The test is a substring search in the listed text.
                   If "00000081-0000-0000-0000-000000000000, 00000019-0000-0000-0000-000000000000, 0000000f-0000-0000-0000-000000000000".Contains(tn.Value) Then
                       Continue For
                   End If
               End If

               'ONLY SHOW CERTAIN NODE
               If bIsSub AndAlso dr("IsAllowed") = 0 And dr("Heading") = 2 Then
                   Continue For
               Else
                   nodes.Add(tn)
                   ' Only headings recurse, so children of a runnable report are never loaded.
                   If CInt(dr("childnodecount")) > 0 And CInt(dr("Heading")) = 1 Then fp_PopulateSubLevel(tn.Value, tn)
               End If

           Next
       End Sub

       ''' <summary>
       ''' Selects the tree node at a value path. When pIsParent is False, it first expands each
       ''' ancestor: for "A/B/C" it expands "A" and then "A/B", as lar(0) grows by one segment per
       ''' pass, and then selects "A/B/C".
       ''' </summary>
       Public Sub fp_SelectNode(lsValuePath As String, Optional ByVal pIsParent As Boolean = True)
           If Not (pIsParent) Then
               'get the path array
               Dim lar As String() = lsValuePath.Split("/")
               'loop through the path and expand each node 

               For i = 0 To lar.Length - 2
                   tvStandardReports.FindNode(lar(0)).Expand()
                   lar(0) = lar(0) & "/" & lar(i + 1)
               Next

           End If
           Dim node As TreeNode = tvStandardReports.FindNode(lsValuePath)
           ' Precondition: the path must exist, because FindNode returns Nothing otherwise.
           node.Selected = True
       End Sub

       ''' <summary>
       ''' Loads the children of pParent_id through inner joins on the current user's
       ''' user_security_report rows, so only reports with a row for this user come back. Non-system
       ''' custom reports show their title instead of their name.
       ''' </summary>
       Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
           'Populate sublevel nodes
           Dim dt As DataTable
           Dim ls_sql As String

           ls_sql = "select r.report_id, Case WHEN flag_system=0 AND IsCustom =1 THEN r.title else r.name END AS name," _
               & "(SELECT COUNT(*) FROM report WHERE parent_id=R.report_id) childnodecount, " _
               & "CASE WHEN sql_query IS NULL then 1 ELSE 2 END as Heading, " _
               & "ISnull(usg.is_allowed, 0) AS IsAllowed from user_table u" _
               & " inner join [security_group] sg on u.security_group_id=sg.security_group_id" _
               & " inner join [user_security_report] usg on u.user_id=usg.user_id" _
               & " inner join report r on usg.report_id=r.report_id" _
               & " where parent_id='" & fp_SqlText(pParent_id) & "' AND u.user_id= '" & fp_SqlText(HttpContext.Current.Session.Item("gs_user_id")) & "' Order By name;"

           dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), ls_sql)

           If HttpContext.Current.Session.Item("Mode") = "HOST" Then
               ' dt.Select returns a separate array, so rows can be deleted while looping. In HOST
               ' mode, names starting with "LABELS AND ENVELOPES" in any case are removed.
               For Each r As DataRow In dt.Select
                   If r(1).ToString.ToUpper.StartsWith("LABELS AND ENVELOPES") Then r.Delete()
               Next
               ' AcceptChanges drops the deleted rows from dt.Rows, so fp_PopulateNodes never
               ' meets them.
               dt.AcceptChanges()
           End If

           fp_PopulateNodes(dt, pParentNode.ChildNodes, True)

       End Sub

       ''' <summary>
       ''' Makes a value fit inside a quoted SQL literal, for example O'Neil becomes O''Neil.
       ''' </summary>
       Private Function fp_SqlText(ByVal pValue As Object) As String
           ' Double single quotes for use inside a quoted SQL literal
           Return Convert.ToString(pValue).Replace("'", "''")
       End Function

       Private Sub gridCustomReports_DeleteCommand(source As Object, e As DataGridCommandEventArgs) Handles gridCustomReports.DeleteCommand

           'Get RID
           Dim rID As String = e.Item.Cells(0).Text

           'Delete It
           Dim rRpt As New report
           ' The grid's first cell holds the report id; text that is not a GUID makes Guid.Parse
           ' throw before anything is deleted.
           rRpt.Delete_report(System.Guid.Parse(rID))

           'Rebind
           gridCustomReports.DataSource = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), Me.ViewState.Item("strCustomRptGrdSQL"))
           ' Rebinding reuses the SQL that fp_BindCustomReports stored, so the grid keeps its
           ' current filter.
           gridCustomReports.DataBind()

           'Reset
           Session.Item("Reports_report_id") = tvStandardReports.SelectedNode.Value
           ' The current report falls back to the selected tree node so the deleted report is no
           ' longer current. This needs a selected node.
           lblReportName.Text = report.GetReportName(Session.Item("Reports_report_id").ToString)

       End Sub

   End Class
