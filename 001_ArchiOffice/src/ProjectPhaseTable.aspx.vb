' Shows a project's phases as a tree of nested GridViews. The page first checks the session, then
' loads every phase of the session's project once into ViewState. The top grid binds the rows that
' have no parent. Each row-bound handler then binds a child grid inside the row with that phase's
' children, filtered from the same cached table. Row handlers also shorten names, format
' percentages and make parent rows' invoice boxes read-only.
#Region "Namespaces"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System.Web
Imports ArchiOffice.AO_DLL

#End Region

Partial Public Class ProjectPhaseTable
    Inherits System.Web.UI.Page

    Private _projectId As Guid?
    Private _clientid As Guid?

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID differs from the current session ID, the expiry message is written
        ' and Response.End stops the page before any data is read.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
        JS.RegisterHiddenField("hdnMode", gs_ProductMode)
        ' If either session value is missing or not a GUID, the exception is swallowed and the
        ' field stays Nothing.
        Try
            _projectId = New Guid(Session("Pid").ToString)
            _clientid = New Guid(Session("clientid").ToString)
        Catch ex As Exception

        End Try
        ' Binding happens only on the first load; postbacks rebuild the grids from ViewState.
        If Not (Page.IsPostBack) Then
            lf_fillprojectPhase()
        End If
    End Sub


    Private Function ff_GridSource(ByVal pFilter As String) As DataTable
        Dim dt As New DataTable
        ' Clone copies only the columns, so a filter that matches nothing returns an empty table
        ' with the same schema.
        dt = CType(ViewState("PhaseTable"), DataTable).Clone()
        Dim rows() As DataRow
        rows = CType(ViewState("PhaseTable"), DataTable).Select(pFilter)
        For Each row As DataRow In rows
            dt.ImportRow(row)
        Next
        Return (dt)
    End Function

    Public Sub lf_fillprojectPhase()
        Try
            ' Doubling single quotes keeps the session value inside the quoted SQL literal.
            Dim strSQL As String = "Select * FROM project_phase WHERE project_id = '" & Replace(Session("pid") & "", "'", "''") & "'"
            Dim projectphase As DataTable = project_phase.Get_Project_phases(strSQL)
            If projectphase IsNot Nothing Then
                ' The whole phase list is cached here, because every nested grid filters this one
                ' table instead of querying again.
                ViewState.Add("PhaseTable", projectphase)
                ProjectPhaseGrd.DataSource = ff_GridSource("parent_id IS NULL")
                ProjectPhaseGrd.DataBind()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("ProjectPhaseTable.lf_fillprojectPhase: " & ex.ToString())
        End Try
    End Sub

    Protected Sub ProjectPhaseGrd_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles ProjectPhaseGrd.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim lbl As Label = TryCast(e.Row.FindControl("phasename"), Label)
            ' Names longer than 20 characters become the first 18 plus "...", so a 25-character
            ' name shows as 21 characters.
            lbl.Text = If(lbl.Text.Length > 20, lbl.Text.Substring(0, 18) & "...", lbl.Text)

            lbl = TryCast(e.Row.FindControl("percentagelbl"), Label)
            ' The last three characters are dropped and "%" is added, so "45.00" shows as "45%".
            lbl.Text = If(lbl.Text.Length > 0, lbl.Text.Substring(0, lbl.Text.Length - 3) & "%", lbl.Text)
        End If


        If e.Row.DataItem Is Nothing Then
        Else
            ' At the top level, an empty flag is treated like "1", so the row gets a child grid
            ' and read-only invoice boxes.
            If e.Row.DataItem("node_has_children") & "" = "" Or e.Row.DataItem("node_has_children") & "" = "1" Then
                CType(e.Row.FindControl("percentInvCompletedtxt"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("invcurrentamunttxt"), TextBox).ReadOnly = True
                Dim ProjectPhaseGrd As GridView = CType(e.Row.FindControl("ProjectPhaseGrd1"), GridView)
                ProjectPhaseGrd.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
                ProjectPhaseGrd.DataBind()
            End If
        End If
    End Sub

    Protected Sub ProjectPhaseGrdN_RowBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        Dim row As GridViewRow = e.Row
        If row.DataItem Is Nothing Then
            Exit Sub

        End If

        Dim ndx As String = CType(sender, GridView).ID
        ' The level digit is the grid ID's last character: for "ProjectPhaseGrd1", p is "1", and
        ' the next grid to find is "ProjectPhaseGrd2".
        Dim p As String = ndx.Substring(ndx.Length() - 1, 1)
        ndx = ndx.Replace(p, p + 1)

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Controls at each level carry an "l" plus level prefix, such as "l1phasename".
            Dim lbl As Label = TryCast(e.Row.FindControl("l" & p & "phasename"), Label)
            lbl.Text = If(lbl.Text.Length > 20, lbl.Text.Substring(0, 18) & "...", lbl.Text)

            lbl = TryCast(e.Row.FindControl("l" & p & "percentagelbl"), Label)
            lbl.Text = If(lbl.Text.Length > 0, lbl.Text.Substring(0, lbl.Text.Length - 3) & "%", lbl.Text)
        End If

        ' Below the top level, only a flag of "1" adds a further nested grid.
        If e.Row.DataItem("node_has_children") & "" = "1" Then
            CType(e.Row.FindControl("l" & p & "percentInvCompletedtxt"), TextBox).ReadOnly = True
            CType(e.Row.FindControl("l" & p & "invcurrentamunttxt"), TextBox).ReadOnly = True
            Dim ProjectPhaseGrd As GridView = CType(row.FindControl(ndx), GridView)
            ProjectPhaseGrd.DataSource = Me.ff_GridSource("parent_id = '" & e.Row.DataItem("project_phase_id").ToString & "'")
            ProjectPhaseGrd.DataBind()
        End If
    End Sub

    Private Sub ProjectPhaseGrd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ProjectPhaseGrd.SelectedIndexChanged
        Try
            Dim selectedRow As GridViewRow = ProjectPhaseGrd.SelectedRow
            Dim projectID As New Guid(ProjectPhaseGrd.SelectedDataKey.Value.ToString())
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' DBNull gives 0; any other value is converted to Integer on return.
    ''' </summary>
    Protected Function fixnull(ByVal blnIn As Object) As Integer
        If IsDBNull(blnIn) = True Then
            Return 0
        Else
            Return blnIn
        End If
    End Function
End Class
