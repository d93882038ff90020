Imports System.Data.SqlClient

Partial Public Class ProjectPhasesJobCodes
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs on every request. It first checks the session, then registers hidden fields. On the
    ''' first load only, it builds both trees, selects the first node of each and fills the detail
    ''' panels. Later postbacks rebuild nothing here and rely on the event handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' A Session("ID") that no longer matches the current SessionID means the session has
            ' expired. The page shows the timeout message and Response.End stops all further
            ' processing of the request.
            If Session("ID") <> Session.SessionID Then
                Me.MaintainScrollPositionOnPostBack = False
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            ' These hidden fields are written on every request, postbacks included, so client
            ' script can always read them.
            JS.RegisterHiddenField("hdnFlavor", TimeLockRegLic.gs_ProdFlavorFullName)
            JS.RegisterHiddenField("hdnMode", gs_ProductMode)

            If Not Page.IsPostBack Then
                ' The decimal separator is written here on first load and again in Page_PreRender,
                ' which runs on every request.
                hdnDecimalSeparator.Value = AOCulture.gf_getDecimalSeparator
                ' A query-string ID of 1 selects the billable project type; any other value, or
                ' none, selects the RFP type. The choice is kept in ViewState across postbacks,
                ' and every later tree query, insert and default reload is scoped by it. The
                ' insert paths cast it with CType to a Guid, so the session value must be a Guid.
                If Request.QueryString("ID") = 1 Then
                    ViewState("ID") = Session("constant_projectTypeBillable")
                Else
                    ViewState("ID") = Session("constant_projectTypeRFP")
                End If

                ' Phases must be loaded, and a phase selected, before the job-code tree is built.
                ' PopulateJobCodeNodes asks fp_GetCheckState for each node's checkbox, and that
                ' method reads treeviewPhases.SelectedNode. With no phase selected, every job code
                ' starts unchecked.
                LoadTemplatePhases()
                fp_PopulateRootLevel()
                If treeviewPhases.Nodes.Count > 0 Then
                    treeviewPhases.Nodes(0).Selected = True
                End If
                ' This is called even when the tree is empty. The handler returns at once when
                ' SelectedValue is empty, so an empty project type leaves the panels blank.
                treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

                LoadTemplateJobcodes()
                PopulateJobCodeRootLevel()

                ' The job-code handler reads SelectedNode.Value without a null check, so it runs
                ' only when at least one root code exists and has just been selected.
                If treeviewJobCodes.Nodes.Count > 0 Then
                    treeviewJobCodes.Nodes(0).Selected = True
                    Call treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
                End If
                ' A TreeView checkbox click does not post back by itself, and TreeNodeCheckChanged
                ' is raised only on the next postback. This client handler is attached so that a
                ' postback follows the click.
                treeviewJobCodes.Attributes.Add("onclick", "_TreeCheckBoxPostBack()")
            End If
            If Not IsPostBack Then
                ' The page view is recorded once per visit, on the first GET, not on every
                ' postback.
                AOCulture.gf_SaveUserPageView(Me, LorleNia.Security.SecModules.Preferances, "Phases:ProjectPhasesJobCodes", "")
            End If
        Catch Ex As Exception
            ' Any failure while loading shows one generic alert. The Finally block still adds the
            ' date and currency info, so the page's client formatting data is present even when
            ' the trees failed to load.
            Alert.Show("The phases and job codes could not be loaded.")
        Finally
            AOCulture.gf_AddDateFormatAndCurrencyInfo(Me)
        End Try
    End Sub

    Private Sub LoadTemplatePhases()
        Dim strScript As String
    End Sub

    Private Sub LoadTemplateJobcodes()
        Dim strScript As String
    End Sub

    ''' <summary>
    ''' Loads the top-level phases of the current project type in sort_order order. A correlated
    ''' subquery returns each phase's child count, which fp_PopulateNodes uses to mark nodes that
    ''' can expand. ViewState("ID") must already be set, or ToString on Nothing throws.
    ''' </summary>
    Private Sub fp_PopulateRootLevel()
        Dim sSql As String
        Dim dt As DataTable

        sSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount FROM pref_phases PP WHERE (parent_id IS NULL OR parent_id='00000000-0000-0000-0000-000000000000') AND pref_project_types_id ='" & ViewState("ID").ToString & "' ORDER BY sort_order ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSql)
        fp_PopulateNodes(dt, treeviewPhases.Nodes)
    End Sub

    'Populate SubLevel
    Private Sub fp_PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Dim nNodeRow As DataRow
        Dim nNewNode As TreeNode

        ' Each row becomes one node: Text is the description and Value is the phase id. A node's
        ' ValuePath is therefore its ids joined by "/", which fp_SelectNode and FindNode rely on.
        ' SelectExpand makes a click both select and expand the node.
        For Each nNodeRow In dt.Rows
            nNewNode = New TreeNode
            nNewNode.Text = nNodeRow("description").ToString
            nNewNode.Value = nNodeRow("pref_phase_id").ToString
            nNewNode.SelectAction = TreeNodeSelectAction.SelectExpand
            nodes.Add(nNewNode)
            ' Only nodes with children in the database get PopulateOnDemand. Their ChildNodes stay
            ' empty until the node is expanded, which raises TreeNodePopulate. For example, a
            ' phase with 3 sub-phases starts with 0 child nodes and this flag set to True.
            nNewNode.PopulateOnDemand = CInt(nNodeRow("childnodecount")) > 0
        Next
    End Sub

    ''' <summary>
    ''' Raised when a node marked PopulateOnDemand is expanded. The node's Value is the phase id,
    ''' which fp_PopulateSubLevel uses as the parent filter.
    ''' </summary>
    Private Sub TreeView1_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles treeviewPhases.TreeNodePopulate
        'populating from database as requested.
        fp_PopulateSubLevel(e.Node.Value, e.Node)
    End Sub

    Private Sub fp_PopulateSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Dim sSql As String
        Dim dt As DataTable

        ' Children are filtered only by parent_id and not by project type, because a parent
        ' already belongs to one type. Single quotes are doubled so the id stays inside the string
        ' literal. Each child again carries its own child count, so grandchildren are also loaded
        ' lazily.
        sSql = "SELECT pref_phase_id,description,(SELECT COUNT(*) FROM pref_phases WHERE parent_id=PP.pref_phase_id) childnodecount FROM pref_phases PP where parent_id='" + Replace(pParent_id, "'", "''") + "'  ORDER BY sort_order ASC;"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSql)

        fp_PopulateNodes(dt, pParentNode.ChildNodes)
    End Sub

    ''' <summary>
    ''' Sets the job-code checkboxes to match the links of the selected phase. The LEFT JOIN keeps
    ''' every job code of the session client, and assigned_flag is 1 only where a
    ''' pref_phases_job_codes row links that code to the phase. The rows are then matched to tree
    ''' nodes by id.
    ''' </summary>
    Protected Sub fp_fillCheckList()

        ' With no phase selected, the checkboxes are left as they are rather than cleared.
        If (treeviewPhases.SelectedNode Is Nothing) Then Return

        Dim _sql As String
        _sql = " SELECT (CASE WHEN [pref_phases_job_codes].pref_phase_id IS NULL THEN 0 ELSE 1 END) AS assigned_flag, "
        _sql += " pref_job_codes.pref_job_code_id, pref_job_codes.description, [pref_phases_job_codes].pref_phase_job_code_id"
        _sql += " FROM pref_job_codes"
        ' fp_SqlGuid parses the node value, so a value that is not a GUID throws before any SQL
        ' runs.
        _sql += " LEFT JOIN (SELECT * FROM pref_phases_job_codes WHERE pref_phases_job_codes.pref_phase_id = '" + fp_SqlGuid(treeviewPhases.SelectedNode.Value) + "') AS pref_phases_job_codes"
        _sql += " ON pref_job_codes.pref_job_code_id=pref_phases_job_codes.pref_job_code_id"
        _sql += " WHERE  pref_job_codes.ol_client_id = " & Session("gs_ol_client") & "  ORDER BY sort_order ASC"

        Dim _dt As New DataTable
        _dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sql)
        Dim _tNode As TreeNode
        For Each _row As DataRow In _dt.Rows
            ' FindNode expects a value path, and only a root node's path equals its bare id. This
            ' lookup therefore matches top-level codes only. For example, a child B under A has
            ' path "A/B" and is not found by "B"; it is reached through fp_SetChildCheck instead.
            ' Codes not in the tree are skipped.
            _tNode = treeviewJobCodes.FindNode(_row("pref_job_code_id").ToString)
            If _tNode Is Nothing Then Continue For
            If _row("assigned_flag") = 1 Then
                _tNode.Checked = True
            Else
                _tNode.Checked = False
            End If
            ' Only children already loaded into the tree are visited. Children still waiting on
            ' PopulateOnDemand get their state later from fp_GetCheckState when they are created.
            If _tNode.ChildNodes.Count > 0 Then
                Call fp_SetChildCheck(_tNode, _dt)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the loaded subtree under pNode. For each child it looks up that child's row in the
    ''' same DataTable with DataTable.Select, sets Checked from assigned_flag and recurses, so every
    ''' loaded level matches the database without re-querying.
    ''' </summary>
    Private Sub fp_SetChildCheck(ByVal pNode As TreeNode, ByVal _dt As DataTable)
        Dim _tnode As TreeNode
        For Each _tnode In pNode.ChildNodes
            Dim _ldr As DataRow = _dt.Select("pref_job_code_id = '" & _tnode.Value & "'")(0)
            If _ldr Is Nothing Then Continue For
            If _ldr("assigned_flag") = 1 Then
                _tnode.Checked = True
            Else
                _tnode.Checked = False
            End If
            If _tnode.ChildNodes.Count > 0 Then
                Call fp_SetChildCheck(_tnode, _dt)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Searches only the second level of the job-code tree, the direct children of root nodes, for
    ''' a node whose Value equals pValue. Roots and deeper levels are never matched. It returns
    ''' Nothing when there is no match.
    ''' </summary>
    Private Function fp_GetChildNote(ByVal pValue As String) As TreeNode
        Dim _rootnode As TreeNode
        Dim _childnode As TreeNode
        For Each _rootnode In treeviewJobCodes.Nodes
            If _rootnode.ChildNodes.Count > 0 Then
                For Each _childnode In _rootnode.ChildNodes
                    If _childnode.Value = pValue Then
                        Return _childnode
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function


#Region "Job Codes"


    ''' <summary>
    ''' Same as the phase root query, but for job codes. AND binds tighter than OR, so the WHERE
    ''' clause reads as (type matches AND parent is null) OR (parent is the empty GUID AND type
    ''' matches). The project-type filter is repeated in both branches so that it applies to each
    ''' one.
    ''' </summary>
    Private Sub PopulateJobCodeRootLevel()
        Dim sSql As String
        Dim dt As DataTable

        sSql = "SELECT pref_job_code_id,description,(SELECT COUNT(*) FROM pref_job_codes WHERE parent_id=PJC.pref_job_code_id) childnodecount FROM pref_job_codes PJC WHERE pref_project_types_id = '" & ViewState("ID").ToString & "' AND parent_ID IS NULL OR parent_id='00000000-0000-0000-0000-000000000000' AND  pref_project_types_id='" & ViewState("ID").ToString & "'  ORDER BY sort_order ASC"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSql)
        PopulateJobCodeNodes(dt, treeviewJobCodes.Nodes)

    End Sub

    ''' <summary>
    ''' Mirrors fp_PopulateNodes. In addition, each node's checkbox is set from fp_GetCheckState,
    ''' which runs one scalar query per node against the currently selected phase.
    ''' </summary>
    Private Sub PopulateJobCodeNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Dim nNodeRow As DataRow
        Dim nNewNode As TreeNode

        For Each nNodeRow In dt.Rows
            nNewNode = New TreeNode
            nNewNode.Text = nNodeRow("description").ToString
            nNewNode.Value = nNodeRow("pref_job_code_id").ToString
            nNewNode.SelectAction = TreeNodeSelectAction.SelectExpand
            ' fp_GetCheckState has no declared return type, so it returns Object, and CBool turns
            ' that into the Boolean that Checked needs.
            nNewNode.Checked = CBool(fp_GetCheckState(nNewNode.Value))
            nodes.Add(nNewNode)
            nNewNode.PopulateOnDemand = CInt(nNodeRow("childnodecount")) > 0

        Next
    End Sub

    ''' <summary>
    ''' Counts the links between job code pValue and the selected phase. Only a count of exactly 1
    ''' gives True. For example, 0 links gives False, and 2 duplicate links also give False. With no
    ''' phase selected it returns False without querying.
    ''' </summary>
    Private Function fp_GetCheckState(ByVal pValue As String)
        If treeviewPhases.SelectedNode Is Nothing Then
            Return False
        End If
        Dim _sql As String = "SELECT COUNT(pref_phase_job_code_id) FROM pref_phases_job_codes WHERE pref_job_code_id='" + fp_SqlGuid(pValue) + "' AND pref_phase_id='" + fp_SqlGuid(treeviewPhases.SelectedNode.Value) + "'"
        ' The scalar result is stored back into the string variable and then converted with CInt.
        ' A non-numeric result would throw here.
        _sql = mdlData.gf_ExecuteQueryScalar(_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If CInt(_sql) = 1 Then Return True
        Return False

    End Function
    ''' <summary>
    ''' Loads the direct children of one job code, each with its own child count. It is called from
    ''' treeviewJobCodes_TreeNodePopulate when a lazily filled node is expanded.
    ''' </summary>
    Private Sub PopulateJobCodeSubLevel(ByVal pParent_id As String, ByVal pParentNode As TreeNode)
        Dim sSql As String
        Dim dt As DataTable

        sSql = "SELECT pref_job_code_id,description,(SELECT COUNT(*) FROM pref_job_codes WHERE parent_id=PJC.pref_job_code_id) childnodecount FROM pref_job_codes PJC where parent_id='" + Replace(pParent_id, "'", "''") + "'  ORDER BY sort_order ASC;"
        dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), sSql)
        PopulateJobCodeNodes(dt, pParentNode.ChildNodes)
    End Sub


#End Region

    ''' <summary>
    ''' Fills the job-code detail panel from the selected code's row, shows its parent, refreshes
    ''' the checkboxes for the selected phase and formats the bill rate. SelectedNode must not be
    ''' Nothing, so every caller selects a node before calling.
    ''' </summary>
    Protected Sub treeviewJobCodes_SelectedNodeChanged(sender As Object, e As EventArgs) Handles treeviewJobCodes.SelectedNodeChanged
        Dim jcsvalue As String
        jcsvalue = treeviewJobCodes.SelectedNode.Value

        Dim _sql As String
        _sql = "SELECT * FROM pref_job_codes WHERE pref_job_code_id = '" & fp_SqlGuid(jcsvalue) & "';"

        Dim _dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)
        Dim _dr As DataRow

        If _dt.Rows.Count > 0 Then
            _dr = _dt.Rows(0)

            txtJobCodeDetails.Text = CStr(_dr("description") & "")

            ' A null bill_rate gives an empty string from ToString, and the field then shows 0
            ' instead of failing in Decimal.Parse.
            If _dr("bill_rate").ToString() <> String.Empty Then
                txtBillRate.Text = CStr(Decimal.Parse((_dr("bill_rate"))))
            Else
                txtBillRate.Text = CStr(0)
            End If
            ' The flags are tested as text against "0". Any other value counts as set, and so does
            ' a null, because DBNull.ToString gives an empty string, which is not "0".
            If _dt.Rows(0)("active_flag").ToString <> "0" Then chkJovcodeActive.Checked = True Else chkJovcodeActive.Checked = False
            ' cap_flag chooses between the two radio buttons: non-zero selects Basic and zero
            ' selects Additional. Exactly one of them ends up checked.
            If _dt.Rows(0)("cap_flag").ToString <> "0" Then
                radBasic.Checked = True
                radAdditional.Checked = False
            Else
                radBasic.Checked = False
                radAdditional.Checked = True
            End If
            If _dt.Rows(0)("add_flag").ToString <> "0" Then chkJobAdd.Checked = True Else chkJobAdd.Checked = False

        End If

        ' For child codes the Basic/Additional radios are disabled, so only root codes can change
        ' that choice from this panel. The parent name comes from the tree and the parent id from
        ' the database row.
        If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
            radBasic.Enabled = False
            radAdditional.Enabled = False
            txtJobcodeParent.Text = treeviewJobCodes.SelectedNode.Parent.Text
            hdnParentJojcodeId.Value = _dt.Rows(0)("parent_id").ToString
        Else
            txtJobcodeParent.Text = ""
            radBasic.Enabled = True
            radAdditional.Enabled = True
        End If

        _dt.Dispose()
        _dr = Nothing

        ' The checkboxes are refreshed after the details, because selecting a code does not change
        ' the phase links but a preceding check change may have.
        Call fp_fillCheckList()

        ' Formatting runs last, after the bill rate text has been set from the database value.
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, txtBillRate)
    End Sub

    ''' <summary>
    ''' Persists one checkbox change. The node is selected, the check is propagated to its ancestors
    ''' and descendants, and then the link for the node itself is inserted or deleted. The panel and
    ''' checkboxes are reloaded from the database at the end.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodeCheckChanged(sender As Object, e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodeCheckChanged
        e.Node.Selected = True
        Dim _PhaseId As String
        Dim _tskMap As pref_phases_job_codes
        Dim PhaseSubTaskmapID As Guid
        ' Without a selected phase there is nothing to link to, so no rows change. The node stays
        ' selected and keeps its new check state.
        If treeviewPhases.SelectedNode Is Nothing Then Return

        Call AssignParents(e.Node.Checked, e.Node.Value, e.Node)
        ' The subtree is expanded before CheckUncheckNodes walks it, so that nodes filled on
        ' demand can gain their children first. Only children present in ChildNodes get linked or
        ' unlinked.
        e.Node.ExpandAll()
        Call CheckUncheckNodes(e.Node.Checked, e.Node.Value, e.Node)

        _PhaseId = treeviewPhases.SelectedNode.Value
        _tskMap = New pref_phases_job_codes()

        ' Checking inserts a new link row with a fresh GUID for this phase and code. Unchecking
        ' deletes by the phase and code pair, so it works without knowing the link's own id.
        If e.Node.Checked Then
            _tskMap.ol_client_id = Session("gs_ol_client").ToString()
            _tskMap.pref_phase_job_code_id = System.Guid.NewGuid()
            _tskMap.pref_phase_id = System.Guid.Parse(_PhaseId)
            _tskMap.pref_job_code_id = System.Guid.Parse(e.Node.Value)
            _tskMap.Insert_pref_phases_job_codes()
        Else
            _tskMap.Delete_pref_phase_job_code_By_PhaseID(System.Guid.Parse(_PhaseId), System.Guid.Parse(e.Node.Value))
        End If

        ' Reloading here re-reads the checkboxes from the database through fp_fillCheckList, so
        ' the tree shows what was actually stored.
        Call treeviewJobCodes_SelectedNodeChanged(sender, Nothing)

    End Sub

    ''' <summary>
    ''' Climbs from the node to the root, one recursive call per level, and stops when a node has no
    ''' parent. When checking, each ancestor is checked and gets a link only if fp_GetCheckState
    ''' finds none. For example, checking C under B under A adds links for B and A if missing.
    ''' Unchecking leaves ancestors alone, although the recursion still climbs.
    ''' </summary>
    Private Sub AssignParents(pChecked As Boolean, pValue As String, pnode As TreeNode)
        If pnode.Parent Is Nothing Then 'there is no need to assigning parent phase again. go ahead with its chilren.
            Exit Sub
        End If
        ' pnode and pValue are ByVal, so moving them up a level changes only this call's copies
        ' and not the caller's node.
        pnode = pnode.Parent
        pValue = pnode.Value
        Dim lsPhaseID As String
        lsPhaseID = treeviewPhases.SelectedNode.Value
        Dim PhaseSubTaskmapID As Guid
        Dim _tskMap As New pref_phases_job_codes()
        If pChecked = True Then
            pnode.Checked = True
            If Not CBool(fp_GetCheckState(pValue)) Then
            _tskMap.ol_client_id = Session("gs_ol_client").ToString()
            _tskMap.pref_phase_job_code_id = System.Guid.NewGuid()
            _tskMap.pref_phase_id = System.Guid.Parse(lsPhaseID)
            _tskMap.pref_job_code_id = System.Guid.Parse(pValue)
            _tskMap.Insert_pref_phases_job_codes()
            End If
        End If
        AssignParents(pChecked, pValue, pnode)

    End Sub


    ''' <summary>
    ''' Depth-first walk over the loaded descendants. Each child gets the same Checked state and a
    ''' matching link insert or delete. One pref_phases_job_codes object is reused, and all its key
    ''' fields are overwritten before each insert. Reassigning pnode inside the loop does not
    ''' disturb it, because For Each has already taken its enumerator from the original ChildNodes.
    ''' </summary>
    Private Sub CheckUncheckNodes(ByVal pChecked As Boolean, pValue As String, pnode As TreeNode)
        Dim lsPhaseID As String
        lsPhaseID = treeviewPhases.SelectedNode.Value
        Dim PhaseSubTaskmapID As Guid
        Dim _tskMap As New pref_phases_job_codes()
        Dim tNode As TreeNode
        For Each tNode In pnode.ChildNodes
            pnode = tNode
            pValue = tNode.Value
            tNode.Checked = pChecked

            If pChecked = True Then
                _tskMap.ol_client_id = Session("gs_ol_client").ToString()
                _tskMap.pref_phase_job_code_id = System.Guid.NewGuid()
                _tskMap.pref_phase_id = System.Guid.Parse(lsPhaseID)
                _tskMap.pref_job_code_id = System.Guid.Parse(pValue)
                _tskMap.Insert_pref_phases_job_codes()
            Else
                _tskMap.Delete_pref_phase_job_code_By_PhaseID(System.Guid.Parse(lsPhaseID), System.Guid.Parse(pValue))
            End If
            Call CheckUncheckNodes(pChecked, pValue, pnode)
        Next
    End Sub

    ''' <summary>
    ''' Raised when a job-code node marked PopulateOnDemand is expanded. It loads that node's
    ''' children using the node's id.
    ''' </summary>
    Private Sub treeviewJobCodes_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles treeviewJobCodes.TreeNodePopulate
        PopulateJobCodeSubLevel(e.Node.Value, e.Node)
    End Sub

    Protected Sub imgbtnDeletePhases_Click(sender As Object, e As ImageClickEventArgs) Handles imgbtnDeletePhases.Click
        delete_Phases()
    End Sub
    ''' <summary>
    ''' Deletes the selected phase in this order: the phase row, its tasks and task types, its
    ''' job-code links, then every descendant with the same cleanup. Finally the node is removed
    ''' from the tree and the panel is cleared. Descendants are found by their parent_id in the
    ''' database, so even unexpanded ones are removed.
    ''' </summary>
    Private Sub delete_Phases()
        If treeviewPhases.SelectedNode Is Nothing Then
            Exit Sub
        End If

        Dim nVal As TreeNode
        Dim vVal As TreeNode
        Dim _p As New pref_phases()

        _p.Delete_pref_phases(System.Guid.Parse(treeviewPhases.SelectedNode.Value))
        Call fp_DeletPhaseTasks(treeviewPhases.SelectedNode.Value)
        Call fp_DeletPhaseJobCodes(treeviewPhases.SelectedNode.Value)

        ' The selected node is saved and reselected so that the node removed below is the one that
        ' was deleted. A root node is removed from Nodes and a nested node from its parent's
        ' ChildNodes.
        vVal = treeviewPhases.SelectedNode
        Call fp_DeletePhaseChildren(treeviewPhases.SelectedNode.Value)
        vVal.Selected = True

        nVal = treeviewPhases.SelectedNode

        If nVal.Depth = 0 Then
            treeviewPhases.Nodes.Remove(nVal)
        Else
            nVal.Parent.ChildNodes.Remove(nVal)
        End If
        fp_ClearControls()
        LoadTemplatePhases()
    End Sub

    Private Sub fp_FindChildren()
        For Each nodeVal In treeviewPhases.SelectedNode.ChildNodes
            nodeVal.Selected = True
            fp_DeletePhase(nodeVal.Value)
            Call fp_DeletPhaseJobCodes(nodeVal.Value)
            Call fp_DeletPhaseTasks(nodeVal.value)
            Call fp_FindChildren()
        Next
    End Sub

    ''' <summary>
    ''' Deletes one phase row by id. Guid.Parse throws on a value that is not a GUID.
    ''' </summary>
    Private Sub fp_DeletePhase(ByVal pPhaseId As String)
        Dim _p As New pref_phases()

        _p.Delete_pref_phases(System.Guid.Parse(pPhaseId))

    End Sub

    ' Sub-phases at every depth, with their tasks and job-code links (read from the database, as
    ' the tree fills its nodes on demand).
    Private Sub fp_DeletePhaseChildren(ByVal pParentId As String)
        Dim _dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT pref_phase_id FROM pref_phases WHERE parent_id='" + fp_SqlGuid(pParentId) + "'")
        ' The walk is post-order: each child's own descendants are removed before the child's row,
        ' links and tasks. For example, for A→B→C, deleting A's children removes C first and then
        ' B.
        For Each _row As DataRow In _dt.Rows
            fp_DeletePhaseChildren(_row("pref_phase_id").ToString)
            fp_DeletePhase(_row("pref_phase_id").ToString)
            Call fp_DeletPhaseJobCodes(_row("pref_phase_id").ToString)
            Call fp_DeletPhaseTasks(_row("pref_phase_id").ToString)
        Next
    End Sub

    ''' <summary>
    ''' Resets the phase panel after a delete so no stale values of the removed phase remain.
    ''' </summary>
    Sub fp_ClearControls()
        txtPhaseDetails.Text = ""
        txtBudgetHrs.Text = ""
        chkActive.Checked = False
        chkCap.Checked = False
        chkHourly.Checked = False
        txtParentPhase.Text = ""
    End Sub

    ''' <summary>
    ''' Inserts a placeholder child phase, named "Edit Description" and inactive, under the selected
    ''' phase, then rebuilds the tree and selects the new node. sort_order is one more than the
    ''' largest value among rows with ol_client_id 1. For example, a maximum of 7 gives 8, and no
    ''' rows give 1.
    ''' </summary>
    Protected Sub cmdAddChild_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAddChild.Click
        If treeviewPhases.SelectedNode IsNot Nothing Then
            Dim _sPhaseId As String
            Dim _sPhasePath As String
            Dim p As pref_phases
            _sPhaseId = treeviewPhases.SelectedNode.Value
            _sPhasePath = treeviewPhases.SelectedNode.ValuePath
            p = New pref_phases()
            p.pref_phase_id = System.Guid.NewGuid()
            p.ol_client_id = Session("gs_ol_client").ToString()

            Dim sPrefphaseSortOrder As String
            Dim sSql As String
            sSql = "SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = 1;"
            sPrefphaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If sPrefphaseSortOrder = "" Then
                p.sort_order = 1
            Else
                p.sort_order = CInt(sPrefphaseSortOrder) + 1
            End If
            p.description = "Edit Description"
            p.active_flag = 0
            p.hourly_flag = 0
            p.parent_id = System.Guid.Parse(_sPhaseId)
            p.pref_project_types_id = CType(ViewState("ID"), Guid)
            p.Insert_pref_phases()

            ' The tree is cleared and rebuilt from the database because the new row is not in the
            ' in-memory tree. The rebuilt tree has only roots loaded, so the selection must expand
            ' down to the new node.
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            ' The new node's path is the parent's ValuePath, a "/" and the new id, which matches
            ' how ValuePath is built from node values.
            _sPhasePath = _sPhasePath & "/" & p.pref_phase_id.ToString
            fp_SelectNode(_sPhasePath, False)
            Call treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Selects the node at lsValuePath. When pIsParent is False, each ancestor is expanded first so
    ''' that nodes filled on demand exist. For example, "A/B/C" splits into [A,B,C]: i=0 expands "A"
    ''' and builds "A/B"; i=1 expands "A/B" and builds "A/B/C"; then FindNode("A/B/C") succeeds.
    ''' With the default True nothing is expanded, which only finds nodes already loaded, such as
    ''' roots. A path that does not resolve selects nothing.
    ''' </summary>
    Public Sub fp_SelectNode(lsValuePath As String, Optional pIsParent As Boolean = True)
        If pIsParent = False Then
            Dim lsArrNodeId() As String = lsValuePath.Split("/")
            For i As Integer = 0 To lsArrNodeId.Length - 2
                treeviewPhases.FindNode(lsArrNodeId(0)).Expand()
                lsArrNodeId(0) = lsArrNodeId(0) & "/" & lsArrNodeId(i + 1)
            Next
        End If
        Dim _node As TreeNode
        _node = treeviewPhases.FindNode(lsValuePath)
        If _node IsNot Nothing Then
            _node.Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Inserts a placeholder top-level phase for the current project type, with no parent_id. After
    ''' the rebuild it is found by its bare id, because a root's ValuePath equals its Value.
    ''' </summary>
    Protected Sub cmdAddRoot_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAddRoot.Click
        Dim p As pref_phases = New pref_phases()
        With p
            .pref_phase_id = System.Guid.NewGuid()
            .ol_client_id = Session("gs_ol_client").ToString()
            Dim sPrefphaseSortOrder As String
            Dim sSql As String
            sSql = "SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = 1;"
            sPrefphaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If sPrefphaseSortOrder = "" Then
                p.sort_order = 1
            Else
                p.sort_order = CInt(sPrefphaseSortOrder) + 1
            End If
            .description = "Edit Description"
            .active_flag = 0
            .hourly_flag = 0
            .pref_project_types_id = CType(ViewState("ID"), Guid)
            .Insert_pref_phases()
        End With

        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        Dim _sPhaseId As String
        Dim _node As TreeNode

        _sPhaseId = p.pref_phase_id.ToString
        _node = treeviewPhases.FindNode(_sPhaseId)
        _node.Selected = True
        Call treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    Protected Sub imgbtnSavePhases_Click(sender As Object, e As ImageClickEventArgs) Handles imgbtnSavePhases.Click
        Call update_Phases()

    End Sub
    ''' <summary>
    ''' Saves the selected phase's panel fields. It then applies the active flag to the phase and
    ''' all its descendants, deletes the links that were unchecked in the grid, rebuilds the tree,
    ''' reselects the phase and shows a confirmation.
    ''' </summary>
    Private Sub update_Phases()

        If treeviewPhases.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim pSearchString As String = treeviewPhases.SelectedNode.ValuePath
        Dim lbIsRoot As Boolean = treeviewPhases.SelectedNode.Depth = 0
        Dim lsPhaseID As String
        lsPhaseID = treeviewPhases.SelectedNode.Value

        Dim p As pref_phases
        p = New pref_phases()
        With p
            .pref_phase_id = System.Guid.Parse(lsPhaseID)

            'Phase Details
            If txtPhaseDetails.Text.Trim() <> "" Then .description = txtPhaseDetails.Text
            ' Budget hours are saved only when the text is numeric. CInt rounds half to even, so
            ' "7.5" becomes 8 and "6.5" becomes 6.
            If IsNumeric(txtBudgetHrs.Text.Trim()) Then .allocated = CInt(txtBudgetHrs.Text.Trim())
            ' CInt(True) is -1 in Visual Basic, so Abs maps a checked box to 1 and an unchecked
            ' box to 0.
            .active_flag = System.Math.Abs(CInt(chkActive.Checked))
            .hourly_flag = System.Math.Abs(CInt(chkHourly.Checked))
            .add_flag = System.Math.Abs(CInt(chkPhaseAdd.Checked))
            .Update_pref_phases(System.Guid.Parse(lsPhaseID))
        End With
        Dim _sql As String

        ' The recursive CTE pairs each phase with every ancestor. The anchor emits (phase, phase),
        ' and the recursive part climbs to the parent while carrying the original id. Filtering on
        ' the selected id then gives that phase and all its descendants. For example, with A→B→C
        ' and A selected, the rows for A carry A, B and C. DISTINCT removes the repeats that the
        ' LEFT JOIN adds for phases with several children.
        _sql += "WITH DirectReports ([pref_phase_id], [parent_id], pref_phase_id_all) AS"
        _sql += " ( SELECT a.[pref_phase_id], a.[parent_id], a.[pref_phase_id] AS pref_phase_id_all"
        _sql += " FROM pref_phases a LEFT JOIN pref_phases b" & vbTab & "ON a.pref_phase_id=b.parent_id"
        _sql += ""
        _sql += " UNION ALL"
        _sql += ""
        _sql += " SELECT e.[pref_phase_id], e.[parent_id], pref_phase_id_all "
        _sql += " FROM [pref_phases] AS e INNER JOIN DirectReports AS d ON e.[pref_phase_id] = d.[parent_id] )"
        _sql += ""
        _sql += " UPDATE pref_phases SET active_flag = " + System.Math.Abs(CInt(chkActive.Checked)).ToString + ""
        _sql += " WHERE pref_phase_id IN ("
        _sql += " SELECT DISTINCT pref_phase_id_all"
        _sql += " FROM DirectReports"
        _sql += " WHERE [pref_phase_id] = '" + lsPhaseID + "'"
        _sql += " );"

        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sql)

        '#### Job Codes Stuff


        Dim pjc As pref_phases_job_codes = New pref_phases_job_codes()

        For _row As Integer = 0 To gridCheckList.Items.Count() - 1
            ' A grid row whose first cell holds a link id, meaning it is not empty or "&nbsp;",
            ' and whose chkAssignedFlag is unchecked has that link deleted. A row with no link id
            ' and a checked box changes nothing.
            If (gridCheckList.Items(_row).Cells(0).Text & "" <> "&nbsp;" And gridCheckList.Items(_row).Cells(0).Text & "" <> "") AndAlso CInt(CType(gridCheckList.Items(_row).FindControl("chkAssignedFlag"), CheckBox).Checked) = 0 Then
                pjc.Delete_pref_phases_job_codes(Guid.Parse(gridCheckList.Items(_row).Cells(0).Text & ""))
            ElseIf (gridCheckList.Items(_row).Cells(0).Text & "" = "&nbsp;" Or gridCheckList.Items(_row).Cells(0).Text & "" = "") AndAlso CInt(CType(gridCheckList.Items(_row).FindControl("chkAssignedFlag"), CheckBox).Checked) <> 0 Then
                'ignore,, sababa they are duplicated or deleted, header is one
            End If
        Next
        ' The tree is rebuilt so the saved description appears. lbIsRoot is passed as pIsParent: a
        ' root is found directly by its id, while a nested phase needs its ancestors expanded
        ' first.
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        fp_SelectNode(pSearchString, lbIsRoot)
        Call treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project phase updated successfully.','MID'); </script>")
    End Sub
    ''' <summary>
    ''' Makes the selected phase top-level by setting its parent_id to NULL in the database. It does
    ''' nothing unless a parent name is shown and a phase is selected. Only the UPDATE statement
    ''' changes the row. The tree is then rebuilt, so the phase reappears among the roots.
    ''' </summary>
    Private Sub clear_Phase_Parent()
        If txtParentPhase.Text = "" Then
            Exit Sub
        End If
        If treeviewPhases.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim lsPhaseID As String
        lsPhaseID = treeviewPhases.SelectedNode.Value
        Dim p As pref_phases
        p = New pref_phases()
        p.pref_phase_id = System.Guid.Parse(lsPhaseID)
        p.description = txtPhaseDetails.Text
        p.parent_id = Nothing
        Dim _sql As String = "UPDATE pref_phases SET parent_id= NULL  WHERE pref_phase_id = '" & lsPhaseID & "';"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sql)
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        txtParentPhase.Text = ""
    End Sub

    ''' <summary>
    ''' Inserts a placeholder child job code under the selected code, then rebuilds the tree and
    ''' selects the new node by expanding its path. sort_order is one more than the largest among
    ''' its siblings for the session client, or 1 when it has none. cap_flag follows whichever radio
    ''' button is checked.
    ''' </summary>
    Protected Sub cmdAddChildJobcode_Click()
        If treeviewJobCodes.SelectedNode IsNot Nothing Then
            Dim _sJobcodeId As String
            Dim _sJobcodePath As String
            Dim p As pref_job_codes
            _sJobcodeId = treeviewJobCodes.SelectedNode.Value
            _sJobcodePath = treeviewJobCodes.SelectedNode.ValuePath
            p = New pref_job_codes()
            With p
                .pref_job_code_id = System.Guid.NewGuid()
                .ol_client_id = Session("gs_ol_client").ToString()
                Dim sPrefPhaseSortOrder As String
                Dim _sSql As String
                _sSql = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = " & .ol_client_id & "  AND parent_id='" + fp_SqlGuid(_sJobcodeId) + "';"
                sPrefPhaseSortOrder = mdlData.gf_ExecuteQueryScalar(_sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                If sPrefPhaseSortOrder = "" Then
                    p.sort_order = 1
                Else
                    p.sort_order = CInt(sPrefPhaseSortOrder) + 1
                End If
                .description = "Edit Description"
                If radBasic.Checked = True Then
                    .cap_flag = 1
                ElseIf radAdditional.Checked = True Then
                    .cap_flag = 0
                End If
                .active_flag = 0
                .parent_id = System.Guid.Parse(_sJobcodeId)
                .pref_project_types_id = CType(ViewState("ID"), Guid)
                .Insert_pref_job_codes()
            End With

            treeviewJobCodes.Nodes.Clear()
            PopulateJobCodeRootLevel()
            _sJobcodePath = _sJobcodePath & "/" & p.pref_job_code_id.ToString

            'select node
            fp_SelectJobCodeNode(_sJobcodePath, False)
            Call treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Works like fp_SelectNode but on the job-code tree. The node found is used directly, so
    ''' callers must pass a path that exists once its ancestors are expanded.
    ''' </summary>
    Public Sub fp_SelectJobCodeNode(lsValuePath As String, Optional pIsParent As Boolean = True)
        If pIsParent = False Then
            Dim lsArrNodeId() As String = lsValuePath.Split("/")
            For i As Integer = 0 To lsArrNodeId.Length - 2
                treeviewJobCodes.FindNode(lsArrNodeId(0)).Expand()
                lsArrNodeId(0) = lsArrNodeId(0) & "/" & lsArrNodeId(i + 1)
            Next
        End If
        Dim _node As TreeNode
        _node = treeviewJobCodes.FindNode(lsValuePath)
        _node.Selected = True
    End Sub

    Protected Sub btnDeleteJobcodes_Click(sender As Object, e As ImageClickEventArgs) Handles btnDeleteJobcodes.Click
        Call delete_JobCodes()
    End Sub

    ''' <summary>
    ''' Removes the selected code's descendants from the database first, then the code itself. If
    ''' the parent is left with no children, the parent row goes through Update_pref_job_codes.
    ''' Finally the node is removed from the tree and the panel is reset.
    ''' </summary>
    Private Sub delete_JobCodes()
        If treeviewJobCodes.SelectedNode Is Nothing Then
            Exit Sub
        End If


        Dim nVal As TreeNode
        Dim _jc As New pref_job_codes()

        Call fp_DeleteJobCodeChildren(treeviewJobCodes.SelectedNode.Value)

        _jc.Delete_pref_job_codes(System.Guid.Parse(treeviewJobCodes.SelectedNode.Value))
        If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
            Dim _sSql As String
            ' The count is taken after the delete, so 0 means the code just removed was the
            ' parent's last child.
            _sSql = "SELECT COUNT(pref_job_code_id) FROM pref_job_codes WHERE parent_id='" + fp_SqlGuid(treeviewJobCodes.SelectedNode.Parent.Value) + "'"
            _sSql = mdlData.gf_ExecuteQueryScalar(_sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If CInt(_sSql) = 0 Then
                Dim parentJobCode As New pref_job_codes
                parentJobCode.Update_pref_job_codes(System.Guid.Parse(treeviewJobCodes.SelectedNode.Parent.Value))
            End If
        End If

        nVal = treeviewJobCodes.SelectedNode

        If nVal.Depth = 0 Then
            treeviewJobCodes.Nodes.Remove(nVal)
        Else
            nVal.Parent.ChildNodes.Remove(nVal)
        End If


        fp_JobCodeClearControls()
        LoadTemplateJobcodes()
    End Sub

    ' Sub-codes at every depth (read from the database, as the tree fills its nodes on demand).
    Private Sub fp_DeleteJobCodeChildren(ByVal pParentId As String)
        Dim _jc As New pref_job_codes()
        Dim _dt As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), "SELECT pref_job_code_id FROM pref_job_codes WHERE parent_id='" + fp_SqlGuid(pParentId) + "'")
        ' The walk is post-order: grandchildren go before the child that owns them. For example,
        ' for A→B→C, deleting A's children removes C and then B.
        For Each _row As DataRow In _dt.Rows
            fp_DeleteJobCodeChildren(_row("pref_job_code_id").ToString)
            _jc.Delete_pref_job_codes(System.Guid.Parse(_row("pref_job_code_id").ToString))
        Next
    End Sub

    ''' <summary>
    ''' Resets the job-code panel after a delete. The radios fall back to Basic, the same default a
    ''' new root code would read.
    ''' </summary>
    Sub fp_JobCodeClearControls()

        txtJobCodeDetails.Text = ""
        txtBillRate.Text = ""
        chkJovcodeActive.Checked = False
        radAdditional.Checked = False
        radBasic.Checked = True
    End Sub

    Protected Sub imgbtnSaveJobcodes_Click(sender As Object, e As ImageClickEventArgs) Handles imgbtnSaveJobcodes.Click
        Call update_JobCodes()

    End Sub

    ''' <summary>
    ''' Saves the job-code panel. The active flag is applied to the code and all its descendants
    ''' with the same ancestor CTE as the phases use. The tree is then rebuilt, the code reselected
    ''' and the currency format reapplied.
    ''' </summary>
    Private Sub update_JobCodes()
        If treeviewJobCodes.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim pSearchString As String
        Dim lbIsRoot As Boolean
        Dim lsJobcodeId As String
        ' The text box holds a value formatted for the user's culture. It is converted to a plain
        ' system decimal first so that IsNumeric and CDbl below can read it, and it is reformatted
        ' at the end.
        txtBillRate.Text = CType(AOCulture.gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(txtBillRate.Text.Trim()), String)
        pSearchString = treeviewJobCodes.SelectedNode.ValuePath
        lbIsRoot = treeviewJobCodes.SelectedNode.Depth = 0
        lsJobcodeId = treeviewJobCodes.SelectedNode.Value
        Dim p As pref_job_codes
        p = New pref_job_codes()
        p.pref_job_code_id = System.Guid.Parse(lsJobcodeId)

        'Job Code Details
        If txtJobCodeDetails.Text.Trim() <> "" Then p.description = txtJobCodeDetails.Text
        ' A bill rate that does not convert to a number is not assigned, so no new rate is set on
        ' the object.
        If IsNumeric(txtBillRate.Text.Trim()) Then p.bill_rate = CDbl(txtBillRate.Text.Trim())
        If radBasic.Checked = True Then p.cap_flag = 1
        If radAdditional.Checked = True Then p.cap_flag = 0
        p.active_flag = System.Math.Abs(CInt(chkJovcodeActive.Checked))
        p.add_flag = System.Math.Abs(CInt(chkJobAdd.Checked))

        p.Update_pref_job_codes(System.Guid.Parse(lsJobcodeId))

        Dim _sql As String

        _sql += "WITH DirectReports ([pref_job_code_id], [parent_id], pref_job_code_id_all) AS"
        _sql += " ( SELECT a.[pref_job_code_id], a.[parent_id], a.[pref_job_code_id] AS pref_job_code_id_all"
        _sql += " FROM pref_job_codes a LEFT JOIN pref_job_codes b" & vbTab & "ON a.pref_job_code_id=b.parent_id"
        _sql += ""
        _sql += " UNION ALL"
        _sql += ""
        _sql += " SELECT e.[pref_job_code_id], e.[parent_id], pref_job_code_id_all "
        _sql += " FROM [pref_job_codes] AS e INNER JOIN DirectReports AS d ON e.[pref_job_code_id] = d.[parent_id] )"
        _sql += ""
        ' Only active_flag is cascaded. Bill rate, description and the other flags are written to
        ' the selected code alone.
        _sql += " UPDATE pref_job_codes SET active_flag = " + System.Math.Abs(CInt(chkJovcodeActive.Checked)).ToString + ""
        _sql += " WHERE pref_job_code_id IN ("
        _sql += " SELECT DISTINCT pref_job_code_id_all"
        _sql += " FROM DirectReports"
        _sql += " WHERE [pref_job_code_id] = '" + lsJobcodeId + "'"
        _sql += " );"

        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sql)
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        fp_SelectJobCodeNode(pSearchString, lbIsRoot)
        Call treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
        Page.ClientScript.RegisterClientScriptBlock(GetType(ContactEdit), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Project job code updated successfully.','MID'); </script>")
        AOCulture.gf_ApplyFormat(AOCulture.Format.Currency, txtBillRate)
    End Sub

    ''' <summary>
    ''' With pChecked False, pValue is passed to Delete_pref_phases_job_codes and the method
    ''' returns. Otherwise it inserts a new link between the selected phase and code pValue under
    ''' the session client.
    ''' </summary>
    Private Sub fp_AssignJobCodes(pChecked As Boolean, pValue As String)
        Dim lsPhaseID As String
        lsPhaseID = treeviewPhases.SelectedNode.Value
        Dim PhaseSubTaskmapID As Guid
        Dim _tskMap As New pref_phases_job_codes()
        If pChecked = False Then ' means uncheck
            _tskMap.Delete_pref_phases_job_codes(System.Guid.Parse(pValue))
            Exit Sub
        End If
        _tskMap.ol_client_id = Session("gs_ol_client").ToString()
        _tskMap.pref_phase_job_code_id = System.Guid.NewGuid()
        _tskMap.pref_phase_id = System.Guid.Parse(lsPhaseID)
        _tskMap.pref_job_code_id = System.Guid.Parse(pValue)
        _tskMap.Insert_pref_phases_job_codes()

    End Sub
    ''' <summary>
    ''' Loads the selected phase into the panel. A phase with no children shows its own editable
    ''' budget hours. A parent shows the read-only sum of the leaf budgets beneath it. The job-code
    ''' tree is shown only for phases without children, and its checkboxes are then refreshed.
    ''' </summary>
    Protected Sub treeviewPhases_SelectedNodeChanged(sender As Object, e As EventArgs) Handles treeviewPhases.SelectedNodeChanged
        Try
            Dim dr As DataRow
            Dim dt As DataTable

            ' Callers pass Nothing for both arguments after rebuilding or selecting. An empty
            ' SelectedValue means no phase is selected, so the panel is left unchanged.
            If treeviewPhases.SelectedValue = "" Then
                Exit Sub
            End If

            Dim _phaseval As String = fp_SqlGuid(treeviewPhases.SelectedNode.Value)

            Dim _sql As String
            _sql = "SELECT * FROM pref_phases WHERE pref_phase_id = '" & _phaseval & "';"

            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), _sql)

            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                'Phase Details
                txtPhaseDetails.Text = CStr(dr("description") & "")
                ' The COUNT result is compared numerically with 0. Zero children means a leaf,
                ' whose own allocated hours can be edited.
                If mdlData.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM pref_phases WHERE parent_id = '" & _phaseval & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection)) & "" = 0 Then
                    txtBudgetHrs.Text = CStr(dr("allocated") & "")
                    txtBudgetHrs.Enabled = True
                Else
                    ' Leaves seed total_allocated with their own allocated hours and parents seed
                    ' null. The recursion carries each leaf's value up to every ancestor, and SUM
                    ' ignores nulls. For example, parent A with leaves B (10) and C (5) shows 15.
                    _sql = "WITH DirectReports ([pref_phase_id], [parent_id], total_allocated)"
                    _sql += " AS"
                    _sql += " ("
                    _sql += vbTab & "SELECT a.[pref_phase_id], a.[parent_id], "
                    _sql += vbTab & "CASE WHEN b.[pref_phase_id] IS NULL THEN a.[allocated] END AS total_allocated"
                    _sql += vbTab & "FROM pref_phases a LEFT JOIN pref_phases b"
                    _sql += vbTab & "ON a.pref_phase_id=b.parent_id "
                    _sql += " "
                    _sql += "   UNION ALL"
                    _sql += " "
                    _sql += " "
                    _sql += "   SELECT e.[pref_phase_id], e.[parent_id], total_allocated"
                    _sql += "   FROM [pref_phases] AS e"
                    _sql += "   INNER JOIN DirectReports AS d"
                    _sql += "   ON e.[pref_phase_id] = d.[parent_id]"
                    _sql += " )"
                    _sql += " "
                    _sql += " SELECT SUM(total_allocated)"
                    _sql += " FROM DirectReports"
                    _sql += " WHERE [pref_phase_id] = '" + _phaseval + "'"

                    txtBudgetHrs.Text = mdlData.gf_ExecuteQueryScalar(_sql, CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
                    txtBudgetHrs.Enabled = False
                End If
                If dt.Rows(0)("active_flag").ToString <> "0" Then chkActive.Checked = True Else chkActive.Checked = False
                If dt.Rows(0)("hourly_flag").ToString <> "0" Then chkHourly.Checked = True Else chkHourly.Checked = False
                If dt.Rows(0)("add_flag").ToString <> "0" Then chkPhaseAdd.Checked = True Else chkPhaseAdd.Checked = False
                If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                    txtParentPhase.Text = treeviewPhases.SelectedNode.Parent.Text
                    hdnParentPhaseId.Value = dr("parent_id").ToString
                Else
                    txtParentPhase.Text = ""
                End If
            End If

            dt.Dispose()
            dr = Nothing

            Dim ldbSkipJobcodedisplay As Boolean
            ' The hourly checkbox can be edited only on top-level phases.
            If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
                chkHourly.Enabled = False
            Else
                chkHourly.Enabled = True
            End If
            ' A phase with loaded children hides the job-code tree and skips the checkbox refresh.
            If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                treeviewJobCodes.Visible = False
                ldbSkipJobcodedisplay = True
            Else
                treeviewJobCodes.Visible = True
                Call fp_fillCheckList()
            End If
            If Not ldbSkipJobcodedisplay Then
                ' A phase with children that are not yet loaded still has 0 ChildNodes, but
                ' PopulateOnDemand marks it. It is hidden here too, so job codes show only for
                ' phases that have no children in the database.
                treeviewJobCodes.Visible = If(treeviewPhases.SelectedNode.PopulateOnDemand, False, True)
            End If
        Catch Ex As Exception
            ' If loading fails, the panel is cleared so it does not show the previous phase's
            ' values under the new selection.
            fp_ClearControls()
            Alert.Show("The selected phase could not be loaded.")
        End Try

    End Sub

    ''' <summary>
    ''' Saves through update_Phases, which registers its own update message, and also registers a
    ''' startup script with a general saved message.
    ''' </summary>
    Protected Sub lnkbtnSavePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnSavePhases.Click
        Call update_Phases()
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    Protected Sub lnkbtnDeletePhases_Click(sender As Object, e As EventArgs) Handles lnkbtnDeletePhases.Click
        delete_Phases()
    End Sub

    Protected Sub lnkbtnDeleteJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnDeleteJobcodes.Click
        delete_JobCodes()
    End Sub

    ''' <summary>
    ''' Runs clear_Phase_Parent, which acts only when a parent is shown and a phase is selected.
    ''' </summary>
    Protected Sub cmdClearPhaseParent_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClearPhaseParent.Click
        Call clear_Phase_Parent()

    End Sub

    Protected Sub btnPhaseOk_Click(sender As Object, e As EventArgs) Handles btnPhaseOk.Click

    End Sub

    ''' <summary>
    ''' Builds an active phase from a DataRow and inserts it, keeping the row's own id. For a child
    ''' row it returns the id, ";" and the parent id followed by an apostrophe. For a root row,
    ''' whose parent_id is empty or the empty GUID, it returns an empty string.
    ''' </summary>
    Private Function fp_InsertPhase(ByVal dRow As DataRow) As String
        Dim p As pref_phases
        p = New pref_phases()
        Dim lbChild As Boolean = True
        Dim lsPath As String = ""
        p.pref_phase_id = System.Guid.NewGuid()
        p.ol_client_id = Session("gs_ol_client").ToString()

        Dim sPrefphaseSortOrder As String
        Dim sSql As String
        sSql = "SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = 1;"
        sPrefphaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If sPrefphaseSortOrder = "" Then
            p.sort_order = 1
        Else
            p.sort_order = CInt(sPrefphaseSortOrder) + 1
        End If
        p.description = CStr(dRow("description"))
        p.active_flag = 1
        p.hourly_flag = 0
        ' The row's id replaces the fresh GUID set earlier, so the inserted phase keeps its source
        ' id and children can still refer to it.
        p.pref_phase_id = CType(dRow("pref_phase_id"), Guid)

        'this is root part

        If dRow("parent_id").ToString = "" OrElse dRow("parent_id").ToString = "00000000-0000-0000-0000-000000000000" Then
            lbChild = False
        End If

        If lbChild Then
            lsPath = p.pref_phase_id.ToString & ";" & dRow("parent_id").ToString & "'"
        End If
        p.Insert_pref_phases()
        Return lsPath

    End Function

    ''' <summary>
    ''' Inserts every row of dtTemp whose parent_id is pParentID, each followed at once by its own
    ''' subtree, so parents are always inserted before their children. lsTemp is ByVal and the
    ''' recursive result is not kept, so the string returned holds only the paths of the direct
    ''' children.
    ''' </summary>
    Private Function fp_FindPrefPhaseChildren(ByVal dtTemp As DataTable, ByVal pParentID As String, ByVal lsTemp As String) As String

        Dim drFiltered As DataRow() = dtTemp.[Select]("parent_id='" + pParentID + "'")
        For Each dRow As DataRow In drFiltered

            lsTemp += fp_InsertPhase(dRow)
            fp_FindPrefPhaseChildren(dtTemp, dRow("pref_phase_id").ToString, lsTemp)

        Next
        Return lsTemp

    End Function

    ''' <summary>
    ''' Inserts a placeholder top-level phase just as cmdAddRoot_Click does, then selects it by its
    ''' bare id and loads its panel.
    ''' </summary>
    Protected Sub linkAddMainphase_Click(sender As Object, e As EventArgs) Handles linkAddMainphase.Click
        Dim p As pref_phases
        p = New pref_phases()
        p.pref_phase_id = System.Guid.NewGuid()
        p.ol_client_id = Session("gs_ol_client").ToString()
        Dim sPrefphaseSortOrder As String
        Dim sSql As String
        sSql = "SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = 1;"
        sPrefphaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If sPrefphaseSortOrder = "" Then
            p.sort_order = 1
        Else
            p.sort_order = CInt(sPrefphaseSortOrder) + 1
        End If
        p.description = "Edit Description"
        p.active_flag = 0
        p.hourly_flag = 0
        p.pref_project_types_id = CType(ViewState("ID"), Guid)

        p.Insert_pref_phases()
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        Dim _sPhaseId As String
        Dim _node As TreeNode

        _sPhaseId = p.pref_phase_id.ToString
        _node = treeviewPhases.FindNode(_sPhaseId)
        _node.Selected = True
        Call treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Like cmdAddChild_Click, but sort_order is taken only among the new phase's siblings. After
    ''' the insert, the parent id goes through Update_pref_phases on an otherwise unset object, and
    ''' then the tree is rebuilt and expanded to the new node.
    ''' </summary>
    Protected Sub linkAddChildPhase_Click(sender As Object, e As EventArgs) Handles linkAddChildPhase.Click
        If treeviewPhases.SelectedNode IsNot Nothing Then
            Dim _sPhaseId As String
            Dim _sPhasePath As String
            Dim p As pref_phases
            _sPhaseId = treeviewPhases.SelectedNode.Value
            _sPhasePath = treeviewPhases.SelectedNode.ValuePath
            p = New pref_phases()
            p.pref_phase_id = System.Guid.NewGuid()
            p.ol_client_id = Session("gs_ol_client").ToString()

            Dim sPrefphaseSortOrder As String
            Dim sSql As String
            sSql = "SELECT max(sort_order) FROM pref_phases WHERE ol_client_id = 1 AND parent_id='" & fp_SqlGuid(_sPhaseId) & "';"
            sPrefphaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            If sPrefphaseSortOrder = "" Then
                p.sort_order = 1
            Else
                p.sort_order = CInt(sPrefphaseSortOrder) + 1
            End If
            p.description = "Edit Description"
            p.active_flag = 0
            p.hourly_flag = 0
            p.parent_id = System.Guid.Parse(_sPhaseId)
            p.pref_project_types_id = CType(ViewState("ID"), Guid)
            p.Insert_pref_phases()

            Dim oPhasesNoUse As pref_phases
            oPhasesNoUse = New pref_phases()
            Call oPhasesNoUse.Update_pref_phases(p.parent_id)
            treeviewPhases.Nodes.Clear()
            fp_PopulateRootLevel()
            _sPhasePath = _sPhasePath & "/" & p.pref_phase_id.ToString
            fp_SelectNode(_sPhasePath, False)
            Call treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The link and the image button share one path for adding a child job code.
    ''' </summary>
    Private Sub linkAddChildJobcode_Click(sender As Object, e As EventArgs) Handles linkAddChildJobcode.Click

        cmdAddChildJobcode_Click()
    End Sub

    ''' <summary>
    ''' Makes the selected job code top-level by setting its parent_id to NULL. It requires a shown
    ''' parent and a selected code. The job-code tree is then rebuilt with only its roots loaded.
    ''' </summary>
    Protected Sub cmdClearJobCodeParent_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClearJobCodeParent.Click
        If txtJobcodeParent.Text = "" Then
            Exit Sub
        End If
        If treeviewJobCodes.SelectedNode Is Nothing Then
            Exit Sub
        End If

        Dim lsJobcodeId As String

        lsJobcodeId = treeviewJobCodes.SelectedNode.Value
        Dim p As pref_job_codes

        p = New pref_job_codes()
        p.pref_job_code_id = System.Guid.Parse(lsJobcodeId)
        p.description = txtJobCodeDetails.Text

        Dim _lb As String

        If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
            _lb = 1
        Else
            _lb = "NULL"
        End If

        Dim _sql As String = "UPDATE pref_job_codes SET parent_id= NULL  WHERE  pref_job_code_id = '" & lsJobcodeId & "';"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sql)
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        txtJobcodeParent.Text = ""
    End Sub

    Protected Sub linkAddMainJobcode_Click(sender As Object, e As EventArgs) Handles linkAddMainJobcode.Click
        Call AddRootJobcodes()
    End Sub
    ''' <summary>
    ''' Inserts a placeholder top-level job code for the current project type. sort_order is one
    ''' more than the largest among rows with ol_client_id 1, and cap_flag follows the radio
    ''' buttons. The new code is then selected by its bare id and loaded.
    ''' </summary>
    Private Sub AddRootJobcodes()
        Dim p As pref_job_codes
        p = New pref_job_codes()
        p.pref_job_code_id = System.Guid.NewGuid()
        p.ol_client_id = Session("gs_ol_client").ToString()
        Dim sPrefPhaseSortOrder As String
        Dim sSql As String
        sSql = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1;"
        sPrefPhaseSortOrder = mdlData.gf_ExecuteQueryScalar(sSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If sPrefPhaseSortOrder = "" Then
            p.sort_order = 1
        Else
            p.sort_order = CInt(sPrefPhaseSortOrder) + 1
        End If
        p.description = "Edit Description"
        If radBasic.Checked = True Then
            p.cap_flag = 1
        ElseIf radAdditional.Checked = True Then
            p.cap_flag = 0
        End If
        p.active_flag = 0
        p.pref_project_types_id = CType(ViewState("ID"), Guid)
        p.Insert_pref_job_codes()
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        Dim _sJobcodeId As String

        Dim _node As TreeNode

        _sJobcodeId = p.pref_job_code_id.ToString
        _node = treeviewJobCodes.FindNode(_sJobcodeId)

        _node.Selected = True
        Call treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Saves through update_JobCodes and also registers a general saved message as a startup
    ''' script.
    ''' </summary>
    Protected Sub lnkbtnSaveJobcodes_Click(sender As Object, e As EventArgs) Handles lnkbtnSaveJobcodes.Click
        Call update_JobCodes()
        ScriptManager.RegisterStartupScript(Page, GetType(ContactEdit), "Alert Message", "javascript: gf_DisplayUpdateAddMessage('Information saved successfully.','MID');", True)
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so the delete prompts reflect the selection that
    ''' the postback left behind. A prompt mentions sub-items only when children are loaded in the
    ''' tree. Any error here is ignored, so rendering continues.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' Delete confirmation messages
        Try
            Dim _msg As String = "Are you sure you want to delete this job code?"
            If treeviewJobCodes.SelectedNode IsNot Nothing Then
                ' if it has child then here
                If treeviewJobCodes.SelectedNode.ChildNodes.Count > 0 Then
                    _msg = "Are you sure you want to delete this job code and all the sub-codes?"
                End If
            End If
            ' The button's client click returns the confirm result, and a false result cancels the
            ' postback, so nothing is deleted.
            btnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" + _msg + "');")
            lnkbtnDeleteJobcodes.Attributes.Add("OnClick", "return confirm('" + _msg + "');")

            _msg = "Are you sure you want to delete this phase?"
            If treeviewPhases.SelectedNode IsNot Nothing Then
                ' if it has child then here
                If treeviewPhases.SelectedNode.ChildNodes.Count > 0 Then
                    _msg = "Are you sure you want to delete this phase and all the sub-phases?"
                End If
            End If
            imgbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" + _msg + "');")
            lnkbtnDeletePhases.Attributes.Add("OnClick", "return confirm('" + _msg + "');")

            hdnDecimalSeparator.Value = AOCulture.gf_getDecimalSeparator

        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every job code of the current project type with the system defaults: it deletes
    ''' them, then loads the defaults filtered by project type. The tree is rebuilt, and the phase
    ''' handler is run again so that job-code visibility and checkboxes are refreshed.
    ''' </summary>
    Private Sub linkLoadDefJobcodes_Click(sender As Object, e As EventArgs) Handles linkLoadDefJobcodes.Click
        Dim oPref As preferences
        oPref = New preferences()
        Dim lsSql As String
        lsSql = "DELETE FROM pref_job_codes WHERE pref_project_types_id='" & ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
        oPref.gp_LoadSystemDefaults("pref_job_codes", "WHERE pref_project_types_id={" & ViewState("ID").ToString & "}")
        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces every phase of the current project type with the system defaults, rebuilds the
    ''' tree, selects the first root when there is one and reloads the panel.
    ''' </summary>
    Private Sub linkLoadDefPhases_Click(sender As Object, e As EventArgs) Handles linkLoadDefPhases.Click
        Dim oPhases As preferences
        oPhases = New preferences()
        Dim lsSql As String
        lsSql = "DELETE FROM pref_phases WHERE pref_project_types_id='" & ViewState("ID").ToString & "'"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
        oPhases.gp_LoadSystemDefaults("pref_phases", "WHERE pref_project_types_id={" & ViewState("ID").ToString & "}")
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        If treeviewPhases.Nodes.Count > 0 Then
            treeviewPhases.Nodes(0).Selected = True
        End If
        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)
    End Sub

    'lnkPhaseMoveUp_Click
    Private Sub lnkPhaseMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPhaseMoveUp.Click, lnkPhaseMoveDown.Click
        ' One handler serves both buttons, and sender.ID picks the direction. For a nested phase
        ' the full ValuePath is kept so it can be reselected by expanding its ancestors. A root is
        ' reselected by its id.
        Dim tvSelNodeVal, tvSelNodeParentPath As String
        Dim tvSelNode As TreeNode
        tvSelNodeVal = treeviewPhases.SelectedNode.Value
        tvSelNodeParentPath = ""
        If treeviewPhases.SelectedNode.Parent IsNot Nothing Then
            tvSelNodeParentPath = treeviewPhases.SelectedNode.ValuePath
        End If


        If sender.ID = lnkPhaseMoveUp.ID Then
            SetPhaseSortOrder(tvSelNodeVal, treeviewPhases.SelectedNode, "MoveUp", "pref_phases")
        Else
            SetPhaseSortOrder(tvSelNodeVal, treeviewPhases.SelectedNode, "MoveDown", "pref_phases")
        End If


        ' The tree is rebuilt so the nodes reappear in their new sort order, and then the moved
        ' phase is reselected.
        treeviewPhases.Nodes.Clear()
        fp_PopulateRootLevel()
        If tvSelNodeParentPath = "" Then
            fp_SelectNode(tvSelNodeVal)
        Else
            fp_SelectNode(tvSelNodeParentPath, False)
        End If

        treeviewPhases_SelectedNodeChanged(Nothing, Nothing)

    End Sub
    'lnkJobCodeMoveUp_Click
    Private Sub lnkJobCodeMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkJobCodeMoveUp.Click, lnkJobCodeMoveDown.Click
        ' Job-code version of the move handler. It saves the path or id before the swap so the
        ' same code can be reselected after the rebuild.
        Dim tvSelNodeVal, tvSelNodeParentPath As String
        Dim tvSelNode As TreeNode
        tvSelNodeVal = treeviewJobCodes.SelectedNode.Value
        tvSelNodeParentPath = ""
        If treeviewJobCodes.SelectedNode.Parent IsNot Nothing Then
            tvSelNodeParentPath = treeviewJobCodes.SelectedNode.ValuePath
        End If


        If sender.ID = lnkJobCodeMoveUp.ID Then
            SetJobCodeSortOrder(treeviewJobCodes.SelectedNode.Value, treeviewJobCodes.SelectedNode, "MoveUp")
        Else
            SetJobCodeSortOrder(treeviewJobCodes.SelectedNode.Value, treeviewJobCodes.SelectedNode, "MoveDown")
        End If


        treeviewJobCodes.Nodes.Clear()
        PopulateJobCodeRootLevel()
        If tvSelNodeParentPath = "" Then
            fp_SelectJobCodeNode(tvSelNodeVal)
        Else
            fp_SelectJobCodeNode(tvSelNodeParentPath, False)
        End If

        treeviewJobCodes_SelectedNodeChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Swaps the selected row's sort_order with its nearest sibling above or below. For example,
    ''' with siblings at 2, 5 and 9, moving the 5 up finds 2, sets that row to 5 and the selected
    ''' row to 2. When there is no sibling in that direction, the query returns empty and nothing
    ''' changes. pTable selects the id column.
    ''' </summary>
    Private Sub SetPhaseSortOrder(selNodeVal As String, _node As TreeNode, sortType As String, pTable As String)
        If _node Is Nothing Then Return
        selNodeVal = fp_SqlGuid(selNodeVal)
        Dim _oPref As pref_phases = New pref_phases()
        Dim ls_sel_nodeID, ls_parent_id, lsSql As String
        Dim lsSortOrder, lsSelSortOrder As String
        Dim _for As String
        If pTable = "pref_phases" Then
            _for = "pref_phase_id"
        ElseIf pTable = "pref_job_codes" Then
            _for = "pref_job_code_id"
        End If

        ' An empty result means the row was not found, and the method stops before building any
        ' comparison.
        lsSql = "SELECT sort_order FROM " & pTable & " WHERE " & _for & " = '" + selNodeVal + "';"
        lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If lsSelSortOrder = "" Then
            Exit Sub
        End If


        'get sortorder of parent
        If _node.Parent Is Nothing Then
            ' Root siblings are the rows with no parent in the current project type. Nested
            ' siblings share the parent's id.
            ls_parent_id = " AND parent_id IS NULL AND pref_project_types_id = '" + fp_SqlGuid(ViewState("ID").ToString) + "'"
        Else
            ls_parent_id = " AND parent_id = '" + fp_SqlGuid(_node.Parent.Value) + "'"
        End If

        ' The nearest sibling above or below; sort orders need not be consecutive.
        If sortType = "MoveUp" Then
            lsSql = "SELECT MAX(sort_order) FROM " & pTable & " WHERE sort_order < " & CInt(lsSelSortOrder) & ls_parent_id + ";"
        Else
            lsSql = "SELECT MIN(sort_order) FROM " & pTable & " WHERE sort_order > " & CInt(lsSelSortOrder) & ls_parent_id + ";"
        End If
        lsSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If lsSortOrder = "" Then
            Exit Sub
        End If

        lsSql = "SELECT " & _for & " FROM " & pTable & " WHERE sort_order='" & lsSortOrder & "'" & ls_parent_id + ";"
        ls_sel_nodeID = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
        If ls_sel_nodeID = "" Then
            Exit Sub
        End If

        ' The neighbour takes the old value first, then the selected row takes the neighbour's
        ' value. Both updates keep the sibling filter.
        lsSql = "UPDATE " & pTable & " SET sort_order='" & CInt(lsSelSortOrder) & "' WHERE " & _for & "='" & ls_sel_nodeID & "'" & ls_parent_id + ";"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

        lsSql = "UPDATE " & pTable & " SET sort_order='" & lsSortOrder & "' WHERE " & _for & "='" & selNodeVal & "'" & ls_parent_id + ";"
        gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
    End Sub

    ''' <summary>
    ''' Tasks are deleted first because they are reached through their task type's pref_phase_id.
    ''' Deleting the task types first would leave the join with nothing to match. Any error is
    ''' ignored, so phase deletion continues.
    ''' </summary>
    Private Sub fp_DeletPhaseTasks(ByVal pPhaseId As String)
        Try
            Dim _sSql As String
            _sSql = "delete pt from pref_task pt inner join pref_task_type ptt on pt.pref_task_type_id=ptt.pref_task_type_id where ptt.pref_phase_id='" + fp_SqlGuid(pPhaseId) + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sSql)

            _sSql = "delete from pref_task_type WHERE pref_phase_id='" + fp_SqlGuid(pPhaseId) + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sSql)

        Catch Ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Removes every job-code link of one phase. Any error is ignored, so the caller's delete
    ''' continues.
    ''' </summary>
    Private Sub fp_DeletPhaseJobCodes(ByVal pPhaseId As String)
        Try
            Dim _sSql As String
            _sSql = "delete from pref_phases_job_codes WHERE pref_phase_id='" + fp_SqlGuid(pPhaseId) + "'"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), _sSql)
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parsing and reformatting means only text in the standard hyphenated GUID form reaches the
    ''' SQL strings. Anything else throws FormatException.
    ''' </summary>
    Private Function fp_SqlGuid(ByVal pValue As String) As String
        Return System.Guid.Parse(pValue).ToString()
    End Function

    ''' <summary>
    ''' Swaps a job code's sort_order with its nearest sibling. Before moving a top-level code,
    ''' fp_ManageSortOrder separates any codes that share its current value. MoveUp stops at 1 and
    ''' MoveDown stops at the sibling maximum. Exceptions, such as CInt on an empty result, are
    ''' caught and the move is dropped.
    ''' </summary>
    Private Sub SetJobCodeSortOrder(selNodeVal As String, _node As TreeNode, sortType As String)
        Try
            If _node Is Nothing Then Return
            selNodeVal = fp_SqlGuid(selNodeVal)
            Dim _oPref As pref_job_codes = New pref_job_codes()
            Dim ls_sel_nodeID, lsSql As String
            Dim lsSelSortOrder, _maxSortOrder As String
            Dim selSortOrder As Integer

            lsSql = "SELECT sort_order FROM pref_job_codes WHERE pref_job_code_id = '" + selNodeVal + "';"
            lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
            Dim _jParentID As String = treeviewJobCodes.SelectedNode.ValuePath
            selSortOrder = CInt(lsSelSortOrder)
            If _node.Parent Is Nothing Then
                _maxSortOrder = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id IS NULL;"
                _maxSortOrder = mdlData.gf_ExecuteQueryScalar(_maxSortOrder, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                ' This runs before any comparison, so top-level codes that share the selected
                ' value are spread out before the neighbour is chosen.
                fp_ManageSortOrder(selSortOrder)
                If sortType = "MoveUp" Then
                    If lsSelSortOrder = "" Or lsSelSortOrder = "1" Then
                        fp_ManageSortOrder(selSortOrder)
                        Exit Sub
                    End If
                    lsSql = " SELECT MAX(sort_order) FROM pref_job_codes WHERE sort_order <" + CInt(lsSelSortOrder).ToString() + " AND parent_id IS NULL;"
                    lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If lsSelSortOrder = "" Then
                        fp_ManageSortOrder(selSortOrder)
                    End If
                    lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" + CInt(lsSelSortOrder).ToString() + " AND parent_id IS NULL;"
                    ls_sel_nodeID = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

                    If ls_sel_nodeID = "" Then
                        Exit Sub
                    End If
                    ' The neighbour receives the old sort value before the selected code takes the
                    ' neighbour's value. The two updates are separate statements and are not
                    ' wrapped in a transaction.
                    lsSql = "UPDATE pref_job_codes SET sort_order='" + selSortOrder.ToString() + "' WHERE pref_job_code_id='" + ls_sel_nodeID + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

                    lsSql = "UPDATE pref_job_codes SET sort_order=" + CInt(lsSelSortOrder).ToString() + " WHERE pref_job_code_id='" + selNodeVal + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
                Else
                    If lsSelSortOrder = "" Or lsSelSortOrder = _maxSortOrder Then
                        Exit Sub
                    End If
                    lsSql = " SELECT MIN(sort_order) FROM pref_job_codes WHERE sort_order >" + CInt(lsSelSortOrder).ToString() + " AND parent_id IS NULL;"
                    lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    If lsSelSortOrder = "" Then
                        fp_ManageSortOrder(selSortOrder)
                    End If

                    lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" + CInt(lsSelSortOrder).ToString() + " AND parent_id IS NULL;"
                    ls_sel_nodeID = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))

                    If ls_sel_nodeID = "" Then
                        Exit Sub
                    End If
                    lsSql = "UPDATE pref_job_codes SET sort_order=" + selSortOrder.ToString() + "  WHERE pref_job_code_id='" + ls_sel_nodeID + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

                    lsSql = "UPDATE pref_job_codes SET sort_order=" + CInt(lsSelSortOrder).ToString() + " WHERE pref_job_code_id='" + selNodeVal + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

                End If
            Else
                'get sortorder of parent
                If _node.ChildNodes.Count > 0 Then
                    _maxSortOrder = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id IS NULL;"
                Else
                    _maxSortOrder = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id='" + fp_SqlGuid(_node.Parent.Value) + "';"
                    _maxSortOrder = mdlData.gf_ExecuteQueryScalar(_maxSortOrder, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                End If
                If sortType = "MoveUp" Then
                    If lsSelSortOrder = "" Or lsSelSortOrder = "1" Then
                        Exit Sub
                    End If

                    ' For child codes, siblings are the codes with the same parent, so only codes
                    ' under that parent compete for the nearest lower value.
                    lsSql = " SELECT MAX(sort_order) FROM pref_job_codes WHERE sort_order <" + CInt(lsSelSortOrder).ToString() + " AND parent_id='" + fp_SqlGuid(_node.Parent.Value) + "';"
                    lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" + CInt(lsSelSortOrder).ToString() + " AND parent_id='" + fp_SqlGuid(_node.Parent.Value) + "';"
                    If lsSelSortOrder = "" Then
                        fp_ManageSortOrder(selSortOrder, _node.Parent.Value)
                    End If

                    ls_sel_nodeID = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    lsSql = "UPDATE pref_job_codes SET sort_order=" + selSortOrder.ToString() + " WHERE pref_job_code_id='" + ls_sel_nodeID + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

                    lsSql = "UPDATE pref_job_codes SET sort_order=" + CInt(lsSelSortOrder).ToString() + " WHERE  pref_job_code_id='" + selNodeVal + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
                Else
                    If lsSelSortOrder = _maxSortOrder Then
                        Exit Sub
                    End If
                    lsSql = " SELECT MIN(sort_order) FROM pref_job_codes WHERE sort_order >" + CInt(lsSelSortOrder).ToString() + " AND parent_id='" + fp_SqlGuid(_node.Parent.Value) + "';"
                    lsSelSortOrder = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" + CInt(lsSelSortOrder).ToString() + " AND parent_id='" + fp_SqlGuid(_node.Parent.Value) + "';"
                    If lsSelSortOrder = "" Then
                        fp_ManageSortOrder(selSortOrder, _node.Parent.Value)
                    End If

                    ls_sel_nodeID = mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection))
                    lsSql = "UPDATE pref_job_codes SET sort_order=" + selSortOrder.ToString() + " WHERE  pref_job_code_id='" + ls_sel_nodeID + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)

                    lsSql = "UPDATE pref_job_codes SET sort_order=" + CInt(lsSelSortOrder).ToString() + " WHERE pref_job_code_id='" + selNodeVal + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Finds the job codes at curSortOrder among the same siblings: children of parentId, or
    ''' top-level codes when it is empty. When there is more than one, each gets its own value above
    ''' the current maximum. For example, two codes at 4 with a maximum of 9 become 10 and 11. One
    ''' match or none changes nothing, and errors are ignored.
    ''' </summary>
    Private Sub fp_ManageSortOrder(curSortOrder As Integer, Optional parentId As String = "")

        Try
            Dim dt As DataTable
            Dim lsSql As String
            If parentId <> "" Then
                lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE sort_order=" + curSortOrder.ToString() + " AND parent_id ='" + fp_SqlGuid(parentId) + "';"
            Else
                lsSql = "SELECT pref_job_code_id FROM pref_job_codes WHERE  sort_order=" + curSortOrder.ToString() + " AND parent_id IS NULL;"
            End If
            dt = New DataTable()
            dt = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 1 Then
                Dim maxSort As Integer
                If parentId <> "" Then
                    lsSql = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1  AND parent_id ='" + fp_SqlGuid(parentId) + "';"
                Else
                    lsSql = "SELECT max(sort_order) FROM pref_job_codes WHERE ol_client_id = 1 AND parent_id IS NULL;"
                End If

                maxSort = CInt(mdlData.gf_ExecuteQueryScalar(lsSql, CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection)))
                For k As Integer = 0 To dt.Rows.Count - 1
                    lsSql = "UPDATE pref_job_codes SET sort_order=" + (maxSort + 1).ToString() + " WHERE pref_job_code_id='" + dt.Rows(k)("pref_job_code_id").ToString() + "';"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), SqlClient.SqlConnection), lsSql)
                    maxSort = maxSort + 1
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
