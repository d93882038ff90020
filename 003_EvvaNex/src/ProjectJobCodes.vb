''' <summary>
''' Loads active job codes of active phases from SQL Server, naming each leaf job code by its chain
''' of ancestors, and carries one job code's ID, description and billable value as properties.
''' GetProjectJobCode assembles a single T-SQL string in a fixed order: the hierarchical base query,
''' then optional filters for last update, project, phase and a caller condition, then an ORDER BY.
''' That string goes to gf_GetDataTableSQL with the caller's connection, and the resulting DataTable
''' is returned as is. When no filter is supplied, the result is narrowed to phases of a limited set
''' of active projects. isSecurityOn and TESecurity are Shared, so one value serves every instance.
''' </summary>
Public Class ProjectJobCodes
    Private _actid As String = String.Empty
    Private _actDesc As String = String.Empty
    Private _actBillable As Integer = 0
    ''' <summary>
    ''' Shared state, separate from Project's fields of the same name; setting Project.TESecurity
    ''' leaves ProjectJobCodes.TESecurity untouched.
    ''' </summary>
    Shared _isSecurityOn As Boolean
    Shared _TESecurity As String = String.Empty
    Sub New()
    End Sub

    Public Property ActID() As String
        Get
            Return _actid
        End Get
        Set(ByVal value As String)
            _actid = value
        End Set
    End Property

    Public Property ActDesc() As String
        Get
            Return _actDesc
        End Get
        Set(ByVal value As String)
            _actDesc = value
        End Set
    End Property

    Public Property ActBillable() As Integer
        Get
            Return _actBillable
        End Get
        Set(ByVal value As Integer)
            _actBillable = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Project_Job_Code_ID, job_code_name, job_code_name_long, PhaseID and PhaseName, at
    ''' most maxNumberOfRecords rows. The outer DISTINCT collapses duplicate rows produced by the
    ''' joins, and both the phase and the job code need flag_active = 1, with NULL counted as 0. Any
    ''' string argument that is empty or Nothing skips its filter.
    ''' </summary>
    Shared Function GetProjectJobCode(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pUserID As String, ByVal pLastUpdated As String, ByVal pProjectID As String, ByVal pPhaseID As String, ByVal pWhereClause As String) As DataTable
        Try
            ' L4 picks leaf job codes (node_has_children NULL or 0) linked to a phase through
            ' project_phase_job_code; each level above right-joins the parent, which must also
            ' have such a link, and prefixes its name with ' |. '. The four UNION ALL branches
            ' name leaves at depth 4, 3, 2 and 1, and the 'is not null' tests drop rows whose
            ' ancestor was not found. Example: leaf Framing under Walls under Building, with
            ' Building's parent_id NULL, comes from the depth-3 branch as 'Building |. Walls |.
            ' Framing'. The depth-4 branch has no root test, so deeper leaves keep only their
            ' nearest four levels.
            Dim sSQL As String = " SELECT TOP " & maxNumberOfRecords & " PJC.Project_Job_Code_ID, job_code_name, job_code_name_long, project_phase.project_phase_id AS PhaseID, phase_name AS PhaseName FROM project_phase " & _
            "                                                                                                                                                                                                                                          INNER JOIN                                                                                                                                                                " & _
            " (                                                                                                                                                                                                                                                                                                                                                    " & _
            " SELECT DISTINCT project_job_code.*, PJCode.job_code_name_long, project_phase_id  FROM project_job_code INNER JOIN (                                                       " & _
            " SELECT * FROM                                                                                                                                                             " & _
            " (                                                                                                                                                                         " & _
            " select l2.project_job_code_id,  project_job_code.job_code_name + ' |. ' + L2.job_code_name as job_code_name_long, project_phase_id FROM project_job_code Right join       " & _
            " (select L3.project_job_code_id, project_job_code.job_code_name + ' |. ' + L3.job_code_name as job_code_name, project_job_code.parent_id FROM project_job_code Right join  " & _
            " (select L4.project_job_code_id,project_job_code.job_code_name + ' |. ' + L4.job_code_name as job_code_name, project_job_code.parent_id FROM project_job_code Right join   " & _
            " (select project_job_code.project_job_code_id,job_code_name, parent_id                                                                                                      from project_job_code                                                                                                                                                      INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                                On project_job_code.project_job_code_id = L4.parent_id INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id)l3          On project_job_code.project_job_code_id = L3.parent_id INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id) l2         On project_job_code.project_job_code_id = L2.parent_id INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id             where project_job_code.job_code_name is not null                                        " & _
            "                              union all                                                                                                                                                                                                                                             select l3.project_job_code_id, project_job_code.job_code_name + ' |. ' + L3.job_code_name as job_code_name_long, project_phase_id FROM project_job_code Right join        " & _
            " (select l4.project_job_code_id,project_job_code.job_code_name + ' |. ' + L4.job_code_name as job_code_name, project_job_code.parent_id FROM project_job_code Right join   " & _
            " (select project_job_code.project_job_code_id,job_code_name, parent_id                                                                                                      from project_job_code                                                                                                                                                      INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                                On project_job_code.project_job_code_id = L4.parent_id INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id)l3          On project_job_code.project_job_code_id = L3.parent_id                                                                                                                     INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where project_job_code.job_code_name is not null and project_job_code.parent_id is null                                                                                                      " & _
            "                                              union all                                                                                                                                                                                                                                             select l4.project_job_code_id,project_job_code.job_code_name + ' |. ' + L4.job_code_name as job_code_name_long, project_phase_id FROM project_job_code Right join          (select project_job_code.project_job_code_id,job_code_name, parent_id                                                                                                      from project_job_code                                                                                                                                                      INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                                On project_job_code.project_job_code_id = L4.parent_id                                                                                                                     INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where project_job_code.job_code_name is not null and project_job_code.parent_id is null                                                                                                      " & _
            "                                              union all                                                                                                                                                                                                                                             select project_job_code.project_job_code_id, project_job_code.job_code_name as job_code_name_long, project_phase_id  FROM project_job_code                                 INNER JOIN project_phase_job_code PPJC ON project_job_code.project_job_code_id=PPJC.project_job_code_id                                                                    where ISNULL(node_has_children, 0)  = 0  and parent_id is null                                                                                                            " & _
            "                                                                                                                                                                           ) project_job_code ) PJCode ON project_job_code.project_job_code_id = PJCode.project_job_code_id                                                                                                                                                                                                                                                                                                                                                                                                                                  ) PJC ON project_phase.project_phase_id = PJC.project_phase_id WHERE ISNULL(project_phase.flag_active, 0) =1 AND ISNULL(PJC.flag_active, 0) = 1                           "
            ' Appended clauses start with AND and no leading space; the base text ends in spaces,
            ' and after a closing parenthesis T-SQL needs none, e.g. ...IS NULL) )AND
            ' (PJC.project_id = '42' ). Rows with NULL modify_date always pass.
            If pLastUpdated <> "" Then
                sSQL = sSQL & "AND ((PJC.modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (PJC.modify_date IS NULL) )"
            End If
            ' Compares PJC.project_id with the argument as quoted text, single quotes doubled.
            If pProjectID <> "" Then
                sSQL = sSQL & "AND (PJC.project_id = '" & Replace(pProjectID, "'", "''") & "' )"
            End If
            ' Phase filter works the same way, on PJC.project_phase_id.
            If pPhaseID <> "" Then
                sSQL = sSQL & "AND (PJC.project_phase_id = '" & Replace(pPhaseID, "'", "''") & "' )"
            End If
            ' Applies only when all four filter arguments are empty or Nothing. The subquery keeps
            ' at most 100 phases drawn from at most 100 active projects, so if one project alone
            ' has 120 phases, all 100 can come from it.
            If pLastUpdated = "" And pProjectID = "" And pPhaseID = "" And pWhereClause = "" Then
                'No Filters :-( Show projects in the first place, based on default sorting. Then show datasets for those projects only. This will ensure consistency.
                sSQL = sSQL & "AND (PJC.project_phase_id IN (select TOP 100 project_phase_id from project_phase PP INNER JOIN (select top 100 project_id FROM Project where Status = 'active')P ON PP.project_id = P.project_id))"
            End If

            ' The caller's condition is added last among the filters, so it may reference PJC or
            ' project_phase columns; it is inserted verbatim.
            If pWhereClause <> "" Then
                sSQL = sSQL & " AND (" & pWhereClause & ") "
            End If
            ' ORDER BY must follow every appended AND clause, so it is added only after all
            ' filters.
            sSQL = sSQL & " ORDER BY pjc.project_id, pjc.sort_order ASC;"
            Return gf_GetDataTableSQL(sSQL, cnGlobal)
        Catch ex As Exception
            ' Rethrows the original exception unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads and writes the Shared field, so a value set here is seen by every caller of
    ''' ProjectJobCodes.
    ''' </summary>
    Shared Property isSecurityOn() As Boolean
        Get
            Return _isSecurityOn
        End Get
        Set(ByVal value As Boolean)
            _isSecurityOn = value
        End Set
    End Property

    Shared Property TESecurity() As String
        Get
            Return _TESecurity
        End Get
        Set(ByVal value As String)
            _TESecurity = value
        End Set
    End Property
End Class
