Imports ArchiOffice
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports TimeLockRegLic
Imports System.Web.UI.ScriptManager
Imports System.Security.Permissions


Namespace Global.ElriTec
''' <summary>
''' Lists RFIs in a grid. The page, the column sort and the Find and Find All buttons all rebuild
''' the grid through lf_BindGrid, and ViewState flags remember which query is active so that paging
''' and sorting reuse it.
''' </summary>
Public Class RFIList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Select list that ends in "from". Callers append " Rfi ", then gs_JoinClaus, then an optional
    ''' WHERE, giving "... from  Rfi  left outer join rfi_project ... WHERE
    ''' rfi_project.project_id='7'".
    ''' </summary>
    Public Shared gs_SQL = "select rfi_project.project_id,rfi.created_by_id,rfi.rfi_id," &
      "rfi.clc_due_date,project.project_number,project.project_name,rfi.description from "


    ''' <summary>
    ''' The joins are left outer joins, so an RFI with no project or contact still returns a row.
    ''' The alias rc is what the Contact_Id filter in lf_BindGrid refers to. An RFI linked to
    ''' several contacts produces one row per contact.
    ''' </summary>
    Public Shared gs_JoinClaus = " left outer join rfi_project on rfi_project.rfi_id=rfi.rfi_id " &
          "left outer join rfi_contact rc on rc.rfi_id=rfi.rfi_id " &
          "left Outer Join Project on rfi_project.project_id=project.project_id "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID gets the timeout message.
        ' Response.End then stops the rest of the page from running.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        Call JS.RegisterHiddenField("hdnFlavor", gs_ProdFlavorFullName)
        Call JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        If Not Page.IsPostBack Then
            ' The RFI and project rights strings are fetched once per session. Later code reads
            ' single characters from them by position, such as RFISec(10) and ProjectSec(56).
            If Session("RFISec") Is Nothing Then
                Session("RFISec") = gf_getSecurity(SecModules.RFIs)
            End If
            If Session("ProjectSec") Is Nothing Then
                Session("ProjectSec") = gf_getSecurity(SecModules.Projects)
            End If
            lf_BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' Chooses one of four queries. _findAll takes priority over pFind. Otherwise the normal list
    ''' is used unless the request came from the search page or a quick find is active. After
    ''' binding, it restores the saved header sort style and reports the row count to the client.
    ''' </summary>
    Private Sub lf_BindGrid(Optional ByVal _findAll As Boolean = False, Optional ByVal pFind As Boolean = False)

        Dim lsFrom As String = ""

        ' Quotes are doubled before being placed in the literal, so pid=O'Brien becomes
        ' project_id='O''Brien'.
        If (Not Request.QueryString("pid") Is Nothing) AndAlso (Request.QueryString("pid").ToString <> "") Then
            lsFrom = " WHERE rfi_project.project_id='" & Replace(Request.QueryString("pid"), "'", "''") & "'"
        End If

        ' Contact_Id is tested second, so when both pid and Contact_Id are present the contact
        ' filter replaces the project filter.
        If (Not Request.QueryString("Contact_Id") Is Nothing) AndAlso (Request.QueryString("Contact_Id").ToString <> "") Then
            lsFrom = " WHERE rc.contact_id='" & Replace(Request.QueryString("Contact_Id"), "'", "''") & "'"
        End If
        Dim decNumberOfRecords As Single
        If _findAll Then

            Dim lsWhere As String = String.Empty
            ' A "0" at position 56 of the project rights string limits Find All to RFIs created by
            ' the current user. Any other value lists every RFI.
            If Session("ProjectSec")(56) = "0" Then
                lsWhere = " Where Rfi.created_by_id='" & Session("gs_user_id").ToString & "'"
            End If

            Call gf_BindGrid(Me, grid_RFIList, "Rfi", True, gs_SQL + " Rfi " + gs_JoinClaus + lsWhere, 15)


        Else
            If Request.QueryString("requestFromSearch") Is Nothing And
               Not pFind Then

                Call gf_BindGrid(Me, grid_RFIList, "Rfi", True, gs_SQL + " Rfi " + gs_JoinClaus + lsFrom, 15)


            ElseIf pFind Then
                ' The quick find matches the trimmed Find text against project number, project
                ' name and RFI description.
                Dim lsSearchList() As String = {"project_number", "project.project_name", "rfi.description"}
                grid_RFIList.DataSource = gf_QuickSearchTable(gs_SQL + " Rfi " + gs_JoinClaus, " Rfi", lsSearchList, txtFind.Text.Trim)
                grid_RFIList.DataBind()
            Else
                ' Requests from the search page pass False and an empty SQL string instead of
                ' building a query here.
                Call gf_BindGrid(Me, grid_RFIList, "Rfi", False, String.Empty, 15)

            End If


        End If

        ' Re-applies the user's saved header CSS class. The sorting handler reads this class to
        ' decide the next direction.
        fp_getGridSortOrder()

        If Not grid_RFIList.DataSource Is Nothing Then
            ' The cast assumes the bound source is a DataTable. If nothing was bound,
            ' decNumberOfRecords stays 0.
            Dim dt As New System.Data.DataTable()
            dt = grid_RFIList.DataSource
            decNumberOfRecords = dt.Rows.Count
        End If

        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Tot", "gf_SetGridTotalRecords('grid_RFIList', " & decNumberOfRecords & ", " & 25 & ")", True)
    End Sub

    Private Sub grid_RFIList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid_RFIList.DataBinding
        With grid_RFIList
            ' The key "rfiIDs" and the "," separator match the Session entry that the print
            ' handler places inside an IN (...) clause. Because this runs on every bind, that
            ' entry follows the grid's latest data.
            TypeHelper.gf_SetSessionListID(.DataSource, "rfi_id", "rfiIDs", ",")
        End With
    End Sub

    Private Sub grid_RFIList_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grid_RFIList.PageIndexChanging
        grid_RFIList.PageIndex = e.NewPageIndex
        ' A ViewState flag that was never set does not compare equal to True. Paging before any
        ' Find therefore rebinds the default query.
        lf_BindGrid(ViewState("FindAll") = True, ViewState("Find") = True)
    End Sub

    Private Sub grid_RFIList_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grid_RFIList.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then


            Dim invoiceID As String = (CType(e.Row.FindControl("invoiceid"), HiddenField)).Value
            ' Position 10 of the RFI rights governs the user's own RFIs, and position 11 governs
            ' other users' RFIs. A "0" makes the row icon show a security message instead of
            ' opening the RFI.
            If Session("RFISec")(10) = "0" And Session("gs_user_id") = CType(e.Row.FindControl("hdnRFIuserid"), HiddenField).Value Then
                CType(e.Row.FindControl("selectedrfi"), Image).Attributes.Add(
                "onclick", "javascript: ShowSecurityMessage('View RFI (Personal)','RFI');return false;")
            ElseIf Session("RFISec")(11) = "0" And Not Session("gs_user_id") = CType(e.Row.FindControl("hdnRFIuserid"), HiddenField).Value Then
                CType(e.Row.FindControl("selectedrfi"), Image).Attributes.Add(
            "onclick", "javascript: ShowSecurityMessage('View RFI (Others)','RFI');return false;")
            Else

                ' The detail window takes the project ID from the first cell's text, the RFI ID
                ' from the invoiceid hidden field and the creator from hdnRFIuserid.
                CType(e.Row.FindControl("selectedrfi"), Image).Attributes.Add(
            "onclick", "window.open('../Project/ProjectRFIDetailView.aspx?LogPage=Project&FromList=true&Project_ID=" & e.Row.Cells(0).Text &
                "&RFI_ID=" & invoiceID & "&createUserID=" & CType(e.Row.FindControl("hdnRFIuserid"), HiddenField).Value &
       "','newwin','toolbar=no,menubar=no,scrollbars=no,statusbar=no,resizable:no,height=660,width=1108,left=80,top=10');")
            End If
        End If

    End Sub
    Private Sub lnkbtnFindAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnFindAll.Click
        ' The Find flag is left as it was. This is harmless because lf_BindGrid checks findAll
        ' first.
        lf_BindGrid(True)
        ViewState("FindAll") = True
    End Sub

    Private Sub lnk_return_Click(sender As Object, e As EventArgs) Handles lnk_return.Click
        ' Query string keys are case-insensitive, so "Contact_id" also matches "Contact_Id". A
        ' contact origin wins over the search and project origins. With none of these keys present
        ' the click does not redirect.
        If Not Request.QueryString("Contact_id") Is Nothing Then
            Response.Redirect("../Contact/ContactEdit.aspx?ContactId=" & Server.UrlEncode(Request.QueryString("Contact_id")) &
                               "&Page=Contact&PanelToShow=Contact_Log.aspx&InnerLink=pnlRFI")
            Exit Sub
        End If
        If Not Request.QueryString("requestFromSearch") Is Nothing Then
            If Request.QueryString("Page") = "Contact" Then
                Response.Redirect("../Search/RFISearch.aspx?Page=Contact")
            Else
                Response.Redirect("../Search/RFISearch.aspx?Page=Project")
            End If
        ElseIf Not Request.QueryString("pid") Is Nothing Then
            Response.Redirect("../Project/ProjectDetailView.aspx?pid=" & Server.UrlEncode(Request.QueryString("pid")) & "&Page=Project&PanelToShow=ProjectLogs.aspx&InnerLink=pnlRFI")
        End If
    End Sub


    Private Sub grid_RFIList_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grid_RFIList.Sorting

        ' The grid is rebound first because its DataSource does not survive the postback. The
        ' DataView below needs the fresh DataTable.
        If ViewState("FindAll") = True Then
            lf_BindGrid(True)
        Else
            lf_BindGrid(, ViewState("Find") = True)
        End If
        ' This simple toggle is usually overridden below by the direction chosen from the header's
        ' CSS class.
        If Not ViewState("sSortDir") Is Nothing AndAlso ViewState("sSortDir").ToString = "Asc" Then
            ViewState("sSortDir") = "Desc"
        Else
            ViewState("sSortDir") = "Asc"
        End If

        ViewState("sortBy") = e.SortExpression

        Dim sCssVale As String
        ' Column 0 is skipped. Columns without a sort expression are left untouched.
        For icount As Int32 = 1 To grid_RFIList.Columns.Count - 1

            If grid_RFIList.Columns(icount).SortExpression = "" Then
                Continue For
            End If

            If e.SortExpression = grid_RFIList.Columns(icount).SortExpression Then
                ' Header classes cycle this way: no sort and ascending both go to descending, and
                ' descending goes to ascending. For example, if the saved class restored in
                ' lf_BindGrid is gridHeaderSortASC, the next click sorts "Desc".
                If grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderNoSort" Then
                    grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sCssVale = icount & "|gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderSortASC" Then
                    grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderSortDESC"
                    sCssVale = icount & "|gridHeaderSortDESC"
                    ViewState("sSortDir") = "Desc"
                ElseIf grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderSortDESC" Then
                    grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderSortASC"
                    sCssVale = icount & "|gridHeaderSortASC"
                    ViewState("sSortDir") = "Asc"
                Else
                    grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderNoSort"
                End If
            Else
                grid_RFIList.Columns(icount).HeaderStyle.CssClass = "gridHeaderNoSort"
            End If
        Next

        ' The sort is saved per user as "column|cssClass|sortBy", for example
        ' "3|gridHeaderSortDESC|project_number". fp_getGridSortOrder splits it back in the same
        ' order.
        Dim sSettingKey As String = "ListRfiListSortOrder|" & Session("gs_user_Id").ToString
        Dim sSettingValue As String = sCssVale & "|" & ViewState("sortBy")
        gf_WriteSettings("", sSettingKey, sSettingValue)

        Dim myView As New DataView(TryCast(grid_RFIList.DataSource, DataTable))
        ' The DataView sorts the rows already loaded, for example "project_number Desc", without
        ' querying the database again.
        myView.Sort = e.SortExpression & " " & ViewState("sSortDir").ToString
        grid_RFIList.DataSource = myView
        grid_RFIList.DataBind()
    End Sub

    Private Sub RfiList_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Both find links carry the current page value. It is added only when the link does not
        ' already contain it, so repeated postbacks do not append it twice. For example,
        ' "RFISearch.aspx" with page=2 becomes "RFISearch.aspx?page=2", and a link that already
        ' has "?" gets "&page=2".
        Dim strTempPageNumber As String = "page=" & Server.UrlEncode(Request.QueryString("page"))

        If Not Request.QueryString("page") Is Nothing Then
            If rfiListFindLink.HRef.IndexOf(strTempPageNumber) = -1 Then
                If rfiListFindLink.HRef.IndexOf("?") = -1 Then
                    rfiListFindLink.HRef = rfiListFindLink.HRef & "?page=" & Server.UrlEncode(Request.QueryString("Page"))
                Else
                    rfiListFindLink.HRef = rfiListFindLink.HRef & "&page=" & Server.UrlEncode(Request.QueryString("Page"))
                End If
            End If

            If rfiListReFindLink.HRef.IndexOf(strTempPageNumber) = -1 Then
                If rfiListReFindLink.HRef.IndexOf("?") = -1 Then
                    rfiListReFindLink.HRef = rfiListReFindLink.HRef & "?page=" & Server.UrlEncode(Request.QueryString("Page"))
                Else
                    rfiListReFindLink.HRef = rfiListReFindLink.HRef & "&page=" & Server.UrlEncode(Request.QueryString("Page"))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the saved "column|cssClass|sortBy" value. It falls back to sortBy "note_comment" when
    ''' nothing is stored.
    ''' </summary>
    Private Sub fp_getGridSortOrder()
        Try
            Dim sReturn As String = ""
            Dim sSettingKey As String = "ListRfiListSortOrder|" + Session("gs_user_Id")
            sReturn = gf_GetSettings(sReturn, sSettingKey, "", "String")
            If sReturn = "" Then
                ViewState("sortBy") = "note_comment"
            Else
                ' Any parse failure, such as fewer than three parts or a column number outside the
                ' grid, is swallowed. The headers then keep their current classes.
                ViewState("sortBy") = sReturn.Split("|")(2)
                Dim iColNumber As Integer = sReturn.Split("|")(0)
                grid_RFIList.Columns(iColNumber).HeaderStyle.CssClass = sReturn.Split("|")(1)

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdFind_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFind.Click
        ' Both flags are set after binding, so later paging and sorting repeat the quick find
        ' rather than Find All.
        lf_BindGrid(, True)
        ViewState("FindAll") = False
        ViewState("Find") = True
    End Sub


    Private Sub lnkPrintRFIlist_Click(sender As Object, e As EventArgs) Handles lnkPrintRFIlist.Click
        Try
            Dim lsName As String = "Request for Information (RFI) Log"
            Dim lsReportFilter As String
            ' The report is limited to the RFI IDs that the grid last bound. An empty list leaves
            ' "RFIID IN ()".
            Dim llWhereClauseDef As String = "RFIID IN (" & Session("rfiIDs") & ")"
            Dim lsSessionName As String = "ReportDocument_" & lsName

            ' An empty return string is treated as success. The report viewer opens only when the
            ' report object was stored under the session name built from the report title.
            If report.PrintReport(lsName, 0, lsReportFilter, Nothing, Nothing, Nothing, False, llWhereClauseDef, "") = String.Empty Then
                If Not Session(lsSessionName) Is Nothing Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "MyWin", "<script language=Javascript>window.open(" &
                "'../Main/ReportCenter.aspx?" & "LoadApp=CONTEXTREPORT" &
                               "&SessionName=" & Server.UrlEncode(lsSessionName) & "','_Blank','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');</script>")
                End If
            End If

        Catch ex As Exception
            ' Any exception during printing is shown to the user only as a generic alert.
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType(), "PrintErr", "alert('The report could not be printed.');", True)
        End Try
    End Sub


End Class
End Namespace
