' The page load validates the session and ends the response with the expiry message on a mismatch,
' then registers the flavor and mode hidden fields. While GridView1 binds, its header row gets a
' tooltip on each column cell.
Imports System.Web
Partial Public Class ProjectBugdetPhase
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGlobalProcs.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGlobalDeclarations.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", mdlGlobalDeclarations.gs_ProductMode)
    End Sub

    Protected Sub GridView1_RowDataBound(sender As Object, e As Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        ' Only the header row is changed, and data rows pass through untouched. Header cells are
        ' matched to columns by index, so a column whose HeaderText is "Phase" gets the tooltip
        ' "Sort by Phase".
        If e.Row.RowType = Web.UI.WebControls.DataControlRowType.Header Then
            Dim liCounter As Integer
            For liCounter = 0 To GridView1.Columns.Count - 1
                e.Row.Cells(liCounter).ToolTip = "Sort by " + GridView1.Columns(liCounter).HeaderText
            Next
        End If
    End Sub
End Class
