' Loads, inserts, updates and deletes rows of the project_task table, and keeps parent tasks
' consistent with their children. An instance holds one task's column values: Insert_project_task
' writes only the fields that differ from their type's default, and Update_project_task overwrites
' a chosen subset on an existing row. Both go through a SqlDataAdapter and SqlCommandBuilder on
' the SqlConnection kept in the web session under "cnGlobal". fp_RecalcTasks sums child budgets
' into their parents in memory through fp_RecalcTaskParents, then saves each parent through
' Update_project_task. UpdateTaskStatus walks up the parent chain and sets each parent's status
' from its children.
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
'''  Project Task Data model for the Data Table project_task
''' </summary>
''' <remarks></remarks>
Public Class project_task


#Region "Class Properties: plus get/set functions"


    ''' <summary>
    ''' A Guid field left at its default counts as "not set", so Insert_project_task leaves that
    ''' column out of the new row. The same convention holds for every Guid field below.
    ''' </summary>
    Dim _project_task_id As Guid
    Property project_task_id() As Guid
        Get
            Return _project_task_id
        End Get
        Set(ByVal Value As Guid)
            _project_task_id = Value
        End Set
    End Property


    ''' <summary>
    ''' Insert and Update test this field with IsNot Nothing, so an empty string is still written
    ''' and blanks the stored comment. The other string fields are tested with &lt;&gt; Nothing,
    ''' which in VB also treats "" as unset.
    ''' </summary>
    Dim _task_comment As String
    Property task_comment() As String
        Get
            Return _task_comment
        End Get
        Set(ByVal Value As String)
            _task_comment = Value
        End Set
    End Property


    Dim _completed_by_id As Guid
    Property completed_by_id() As Guid
        Get
            Return _completed_by_id
        End Get
        Set(ByVal Value As Guid)
            _completed_by_id = Value
        End Set
    End Property


    Dim _pref_task_id As Guid
    Property pref_task_id() As Guid
        Get
            Return _pref_task_id
        End Get
        Set(ByVal Value As Guid)
            _pref_task_id = Value
        End Set
    End Property


    Dim _phase_id As Guid
    Property phase_id() As Guid
        Get
            Return _phase_id
        End Get
        Set(ByVal Value As Guid)
            _phase_id = Value
        End Set
    End Property


    Dim _project_id As Guid
    Property project_id() As Guid
        Get
            Return _project_id
        End Get
        Set(ByVal Value As Guid)
            _project_id = Value
        End Set
    End Property


    ''' <summary>
    ''' Insert treats zero as unset, so an explicit sort order of 0 is never written and the column
    ''' keeps whatever the database gives it.
    ''' </summary>
    Dim _sort_order As Short
    Property sort_order() As Short
        Get
            Return _sort_order
        End Get
        Set(ByVal Value As Short)
            _sort_order = Value
        End Set
    End Property


    Dim _shuffle As Short
    Property shuffle() As Short
        Get
            Return _shuffle
        End Get
        Set(ByVal Value As Short)
            _shuffle = Value
        End Set
    End Property


    ''' <summary>
    ''' gf_GetNextTaskStatus cycles through the values "Pending", "Completed" and "Not Applicable".
    ''' The list queries compare the upper-cased status against COMPLETED and NOT APPLICABLE.
    ''' </summary>
    Dim _status As String
    Property status() As String
        Get
            Return _status
        End Get
        Set(ByVal Value As String)
            _status = Value
        End Set
    End Property


    Dim _task As String
    Property task() As String
        Get
            Return _task
        End Get
        Set(ByVal Value As String)
            _task = Value
        End Set
    End Property


    Dim _ol_client_id As Short
    Property ol_client_id() As Short
        Get
            Return _ol_client_id
        End Get
        Set(ByVal Value As Short)
            _ol_client_id = Value
        End Set
    End Property


    ''' <summary>
    ''' Links the task to its parent task. fp_RecalcTaskParents and UpdateTaskStatus follow this
    ''' link upward, and the default Guid means a top-level task.
    ''' </summary>
    Dim _parent_id As Guid
    Property parent_id() As Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal Value As Guid)
            _parent_id = Value
        End Set
    End Property


    Dim _project_task_type_id As Guid
    Property project_task_type_id() As Guid
        Get
            Return _project_task_type_id
        End Get
        Set(ByVal Value As Guid)
            _project_task_type_id = Value
        End Set
    End Property


    ''' <summary>
    ''' The backing field is nullable so Insert and Update can tell "never assigned" from zero. The
    ''' setter always stores a value, so after any assignment, including 0, the column is written.
    ''' </summary>
    Dim _budget_hours As System.Nullable(Of Double)
    Property budget_hours() As Double
        Get
            Return _budget_hours
        End Get
        Set(ByVal Value As Double)
            _budget_hours = Value
        End Set
    End Property


    ''' <summary>
    ''' Same nullable scheme as budget_hours. fp_RecalcTasks assigns 0 here when the summed value is
    ''' NULL, so parents with no budgeted children are saved as 0.
    ''' </summary>
    Dim _budget_amount As System.Nullable(Of Double)
    Property budget_amount() As Double
        Get
            Return _budget_amount
        End Get
        Set(ByVal Value As Double)
            _budget_amount = Value
        End Set
    End Property


    ''' <summary>
    ''' Insert writes this only when it is non-zero, and Update never writes it. The same holds for
    ''' the other clc_actual and clc_variance numeric fields.
    ''' </summary>
    Dim _clc_actual_amount As Double
    Property clc_actual_amount() As Double
        Get
            Return _clc_actual_amount
        End Get
        Set(ByVal Value As Double)
            _clc_actual_amount = Value
        End Set
    End Property


    Dim _clc_actual_hours As Double
    Property clc_actual_hours() As Double
        Get
            Return _clc_actual_hours
        End Get
        Set(ByVal Value As Double)
            _clc_actual_hours = Value
        End Set
    End Property

    ''' <summary>
    ''' A DateTime compared with Nothing is compared with its default value, DateTime.MinValue.
    ''' Insert therefore skips any date field that was never assigned.
    ''' </summary>
    Dim _clc_actual_start_date As DateTime
    Property clc_actual_start_date() As DateTime
        Get
            Return _clc_actual_start_date
        End Get
        Set(ByVal Value As DateTime)
            _clc_actual_start_date = Value
        End Set
    End Property

    Dim _clc_actual_complete_date As DateTime
    Property clc_actual_complete_date() As DateTime
        Get
            Return _clc_actual_complete_date
        End Get
        Set(ByVal Value As DateTime)
            _clc_actual_complete_date = Value
        End Set
    End Property


    Dim _budget_start_date As DateTime  'Smalldatetime
    Property budget_start_date() As DateTime
        Get
            Return _budget_start_date
        End Get
        Set(ByVal Value As DateTime)
            _budget_start_date = Value
        End Set
    End Property


    ''' <summary>
    ''' Update_project_task leaves the stored complete date untouched when this field is unset. An
    ''' unset budget_start_date, by contrast, is cleared to NULL.
    ''' </summary>
    Dim _budget_complete_date As DateTime 'Smalldatetime
    Property budget_complete_date() As DateTime
        Get
            Return _budget_complete_date
        End Get
        Set(ByVal Value As DateTime)
            _budget_complete_date = Value
        End Set
    End Property


    ''' <summary>
    ''' Only Insert_project_task writes the dependency fields. Update_project_task never changes
    ''' them.
    ''' </summary>
    Dim _dependency_task_id As Guid
    Property dependency_task_id() As Guid
        Get
            Return _dependency_task_id
        End Get
        Set(ByVal Value As Guid)
            _dependency_task_id = Value
        End Set
    End Property


    Dim _dependency_type_id As Guid
    Property dependency_type_id() As Guid
        Get
            Return _dependency_type_id
        End Get
        Set(ByVal Value As Guid)
            _dependency_type_id = Value
        End Set
    End Property


    Dim _dependency_offset_hrs As Double
    Property dependency_offset_hrs() As Double
        Get
            Return _dependency_offset_hrs
        End Get
        Set(ByVal Value As Double)
            _dependency_offset_hrs = Value
        End Set
    End Property


    Dim _clc_variance_start_date As Double
    Property clc_variance_start_date() As Double
        Get
            Return _clc_variance_start_date
        End Get
        Set(ByVal Value As Double)
            _clc_variance_start_date = Value
        End Set
    End Property


    Dim _clc_variance_complete_date As Double
    Property clc_variance_complete_date() As Double
        Get
            Return _clc_variance_complete_date
        End Get
        Set(ByVal Value As Double)
            _clc_variance_complete_date = Value
        End Set
    End Property


    Dim _clc_variance_amount As Double
    Property clc_variance_amount() As Double
        Get
            Return _clc_variance_amount
        End Get
        Set(ByVal Value As Double)
            _clc_variance_amount = Value
        End Set
    End Property


    Dim _clc_variance_hours As Double
    Property clc_variance_hours() As Double
        Get
            Return _clc_variance_hours
        End Get
        Set(ByVal Value As Double)
            _clc_variance_hours = Value
        End Set
    End Property


    Dim _clc_percent_complete_actual As Double
    Property clc_percent_complete_actual() As Double
        Get
            Return _clc_percent_complete_actual
        End Get
        Set(ByVal Value As Double)
            _clc_percent_complete_actual = Value
        End Set
    End Property


    Dim _create_date As DateTime
    Property create_date() As DateTime
        Get
            Return _create_date
        End Get
        Set(ByVal Value As DateTime)
            _create_date = Value
        End Set
    End Property


    Dim _created_by_id As Guid
    Property created_by_id() As Guid
        Get
            Return _created_by_id
        End Get
        Set(ByVal Value As Guid)
            _created_by_id = Value
        End Set
    End Property


    Dim _modify_date As DateTime
    Property modify_date() As DateTime
        Get
            Return _modify_date
        End Get
        Set(ByVal Value As DateTime)
            _modify_date = Value
        End Set
    End Property


    Dim _modified_by_id As Guid
    Property modified_by_id() As Guid
        Get
            Return _modified_by_id
        End Get
        Set(ByVal Value As Guid)
            _modified_by_id = Value
        End Set
    End Property


    ''' <summary>
    ''' The node_ fields are 0/1 flags stored as Short. Insert writes them only when they are
    ''' non-zero.
    ''' </summary>
    Dim _node_expanded As Short
    Property node_expanded() As Short
        Get
            Return _node_expanded
        End Get
        Set(ByVal Value As Short)
            _node_expanded = Value
        End Set
    End Property


    ''' <summary>
    ''' A value of 1 makes gf_getProjectTaskForAjaxList add "_1" to the task's value.
    ''' Update_project_task can set this flag but never lowers it to 0; only Delete_project_task
    ''' resets it, through SQL.
    ''' </summary>
    Dim _node_has_children As Short
    Property node_has_children() As Short
        Get
            Return _node_has_children
        End Get
        Set(ByVal Value As Short)
            _node_has_children = Value
        End Set
    End Property


    Dim _node_is_parent As Short
    Property node_is_parent() As Short
        Get
            Return _node_is_parent
        End Get
        Set(ByVal Value As Short)
            _node_is_parent = Value
        End Set
    End Property


    Dim _node_last_child As Short
    Property node_last_child() As Short
        Get
            Return _node_last_child
        End Get
        Set(ByVal Value As Short)
            _node_last_child = Value
        End Set
    End Property


    Dim _clc_node_symbol As String
    Property clc_node_symbol() As String
        Get
            Return _clc_node_symbol
        End Get
        Set(ByVal Value As String)
            _clc_node_symbol = Value
        End Set
    End Property


    Dim _clc_node_type As Short
    Property clc_node_type() As Short
        Get
            Return _clc_node_type
        End Get
        Set(ByVal Value As Short)
            _clc_node_type = Value
        End Set
    End Property

    ''' <summary>
    ''' Update_project_task writes this only when IsNumeric accepts it. An unassigned nullable is
    ''' boxed as Nothing, which IsNumeric rejects.
    ''' </summary>
    Dim _percent_complete_estimated As System.Nullable(Of Double)
    Property percent_complete_estimated() As Double
        Get
            Return _percent_complete_estimated
        End Get
        Set(ByVal Value As Double)
            _percent_complete_estimated = Value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Recreated on every Insert or Update call. The DataSet holds the rows fetched by the
    ''' adapter's SELECT, and the SqlCommandBuilder derives the INSERT and UPDATE statements from
    ''' that SELECT's schema.
    ''' </summary>
    Dim _ds_project_task As DataSet
    Dim _da_project_task As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder

    ''' <summary>
    ''' get the task types of a phase, or the tasks of a task type or parent task, as Datatable for the ajax list
    ''' </summary>
    ''' <param name="project_phase_id">Project phase id.</param>
    ''' <param name="gettask">True to get tasks instead of task types.</param>
    ''' <param name="task_type_id">Task type id, or parent task id when isparent is True.</param>
    ''' <param name="isparent">True to get the children of a parent task.</param>
    Public Shared Function gf_getProjectTaskForAjaxList(ByVal project_phase_id As Guid, Optional ByVal gettask As Boolean = False, Optional ByVal task_type_id As System.Nullable(Of Guid) = Nothing, Optional ByVal isparent As Boolean = False) As DataTable

        ' Opens its own connection from SQLNative's connection string rather than the session
        ' connection. The Using block closes it on return or on error.
        Using cn = New SqlClient.SqlConnection(New LorleNia.SQLNative().ConnectionString)
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If
            Dim cmd As SqlCommand = cn.CreateCommand()


            ' Chooses one of three queries. Tasks are returned only when gettask is True and a
            ' type id is given; otherwise, even when gettask is True, the phase's task types are
            ' returned.
            If (gettask AndAlso task_type_id.HasValue) Then

                ' In this mode task_type_id carries a parent task id. All children of that parent
                ' in the phase are listed, with no status filter.
                If isparent Then
                    With cmd
                        ' The value column is the task id, with "_1" appended when
                        ' node_has_children = 1, so the client can tell an expandable node from a
                        ' leaf. haschild turns NULL into 0.
                        .CommandText = " select task as text,convert(varchar(50),project_task_id ) + case when node_has_children =1 then '_1'else''end as value , isnull(node_has_children,0) haschild  from project_task where  parent_id=@project_task_type_id and phase_id=@phase_id  order by sort_order, task "
                        .CommandType = System.Data.CommandType.Text
                        .Transaction = Nothing
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@phase_id", System.Data.SqlDbType.UniqueIdentifier)).Value = project_phase_id
                        .Parameters.Add(New SqlClient.SqlParameter("@project_task_type_id", System.Data.SqlDbType.UniqueIdentifier)).Value = task_type_id

                    End With
                Else
                    With cmd
                        ' Lists only top-level tasks of the given type (parent_id IS NULL),
                        ' leaving out those whose upper-cased status is COMPLETED or NOT
                        ' APPLICABLE.
                        .CommandText = " select task as text,convert(varchar(50),project_task_id ) + case when node_has_children =1 then '_1'else''end as value , isnull(node_has_children,0) haschild  from project_task where  project_task_type_id=@project_task_type_id and phase_id=@phase_id  and parent_id is null and upper(status) not in('COMPLETED' ,'NOT APPLICABLE')  order by  sort_order, task "
                        .CommandType = System.Data.CommandType.Text
                        .Transaction = Nothing
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@phase_id", System.Data.SqlDbType.UniqueIdentifier)).Value = project_phase_id
                        .Parameters.Add(New SqlClient.SqlParameter("@project_task_type_id", System.Data.SqlDbType.UniqueIdentifier)).Value = task_type_id

                    End With
                End If
            Else
                With cmd
                    ' Lists the phase's task types that have at least one open task with
                    ' ol_client_id = 1. The left join yields 1 for types with any open task in the
                    ' phase; every type that passes the IN filter also matches the join, so
                    ' haschild comes back as 1. The vbTab pieces only serve as whitespace between
                    ' SQL tokens.
                    .CommandText = "SELECT " & vbTab & vbTab & _
                                "PTT.description as text, PTT.project_task_type_id as  value, pt.childcount as haschild" & vbTab & _
                             "FROM " & vbTab & _
                                "project_task_type PTT " & vbTab & _
                                "left join (select 1 as childcount,project_task_type_id from project_task pt  where  pt.phase_id=@project_phase_id and upper(pt.status) not in('COMPLETED','NOT APPLICABLE')  group by project_task_type_id   )as pt on pt.project_task_type_id=ptt.project_task_type_id " & _
                            " WHERE" & vbTab & _
                                "PTT.project_phase_id = @project_phase_id " & _
                            "AND  PTT.project_task_type_id IN " & _
                            "(  SELECT PT.project_task_type_id FROM project_task PT WHERE  PT.ol_client_id = 1 AND PT.phase_id = @project_phase_id " & vbTab & _
                                            " AND UPPER( PT.status) not in('COMPLETED','NOT APPLICABLE')) order by PTT.description "
                    .CommandType = System.Data.CommandType.Text
                    .Transaction = Nothing
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@project_phase_id", System.Data.SqlDbType.UniqueIdentifier)).Value = project_phase_id

                End With
            End If
            ' The result has columns text, value and haschild in every mode, and the table is
            ' named projectTaskForAjaxList.
            Dim retval As DataTable = New DataTable("projectTaskForAjaxList")
            Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)
            ' Fill runs on the connection that is already open and leaves it open; the enclosing
            ' Using closes it.
            da.Fill(retval)
            Return retval
        End Using
    End Function

    ''' <summary>
    ''' Returns the next status in the cycle Pending → Completed → Not Applicable → Pending. Any
    ''' other input, including Nothing, yields "Pending".
    ''' </summary>
    Public Shared Function gf_GetNextTaskStatus(ByVal pOldStatus As String) As String
        Select Case pOldStatus
            Case "Completed"
                Return "Not Applicable"
            Case "Pending"
                Return "Completed"
            Case Else
                Return "Pending"
        End Select
    End Function

    ''' <summary>
    ''' Recomputes the budget hours and amount of every parent task in a phase from its children,
    ''' then saves the parents. An id that does not parse as a Guid is ignored.
    ''' </summary>
    Public Shared Sub fp_RecalcTasks(ByVal id As String)


        Dim pStrSQL As String
        Dim dtTable As New DataTable
        Dim ptTemp As project_task

        Try
            Dim pPhaseId As Guid
            If Not Guid.TryParse(id, pPhaseId) Then
                Exit Sub
            End If
            ' Loads every task of the phase into one DataTable, so the recalculation works on that
            ' snapshot and writes only parent rows back.
            pStrSQL = "SELECT * from project_task where project_task.phase_id='" & pPhaseId.ToString & "'"
            dtTable = mdlData.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), SqlConnection), pStrSQL)

            ' Verify the parent relationships first
            Dim pLeafRows As DataRow() = dtTable.Select("(node_has_children IS NULL OR node_has_children = 0) AND parent_id IS NOT NULL")
            ' Each leaf that has a parent starts a walk up to the root. An ancestor shared by
            ' several leaves is recomputed once per leaf; the last pass uses the latest sums of
            ' all its children, so the final values are the full totals.
            If pLeafRows.Length > 0 Then
                For Each pLeafRow As DataRow In pLeafRows
                    fp_RecalcTaskParents(pLeafRow("parent_id").ToString, dtTable)
                Next
            End If

            ' Only rows flagged as having children are saved, because only their budgets were
            ' replaced in memory.
            For Each detailRow As DataRow In dtTable.Rows
                If detailRow("node_has_children").ToString = "0" Or detailRow("node_has_children").ToString = "" Then
                    ' We don't save leaves here
                Else
                    ptTemp = New project_task
                    ' DBNull.ToString gives "", which IsNumeric rejects. A parent whose children
                    ' have no budget (SUM returned DBNull) is therefore saved with 0.
                    If IsNumeric(detailRow("budget_hours").ToString) Then
                        ptTemp.budget_hours = detailRow("budget_hours")
                    Else
                        ptTemp.budget_hours = 0
                    End If

                    If IsNumeric(detailRow("budget_amount").ToString) Then
                        ptTemp.budget_amount = detailRow("budget_amount")
                    Else
                        ptTemp.budget_amount = 0
                    End If

                    ' Update_project_task clears an unset start date, so the stored one is carried.
                    If Not IsDBNull(detailRow("budget_start_date")) Then ptTemp.budget_start_date = detailRow("budget_start_date")
                    ' Update_project_task writes node_expanded unconditionally. Because ptTemp
                    ' keeps it at 0, each recalculated parent is saved with node_expanded = 0.
                    ' Task, status and the other unset fields are left as stored.
                    ptTemp.Update_project_task(detailRow("project_task_id"))
                End If
            Next
        Catch ex As Exception
            ' Rethrows with the original stack trace intact.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Sets a parent row's budget_hours and budget_amount to the sum over its direct children in
    ''' the in-memory table, then repeats for that parent's own parent. Example: children with 2.5 h
    ''' and 4 h, plus one NULL, give the parent 6.5 h.
    ''' </summary>
    Private Shared Sub fp_RecalcTaskParents(ByVal pPTId As String, ByRef _dtTask As DataTable)

        Try

            ' An id with no matching row ends the walk, leaving the values as they were.
            Dim pParentRows As DataRow() = _dtTask.Select("project_task_id = '" & pPTId & "'")

            If pParentRows.Length > 0 Then
                ' Compute skips children whose budget is NULL. With no non-null child it returns
                ' DBNull, which is stored as the parent's value.
                _dtTask.Select("project_task_id = '" & pParentRows(0)("project_task_id").ToString & "'")(0)("budget_hours") = _dtTask.Compute("SUM(budget_hours)", "budget_hours IS NOT NULL AND parent_id = '" _
                                                                                  & pParentRows(0)("project_task_id").ToString & "'")
                _dtTask.Select("project_task_id = '" & pParentRows(0)("project_task_id").ToString & "'")(0)("budget_amount") = _dtTask.Compute("SUM(budget_amount)", "budget_amount IS NOT NULL AND parent_id = '" _
                                               & pParentRows(0)("project_task_id").ToString & "'")

                ' Recurses only after this level is updated, so the grandparent's sum sees the new
                ' value of this parent.
                If pParentRows(0)("parent_id").ToString <> "" Then
                    fp_RecalcTaskParents(pParentRows(0)("parent_id").ToString, _dtTask)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Insert a new project_task row
    ''' </summary>
    ''' <remarks>Uses the session connection</remarks>
    Public Function Insert_project_task() As Boolean


        ' WHERE 1=2 returns no rows but supplies the table schema, which is all the command
        ' builder and NewRow need.
        _da_project_task = New SqlDataAdapter("SELECT * FROM project_task WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_project_task = New DataSet
        _da_project_task.Fill(_ds_project_task)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task)


        Dim r As DataRow
        r = _ds_project_task.Tables(0).NewRow
        r.BeginEdit()

        ' An unassigned Guid local holds the default Guid, used as the "not set" marker in the
        ' checks below.
        Dim _EMPTY_GUID As Guid

        If _project_task_id <> _EMPTY_GUID Then
            r.Item("project_task_id") = _project_task_id
        End If

        If _task_comment IsNot Nothing Then
            r.Item("task_comment") = _task_comment
        End If

        If _completed_by_id <> _EMPTY_GUID Then
            r.Item("completed_by_id") = _completed_by_id
        End If

        If _pref_task_id <> _EMPTY_GUID Then
            r.Item("pref_task_id") = _pref_task_id
        End If

        If _phase_id <> _EMPTY_GUID Then
            r.Item("phase_id") = phase_id
        End If

        If _project_id <> _EMPTY_GUID Then
            r.Item("project_id") = _project_id
        End If

        If _sort_order <> 0 Then
            r.Item("sort_order") = _sort_order
        End If

        If _shuffle <> 0 Then
            r.Item("shuffle") = _shuffle
        End If

        ' For strings, <> Nothing is False for both Nothing and "", so an empty status is not
        ' written.
        If _status <> Nothing Then
            r.Item("status") = _status
        End If

        If _task <> Nothing Then
            r.Item("task") = _task
        End If

        If _ol_client_id <> 0 Then
            r.Item("ol_client_id") = _ol_client_id
        End If

        If _parent_id <> _EMPTY_GUID Then
            r.Item("parent_id") = _parent_id
        End If

        If _project_task_type_id <> _EMPTY_GUID Then
            r.Item("project_task_type_id") = _project_task_type_id
        End If

        ' Tests HasValue rather than zero, so a budget explicitly set to 0 is still inserted.
        If _budget_hours.HasValue Then
            r.Item("budget_hours") = _budget_hours
        End If

        If _budget_amount.HasValue Then
            r.Item("budget_amount") = _budget_amount
        End If

        If _clc_actual_amount <> 0 Then
            r.Item("clc_actual_amount") = _clc_actual_amount
        End If

        If _clc_actual_hours <> 0 Then
            r.Item("clc_actual_hours") = _clc_actual_hours
        End If

        If _clc_actual_start_date <> Nothing Then
            r.Item("clc_actual_start_date") = _clc_actual_start_date
        End If

        If _clc_actual_complete_date <> Nothing Then
            r.Item("clc_actual_complete_date") = _clc_actual_complete_date
        End If

        If _budget_start_date <> Nothing Then
            r.Item("budget_start_date") = _budget_start_date
        End If

        If _budget_complete_date <> Nothing Then
            r.Item("budget_complete_date") = _budget_complete_date
        End If

        If _dependency_task_id <> _EMPTY_GUID Then
            r.Item("dependency_task_id") = _dependency_task_id
        End If

        If _dependency_type_id <> _EMPTY_GUID Then
            r.Item("dependency_type_id") = _dependency_type_id
        End If

        If _dependency_offset_hrs <> 0 Then
            r.Item("dependency_offset_hrs") = _dependency_offset_hrs
        End If

        If _clc_variance_start_date <> 0 Then
            r.Item("clc_variance_start_date") = _clc_variance_start_date
        End If

        If _clc_variance_complete_date <> 0 Then
            r.Item("clc_variance_complete_date") = _clc_variance_complete_date
        End If

        If _clc_variance_amount <> 0 Then
            r.Item("clc_variance_amount") = _clc_variance_amount
        End If

        If _clc_variance_hours <> 0 Then
            r.Item("clc_variance_hours") = _clc_variance_hours
        End If

        If _clc_percent_complete_actual <> 0 Then
            r.Item("clc_percent_complete_actual") = _clc_percent_complete_actual
        End If

        If _create_date <> Nothing Then
            r.Item("create_date") = _create_date
        End If

        If _created_by_id <> _EMPTY_GUID Then
            r.Item("created_by_id") = _created_by_id
        End If

        If _modify_date <> Nothing Then
            r.Item("modify_date") = _modify_date
        End If

        If _modified_by_id <> _EMPTY_GUID Then
            r.Item("modified_by_id") = _modified_by_id
        End If

        If _node_expanded <> 0 Then
            r.Item("node_expanded") = _node_expanded
        End If

        If _node_has_children <> 0 Then
            r.Item("node_has_children") = _node_has_children
        End If

        If _node_is_parent <> 0 Then
            r.Item("node_is_parent") = _node_is_parent
        End If

        If _node_last_child <> 0 Then
            r.Item("node_last_child") = _node_last_child
        End If


        If _clc_node_symbol <> Nothing Then
            r.Item("clc_node_symbol") = _clc_node_symbol
        End If

        If _clc_node_type <> 0 Then
            r.Item("clc_node_type") = _clc_node_type
        End If

        If _percent_complete_estimated.HasValue Then
            r.Item("percent_complete_estimated") = _percent_complete_estimated
        End If


        r.EndEdit()
        _ds_project_task.Tables(0).Rows.Add(r)
        ' Runs the INSERT the command builder generated for the added row. A database error
        ' surfaces as an exception, so the True below only follows a successful update.
        _da_project_task.Update(_ds_project_task)


        Return True
    End Function

    ''' <summary>
    ''' update existing task
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Update_project_task(ByVal p_id As Guid)

        ' Loads the single row to change; its columns give the command builder the schema and the
        ' original values for the UPDATE.
        _da_project_task = New SqlDataAdapter("SELECT * FROM project_task WHERE project_task_id = '" & p_id.ToString() & "';", CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))

        _ds_project_task = New DataSet
        _da_project_task.Fill(_ds_project_task)
        _cmdBuilder = New SqlCommandBuilder(_da_project_task)

        ' An unknown id writes nothing and returns False.
        If _ds_project_task.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Dim r As DataRow = _ds_project_task.Tables(0).Rows(0)
        Dim _EMPTY_GUID As Guid

        r.BeginEdit()

        ' Only the fields tested below can change through this method. Columns without a branch
        ' here, such as sort_order, parent_id or the clc_ fields, keep their stored values.
        If project_task_type_id <> _EMPTY_GUID Then
            r.Item("project_task_type_id") = _project_task_type_id
        End If

        If _task <> Nothing Then
            r.Item("task") = _task
        End If

        ' An unset start date clears the column to NULL, so a date cleared on a page is cleared.
        If _budget_start_date <> Nothing Then
            ' fp_RecalcTasks copies the stored start date into the object before calling this
            ' method, because of the clearing rule above.
            r.Item("budget_start_date") = _budget_start_date
        Else
            r.Item("budget_start_date") = DBNull.Value
        End If

        If _budget_complete_date <> Nothing Then
            r.Item("budget_complete_date") = _budget_complete_date
        Else
            r.Item("budget_complete_date") = r.Item("budget_complete_date")
        End If

        If _budget_hours.HasValue Then
            r.Item("budget_hours") = _budget_hours
        End If


        If _task_comment IsNot Nothing Then
            r.Item("task_comment") = _task_comment
        End If

        If _budget_amount.HasValue Then
            r.Item("budget_amount") = _budget_amount
        End If


        ' HasValue would give the same result here: IsNumeric is False for an unassigned nullable
        ' and True once a value is set.
        If IsNumeric(_percent_complete_estimated) Then
            r.Item("percent_complete_estimated") = _percent_complete_estimated
        End If

        If _status <> Nothing Then
            r.Item("status") = _status
        End If

        If _completed_by_id <> _EMPTY_GUID Then
            r.Item("completed_by_id") = _completed_by_id
        End If

        If _node_has_children <> 0 Then
            r.Item("node_has_children") = _node_has_children
        End If

        ' Unlike the other fields, node_expanded is always written, so a caller that leaves it at
        ' 0 collapses the node.
        If _node_expanded = 0 Then
            r.Item("node_expanded") = 0
        Else
            r.Item("node_expanded") = _node_expanded
        End If

        r.EndEdit()
        ' The builder's UPDATE matches on the row's original values; if the row changed in the
        ' database since the Fill, the adapter raises a concurrency exception rather than
        ' overwriting it.
        _da_project_task.Update(_ds_project_task)
        Return True

    End Function

    ''' <summary>
    ''' Returns the sums of budget hours and budget amount of the child tasks of a parent task
    ''' </summary>
    ''' <param name="parentTaskId"></param>
    ''' <remarks></remarks>
    Public Function GetChildTaskBudgetTotals(ByVal parentTaskId As Guid) As Double()
        ' Read-only: returns {hours, amount} of the direct children. NULL or
        ' non-numeric budgets are skipped, and with no children the result is {0, 0}.
        Dim taskHours As Double = 0
        Dim taskAmount As Double = 0

        ' Reads through a new SQLNative client rather than the session connection used by Insert
        ' and Update.
        Dim client As New SQLNative
        Dim str_fields As String

        str_fields = "SELECT project_task.task, project_task.budget_hours, project_task.budget_amount from project_task " & _
                     "where project_task.parent_id='" & parentTaskId.ToString & "';"

        ' The Using block disposes the reader even if parsing a value throws.
        Using rd As SqlDataReader = client.ExecuteSqlReader(str_fields)

        If rd.HasRows Then
            Do While rd.Read
                ' IsNumeric is False for DBNull, so a NULL budget adds nothing. Example: child
                ' hours 3, NULL and 1.5 give a total of 4.5.
                If IsNumeric(rd("budget_hours")) Then
                    taskHours = taskHours + Double.Parse(rd("budget_hours"))
                End If
                If IsNumeric(rd("budget_amount")) Then
                    taskAmount = taskAmount + Double.Parse(rd("budget_amount"))
                End If
            Loop
        End If
        End Using


        Return {taskHours, taskAmount}
    End Function


    ''' <summary>
    ''' Remove a project_task record by task GID
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Delete_project_task(ByVal p_id As Guid) As Boolean

        ' Runs these steps in order: zero the parent's budget hours, mark a parent left without
        ' children as a leaf, delete the task, then delete its direct children.
        Dim client As New SQLNative()

        Dim str_sql As String
        'update parent task budget update message  
        str_sql = "UPDATE project_task SET project_task.budget_hours = '0' " & _
                    "WHERE project_task_id IN " & _
                    "(SELECT parent_id FROM project_task " & _
                    " WHERE project_task_id='" & p_id.ToString() & "');"
        ' Sets the parent's budget_hours to 0; nothing here recomputes it from the remaining
        ' children.
        client.ExecuteSql(str_sql, False)

        str_sql = "SELECT parent_id FROM project_task WHERE project_task_id = '" & p_id.ToString & "';"
        Dim id As Object = client.ExecuteScalar(str_sql)
        ' A top-level task has a NULL parent_id, whose ToString is "", so the parent handling is
        ' skipped.
        If Not id Is Nothing AndAlso (id.ToString & "") <> "" Then
            str_sql = "SELECT COUNT(project_task_id) FROM project_task WHERE parent_id = '" & id.ToString & "';"
            Dim tasks As String = client.ExecuteScalar(str_sql).ToString
            ' The count still includes the task being deleted, so 1 means it is the only child.
            ' The parent is then marked as having no children and its status set to Not
            ' Applicable.
            If tasks = 1 Then
                str_sql = "UPDATE project_task SET node_has_children = 0, status = 'Not Applicable' WHERE project_task_id = '" & id.ToString & "';"
                client.ExecuteSql(str_sql, False)
            End If
        End If

        ' Deletes the task first and then the rows whose parent_id is this task, which covers
        ' direct children only.
        str_sql = "DELETE FROM project_task WHERE project_task_id = '" & p_id.ToString & "';"
        client.ExecuteSql(str_sql, False)
        str_sql = "DELETE FROM project_task WHERE parent_id = '" & p_id.ToString & "';"



        ' The result reported is that of the child delete, the last statement run.
        Return client.ExecuteSql(str_sql, False)

    End Function


    ''' <summary>
    ''' Remove all project_task and project_task_type records by phase GID
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Delete_project_phase_tasks(ByVal p_id As Guid) As Boolean

        Dim client As New SQLNative()

        Dim str_sql As String

        ' Deletes the phase's tasks before the task types. The result returned is that of the type
        ' delete.
        str_sql = "DELETE FROM project_task WHERE phase_id = '" & p_id.ToString & "';"
        'bug: delete the tasks and taskTypes separately
        client.ExecuteSql(str_sql, False)

        str_sql = "DELETE FROM project_task_type WHERE project_phase_id = '" & p_id.ToString & "';"


        Return client.ExecuteSql(str_sql, False)

    End Function


    ''' <summary>
    ''' Propagates a task's status to its ancestors. A parent takes the child's status when all its
    ''' children share it; otherwise the parent becomes Pending. The same check then runs for that
    ''' parent.
    ''' </summary>
    Public Sub UpdateTaskStatus(ByVal pTaskId As String)

        ' Update the status of the parent to reflect the status of the children
        ' If one is pending the parent is pending
        Dim pRS As SqlDataReader = Nothing
        Dim pParentId As String = Nothing
        Dim pParentStatus As String = Nothing
        Dim pCmd As New SQLNative
        Try
            Dim pTaskGuid As Guid
            ' An id that does not parse as a Guid ends the call without any query.
            If Not Guid.TryParse(pTaskId, pTaskGuid) Then
                Exit Sub
            End If

            Dim pStrSQL As String
            ' At most one row matches the id, so the loop below only keeps that task's status and
            ' parent.
            pStrSQL = "SELECT status, parent_id FROM project_task WHERE project_task_id = '" & pTaskGuid.ToString & "'"

            pRS = pCmd.ExecuteSqlReader(pStrSQL)
            If pRS.HasRows Then
                Do While pRS.Read

                    ' Update parent status if status of its children are not all the same
                    If pRS("parent_id").ToString <> "" Then
                        pParentId = pRS("parent_id").ToString
                        pParentStatus = pRS("status").ToString
                    End If
                Loop
            End If

            pRS.Close()

            ' VB treats Nothing and "" as equal here, so a missing task or a top-level task stops
            ' the recursion.
            If pParentId = String.Empty Then
                Exit Sub
            End If

            ' Counts the parent's children whose status differs from this task's status. The task
            ' itself is never counted, and children with a NULL status are not counted either.
            pStrSQL = "SELECT count(status) from project_task " & _
                      "WHERE parent_id='" & pParentId & "' AND status <> '" & pParentStatus.Replace("'", "''") & "'"

            pStrSQL = pCmd.ExecuteScalar(pStrSQL).ToString
            ' Example: children Completed and Completed give 0, so the parent becomes Completed.
            ' Completed and Not Applicable give 1, so the parent becomes Pending.
            If pStrSQL <> String.Empty AndAlso pStrSQL = "0" Then
                pStrSQL = "Update project_task SET status = '" & pParentStatus.Replace("'", "''") & "' " & _
                          "WHERE project_task_id = '" & pParentId & "'"
            Else
                pStrSQL = "Update project_task SET status = 'Pending' " & _
                          "WHERE project_task_id = '" & pParentId & "'"
            End If

            pCmd.ExecuteSql(pStrSQL, False)

            ' Now update the status of the parent
            UpdateTaskStatus(pParentId)
        Catch ex As Exception
            ' Closes the reader if the failure happened while it was still open, then rethrows.
            If pRS IsNot Nothing AndAlso Not pRS.IsClosed Then pRS.Close()
            Throw

        End Try
    End Sub


End Class
