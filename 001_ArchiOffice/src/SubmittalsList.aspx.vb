' Lists submittals in a paged, sortable grid built from one shared SELECT text and join clause,
' with an optional WHERE filter taken from the query string. Page_Load checks the session and, on
' first load only, stores the submittal security array in Session and binds the grid. Later
' postbacks (find, find all, paging, sorting) go back through lf_BindGrid, using the ViewState
' flags "FindAll" and "Find" to rebuild the same result set. Each bind records the listed
' submittal IDs in Session, and the print handler later turns them into a report filter. The last
' sort column and direction are saved per user and reapplied after every bind.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web
Imports System.Web.HttpServerUtility

#End Region

Partial Class SubmittalsList
    Inherits System.Web.UI.Page

#Region "Variables"
    ''' <summary>
    ''' The select list ends with "from ", so callers must append the table name " submittal " and
    ''' then gs_JoinClaus; DISTINCT collapses the extra rows the submittal_contact join produces
    ''' when a submittal has several contacts.
    ''' </summary>
    Public Shared gs_SQL As Object = " select distinct  submittal.created_by_id,submittal.submittal_id,submittal.received_date,submittal.submittal_nr,value_lists_values.description as submittal_type,submittal.clc_event_description,v1.description as SubStatus, " & _
        "  project.project_number,  project.project_name, [user_table].clc_user_Name from "

    ''' <summary>
    ''' The aliases sc1 and v1 are relied on elsewhere: sc1.contact_id by the contact filter in
    ''' lf_BindGrid, v1.description by the SubStatus column of gs_SQL; the two value_lists_values
    ''' joins resolve the type and status descriptions separately.
    ''' </summary>
    Public Shared gs_JoinClaus As Object = " left Outer join submittal_project on submittal_project.submittal_id=submittal.submittal_id " & _
              "left Outer join submittal_contact sc1 on sc1.submittal_id=submittal.submittal_id " & _
              "Left Outer join project on submittal_project.project_id=project.project_id  " & _
                 " Left Outer Join [user_table] on [user_table].user_id=submittal.created_by_id " & _
                        " Left Outer Join value_lists_values  on value_lists_values.vl_values_id=submittal.submittal_type_id " & _
                        " Left Outer Join value_lists_values v1 on v1.vl_values_id=submittal.status_id "
#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When the stored ID does not match the current session, the expiry message is written and
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' Registered on every request that passes the session check, postbacks included.
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)

        If Not Page.IsPostBack Then
            ' security for the submittals
            Session("Submittal") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Submittals)
            lf_BindGrid()
        End If
    End Sub


    ''' <summary>
    ''' Chooses one of four sources: _findAll binds everything and ignores query-string filters;
    ''' pFind runs the quick search on txtFind; with no requestFromSearch parameter the quick-link
    ''' WHERE is applied; otherwise Search.gf_BindGrid is called with False and empty SQL. The saved
    ''' sort order and the record total follow in every case.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)

        Dim lcWhereclaus As String = ""

        ' get the quick search
        ' quick search on project (Link from project Detail view)
        Dim qsProject As Integer = If(Request.QueryString("pid") Is Nothing OrElse Request.QueryString("pid") = "", 0, 1)
        If qsProject Then
            ' Single quotes are doubled so the value stays inside the SQL string literal, e.g.
            ' O'Neil becomes O''Neil.
            lcWhereclaus = " WHERE submittal_project.project_id='" & Replace(Request.QueryString("pid"), "'", "''") & "'"
        End If

        ' quick search on Contact ID (Link from contact Detail view)
        Dim qsContact As Integer = If(Request.QueryString("Contact_Id") Is Nothing OrElse Request.QueryString("Contact_Id") = "", 0, 1)
        If qsContact Then
            ' The filter is assigned, not appended, so when both pid and Contact_Id are present
            ' the contact filter wins: ?pid=7&Contact_Id=3 gives WHERE sc1.contact_id='3'.
            lcWhereclaus = " WHERE sc1.contact_id='" & Replace(Request.QueryString("Contact_Id"), "'", "''") & "'"
        End If

        If _findAll Then
            ' Find all deliberately leaves out lcWhereclaus, so a quick-link filter is dropped.
            Search.gf_BindGrid(Me, GridSubmittalsList, "submittal", True, gs_SQL + " submittal " + gs_JoinClaus, 15)
        Else
            If Me.Page.Request.QueryString("requestFromSearch") Is Nothing And Not pFind Then
                Search.gf_BindGrid(Me, Me.GridSubmittalsList, "submittal", True, gs_SQL + " submittal " + gs_JoinClaus + lcWhereclaus, 15)
            Else
                If pFind Then
                    ' A VB array bound is the upper index, so New String(5) gives six slots, 0
                    ' through 5, one per searched column.
                    Dim QuickSearchFieldList As String() = New String(5) {}
                    QuickSearchFieldList(0) = "user_table.clc_user_Name"
                    QuickSearchFieldList(1) = "submittal.submittal_nr"
                    QuickSearchFieldList(2) = "value_lists_values.description"
                    QuickSearchFieldList(3) = "project.project_number"
                    QuickSearchFieldList(4) = "project.project_name"
                    QuickSearchFieldList(5) = "submittal.clc_event_description"

                    ' The quick search binds the grid directly instead of going through
                    ' Search.gf_BindGrid.
                    Me.GridSubmittalsList.DataSource = gf_QuickSearchTable(gs_SQL + " submittal " + gs_JoinClaus, " submittal", QuickSearchFieldList, Me.txtFind.Text.Trim())
                    Me.GridSubmittalsList.DataBind()
                Else
                    Search.gf_BindGrid(Me, Me.GridSubmittalsList, "submittal", False, String.Empty, 15)
                End If
            End If
        End If

        ' Runs after binding so the saved header CSS class is applied to the grid's columns.
        fp_getGridSortOrder()

        Dim List_count As Single

        ' List_count stays 0 when there is no data source; otherwise the source must be a
        ' DataTable for the CType cast to succeed.
        If Not Me.GridSubmittalsList.DataSource Is Nothing Then
            Dim listTable As New DataTable
            listTable = CType(Me.GridSubmittalsList.DataSource, DataTable)
            List_count = listTable.Rows.Count
        End If
        ' For example, 42 rows emit gf_SetGridTotalRecords('GridSubmittalsList', 42, 25).
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('GridSubmittalsList', " & List_count & ", 25)", True)
    End Sub

    Private Sub GridSubmittalsList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSubmittalsList.DataBinding
        With Me.GridSubmittalsList
            ' Passes the data source, the submittal_id column, the session key "SubmittalIDs" and
            ' a comma separator; lnkPrintSubmittallist_Click builds its IN filter from that same
            ' key.
            TypeHelper.gf_SetSessionListID(.DataSource, "submittal_id", "SubmittalIDs", ",")
        End With
    End Sub

    Private Sub GridSubmittalsList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridSubmittalsList.PageIndexChanging

        ' The new index must be set before rebinding.
        Me.GridSubmittalsList.PageIndex = e.NewPageIndex
        ' Unset ViewState entries compare as False here, so a page with neither flag set falls
        ' back to the default bind.
        lf_BindGrid(Me.ViewState("FindAll") = True, Me.ViewState("Find") = True)

    End Sub


    Private Sub GridSubmittalsList_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridSubmittalsList.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim SubmittalID As String = DirectCast(e.Row.FindControl("hdnsubmittalid"), System.Web.UI.WebControls.HiddenField).Value
            Dim UserID As String = DirectCast(e.Row.FindControl("hdnSubmuserid"), System.Web.UI.WebControls.HiddenField).Value
            ' Element 12 governs viewing your own submittals and element 13 viewing others'; "0"
            ' denies. For example, user 5 on a row created by user 5 with element 12 = "0" gets
            ' the 'View Submittal (Personal)' message instead of the detail window.
            If Session("Submittal")(12) = "0" And Session("gs_user_id") = UserID Then
                DirectCast(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal (Personal)','Submittal');return false;")
            Else
                If Session("Submittal")(13) = "0" And Not Session("gs_user_id") = UserID Then
                    DirectCast(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Submittal (Others)','Submittal');return false;")
                Else
                    DirectCast(e.Row.FindControl("selectedsubmittal"), Image).Attributes.Add("onclick", "window.open('../Project/ProjectSubmittalDetailview.aspx?LogPage=Project&FromList=true&submittalID=" & SubmittalID & "&createUserID=" & UserID & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=666,width=1108,left=80,top=10');")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinds in the current mode to get a fresh DataTable, settles the direction, updates header
    ''' classes, saves the choice, then binds a sorted DataView.
    ''' </summary>
    Protected Sub GridSubmittalsList_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridSubmittalsList.Sorting
        Dim sortGridImg As String

        ' Retaining find all
        If Me.ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            ' Leaving out the first argument keeps _findAll False.
            lf_BindGrid(, Me.ViewState("Find") = True)
        End If

        '
        '# When the user clicks on the link for sorting, we set the direction of sorting
        '# for that particular column. 
        '
        If Not Me.ViewState("sSortDir") Is Nothing AndAlso Me.ViewState("sSortDir").ToString() = "Asc" Then
            Me.ViewState("sSortDir") = "Desc"
        Else
            Me.ViewState("sSortDir") = "Asc"
        End If
        '
        '# Building imageURL and saving sort expression in ViewState
        '
        Me.ViewState("sortBy") = e.SortExpression
        '
        '#Reset all images of Grid Sort Arrows..
        '
        For i As Integer = 1 To Me.GridSubmittalsList.Columns.Count - 1
            If Me.GridSubmittalsList.Columns(i).SortExpression = "" Then Continue For
            '
            '#Setting the Correct Column Heading Image
            '
            If e.SortExpression = Me.GridSubmittalsList.Columns(i).SortExpression Then
                '
                '# If the column being sorted is of datatype numeric give column the following images
                '
                If Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sortGridImg = i & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sSortDir") = "Desc"
                ElseIf Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sortGridImg = i & "|" & "gridHeaderSortDESC"
                    Me.ViewState("sSortDir") = "Desc"
                ElseIf Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderSortASC"
                    sortGridImg = i & "|" & "gridHeaderSortASC"
                    Me.ViewState("sSortDir") = "Asc"
                Else
                    ' Any other class is reset, sortGridImg stays unset and the toggled sSortDir
                    ' is kept.
                    Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                Me.GridSubmittalsList.Columns(i).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next
        ' The saved value has the form "index|cssClass|sortExpression", e.g.
        ' "3|gridHeaderSortDESC|submittal_nr", which fp_getGridSortOrder splits on "|".
        Dim SettingsKey As String = "ListSubmittalListSortOrder|" & Session("gs_user_Id").ToString()
        Dim SettingsValue As String = sortGridImg & "|" & Me.ViewState("sortBy")
        '
        '#Write settings so that it can retain the last sort order.
        '
        gf_WriteSettings("", SettingsKey, SettingsValue)
        ' Get The View for Sorting
        Dim dv As DataView = New DataView(TryCast(Me.GridSubmittalsList.DataSource, DataTable))
        ' For example "submittal_nr Desc".
        dv.Sort = e.SortExpression & " " & Me.ViewState("sSortDir").ToString()
        Me.GridSubmittalsList.DataSource = dv
        Me.GridSubmittalsList.DataBind()
    End Sub


    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        ' The flag is set after binding and persists, so later paging and sorting keep showing all
        ' records.
        lf_BindGrid(True)
        ViewState("FindAll") = True
    End Sub

    Private Sub lnk_return_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnk_return.Click

        'back button from submittals list/search to consultants list
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Server.UrlEncode(Request.QueryString("Contact_id")) & "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlSubmitals")
            'Back button from submittals list/search to project contacts

        ElseIf Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/SubmittalsSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/SubmittalsSearch.aspx?Page=Project")
            End If
        ElseIf Not Request.QueryString("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Server.UrlEncode(Request.QueryString("pid")) & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlSubmitals")

        End If
    End Sub

    Private Sub SubmittalsList_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' HRef values survive postbacks, so the IndexOf checks keep the page parameter from being
        ' appended again on each render; e.g. "SubmittalsSearch.aspx" with page=Project becomes
        ' "SubmittalsSearch.aspx?page=Project".
        Dim ValueToMatch As String = "page=" & Server.UrlEncode(Request.QueryString("page"))
        If Not Request.QueryString("page") Is Nothing Then
            ' alter the find link
            If submittalsListFindLink.HRef.IndexOf(ValueToMatch) = -1 Then
                If submittalsListFindLink.HRef.IndexOf("?") = -1 Then
                    submittalsListFindLink.HRef += "?page=" & Server.UrlEncode(Request.QueryString("Page"))
                Else
                    submittalsListFindLink.HRef += "&page=" & Server.UrlEncode(Request.QueryString("Page"))
                End If
            End If
            ' alter the refind link
            If submittalsListReFindLink.HRef.IndexOf(ValueToMatch) = -1 Then
                If submittalsListReFindLink.HRef.IndexOf("?") = -1 Then
                    submittalsListReFindLink.HRef += "?page=" & Server.UrlEncode(Request.QueryString("Page"))
                Else
                    submittalsListReFindLink.HRef += "&page=" & Server.UrlEncode(Request.QueryString("Page"))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Restores the sort saved by GridSubmittalsList_Sorting; with no saved value sortBy defaults
    ''' to "note_comment", and any exception while parsing leaves the grid unchanged.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            ' Retaining Sort Order
            Dim SettingsValue As String, SettingsKey As String
            Dim msort_asc_img As String
            Dim iColIndex As Integer
            SettingsValue = ""
            SettingsKey = "ListSubmittalListSortOrder|" + Session("gs_user_Id")
            msort_asc_img = gf_GetSettings(SettingsValue, SettingsKey, "", "String")
            If msort_asc_img = "" Then
                Me.ViewState("sortBy") = "note_comment"
                Exit Sub
            End If

            Me.ViewState("sortBy") = msort_asc_img.Split("|"c)(2)
            iColIndex = CInt(msort_asc_img.Split("|"c)(0))
            ' Field 0 is the column index and field 1 the header class written back to that
            ' column.
            Me.GridSubmittalsList.Columns(iColIndex).HeaderStyle.CssClass = msort_asc_img.Split("|"c)(1)
            'get the order from ListSort
        Catch ex As Exception
        End Try
    End Sub


    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' Bind first, then record the mode so paging and sorting repeat the quick search instead
        ' of find all.
        lf_BindGrid(False, True)
        ViewState("FindAll") = False
        ViewState("Find") = True
    End Sub

    Private Sub lnkPrintSubmittallist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSubmittallist.Click
        Try

            Dim ls_filter As String
            Dim ls_calledfrom As String
            Dim ls_SQL As String
            Dim lsSessionName As String

            ls_calledfrom = "Submittal List"

            ' For example, SubmittalIDs "1,4,9" gives "SUBMITTALID IN (1,4,9)", so the report
            ' covers the rows last bound in the grid.
            ls_filter = "SUBMITTALID IN (" & Session("SubmittalIDs") & ")"
            lsSessionName = "ReportDocument_" & ls_calledfrom
            Dim ls_Filename As String = ""
            ' The report window opens only when PrintReport returns an empty string and the
            ' session entry it is read from exists.
            If report.PrintReport(ls_calledfrom, CShort(0), ls_SQL, Nothing, Nothing, Nothing, Nothing, ls_filter, ls_Filename) = String.Empty Then
                If Not Session(lsSessionName) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(lsSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
