Imports System
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.HtmlControls.HtmlControl
Imports mdlGlobalDeclarations
Imports mdlGlobalProcs
Imports mdlGlobalFunctions

Public Class DrawingList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Query head shared by every bind in this page; it ends with "from " so callers append the
    ''' table name and gs_JoinClaus. In SQL Server, style 100 ends with the time of day, so the last
    ''' seven characters give create_Time, for example "10:30AM".
    ''' </summary>
    Public Shared gs_SQL = "select distinct Drawing.drawing_id,Project.project_id,Drawing.create_date," & _
    "right(convert(varchar,Drawing.create_date,100),7) as create_Time,Drawing.created_by_id, [user_table].clc_user_Name ," & _
    "Project.project_number,Project.project_name,Drawing.drawing_nr, Drawing.title,Drawing.date_issued from "

    ''' <summary>
    ''' The DC alias is what the Contact_Id filter in lf_BindGrid refers to. No DC column is
    ''' selected, so the DISTINCT in gs_SQL collapses the rows repeated when a drawing has several
    ''' contacts.
    ''' </summary>
    Public Shared gs_JoinClaus = " LEFT JOIN Drawing_Project  on Drawing_Project.drawing_id=DRAWING.DRAWING_id" & _
                                " LEFT JOIN project ON Drawing_Project.project_id = project.project_id " & _
                                " LEFT JOIN Drawing_Contact DC ON  DC.drawing_id=DRAWING.DRAWING_id " & _
                                " Left Outer Join [user_table] on [user_table].user_id=DRAWING.created_by_id "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session gets the timeout
        ' message, and Response.End stops the rest of the page from running.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' These hidden fields are registered on every request, postbacks included.
        Call JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not IsPostBack Then
            ' Drawing security flags are read once per first load and kept in session;
            ' grddring_RowDataBound checks entries 10 and 11 of them for each row.
            Session("DrawingSec") = LorleNia.Security.gf_getSecurity(LorleNia.Security.SecModules.Drawings)
            lf_BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' _findAll lists every drawing, pFind runs the quick search on txtFind, and with neither set
    ''' the page filters by pid or Contact_Id unless it came from a search. It then restores the
    ''' saved header style and sends the row count to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)
        Dim ls_WhereClause As String = ""
        Dim li_ProjectJoin As Integer
        Dim total As Single
        If Request.QueryString("pid") Is Nothing OrElse Request.QueryString("pid").ToString() = "" Then
            li_ProjectJoin = 0
        Else
            li_ProjectJoin = 1
        End If
        ' The contact filter below is assigned after this one and replaces it, so when both pid
        ' and Contact_Id are given only the contact filter applies.
        If li_ProjectJoin <> 0 Then 'Found from project 
            ls_WhereClause = " WHERE drawing_project.project_id='" & Replace(Request.QueryString("pid"), "'", "''") & "'"
        End If

        Dim li_ContactJoin As Integer
        If Request.QueryString("Contact_Id") Is Nothing OrElse Request.QueryString("Contact_Id").ToString() = "" Then
            li_ContactJoin = 0
        Else
            li_ContactJoin = 1
        End If
        If li_ContactJoin <> 0 Then 'Found from contact 
            ls_WhereClause = " WHERE DC.contact_id='" & Replace(Request.QueryString("Contact_Id"), "'", "''") & "'"
        End If
        ' Branch order matters: Find All wins over the quick search, and a request carrying
        ' requestFromSearch without pFind falls to the last branch.
        If _findAll Then
            'find all
            Call Search.gf_BindGrid(Me, grddring, "Drawing", True, gs_SQL & " Drawing " & gs_JoinClaus, 15)
        ElseIf Me.Page.Request.QueryString("requestFromSearch") Is Nothing And pFind = False Then
            'find all
            Call Search.gf_BindGrid(Me, grddring, "Drawing", True, gs_SQL & " Drawing " & gs_JoinClaus & ls_WhereClause, 15)
        ElseIf pFind = True Then
            ' The quick search looks in these five columns, matching the qualified names that
            ' gs_SQL and gs_JoinClaus produce.
            Dim FindFieldList() As String = {"user_table.clc_user_Name", "Project.project_number", "Project.project_name", "Drawing.drawing_nr", "Drawing.title"}
            grddring.DataSource = mdlGlobalFunctions.gf_QuickSearchTable(gs_SQL & " Drawing " & gs_JoinClaus, " Drawing", FindFieldList, txtFind.Text.Trim())
            grddring.DataBind()
        Else
            Call Search.gf_BindGrid(Me, grddring, "Drawing", False, String.Empty, 15)
        End If
        ' The saved sort is read after each bind so the header CSS class and ViewState("sortBy")
        ' are set again whatever branch ran.
        fp_getGridSortOrder()
        ' total stays 0 when no data source was set, and the client script then receives 0.
        If grddring.DataSource IsNot Nothing Then
            Dim dtcheck As DataTable
            dtcheck = New DataTable
            dtcheck = grddring.DataSource
            total = dtcheck.Rows.Count
        End If

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grddring', " & total & ", 25)", True)

    End Sub
    Private Sub grddring_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grddring.DataBinding
        ' Each bind stores the bound drawing_id values in Session("DrawingIDs") as a comma list,
        ' for example "4,9,12". lnkPrintDrawinglist_Click reads this list back.
        Call TypeHelper.gf_SetSessionListID(grddring.DataSource, "drawing_id", "DrawingIDs", ",")
    End Sub
    Private Sub grddring_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grddring.PageIndexChanging
        grddring.PageIndex = e.NewPageIndex
        ' A ViewState entry that was never set compares as False, so paging repeats whichever mode
        ' cmdFind_Click or lnkbtnFindAll_Click last recorded.
        lf_BindGrid(ViewState("FindAll") = True, ViewState("Find") = True)
    End Sub
    Private Sub grddring_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grddring.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim lnkbtn As ImageButton
            Dim li_drawingId As String

            li_drawingId = CType(e.Row.FindControl("hdndrwid"), HiddenField).Value
            ' In VB And binds tighter than Or, so this reads: (flag 10 is "0" and the row's
            ' creator is the current user) or (flag 11 is "0" and the creator is someone else).
            If Session("DrawingSec")(10) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnuserid"), HiddenField).Value Or
                Session("DrawingSec")(11) = "0" And Session("gs_user_id") <> CType(e.Row.FindControl("hdnuserid"), HiddenField).Value Then
                If Session("DrawingSec")(10) = "0" Then

                    lnkbtn = e.Row.FindControl("cmd_copyitem")
                    lnkbtn.Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawings (Personal)','Drawings');return false;")
                Else

                    lnkbtn = e.Row.FindControl("cmd_copyitem")
                    lnkbtn.Attributes.Add("onclick", "javascript: ShowSecurityMessage('View Drawing (Others)','Drawings');return false;")
                End If
            Else
                ' Project_ID comes from the text of the row's first cell, and the creator ID is
                ' passed along with the drawing ID.
                CType(e.Row.FindControl("cmd_copyitem"), ImageButton).Attributes.Add("onclick", "window.open('../Project/ProjectDrawingDetailView.aspx?LogPage=Project&FromList=true&drawingID=" & li_drawingId & "&Project_ID=" + e.Row.Cells(0).Text & "&createUserID=" & CType(e.Row.FindControl("hdnuserid"), HiddenField).Value & "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")

            End If
        End If
    End Sub
    Private Sub grddring_RowDeleted(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeletedEventArgs) Handles grddring.RowDeleted

    End Sub
    Protected Sub grddring_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grddring.Sorting

        ' Rebinding first puts a fresh result into grddring.DataSource, which the DataView at the
        ' end of this method sorts.
        If ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid(, ViewState("Find") = True) 'find others
        End If

        Dim sortColumn As String
        Dim direction As Integer
        ' Sortgrid toggles on every sort click: a stored "desc" becomes "Asc", and anything else,
        ' including no value on the first click, becomes "desc".
        If ViewState("Sortgrid") IsNot Nothing AndAlso ViewState("Sortgrid").ToString() = "desc" Then
            direction = 1
        Else
            direction = 0
        End If
        If direction Then
            ViewState("Sortgrid") = "Asc"
        Else
            ViewState("Sortgrid") = "desc"
        End If

        ViewState("sortBy") = e.SortExpression
        ' Column 0 is skipped. The clicked column's header cycles NoSort to DESC, ASC to DESC, and
        ' DESC to ASC, and every other sortable column is reset to NoSort.
        For li_col = 1 To grddring.Columns.Count - 1
            If grddring.Columns(li_col).SortExpression = "" Then
            ElseIf e.SortExpression = grddring.Columns(li_col).SortExpression Then
                If grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sortColumn = li_col & "|" & "gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sortColumn = li_col & "|" & "gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderSortASC"
                    sortColumn = li_col & "|" & "gridHeaderSortASC"
                    ViewState("sSortDir") = "Asc"
                Else
                    grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If

            Else
                grddring.Columns(li_col).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        ' The setting is stored per user as "column|class|sortBy", for example
        ' "3|gridHeaderSortDESC|title". fp_getGridSortOrder splits it back on "|".
        Dim gs_Key As String = "ListDrawingListSortOrder|" & Session("gs_user_Id").ToString()
        Dim gs_Value As String = sortColumn & "|" & ViewState("sortBy")
        Call gf_WriteSettings("", gs_Key, gs_Value)

        ' Sorting reads only Sortgrid, not the header class chosen above, so the two can disagree.
        Dim dt As DataTable = TryCast(grddring.DataSource, DataTable)
        Dim dataView As DataView = New DataView(dt)
        dataView.Sort = e.SortExpression & " " & ViewState("Sortgrid").ToString()
        grddring.DataSource = dataView
        grddring.DataBind()
    End Sub
    Private Sub lnkbtnFindAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click

        Call lf_BindGrid(True)
        ' The mode is stored after binding so later paging and sorting rebind the full list.
        ViewState("FindAll") = True
    End Sub
    Private Sub lnk_return_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnk_return.Click

        ' The checks run in order of precedence: a Contact_id returns to the contact page, then a
        ' search origin returns to the drawing search, then a pid returns to the project. With
        ' none of these present, no redirect is made.
        If Request.QueryString("Contact_id") IsNot Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Server.UrlEncode(Request.QueryString("Contact_id")) & "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlDrawing")
        ElseIf Request.QueryString("requestFromSearch") IsNot Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/DrawingSearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/DrawingSearch.aspx?Page=Project")
            End If
        ElseIf Request.QueryString("pid") IsNot Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Server.UrlEncode(Request.QueryString("pid")) & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlDrawing")
        End If
    End Sub


    ''' <summary>
    ''' The incoming page value is carried onto both find links, joined with "?" or "&amp;"
    ''' depending on whether the link already has a query string. For example, "DrawingSearch.aspx"
    ''' with page=Contact becomes "DrawingSearch.aspx?page=Contact".
    ''' </summary>
    Private Sub DrawingList_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Dim ls_PageValue As String = Server.UrlEncode(Request.QueryString("page"))
        Dim ls_ParameterToCheck As String = "page=" & ls_PageValue
        If Request.QueryString("page") IsNot Nothing Then
            ' The IndexOf check stops the parameter from being appended a second time when the
            ' handler runs again on a postback.
            If drawingListFindLink.HRef.IndexOf(ls_ParameterToCheck) = -1 Then
                If drawingListFindLink.HRef.IndexOf("?") = -1 Then
                    drawingListFindLink.HRef += "?page=" & ls_PageValue
                Else
                    drawingListFindLink.HRef += "&page=" & ls_PageValue
                End If
            End If
            If drawingListReFindLink.HRef.IndexOf(ls_ParameterToCheck) = -1 Then
                If drawingListReFindLink.HRef.IndexOf("?") = -1 Then
                    drawingListReFindLink.HRef += "?page=" & ls_PageValue
                Else
                    drawingListReFindLink.HRef += "&page=" & ls_PageValue
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' This reads back the per-user setting written by grddring_Sorting. Part 0 selects the column,
    ''' part 1 is that column's header class, and part 2 becomes ViewState("sortBy"). With no saved
    ''' setting the sort defaults to "title".
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Dim lstr_GridSortSetting As String
        Dim lstr_GridSortCol As Integer
        ' Exceptions are caught here, so a stored setting with too few parts or a column number
        ' outside the grid leaves the page loading without the saved header style.
        Try
            Dim gs_AppName As String = ""
            Dim gs_Key As String = "ListDrawingListSortOrder|" + Session("gs_user_Id")
            lstr_GridSortSetting = gf_GetSettings(gs_AppName, gs_Key, "", "String")
            If lstr_GridSortSetting = "" Then
                ViewState("sortBy") = "title"
            Else
                ViewState("sortBy") = lstr_GridSortSetting.Split("|")(2)
                lstr_GridSortCol = lstr_GridSortSetting.Split("|")(0)
                grddring.Columns(lstr_GridSortCol).HeaderStyle.CssClass = lstr_GridSortSetting.Split("|")(1)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' pFind=True binds through the quick search. The flags are stored after binding so paging
        ' and sorting stay in Find mode.
        Call lf_BindGrid(False, True)
        ViewState("FindAll") = False
        ViewState("Find") = True
    End Sub
    Private Sub lnkPrintDrawinglist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintDrawinglist.Click
        Dim strCriteria As String
        Dim strParameter As String
        Dim strSessName As String
        Dim error_message As String

        Try
            strParameter = "Drawing Register"
            ' The report is limited to the drawing IDs held in Session("DrawingIDs") by
            ' grddring_DataBinding, so it covers the rows bound most recently.
            strCriteria = "DRAWINGID IN (" & Session("DrawingIDs") & ")"
            strSessName = "ReportDocument_" & strParameter
            ' An empty return from PrintReport is taken as success. The window then opens only if
            ' the report was stored in session under strSessName, which is passed to ReportCenter
            ' so it can find it.
            If report.PrintReport(strParameter, 0, error_message, Nothing, Nothing, Nothing, False, strCriteria, "") = String.Empty Then
                If Session(strSessName) IsNot Nothing Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open('../Main/ReportCenter.aspx?LoadApp=CONTEXTREPORT&SessionName=" & Server.UrlEncode(strSessName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
