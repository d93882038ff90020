Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Configuration.ConfigurationManager
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.Services.WebService

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

#Region "Controls"

#End Region

#Region " TREEVIEW PHASES "

    ''' <summary>
    ''' Moves one phase up or down among its siblings by swapping values with a neighbour, first in
    ''' sort_order and then in invoice_sort_order, then rebuilds the phase tree and reselects the
    ''' node. selNodeVal is used as the project_phase_id in every query, while _node supplies only
    ''' the parent and the value to reselect. sortType "MoveUp" moves up and any other string moves
    ''' down.
    ''' </summary>
    Private Sub SetPhaseSortOrder(ByVal selNodeVal As String, ByVal _node As TreeNode, ByVal sortType As String, ByVal prjId As String)
        Try

            ' With no selected tree node there is nothing to move, and the tree is left as it is.
            If _node Is Nothing Then
                Exit Sub
            End If

            ' Doubling single quotes keeps each value inside the quoted SQL literal it is
            ' concatenated into below.
            selNodeVal = Replace(selNodeVal, "'", "''")
            prjId = Replace(prjId, "'", "''")

            ' An empty string stands for a root phase; the parent branches below run only when a
            ' parent exists, so the empty value never reaches a query.
            Dim sParentId As String = ""
            If Not _node.Parent Is Nothing Then
                sParentId = Replace(_node.Parent.Value, "'", "''")
            End If

            Dim _project_phase As New project_phase
            Dim iSortOrder As String
            Dim query As String
            Dim sMaxIndex As String
            Dim sPrevIndex As String
            Dim sPrevPhaseID As String

            ' An empty scalar result is treated throughout as "no such row", which ends the move
            ' early.
            query = "SELECT sort_order FROM project_phase WHERE project_phase_id = '" + selNodeVal + "';"
            iSortOrder = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

            ' Root phases are siblings of each other (parent_id IS NULL), while child phases are
            ' siblings only within one parent_id, so each branch scopes all of its queries to that
            ' sibling group.
            If _node.Parent Is Nothing Then
                ' The maximum is used only for the MoveDown boundary check further on.
                sMaxIndex = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" + prjId + "' AND parent_id IS NULL;"
                sMaxIndex = mdlData.gf_ExecuteQueryScalar(sMaxIndex, Session("cnGlobal"))

                If sortType = "MoveUp" Then
                    ' 1 is treated as the top position and an empty value means the phase was not
                    ' found. Either way the GoTo skips both the sort_order and the
                    ' invoice_sort_order steps, so invoice order is not changed either.
                    If iSortOrder = "" Or iSortOrder = "1" Then
                        GoTo enditall
                    End If

                    ' Takes the nearest lower sort_order among root siblings, so gaps are
                    ' tolerated. With siblings at 2, 5 and 9 and the selected phase at 5, this
                    ' returns 2.
                    query = "SELECT MAX(sort_order) FROM project_phase WHERE project_id='" + prjId + "' AND sort_order < '" & CInt(iSortOrder) & "' AND parent_id IS NULL;"
                    sPrevIndex = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    ' Finds which phase holds that neighbouring value; if two siblings shared it,
                    ' the scalar call yields just one of them.
                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" + prjId + "' AND sort_order='" + sPrevIndex + "' AND parent_id IS NULL;"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    ' Swap: the neighbour takes the selected phase's old value, then the selected
                    ' phase takes the neighbour's. In the example, the phase at 2 becomes 5 and
                    ' the selected one becomes 2. The two statements run separately, so a failure
                    ' between them leaves both phases holding 5.
                    Dim updatePreviousPrev As String = "UPDATE project_phase SET sort_order='" & CInt(iSortOrder) & "' WHERE project_id='" + prjId + "' AND project_phase_id='" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET sort_order='" + sPrevIndex + "' WHERE project_id='" + prjId + "' AND project_phase_id='" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                Else
                    ' At the sibling maximum there is nothing below to swap with. The test
                    ' compares text, so it matches only when the string equals the MAX result
                    ' exactly.
                    If iSortOrder = "" Or iSortOrder = sMaxIndex Then
                        GoTo enditall
                    End If

                    ' Mirror of the move-up case, using the nearest higher sort_order. With
                    ' siblings at 2, 5 and 9 and the selected phase at 5, this returns 9, and the
                    ' two phases end up at 9 and 5.
                    query = "SELECT MIN(sort_order) FROM project_phase WHERE project_id='" + prjId + "' AND sort_order > '" & CInt(iSortOrder) & "' AND parent_id IS NULL;"
                    sPrevIndex = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" + prjId + "' AND sort_order='" + sPrevIndex + "' AND parent_id IS NULL;"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET sort_order='" & CInt(iSortOrder) & "' WHERE project_id='" + prjId + "' AND project_phase_id='" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET sort_order='" + sPrevIndex + "' WHERE project_id='" + prjId + "' AND project_phase_id='" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                End If
            Else

                ' Same steps as the root branch, limited to siblings that share the node's
                ' parent_id.
                sMaxIndex = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" + prjId + "' AND parent_id='" + sParentId + "';"
                sMaxIndex = mdlData.gf_ExecuteQueryScalar(sMaxIndex, Session("cnGlobal"))

                If sortType = "MoveUp" Then
                    If iSortOrder = "" Or iSortOrder = "1" Then
                        GoTo enditall
                    End If

                    query = "SELECT MAX(sort_order) FROM project_phase WHERE project_id='" + prjId + "' AND sort_order < '" & CInt(iSortOrder) & "' AND parent_id='" + sParentId + "';"
                    sPrevIndex = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" + prjId + "' AND sort_order='" + sPrevIndex + "' AND parent_id='" + sParentId + "';"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET sort_order='" & CInt(iSortOrder) & "' WHERE project_id='" + prjId + "' AND project_phase_id='" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET sort_order='" + sPrevIndex + "' WHERE project_id='" + prjId + "' AND project_phase_id='" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)

                Else
                    If iSortOrder = "" Or iSortOrder = sMaxIndex Then
                        GoTo enditall
                    End If

                    query = "SELECT MIN(sort_order) FROM project_phase WHERE project_id='" + prjId + "' AND sort_order > '" & CInt(iSortOrder) & "' AND parent_id='" + sParentId + "';"
                    sPrevIndex = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" + prjId + "' AND sort_order='" + sPrevIndex + "' AND parent_id='" + sParentId + "';"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET sort_order='" & CInt(iSortOrder) & "' WHERE project_id='" + prjId + "' AND project_phase_id='" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET sort_order='" + sPrevIndex + "' WHERE project_id='" + prjId + "' AND project_phase_id='" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                End If
            End If

            ' Second pass, reached only when the sort_order pass did not jump away. It moves
            ' invoice order in the same direction, reading the current invoice_sort_order on its
            ' own.
            query = "SELECT invoice_sort_order FROM project_phase WHERE project_phase_id = '" + selNodeVal + "';"
            iSortOrder = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

            If _node.Parent Is Nothing Then

                sMaxIndex = "SELECT max(invoice_sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" + prjId + "' AND parent_id IS NULL;"
                sMaxIndex = mdlData.gf_ExecuteQueryScalar(sMaxIndex, Session("cnGlobal"))


                If sortType = "MoveUp" Then
                    If iSortOrder = "" Or iSortOrder = "1" Then
                        GoTo enditall
                    End If

                    ' Unlike sort_order, the neighbour is found by exact value minus one, so this
                    ' step relies on consecutive numbering. A phase at 4 looks for 3, and if no
                    ' sibling holds 3 the move stops.
                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" & prjId & "' AND invoice_sort_order = '" & CInt(iSortOrder) - 1 & "' AND parent_id IS NULL;"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    ' The neighbour takes the old value and the selected phase takes the value
                    ' minus one, so 3 becomes 4 and 4 becomes 3.
                    Dim updatePreviousPrev As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) & "' WHERE project_id='" + prjId + "' AND project_phase_id='" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) - 1 & "' WHERE project_id='" & prjId & "' AND project_phase_id='" & selNodeVal & "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                Else

                    ' Stops at the invoice maximum among root siblings.
                    If iSortOrder = "" Or iSortOrder = sMaxIndex Then
                        GoTo enditall
                    End If

                    ' The neighbour below holds exactly value plus one, so a phase at 4 swaps with
                    ' the phase at 5.
                    query = "SELECT project_phase_id FROM project_phase WHERE project_id = '" + prjId + "' AND invoice_sort_order = '" + (CInt(iSortOrder) + 1).ToString + "' AND parent_id IS NULL;"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) + 1 & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                End If

            Else
                ' Child-phase version of the invoice swap, limited to siblings with the same
                ' parent_id.
                sMaxIndex = "SELECT max(invoice_sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id = '" + prjId + "' AND parent_id = '" + sParentId + "';"
                sMaxIndex = mdlData.gf_ExecuteQueryScalar(sMaxIndex, Session("cnGlobal"))

                If sortType = "MoveUp" Then
                    If iSortOrder = "" Or iSortOrder = "1" Then
                        GoTo enditall
                    End If

                    ' Same exact minus-one lookup as for root phases, so a gap in the children's
                    ' invoice numbering also stops the move.
                    query = "SELECT project_phase_id FROM project_phase WHERE project_id='" + prjId + "' AND invoice_sort_order = '" & CInt(iSortOrder) - 1 & "' AND parent_id = '" + sParentId + "';"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) - 1 & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)

                Else
                    If iSortOrder = "" Or iSortOrder = sMaxIndex Then
                        GoTo enditall
                    End If

                    ' Exact plus-one lookup within the parent's children.
                    query = "SELECT project_phase_id FROM project_phase WHERE project_id = '" + prjId + "' AND invoice_sort_order = '" + (CInt(iSortOrder) + 1).ToString + "' AND parent_id = '" + sParentId + "';"
                    sPrevPhaseID = mdlData.gf_ExecuteQueryScalar(query, Session("cnGlobal"))

                    If sPrevPhaseID = "" Then
                        GoTo enditall
                    End If

                    Dim updatePreviousPrev As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + sPrevPhaseID + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updatePreviousPrev)

                    Dim updateSel As String = "UPDATE project_phase SET invoice_sort_order = '" & CInt(iSortOrder) + 1 & "' WHERE project_id = '" + prjId + "' AND project_phase_id = '" + selNodeVal + "';"
                    mdlData.gf_ExecuteQuery(Session("cnGlobal"), updateSel)
                End If
            End If

' Reached after a completed move and after every early exit, so the tree is rebuilt and the
' selection restored even when nothing changed.
enditall:

            ' Clearing and repopulating from the root makes the tree show the new order. This also
            ' drops expansion state, which is why the parent is expanded again below.
            treeviewPhases.Nodes.Clear()

            fp_PopulateRootLevel()

            If Not _node.Parent Is Nothing Then
                ' Reloads the children using the old parent node object, then looks the parent up
                ' again by value in the rebuilt tree. TreeView.FindNode searches by value path, so
                ' passing only the parent's value finds it when the parent is a root node.
                fp_PopulateSubLevel(_node.Parent.Value, _node.Parent)
                Dim parNode As TreeNode = treeviewPhases.FindNode(_node.Parent.Value)

                If Not IsNothing(parNode) Then
                    parNode.Expand()

                    ' Reselects the moved phase by matching its value among the parent's children,
                    ' so the move buttons act on the same phase again.
                    For Each _cnode As TreeNode In parNode.ChildNodes
                        If _cnode.Value = _node.Value Then
                            _cnode.Selected = True
                            Exit For
                        End If
                    Next
                End If
            Else
                ' A root phase is found directly by its own value. Any exception on this or an
                ' earlier step, including CInt on a non-numeric value, ends in the empty Catch,
                ' and updates already run stay applied.
                Dim curNode As TreeNode = treeviewPhases.FindNode(_node.Value)
                curNode.Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The hidden field's value is passed as the phase id, along with the tree's selected node and
    ''' the project id held in session under "pid".
    ''' </summary>
    Protected Sub lnkPhaseMoveup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseMoveup.Click
        SetPhaseSortOrder(hdnSelectedPhaseNodeSortOrder.Value, treeviewPhases.SelectedNode, "MoveUp", Session("pid"))
    End Sub


    ''' <summary>
    ''' Same call as move-up, with "MoveDown" selecting the downward branches.
    ''' </summary>
    Protected Sub lnkPhaseMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPhaseMoveDown.Click
        SetPhaseSortOrder(hdnSelectedPhaseNodeSortOrder.Value, treeviewPhases.SelectedNode, "MoveDown", Session("pid"))
    End Sub

#End Region

#Region " TREEVIEW JOBCODES "

    ''' <summary>
    ''' Job-code counterpart of the phase buttons, drawing its arguments from the job-code tree and
    ''' its own hidden field.
    ''' </summary>
    Protected Sub lnkJobCodeMoveup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkJobCodeMoveup.Click
        SetJobCodeSortOrder(hdnSelectedJobNodeSortOrder.Value, treeviewJobCodes.SelectedNode, "MoveUp", Session("pid"))
    End Sub

    ''' <summary>
    ''' Same job-code call, with "MoveDown" as the direction.
    ''' </summary>
    Protected Sub lnkJobCodeMovedown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkJobCodeMovedown.Click
        SetJobCodeSortOrder(hdnSelectedJobNodeSortOrder.Value, treeviewJobCodes.SelectedNode, "MoveDown", Session("pid"))
    End Sub

#End Region

End Class
