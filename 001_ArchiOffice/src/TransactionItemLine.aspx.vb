' Code-behind for a transaction item grid page. Page_Load first stops any request whose stored
' session ID does not match the current session, then records the project and client ids from
' session state. The grid's RowDataBound handler sets header tooltips and shortens or recodes text
' in each data row as it is bound.
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports Jayrock
Imports Jayrock.Json
Imports BQTimeLock2015Netx64
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization
Partial Public Class TransactionItemLine
    Inherits System.Web.UI.Page

    Private _projectId As Guid?
    Private _clientid As Guid?
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request here, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' If either session value is missing or is not a valid GUID, the exception is swallowed
        ' and the field that failed, plus any after it, stays Nothing.
        Try
            _projectId = New Guid(Session("Pid").ToString())
            _clientid = New Guid(Session("clientid").ToString())
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub transItemDetailGrd_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles transItemDetailGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            ' This assumes the header row has one cell for each declared column.
            For colIndex As Integer = 0 To transItemDetailGrd.Columns.Count - 1
                e.Row.Cells(colIndex).ToolTip = "Sort by " + transItemDetailGrd.Columns(colIndex).HeaderText
            Next
        End If
        '------showing truncated text----------
        Try
            If e.Row.RowType = DataControlRowType.DataRow Then
                Dim txtdetailLabel As Label = TryCast(e.Row.FindControl("notesLbl"), Label)
                If txtdetailLabel IsNot Nothing Then
                    ' Notes longer than 100 characters become their first 98 characters plus
                    ' "...". A 150-character note shows as 101 characters. A note of exactly 100
                    ' characters is left as it is.
                    txtdetailLabel.Text = If(txtdetailLabel.Text.Length > 100, txtdetailLabel.Text.Substring(0, 98) + "...", txtdetailLabel.Text)
                End If
                Dim pNameDetailLabel As Label = TryCast(e.Row.FindControl("projectnameLbl"), Label)
                If pNameDetailLabel IsNot Nothing Then
                    ' Names longer than 25 characters are cut to 22 characters plus "...", which
                    ' keeps the result at 25 characters.
                    pNameDetailLabel.Text = If(pNameDetailLabel.Text.Length > 25, pNameDetailLabel.Text.Substring(0, 22) + "...", pNameDetailLabel.Text)
                End If
                Dim transtypeLabel As Label = TryCast(e.Row.FindControl("transtypeLbl"), Label)
                If transtypeLabel IsNot Nothing Then
                    ' Only these five type names are replaced with two-letter codes. Any other
                    ' text is shown unchanged.
                    Select Case transtypeLabel.Text
                        Case "Payment"
                            transtypeLabel.Text = "DB"
                        Case "Credit"
                            transtypeLabel.Text = "CR"
                        Case "Refund"
                            transtypeLabel.Text = "RF"
                        Case "Retainer"
                            transtypeLabel.Text = "RT"
                        Case "Overpayment"
                            transtypeLabel.Text = "OP"
                    End Select
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
