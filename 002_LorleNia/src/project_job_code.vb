' Reads and writes rows of the project_job_code table. The shared functions open their own
' connection from the SQLNative connection string, run parameterised queries and return a
' DataTable or a scalar; gf_CheckInUse and the instance insert and update methods instead use the
' SqlConnection stored in session key "cnGlobal". The instance properties mirror the table's
' columns: a caller sets the ones it wants written, then calls Insert_project_job_code or
' Update_project_job_code, and Nothing (or Guid.Empty for Guid properties) means "do not write
' this column". Insert, update and delete report failure by returning False and swallow the
' exception, while gf_GetProjectDetailJobCodes rethrows.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Public Class project_job_code

    ''' <summary>
    ''' Returns the active job codes linked to one project phase as rows of text, value, haschild
    ''' and sort_order, either the top level of the job code tree or the direct children of one
    ''' parent.
    ''' </summary>
    Public Shared Function gf_getProjectJobCode(project_phase_id As Guid, Optional getsubjobcode As Boolean = False, Optional parent_id As Guid? = Nothing) As DataTable
        ' Each call gets its own connection, and the Using block disposes it on return or on an
        ' exception, so nothing stays open between calls.
        Using cn As New SqlConnection(New SQLNative().ConnectionString)

            ' A newly built SqlConnection starts closed, so this Open runs on every call.
            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If

            Dim com As SqlCommand
            com = cn.CreateCommand

            With com
                ' The value column differs by node kind: a node with node_has_children = 1 yields
                ' its bare id, while any other node yields its id, the text ' |. ' and its
                ' flag_cap, e.g. "<id> |. 1" for a leaf whose flag_cap is 1. A caller can
                ' therefore split a leaf's value on that text to get back both the id and the
                ' flag. DISTINCT collapses identical output rows that the join could produce when
                ' a code is linked to the phase more than once.
                .CommandText = "SELECT distinct job_code_name as text, " _
                            & " case when node_has_children=1 then CONVERT(varchar(50), PJC.project_job_code_id)" _
                            & " else CONVERT(varchar(50), PJC.project_job_code_id) + ' |. ' + CONVERT(varchar(50),PJC.flag_cap) " _
                            & " end as value,node_has_children as haschild,sort_order" _
                            & " From project_job_code PJC" _
                            & " INNER JOIN [project_phase_job_code] PPJC ON PJC.project_job_code_id = PPJC.project_job_code_id" _
                            & " WHERE flag_active=1 and PPJC.project_phase_id  = @project_phase_id "

                .CommandType = CommandType.Text
                .Transaction = Nothing

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@project_phase_id", SqlDbType.UniqueIdentifier)).Value = project_phase_id

                ' The sub-code branch is taken only when both getsubjobcode is True and a
                ' parent_id is given. In every other case, including getsubjobcode True with no
                ' parent, the else branch returns the top-level codes.
                If getsubjobcode AndAlso parent_id IsNot Nothing Then
                    .CommandText += " and parent_id=@parent_id"
                    .Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = parent_id
                Else
                    .CommandText += "and (PJC.parent_id is null or PJC.parent_id=@parent_id)"
                    ' Binding Guid.Empty makes the top-level filter match codes whose parent_id is
                    ' NULL as well as codes whose parent_id holds the empty Guid, so both count as
                    ' roots.
                    .Parameters.Add(New SqlParameter("@parent_id", SqlDbType.UniqueIdentifier)).Value = Guid.Empty
                End If


                ' Rows come back in sort_order first, and codes that share a sort_order are
                ' ordered alphabetically by name.
                .CommandText += " order by sort_order, job_code_name asc"

            End With

            Dim dt As New DataTable("project_Phase_job")
            Dim da As New SqlDataAdapter(com)

            ' Fill runs the command on the already open connection and leaves it open; the
            ' enclosing Using closes it.
            da.Fill(dt)

            Return dt
        End Using
    End Function


    'Get Bill Rate for job code selected
    Public Shared Function gf_GetBillRate(ByVal project_job_code_id As Guid) As Decimal
        ' Reads bill_rate for one job code and returns it as a Decimal.
        Using cn As New SqlConnection(New SQLNative().ConnectionString)

            If cn.State <> ConnectionState.Open Then
                cn.Open()
            End If

            Dim com As SqlCommand
            com = cn.CreateCommand

            With com
                ' ISNULL maps a NULL rate to -1, so a caller can tell a code with no rate from one
                ' whose rate is 0.
                .CommandText = "SELECT isnull(pjc.bill_rate,-1) FROM project_job_code pjc" & _
                                " WHERE pjc.project_job_code_id = @project_job_code_id"
                .CommandType = CommandType.Text
                .Transaction = Nothing

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@project_job_code_id", SqlDbType.UniqueIdentifier)).Value = project_job_code_id

            End With


            ' The scalar is turned to text and parsed back. Both steps use the current culture, so
            ' the decimal separator round-trips. When no row matches, ExecuteScalar yields Nothing
            ' and the parse throws instead of returning -1.
            Return Decimal.Parse(CStr(com.ExecuteScalar))

        End Using
    End Function

    ''' <summary>
    ''' Returns True when time_expense rows refer to the given job code or to any of its direct
    ''' children. It also returns True when the lookup fails, so callers treat failure as "in use".
    ''' </summary>
    Public Shared Function gf_CheckInUse(pJobCodeId As String) As Boolean

        Dim count As String
        Try
            ' Doubling each single quote lets the id be embedded inside the quoted SQL literals
            ' below.
            Dim safeJobCodeId As String = Replace(pJobCodeId, "'", "''")
            ' Only direct children are checked: the subquery selects codes whose parent_id is the
            ' given id, so grandchildren are not included. Example: a code with two children, each
            ' charged on three time_expense rows and none charged directly, gives a count of 6.
            count = "SELECT count(*) FROM time_expense WHERE " & _
                " job_code_id in(Select distinct project_job_code_id" & _
                " from project_job_code where parent_id= '" & safeJobCodeId & "')" & _
                " or job_code_id='" & safeJobCodeId & "';"
            ' The query text is reused to hold the scalar result, so from here on count carries
            ' the number as a string.
            count = gf_ExecuteQueryScalar(count, System.Web.HttpContext.Current.Session("cnGlobal"))

            ' COUNT always returns a row, so an empty result means the query failed; the code is
            ' then reported as in use.
            If count = "" Then
                Return True
            End If

        Catch ex As Exception
            ' Any exception, including a missing or wrongly typed session connection, also reports
            ' the code as in use.
            Return True
        End Try

        ' CBool turns the numeric string into a flag: "0" gives False, and any other count such as
        ' "6" gives True.
        Return CBool(count)

    End Function


#Region "Create, Update and Delete Functions"

    ''' <summary>
    ''' project_job_code_id.
    ''' </summary>
    Dim _project_job_code_id As System.Guid
    ''' <summary>
    ''' Guid.Empty counts as unset: Insert omits the column and Update leaves it unchanged.
    ''' </summary>
    Public Property project_job_code_id() As System.Guid
        Get
            Return _project_job_code_id
        End Get
        Set(ByVal value As System.Guid)
            _project_job_code_id = value
        End Set
    End Property


    ''' <summary>
    ''' flag_active.
    ''' </summary>
    Dim _flag_active As System.Nullable(Of System.Int16)
    ''' <summary>
    ''' gf_getProjectJobCode lists only codes whose flag_active is 1.
    ''' </summary>
    Public Property flag_active() As System.Nullable(Of System.Int16)
        Get
            Return _flag_active
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _flag_active = value
        End Set
    End Property

    ''' <summary>
    ''' bill_rate.
    ''' </summary>
    Dim _bill_rate As System.Nullable(Of System.Double)
    ''' <summary>
    ''' Stored here as Double, while gf_GetBillRate reads the same column back as a Decimal.
    ''' </summary>
    Public Property bill_rate() As System.Nullable(Of System.Double)
        Get
            Return _bill_rate
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _bill_rate = value
        End Set
    End Property

    ''' <summary>
    ''' budget_fees.
    ''' </summary>
    Dim _budget_fees As System.Nullable(Of System.Double)
    Public Property budget_fees() As System.Nullable(Of System.Double)
        Get
            Return _budget_fees
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _budget_fees = value
        End Set
    End Property

    ''' <summary>
    ''' budget_hours.
    ''' </summary>
    Dim _budget_hours As System.Nullable(Of System.Double)
    Public Property budget_hours() As System.Nullable(Of System.Double)
        Get
            Return _budget_hours
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _budget_hours = value
        End Set
    End Property

    ''' <summary>
    ''' flag_cap.
    ''' </summary>
    Dim _flag_cap As System.Nullable(Of System.Int16)
    ''' <summary>
    ''' For codes without children, gf_getProjectJobCode appends this value to the id in its value
    ''' column.
    ''' </summary>
    Public Property flag_cap() As System.Nullable(Of System.Int16)
        Get
            Return _flag_cap
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _flag_cap = value
        End Set
    End Property

    ''' <summary>
    ''' project_id.
    ''' </summary>
    Dim _project_id As System.Guid
    Public Property project_id() As System.Guid
        Get
            Return _project_id
        End Get
        Set(ByVal value As System.Guid)
            _project_id = value
        End Set
    End Property

    ''' <summary>
    ''' sort_order.
    ''' </summary>
    Dim _sort_order As System.Nullable(Of System.Int16)
    ''' <summary>
    ''' Primary sort key of the list returned by gf_getProjectJobCode.
    ''' </summary>
    Public Property sort_order() As System.Nullable(Of System.Int16)
        Get
            Return _sort_order
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _sort_order = value
        End Set
    End Property

    ''' <summary>
    ''' shuffle.
    ''' </summary>
    Dim _shuffle As System.Nullable(Of System.Int16)
    Public Property shuffle() As System.Nullable(Of System.Int16)
        Get
            Return _shuffle
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _shuffle = value
        End Set
    End Property

    ''' <summary>
    ''' ol_client_id.
    ''' </summary>
    Dim _ol_client_id As System.Nullable(Of System.Int16)
    Public Property ol_client_id() As System.Nullable(Of System.Int16)
        Get
            Return _ol_client_id
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _ol_client_id = value
        End Set
    End Property

    ''' <summary>
    ''' job_code_name.
    ''' </summary>
    Dim _job_code_name As System.String
    ''' <summary>
    ''' Returned as the text column by gf_getProjectJobCode and used as its secondary sort key.
    ''' </summary>
    Public Property job_code_name() As System.String
        Get
            Return _job_code_name
        End Get
        Set(ByVal value As System.String)
            _job_code_name = value
        End Set
    End Property

    ''' <summary>
    ''' parent_id.
    ''' </summary>
    Dim _parent_id As System.Guid
    ''' <summary>
    ''' gf_getProjectJobCode treats a code whose parent_id is NULL or Guid.Empty as top level.
    ''' Delete_project_job_code can remove every code that has a given parent_id.
    ''' </summary>
    Public Property parent_id() As System.Guid
        Get
            Return _parent_id
        End Get
        Set(ByVal value As System.Guid)
            _parent_id = value
        End Set
    End Property

    ''' <summary>
    ''' pref_job_code_id.
    ''' </summary>
    Dim _pref_job_code_id As System.Guid
    Public Property pref_job_code_id() As System.Guid
        Get
            Return _pref_job_code_id
        End Get
        Set(ByVal value As System.Guid)
            _pref_job_code_id = value
        End Set
    End Property

    ''' <summary>
    ''' node_expanded.
    ''' </summary>
    Dim _node_expanded As System.Nullable(Of System.Int16)
    Public Property node_expanded() As System.Nullable(Of System.Int16)
        Get
            Return _node_expanded
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _node_expanded = value
        End Set
    End Property

    ''' <summary>
    ''' node_has_children.
    ''' </summary>
    Dim _node_has_children As System.Nullable(Of System.Int16)
    ''' <summary>
    ''' A value of 1 makes gf_getProjectJobCode return the bare id as value and leave flag_cap out.
    ''' </summary>
    Public Property node_has_children() As System.Nullable(Of System.Int16)
        Get
            Return _node_has_children
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _node_has_children = value
        End Set
    End Property

    ''' <summary>
    ''' node_last_child.
    ''' </summary>
    Dim _node_last_child As System.Nullable(Of System.Int16)
    Public Property node_last_child() As System.Nullable(Of System.Int16)
        Get
            Return _node_last_child
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _node_last_child = value
        End Set
    End Property

    ''' <summary>
    ''' node_is_parent.
    ''' </summary>
    Dim _node_is_parent As System.Nullable(Of System.Int16)
    Public Property node_is_parent() As System.Nullable(Of System.Int16)
        Get
            Return _node_is_parent
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _node_is_parent = value
        End Set
    End Property

    ''' <summary>
    ''' clc_actual_fees.
    ''' </summary>
    Dim _clc_actual_fees As System.Nullable(Of System.Double)
    Public Property clc_actual_fees() As System.Nullable(Of System.Double)
        Get
            Return _clc_actual_fees
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_actual_fees = value
        End Set
    End Property

    ''' <summary>
    ''' clc_actual_hours.
    ''' </summary>
    Dim _clc_actual_hours As System.Nullable(Of System.Double)
    Public Property clc_actual_hours() As System.Nullable(Of System.Double)
        Get
            Return _clc_actual_hours
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_actual_hours = value
        End Set
    End Property

    ''' <summary>
    ''' clc_actual_percent.
    ''' </summary>
    Dim _clc_actual_percent As System.Nullable(Of System.Double)
    Public Property clc_actual_percent() As System.Nullable(Of System.Double)
        Get
            Return _clc_actual_percent
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_actual_percent = value
        End Set
    End Property

    ''' <summary>
    ''' clc_actual_rate.
    ''' </summary>
    Dim _clc_actual_rate As System.Nullable(Of System.Double)
    Public Property clc_actual_rate() As System.Nullable(Of System.Double)
        Get
            Return _clc_actual_rate
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_actual_rate = value
        End Set
    End Property

    ''' <summary>
    ''' clc_budget_rate.
    ''' </summary>
    Dim _clc_budget_rate As System.Nullable(Of System.Double)
    Public Property clc_budget_rate() As System.Nullable(Of System.Double)
        Get
            Return _clc_budget_rate
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_budget_rate = value
        End Set
    End Property

    ''' <summary>
    ''' clc_invoiced_fees.
    ''' </summary>
    Dim _clc_invoiced_fees As System.Nullable(Of System.Double)
    Public Property clc_invoiced_fees() As System.Nullable(Of System.Double)
        Get
            Return _clc_invoiced_fees
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_invoiced_fees = value
        End Set
    End Property

    ''' <summary>
    ''' clc_invoiced_percent.
    ''' </summary>
    Dim _clc_invoiced_percent As System.Nullable(Of System.Double)
    Public Property clc_invoiced_percent() As System.Nullable(Of System.Double)
        Get
            Return _clc_invoiced_percent
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_invoiced_percent = value
        End Set
    End Property

    ''' <summary>
    ''' clc_invoiced_remaining.
    ''' </summary>
    Dim _clc_invoiced_remaining As System.Nullable(Of System.Double)
    Public Property clc_invoiced_remaining() As System.Nullable(Of System.Double)
        Get
            Return _clc_invoiced_remaining
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_invoiced_remaining = value
        End Set
    End Property

    ''' <summary>
    ''' budget_rate.
    ''' </summary>
    Dim _budget_rate As System.Nullable(Of System.Double)
    Public Property budget_rate() As System.Nullable(Of System.Double)
        Get
            Return _budget_rate
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _budget_rate = value
        End Set
    End Property

    ''' <summary>
    ''' tax_slipspecific_rate.
    ''' </summary>
    Dim _tax_slipspecific_rate As System.Nullable(Of System.Double)
    Public Property tax_slipspecific_rate() As System.Nullable(Of System.Double)
        Get
            Return _tax_slipspecific_rate
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _tax_slipspecific_rate = value
        End Set
    End Property

    ''' <summary>
    ''' tax_tworates_userate1.
    ''' </summary>
    Dim _tax_tworates_userate1 As System.Nullable(Of System.Int16)
    Public Property tax_tworates_userate1() As System.Nullable(Of System.Int16)
        Get
            Return _tax_tworates_userate1
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _tax_tworates_userate1 = value
        End Set
    End Property

    ''' <summary>
    ''' tax_tworates_userate2.
    ''' </summary>
    Dim _tax_tworates_userate2 As System.Nullable(Of System.Int16)
    Public Property tax_tworates_userate2() As System.Nullable(Of System.Int16)
        Get
            Return _tax_tworates_userate2
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _tax_tworates_userate2 = value
        End Set
    End Property

    ''' <summary>
    ''' clc_qv_cost.
    ''' </summary>
    Dim _clc_qv_cost As System.Nullable(Of System.Double)
    Public Property clc_qv_cost() As System.Nullable(Of System.Double)
        Get
            Return _clc_qv_cost
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_qv_cost = value
        End Set
    End Property

    ''' <summary>
    ''' clc_qv_billed.
    ''' </summary>
    Dim _clc_qv_billed As System.Nullable(Of System.Double)
    Public Property clc_qv_billed() As System.Nullable(Of System.Double)
        Get
            Return _clc_qv_billed
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_qv_billed = value
        End Set
    End Property

    ''' <summary>
    ''' clc_qv_remaining.
    ''' </summary>
    Dim _clc_qv_remaining As System.Nullable(Of System.Double)
    Public Property clc_qv_remaining() As System.Nullable(Of System.Double)
        Get
            Return _clc_qv_remaining
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_qv_remaining = value
        End Set
    End Property

    ''' <summary>
    ''' clc_budget_hours.
    ''' </summary>
    Dim _clc_budget_hours As System.Nullable(Of System.Double)
    Public Property clc_budget_hours() As System.Nullable(Of System.Double)
        Get
            Return _clc_budget_hours
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_budget_hours = value
        End Set
    End Property

    ''' <summary>
    ''' clc_budget_fees.
    ''' </summary>
    Dim _clc_budget_fees As System.Nullable(Of System.Double)
    Public Property clc_budget_fees() As System.Nullable(Of System.Double)
        Get
            Return _clc_budget_fees
        End Get
        Set(ByVal value As System.Nullable(Of System.Double))
            _clc_budget_fees = value
        End Set
    End Property

    ''' <summary>
    ''' clc_quickview_bars.
    ''' </summary>
    Dim _clc_quickview_bars As System.String
    Public Property clc_quickview_bars() As System.String
        Get
            Return _clc_quickview_bars
        End Get
        Set(ByVal value As System.String)
            _clc_quickview_bars = value
        End Set
    End Property

    ''' <summary>
    ''' qblinkid.
    ''' </summary>
    Dim _qblinkid As System.String
    Public Property qblinkid() As System.String
        Get
            Return _qblinkid
        End Get
        Set(ByVal value As System.String)
            _qblinkid = value
        End Set
    End Property

    ''' <summary>
    ''' clc_display_jobcodename.
    ''' </summary>
    Dim _clc_display_jobcodename As System.String
    Public Property clc_display_jobcodename() As System.String
        Get
            Return _clc_display_jobcodename
        End Get
        Set(ByVal value As System.String)
            _clc_display_jobcodename = value
        End Set
    End Property

    ''' <summary>
    ''' parent_id_copy.
    ''' </summary>
    Dim _parent_id_copy As System.Nullable(Of System.Int16)
    Public Property parent_id_copy() As System.Nullable(Of System.Int16)
        Get
            Return _parent_id_copy
        End Get
        Set(ByVal value As System.Nullable(Of System.Int16))
            _parent_id_copy = value
        End Set
    End Property

    ''' <summary>
    ''' modify_date.
    ''' </summary>
    Dim _modify_date As System.Nullable(Of System.DateTime)
    ''' <summary>
    ''' Neither Insert nor Update fills this in automatically; it is written only when the caller
    ''' assigns it.
    ''' </summary>
    Public Property modify_date() As System.Nullable(Of System.DateTime)
        Get
            Return _modify_date
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _modify_date = value
        End Set
    End Property


    'Objects for use in Create, Update and Delete Statements
    Dim _ds_project_job_code As DataSet
    ''' <summary>
    ''' Insert_project_job_code and Update_project_job_code reassign all three of these on every
    ''' call, so they hold only the state of the most recent call. The command builder is bound to
    ''' the adapter and supplies the INSERT or UPDATE command when the adapter's Update runs.
    ''' </summary>
    Dim _da_project_job_code As SqlDataAdapter
    Dim _cmdBuilder As SqlCommandBuilder


    ''' <summary>
    ''' Create a Project Job Code.
    ''' </summary>
    Public Function Insert_project_job_code() As Boolean
        ' Returns True once the new row has been sent to the database; any exception yields False
        ' and is not passed on.
        Try
            'connect to database
            _da_project_job_code = New SqlDataAdapter("SELECT * FROM project_job_code WHERE 1=2;", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            ' The WHERE 1=2 filter matches no rows, so Fill gives an empty table that still has
            ' every column of project_job_code. The builder needs that schema to generate its
            ' INSERT.
            _ds_project_job_code = New DataSet
            _da_project_job_code.Fill(_ds_project_job_code)
            ' The builder has to exist before the adapter's Update is called, or the adapter has
            ' no insert command to run.
            _cmdBuilder = New SqlCommandBuilder(_da_project_job_code)

            'insert new Project Job Code
            Dim row As DataRow = _ds_project_job_code.Tables(0).NewRow
            row.BeginEdit()
            ' For a Guid, Nothing is Guid.Empty, so these Guid checks skip any id property that
            ' was never set.
            If project_job_code_id <> Nothing Then row("project_job_code_id") = project_job_code_id
            ' Nullable properties left at Nothing are skipped, and their columns stay DBNull in
            ' the new row.
            If flag_active IsNot Nothing Then row("flag_active") = flag_active
            If bill_rate IsNot Nothing Then row("bill_rate") = bill_rate
            If budget_fees IsNot Nothing Then row("budget_fees") = budget_fees
            If budget_hours IsNot Nothing Then row("budget_hours") = budget_hours
            If flag_cap IsNot Nothing Then row("flag_cap") = flag_cap
            If project_id <> Nothing Then row("project_id") = project_id
            If sort_order IsNot Nothing Then row("sort_order") = sort_order
            If shuffle IsNot Nothing Then row("shuffle") = shuffle
            If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id
            If job_code_name IsNot Nothing Then row("job_code_name") = job_code_name
            If parent_id <> Nothing Then row("parent_id") = parent_id
            If pref_job_code_id <> Nothing Then row("pref_job_code_id") = pref_job_code_id
            If node_expanded IsNot Nothing Then row("node_expanded") = node_expanded
            If node_has_children IsNot Nothing Then row("node_has_children") = node_has_children
            If node_last_child IsNot Nothing Then row("node_last_child") = node_last_child
            If node_is_parent IsNot Nothing Then row("node_is_parent") = node_is_parent
            If clc_actual_fees IsNot Nothing Then row("clc_actual_fees") = clc_actual_fees
            If clc_actual_hours IsNot Nothing Then row("clc_actual_hours") = clc_actual_hours
            If clc_actual_percent IsNot Nothing Then row("clc_actual_percent") = clc_actual_percent
            If clc_actual_rate IsNot Nothing Then row("clc_actual_rate") = clc_actual_rate
            If clc_budget_rate IsNot Nothing Then row("clc_budget_rate") = clc_budget_rate
            If clc_invoiced_fees IsNot Nothing Then row("clc_invoiced_fees") = clc_invoiced_fees
            If clc_invoiced_percent IsNot Nothing Then row("clc_invoiced_percent") = clc_invoiced_percent
            If clc_invoiced_remaining IsNot Nothing Then row("clc_invoiced_remaining") = clc_invoiced_remaining
            If budget_rate IsNot Nothing Then row("budget_rate") = budget_rate
            If tax_slipspecific_rate IsNot Nothing Then row("tax_slipspecific_rate") = tax_slipspecific_rate
            If tax_tworates_userate1 IsNot Nothing Then row("tax_tworates_userate1") = tax_tworates_userate1
            If tax_tworates_userate2 IsNot Nothing Then row("tax_tworates_userate2") = tax_tworates_userate2
            If clc_qv_cost IsNot Nothing Then row("clc_qv_cost") = clc_qv_cost
            If clc_qv_billed IsNot Nothing Then row("clc_qv_billed") = clc_qv_billed
            If clc_qv_remaining IsNot Nothing Then row("clc_qv_remaining") = clc_qv_remaining
            If clc_budget_hours IsNot Nothing Then row("clc_budget_hours") = clc_budget_hours
            If clc_budget_fees IsNot Nothing Then row("clc_budget_fees") = clc_budget_fees
            If clc_quickview_bars IsNot Nothing Then row("clc_quickview_bars") = clc_quickview_bars
            If qblinkid IsNot Nothing Then row("qblinkid") = qblinkid
            If clc_display_jobcodename IsNot Nothing Then row("clc_display_jobcodename") = clc_display_jobcodename
            If parent_id_copy IsNot Nothing Then row("parent_id_copy") = parent_id_copy
            If modify_date IsNot Nothing Then row("modify_date") = modify_date
            row.EndEdit()
            ' Adding the row gives it the Added state, which makes the adapter's Update send an
            ' INSERT for it.
            _ds_project_job_code.Tables(0).Rows.Add(row)
            _da_project_job_code.Update(_ds_project_job_code)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Update a Project Job Code.
    ''' </summary>
    Public Function Update_project_job_code(ByVal p_id As Guid) As Boolean
        ' This local is never assigned, so it stays Guid.Empty. The comparisons below therefore
        ' write each Guid property only when it is not empty.
        Dim _original_project_job_code_id As Guid
        Try
            'connect to database
            _da_project_job_code = New SqlDataAdapter("SELECT * FROM project_job_code WHERE project_job_code_id = '" & p_id.ToString & "';", CType(Web.HttpContext.Current.Session("cnGlobal"), SqlConnection))
            _ds_project_job_code = New DataSet
            _da_project_job_code.Fill(_ds_project_job_code)
            _cmdBuilder = New SqlCommandBuilder(_da_project_job_code)

            'update the Project Job Code
            If _ds_project_job_code.Tables(0).Rows.Count = 0 Then Return False
            ' The check above returns False when p_id matches nothing. Otherwise the first fetched
            ' row is edited in place, which puts it in the Modified state.
            Dim row As DataRow = _ds_project_job_code.Tables(0).Rows(0)
            row.BeginEdit()
            ' The id column itself can be overwritten. The builder's UPDATE finds the row by the
            ' values originally read, not by the new id.
            If project_job_code_id <> _original_project_job_code_id Then row("project_job_code_id") = project_job_code_id
            If flag_active IsNot Nothing Then row("flag_active") = flag_active
            If bill_rate IsNot Nothing Then row("bill_rate") = bill_rate
            If budget_fees IsNot Nothing Then row("budget_fees") = budget_fees
            If budget_hours IsNot Nothing Then row("budget_hours") = budget_hours
            If flag_cap IsNot Nothing Then row("flag_cap") = flag_cap
            If project_id <> _original_project_job_code_id Then row("project_id") = project_id
            If sort_order IsNot Nothing Then row("sort_order") = sort_order
            If shuffle IsNot Nothing Then row("shuffle") = shuffle
            If ol_client_id IsNot Nothing Then row("ol_client_id") = ol_client_id
            If job_code_name IsNot Nothing Then row("job_code_name") = job_code_name
            If parent_id <> _original_project_job_code_id Then row("parent_id") = parent_id
            If pref_job_code_id <> _original_project_job_code_id Then row("pref_job_code_id") = pref_job_code_id
            If node_expanded IsNot Nothing Then row("node_expanded") = node_expanded
            If node_has_children IsNot Nothing Then row("node_has_children") = node_has_children
            If node_last_child IsNot Nothing Then row("node_last_child") = node_last_child
            If node_is_parent IsNot Nothing Then row("node_is_parent") = node_is_parent
            If clc_actual_fees IsNot Nothing Then row("clc_actual_fees") = clc_actual_fees
            If clc_actual_hours IsNot Nothing Then row("clc_actual_hours") = clc_actual_hours
            If clc_actual_percent IsNot Nothing Then row("clc_actual_percent") = clc_actual_percent
            If clc_actual_rate IsNot Nothing Then row("clc_actual_rate") = clc_actual_rate
            If clc_budget_rate IsNot Nothing Then row("clc_budget_rate") = clc_budget_rate
            If clc_invoiced_fees IsNot Nothing Then row("clc_invoiced_fees") = clc_invoiced_fees
            If clc_invoiced_percent IsNot Nothing Then row("clc_invoiced_percent") = clc_invoiced_percent
            If clc_invoiced_remaining IsNot Nothing Then row("clc_invoiced_remaining") = clc_invoiced_remaining
            If budget_rate IsNot Nothing Then row("budget_rate") = budget_rate
            If tax_slipspecific_rate IsNot Nothing Then row("tax_slipspecific_rate") = tax_slipspecific_rate
            If tax_tworates_userate1 IsNot Nothing Then row("tax_tworates_userate1") = tax_tworates_userate1
            If tax_tworates_userate2 IsNot Nothing Then row("tax_tworates_userate2") = tax_tworates_userate2
            If clc_qv_cost IsNot Nothing Then row("clc_qv_cost") = clc_qv_cost
            If clc_qv_billed IsNot Nothing Then row("clc_qv_billed") = clc_qv_billed
            If clc_qv_remaining IsNot Nothing Then row("clc_qv_remaining") = clc_qv_remaining
            If clc_budget_hours IsNot Nothing Then row("clc_budget_hours") = clc_budget_hours
            If clc_budget_fees IsNot Nothing Then row("clc_budget_fees") = clc_budget_fees
            If clc_quickview_bars IsNot Nothing Then row("clc_quickview_bars") = clc_quickview_bars
            If qblinkid IsNot Nothing Then row("qblinkid") = qblinkid
            If clc_display_jobcodename IsNot Nothing Then row("clc_display_jobcodename") = clc_display_jobcodename
            If parent_id_copy IsNot Nothing Then row("parent_id_copy") = parent_id_copy
            If modify_date IsNot Nothing Then row("modify_date") = modify_date
            row.EndEdit()
            ' Sends the generated UPDATE. If the row no longer matches its original values, the
            ' adapter raises an exception and the catch below returns False.
            _da_project_job_code.Update(_ds_project_job_code)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delete a Project Job Code.
    ''' </summary>
    Public Function Delete_project_job_code(ByVal p_id As Guid, Optional deleteByParentaId As String = "") As Boolean
        ' Deletes either the single code with id p_id or, when deleteByParentaId is not empty,
        ' every code whose parent_id equals that text. In the second mode p_id is ignored.
        Try
            Dim isql As String
            If deleteByParentaId = "" Then
                isql = "DELETE FROM project_job_code WHERE project_job_code_id = '" & p_id.ToString & "';"
            Else
                ' Only direct children are removed: the parent row itself and codes further down
                ' the tree are not matched.
                isql = "DELETE FROM project_job_code WHERE parent_id = '" & Replace(deleteByParentaId, "'", "''") & "';"
            End If

            Dim Asql As New SQLNative
            ' Uses a fresh SQLNative helper instead of the session connection. A result of 0 from
            ' ExecuteSql gives False, and any other result gives True.
            Return Asql.ExecuteSql(isql, False) <> 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Get All Project Job Codes.
    Public Shared Function gf_GetProjectDetailJobCodes(project_id As Guid) As DataTable

        Try
            ' The connection is disposed on every path out of the Using block, including an
            ' exception being rethrown to the caller.
            Using cn As New SqlConnection(New SQLNative().ConnectionString)

                If cn.State <> ConnectionState.Open Then
                    cn.Open()
                End If

                Dim com As SqlCommand
                com = cn.CreateCommand


                With com
                    .CommandText = "SELECT * FROM [project_job_code] WHERE ([project_id] = @project_id)"
                    .CommandType = CommandType.Text
                    .Transaction = Nothing

                    .Parameters.Add(New SqlParameter("@project_id", SqlDbType.UniqueIdentifier)).Value = project_id

                End With

                Dim dt As New DataTable("project JobCodes")
                Dim da As New SqlDataAdapter(com)

                ' Fill leaves the already open connection open, and the Using block closes it
                ' after the table is returned.
                da.Fill(dt)

                Return dt

            End Using
        Catch ex As SqlClient.SqlException
            ' Database and other exceptions are both rethrown, so callers must handle a failed
            ' read themselves.
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
End Class
