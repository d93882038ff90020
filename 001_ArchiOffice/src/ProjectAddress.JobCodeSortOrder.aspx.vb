Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class ProjectAddress
	Inherits System.Web.UI.Page

#Region "Project Job Codes"

    ''' <summary>
    ''' Moves a job code one place up or down among codes with the same parent by swapping
    ''' sort_order values with its nearest sibling. The neighbour is found by the next lower or next
    ''' higher sort_order, so gaps in the numbering are stepped over. Afterwards the tree is rebuilt
    ''' and the moved code is selected again.
    ''' </summary>
    Private Sub SetJobCodeSortOrder(ByVal selNodeVal As String, ByVal _node As TreeNode, ByVal sortType As String, ByVal prjId As String)
        Try
            If _node Is Nothing Then
                Exit Sub
            End If
            Dim jobCode As New project_job_code
            ' Both ids are put into SQL text, so single quotes are doubled first.
            selNodeVal = Replace(selNodeVal, "'", "''")
            prjId = Replace(prjId, "'", "''")
            'added because '_node' TreeNode sometimes does not gives the previous node properly.
            Dim _sqlQry As String = "SELECT sort_order FROM project_job_code WHERE project_job_code_id = '" & selNodeVal & "';"
            ' The sort order is read from the database by id instead of from the node.
            Dim NodeSortOrder As String = mdlData.gf_ExecuteQueryScalar(_sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

            ' The selected node's value path is saved now because the tree is cleared and rebuilt
            ' before it is used at the end.
            Dim viewpath As String = treeviewJobCodes.SelectedNode.ValuePath

            ' CInt throws on an empty or non-numeric result, and the empty Catch then ends the
            ' call with nothing changed.
            Dim activeNodeSortOrdr As Integer = CInt(NodeSortOrder)
            If _node.Parent Is Nothing Then 'root level

                ' The root-level maximum is kept as a string and compared as text with
                ' NodeSortOrder for the bottom check when moving down.
                Dim maxSortOrd As String = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id IS NULL;"
                maxSortOrd = mdlData.gf_ExecuteQueryScalar(maxSortOrd, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                ' Runs before either direction so that root codes sharing the selected code's
                ' sort_order are first moved to the end of the list.
                fp_ManageSortOrder(prjId, activeNodeSortOrdr, "") 'manage missing sort order

                If sortType = "MoveUp" Then
                    If NodeSortOrder = "" Or NodeSortOrder = "1" Then 'Node already reached top, can not sort up furthur!
                        fp_ManageSortOrder(prjId, activeNodeSortOrdr, "") 'manage missing sort order
                        Exit Sub
                    Else
                        ' Takes the highest root sort_order below the current one, so with
                        ' siblings 1, 3, 4 and the selected code at 4, the neighbour is 3.
                        Dim sqlQry As String = " SELECT MAX(sort_order) FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order <" & CInt(NodeSortOrder) & " AND parent_id IS NULL;"
                        NodeSortOrder = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If NodeSortOrder = "" Then fp_ManageSortOrder(prjId, activeNodeSortOrdr, "") 'manage missing sort order

                        ' Finds which root code holds the neighbour's sort_order. If no code
                        ' matches, the move stops before anything is written.
                        sqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & CInt(NodeSortOrder) & " AND parent_id IS NULL;"
                        Dim upperNodeId As String = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If upperNodeId = "" Then
                            Exit Sub 'Node already reached top, can not sort up furthur!
                        End If
                        ' Swap step one: the upper neighbour takes the selected code's old value.
                        ' With the selected code at 4 and the neighbour at 3, the neighbour
                        ' becomes 4.
                        Dim _updateSqlQry As String = "UPDATE project_job_code SET sort_order='" & activeNodeSortOrdr & "' WHERE project_id='" & prjId & "' AND project_job_code_id='" & upperNodeId & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                        ' Swap step two: the selected code takes the neighbour's old value, 3 in
                        ' the example above. Both updates must run, or two codes are left sharing
                        ' one sort_order.
                        _updateSqlQry = "UPDATE project_job_code SET sort_order=" & CInt(NodeSortOrder) & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & selNodeVal & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                    End If
                Else
                    ' Equal to the root maximum means the code is already last, so nothing moves.
                    If NodeSortOrder = "" Or NodeSortOrder = maxSortOrd Then 'Node already reached bottom, can not sort down furthur!
                        Exit Sub
                    Else
                        ' Takes the lowest root sort_order above the current one, the next code
                        ' down in display order.
                        Dim sqlQry As String = " SELECT MIN(sort_order) FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order >" & CInt(NodeSortOrder) & " AND parent_id IS NULL;"

                        NodeSortOrder = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If NodeSortOrder = "" Then fp_ManageSortOrder(prjId, activeNodeSortOrdr, "") 'manage missing sort order

                        sqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & CInt(NodeSortOrder) & " AND parent_id IS NULL;"
                        Dim lowerNodeId As String = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        If lowerNodeId = "" Then
                            Exit Sub 'Node already reached bottom, can not sort down furthur!
                        End If

                        ' Same swap as the upward case, but in the other direction: the lower
                        ' neighbour takes the selected code's value, and the selected code takes
                        ' the neighbour's value.
                        Dim _updateSqlQry As String = "UPDATE project_job_code SET sort_order=" & activeNodeSortOrdr & "  WHERE project_id='" & prjId & "' AND project_job_code_id='" & lowerNodeId & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                        _updateSqlQry = "UPDATE project_job_code SET sort_order=" & CInt(NodeSortOrder) & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & selNodeVal & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                    End If
                End If

            Else                  'sub level 

                ' Siblings are limited by the parent's id, escaped here, in place of the parent_id
                ' IS NULL test used for root codes.
                Dim parentVal As String = Replace(_node.Parent.Value, "'", "''")
                Dim maxSortOrd As String
                maxSortOrd = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id='" & parentVal & "';"
                maxSortOrd = mdlData.gf_ExecuteQueryScalar(maxSortOrd, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                ' The sub-level branch does not call fp_ManageSortOrder before the move. It only
                ' does so when the neighbour lookup comes back empty.
                If sortType = "MoveUp" Then 'sort up
                    If NodeSortOrder = "" Or NodeSortOrder = "1" Then 'Node already reached top, can not sort up furthur!
                        Exit Sub
                    Else
                        ' Finds the nearest lower sort_order under the same parent. The id query
                        ' on the next line is built from that value before the empty check runs.
                        Dim sqlQry As String = " SELECT MAX(sort_order) FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order <" & CInt(NodeSortOrder) & " AND parent_id='" & parentVal & "';"
                        NodeSortOrder = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        sqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & CInt(NodeSortOrder) & " AND parent_id='" & parentVal & "';"

                        If NodeSortOrder = "" Then fp_ManageSortOrder(prjId, activeNodeSortOrdr, _node.Parent.Value) 'manage missing sort order

                        Dim upperNodeId As String = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                        Dim _updateSqlQry As String = "UPDATE project_job_code SET sort_order=" & activeNodeSortOrdr & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & upperNodeId & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                        _updateSqlQry = "UPDATE project_job_code SET sort_order=" & CInt(NodeSortOrder) & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & selNodeVal & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)
                    End If
                Else ''sort down
                    ' Moving down under a parent is stopped only when the code already holds the
                    ' sibling maximum.
                    If NodeSortOrder = maxSortOrd Then 'Node already reached bottom, can not sort down furthur!
                        Exit Sub
                    Else
                        ' Finds the nearest higher sort_order under the same parent, which is the
                        ' next sibling down in display order.
                        Dim sqlQry As String = " SELECT MIN(sort_order) FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order >" & CInt(NodeSortOrder) & " AND parent_id='" & parentVal & "';"

                        NodeSortOrder = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                        sqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & CInt(NodeSortOrder) & " AND parent_id='" & parentVal & "';"

                        If NodeSortOrder = "" Then fp_ManageSortOrder(prjId, activeNodeSortOrdr, _node.Parent.Value) 'manage missing sort order
                        Dim lowerNodeId As String = mdlData.gf_ExecuteQueryScalar(sqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                        Dim _updateSqlQry As String = "UPDATE project_job_code SET sort_order=" & activeNodeSortOrdr & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & lowerNodeId & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                        _updateSqlQry = "UPDATE project_job_code SET sort_order=" & CInt(NodeSortOrder) & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & selNodeVal & "';"
                        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)
                    End If
                End If
            End If
            ' PopulateJobCodeRootLevel appends nodes, so the collection is cleared first.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            Dim selNode As New TreeNode
            If Not _node.Parent Is Nothing Then
                ' Refills the children of the parent node passed in, ordered by the new sort_order
                ' values.
                PopulateJobCodeSubLevel(_node.Parent.Value, _node.Parent)

                ' FindNode searches by value path, so the parent's bare id matches only when the
                ' parent is a root node.
                Dim sel As TreeNode = treeviewJobCodes.FindNode(_node.Parent.Value)
                If Not IsNothing(sel) Then
                    sel.Expand()
                    For Each n As TreeNode In sel.ChildNodes
                        If n.Value = _node.Value Then
                            n.Selected = True
                            Exit For
                        End If
                    Next
                End If
            Else
                ' For a root code, the value and the value path are the same, so FindNode can
                ' locate it by id.
                selNode = treeviewJobCodes.FindNode(_node.Value)
                If selNode Is Nothing Then
                Else
                    selNode.Selected = True
                End If
            End If
            ' Passing False expands each ancestor on the saved path so that on-demand children
            ' load before the node is looked up.
            fp_SelectJobCodeNode(viewpath, False)
            ' Refreshes the detail fields and checklist for whichever node is now selected.
            treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Passes the literal "InActive" to fp_ActiveInactiveTeam.
    ''' </summary>
    Protected Sub btniInactive_Click(sender As Object, e As EventArgs) Handles btniInactive.Click
        fp_ActiveInactiveTeam("InActive")
    End Sub

    ''' <summary>
    ''' For each job code linked to the template phase sPrefPhaseId, finds the project's own job
    ''' code made from that template code and links it to project phase sPhID.
    ''' </summary>
    Private Sub Add_Project_Job_Codes(ByVal sPrefPhaseId As String, ByVal sPhID As String)
        Try
            ' Guid.Parse throws if the session has no project id. The empty Catch then ends the
            ' method before any link is added.
            Dim m_ProjectID As System.Guid = System.Guid.Parse(Session("pid"))
            'Check for exisitng project phase job code
            Dim sSqlPhJc As String = "SELECT PPJC.pref_job_code_id, PJC.description " &
                                    "FROM pref_phases_job_codes PPJC " &
                                    "INNER JOIN pref_job_codes PJC ON PPJC.pref_job_code_id = PJC.pref_job_code_id " &
                                    "WHERE PPJC.ol_client_id = '" & Session("gs_ol_client").ToString() & "' AND PPJC.pref_phase_id = '" & Replace(sPrefPhaseId, "'", "''") & "';"

            Dim dtPhaseJcs As New DataTable
            Dim dtProjectJcs As New DataTable
            Dim iPhaseJc As Integer
            dtPhaseJcs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSqlPhJc)

            For iPhaseJc = 0 To dtPhaseJcs.Rows.Count - 1 Step 1
                'Get the project_job_code for each phase jobcode
                sSqlPhJc = "SELECT PJC.project_job_code_id " &
                            "FROM project_job_code PJC WHERE PJC.ol_client_id =  '" & Session("gs_ol_client").ToString() &
                            "' AND PJC.pref_job_code_id = '" & dtPhaseJcs.Rows(iPhaseJc)("pref_job_code_id").ToString() & "' AND PJC.project_id = '" & m_ProjectID.ToString() & "';"

                ' Each project lookup replaces dtProjectJcs, so only the last table is still
                ' referenced at the Dispose calls below.
                dtProjectJcs = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sSqlPhJc)
                'Inserted project_job_code successfully??

                If Not dtProjectJcs Is Nothing AndAlso dtProjectJcs.Rows.Count = 1 Then
                    Dim m_projectPhJc As New project_phase_job_code
                    m_projectPhJc.project_phase_job_code_id = Guid.NewGuid
                    m_projectPhJc.project_phase_id = System.Guid.Parse(sPhID)
                    m_projectPhJc.ol_client_id = Session("gs_ol_client").ToString()
                    ' The first column of the lookup is project_job_code_id.
                    m_projectPhJc.project_job_code_id = dtProjectJcs.Rows(0)(0)
                    m_projectPhJc.Insert_project_phase_job_code()
                End If
            Next
            dtPhaseJcs.Dispose()
            dtProjectJcs.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renumbers siblings that share curSortOrder. An empty parentId means the siblings are root
    ''' codes.
    ''' </summary>
    Private Sub fp_ManageSortOrder(ByVal prjId As String, ByVal curSortOrder As Integer, Optional ByVal parentId As String = "")
        Try
            prjId = Replace(prjId, "'", "''")
            parentId = Replace(parentId, "'", "''")
            Dim _getSortOrderSqlQry As String
            If parentId <> "" Then
                _getSortOrderSqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & curSortOrder & " AND parent_id ='" & parentId & "';"
            Else
                _getSortOrderSqlQry = "SELECT project_job_code_id FROM project_job_code WHERE project_id='" & prjId & "' AND sort_order=" & curSortOrder & " AND parent_id IS NULL;"
            End If
            Dim dt As New DataTable
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _getSortOrderSqlQry)

            ' A single row at this sort_order is left alone, so only duplicates are renumbered.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 1 Then
                If parentId <> "" Then
                    _getSortOrderSqlQry = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & prjId & "'  AND parent_id ='" & parentId & "';"
                Else
                    _getSortOrderSqlQry = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & prjId & "' AND parent_id IS NULL;"
                End If
                ' Reads the current sibling maximum, which the renumbering below counts up from.
                Dim iSortOrder As Integer = mdlData.gf_ExecuteQueryScalar(_getSortOrderSqlQry, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

                ' Each duplicate gets the next number past the maximum. With siblings at 1, 2, 2,
                ' 3 and curSortOrder 2, the maximum is 3, so the two codes at 2 become 4 and 5.
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim _updateSqlQry As String = "UPDATE project_job_code SET sort_order=" & iSortOrder + 1 & " WHERE project_id='" & prjId & "' AND project_job_code_id='" & dt.Rows(i)("project_job_code_id").ToString & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _updateSqlQry)

                    iSortOrder += 1
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
