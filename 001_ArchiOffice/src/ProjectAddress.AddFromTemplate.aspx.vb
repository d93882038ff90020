Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectAddress
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds a project phase from one template row, inserts it, copies the template's job codes
    ''' onto it and returns a parent-link record for btnPhaseOk_Click. A row with a template parent
    ''' gives "newPhaseId;templateParentId'", and a root row gives "". The phase is inserted without
    ''' a parent, and btnPhaseOk_Click sets the parent later. If a step throws, the empty Catch lets
    ''' the function end returning Nothing, which the callers' concatenation treats as empty text.
    ''' </summary>
    Private Function fp_InsertPhase(ByVal dRow As DataRow) As String
        ' Holds 0 or 1 to say whether the row has a template parent. It is tested as a Boolean
        ' further down, where 1 counts as True.
        Dim strPref As Integer
        Try
            Dim new_phase As New project_phase
            Dim blnChildren As Boolean = True

            Dim retuString As String = ""

            new_phase.project_id = Guid.Parse(Session("pid"))
            new_phase.project_phase_id = Guid.NewGuid()
            new_phase.ol_client_id = Session("gs_ol_client").ToString()

            'get the existing max sort order
            Dim strQuery As String
            Dim strExistingMaxOrder As String
            ' The maximum is taken over every phase of the project, not per parent. It is queried
            ' again on each call, so phases inserted earlier in the same run count: with a maximum
            ' of 5, three rows get 6, 7 and 8.
            strQuery = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & new_phase.project_id.ToString() & "';"
            strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))

            'sort order
            If strExistingMaxOrder = "" Then
                new_phase.sort_order = 1
            Else
                new_phase.sort_order = CInt(strExistingMaxOrder) + 1
            End If


            new_phase.phase_name = dRow.Item("description")
            new_phase.flag_active = dRow.Item("active_flag").ToString()
            new_phase.flag_hourly_cap = 0
            new_phase.flag_hourly_fee = dRow.Item("hourly_flag").ToString()
            new_phase.budget_hours = 0
            ' TryParse writes 0 into budget_hours when allocated is empty or not numeric, so a
            ' template with no allocation gets zero budget hours, while an allocation of 40 gives
            ' 40.
            Double.TryParse(dRow.Item("allocated").ToString(), new_phase.budget_hours)
            new_phase.flag_show_on_invoice = 1
            ' Keeps the template link. btnPhaseOk_Click's NOT IN filter and its parent lookup both
            ' depend on it.
            new_phase.pref_phase_id = dRow.Item("pref_phase_id")


            ' Each call overwrites this value, so after a run it holds the last phase inserted.
            Me.ViewState("NodetoSelect") = new_phase.project_phase_id

            'check parent id
            If dRow.Item("parent_id").ToString() = "" OrElse dRow.Item("parent_id").ToString() = "00000000-0000-0000-0000-000000000000" Then
                strPref = 0
            Else
                strPref = 1
            End If


            If strPref Then
                ' The trailing apostrophe ends each record, so records from many rows can be
                ' joined into one string and split apart later: two children of p give "a;p'b;p'".
                retuString = new_phase.project_phase_id.ToString + ";" + dRow.Item("parent_id").ToString() + "'"
            End If

            ' Inserted before the job codes are added, so they refer to an existing phase row.
            new_phase.Insert_project_phase(True)
            'Add Job Codes

            If Not IsDBNull(dRow.Item("pref_phase_id")) Then
                Add_Project_Job_Codes(dRow.Item("pref_phase_id").ToString(), new_phase.project_phase_id.ToString)
            End If

            Return retuString
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Walks the template tree below pParentID depth first, inserting each child phase before its
    ''' own children. The accumulated string goes down into each recursive call and comes back up,
    ''' so the records end up in insertion order. Rows are looked up only in dtTemp. A template
    ''' phase the caller left out of that table is therefore skipped together with its whole
    ''' subtree.
    ''' </summary>
    Private Function fp_FindPrefPhaseChildren(ByVal dtTemp As DataTable, ByVal pParentID As String, ByVal lsTemp As String) As String
        '*******************************************************************
        ' purpose:  This method is used to find the children of pref phases
        '   inputs: Datatable, pref parent id
        '  returns: String
        '*******************************************************************
        Dim drTemps As DataRow()
        Dim dr As DataRow
        Try
            ' The filter compares parent_id against the id written between quotes in the
            ' expression.
            drTemps = dtTemp.Select("parent_id='" & pParentID & "'")
            For Each dr In drTemps

                lsTemp = lsTemp + fp_InsertPhase(dr)

                ' The recursive result already contains lsTemp, so it replaces the accumulator
                ' instead of being appended to it.
                lsTemp = fp_FindPrefPhaseChildren(dtTemp, dr.Item("pref_phase_id").ToString(), lsTemp)
            Next
            Return lsTemp
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Adds the template phase picked (hdn_phase; Guid.Empty for all root phases) with its template
    ''' children to the project, as btnjobcodeOk_Click does for job codes. fp_InsertPhase returns
    ''' "newPhaseId;prefParentId'" for each child; the parents are joined once all rows exist.
    ''' </summary>
    Protected Sub btnPhaseOk_Click(sender As Object, e As EventArgs) Handles btnPhaseOk.Click
        Try
            ' An empty or "undefined" value means no template phase was picked, and nothing is
            ' added.
            If (hdn_phase.Value = String.Empty Or hdn_phase.Value = "undefined") Then
                Exit Sub
            End If
            Dim cn As SqlConnection = CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)
            Dim dtPref As New DataTable
            ' All template phases not on the project yet: the picker lists this type's phases, and their
            ' children (added in Preferences under a parent) carry no project type.
            Using cmd As New SqlCommand("SELECT * FROM pref_phases WHERE pref_phase_id NOT IN (SELECT pref_phase_id FROM project_phase WHERE project_id=@pid AND pref_phase_id IS NOT NULL) ORDER BY sort_order ASC", cn)
                ' Guid.Parse throws when the session id is not a GUID, which ends the handler in
                ' the Catch.
                cmd.Parameters.Add("@pid", SqlDbType.UniqueIdentifier).Value = Guid.Parse(Session("pid"))
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dtPref)
                End Using
            End Using
            Dim lsChildren As String = ""
            Dim drPicked As DataRow()
            ' Guid.Empty picks every root template phase of the project's type. Any other value
            ' picks just that template phase, and Guid.Parse rejects text that is not a GUID
            ' before it reaches the filter.
            If hdn_phase.Value = Guid.Empty.ToString() Then
                drPicked = dtPref.Select("(parent_id IS NULL OR parent_id='" & Guid.Empty.ToString() & "') AND pref_project_types_id='" & hdnProjectTypeId.Value.Replace("'", "''") & "'")
            Else
                drPicked = dtPref.Select("pref_phase_id='" & Guid.Parse(hdn_phase.Value).ToString() & "'")
            End If
            ' Each picked row is inserted first, then its descendants. A picked phase that has a
            ' template parent also returns its own link record, so it can be attached to an
            ' existing project phase.
            For Each dr As DataRow In drPicked
                lsChildren &= fp_InsertPhase(dr)
                lsChildren &= fp_FindPrefPhaseChildren(dtPref, dr.Item("pref_phase_id").ToString(), "")
            Next
            ' Links are set only after all inserts, so the project phase made from each template
            ' parent already exists when it is looked up. Splitting "a;p'b;p'" on the apostrophe
            ' gives "a;p", "b;p" and a trailing empty entry, which is skipped.
            For Each phase_line As String In lsChildren.Split("'"c)
                If phase_line = String.Empty Then Continue For
                ' The subquery finds the project phase created from the template parent, including
                ' one added in an earlier run. If none exists it returns no row, parent_id becomes
                ' NULL and the phase stays at root level. The second statement flags that parent
                ' as having children.
                Using cmd As New SqlCommand("UPDATE project_phase SET parent_id = (SELECT project_phase_id FROM project_phase WHERE pref_phase_id=@prefParent AND project_id=@pid) WHERE project_phase_id=@phase; UPDATE project_phase SET node_has_children = 1 WHERE pref_phase_id=@prefParent AND project_id=@pid;", cn)
                    cmd.Parameters.Add("@prefParent", SqlDbType.UniqueIdentifier).Value = Guid.Parse(phase_line.Split(";"c)(1))
                    cmd.Parameters.Add("@pid", SqlDbType.UniqueIdentifier).Value = Guid.Parse(Session("pid"))
                    cmd.Parameters.Add("@phase", SqlDbType.UniqueIdentifier).Value = Guid.Parse(phase_line.Split(";"c)(0))
                    cmd.ExecuteNonQuery()
                End Using
            Next
            project_phase.fp_UpdateSortOrder(Session("pid").ToString())

            ' The tree is rebuilt from the database so the new phases appear under their linked
            ' parents.
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            LoadTemplatePhases()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies template job codes onto the project. Guid.Empty adds every root template code of the
    ''' project type that is not on the project yet, and any other value adds that one code. Each
    ''' added code is followed by its template descendants through fp_findSubJobcodes. Any
    ''' exception, including those rethrown from the helpers, ends in an alert and skips the tree
    ''' rebuild.
    ''' </summary>
    Protected Sub btnjobcodeOk_Click(sender As Object, e As EventArgs) Handles btnjobcodeOk.Click
        Try
            Dim p As New project_job_code
            Dim pref As New project_job_code
            Dim dTable As New DataTable
            If (hdn_jobcode.Value = String.Empty Or hdn_jobcode.Value = "undefined") Then
                Exit Sub
            ElseIf (hdn_jobcode.Value = "00000000-0000-0000-0000-000000000000") Then
                ' Root codes are those with a NULL or Guid.Empty parent. The NOT IN subquery
                ' leaves out template codes already on the project.
                Dim summaryQuery As String = "SELECT PJC.description,PJC.pref_job_code_id,PJC.bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC WHERE PJC.ol_client_id = 1 AND (PJC.parent_id IS NULL OR PJC.parent_id = '00000000-0000-0000-0000-000000000000') AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' " & _
                "AND PJC.pref_job_code_id NOT IN " & _
                    "(SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 " & _
                    "AND P.project_id = '" & Session("pid") & "' " & _
                    " AND  pref_job_code_id IS NOT NULL) " & _
                    "ORDER BY PJC.sort_order ASC;"

                dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), summaryQuery)

                If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
                    For i As Integer = 0 To dTable.Rows.Count - 1
                        ' A fresh object for each row keeps values from the previous row from
                        ' carrying over.
                        p = New project_job_code
                        p.project_job_code_id = Guid.NewGuid()
                        p.pref_job_code_id = dTable.Rows(i).Item("pref_job_code_id")
                        p.ol_client_id = Session("gs_ol_client").ToString()
                        p.project_id = Guid.Parse(Session("pid"))
                        ' A NULL bill_rate becomes "", which is not numeric, so bill_rate keeps
                        ' the object's default.
                        If IsNumeric(dTable.Rows(i).Item("bill_rate").ToString()) Then
                            p.bill_rate = dTable.Rows(i).Item("bill_rate")
                        End If
                        p.job_code_name = dTable.Rows(i).Item("description")
                        p.flag_cap = dTable.Rows(i).Item("cap_flag").ToString()
                        p.flag_active = dTable.Rows(i).Item("active_flag").ToString()

                        'sort order
                        Dim strQuery As String
                        Dim strExistingMaxOrder As String
                        ' Queried per row, so each insert sees the one before it. Children
                        ' inserted in between by fp_findSubJobcodes also take numbers, so each
                        ' root's children follow it directly in sort order.
                        strQuery = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & p.project_id.ToString() & "';"
                        strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
                        If strExistingMaxOrder = "" Then
                            p.sort_order = 1
                        Else
                            p.sort_order = CInt(strExistingMaxOrder) + 1
                        End If

                        p.Insert_project_job_code()

                        ' Passes the template id to find the children and the new project id to
                        ' become their parent.
                        fp_findSubJobcodes(p.pref_job_code_id.ToString(), p.project_job_code_id.ToString())
                    Next
                End If
            Else
                ' Unlike the root query, this one does not leave out codes already on the project,
                ' and a NULL bill_rate is returned as 0.
                Dim summaryQuery As String = "SELECT PJC.description,PJC.pref_job_code_id,isnull(PJC.bill_rate,0) as bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC WHERE PJC.ol_client_id = 1 and PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "'" & _
                "AND PJC.pref_job_code_id='" & hdn_jobcode.Value.Replace("'", "''") & "'  " & _
                    "ORDER BY PJC.sort_order ASC;"

                dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), summaryQuery)

                If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then

                    p.project_job_code_id = Guid.NewGuid()
                    p.pref_job_code_id = dTable.Rows(0).Item("pref_job_code_id")
                    p.ol_client_id = Session("gs_ol_client").ToString()
                    p.project_id = Guid.Parse(Session("pid"))
                    If IsNumeric(dTable.Rows(0).Item("bill_rate").ToString()) Then
                        p.bill_rate = dTable.Rows(0).Item("bill_rate")
                    End If
                    p.job_code_name = dTable.Rows(0).Item("description")
                    p.flag_cap = dTable.Rows(0).Item("cap_flag").ToString()
                    p.flag_active = dTable.Rows(0).Item("active_flag").ToString()

                    'sort order
                    Dim strQuery As String
                    Dim strExistingMaxOrder As String
                    strQuery = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & p.project_id.ToString() & "';"
                    strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
                    If strExistingMaxOrder = "" Then
                        p.sort_order = 1
                    Else
                        p.sort_order = CInt(strExistingMaxOrder) + 1
                    End If
                    p.Insert_project_job_code()

                    fp_findSubJobcodes(p.pref_job_code_id.ToString(), p.project_job_code_id.ToString())

                End If
            End If

            ' Rebuilds the tree from the database so the inserted codes and their children appear.
            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            LoadTemplateJobcodes()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> alert('Job code could not be added.'); </script>")
        End Try

    End Sub
    ''' <summary>
    ''' Copies the direct template children of prefjobcodeid that match the project type and are not
    ''' on the project yet. Each one gets parentid as its parent and is then passed to
    ''' fp_findSubchildJobcodes for the deeper levels.
    ''' </summary>
    Private Sub fp_findSubJobcodes(ByVal prefjobcodeid As String, ByVal parentid As String)
        Try
            Dim dTable As New DataTable()
            Dim pnew As New project_job_code
            ' The NOT IN subquery is evaluated when this query runs, so a child already on the
            ' project is skipped together with its whole template subtree.
            Dim sqlQuery As String = "SELECT PJC.description,PJC.pref_job_code_id,PJC.bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC WHERE PJC.ol_client_id = 1 AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' " & _
                "AND PJC.pref_job_code_id NOT IN " & _
                    "(SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 " & _
                    "AND P.project_id = '" & Session("pid") & "' " & _
                    " AND  pref_job_code_id IS NOT NULL) AND PJC.parent_id='" & prefjobcodeid & "'  " & _
                    "ORDER BY PJC.sort_order ASC;"

            dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlQuery)
            If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
                For i As Integer = 0 To dTable.Rows.Count - 1
                    pnew.project_job_code_id = Guid.NewGuid()
                    pnew.pref_job_code_id = dTable.Rows(i).Item("pref_job_code_id")
                    pnew.ol_client_id = Session("gs_ol_client").ToString()
                    pnew.project_id = Guid.Parse(Session("pid"))
                    ' parentid is the new project job code's id, not the template id; Guid.Parse
                    ' throws when it is not a GUID.
                    pnew.parent_id = Guid.Parse(parentid)
                    If IsNumeric(dTable.Rows(i).Item("bill_rate").ToString()) Then
                        pnew.bill_rate = dTable.Rows(i).Item("bill_rate")
                    End If
                    pnew.job_code_name = dTable.Rows(i).Item("description")
                    pnew.flag_cap = dTable.Rows(i).Item("cap_flag").ToString()
                    pnew.flag_active = dTable.Rows(i).Item("active_flag").ToString()

                    'sort order
                    Dim strQuery As String
                    Dim strExistingMaxOrder As String
                    strQuery = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & pnew.project_id.ToString() & "';"
                    strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
                    If strExistingMaxOrder = "" Then
                        pnew.sort_order = 1
                    Else
                        pnew.sort_order = CInt(strExistingMaxOrder) + 1
                    End If

                    pnew.Insert_project_job_code()

                    ' Descendants are inserted before the next sibling, so sort orders follow
                    ' depth-first order: a child at 5 with two children of its own leaves 8 for
                    ' its next sibling.
                    fp_findSubchildJobcodes(pnew.pref_job_code_id.ToString(), pnew.project_job_code_id.ToString())
                    'mark the parent job code as having children
                    sqlQuery = "UPDATE project_job_code SET node_has_children=1 WHERE project_job_code_id = '" & parentid & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlQuery)

                    ' A fresh object for each row stops a bill_rate from carrying over when the
                    ' next row's bill_rate is not numeric.
                    pnew = New project_job_code
                Next
            End If

        Catch ex As Exception
            ' Rethrows so that btnjobcodeOk_Click's Catch shows the alert.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Performs the same copy as fp_findSubJobcodes but calls itself, so it covers every level
    ''' below the first child level.
    ''' </summary>
    Private Sub fp_findSubchildJobcodes(ByVal prefjobcodeid As String, ByVal parentid As String)
        Try
            Dim dTable As New DataTable()
            Dim pnew As New project_job_code
            Dim sqlQuery As String = "SELECT PJC.description,PJC.pref_job_code_id,PJC.bill_rate,PJC.cap_flag,PJC.active_flag FROM pref_job_codes PJC WHERE PJC.ol_client_id = 1 AND PJC.pref_project_types_id ='" & hdnProjectTypeId.Value.Replace("'", "''") & "' " & _
                "AND PJC.pref_job_code_id NOT IN " & _
                    "(SELECT P.pref_job_code_id FROM project_job_code P WHERE P.ol_client_id = 1 " & _
                    "AND P.project_id = '" & Session("pid") & "' " & _
                    " AND  pref_job_code_id IS NOT NULL) AND PJC.parent_id='" & prefjobcodeid & "'  " & _
                    "ORDER BY PJC.sort_order ASC;"

            dTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlQuery)
            If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
                For i As Integer = 0 To dTable.Rows.Count - 1
                    pnew.project_job_code_id = Guid.NewGuid()
                    pnew.pref_job_code_id = dTable.Rows(i).Item("pref_job_code_id")
                    pnew.ol_client_id = Session("gs_ol_client").ToString()
                    pnew.project_id = Guid.Parse(Session("pid"))
                    pnew.parent_id = Guid.Parse(parentid)
                    If IsNumeric(dTable.Rows(i).Item("bill_rate").ToString()) Then
                        pnew.bill_rate = dTable.Rows(i).Item("bill_rate")
                    End If
                    pnew.job_code_name = dTable.Rows(i).Item("description")
                    pnew.flag_cap = dTable.Rows(i).Item("cap_flag").ToString()
                    pnew.flag_active = dTable.Rows(i).Item("active_flag").ToString()

                    'sort order
                    Dim strQuery As String
                    Dim strExistingMaxOrder As String
                    strQuery = "SELECT max(sort_order) FROM project_job_code WHERE ol_client_id = 1 AND project_id='" & pnew.project_id.ToString() & "';"
                    strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))
                    If strExistingMaxOrder = "" Then
                        pnew.sort_order = 1
                    Else
                        pnew.sort_order = CInt(strExistingMaxOrder) + 1
                    End If

                    pnew.Insert_project_job_code()

                    ' Recursion ends at a template code that has no children left to add.
                    fp_findSubchildJobcodes(pnew.pref_job_code_id.ToString(), pnew.project_job_code_id.ToString())
                    'mark the parent job code as having children
                    sqlQuery = "UPDATE project_job_code SET node_has_children=1 WHERE project_job_code_id = '" & parentid & "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), sqlQuery)

                    pnew = New project_job_code
                Next
            End If
        Catch ex As Exception
            ' Rethrows up through each recursion level to the button handler.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Adds a blank, inactive root phase named "Edit Description" at the end of the project's sort
    ''' order, then selects it so its details load for editing.
    ''' </summary>
    Protected Sub linkAddMainphase_Click(sender As Object, e As EventArgs) Handles linkAddMainphase.Click
        Try
            Dim new_phase As New project_phase
            new_phase.project_id = Guid.Parse(Session("pid"))
            new_phase.project_phase_id = Guid.NewGuid()
            new_phase.ol_client_id = Session("gs_ol_client").ToString()

            'get the existing max sort order
            Dim strQuery As String
            Dim strExistingMaxOrder As String
            ' With a maximum of 9 over all the project's phases, the new root gets 10; an empty
            ' result gives 1.
            strQuery = "SELECT max(sort_order) FROM project_phase WHERE ol_client_id = 1 AND project_id='" & new_phase.project_id.ToString() & "';"
            strExistingMaxOrder = mdlData.gf_ExecuteQueryScalar(strQuery, HttpContext.Current.Session("cnGlobal"))

            'sort order
            If strExistingMaxOrder = "" Then
                new_phase.sort_order = 1
            Else
                new_phase.sort_order = CInt(strExistingMaxOrder) + 1
            End If


            new_phase.phase_name = "Edit Description"
            new_phase.flag_active = 0
            new_phase.flag_hourly_cap = 0
            new_phase.flag_hourly_fee = 0
            new_phase.flag_show_on_invoice = 1
            ' No parent_id is set, so the phase sits at root level.
            new_phase.Insert_project_phase(True)

            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()

            Dim strNodestoSelect As String = new_phase.project_phase_id.ToString
            ' The new phase has no parent, so its id alone is its value path in the rebuilt tree.
            ' If no node is found, the next line throws and the handler ends in the Catch.
            Dim nodeToSelect As TreeNode = treeviewPhases.FindNode(strNodestoSelect)


            nodeToSelect.Selected = True
            ' Called directly so the detail panel loads for the new phase, because setting
            ' Selected in code does not raise SelectedNodeChanged.
            treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

        Catch ex As Exception

        End Try
    End Sub

End Class
