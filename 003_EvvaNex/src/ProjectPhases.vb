''' <summary>
''' Loads active leaf phases of active projects from SQL Server, giving each a path name built from
''' its ancestor phases, and carries one phase's ID, name, parent ID and project as string
''' properties. GetProjectPhases builds a single T-SQL string: a fixed hierarchical query, then
''' optional project, last-update and caller filters, and returns the DataTable that
''' gf_GetDataTableSQL loads for it. With no filters at all it restricts phases to a capped set of
''' active project IDs instead. No ORDER BY is added, so row order is whatever SQL Server returns.
''' </summary>
Public Class ProjectPhases
    Private _phaseid As String = String.Empty
    Private _phasename As String = String.Empty
    Private _projid As String = String.Empty
    Private _projName As String = String.Empty
    Private _parentphaseid As String = String.Empty

    Sub New()
    End Sub

    ''' <summary>
    ''' Sets only PhaseID; the other fields stay empty strings until assigned.
    ''' </summary>
    Sub New(ByVal phaseid As String)
        _phaseid = phaseid
    End Sub

    Public Property PhaseID() As String
        Get
            Return _phaseid
        End Get
        Set(ByVal value As String)
            _phaseid = value
        End Set
    End Property

    Public Property PhaseName() As String
        Get
            Return _phasename
        End Get
        Set(ByVal value As String)
            _phasename = value
        End Set
    End Property

    Public Property ParentPhaseID() As String
        Get
            Return _parentphaseid
        End Get
        Set(ByVal value As String)
            _parentphaseid = value
        End Set
    End Property

    Public Property ProjID() As String
        Get
            Return _projid
        End Get
        Set(ByVal value As String)
            _projid = value
        End Set
    End Property

    Public Property ProjName() As String
        Get
            Return _projName
        End Get
        Set(ByVal value As String)
            _projName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns PhaseID, phase_name_long, phasename, ParentPhaseID, ProjectID and ProjectName, at
    ''' most maxNumberOfRecords rows. Only phases with flag_active = 1 (NULL counted as 0) in
    ''' projects with status Active are kept. Any argument that is empty or Nothing skips its
    ''' filter.
    ''' </summary>
    Shared Function GetProjectPhases(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pProjectID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Try
            ' L4 selects leaf phases (node_has_children NULL or 0); each level above right-joins
            ' the parent phase and prefixes its name with ' |. '. Four UNION ALL branches name
            ' leaves at depth 4, 3, 2 and 1; the 'is not null' tests drop rows whose ancestor is
            ' missing, and the depth 3, 2 and 1 branches need the top ancestor's parent_id to be
            ' NULL. Example: Rough-in under Plumbing under Phase 1 gives 'Phase 1 |. Plumbing |.
            ' Rough-in'. Because PPhase holds only leaves, the inner join keeps only leaf phases,
            ' and deeper leaves keep only their nearest four levels from the depth-4 branch.
            Dim sSQL As String = "SELECT TOP " & maxNumberOfRecords & " PP.project_phase_id AS PhaseID, PP.phase_name_long, PP.phase_name AS phasename, PP.parent_id AS ParentPhaseID, Project.project_id AS ProjectID, project_name AS ProjectName FROM project " & _
            " INNER JOIN                                                                                                                                 (                                                                                                                                                                                                                                                                                     SELECT project_phase.*, PPhase.phase_name_long FROM project_phase INNER JOIN (                                                             SELECT * FROM                                                                                                                              (                                                                                                                                          select l2.project_phase_id, project_phase.phase_name + ' |. ' + L2.phase_name as phase_name_long FROM project_phase Right join            " & _
            " (select l3.project_phase_id, project_phase.phase_name + ' |. ' + L3.phase_name as phase_name, project_phase.parent_id FROM project_phase Right join              (select l4.project_phase_id, project_phase.phase_name + ' |. ' + L4.phase_name as phase_name, project_phase.parent_id FROM project_phase Right join                                                                                                                                                  " & _
            " (select project_phase_id, phase_name, parent_id                                                                                                              from project_phase                                                                                                                         where ISNULL(node_has_children, 0)  = 0) L4                                                                                                On project_phase.project_phase_id = L4.parent_id )l3                                                                                       On project_phase.project_phase_id = L3.parent_id) l2                                                                                       On project_phase.project_phase_id = L2.parent_id                                                                                           where project_phase.phase_name is not null                                          " & _
            " union all                                                                                                                                                                                                                                                                             select l3.project_phase_id, project_phase.phase_name + ' |. ' + L3.phase_name as phase_name_long FROM project_phase Right join   (select l4.project_phase_id, project_phase.phase_name + ' |. ' + L4.phase_name as phase_name, project_phase.parent_id FROM project_phase Right join  " & _
            " (select project_phase_id, phase_name, parent_id                                                                                                              from project_phase                                                                                                                         where ISNULL(node_has_children, 0)  = 0) L4                                                                                                On project_phase.project_phase_id = L4.parent_id )l3                                                                                       On project_phase.project_phase_id = L3.parent_id                                                                                           where project_phase.phase_name is not null and project_phase.parent_id is null                                                                                                                     " & _
            " union all                                                                                                                                                                                                                                                                             select l4.project_phase_id, project_phase.phase_name + ' |. ' + L4.phase_name as phase_name_long FROM project_phase Right join    (select project_phase_id, phase_name, parent_id                                                                                                              from project_phase                                                                                                                         where ISNULL(node_has_children, 0)  = 0) L4     " & _
            "   On project_phase.project_phase_id = L4.parent_id                                                                                           where project_phase.phase_name is not null and project_phase.parent_id is null                                                                                                                     " & _
            "   union all                                                                                                                                                                                                                                                                             select project_phase.project_phase_id, project_phase.phase_name as phase_name_long  fROM project_phase                                     where ISNULL(node_has_children, 0)  = 0  and parent_id is null                                         " & _
            "                                                                                                               ) Project_Phase ) PPhase ON project_phase.project_phase_id = PPhase.project_phase_id                                                       ) PP ON project.project_id = PP.project_id WHERE project.status='Active' AND ISNULL(PP.flag_active, 0) = 1"
            ' Compares pp.Project_ID to the argument as quoted text with single quotes doubled.
            If pProjectID <> "" Then
                sSQL = sSQL & " AND  pp.Project_ID = '" & Replace(pProjectID, "'", "''") & "'"
            End If
            ' Rows whose modify_date is NULL always pass, so a phase with no stored modify date is
            ' returned whatever pLastUpdated holds.
            If pLastUpdated <> "" Then
                sSQL = sSQL & " AND ( (pp.modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (pp.modify_date IS NULL) )"
            End If
            ' The caller's condition is appended verbatim inside parentheses and may reference
            ' project or PP columns.
            If pWhereClause <> "" Then
                sSQL = sSQL & " AND (" & pWhereClause & ")"
            End If

            ' Runs only when all three arguments are empty or Nothing. The subquery keeps up to
            ' maxNumberOfRecords active project IDs and the outer TOP caps the phases again: if
            ' the cap were 50 and those 50 projects had 3 leaf phases each, 150 rows qualify and
            ' 50 are returned.
            If pProjectID = "" And pLastUpdated = "" And pWhereClause = "" Then
                'No Filters :-( Show projects in the first place, based on default sorting. Then show phases for those projects only. This will ensure consistency.
                sSQL &= " AND  pp.Project_ID IN "
                sSQL &= " ( SELECT TOP " & maxNumberOfRecords & " Project.project_id AS ProjectID FROM project WHERE status='Active' )"
            End If
            ' Appending this clause after the caller's condition is harmless because no ORDER BY
            ' follows.
            Return gf_GetDataTableSQL(sSQL, cnGlobal)
        Catch ex As Exception
            ' Rethrows the original exception unchanged.
            Throw
        End Try
    End Function
End Class
