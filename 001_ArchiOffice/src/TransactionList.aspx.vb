' Code-behind for a project's transaction list page. Page_Load rejects expired sessions, sends
' requests with no project in session to ProjectList.aspx, and fills the grid only on the first
' load. lf_FillInvoiceGrid takes an optional date range from the query string or, failing that,
' from session, and binds the project's transactions. Paging sets the new page index and calls the
' same fill method again, because postbacks do not rebind on their own.
Imports System.Web
Imports System.Web.UI
Imports Jayrock
Imports Jayrock.Json
Imports BQTimeLock2015Netx64
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization
Partial Public Class TransactionList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These far-off defaults last only until a TryParse call writes over them. A failed TryParse
    ''' sets the value to DateTime.MinValue.
    ''' </summary>
    Public fdate As DateTime = Date.MinValue.AddYears(10)
    Public tdate As DateTime = Date.MaxValue.AddYears(-10)
    Private projectId As System.Guid?

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' This redirect ends the request, so the grid is never filled without a project.
        If (Session("pid") Is Nothing) Then
            Response.Redirect("ProjectList.aspx")
        End If
        ' On postbacks the grid relies on its view state, and only paging rebinds it.
        If Not Me.Page.IsPostBack Then
            lf_FillInvoiceGrid()
        End If
    End Sub

    Private Sub lf_FillInvoiceGrid()
        Try
            ' A missing or malformed Pid throws here, so nothing is bound and the error goes to
            ' the trace instead.
            projectId = New Guid(Session("Pid").ToString())
            If projectId.HasValue = True Then
                Dim onDate1 = New Nullable(Of DateTime)
                ' The from date is read by name from "fromdate" and falls back to the session
                ' value. If neither parses, onDate1 stays Nothing and is passed on as no lower
                ' bound.
                If DateTime.TryParse(Page.Request.QueryString("fromdate"), fdate) Then
                    onDate1 = AOCulture.gf_ConvertToSystemDate(fdate.ToString())
                Else
                    If Session("transactionfromdate") IsNot Nothing AndAlso
                                DateTime.TryParse(Session("transactionfromdate").ToString, fdate) Then
                        onDate1 = AOCulture.gf_ConvertToSystemDate(fdate.ToString())
                    End If
                End If
                Dim onDate2 = New Nullable(Of DateTime)
                ' The to date is read from the second query parameter by position, not by name.
                ' For "?fromdate=A&todate=B" that is B. With only fromdate present, Count is 1, so
                ' the session value is used.
                If Page.Request.QueryString.Count > 1 AndAlso DateTime.TryParse(Page.Request.QueryString(1), tdate) Then
                    onDate2 = AOCulture.gf_ConvertToSystemDate(tdate.ToString())
                Else
                    If Session("transactiontodate") IsNot Nothing AndAlso
                        DateTime.TryParse(Session("transactiontodate").ToString, tdate) Then
                        onDate2 = AOCulture.gf_ConvertToSystemDate(tdate.ToString())
                    End If
                End If
                projecttransactionGrd.DataSource = Transaction.gf_GetProjectTransactions(projectId, 1, onDate1, onDate2)
                projecttransactionGrd.DataBind()
            End If

        Catch ex As Exception
            Trace.Warn(ex.Message)
        End Try
    End Sub

    Protected Sub projecttransactionGrd_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles projecttransactionGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            For colIndex As Integer = 0 To projecttransactionGrd.Columns.Count - 1
                e.Row.Cells(colIndex).ToolTip = "Sort by " + projecttransactionGrd.Columns(colIndex).HeaderText
            Next
        End If
        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                ' Cell 8 and its controls at positions 1 and 3 are found by position, so changing
                ' that column's template breaks this lookup. The resulting exception is swallowed,
                ' which leaves the image visible.
                Dim transstatusimage As Label = TryCast(e.Row.Cells(8).Controls(3), Label)
                ' The image stays visible only when the status label's text is exactly "1".
                If transstatusimage.Text <> "1" Then
                    Dim transImage As Image = TryCast(e.Row.Cells(8).Controls(1), Image)
                    transImage.Visible = False
                End If
            End If
        Catch ex As Exception
            'do nothing 
        End Try
    End Sub

    Protected Sub projecttransactionGrd_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles projecttransactionGrd.PageIndexChanging
        projecttransactionGrd.PageIndex = e.NewPageIndex
        ' The data is fetched again with the same query-string or session dates, and the grid then
        ' shows the chosen page.
        lf_FillInvoiceGrid()
    End Sub

End Class
