''' <summary>
''' Loads pending tasks of active projects from SQL Server, giving each leaf task a path name built
''' from its ancestor tasks, and carries one task's ID and name through properties named ActID and
''' ActDesc. GetProjectTask builds one T-SQL string from a fixed hierarchical query plus optional
''' last-update, project, phase and caller filters, then returns the DataTable that
''' gf_GetDataTableSQL loads for it. With no filters at all it limits tasks to the phases of a
''' capped set of active projects. The row limit is a fixed 100 rather than maxNumberOfRecords, and
''' no ORDER BY is added.
''' </summary>
Public Class ProjectTaks
    Private _taskid As String = String.Empty
    Private _taskname As String = String.Empty
    Sub New()
    End Sub
    ''' <summary>
    ''' ActID reads and writes the task ID field and ActDesc the task name; the names match
    ''' ProjectJobCodes, but the data here are tasks.
    ''' </summary>
    Public Property ActID() As String
        Get
            Return _taskid
        End Get
        Set(ByVal value As String)
            _taskid = value
        End Set
    End Property

    Public Property ActDesc() As String
        Get
            Return _taskname
        End Get
        Set(ByVal value As String)
            _taskname = value
        End Set
    End Property

    ''' <summary>
    ''' Returns project_task_id, task_long, task, PhaseID, ProjectID and ProjectName for at most 100
    ''' rows. Only tasks with status Pending in projects with status Active qualify. Each string
    ''' argument that is empty or Nothing skips its filter.
    ''' </summary>
    Shared Function GetProjectTask(ByVal cnGlobal As SqlClient.SqlConnection, ByVal pUserID As String, ByVal pLastUpdated As String, ByVal pProjectID As String, ByVal pPhaseID As String, ByVal pWhereClause As String) As DataTable
        Try
            ' L4 selects leaf tasks (node_has_children NULL or 0); each level above right-joins
            ' the parent task and prefixes its name with ' |. '. Four UNION ALL branches name
            ' leaves at depth 4, 3, 2 and 1; the 'is not null' tests drop rows whose ancestor is
            ' missing, and the depth 3, 2 and 1 branches need the top ancestor's parent_id to be
            ' NULL. Example: leaf Order tiles under Bathroom, with Bathroom's parent_id NULL,
            ' comes from the depth-2 branch as 'Bathroom |. Order tiles'. The inner join to PThase
            ' keeps only leaf tasks in the result.
            Dim sSQL As String = " SELECT TOP 100 PT.project_task_id, PT.task_long, PT.task, PT.phase_id AS PhaseID, Project.project_id AS ProjectID, project_name AS ProjectName FROM project " & _
            "                                                                                                                                                                 " & _
            "                                        INNER JOIN                                                                                                                                                              " & _
            " (                                                                                                                                                                                                                                                                                                                                               " & _
            " SELECT project_task.*, PThase.task_long  FROM project_task INNER JOIN (                                                                                                 " & _
            " SELECT * FROM                                                                                                                                                           " & _
            " (                                                                                                                                                                       " & _
            " select l2.project_task_id,  project_task.task + ' |. ' + L2.task as task_long FROM project_task Right join                                                              " & _
            " (select L3.project_task_id, project_task.task + ' |. ' + L3.task as task, project_task.parent_id FROM project_task Right join                                           " & _
            " (select L4.project_task_id,project_task.task + ' |. ' + L4.task as task, project_task.parent_id FROM project_task Right join                                            " & _
            " (select project_task_id,task, parent_id                                                                                                                                 from project_task                                                                                                                                                       where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                             On project_task.project_task_id = L4.parent_id )l3                                                                                                                      On project_task.project_task_id = L3.parent_id) l2                                                                                                                      On project_task.project_task_id = L2.parent_id                                                                                                                          where project_task.task is not null                                                                                                                                                                                                                                                                                                             union all                                                                                                                                                                                                                                                                                                                                       select l3.project_task_id, project_task.task + ' |. ' + L3.task as task_long FROM project_task Right join                                                               " & _
            " (select l4.project_task_id,project_task.task + ' |. ' + L4.task as task, project_task.parent_id FROM project_task Right join                                            " & _
            " (select project_task_id,task, parent_id                                                                                                                                 from project_task                                                                                                                                                       where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                             On project_task.project_task_id = L4.parent_id )l3                                                                                                                      On project_task.project_task_id = L3.parent_id                                                                                                                          where project_task.task is not null and project_task.parent_id is null                                                                                                                                                                                                                                                                          union all                                                                                                                                                                                                                                                                                                                                       select l4.project_task_id,project_task.task + ' |. ' + L4.task as task_long FROM project_task Right join                                                                " & _
            " (select project_task_id,task, parent_id                                                                                                                                 from project_task                                                                                                                                                       where ISNULL(node_has_children, 0)  = 0) L4                                                                                                                             On project_task.project_task_id = L4.parent_id                                                                                                                          where project_task.task is not null and project_task.parent_id is null                                                                                                                                                                                                                                                                          union all                                                                                                                                                                                                                                                                                                                                       select project_task.project_task_id, project_task.task as task_long  fROM project_task                                                                                  where ISNULL(node_has_children, 0)  = 0  and parent_id is null                                                                                                                " & _
            "                                                                                                                                                                    ) project_task ) PThase ON project_task.project_task_id = PThase.project_task_id                                                                                                                                                                                                                                                                                                                                                                                                                                        ) PT ON project.project_id = PT.project_id WHERE project.status='Active' AND PT.status = 'Pending'                                                                     "
            ' Clauses begin with AND and no leading space; the base text ends in spaces, and later
            ' clauses follow a parenthesis or a trailing space. Tasks with NULL modify_date always
            ' pass.
            If pLastUpdated <> "" Then
                sSQL = sSQL & "AND ((PT.modify_date > '" & Replace(pLastUpdated, "'", "''") & "') OR (PT.modify_date IS NULL) )"
            End If
            ' Compares PT.project_id to the argument as quoted text, single quotes doubled.
            If pProjectID <> "" Then
                sSQL = sSQL & "AND (PT.project_id = '" & Replace(pProjectID, "'", "''") & "' ) "
            End If
            ' Filters on the task's own phase_id column, also as quoted text.
            If pPhaseID <> "" Then
                sSQL = sSQL & "AND (PT.phase_id = '" & Replace(pPhaseID, "'", "''") & "' ) "
            End If
            ' Applies only when all four filter arguments are empty or Nothing: tasks must belong
            ' to one of at most 100 phases drawn from at most 100 active projects.
            If pLastUpdated = "" And pProjectID = "" And pPhaseID = "" And pWhereClause = "" Then
                'No Filters :-( Show projects in the first place, based on default sorting. Then show datasets for those projects only. This will ensure consistency.
                sSQL = sSQL & "AND (PT.phase_id IN (select TOP 100 project_phase_id from project_phase PP INNER JOIN (select top 100 project_id FROM Project where Status = 'active')P ON PP.project_id = P.project_id)) "
            End If
            ' The caller's condition comes last and is inserted verbatim, so it may reference PT
            ' or project columns.
            If pWhereClause <> "" Then
                sSQL = sSQL & " AND (" & pWhereClause & ") "
            End If
            ' With no ORDER BY, which 100 rows TOP keeps and their order are left to SQL Server.
            Return gf_GetDataTableSQL(sSQL, cnGlobal)
        Catch ex As Exception
            ' Rethrows the original exception unchanged.
            Throw
        End Try
    End Function

End Class
